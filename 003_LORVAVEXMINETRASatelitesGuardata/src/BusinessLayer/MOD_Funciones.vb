Imports System.IO
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace BusinessLayer
    ''' <summary>
    ''' Modulo con las funciones de uso general en los objetos de negocio
    ''' </summary>
    ''' <remarks></remarks>
    Public Module MOD_Funciones

#Region " MODULO "

        ''' <summary>
        ''' This looks the book up by name on the given connection and returns the trimmed Tabla of
        ''' the first match. A blank name or no match gives String.Empty, never Nothing.
        ''' </summary>
        Public Function GetHeaderTableNameConcentrador(ByVal BookName As String, ByVal conString As String) As String
            Dim dt As New DataTable

            Try
                If BookName IsNot Nothing AndAlso BookName.Trim() <> String.Empty Then
                    ' Doubling single quotes keeps a name such as Book's inside one SQL literal.
                    Dim sql As String = String.Format("SELECT Tabla FROM dbo.EB01_LIBROS WHERE Nombre_Lib = '{0}'", BookName.Replace("'", "''"))
                    Dim oDb As New LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CLS_BaseDataObject
                    dt = CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(sql, conString)

                    If dt IsNot Nothing Then
                        If (dt.Rows.Count > 0) Then
                            Return dt.Rows(0)("Tabla").ToString().Trim()
                        End If
                    End If
                End If

                Return String.Empty
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' This is the same lookup by No_Lib. An id of 0 or less returns String.Empty without
        ''' querying.
        ''' </summary>
        Public Function GetHeaderTableNameConcentrador(ByVal BookId As Integer, ByVal conString As String) As String
            Dim dt As DataTable


            Try
                If BookId > 0 Then
                    ' se busca la info del libro
                    dt = CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT Tabla FROM dbo.EB01_LIBROS WHERE No_Lib = {0}", BookId.ToString()), conString)

                    If dt IsNot Nothing Then
                        If (dt.Rows.Count > 0) Then
                            Return dt.Rows(0)("Tabla").ToString().Trim()
                        End If
                    End If
                End If

                Return String.Empty
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Regresa el schema de la tabla maestra de un libro
        ''' </summary>
        ''' <param name="BookName">Nombre del libro</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetHeaderTableSchema(ByVal BookName As String) As DataTable

            ' This returns a table with the header table's columns and no rows, since TOP 0 reads
            ' only the schema. It returns Nothing when the name is blank or has no table. The
            ' query always uses the system connection string.
            Dim dt As DataTable = Nothing
            Dim sql As String
            Dim tableName As String
            Try

                Dim oData As DataTable = Nothing
                'Busca el nombre de la tabla donde estan datos
                If BookName IsNot Nothing AndAlso BookName.Trim() <> String.Empty Then
                    'Obtener nombre de tabla del libro
                    tableName = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA().GetHeaderTableName(BookName)

                    If tableName IsNot Nothing Then
                        If tableName.Trim() <> String.Empty Then
                            dt = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 0 * FROM {0}", tableName), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                        End If
                    End If
                End If


                Return dt
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Regresa el schema de la tabla de detalle de un libro
        ''' </summary>
        ''' <param name="BookName">Nombre del libro</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetDetailsTableSchema(ByVal BookName As String) As DataTable

            ' This matches GetHeaderTableSchema for the detail table. It returns Nothing when the
            ' name is blank or has no detail table.
            Dim dt As DataTable = Nothing

            Try

                Dim detailTableName As String
                Dim oData As DataTable = Nothing
                Dim sql As String
                'Busca el nombre de la tabla donde estan datos
                If BookName IsNot Nothing AndAlso BookName.Trim() <> String.Empty Then
                    'Obtener nombre de tabla del libro
                    detailTableName = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA().GetDetailTableName(BookName)

                    If detailTableName IsNot Nothing Then
                        If detailTableName.Trim() <> String.Empty Then
                            sql = String.Format("SELECT TOP 0 * FROM {0}", detailTableName)
                            Dim baseData As New LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CLS_BaseDataObject()

                            dt = baseData.ExecuteDatatable(sql, Nothing, Nothing)
                        End If
                    End If
                End If


                Return dt
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' This returns No_Lib of the first book with this name. It returns 0 when the name is
        ''' blank or not found, so callers must treat 0 as not found.
        ''' </summary>
        Public Function GetBookIdConcentrador(ByVal BookName As String, ByVal conString As String) As Integer
            Dim dt As New DataTable

            Try
                If BookName IsNot Nothing AndAlso BookName.Trim() <> String.Empty Then
                    dt = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(String.Format("SELECT No_lib FROM dbo.EB01_LIBROS WHERE Nombre_Lib = '{0}'", BookName.Replace("'", "''")), conString)

                    If dt IsNot Nothing Then
                        If (dt.Rows.Count > 0) Then
                            Return CInt(dt.Rows(0)("No_Lib").ToString().Trim())
                        End If
                    End If
                End If

                Return 0
            Catch ex As Exception
                Throw ex
            End Try

        End Function


        ''' <summary>
        ''' Check if a field exists on the given book and if not then insert it
        ''' </summary>
        ''' <param name="nField"></param>
        ''' <param name="FieldType"></param>
        ''' <param name="FieldName"></param>
        ''' <param name="TemplateId"></param>
        ''' <param name="Documentation"></param>
        ''' <param name="Length"></param>
        ''' <returns></returns>
        ''' <remarks>Used by convertion only</remarks>
        Public Function CheckFieldinTemplate(ByVal nField As Integer, ByVal FieldType As FieldType, ByVal FieldName As String, _
                 ByVal TemplateId As Integer, ByVal Documentation As String, ByVal Length As Integer) As Integer
            ' The result is what Insert returns for a new field. It is 0 when a field with this
            ' name already exists in the template or the type is Clave, and -1 when anything
            ' throws. In the -1 case the message only goes to the console.
            Dim Success As Integer = 0

            Try

                ' Layout comes from the field's position: nField 3 gives Coord_Y 60 and Idx_Tab
                ' 12. CShort overflows once nField passes 1638 (1639 * 20 = 32780), and that ends
                ' in the catch with -1.
                Select Case FieldType
                    Case FieldType.Texto

                        Dim Docgral01 As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01() = _
                          LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.SimpleHelp_FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.Nombre = FieldName, .Cve_Doc = TemplateId})

                        ' The lookup example sets only Nombre and Cve_Doc. A field that already
                        ' exists is left as stored, even if the type, length or documentation
                        ' differ.
                        If Docgral01 Is Nothing OrElse Docgral01.Length = 0 Then

                            'if field not found then a new field must be inserted
                            Dim nuevougral As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.Coord_Y = CShort(nField * 20)}
                            nuevougral.Cve_Doc = TemplateId
                            nuevougral.Dato_Gen = FieldName
                            nuevougral.Documentacion = Documentation
                            nuevougral.Idx_Tab = CShort(nField * 4)
                            nuevougral.Longitud = CShort(Length)
                            nuevougral.Nombre = FieldName
                            nuevougral.O_Dato = "1"
                            nuevougral.Plantilla = TemplateId
                            nuevougral.Tipo_Sec = "E"
                            Dim gDato As Integer = nuevougral.Insert()

                            Success = gDato
                        End If

                    Case FieldType.Fecha

                        Dim Docgral02 As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01() = _
                            LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.SimpleHelp_FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.Nombre = FieldName, .Cve_Doc = TemplateId})

                        If Docgral02 Is Nothing OrElse Docgral02.Length = 0 Then

                            'if field not found then a new field must be inserted
                            Dim nuevougral As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.Coord_Y = CShort(nField * 20)}
                            nuevougral.Cve_Doc = TemplateId
                            nuevougral.Dato_Gen = FieldName
                            nuevougral.Documentacion = Documentation
                            nuevougral.Idx_Tab = CShort(nField * 4)
                            nuevougral.Longitud = CShort(Length)
                            nuevougral.Nombre = FieldName
                            nuevougral.O_Dato = "1"
                            ' Date and yes/no fields are stored in CLS_DOC_GRL01 like text fields.
                            ' F_Obs "1" here and "3" in the SINO case are what tell them apart;
                            ' text fields leave it unset.
                            nuevougral.F_Obs = "1"
                            nuevougral.Plantilla = TemplateId
                            nuevougral.Tipo_Sec = "E"
                            Dim gDato As Integer = nuevougral.Insert()

                            Success = gDato
                        End If

                    Case FieldType.SINO

                        Dim Docgral03 As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01() = _
                               LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.SimpleHelp_FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.Nombre = FieldName, .Cve_Doc = TemplateId})

                        If (Docgral03 Is Nothing OrElse Docgral03.Length = 0) Then
                            'if field not found then a new field must be inserted
                            Dim nuevougral As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.Coord_Y = CShort(nField * 20)}
                            nuevougral.Cve_Doc = TemplateId
                            nuevougral.Dato_Gen = FieldName
                            nuevougral.Documentacion = Documentation
                            nuevougral.F_Obs = "3"
                            nuevougral.Idx_Tab = CShort(nField * 4)
                            nuevougral.Longitud = CShort(Length)
                            nuevougral.Nombre = FieldName
                            nuevougral.O_Dato = "1"
                            nuevougral.Plantilla = TemplateId
                            nuevougral.Tipo_Sec = "E"

                            Success = nuevougral.Insert()

                        End If

                    Case FieldType.Numero

                        Dim Docnum03 As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Doc_Num03() = _
                            LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Doc_Num03.SimpleHelp_FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Doc_Num03 With {.Nombre = FieldName, .Cve_Doc = TemplateId})

                        ' Numeric fields go to CLS_Doc_Num03 and get no Longitud, so Length is not
                        ' used for them.
                        If (Docnum03 Is Nothing OrElse Docnum03.Length = 0) Then
                            'if field not found then a new field must be inserted
                            Dim numero As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Doc_Num03 With {.Coord_Y = CShort(nField * 20)}
                            numero.Cve_Doc = TemplateId
                            numero.Dato_Num = FieldName
                            numero.Documentacion = Documentation
                            numero.Idx_Tab = CShort(nField * 4)
                            numero.Nombre = FieldName
                            numero.O_Num = "1"
                            numero.Plantilla = TemplateId
                            numero.Tipo_Sec = "E"
                            Success = numero.Insert()
                        End If

                    Case FieldType.Clave

                End Select

            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
                Return -1
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' Check if a field exists on the given book and if not then insert it
        ''' </summary>
        ''' <param name="nField"></param>
        ''' <param name="FieldType"></param>
        ''' <param name="FieldName"></param>
        ''' <param name="TemplateId"></param>
        ''' <param name="Documentation"></param>
        ''' <param name="Length"></param>
        ''' <returns></returns>
        ''' <remarks>Used by convertion only</remarks>
        Public Function CheckFieldinTemplate(ByVal nField As Integer, ByVal FieldType As FieldType, ByVal FieldName As String,
            ByVal FieldDescription As String, ByVal TemplateId As Integer, ByVal Documentation As String, ByVal Length As Integer,
            ByVal Width As Integer, ByVal Mandatory As Boolean, ByVal HelpId As Integer, ByVal SearchField As String) As Integer

            ' Unlike the shorter overload, this one rethrows failures instead of returning -1. A
            ' yes/no field is stored like a date field, with F_Obs "3".
            Dim Success As Integer = 0

            Try
                Select Case FieldType
                    Case FieldType.Texto

                        Dim Docgral01 As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01() = _
                       LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.SimpleHelp_FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.Nombre = FieldName, .Cve_Doc = TemplateId})

                        If Docgral01 Is Nothing OrElse Docgral01.Length = 0 Then 'if field not found then a new field must be inserted
                            ' Dato_Gen gets FieldDescription here, not FieldName as in the shorter
                            ' overload. Width and C_Dato are set only for text fields.
                            Dim nuevougral As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.CmpBase = SearchField, .Coord_Y = CShort(nField * 20)}
                            nuevougral.Cve_Doc = TemplateId
                            nuevougral.Dato_Gen = FieldDescription
                            nuevougral.Documentacion = Documentation
                            nuevougral.Idx_Tab = CShort(nField * 4)
                            nuevougral.Longitud = CShort(Length)
                            nuevougral.Nombre = FieldName
                            nuevougral.O_Dato = "1"
                            nuevougral.Plantilla = TemplateId
                            nuevougral.Tipo_Sec = "E"
                            nuevougral.Width = CShort(Width)
                            ' This replaces the "1" assigned above: mandatory fields get "1" and
                            ' optional ones "3". O_Num follows the same rule for numbers.
                            nuevougral.O_Dato = IIf(Mandatory, "1", "3")
                            nuevougral.C_Dato = HelpId

                            Dim gDato As Integer = nuevougral.Insert()

                            Success = gDato
                        End If

                    Case FieldType.Fecha

                        Dim Docgral02 As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01() = _
                           LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.SimpleHelp_FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.Nombre = FieldName, .Cve_Doc = TemplateId})

                        'if field not found then a new field must be inserted
                        If (Docgral02 Is Nothing OrElse Docgral02.Length = 0) Then
                            Dim nuevougral As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.CmpBase = SearchField, .Coord_Y = CShort(nField * 20)}
                            nuevougral.Cve_Doc = TemplateId
                            nuevougral.Dato_Gen = FieldDescription
                            nuevougral.Documentacion = Documentation
                            nuevougral.Idx_Tab = CShort(nField * 4)
                            nuevougral.Longitud = CShort(Length)
                            nuevougral.Nombre = FieldName
                            nuevougral.O_Dato = "1"
                            nuevougral.F_Obs = "1"
                            nuevougral.Plantilla = TemplateId
                            nuevougral.Tipo_Sec = "E"
                            nuevougral.O_Dato = IIf(Mandatory, "1", "3")

                            Dim gDato As Integer = nuevougral.Insert()

                            Success = gDato
                        End If

                    Case FieldType.Numero

                        Dim Docnum03 As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Doc_Num03() = _
                         LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Doc_Num03.SimpleHelp_FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Doc_Num03 With {.Nombre = FieldName, .Cve_Doc = TemplateId})

                        If (Docnum03 Is Nothing OrElse Docnum03.Length = 0) Then
                            'if field not found then a new field must be inserted
                            Dim numero As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_Doc_Num03 With {.CmpBase = SearchField, .Coord_Y = CShort(nField * 20)}
                            numero.Cve_Doc = TemplateId
                            numero.Dato_Num = FieldDescription
                            numero.Documentacion = Documentation
                            numero.Idx_Tab = CShort(nField * 4)
                            numero.Nombre = FieldName
                            numero.O_Num = "1"
                            numero.Plantilla = TemplateId
                            numero.Tipo_Sec = "E"
                            numero.O_Num = IIf(Mandatory, "1", "3")
                            numero.C_Num = HelpId

                            Success = numero.Insert()
                        End If

                    Case FieldType.SINO

                        Dim Docgral03 As LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01() = _
                           LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01.SimpleHelp_FindBy(New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.Nombre = FieldName, .Cve_Doc = TemplateId})

                        'if field not found then a new field must be inserted
                        If (Docgral03 Is Nothing OrElse Docgral03.Length = 0) Then
                            Dim nuevougral As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_DOC_GRL01 With {.CmpBase = SearchField, .Coord_Y = CShort(nField * 20)}
                            nuevougral.Cve_Doc = TemplateId
                            nuevougral.Dato_Gen = FieldDescription
                            nuevougral.Documentacion = Documentation
                            nuevougral.Idx_Tab = CShort(nField * 4)
                            nuevougral.Longitud = CShort(Length)
                            nuevougral.Nombre = FieldName
                            nuevougral.F_Obs = "3"
                            nuevougral.Plantilla = TemplateId
                            nuevougral.Tipo_Sec = "E"
                            nuevougral.O_Dato = IIf(Mandatory, "1", "3")

                            Success = nuevougral.Insert()
                        End If

                    Case FieldType.Clave

                End Select


            Catch ex As Exception
                Throw ex
            End Try

            Return Success
        End Function

        ''' <summary>
        ''' Crea un libro nuevo con la configuracion deseada
        ''' </summary>
        ''' <param name="BookName">Nombre del libro a crear</param>
        ''' <param name="Description">Descripcion del libro a crear</param>
        ''' <param name="IsForModule">Indica si el libro tiene detalle</param>
        ''' <returns>Id del libro creado</returns>
        ''' <remarks>Duplicate method</remarks>
        ''' <history>
        ''' 15-Feb-2013     Corrección a la creación de tablas internas
        ''' 15-Nov-2016     Revisar si existe seguimiento
        ''' </history>
        Public Function CreateBook(ByVal BookName As String, ByVal Description As String, ByVal IsForModule As Boolean, ByVal Interno As Boolean, ByVal HeaderHeight As Short, ByVal ConnectionString As String) As Integer
            ' The name check uses the ConnectionString argument. The inner call runs against the
            ' same connection string and passes the given Interno value. HeaderHeight only sets
            ' the template's panel height.
            Try
                If Not (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Book() With {.ConnectionString = ConnectionString}).ChkifBookExists(BookName) Then
                    Dim oTemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template
                    oTemplate.Description = BookName
                    oTemplate.PnlHeight = HeaderHeight
                    oTemplate.TemplateType = CoreFoundation.eBook.EntityObjects.CLS_TemplateInfo.eType.Consecutivo
                    Dim ResTemplate As Integer = oTemplate.Save
                    oTemplate.Id = ResTemplate
                    ' A result of 0 passes this check, but the inner overload then rejects
                    ' Template.Id 0 with "Couldn't find a valid template".
                    If ResTemplate < 0 Then
                        Throw New Exception("Couldn't create book template")
                    End If
                    Return CreateBook(BookName, Description, IsForModule, oTemplate, Interno, ConnectionString)
                Else
                    Throw New Exception("Ya existe una libro con el mismo nombre")
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Crea un libro nuevo con la configuracion deseada
        ''' </summary>
        ''' <param name="BookName">Nombre del libro a crear</param>
        ''' <param name="Description">Descripcion del libro a crear</param>
        ''' <param name="IsForModule">Indica si el libro tiene detalle</param>
        ''' <param name="Template">Plantilla del libro</param>
        ''' <returns>Id del libro creado</returns>
        ''' <remarks>Duplicate method</remarks>
        ''' <history>
        ''' 15-Feb-2013     Corrección a la creación de tablas internas
        ''' 15-Nov-2016     Revisar si existe seguimiento
        ''' </history>
        Public Function CreateBook(ByVal BookName As String, ByVal Description As String, ByVal IsForModule As Boolean, ByVal Template As CoreFoundation.eBook.BusinessLayer.CLS_Template, ByVal Interno As Boolean, ByVal ConnectionString As String) As Integer
            Try
                Dim oBook As New CoreFoundation.eBook.BusinessLayer.CLS_Book
                oBook.ConnectionString = ConnectionString

                ' The name is checked before anything is written, so a duplicate name throws
                ' without creating a record.
                If Not oBook.ChkifBookExists(BookName) Then
                    'Elements test
                    If Template IsNot Nothing AndAlso Template.Id > 0 Then

                        Dim oNewBook As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                        oNewBook.InitialFolio = 1
                        oNewBook.ActualFolio = 1
                        oNewBook.Description = Description    ' ENCABEZADO
                        oNewBook.IsInternalBook = Interno
                        oNewBook.IsForModule = IsForModule
                        oNewBook.Name = BookName
                        oNewBook.TemplateId = Template.Id

                        ' Se guardan en la bitacora
                        Dim bookId As Integer = oBook.Save(oNewBook)

                        ' The book record is saved before its tables. If table creation fails
                        ' below, the saved record is not removed here. A negative id means the
                        ' save failed.
                        If bookId < 0 Then
                            Throw New Exception("Couldn't create book record")
                        End If

                        ' se crean las tablas con los campos fijos
                        If oBook.CreateNormalBookTables(oNewBook) < 0 Then
                            Throw New Exception("Couldn't create book tables")
                        End If

                        Return bookId

                    Else
                        Throw New Exception("Couldn't find a valid template")
                    End If
                Else
                    Throw New Exception("Ya existe una libro con el mismo nombre")
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Crea un libro nuevo con la configuracion deseada creando unicamente con los campos fijos
        ''' </summary>
        ''' <param name="BookName">Nombre del libro a crear</param>
        ''' <param name="Description">Descripcion del libro a crear</param>
        ''' <param name="IsMonthlyBook">Indica si el libro es un libro mensual</param>
        ''' <returns>Id del libro creado</returns>
        Public Function CreateBookOnlyWithFixedFields(ByVal BookName As String, ByVal Description As String,
                                                      ByVal IsMonthlyBook As Boolean, ByVal TemplateId As Integer, ByVal ConnectionString As String) As Integer
            ' This follows the same flow as CreateBook but takes a template id. It always sets
            ' IsForModule, and it builds only the fixed-field tables from the new book id.
            Try
                Dim oBook As New CoreFoundation.eBook.BusinessLayer.CLS_Book
                oBook.ConnectionString = ConnectionString

                If Not oBook.ChkifBookExists(BookName) Then
                    'Elements test
                    If TemplateId > 0 Then

                        Dim oNewBook As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo
                        oNewBook.InitialFolio = 1
                        oNewBook.ActualFolio = 1
                        oNewBook.Description = Description
                        oNewBook.isMonthlyBook = IsMonthlyBook
                        oNewBook.Name = BookName
                        oNewBook.TemplateId = TemplateId
                        oNewBook.IsForModule = True

                        ' Se guardan en la bitacora
                        Dim bookId As Integer = oBook.Save(oNewBook)

                        If bookId < 0 Then
                            Throw New Exception("Couldn't create book record")
                        End If

                        ' se crean las tablas con los campos fijos
                        If oBook.CreateBookTablesOnlyFixedFields(bookId) = False Then
                            ' This call reports failure as False, not as a negative number. The
                            ' book record saved above stays.
                            Throw New Exception("Couldn't create book tables")
                        End If

                        Return bookId

                    Else
                        Throw New Exception("Couldn't find a valid template")
                    End If
                Else
                    Throw New Exception("Ya existe una libro con el mismo nombre")
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region

