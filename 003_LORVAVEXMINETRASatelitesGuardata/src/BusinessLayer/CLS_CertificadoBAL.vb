Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Namespace BusinessLayer
''' <summary>
''' Manages stored signing certificates and their SAT validity for invoicing. It saves, soft-deletes
''' and reads certificate records, restores a certificate file from the database into a temporary
''' folder, builds the internal book that holds certificates, checks a certificate number against
''' SAT records for an emitter RFC, and emails an administrator when a certificate nears expiry.
''' Most data work goes through the DAO held in mobj. Several methods replace mobj with a fresh DAO
''' that copies the current connection string, so ConnectionString must be set before the first call
''' and stays in force afterwards. Both SAT checks return an empty string for an accepted
''' certificate and a Spanish message otherwise.
''' </summary>
Public Class CLS_CertificadoBAL
    ''' <summary>
    ''' Shared DAO. ConnectionString reads and writes straight through to it, and each method that
    ''' replaces it copies the old instance's connection string first, so the connection survives
    ''' the swap.
    ''' </summary>
    Dim mobj As CLS_CertificadoDAO

    Public Const TemplateVersion As String = "4.0.8.3"
    ''' <summary>
    ''' Folder used by RestoreCertificadoFileFromDb. It starts as the application's startup folder
    ''' until TempPath is assigned.
    ''' </summary>
    Dim mtxt_TempPath As String = Application.StartupPath
    Public Property ConnectionString As String
        Get
            Return mobj.ConnectionString

        End Get
        Set(ByVal value As String)
            mobj.ConnectionString = value

        End Set
    End Property
    Public Property TempPath As String
        Get
            Return mtxt_TempPath

        End Get
        Set(ByVal value As String)
            mtxt_TempPath = value
        End Set
    End Property
    ''' <summary>
    ''' The DAO is created at once so ConnectionString can be assigned right after construction.
    ''' </summary>
    Sub New()
        mobj = New CLS_CertificadoDAO
    End Sub
    ''' <summary>
    ''' Chooses insert or update from a lookup by serial number and returns whatever the DAO call
    ''' returns.
    ''' </summary>
    Public Function Save(ByVal CertificadoInfo As CLS_CertificadoInfo) As Integer
        Try
            ' IsNewCertificateInfo returns True when a record with the same serial already exists,
            ' and it copies that record's Id onto CertificadoInfo. So the Not branch inserts a
            ' serial not yet stored (Id reset to 0), and the other branch updates the existing row
            ' under its stored Id.
            If Not IsNewCertificateInfo(CertificadoInfo) Then
                Save = mobj.Insert(CertificadoInfo)
            Else
                Save = mobj.Update(CertificadoInfo)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function SatCertificateTableExists() As Boolean
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'NAME: SatCertificateTableExists
        'DESCRIPTION: Checks if SAT Certificado Table exists
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        SatCertificateTableExists = mobj.SatCertificateTableExists()
    End Function
    ''' <summary>
    ''' Soft delete: the record is kept and rewritten with a negated Id and Active set to False,
    ''' e.g. Id 12 is written back as -12.
    ''' </summary>
    Public Function Delete(ByVal CertificadoInfo As CLS_CertificadoInfo) As Integer
        Try
            ' Like the readers below, this builds a new DAO from the current connection string
            ' before using it.
            mobj = New CLS_CertificadoDAO With {.ConnectionString = mobj.ConnectionString}

            CertificadoInfo.Id = CertificadoInfo.Id * -1
            CertificadoInfo.Active = False
            Delete = mobj.Update(CertificadoInfo)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the DAO to pick the certificate active on the invoice date.
    ''' </summary>
    Public Function GetCertificadoActivo(ByVal InvoiceDate As Date) As CLS_CertificadoInfo
        Try
            GetCertificadoActivo = mobj.GetCertificadoActivo(InvoiceDate)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetCertificado(ByVal IdCertificado As Integer) As CLS_CertificadoInfo
        Try
            mobj = New CLS_CertificadoDAO With {.ConnectionString = mobj.ConnectionString}

            GetCertificado = mobj.GetCertificado(IdCertificado)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the DAO's table as is, from a fresh DAO on the current connection string.
    ''' </summary>
    Public Function GetCertificadosTable() As DataTable
        Try
            mobj = New CLS_CertificadoDAO With {.ConnectionString = mobj.ConnectionString}

            GetCertificadosTable = mobj.GetCetificadosTable()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetCertificadosSATTable() As DataTable
        Try
            mobj = New CLS_CertificadoDAO With {.ConnectionString = mobj.ConnectionString}

            GetCertificadosSATTable = mobj.GetListadoCertificatesSAT
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the serial number is already stored. As a side effect it sets
    ''' CertificateInfo.Id to the stored Id, or to 0 when nothing is found, which Save depends on
    ''' before calling Update or Insert.
    ''' </summary>
    Private Function IsNewCertificateInfo(ByVal CertificateInfo As CLS_CertificadoInfo) As Boolean
        Try
            mobj = New CLS_CertificadoDAO With {.ConnectionString = mobj.ConnectionString}
            Dim CertInfo As CLS_CertificadoInfo

            CertInfo = mobj.GetCertificadoBySerial(CertificateInfo.SerialNumber)
            If Not CertInfo Is Nothing Then
                CertificateInfo.Id = CertInfo.Id
                Return True
            Else
                CertificateInfo.Id = 0
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Writes the certificate file into TempPath and returns its path. When a file already exists
    ''' at that path, it is reused without reading the database.
    ''' </summary>
    Public Function RestoreCertificadoFileFromDb(ByVal CertificadoInfo As CLS_CertificadoInfo) As String
        Try
            'Valida que exista la carpeta temporal
            Dim objCompania As New DefaultBooks.CLS_CompaniaBAL With {.ConnectionString = Me.ConnectionString}

            ' Company data must exist before any file work. Otherwise this throws the no-company
            ' message, which the outer Catch then wraps.
            If objCompania.GetCompaniaInfo Is Nothing Then
                Throw New Exception(MOD_Mensajes.Msg_NoCompania)
            End If

            If Not Directory.Exists(Me.TempPath) Then
                Directory.CreateDirectory(Me.TempPath)
            End If
            ' The file name is the Msg_CertificadoName format filled with the serial number and
            ' Id, so each record gets its own file.
            Dim sPath As String = Path.Combine(Me.TempPath, String.Format(MOD_Mensajes.Msg_CertificadoName, CertificadoInfo.SerialNumber, CertificadoInfo.Id.ToString))

            'Que no lo genere de nuevo si ya existe
            If Not File.Exists(sPath) Then
                Dim bytesFile As Byte() = mobj.GetCertificadoFileFromDb(CertificadoInfo)
                If Not bytesFile Is Nothing Then
                    CLS_FileAccess.WriteFile(sPath, bytesFile)
                Else
                    ' When the DAO returns no bytes, the returned path points at the
                    ' revoked-certificate name inside TempPath, and nothing is written there.
                    sPath = Path.Combine(Me.TempPath, MOD_Mensajes.Msg_CertificadoRevoked)
                End If
            End If

            Return sPath
        Catch ex As Exception
            ' Every failure, including the no-company case, is rethrown as a new exception whose
            ' text embeds the original message.
            Throw New Exception(String.Format(MOD_Mensajes.Error_AuxiliarNoPudoRestaurarseDeBase, ex.Message))
        End Try
    End Function

    Public Function CheckIfBookExists() As Boolean
        Try
            Dim sBookName As String
            Dim bResult As Boolean = True

            ' The book name is Msg_CertificadoBookName formatted with the DAO's BookName.
            ' CreateBook builds the same name, so both methods refer to the same book.
            sBookName = String.Format(Msg_CertificadoBookName, CLS_CertificadoDAO.BookName)
            ' bResult stays True, so the result equals the book existence check.
            Return New CLS_Book With {.ConnectionString = Me.ConnectionString}.ChkifBookExists(sBookName) And (bResult)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the new book id, or 0 when the book already exists, because bookId then keeps its
    ''' default.
    ''' </summary>
    Public Function CreateBook() As Integer
        Try
            Dim sBookName As String
            Dim bookId As Integer

            'CREATE BOOK
            sBookName = String.Format(Msg_CertificadoBookName, CLS_CertificadoDAO.BookName)
            ' Creates the book only when it is missing, passing the name, the auxiliary
            ' description and the current connection string to the creation helper.
            If Not New CLS_Book With {.ConnectionString = Me.ConnectionString}.ChkifBookExists(sBookName) Then
                bookId = MOD_Funciones.CreateBook(sBookName, Msg_AuxiliaryBkDescription, True, False, 370, ConnectionString)
                If bookId > 0 Then
                    Dim objBook As New CLS_CertificadoDAO
                End If


            End If
            Return bookId
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function CheckFields() As Integer
        Dim Result As Integer
        Result = 1
    End Function
    ''' <summary>
    ''' Returns String.Empty when the certificate number is listed for the RFC and the emission date
    ''' falls inside its validity range. Otherwise it returns a Spanish message explaining the
    ''' rejection.
    ''' </summary>
    Public Function CertificateIsValidForSAT(
          ByVal emisorRFC As String,
          ByVal numCertificado As String,
          ByVal fechaEmisionCFD As Date
    ) As String
        Dim res As String = String.Empty
        Dim i As Integer = 0

        ' Get certificates from SAT table
        Dim dao As CLS_CertificadoDAO = New CLS_CertificadoDAO With {.ConnectionString = Me.ConnectionString}
        Dim dt As DataTable = dao.GetCertificatesSATbyRFC(emisorRFC)

        Dim dRows As DataRow()
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                ' Rows with Sta 2 or 5 are dropped before the search, in line with the comment
                ' below about replaced certificates.
                dRows = dt.Select("Sta NOT IN (2, 5)")

                'Que exista en la tabla de SAT y no haya sido reemplazado por otro
                If Not dRows Is Nothing AndAlso dRows.Length > 0 Then
                    ' Scans every remaining row. A matching number whose range covers the date
                    ' returns at once. A matching number out of range sets the not-valid message.
                    ' A non-matching row sets the no-valid-serial message only while res is still
                    ' empty, so a later out-of-range match overwrites it but not the reverse.
                    For i = 0 To dRows.Length - 1
                        If dRows(i)("Certificado_No").ToString.Trim = numCertificado Then
                            ' Dates are compared as text: the trimmed range columns against the
                            ' emission date formatted as yyyy-MM-dd HH:mm:ss. This gives
                            ' chronological order only when the stored text follows that same
                            ' pattern. Both bounds are inclusive.
                            If (dRows(i)("VigenciaDel").ToString.Trim <= Format(fechaEmisionCFD, "yyyy-MM-dd HH:mm:ss")) And _
                                     (dRows(i)("VigenciaAl").ToString.Trim >= Format(fechaEmisionCFD, "yyyy-MM-dd HH:mm:ss")) Then
                                Return String.Empty
                            Else
                                res = "El Número de serie especificado no se encuentra vigente ante el SAT."
                            End If
                        ElseIf String.IsNullOrEmpty(res) Then
                            res = "No se especificó número de serie válido."
                        End If
                    Next
                Else
                    res = "No hay registro de número de certificado en el SAT."
                End If
            Else
                ' A table with no rows and a null table (below) both produce the same query-failed
                ' message.
                res = "La consulta de vigencia de número de certificado no se pudo ejecutar en el SAT; espere unos minutos e intente generar nuevamente la factura. No se registró en el SAT."
            End If
        Else
            res = "La consulta de vigencia de número de certificado no se pudo ejecutar en el SAT; espere unos minutos e intente generar nuevamente la factura. No se registró en el SAT."
        End If

        Return res
    End Function

    ''' <summary>
    ''' Variant that filters by certificate number inside the DataTable and treats RFCs matching the
    ''' regex differently. The result follows the same rule: empty means accepted.
    ''' </summary>
    Public Function CertificateIsValidForSATEx(
          ByVal emisorRFC As String,
          ByVal numCertificado As String,
          ByVal fechaEmisionCFD As Date
    ) As String
        Dim res As String = String.Empty
        Dim i As Integer = 0
        Dim re As Regex
        Dim dao As CLS_CertificadoDAO
        Dim dt As DataTable

        ' Matches an RFC beginning with P, four digits, C, two digits, M, two digits and D, two
        ' digits. The pattern is anchored only at the start, so anything may follow.
        re = New Regex("^P(\d\d\d\d)C(\d\d)M(\d\d)D(\d\d)") ' Verificacion de RFCs ficticios
        dao = New CLS_CertificadoDAO() With {.ConnectionString = Me.ConnectionString}

        If (re.IsMatch(emisorRFC)) Then
            ' Get certificates from SAT table
            dt = dao.GetCertificatesSATbyRFC(emisorRFC)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Keeps rows whose Certificado_No equals the given number and whose Sta is 0, 1, 3
                ' or 4. A null number becomes empty, and single quotes are doubled so they stay
                ' inside the filter literal.
                Dim objSATRows As DataRow() = dt.Select(String.Format("Certificado_No = '{0}' AND Sta IN (0, 1, 3, 4)", If(numCertificado, String.Empty).Replace("'", "''")))
                If Not objSATRows Is Nothing AndAlso objSATRows.Length > 0 Then
                    ' i is still 0, so only the first matching row's range is checked,
                    ' inclusively, using the same text comparison as CertificateIsValidForSAT.
                    If (objSATRows(i)("VigenciaDel").ToString.Trim <= Format(fechaEmisionCFD, "yyyy-MM-dd HH:mm:ss")) AndAlso (objSATRows(i)("VigenciaAl").ToString.Trim >= Format(fechaEmisionCFD, "yyyy-MM-dd HH:mm:ss")) Then
                        Return String.Empty
                    Else
                        Return "El Número de serie especificado o la versión de CFDI utilizada no se encuentran vigentes ante el SAT."
                    End If
                Else
                    ' For these RFCs, a missing row is accepted when the emission year is 2014 or
                    ' later, and rejected with the query-failed message for earlier years. A
                    ' missing table below follows the same rule.
                    If Year(fechaEmisionCFD) >= 2014 Then
                        Return String.Empty
                    Else
                        Return "La consulta de vigencia de número de certificado no se pudo ejecutar en el SAT; espere unos minutos e intente generar nuevamente la factura. No se registró en el SAT."
                    End If
                End If
            Else
                If Year(fechaEmisionCFD) >= 2014 Then
                    Return String.Empty
                Else
                    Return "La consulta de vigencia de número de certificado no se pudo ejecutar en el SAT; espere unos minutos e intente generar nuevamente la factura. No se registró en el SAT."
                End If
            End If
        Else
            ' Get certificates from SAT table
            dt = dao.GetCertificatesSATbyRFC(emisorRFC)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim objSATRows As DataRow() = dt.Select(String.Format("Certificado_No = '{0}' AND Sta IN (0, 1, 3, 4)", If(numCertificado, String.Empty).Replace("'", "''")))
                'Que exista en la tabla de SAT y no haya sido reemplazado por otro
                If Not objSATRows Is Nothing AndAlso objSATRows.Length > 0 Then
                    ' Here the test is inverted: a date before VigenciaDel or after VigenciaAl is
                    ' rejected, and an in-range date falls through to the empty result at the end.
                    If (objSATRows(i)("VigenciaDel").ToString.Trim > Format(fechaEmisionCFD, "yyyy-MM-dd HH:mm:ss")) OrElse (objSATRows(i)("VigenciaAl").ToString.Trim < Format(fechaEmisionCFD, "yyyy-MM-dd HH:mm:ss")) Then
                        Return "El Número de serie especificado o la versión de CFDI utilizada no se encuentran vigentes ante el SAT."
                    End If
                Else
                    ' Unlike the regex branch, a missing matching row is rejected whatever the
                    ' emission year.
                    Return "No se especificó número de serie válido."
                End If
            Else
                Return "La consulta de vigencia de número de certificado no se pudo ejecutar en el SAT; espere unos minutos e intente generar nuevamente la factura. No se registró en el SAT."
            End If
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns True when the fourth character of the value's text is not numeric. For example, text
    ''' starting with four digits gives False.
    ''' </summary>
    Private Function validateCertificateEndTime(ByVal value As Object) As Boolean
        Try
            Dim yearStr = Mid(value, 1, 4)

            Return Not (IsNumeric(Mid(value, 4, 1)))
        Catch ex As Exception
            Console.WriteLine(String.Format("Error_DateFormatFromRangeInvalid", ex.Message))
            Throw New Exception(String.Format("Error_DateFormatFromRangeInvalid", ex.Message))
        End Try
    End Function

    'AlterTableCertificateTable
    Public Sub AlterTableCertificateTable()
        ' Runs the table change on a new DAO built from the current connection string, leaving
        ' mobj untouched.
        Dim objDao As New CLS_CertificadoDAO With {.ConnectionString = Me.ConnectionString}
        objDao.AlterTableCertificateTable()
    End Sub
    ''' <summary>
    ''' Builds the definition of the internal certificate book: an open internal book starting at
    ''' folio 1, last user set to the current login, plus a template of six header fields.
    ''' </summary>
    Public Function GetCertificateBookStructure(ByVal _AssemblyName As String) As CLS_BookStructure
        Try
            Dim bookName As String = Msg_CertificadoBookName
            Dim bookInfo As New CLS_BookInfo
            With bookInfo
                .ActualFolio = 1
                .InitialFolio = 1
                .LastUser = gUsuario.Login
                .Name = CLS_CertificadoDAO.BookName
                .Description = Msg_AuxiliaryBkDescription
                .Status = CLS_BookInfo.eStatus.Open
                .IsInternalBook = True
            End With
            Dim objTemplateFields As New CLS_Template_Field_Collection
            Dim objTemplateField As CLS_Template_Fields
            ' Fields are stacked in one column at X 5, with Y rising by 20 (5 to 105) and TabIndex
            ' by 5 (0 to 25). This sets both the top-to-bottom layout and the tab order.
            objTemplateField = New CLS_Template_Fields
            objTemplateField.Coord_X = 5
            objTemplateField.Coord_Y = 5
            objTemplateField.Description = Msg_Description
            objTemplateField.Documentation = Msg_SpecificDocDescription
            objTemplateField.FieldName = Msg_FieldNameCertName
            objTemplateField.FieldType = TYP_STRING
            objTemplateField.isMandatory = True
            objTemplateField.Length = 50
            objTemplateField.Letter = String.Empty
            objTemplateField.Read_Only = False
            objTemplateField.SectionType = SEC_ENCABEZADO
            objTemplateField.TabIndex = 0
            objTemplateFields.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields
            objTemplateField.Coord_X = 5
            objTemplateField.Coord_Y = 25
            objTemplateField.Description = Msg_CertNumber
            objTemplateField.Documentation = Msg_SpecificDocSerialNumber
            objTemplateField.FieldName = Msg_FieldNameCertNumber
            objTemplateField.FieldType = TYP_STRING
            objTemplateField.isMandatory = True
            objTemplateField.Length = 0
            objTemplateField.Letter = String.Empty
            objTemplateField.Read_Only = False
            objTemplateField.SectionType = SEC_ENCABEZADO
            objTemplateField.TabIndex = 5
            objTemplateFields.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields
            objTemplateField.Coord_X = 5
            objTemplateField.Coord_Y = 45
            objTemplateField.Description = Msg_ValidFrom
            objTemplateField.Documentation = Msg_SpecificDocValidFrom
            objTemplateField.FieldName = Msg_FieldNameValidFrom
            objTemplateField.FieldType = TYP_DATETIME
            objTemplateField.isMandatory = True
            objTemplateField.Length = 0
            objTemplateField.Letter = String.Empty
            objTemplateField.Read_Only = False
            objTemplateField.SectionType = SEC_ENCABEZADO
            objTemplateField.TabIndex = 10
            objTemplateFields.Add(objTemplateField)

            objTemplateField = New CLS_Template_Fields
            objTemplateField.Coord_X = 5
            objTemplateField.Coord_Y = 65
            objTemplateField.Description = Msg_ValidTo
            objTemplateField.Documentation = Msg_SpecificDocValidTo
            objTemplateField.FieldName = Msg_FieldNameValidTo
            objTemplateField.FieldType = TYP_DATETIME
            objTemplateField.isMandatory = True
            objTemplateField.Length = 0
            objTemplateField.Letter = String.Empty
            objTemplateField.Read_Only = False
            objTemplateField.SectionType = SEC_ENCABEZADO
            objTemplateField.TabIndex = 15
            objTemplateFields.Add(objTemplateField)

            ' Multiline text field, up to 4000 characters long and 500 wide.
            objTemplateField = New CLS_Template_Fields
            objTemplateField.Coord_X = 5
            objTemplateField.Coord_Y = 85
            objTemplateField.Description = Msg_Auxiliaries
            objTemplateField.Documentation = Msg_SpecificDocAuxiliaries
            objTemplateField.FieldName = Msg_FieldNameAuxiliaries
            objTemplateField.FieldType = TYP_STRING
            objTemplateField.MultiLine = True
            objTemplateField.isMandatory = True
            objTemplateField.Length = 4000
            objTemplateField.Letter = String.Empty
            objTemplateField.Read_Only = False
            objTemplateField.SectionType = SEC_ENCABEZADO
            objTemplateField.TabIndex = 20
            objTemplateField.Width = 500
            objTemplateFields.Add(objTemplateField)

            ' Boolean field whose default value and letter come from the SAT message constants.
            objTemplateField = New CLS_Template_Fields
            objTemplateField.Coord_X = 5
            objTemplateField.Coord_Y = 105
            objTemplateField.DefaultValue = Msg_VigenteSAT
            objTemplateField.Description = Msg_VigenciaSAT
            objTemplateField.Documentation = Msg_SpecificDocVigenciaSAT
            objTemplateField.FieldName = Msg_FieldNameVigenciaSAT
            objTemplateField.FieldType = TYP_BOOLEAN
            objTemplateField.isMandatory = True
            objTemplateField.Length = 50
            objTemplateField.Letter = Msg_SatStatus
            objTemplateField.Read_Only = False
            objTemplateField.SectionType = SEC_ENCABEZADO
            objTemplateField.TabIndex = 25
            objTemplateField.Width = 112
            objTemplateFields.Add(objTemplateField)

            Dim objTemplate = New CLS_Template
            With objTemplate

                .Description = bookInfo.Name
                .Fields = objTemplateFields
                ' The template version comes from MOD_Constantes.BookTemplateVersion, not from
                ' this class's TemplateVersion constant.
                .Version = MOD_Constantes.BookTemplateVersion

            End With
            Return (New CLS_BookStructure(_AssemblyName, bookInfo, bookName, objTemplate))
        Catch ex As Exception
            ' Any failure is written to the console and rethrown with the book-loading error text
            ' in front of the original message.
            Dim msg As String = MOD_Mensajes.Error_CargaBibliaLibros + ex.Message
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Checks the certificates expiration date and sends a notification 2 months before 
    ''' </summary>
    Public Function NotifyCertificateExpiration(ByVal CertificateInfo As CLS_CertificadoInfo, GeneralCfg As CLS_EstuderConfigurationInfo) As Boolean

        ' Returns True only when an email was sent and its send time saved. Every other path,
        ' including a failed send, ends with the Boolean default False.
        Dim expiration As Date = CertificateInfo.ValidTo
        Dim dNow As Date = Now
        ' Acts only when ValidTo is less than two months from now; an already expired certificate
        ' also qualifies.
        If expiration < dNow.AddMonths(2) Then
            If Not String.IsNullOrEmpty(GeneralCfg.AdministratorEmail) Then
                'Si ya se envio mensaje, se continua a la creacion de la factura
                Dim pvBAL As CLS_ProjectVariableBAL = New CLS_ProjectVariableBAL
                Dim pvInfo As CLS_ProjectVariableInfo = pvBAL.GetProjectVariable(
                        Msg_ProgramName,
                        Msg_SectionName,
                        Msg_VariableName_CertBackup
                    )
                Dim lastfd As Date
                If Not pvInfo Is Nothing Then
                    ' Only the date part of the stored send time is kept, so the next test
                    ' compares calendar days.
                    lastfd = New Date(pvInfo.FechaValue.Year, pvInfo.FechaValue.Month, pvInfo.FechaValue.Day)
                End If
                ' Sends at most one email per day: it goes ahead when no send was ever recorded or
                ' the last send was on a different day.
                If pvInfo Is Nothing OrElse lastfd <> New Date(Now.Year, Now.Month, Now.Day) Then
                    Try
                        ' The days-left figure is DateDiff in days from now to ValidTo. A
                        ' certificate ending about 30 days from now reports about 30, and the
                        ' figure turns negative once ValidTo has passed.
                        CLS_Email.SendEmailMessage(
                                    GeneralCfg.SmtpServer,
                                    GeneralCfg.SmtpPort,
                                    GeneralCfg.SmtpLogin,
                                    GeneralCfg.SmtpPass,
                                    GeneralCfg.SmtpLogin,
                                    Msg_CertExpirationSubject,
                                    {GeneralCfg.AdministratorEmail},
                                    Msg_CertExpirationBody,
                                    String.Format(
                                        Msg_CertExpirationMessage,
                                        CertificateInfo.SerialNumber,
                                        DateDiff(DateInterval.Day, Now, CertificateInfo.ValidTo)
                                    ),
                                    True,
                                    True,
                                    Nothing,
                                    GeneralCfg.SmtpSSL
                                )
                        ' The first send creates the project variable under the same program,
                        ' section and variable names used in the lookup, typed as a date-time.
                        If pvInfo Is Nothing Then
                            pvInfo = New CLS_ProjectVariableInfo With {
                                        .ProgramName = Msg_ProgramName,
                                        .SectionName = Msg_SectionName,
                                        .VariableName = Msg_VariableName_CertBackup,
                                        .ValueType = TYP_DATETIME
                                    }
                        End If
                        ' Saves the send time so later calls on the same day skip the email.
                        ' Errors from sending or saving are swallowed by the Catch below.
                        pvInfo.FechaValue = Now
                        pvBAL.Save(pvInfo)
                        Return True
                    Catch
                        'Nothing
                    End Try
                End If
            End If
        End If
    End Function

End Class
End Namespace
