' Reads a stored comprobante XML file and turns its tax lines into flat records: transferred taxes
' (Traslados) become CLS_gTrasladosInfo and withheld taxes (Retenciones) become
' CLS_gRetencionesInfo. There is one loader per schema family (cfdv2_2, cfdv3_2 and cfdv3_3). Each
' loader loads the file with that family's LoadFromFile, walks the collection in document order,
' maps the tax code or name to a name constant from ImpuestosTraslados, and stamps every record
' with the caller's Id. Only the 3_3 loaders copy the raw tax code and factor type from the file;
' the others leave those fields empty. A version-string dispatcher chooses which retention loader
' runs.
Imports System.Xml
Imports Procnasa.Classes.Utility
Imports ThoughtWorks.QRCode.Codec
Imports System.Drawing.Drawing2D
Imports Procnasa.Classes
Imports Procnasa.Classes.Cipher
Imports Procnasa.DBFacil
Imports MinetraLogic
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.cfdv3_2
Imports System.ServiceModel
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Utilities


Namespace BusinessLayer
Partial Public Class CLS_IoXMLBAL
    ''' <summary>
    ''' Builds one CLS_gTrasladosInfo per Traslados entry of a cfdv3_2 file, keeping the file's
    ''' order; Id becomes IdComprobante on every record so the caller can link them to the
    ''' comprobante row.
    ''' </summary>
    Public Shared Function ImpuestosTrasladosComprobante(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal FullFileName As String, ByVal Id As Integer) As List(Of CLS_gTrasladosInfo)
        Try
            'Cargar archivo Xml
            Dim xmlComprobante As New EntityObjects.CLS_gTrasladosInfo

            Dim poXmlComprobante As New List(Of CLS_gTrasladosInfo)

            ' The whole file is deserialized here; a missing file or XML that does not fit the
            ' cfdv3_2 model fails at this point and is rethrown below.
            Dim oCmprbnt As EntityObjects.cfdv3_2.Comprobante = EntityObjects.cfdv3_2.Comprobante.LoadFromFile(FullFileName)


            ' Zero Traslados entries skip the loop and give an empty list. If the loaded object
            ' leaves Impuestos or Traslados as Nothing, the Count access throws instead.
            For indx = 0 To oCmprbnt.Impuestos.Traslados.Count - 1
                xmlComprobante = New CLS_gTrasladosInfo

                With xmlComprobante

                    Dim v_impuesto = oCmprbnt.Impuestos.Traslados(indx).impuesto.ToString

                    Dim v_impuesto_nombre = String.Empty

                    ' Each case accepts both the code constant and the name constant, so a file
                    ' carrying either form gets the same name. For example, a tax given as the IVA
                    ' code and one given as the IVA name both yield IVA_NOMBRE. A value matching
                    ' no case leaves the name as an empty string.
                    Select Case v_impuesto

                        Case ImpuestosTraslados.ISR, ImpuestosTraslados.ISR_NOMBRE '001

                            v_impuesto_nombre = ImpuestosTraslados.ISR_NOMBRE

                        Case ImpuestosTraslados.IVA, ImpuestosTraslados.IVA_NOMBRE '002

                            v_impuesto_nombre = ImpuestosTraslados.IVA_NOMBRE

                        Case ImpuestosTraslados.IEPS, ImpuestosTraslados.IEPS_NOMBRE '003

                            v_impuesto_nombre = ImpuestosTraslados.IEPS_NOMBRE

                    End Select


                    Dim v_importe As Double
                    'FACT-3881
                    Dim v_importe_ = oCmprbnt.Impuestos.Traslados(indx).importe
                    ' An empty importe becomes 0.0 instead of reaching Double.Parse. Otherwise the
                    ' text is parsed with the current culture, so "125.50" gives 125.5 where the
                    ' decimal separator is a period.
                    v_importe = If(v_importe_.ToString <> String.Empty, Double.Parse(oCmprbnt.Impuestos.Traslados(indx).importe.ToString), 0.0)

                    .IdComprobante = Id
                    ' This schema's Traslado carries no separate code or factor type, so both
                    ' fields are stored empty rather than left unset.
                    .Clave_Impuesto = String.Empty
                    .TipoFactor = String.Empty
                    .impuesto = v_impuesto_nombre
                    .importe = v_importe

                    ' The rate is kept as text exactly as the deserialized value prints, with no
                    ' numeric parsing.
                    .tasa = oCmprbnt.Impuestos.Traslados(indx).tasa.ToString

                End With

                ' A new object is created on each pass, so every list entry is a distinct record;
                ' clearing the variable afterwards does not affect the entry already added.
                poXmlComprobante.Add(xmlComprobante)
                xmlComprobante = Nothing


            Next indx

            Return poXmlComprobante


        Catch ex As Exception
            ' Any load, parse or null failure reaches the caller as the same exception object; no
            ' partial list is returned.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same mapping as the cfdv3_2 traslados loader, applied to a file read through the cfdv2_2
    ''' model. Both code and name forms are accepted, and the empty-importe check gives 0.0.
    ''' </summary>
    Public Shared Function ImpuestosTrasladosComprobante2_2(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal FullFileName As String, ByVal Id As Integer) As List(Of CLS_gTrasladosInfo)
        Try
            'Cargar archivo Xml
            Dim xmlComprobante As New EntityObjects.CLS_gTrasladosInfo

            Dim poXmlComprobante As New List(Of CLS_gTrasladosInfo)

            ' Reading a file of another schema family through this model fails here or yields
            ' missing data, so the caller must pick the loader that matches the file's version.
            Dim oCmprbnt As EntityObjects.cfdv2_2.Comprobante = EntityObjects.cfdv2_2.Comprobante.LoadFromFile(FullFileName)


            For indx = 0 To oCmprbnt.Impuestos.Traslados.Count - 1
                xmlComprobante = New CLS_gTrasladosInfo

                With xmlComprobante

                    Dim v_impuesto = oCmprbnt.Impuestos.Traslados(indx).impuesto.ToString

                    Dim v_impuesto_nombre = String.Empty

                    Select Case v_impuesto

                        Case ImpuestosTraslados.ISR, ImpuestosTraslados.ISR_NOMBRE '001

                            v_impuesto_nombre = ImpuestosTraslados.ISR_NOMBRE

                        Case ImpuestosTraslados.IVA, ImpuestosTraslados.IVA_NOMBRE '002

                            v_impuesto_nombre = ImpuestosTraslados.IVA_NOMBRE

                        Case ImpuestosTraslados.IEPS, ImpuestosTraslados.IEPS_NOMBRE '003

                            v_impuesto_nombre = ImpuestosTraslados.IEPS_NOMBRE

                    End Select


                    Dim v_importe As Double
                    'FACT-3881
                    Dim v_importe_ = oCmprbnt.Impuestos.Traslados(indx).importe
                    v_importe = If(v_importe_.ToString <> String.Empty, Double.Parse(oCmprbnt.Impuestos.Traslados(indx).importe.ToString), 0.0)

                    .IdComprobante = Id
                    .Clave_Impuesto = String.Empty
                    .TipoFactor = String.Empty
                    .impuesto = v_impuesto_nombre
                    .importe = v_importe

                    .tasa = oCmprbnt.Impuestos.Traslados(indx).tasa.ToString

                End With

                poXmlComprobante.Add(xmlComprobante)
                xmlComprobante = Nothing


            Next indx

            Return poXmlComprobante


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' cfdv3_3 variant. Besides the name, it stores the raw tax code, the factor type and
    ''' TasaOCuota from the file.
    ''' </summary>
    Public Shared Function ImpuestosTrasladosComprobante3_3(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal FullFileName As String, ByVal Id As Integer) As List(Of CLS_gTrasladosInfo)
        Try
            'Cargar archivo Xml
            Dim xmlComprobante As New EntityObjects.CLS_gTrasladosInfo

            Dim poXmlComprobante As New List(Of CLS_gTrasladosInfo)

            Dim oCmprbnt As EntityObjects.cfdv3_3.Comprobante = EntityObjects.cfdv3_3.Comprobante.LoadFromFile(FullFileName)


            For indx = 0 To oCmprbnt.Impuestos.Traslados.Count - 1
                xmlComprobante = New CLS_gTrasladosInfo

                With xmlComprobante

                    Dim v_impuesto = oCmprbnt.Impuestos.Traslados(indx).Impuesto.ToString

                    Dim v_impuesto_nombre = String.Empty

                    ' Only the code constants are matched here. A file that spells the tax by name
                    ' gets an empty impuesto, but Clave_Impuesto still holds the raw value.
                    Select Case v_impuesto

                        Case ImpuestosTraslados.ISR '001

                            v_impuesto_nombre = ImpuestosTraslados.ISR_NOMBRE

                        Case ImpuestosTraslados.IVA '002

                            v_impuesto_nombre = ImpuestosTraslados.IVA_NOMBRE

                        Case ImpuestosTraslados.IEPS '003

                            v_impuesto_nombre = ImpuestosTraslados.IEPS_NOMBRE

                    End Select


                    Dim v_importe As Double
                    'FACT-3881
                    Dim v_importe_ = oCmprbnt.Impuestos.Traslados(indx).Importe
                    v_importe = If(v_importe_.ToString <> String.Empty, Double.Parse(oCmprbnt.Impuestos.Traslados(indx).Importe.ToString), 0.0)

                    .IdComprobante = Id
                    ' Clave_Impuesto keeps the original code alongside the mapped name, so a
                    ' record whose code matched no case still carries its tax code.
                    .Clave_Impuesto = oCmprbnt.Impuestos.Traslados(indx).Impuesto.ToString
                    .TipoFactor = oCmprbnt.Impuestos.Traslados(indx).TipoFactor.ToString
                    .impuesto = v_impuesto_nombre
                    .importe = v_importe

                    ' TasaOCuota fills the same tasa field that the older schemas fill from their
                    ' rate attribute, so consumers read one field whatever the version.
                    .tasa = oCmprbnt.Impuestos.Traslados(indx).TasaOCuota.ToString

                End With

                poXmlComprobante.Add(xmlComprobante)
                xmlComprobante = Nothing


            Next indx

            Return poXmlComprobante


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Dispatches by exact, case-sensitive string comparison: "0.10" goes to the cfdv2_2 loader,
    ''' "1.3" to the cfdv3_2 loader, and every other value, including empty or Nothing, to the
    ''' cfdv3_3 loader.
    ''' </summary>
    Public Shared Function ImpuestosRetencionesComprobante(ByVal FullFileName As String, ByVal Id As Integer, ByVal version_comprobante As String) As List(Of CLS_gRetencionesInfo)


        If version_comprobante = "0.10" Then

            Return ImpuestosRetencionesComprobante2_2(Nothing, FullFileName, Id)

        Else
            If version_comprobante = "1.3" Then
                ' The CType pins the call to the overload that takes a CLS_gComprobanteInfo first,
                ' so it loads the cfdv3_2 model instead of calling back into this string-based
                ' dispatcher.
                Return ImpuestosRetencionesComprobante(CType(Nothing, CLS_gComprobanteInfo), FullFileName, Id)

            Else
                Return ImpuestosRetencionesComprobante3_3(Nothing, FullFileName, Id)

            End If

        End If
    End Function


    ''' <summary>
    ''' Builds one CLS_gRetencionesInfo per Retenciones entry of a cfdv3_2 file, using the same
    ''' code-or-name mapping as the traslados loaders and the same Id stamping.
    ''' </summary>
    Public Shared Function ImpuestosRetencionesComprobante(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal FullFileName As String, ByVal Id As Integer) As List(Of CLS_gRetencionesInfo)
        Try
            'Cargar archivo Xml
            Dim xmlComprobante As New EntityObjects.CLS_gRetencionesInfo

            Dim poXmlComprobante As New List(Of CLS_gRetencionesInfo)

            Dim oCmprbnt As EntityObjects.cfdv3_2.Comprobante = EntityObjects.cfdv3_2.Comprobante.LoadFromFile(FullFileName)


            ' No Retenciones entries means an empty list. If the loaded object leaves Impuestos or
            ' Retenciones as Nothing, the Count access throws, and the exception is rethrown
            ' below.
            For indx = 0 To oCmprbnt.Impuestos.Retenciones.Count - 1
                xmlComprobante = New CLS_gRetencionesInfo

                With xmlComprobante

                    Dim v_impuesto = oCmprbnt.Impuestos.Retenciones(indx).impuesto.ToString

                    Dim v_impuesto_nombre = String.Empty

                    Select Case v_impuesto

                        Case ImpuestosTraslados.ISR, ImpuestosTraslados.ISR_NOMBRE '001

                            v_impuesto_nombre = ImpuestosTraslados.ISR_NOMBRE

                        Case ImpuestosTraslados.IVA, ImpuestosTraslados.IVA_NOMBRE '002

                            v_impuesto_nombre = ImpuestosTraslados.IVA_NOMBRE

                        Case ImpuestosTraslados.IEPS, ImpuestosTraslados.IEPS_NOMBRE '003

                            v_impuesto_nombre = ImpuestosTraslados.IEPS_NOMBRE

                    End Select


                    ' Unlike the traslados loaders, there is no empty-string check before parsing.
                    ' An empty importe makes Double.Parse raise a FormatException, which reaches
                    ' the caller.
                    Dim v_importe As Double
                    'FACT-3881
                    v_importe = Double.Parse(oCmprbnt.Impuestos.Retenciones(indx).importe.ToString)

                    .IdComprobante = Id
                    ' Retention records get only the mapped name, the amount and the Id; the code
                    ' stays empty for this schema and no rate or factor type is set.
                    .Clave_Impuesto = String.Empty
                    .impuesto = v_impuesto_nombre
                    .importe = v_importe

                End With

                poXmlComprobante.Add(xmlComprobante)
                xmlComprobante = Nothing


            Next indx

            Return poXmlComprobante


        Catch ex As Exception
            ' Any failure is passed on to the caller unchanged; nothing is logged here.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same mapping as the cfdv3_2 retention loader, applied through the cfdv2_2 model. The
    ''' dispatcher reaches it for version "0.10".
    ''' </summary>
    Public Shared Function ImpuestosRetencionesComprobante2_2(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal FullFileName As String, ByVal Id As Integer) As List(Of CLS_gRetencionesInfo)
        Try
            'Cargar archivo Xml
            Dim xmlComprobante As New EntityObjects.CLS_gRetencionesInfo

            Dim poXmlComprobante As New List(Of CLS_gRetencionesInfo)

            Dim oCmprbnt As EntityObjects.cfdv2_2.Comprobante = EntityObjects.cfdv2_2.Comprobante.LoadFromFile(FullFileName)


            ' Entries are read by index, so the records come back in the same order as the
            ' Retenciones elements in the file.
            For indx = 0 To oCmprbnt.Impuestos.Retenciones.Count - 1
                xmlComprobante = New CLS_gRetencionesInfo

                With xmlComprobante

                    Dim v_impuesto = oCmprbnt.Impuestos.Retenciones(indx).impuesto.ToString

                    Dim v_impuesto_nombre = String.Empty

                    Select Case v_impuesto

                        Case ImpuestosTraslados.ISR, ImpuestosTraslados.ISR_NOMBRE '001

                            v_impuesto_nombre = ImpuestosTraslados.ISR_NOMBRE

                        Case ImpuestosTraslados.IVA, ImpuestosTraslados.IVA_NOMBRE '002

                            v_impuesto_nombre = ImpuestosTraslados.IVA_NOMBRE

                        Case ImpuestosTraslados.IEPS, ImpuestosTraslados.IEPS_NOMBRE '003

                            v_impuesto_nombre = ImpuestosTraslados.IEPS_NOMBRE

                    End Select


                    Dim v_importe As Double
                    'FACT-3881
                    v_importe = Double.Parse(oCmprbnt.Impuestos.Retenciones(indx).importe.ToString)

                    .IdComprobante = Id
                    .Clave_Impuesto = String.Empty
                    .impuesto = v_impuesto_nombre
                    .importe = v_importe

                End With

                poXmlComprobante.Add(xmlComprobante)
                xmlComprobante = Nothing


            Next indx

            Return poXmlComprobante


        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' cfdv3_3 retention loader, the dispatcher's default branch. It matches code constants only
    ''' and also keeps the raw code in Clave_Impuesto.
    ''' </summary>
    Public Shared Function ImpuestosRetencionesComprobante3_3(ByVal gComprobanteInfo As CLS_gComprobanteInfo, ByVal FullFileName As String, ByVal Id As Integer) As List(Of CLS_gRetencionesInfo)
        Try
            'Cargar archivo Xml
            Dim xmlComprobante As New EntityObjects.CLS_gRetencionesInfo

            Dim poXmlComprobante As New List(Of CLS_gRetencionesInfo)

            Dim oCmprbnt As EntityObjects.cfdv3_3.Comprobante = EntityObjects.cfdv3_3.Comprobante.LoadFromFile(FullFileName)


            For indx = 0 To oCmprbnt.Impuestos.Retenciones.Count - 1
                xmlComprobante = New CLS_gRetencionesInfo

                With xmlComprobante

                    Dim v_impuesto = oCmprbnt.Impuestos.Retenciones(indx).Impuesto.ToString

                    Dim v_impuesto_nombre = String.Empty

                    ' A tax given by name rather than code falls through every case, leaving
                    ' impuesto empty while Clave_Impuesto still records what the file held.
                    Select Case v_impuesto

                        Case ImpuestosTraslados.ISR '001

                            v_impuesto_nombre = ImpuestosTraslados.ISR_NOMBRE

                        Case ImpuestosTraslados.IVA '002

                            v_impuesto_nombre = ImpuestosTraslados.IVA_NOMBRE

                        Case ImpuestosTraslados.IEPS '003

                            v_impuesto_nombre = ImpuestosTraslados.IEPS_NOMBRE

                    End Select


                    Dim v_importe As Double
                    'FACT-3881
                    v_importe = Double.Parse(oCmprbnt.Impuestos.Retenciones(indx).Importe.ToString)

                    .IdComprobante = Id
                    ' The raw Impuesto value is stored as the code so consumers can group
                    ' retentions by code even when no name was mapped.
                    .Clave_Impuesto = oCmprbnt.Impuestos.Retenciones(indx).Impuesto.ToString
                    .impuesto = v_impuesto_nombre
                    .importe = v_importe

                End With

                poXmlComprobante.Add(xmlComprobante)
                xmlComprobante = Nothing


            Next indx

            Return poXmlComprobante


        Catch ex As Exception
            ' Failures from loading, indexing or parsing all surface to the caller as the original
            ' exception.
            Throw ex
        End Try
    End Function
End Class
End Namespace