#Region " FUNCIONES "
        ' Se agrega funcion para la validación de los horarios de carga
        Public Function gfncIsTimeValid(ByVal strTime As String, Optional ByVal strTimeOptional As Boolean = True) As Boolean
            ' After trimming and removing dashes, the input must be 5 to 8 characters long with a
            ' colon in the third position, as in "hh:mm" or "hh:mm:ss". Only hours and minutes are
            ' checked. In "08:30:15" the hour is "08", the minutes are "30", and the rest is
            ' ignored.
            Dim strHour As String
            Dim strMinutes As String
            strTime = Replace(Trim(strTime), "-", String.Empty)
            Dim strDelimiter As String = ":"

            ' A blank or dash-only value counts as valid only when strTimeOptional is True, which
            ' is the default.
            If strTime = String.Empty Then
                If strTimeOptional Then
                    Return True
                Else
                    Return False
                End If
            ElseIf Len(strTime) < 5 Or Len(strTime) > 8 Then
                Return False
            ElseIf strTime.Substring(2, 1) <> strDelimiter Then
                Return False
            Else
                strHour = strTime.Substring(0, 2)
                strMinutes = strTime.Substring(3, 2)
            End If

            ' The range checks compare numbers. Hours "00" to "23" and minutes "00"
            ' to "59" pass. Dashes were removed earlier, so a minus sign never reaches these
            ' checks.
            If Not (IsNumeric(strHour) And IsNumeric(strMinutes)) Then
                Return False
            ElseIf CDbl(strHour) < 0 Or CDbl(strMinutes) < 0 Then
                Return False
            ElseIf CDbl(strHour) < 0 Or CDbl(strHour) >= 24 Then
                Return False
            ElseIf CDbl(strMinutes) < 0 Or CDbl(strMinutes) >= 60 Then
                Return False
            Else
                Return True
            End If
        End Function


        Public Function CreateKey(ByVal ApplicationKey As String, ByVal UserName As String, Optional ByVal sFormat As String = "&&&&-&&&&-&&&&-&&&&", Optional ByVal ValidCharacters As String = "0123456789ABCDEFGHJKLMNPQRSTUVWXYZ") As String
            ' This string of characters was picked to avoid possible confusion between
            '  the letter 0 and O, the number 1 and the letter I, etc
            ' This function generates a key id associated to a user name an application
            '  key. First, it checks there is a user name. Then, it loops all number of
            '  digits in the key.  For each digit it takes a cyclic character from the 
            '  user name, encrypts it with the application key, use the resulted key to
            '  encrypt the user name character and then take a cyclic valid character from
            '  the key to stamp as part of the license key.
            Dim nDigit As Integer, ThisChar As String, Work
            Dim FirstChar As String, SecondChar As String, nCharPos As Integer, User_Name As String
            Dim CryptVal As String, KeyVal As String
            Dim Formatted As String

            CryptVal = String.Empty
            User_Name = String.Empty
            KeyVal = String.Empty

            ' It all starts with a user name, no name, no key :-)
            KeyVal = LCase(Trim(UserName))

            ' Only the character source is trimmed and lowercased. Len(UserName) below uses the
            ' raw argument, so "ABC" and "abc" give the same key but " abc" and "abc" do not. A
            ' blank name throws instead of returning an empty key.
            If Len(KeyVal) = 0 Then
                Throw New Exception("User Name required to generate a key")
            End If

            ' We will use the crypted version of the user name as the value in the key
            For nDigit = 1 To CountFormatDigits(sFormat)
                ' Get a character from the user name
                ThisChar = Mid(KeyVal, nDigit Mod Len(KeyVal) + 1, 1)

                ' Get a cycled character from the key
                FirstChar = Mid(ApplicationKey, nDigit Mod Len(ApplicationKey) + 1, 1)

                ' Use the key to convert this digit
                nCharPos = (Asc(FirstChar) * nDigit * Len(ApplicationKey) + 1) Mod Len(ValidCharacters) + 1
                ' Positions cycle through both strings. With a three-letter name, digits 1, 2, 3
                ' and 4 read name characters 2, 3, 1 and 2. Each "Mod ... + 1" keeps indexes
                ' 1-based for Mid, so the final index falls in 1 to 34 with the default alphabet.
                ' An empty ApplicationKey makes the Mod divide by zero and throw.
                SecondChar = Chr(Asc(ThisChar) Xor nCharPos)

                ' Use the user name to convert the key character
                nCharPos = (Asc(FirstChar) * nDigit * Len(UserName) + 1) Mod Len(ValidCharacters) + 1

                ' Convert the number to a valid character
                User_Name = (Asc(Chr(Asc(SecondChar) Xor nCharPos)) Xor Asc(FirstChar)) Mod Len(ValidCharacters) + 1

                ' Now stamp this digit
                CryptVal = CryptVal & Mid(ValidCharacters, User_Name, 1)
            Next

            ' Applies the format to the label
            Formatted = Format(CryptVal, sFormat)

            ' Format puts one generated character in each "&" placeholder. With the default mask,
            ' the 16 characters come back as four groups of four separated by dashes.
            Return Formatted

        End Function

        ''' <summary>
        ''' Only "&amp;" counts as a placeholder. The default mask gives 16, which is how many
        ''' characters CreateKey generates. A mask without "&amp;" gives an empty key.
        ''' </summary>
        Private Function CountFormatDigits(ByVal Mask As String) As Integer
            Dim i As Integer, nTally As Integer

            nTally = 0
            For i = 1 To Len(Mask)
                If Mid(Mask, i, 1) = "&" Then
                    nTally = nTally + 1
                End If
            Next i

            CountFormatDigits = nTally
        End Function

        ''' <summary>
        ''' Only Key is trimmed here, and the comparison ignores case. A blank user name or an empty
        ''' application key throws from CreateKey instead of returning False.
        ''' </summary>
        Public Function IsGoodKey(ByVal ApplicationKey As String, ByVal UserName As String, ByVal Key As String, Optional ByVal sFormat As String = "&&&&-&&&&-&&&&-&&&&", Optional ByVal ValidCharacters As String = "0123456789ABCDEFGHJKLMNPQRSTUVWXYZ") As Boolean
            ' This function checks whether a key is authentic or not. It generates a key
            ' based on the supplied user name and compares the generated key with the 
            ' given key. Notice that it only performs a case insensitive string comparison

            If Not LCase(Trim(Key)) = LCase(CreateKey(ApplicationKey, UserName, sFormat, ValidCharacters)) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' This returns the whole file as text, or Nothing with the exception message in ErrInfo.
        ''' ErrInfo is not cleared on success, so check the return value rather than ErrInfo.
        ''' </summary>
        Public Function GetFileContents(ByVal FullPath As String, Optional ByRef ErrInfo As String = "") As String

            Dim strContents As String
            Dim objReader As StreamReader

            Try

                objReader = New StreamReader(FullPath)
                strContents = objReader.ReadToEnd()
                objReader.Close()
                Return strContents
            Catch Ex As Exception
                ErrInfo = Ex.Message
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Pone los valores default a los campos nulos del XML importado
        ''' </summary>
        ''' <param name="dsXML"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SetNullToDefaultValues(ByVal dsXML As DataSet) As Integer

            ' This replaces DBNull and blank or whitespace-only values in every table. Strings get
            ' "", Int32, Decimal and Double get 0, dates get 1 Jan 2000 and booleans get False. It
            ' returns 1 on success and 0 on any exception, and changes made before the exception
            ' stay in the DataSet.
            Try
                Dim windowsColumn As DataColumn
                Dim windowsRow As DataRow
                If (dsXML IsNot Nothing) Then
                    If (dsXML.Tables.Count > 0) Then
                        For Each windowsTable As DataTable In dsXML.Tables
                            If windowsTable.Rows.Count > 0 Then
                                For Each windowsRow In windowsTable.Rows
                                    For Each windowsColumn In windowsTable.Columns
                                        If windowsRow(windowsColumn.ColumnName) Is DBNull.Value OrElse windowsRow(windowsColumn.ColumnName).ToString().Trim() = String.Empty Then
                                            Dim defaultDate As New Date(2000, 1, 1)
                                            If windowsColumn.DataType Is Type.GetType("System.String") Then
                                                windowsRow(windowsColumn.ColumnName) = ""
                                            ElseIf windowsColumn.DataType Is Type.GetType("System.Int32") Then
                                                windowsRow(windowsColumn.ColumnName) = 0
                                            ElseIf windowsColumn.DataType Is Type.GetType("System.DateTime") Then
                                                windowsRow(windowsColumn.ColumnName) = defaultDate
                                            ElseIf windowsColumn.DataType Is Type.GetType("System.Decimal") Then
                                                windowsRow(windowsColumn.ColumnName) = 0.0
                                            ElseIf windowsColumn.DataType Is Type.GetType("System.Double") Then
                                                windowsRow(windowsColumn.ColumnName) = 0.0
                                            ElseIf windowsColumn.DataType Is Type.GetType("System.Boolean") Then
                                                windowsRow(windowsColumn.ColumnName) = False
                                            ElseIf windowsColumn.DataType.IsValueType Then
                                                windowsRow(windowsColumn.ColumnName) = Activator.CreateInstance(windowsColumn.DataType)
                                            Else
                                                ' Any other column type is switched to String so ""
                                                ' can be stored. The new type applies to the whole
                                                ' column, not only to this row.
                                                windowsColumn.DataType = Type.GetType("System.String")
                                                windowsRow(windowsColumn.ColumnName) = ""
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        Next
                    End If
                End If

                Return 1
            Catch ex As Exception
                Return 0
            End Try

        End Function

        ''' <summary>
        ''' Valida el servidor es menor del MSSQL de 2005
        ''' </summary>
        ''' <param name="ClientSQLVersion"></param>
        ''' <returns></returns>
        Public Function SQLIsLowerThan2005(ByVal ClientSQLVersion As String) As Boolean
            ' Only the major version counts. "8.00.2039" gives 8 and True, while "9.00.1399" and
            ' "10.50.1600" give False. A non-numeric first part makes CInt throw.
            Dim aSQLVersion() As String = Split(ClientSQLVersion, ".")

            If Not aSQLVersion Is Nothing Then
                If (aSQLVersion.Length > 0) Then
                    If (CInt(aSQLVersion(0)) < 9) Then
                        Return True
                    End If
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Retorna la connection string de licencia del projectid
        ''' </summary>
        ''' <param name="ProjectId"></param>
        ''' <returns></returns>
        Public Function GetProjectConnectionString(ByVal ProjectId As Integer) As String
            ' A project id of 0 or less uses the system connection string. Otherwise the project
            ' is read locally first, then from the license service. The result is Nothing when
            ' neither finds a project with a positive Id or when anything throws.
            Dim loProject As CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo

            Try

                If ProjectId <= 0 Then
                    Return LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
                Else
                    Dim oLicense As New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy()

                    oLicense.LicenseServiceActive()

                    loProject = New CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().GetProjectFromSys(ProjectId)

                    If loProject Is Nothing Then
                        loProject = oLicense.GetProject(ProjectId)
                    End If

                    If Not loProject Is Nothing AndAlso loProject.Id > 0 Then
                        Return SqlHelper.BuildSQLConnectionString(loProject.EbookServer, loProject.EbookUser, loProject.EbookPassword, loProject.EbookDatabase)
                    End If

                End If

                Return Nothing
            Catch Ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Get a satellite alert should it exist based on teh projectid using an automatic misc connectionstring
        ''' </summary>
        ''' <param name="ProjectID"></param>
        ''' <param name="ProgramCode">Satellite program code</param>
        ''' <returns></returns>
        ''' <remarks>Usado por guardata, desktop y web</remarks>
        Public Function GetSatelliteAlert(ByVal ProjectID As Integer, ByVal ProgramCode As String) As String

            ' This falls back to the system connection string when no project is given or its
            ' connection string cannot be built.
            Dim ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            If ProjectID > 0 Then
                Dim loProjectConnectionString = GetProjectConnectionString(ProjectID)
                ' use project connectionstring if project is indicated
                If loProjectConnectionString IsNot Nothing Then
                    ConnectionString = loProjectConnectionString
                End If
            End If

            Return GetSatelliteAlert(ConnectionString, ProgramCode)


        End Function

        ''' <summary>
        ''' Get a satellite alert should it exist based on the program code using a given connectionstring
        ''' </summary>
        ''' <param name="ConnectionString">Connectionstring a usar</param>
        ''' <param name="ProgramCode">Satellite program code</param>
        ''' <returns></returns>
        ''' <remarks>Usado por guardata, desktop y web</remarks>
        Public Function GetSatelliteAlert(ByVal ConnectionString As String, ByVal ProgramCode As String) As String
            ' Nothing means the program was found and is active; any other value is a message to
            ' show. Lookup and connection errors also come back as a message, never as an
            ' exception.
            Dim oSatellite As CoreFoundation.Chk_Net.EntityObjects.CLS_SatelliteInfo

            Try

                oSatellite = (New CoreFoundation.Chk_Net.BusinessLayer.CLS_SatelliteBAL() With {.ConnectionString = ConnectionString}).GetSatellite(ProgramCode)

                If oSatellite Is Nothing Then
                    ' No esta encontrado el programa, no existe o no se ha podido conectar
                    Return String.Format("Programa no encontrado: {0}", ProgramCode)
                ElseIf Not oSatellite.IsActive Then
                    Return String.Format("El programa esta desactivado: {0}", ProgramCode)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return String.Format("Imposible encontrar informacion del programa: {0}", ex.Message)
            End Try


        End Function

        ''' <summary>
        ''' Alterar el tamaño de una columna varchar
        ''' </summary>
        ''' <param name="TableName"></param>
        ''' <param name="ColumnName"></param>
        ''' <param name="NewLength"></param>
        ''' <remarks></remarks>
        Public Sub AlterColumnVarchar(ByVal TableName As String, ByVal ColumnName As String, ByVal NewLength As Integer)

            Dim sSQL As String

            Try

                ' A blank table or column name, or a length of 0 or less, does nothing and raises
                ' no error.
                If (Not String.IsNullOrWhiteSpace(TableName) AndAlso Not String.IsNullOrWhiteSpace(ColumnName) AndAlso NewLength > 0) Then

                    sSQL = ""
                    sSQL = sSQL + String.Format("ALTER TABLE {0} ALTER COLUMN {1}", TableName, ColumnName)

                    ' Lengths up to 4000 keep an explicit size, so 250 gives "ALTER TABLE T ALTER
                    ' COLUMN C VARCHAR(250)". Anything larger becomes VARCHAR(MAX).
                    If (NewLength <= 4000) Then

                        sSQL = sSQL + String.Format(" VARCHAR({0})", NewLength)
                        sSQL += String.Format("", TableName, ColumnName, NewLength)

                    Else

                        sSQL += " VARCHAR(MAX)"
                        sSQL += String.Format("", TableName, ColumnName)

                    End If

                    SqlHelper.ExecuteNonQuery(sSQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                End If

            Catch ex As Exception

                ' The rethrown exception keeps only the message, with the method name in front.
                Throw New Exception(String.Format("MOD_Funciones.AlterColumnVarchar: {0}", ex.Message))

            End Try

        End Sub

        ''' <summary>
        ''' Lock a book
        ''' </summary>
        ''' <param name="BookName">Nombre del libro</param>
        ''' <param name="Id">Id del encabezado</param>
        ''' <param name="transaction">Transaccion existente</param>
        ''' <returns>Regresa la cantidad de registros bloqueados</returns>
        ''' <remarks></remarks>
        Public Function LockBookByUpdate(ByVal BookName As String, ByVal Id As Integer, ByVal transaction As CLS_SqlCommandWithTransaction) As Integer
            ' Both table names are looked up again from the book name. The update runs only when
            ' both are found; otherwise the function returns 0 without touching the database.
            Try
                Dim HeaderTable, DetailTable, sql As String
                With New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
                    'Find out the names of the header and detail tables (in case it was wrong)
                    HeaderTable = .GetHeaderTableName(BookName)
                    DetailTable = .GetDetailTableName(BookName)
                End With

                'Check for consistency before locking
                If Not String.IsNullOrWhiteSpace(HeaderTable) AndAlso Not String.IsNullOrWhiteSpace(DetailTable) Then

                    ' This marks the header row CERRADO, then rewrites each detail row's Id with
                    ' its own value. The second statement changes no data, but the update still
                    ' touches every detail row of this header inside the caller's transaction.
                    ' Both statements run as one batch.
                    sql = String.Format("UPDATE {0} SET FolStatus = '{2}' WHERE Id = {1}", HeaderTable, Id, "CERRADO")
                    sql = sql & String.Format("UPDATE {0} SET Id = {1} WHERE Id = {1}", DetailTable, Id)
                    Return transaction.ExecuteNonQuery(sql)

                End If

            Catch ex As Exception
                Throw New Exception(String.Format("MOD_Funciones.LockBookByUpdate: {0}", ex.Message))
            End Try
        End Function

#End Region

    End Module
End Namespace
