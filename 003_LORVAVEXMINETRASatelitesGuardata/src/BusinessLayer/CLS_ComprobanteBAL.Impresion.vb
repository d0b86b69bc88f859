Imports System.IO
Imports System.Xml.Serialization
Imports MinetraLogic
Imports A = Microsoft.VisualBasic.Strings
Imports I = Microsoft.VisualBasic.FileSystem
Imports J = System.IO.Directory
Imports L = System.Convert
Imports N = CFDFactory.Writer.TimbreWriter
Imports O = MinetraData
Imports P = System.Xml
Imports Q = Procnasa
Imports T = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports V = MinetraLogic.m_ErroresDAO
Imports W = LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports X = System.Data
Imports Z = CFDFactory.Writer
Imports CFDFactory = CFDFactory
Imports CFDLib
Imports CFDPackage
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObject


Namespace BusinessLayer
Partial Public Class CLS_ComprobanteBAL


#Region "SIMPLE DAF"

    ''' <summary>
    ''' Adjusts the dataset in place for the printed invoice and returns the same instance. Tags are
    ''' appended to RFC, phone and label fields, missing tables and columns are added, and addresses
    ''' and converted amounts are filled. Every append adds text again, so running this twice on one
    ''' dataset doubles the tags. If any step throws, the error is raised to the caller, and the
    ''' steps done so far stay applied to the dataset.
    ''' </summary>
    Private Function FillSimpleDataFactura(ByVal DsDatosFiscales As DataSet) As DataSet
        ' Every step below edits DsDatosFiscales itself rather than a copy, and the single Try
        ' wraps all of them. Any exception inside goes to the Catch at the end.
        Try
            ' Razon holds the tagged RFC built from TiposComprobantes. It stays empty when that
            ' table is missing or has no rows. The CFD branch for Tabla02 later writes it as it
            ' is, so in that case Tabla02 receives an empty RFC.
            Dim Razon As String = String.Empty
            ' TelefonoEmisor is filled only in the Comprobante block below, and only where the
            ' document type matches the CFDI tag. Otherwise it stays empty. The Emisor branches
            ' read it after that block, so the Comprobante step must run first for the phone to
            ' carry over.
            Dim TelefonoEmisor As String = String.Empty
            ' dr is reused to build the one new row for DomicilioFiscal, Tabla08 and Tabla09. Each
            ' use assigns it from that table's NewRow before any field is set.
            Dim dr As DataRow

            ' Looking up a table by name in a DataTableCollection returns Nothing when no table
            ' has that name. That is why each block tests IsNot Nothing before touching Rows.
            If DsDatosFiscales.Tables("TiposComprobantes") IsNot Nothing Then
                If DsDatosFiscales.Tables("TiposComprobantes").Rows.Count > 0 Then
                    ' The new RFC is the old RFC text, a space, then whatever ReplaceByDescripcion
                    ' returns for that same RFC under the RFC, padding and not-found tags from
                    ' ConfigMinetra. For example, an RFC of AAA and a returned text of X give "AAA
                    ' X". Only row 0 changes; any further rows keep their RFC.
                    Razon = DsDatosFiscales.Tables("TiposComprobantes")(0).Item("RFC") & " " & Me.m_ComprobanteDAO.ReplaceByDescripcion(ConfigMinetra.vTagRFC_ComprobantePDF, ConfigMinetra.vTagPADDOR_ComprobantePDF, ConfigMinetra.vTagNO_EXISTE_ComprobantePDF, DsDatosFiscales.Tables("TiposComprobantes")(0).Item("RFC").ToString)
                    ' Razon is also kept in the local for the Tabla02 RFC column further down, so
                    ' both places show the same tagged text.
                    DsDatosFiscales.Tables("TiposComprobantes")(0).Item("RFC") = Razon
                End If
            End If

            ' Comprobante having a row gates only the tag appends here. Later steps read
            ' Comprobante row 0 without this check, among them the Columna06 copy, the Tabla08 and
            ' Tabla09 addresses and the factor.
            If DsDatosFiscales.Tables("Comprobante") IsNot Nothing Then
                If DsDatosFiscales.Tables("Comprobante").Rows.Count > 0 Then
                    ' The document type is read from RazonSocial row 0 before the RazonSocial
                    ' check further down. So when Comprobante has a row, this line already needs
                    ' RazonSocial with at least one row. The test compares an Object with the CFDI
                    ' tag through late binding.
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF Then
                        ' Columna01 and Columna02 each get a space, then the text
                        ' ReplaceByDescripcion returns for a fixed key (Etiqueta01 or Etiqueta02)
                        ' and the cell's own current text. The key here is a literal string, while
                        ' the RFC and phone calls take their key from ConfigMinetra.
                        DsDatosFiscales.Tables("Comprobante")(0).Item("Columna01") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna01") & " " & Me.m_ComprobanteDAO.ReplaceByDescripcion("Etiqueta01", ConfigMinetra.vTagPADDOR_ComprobantePDF, ConfigMinetra.vTagNO_EXISTE_ComprobantePDF, DsDatosFiscales.Tables("Comprobante")(0).Item("Columna01").ToString)
                        DsDatosFiscales.Tables("Comprobante")(0).Item("Columna02") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna02") & " " & Me.m_ComprobanteDAO.ReplaceByDescripcion("Etiqueta02", ConfigMinetra.vTagPADDOR_ComprobantePDF, ConfigMinetra.vTagNO_EXISTE_ComprobantePDF, DsDatosFiscales.Tables("Comprobante")(0).Item("Columna02").ToString)
                        ' The phone is built the same way as the RFC: current text, a space, then
                        ' the returned text. It is written back at once and also kept in
                        ' TelefonoEmisor, so the Emisor table can get the same value.
                        TelefonoEmisor = DsDatosFiscales.Tables("Comprobante")(0).Item("Telefono_ComprobantePDF") & " " & Me.m_ComprobanteDAO.ReplaceByDescripcion(ConfigMinetra.vTagTelefono_ComprobantePDF, ConfigMinetra.vTagPADDOR_ComprobantePDF, ConfigMinetra.vTagNO_EXISTE_ComprobantePDF, DsDatosFiscales.Tables("Comprobante")(0).Item("Telefono_ComprobantePDF").ToString())
                        DsDatosFiscales.Tables("Comprobante")(0).Item("Telefono_ComprobantePDF") = TelefonoEmisor

                        If DsDatosFiscales.Tables("Tabla01") IsNot Nothing Then
                            ' This row check only guards the loop. With zero rows dFiscal would be
                            ' -1, and a For from 0 to -1 runs no iterations anyway.
                            If DsDatosFiscales.Tables("Tabla01").Rows.Count > 0 Then
                                ' This is the last row index, because the For loop includes its
                                ' upper bound.
                                Dim dFiscal As Integer = DsDatosFiscales.Tables("Tabla01").Rows.Count - 1
                                ' Each row must already have Columna03 and the column named by
                                ' vTagNO_EXISTE_ComprobantePDF. The loop reads both by name, and
                                ' the DataRow indexer throws when a named column is missing.
                                For n As Integer = 0 To dFiscal
                                    ' The target column is named by a configuration value, not by
                                    ' a fixed name. Each row gets its own Columna03 value and a
                                    ' space put in front of the existing text.
                                    DsDatosFiscales.Tables("Tabla01")(n).Item(ConfigMinetra.vTagNO_EXISTE_ComprobantePDF) = DsDatosFiscales.Tables("Tabla01")(n).Item("Columna03") & " " & DsDatosFiscales.Tables("Tabla01")(n).Item(ConfigMinetra.vTagNO_EXISTE_ComprobantePDF)
                                Next
                            End If
                        End If
                    End If
                End If
            End If

            ' This block checks RazonSocial first, but later code reads RazonSocial row 0 with no
            ' check: the CFDI address block and the CFD block for Tabla10 and Tabla11. So the
            ' method as a whole needs that row.
            If DsDatosFiscales.Tables("RazonSocial") IsNot Nothing Then
                If DsDatosFiscales.Tables("RazonSocial").Rows.Count > 0 Then
                    ' Columns are added only for the CFDI type. For CFD, RazonSocial keeps its
                    ' schema and Columna06 is not copied.
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF Then
                        ' Columns.Add throws when the name already exists. Every column here is
                        ' added only if missing, so a dataset that already has the schema passes
                        ' through unchanged.
                        If Not DsDatosFiscales.Tables("RazonSocial").Columns.Contains("Columna04") Then
                            DsDatosFiscales.Tables("RazonSocial").Columns.Add("Columna04", Type.GetType("System.String"))
                        End If
                        If Not DsDatosFiscales.Tables("RazonSocial").Columns.Contains("Columna05") Then
                            DsDatosFiscales.Tables("RazonSocial").Columns.Add("Columna05", Type.GetType("System.String"))
                        End If
                        If Not DsDatosFiscales.Tables("RazonSocial").Columns.Contains("Columna06") Then
                            ' The type for Columna06 is looked up by the name Tipo01 rather than
                            ' System.String. The same name is used for Columna14, Columna15 and
                            ' Columna17 in Tabla05 and Tabla06.
                            DsDatosFiscales.Tables("RazonSocial").Columns.Add("Columna06", Type.GetType("Tipo01"))
                        End If
                        If Not DsDatosFiscales.Tables("RazonSocial").Columns.Contains("Columna07") Then
                            DsDatosFiscales.Tables("RazonSocial").Columns.Add("Columna07", Type.GetType("System.String"))
                        End If
                        If Not DsDatosFiscales.Tables("RazonSocial").Columns.Contains("Columna08") Then
                            DsDatosFiscales.Tables("RazonSocial").Columns.Add("Columna08", Type.GetType("System.String"))
                        End If
                        ' Columna06 is copied from Comprobante row 0. This step therefore needs
                        ' Comprobante to have a row, which this block does not check.
                        DsDatosFiscales.Tables("RazonSocial")(0).Item("Columna06") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna09")
                    End If
                End If
            End If

            ' For Tabla02 the two type checks are separate Ifs, each with its own test. A CFDI
            ' document gets the empty Columna10, and a CFD document gets the RFC column and its
            ' value.
            If DsDatosFiscales.Tables("Tabla02") IsNot Nothing Then
                If DsDatosFiscales.Tables("Tabla02").Rows.Count > 0 Then
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF Then
                        If Not DsDatosFiscales.Tables("Tabla02").Columns.Contains("Columna10") Then
                            DsDatosFiscales.Tables("Tabla02").Columns.Add("Columna10", Type.GetType("System.String"))
                        End If
                    End If
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF Then
                        If Not DsDatosFiscales.Tables("Tabla02").Columns.Contains("RFC") Then
                            DsDatosFiscales.Tables("Tabla02").Columns.Add("RFC", Type.GetType("System.String"))
                        End If
                        ' Only row 0 of Tabla02 gets the RFC; any other rows keep a null cell in a
                        ' newly added column. The value is the tagged Razon, or an empty string
                        ' when TiposComprobantes had no row.
                        DsDatosFiscales.Tables("Tabla02")(0).Item("RFC") = Razon
                    End If
                End If
            End If

            ' Emisor gets the phone column under both types, but Columna11 is added only for CFDI.
            If DsDatosFiscales.Tables("Emisor") IsNot Nothing Then
                ' Emisor is changed only when it already has a row, because both branches below
                ' write row 0.
                If DsDatosFiscales.Tables("Emisor").Rows.Count > 0 Then
                    ' Under CFDI, Columna11 is added and left empty. The phone cell of row 0 gets
                    ' TelefonoEmisor even when the column already existed, and even when
                    ' TelefonoEmisor is empty because Comprobante was missing or had no row.
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF Then
                        If Not DsDatosFiscales.Tables("Emisor").Columns.Contains("Columna11") Then
                            DsDatosFiscales.Tables("Emisor").Columns.Add("Columna11", Type.GetType("System.String"))
                        End If
                        If Not DsDatosFiscales.Tables("Emisor").Columns.Contains("Telefono_ComprobantePDF") Then
                            DsDatosFiscales.Tables("Emisor").Columns.Add("Telefono_ComprobantePDF", Type.GetType("System.String"))
                        End If
                        DsDatosFiscales.Tables("Emisor")(0).Item("Telefono_ComprobantePDF") = TelefonoEmisor
                    End If
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF Then
                        If Not DsDatosFiscales.Tables("Emisor").Columns.Contains("Telefono_ComprobantePDF") Then
                            DsDatosFiscales.Tables("Emisor").Columns.Add("Telefono_ComprobantePDF", Type.GetType("System.String"))
                        End If
                        ' TelefonoEmisor is set only where the type matched the CFDI tag. So this
                        ' branch writes a phone only when that earlier test also passed; otherwise
                        ' Emisor keeps whatever phone it had.
                        If TelefonoEmisor <> String.Empty Then
                            DsDatosFiscales.Tables("Emisor")(0).Item("Telefono_ComprobantePDF") = TelefonoEmisor
                        End If
                    End If
                End If
            End If

            ' Tabla03 gets two String columns, for CFD only. They are added empty; this method
            ' writes no value to them and reads only Columna45 and Columna48 from Tabla03.
            If DsDatosFiscales.Tables("Tabla03") IsNot Nothing Then
                If DsDatosFiscales.Tables("Tabla03").Rows.Count > 0 Then
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF Then
                        If Not DsDatosFiscales.Tables("Tabla03").Columns.Contains("Columna03") Then
                            DsDatosFiscales.Tables("Tabla03").Columns.Add("Columna03", Type.GetType("System.String"))
                        End If
                        If Not DsDatosFiscales.Tables("Tabla03").Columns.Contains("Columna12") Then
                            DsDatosFiscales.Tables("Tabla03").Columns.Add("Columna12", Type.GetType("System.String"))
                        End If
                    End If
                End If
            End If

            ' When Tabla04 has rows, only its schema changes, and only for CFD.
            If DsDatosFiscales.Tables("Tabla04") IsNot Nothing AndAlso DsDatosFiscales.Tables("Tabla04").Rows.Count > 0 Then
                ' The type test sits inside the row check. An existing but empty Tabla04 therefore
                ' matches neither branch and is left as it is, with no new table and no new
                ' column.
                If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF Then
                    If Not DsDatosFiscales.Tables("Tabla04").Columns.Contains("Columna13") Then
                        DsDatosFiscales.Tables("Tabla04").Columns.Add("Columna13", Type.GetType("System.String"))
                    End If
                End If
            ElseIf DsDatosFiscales.Tables("Tabla04") Is Nothing Then
                ' Adds a table with no columns and no rows, so later lookups of Tabla04 by name
                ' find one.
                DsDatosFiscales.Tables.Add("Tabla04")
            End If

            ' Tabla05 gets Columna14 for CFDI, and Columna15, Columna16 and Columna17 for CFD. The
            ' two sets do not overlap.
            If DsDatosFiscales.Tables("Tabla05") IsNot Nothing AndAlso DsDatosFiscales.Tables("Tabla05").Rows.Count > 0 Then
                ' Tabla05 is handled before the amount loops below. Those loops read its
                ' Columna45, Columna15 and Columna49 by row index.
                If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF Then
                    If Not DsDatosFiscales.Tables("Tabla05").Columns.Contains("Columna14") Then
                        DsDatosFiscales.Tables("Tabla05").Columns.Add("Columna14", Type.GetType("Tipo01"))
                    End If
                End If
                If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF Then
                    If Not DsDatosFiscales.Tables("Tabla05").Columns.Contains("Columna15") Then
                        DsDatosFiscales.Tables("Tabla05").Columns.Add("Columna15", Type.GetType("Tipo01"))
                    End If
                    If Not DsDatosFiscales.Tables("Tabla05").Columns.Contains("Columna16") Then
                        DsDatosFiscales.Tables("Tabla05").Columns.Add("Columna16", Type.GetType("System.String"))
                    End If
                    If Not DsDatosFiscales.Tables("Tabla05").Columns.Contains("Columna17") Then
                        DsDatosFiscales.Tables("Tabla05").Columns.Add("Columna17", Type.GetType("Tipo01"))
                    End If
                End If
            ElseIf DsDatosFiscales.Tables("Tabla05") Is Nothing Then
                ' A missing Tabla05 is created empty. The line loop below reads Tabla05 rows at
                ' the same indexes as Tabla01, so this avoids a failure only when Tabla01 also has
                ' no rows.
                DsDatosFiscales.Tables.Add("Tabla05")
            End If

            ' Same column rules as Tabla05, but nothing is created when Tabla06 is missing or
            ' empty.
            If DsDatosFiscales.Tables("Tabla06") IsNot Nothing Then
                ' Unlike Tabla05, a missing Tabla06 is not created. No later step in this method
                ' reads Tabla06 rows.
                If DsDatosFiscales.Tables("Tabla06").Rows.Count > 0 Then
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF Then
                        If Not DsDatosFiscales.Tables("Tabla06").Columns.Contains("Columna14") Then
                            DsDatosFiscales.Tables("Tabla06").Columns.Add("Columna14", Type.GetType("Tipo01"))
                        End If
                    End If
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF Then
                        If Not DsDatosFiscales.Tables("Tabla06").Columns.Contains("Columna15") Then
                            DsDatosFiscales.Tables("Tabla06").Columns.Add("Columna15", Type.GetType("Tipo01"))
                        End If
                        If Not DsDatosFiscales.Tables("Tabla06").Columns.Contains("Columna16") Then
                            DsDatosFiscales.Tables("Tabla06").Columns.Add("Columna16", Type.GetType("System.String"))
                        End If
                        If Not DsDatosFiscales.Tables("Tabla06").Columns.Contains("Columna17") Then
                            DsDatosFiscales.Tables("Tabla06").Columns.Add("Columna17", Type.GetType("Tipo01"))
                        End If
                    End If
                End If
            End If

            ' Tabla07 is left as it is when missing or empty. For CFD it gains one String column
            ' and no values.
            If DsDatosFiscales.Tables("Tabla07") IsNot Nothing Then
                If DsDatosFiscales.Tables("Tabla07").Rows.Count > 0 Then
                    If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF Then
                        If Not DsDatosFiscales.Tables("Tabla07").Columns.Contains("Columna18") Then
                            DsDatosFiscales.Tables("Tabla07").Columns.Add("Columna18", Type.GetType("System.String"))
                        End If
                    End If
                End If
            End If

            ' The company, issuer-address, RFC and receiver-address tables are built only for CFDI
            ' documents. For these, each table is created if missing and gets all its columns
            ' before any row is written.
            If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF Then
                ' Tables.Contains checks by name, the same test the earlier blocks made with IsNot
                ' Nothing. A table created here starts with no columns, and the checks that follow
                ' add them one by one.
                If Not DsDatosFiscales.Tables.Contains("DomicilioFiscal") Then
                    DsDatosFiscales.Tables.Add("DomicilioFiscal")
                End If
                ' DomicilioFiscal and Tabla08 get the same eleven columns. Tabla09 differs only by
                ' having Columna11 where those two have Columna10.
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("Calle_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("Calle_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("noExterior_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("noExterior_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("noInterior_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("noInterior_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("Colonia_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("Colonia_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("Localidad_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("Localidad_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("Referencia_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("Referencia_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("Municipio_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("Municipio_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("Estado_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("Estado_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("Pais_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("Pais_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("CodigoPostal_DFiscal") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("CodigoPostal_DFiscal", Type.GetType("System.String"))
                End If
                ' Columna10 is added to the schema, but this method writes no value to it.
                If Not DsDatosFiscales.Tables("DomicilioFiscal").Columns.Contains("Columna10") Then
                    DsDatosFiscales.Tables("DomicilioFiscal").Columns.Add("Columna10", Type.GetType("System.String"))
                End If

                ' Company data is read with this object's connection string. If it returns
                ' Nothing, DomicilioFiscal keeps its columns but no values are written.
                Dim companiaInfo As T.CLS_CompaniaInfo = (New W.DefaultBooks.CLS_CompaniaBAL() With {.ConnectionString = ConnectionString}).GetCompaniaInfo()
                ' The company lookup runs for every CFDI document, even when DomicilioFiscal
                ' already has a row, because that row is overwritten below.
                If companiaInfo IsNot Nothing Then
                    ' The table holds one address row. It is created when the table is empty;
                    ' otherwise only row 0 is overwritten and any further rows are left as they
                    ' are.
                    If DsDatosFiscales.Tables("DomicilioFiscal").Rows.Count = 0 Then
                        dr = DsDatosFiscales.Tables("DomicilioFiscal").NewRow
                        ' Every field is read through companiaInfo.DomicilioFical, so that member
                        ' must be set whenever GetCompaniaInfo returns an object. Company values
                        ' are copied as given, with none of the DBNull tests that the Tabla08 and
                        ' Tabla09 blocks use.
                        dr("Calle_DFiscal") = companiaInfo.DomicilioFical.Calle
                        dr("noExterior_DFiscal") = companiaInfo.DomicilioFical.noExterior
                        dr("noInterior_DFiscal") = companiaInfo.DomicilioFical.noInterior
                        dr("Colonia_DFiscal") = companiaInfo.DomicilioFical.Colonia
                        dr("Localidad_DFiscal") = companiaInfo.DomicilioFical.Localidad
                        dr("Referencia_DFiscal") = companiaInfo.DomicilioFical.Referencia
                        dr("Municipio_DFiscal") = companiaInfo.DomicilioFical.Municipio
                        dr("Estado_DFiscal") = companiaInfo.DomicilioFical.Estado
                        dr("Pais_DFiscal") = companiaInfo.DomicilioFical.Pais
                        dr("CodigoPostal_DFiscal") = companiaInfo.DomicilioFical.CodigoPostal
                        ' Rows.Add attaches the row only after all ten fields are set, so
                        ' DomicilioFiscal ends with exactly one row when it started empty.
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows.Add(dr)
                    Else
                        ' Here every field of row 0 is overwritten from companiaInfo, whether or
                        ' not the company value is present.
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("Calle_DFiscal") = companiaInfo.DomicilioFical.Calle
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("Calle_DFiscal") = companiaInfo.DomicilioFical.Calle
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("noExterior_DFiscal") = companiaInfo.DomicilioFical.noExterior
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("noInterior_DFiscal") = companiaInfo.DomicilioFical.noInterior
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("Colonia_DFiscal") = companiaInfo.DomicilioFical.Colonia
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("Localidad_DFiscal") = companiaInfo.DomicilioFical.Localidad
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("Referencia_DFiscal") = companiaInfo.DomicilioFical.Referencia
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("Municipio_DFiscal") = companiaInfo.DomicilioFical.Municipio
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("Estado_DFiscal") = companiaInfo.DomicilioFical.Estado
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("Pais_DFiscal") = companiaInfo.DomicilioFical.Pais
                        DsDatosFiscales.Tables("DomicilioFiscal").Rows(0)("CodigoPostal_DFiscal") = companiaInfo.DomicilioFical.CodigoPostal
                    End If
                End If

                ' Tabla08 is filled from the invoice itself rather than from the company lookup.
                ' It is therefore built even when GetCompaniaInfo returned Nothing.
                If Not DsDatosFiscales.Tables.Contains("Tabla08") Then
                    DsDatosFiscales.Tables.Add("Tabla08")
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("Calle_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("Calle_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("noExterior_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("noExterior_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("noInterior_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("noInterior_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("Colonia_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("Colonia_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("Localidad_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("Localidad_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("Referencia_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("Referencia_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("Municipio_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("Municipio_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("Estado_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("Estado_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("Pais_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("Pais_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("CodigoPostal_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("CodigoPostal_DFiscal", Type.GetType("System.String"))
                End If
                ' Columna10 is added to Tabla08 but left unwritten, as in DomicilioFiscal.
                If Not DsDatosFiscales.Tables("Tabla08").Columns.Contains("Columna10") Then
                    DsDatosFiscales.Tables("Tabla08").Columns.Add("Columna10", Type.GetType("System.String"))
                End If
                ' The address comes from Comprobante row 0, Columna19 to Columna28, so Comprobante
                ' must have a row.
                If DsDatosFiscales.Tables("Tabla08").Rows.Count = 0 Then
                    ' The new row comes from Tabla08's NewRow, so it has the columns just ensured.
                    ' Each source cell from Columna19 to Columna28 must exist in Comprobante, or
                    ' the indexer throws even when the value would be skipped.
                    dr = DsDatosFiscales.Tables("Tabla08").NewRow
                    ' Null source fields are skipped. A new row keeps those cells null, and an
                    ' existing row keeps its previous value.
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna19")) Then
                        dr("Calle_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna19")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna20")) Then
                        dr("noExterior_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna20")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna21")) Then
                        dr("noInterior_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna21")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna22")) Then
                        dr("Colonia_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna22")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna23")) Then
                        dr("Localidad_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna23")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna24")) Then
                        dr("Referencia_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna24")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna25")) Then
                        dr("Municipio_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna25")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna26")) Then
                        dr("Estado_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna26")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna27")) Then
                        dr("Pais_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna27")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna28")) Then
                        dr("CodigoPostal_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna28")
                    End If
                    ' The row is added only after the ten optional copies, so Tabla08 ends with
                    ' exactly one row when it started empty.
                    DsDatosFiscales.Tables("Tabla08").Rows.Add(dr)
                Else
                    ' When a row already exists, only fields with a non-null source are replaced.
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna19")) Then
                        ' For example, if Columna19 holds a street and Columna20 is null, row 0
                        ' gets the new street and keeps its old exterior number.
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("Calle_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna19")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna20")) Then
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("noExterior_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna20")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna21")) Then
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("noInterior_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna21")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna22")) Then
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("Colonia_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna22")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna23")) Then
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("Localidad_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna23")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna24")) Then
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("Referencia_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna24")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna25")) Then
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("Municipio_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna25")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna26")) Then
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("Estado_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna26")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna27")) Then
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("Pais_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna27")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna28")) Then
                        DsDatosFiscales.Tables("Tabla08").Rows(0)("CodigoPostal_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna28")
                    End If
                End If

                ' Only the RFC table and its columns are ensured here. No rows are added.
                If Not DsDatosFiscales.Tables.Contains("RFC") Then
                    ' The RFC table is created with Columna29 and Columna10 but no rows. It shares
                    ' its name with the RFC column of TiposComprobantes and Tabla02, which are
                    ' different objects.
                    DsDatosFiscales.Tables.Add("RFC")
                End If
                If Not DsDatosFiscales.Tables("RFC").Columns.Contains("Columna29") Then
                    DsDatosFiscales.Tables("RFC").Columns.Add("Columna29", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("RFC").Columns.Contains("Columna10") Then
                    DsDatosFiscales.Tables("RFC").Columns.Add("Columna10", Type.GetType("System.String"))
                End If

                ' Tabla09 is built the same way as Tabla08, with Columna11 where Tabla08 has
                ' Columna10.
                If Not DsDatosFiscales.Tables.Contains("Tabla09") Then
                    DsDatosFiscales.Tables.Add("Tabla09")
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("Calle_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("Calle_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("noExterior_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("noExterior_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("noInterior_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("noInterior_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("Colonia_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("Colonia_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("Localidad_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("Localidad_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("Referencia_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("Referencia_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("Municipio_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("Municipio_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("Estado_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("Estado_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("Pais_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("Pais_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("CodigoPostal_DFiscal") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("CodigoPostal_DFiscal", Type.GetType("System.String"))
                End If
                If Not DsDatosFiscales.Tables("Tabla09").Columns.Contains("Columna11") Then
                    DsDatosFiscales.Tables("Tabla09").Columns.Add("Columna11", Type.GetType("System.String"))
                End If
                ' Same pattern as Tabla08, but the address is read from Comprobante Columna30 to
                ' Columna39.
                If DsDatosFiscales.Tables("Tabla09").Rows.Count = 0 Then
                    ' The new row takes its fields from Comprobante Columna30 through Columna39.
                    ' Those ten columns must exist in Comprobante whenever this CFDI block runs.
                    dr = DsDatosFiscales.Tables("Tabla09").NewRow
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna30")) Then
                        dr("Calle_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna30")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna31")) Then
                        dr("noExterior_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna31")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna32")) Then
                        dr("noInterior_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna32")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna33")) Then
                        dr("Colonia_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna33")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna34")) Then
                        dr("Localidad_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna34")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna35")) Then
                        dr("Referencia_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna35")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna36")) Then
                        dr("Municipio_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna36")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna37")) Then
                        dr("Estado_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna37")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna38")) Then
                        dr("Pais_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna38")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna39")) Then
                        dr("CodigoPostal_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna39")
                    End If
                    ' When Tabla09 started empty it ends with one row. When it already had rows,
                    ' only row 0 is touched below.
                    DsDatosFiscales.Tables("Tabla09").Rows.Add(dr)
                Else
                    ' When a row already exists, only fields with a non-null source are replaced.
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna30")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("Calle_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna30")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna31")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("noExterior_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna31")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna32")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("noInterior_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna32")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna33")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("Colonia_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna33")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna34")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("Localidad_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna34")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna35")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("Referencia_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna35")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna36")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("Municipio_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna36")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna37")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("Estado_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna37")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna38")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("Pais_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna38")
                    End If
                    If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna39")) Then
                        DsDatosFiscales.Tables("Tabla09").Rows(0)("CodigoPostal_DFiscal") = DsDatosFiscales.Tables("Comprobante")(0).Item("Columna39")
                    End If
                End If
            End If

            ' Tabla10 and Tabla11 gain columns only for CFD, and only when they already exist with
            ' rows.
            If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF Then
                ' Both inner blocks test for rows before adding columns, so an empty or missing
                ' Tabla10 or Tabla11 is left unchanged.
                If DsDatosFiscales.Tables("Tabla10") IsNot Nothing Then
                    If DsDatosFiscales.Tables("Tabla10").Rows.Count > 0 Then
                        If Not DsDatosFiscales.Tables.Contains("Tabla10") Then
                            DsDatosFiscales.Tables.Add("Tabla10")
                        End If
                        ' Columna41 is added to both Tabla10 and Tabla11, each next to its own
                        ' first column, Columna40 or Columna42. None of these columns gets a value
                        ' here.
                        If Not DsDatosFiscales.Tables("Tabla10").Columns.Contains("Columna40") Then
                            DsDatosFiscales.Tables("Tabla10").Columns.Add("Columna40", Type.GetType("System.String"))
                        End If
                        If Not DsDatosFiscales.Tables("Tabla10").Columns.Contains("Columna41") Then
                            DsDatosFiscales.Tables("Tabla10").Columns.Add("Columna41", Type.GetType("System.String"))
                        End If
                    End If
                End If
                ' Tabla11 follows the same rules as Tabla10: it must exist with rows, and the
                ' document must be CFD.
                If DsDatosFiscales.Tables("Tabla11") IsNot Nothing Then
                    If DsDatosFiscales.Tables("Tabla11").Rows.Count > 0 Then
                        If Not DsDatosFiscales.Tables.Contains("Tabla11") Then
                            DsDatosFiscales.Tables.Add("Tabla11")
                        End If
                        If Not DsDatosFiscales.Tables("Tabla11").Columns.Contains("Columna42") Then
                            DsDatosFiscales.Tables("Tabla11").Columns.Add("Columna42", Type.GetType("System.String"))
                        End If
                        If Not DsDatosFiscales.Tables("Tabla11").Columns.Contains("Columna41") Then
                            DsDatosFiscales.Tables("Tabla11").Columns.Add("Columna41", Type.GetType("System.String"))
                        End If
                    End If
                End If
            End If

            Dim sumaImportes As Double = 0
            ' The factor divides Columna44 in the test below. If it is 0, the quotient is Infinity
            ' or NaN, the test is false for every row, and no line is converted.
            Dim factor As Double = Convert.ToDouble(DsDatosFiscales.Tables("Comprobante").Rows(0)("Columna43"))
            ' Tabla01, Tabla03 and Tabla05 are read with the same index x. Their rows must be in
            ' the same order, and Tabla03 and Tabla05 must each have at least as many rows as
            ' Tabla01.
            For x As Integer = 0 To DsDatosFiscales.Tables("Tabla01").Rows.Count - 1
                ' Both amounts are rounded to whole numbers, and the line counts only if they
                ' differ by at most 1. Math.Round here uses banker's rounding, so 100.5 gives 100
                ' and 101.5 gives 102. For example, a Columna44 of 2000 with a factor of 20 gives
                ' 100. A Tabla05 Columna45 of 100.4 rounds to 100, so the difference is 0 and the
                ' line passes. A value of 102 would give a difference of 2, and the line would be
                ' skipped.
                If Math.Abs(Math.Round(CDbl(Convert.ToDecimal(DsDatosFiscales.Tables("Tabla01").Rows(x)("Columna44"))) / factor, 0) - CDbl(Math.Round(Convert.ToDecimal(DsDatosFiscales.Tables("Tabla05").Rows(x)("Columna45")), 0))) <= 1 Then
                    ' A line is converted only when its Columna46 is 0 and the document type is
                    ' either the CFDI tag or the CFD tag.
                    If (DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF OrElse DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF) AndAlso DsDatosFiscales.Tables("Tabla01").Rows(x)("Columna46") = 0 Then
                        ' Columna45 and Columna48 are overwritten from the matching Tabla03 row,
                        ' scaled by Columna47 of RazonSocial. For example, a Tabla03 Columna45 of
                        ' 50 with a Columna47 of 20 stores 1000.
                        DsDatosFiscales.Tables("Tabla01").Rows(x)("Columna45") = DsDatosFiscales.Tables("Tabla03").Rows(x)("Columna45") * DsDatosFiscales.Tables("RazonSocial")(0).Item("Columna47")
                        ' Columna48 is scaled the same way as Columna45, so a Tabla03 Columna48 of
                        ' 7.5 with a Columna47 of 20 stores 150. The multiplication runs on Object
                        ' values through late binding, so both cells must hold numbers.
                        DsDatosFiscales.Tables("Tabla01").Rows(x)("Columna48") = DsDatosFiscales.Tables("Tabla03").Rows(x)("Columna48") * DsDatosFiscales.Tables("RazonSocial")(0).Item("Columna47")
                        ' The conversion above runs for CFDI and CFD alike, and this inner test
                        ' limits the first loop's sum to CFD. Under CFDI, sumaImportes can grow
                        ' only in the next loop.
                        If DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF Then
                            ' Only CFD documents add line amounts to sumaImportes in this loop.
                            ' The amount is taken from Tabla05, not from the Tabla01 value just
                            ' written.
                            sumaImportes += DsDatosFiscales.Tables("Tabla05").Rows(x)("Columna45") * DsDatosFiscales.Tables("RazonSocial")(0).Item("Columna47")
                        End If
                    End If
                End If
            Next

            ' This loop runs over every Tabla05 row with no type test, so both CFDI and CFD
            ' documents can add to sumaImportes here.
            For z As Integer = 0 To DsDatosFiscales.Tables("Tabla05").Rows.Count - 1
                ' Tabla05 must have Columna15 and Columna49 for this test. The method adds
                ' Columna15 only for CFD, and a column added during this call holds DBNull in
                ' every existing row, so then no row passes. The And operator evaluates both
                ' sides, so Columna49 is read even when Columna15 is null.
                If Not Information.IsDBNull(DsDatosFiscales.Tables("Tabla05").Rows(z)("Columna15")) And DsDatosFiscales.Tables("Tabla05").Rows(z)("Columna49") = "Valor01" Then
                    ' The amount is Columna45 times RazonSocial Columna47, as in the first loop;
                    ' for example, Columna45 of 12.5 and Columna47 of 20 add 250. A row that
                    ' qualified in the first loop and also meets this test is counted in both.
                    sumaImportes += DsDatosFiscales.Tables("Tabla05").Rows(z)("Columna45") * DsDatosFiscales.Tables("RazonSocial")(0).Item("Columna47")
                End If
            Next

            ' Columna50 is converted only when it already holds a value. A null stays null. The
            ' new value comes from Columna51 of RazonSocial, not from the current Columna50.
            If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna50")) AndAlso (DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF OrElse DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF) Then
                ' For example, a Columna51 of 16 with a Columna47 of 20 stores 320. Columna47 is
                ' the same multiplier used for the line amounts and for sumaImportes.
                DsDatosFiscales.Tables("Comprobante").Rows(0)("Columna50") = DsDatosFiscales.Tables("RazonSocial")(0).Item("Columna51") * DsDatosFiscales.Tables("RazonSocial")(0).Item("Columna47")
            End If
            ' Same rule as Columna50: the value is replaced by Columna53 of RazonSocial times
            ' Columna47, and only when it is not null.
            If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna52")) AndAlso (DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF OrElse DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF) Then
                ' For example, a Columna53 of 4 with a Columna47 of 20 stores 80.
                DsDatosFiscales.Tables("Comprobante").Rows(0)("Columna52") = DsDatosFiscales.Tables("RazonSocial")(0).Item("Columna53") * DsDatosFiscales.Tables("RazonSocial")(0).Item("Columna47")
            End If
            ' Unlike Columna50 and Columna52, Columna54 is not scaled by Columna47. Only its own
            ' current value is rounded.
            If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna54")) AndAlso (DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF OrElse DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF) Then
                ' The total is rounded to 2 decimals with ties to even. For example, 10.125
                ' becomes 10.12 and 10.375 becomes 10.38.
                DsDatosFiscales.Tables("Comprobante").Rows(0)("Columna54") = Math.Round(DsDatosFiscales.Tables("Comprobante").Rows(0)("Columna54"), 2, MidpointRounding.ToEven)
            End If
            ' Columna55 receives the sum from both loops. It stays 0 when no row qualified. A null
            ' Columna55 is left null and not filled.
            If Not Information.IsDBNull(DsDatosFiscales.Tables("Comprobante")(0).Item("Columna55")) AndAlso (DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFDI_ComprobantePDF OrElse DsDatosFiscales.Tables("RazonSocial")(0).Item("TipoComprobanteP_ComprobantePDF") = ConfigMinetra.vTagCFD_ComprobantePDF) Then
                ' sumaImportes is a Double and is assigned to the cell as it is, so the cell's
                ' column type decides how the value is stored.
                DsDatosFiscales.Tables("Comprobante").Rows(0)("Columna55") = sumaImportes
            End If

            ' The returned DataSet is the same object that was passed in, with all the changes
            ' above already applied.
            Return DsDatosFiscales
        Catch ex As Exception
            ' The new Exception is built from ex.Message alone. The caller gets the text but not
            ' the original exception type or stack trace, and no inner exception is set.
            Throw New Exception(ex.Message)
        End Try
    End Function
#End Region

End Class

End Namespace
