Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

Namespace DataLayer
    ''' <summary>Miembros de CLS_gMaestraDAL que usa la importación masiva (CLS_IoXMLBAL.ImportarXMLBULK e ImportarXMLBULKAndStatus): impuestos del comprobante y el contador de la bitácora.</summary>
    Partial Public Class CLS_gMaestraDAL

        ''' <summary>Contador de la bitácora en la carga por lotes, como los demás Id*.</summary>
        Public IdBitacora As Integer

        ''' <summary>La columna con que un renglón de comprobante o de su detalle se liga a su comprobante.</summary>
        Public ReadOnly Property IdComprobanteColumnName As String
            Get
                Return CLS_gComprobanteDetalleInfo.FieldNames.ComprobanteId
            End Get
        End Property

        ''' <summary>La columna con que el comprobante se liga a su renglón de la maestra.</summary>
        Public ReadOnly Property IdMaestraColumnName As String
            Get
                Return CLS_gComprobanteInfo.FieldNames.IdgMaestra
            End Get
        End Property

        ''' <summary>La columna de la versión del CFDI en la maestra.</summary>
        Public ReadOnly Property Version As String
            Get
                Return CLS_gMaestraInfo.FieldNames.VersionCFDI
            End Get
        End Property

        Partial Public Structure GuardataBooks
            ''' <summary>El libro con que AddDTToProcessG agregó la tabla (su TableName).</summary>
            Public ReadOnly Property Nodo As String
                Get
                    Return TableName
                End Get
            End Property

            ''' <summary>Igual que Nodo: el libro de la tabla.</summary>
            Public ReadOnly Property KeyName As String
                Get
                    Return TableName
                End Get
            End Property
        End Structure

        ''' <summary>Claves del catálogo c_Impuesto del SAT y sus nombres (los CFDI 3.2 nombran el impuesto, los 3.3 dan la clave).</summary>
        Private Shared ReadOnly ClavesImpuesto As New Dictionary(Of String, String) From {{"001", "ISR"}, {"002", "IVA"}, {"003", "IEPS"}}

        Private Shared Function ClaveDe(ByVal Nombre As String) As String
            Return ClavesImpuesto.FirstOrDefault(Function(c) c.Value = Nombre).Key
        End Function

        Private Shared Function NombreDe(ByVal Clave As String) As String
            Return If(ClavesImpuesto.ContainsKey(If(Clave, "")), ClavesImpuesto(Clave), Clave)
        End Function

        ''' <summary>Los traslados del nodo Impuestos del CFDI 3.2 (lista vacía si no trae).</summary>
        Public Function GetImpuestosTrasladados32G(ByVal Comprobante As cfdv3_2.Comprobante) As List(Of CLS_gTrasladosInfo)
            If Comprobante.Impuestos Is Nothing OrElse Comprobante.Impuestos.Traslados Is Nothing Then Return New List(Of CLS_gTrasladosInfo)
            Return Comprobante.Impuestos.Traslados.Select(Function(t) New CLS_gTrasladosInfo With {.Clave_Impuesto = If(ClaveDe(t.impuesto), ""), .impuesto = t.impuesto, .tasa = t.tasa, .importe = t.importe}).ToList
        End Function

        ''' <summary>Los traslados del nodo Impuestos del CFDI 3.3/4.0 (lista vacía si no trae).</summary>
        Public Function GetImpuestosTrasladados33G(ByVal Comprobante As cfdv3_3.Comprobante) As List(Of CLS_gTrasladosInfo)
            If Comprobante.Impuestos Is Nothing OrElse Comprobante.Impuestos.Traslados Is Nothing Then Return New List(Of CLS_gTrasladosInfo)
            Return Comprobante.Impuestos.Traslados.Select(Function(t) New CLS_gTrasladosInfo With {.Clave_Impuesto = t.Impuesto, .impuesto = NombreDe(t.Impuesto), .TipoFactor = If(t.TipoFactor, ""), .tasa = t.TasaOCuota, .importe = t.Importe}).ToList
        End Function

        ''' <summary>Las retenciones del nodo Impuestos del CFDI 3.2 (lista vacía si no trae).</summary>
        Public Function GetImpuestosRetenidos32G(ByVal Comprobante As cfdv3_2.Comprobante) As List(Of CLS_gRetencionesInfo)
            If Comprobante.Impuestos Is Nothing OrElse Comprobante.Impuestos.Retenciones Is Nothing Then Return New List(Of CLS_gRetencionesInfo)
            Return Comprobante.Impuestos.Retenciones.Select(Function(r) New CLS_gRetencionesInfo With {.Clave_Impuesto = If(ClaveDe(r.impuesto), ""), .impuesto = r.impuesto, .importe = r.importe}).ToList
        End Function

        ''' <summary>Las retenciones del nodo Impuestos del CFDI 3.3/4.0 (lista vacía si no trae).</summary>
        Public Function GetImpuestosRetenidos33G(ByVal Comprobante As cfdv3_3.Comprobante) As List(Of CLS_gRetencionesInfo)
            If Comprobante.Impuestos Is Nothing OrElse Comprobante.Impuestos.Retenciones Is Nothing Then Return New List(Of CLS_gRetencionesInfo)
            Return Comprobante.Impuestos.Retenciones.Select(Function(r) New CLS_gRetencionesInfo With {.Clave_Impuesto = r.Impuesto, .impuesto = NombreDe(r.Impuesto), .importe = r.Importe}).ToList
        End Function
    End Class
End Namespace
