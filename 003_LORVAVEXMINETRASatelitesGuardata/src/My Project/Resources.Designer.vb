Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.Satelites.Guardata.Core.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up the resource app_order_status_delaying of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property app_order_status_delaying() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("app_order_status_delaying", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource atm of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property atm() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("atm", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string c_ResumenMensualCanceladoReportDescription.
        '''</summary>
        Friend ReadOnly Property c_ResumenMensualCanceladoReportDescription() As String
            Get
                Return ResourceManager.GetString("c_ResumenMensualCanceladoReportDescription", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLErrorComplementoNodeNotFound.
        '''</summary>
        Friend ReadOnly Property CDFXMLErrorComplementoNodeNotFound() As String
            Get
                Return ResourceManager.GetString("CDFXMLErrorComplementoNodeNotFound", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLErrorGenericException.
        '''</summary>
        Friend ReadOnly Property CDFXMLErrorGenericException() As String
            Get
                Return ResourceManager.GetString("CDFXMLErrorGenericException", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLErrorMissingFieldInFile.
        '''</summary>
        Friend ReadOnly Property CDFXMLErrorMissingFieldInFile() As String
            Get
                Return ResourceManager.GetString("CDFXMLErrorMissingFieldInFile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLErrorPrimaryValidations.
        '''</summary>
        Friend ReadOnly Property CDFXMLErrorPrimaryValidations() As String
            Get
                Return ResourceManager.GetString("CDFXMLErrorPrimaryValidations", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLNODOTAG_DOCTORELACIONADO.
        '''</summary>
        Friend ReadOnly Property CDFXMLNODOTAG_DOCTORELACIONADO() As String
            Get
                Return ResourceManager.GetString("CDFXMLNODOTAG_DOCTORELACIONADO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLNODOTAG_DOCTORELACIONADO10.
        '''</summary>
        Friend ReadOnly Property CDFXMLNODOTAG_DOCTORELACIONADO10() As String
            Get
                Return ResourceManager.GetString("CDFXMLNODOTAG_DOCTORELACIONADO10", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLNODOTAG_PAGO10.
        '''</summary>
        Friend ReadOnly Property CDFXMLNODOTAG_PAGO10() As String
            Get
                Return ResourceManager.GetString("CDFXMLNODOTAG_PAGO10", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLNODOTAG_PAGOS.
        '''</summary>
        Friend ReadOnly Property CDFXMLNODOTAG_PAGOS() As String
            Get
                Return ResourceManager.GetString("CDFXMLNODOTAG_PAGOS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLNodoTag_TimbreFiscal.
        '''</summary>
        Friend ReadOnly Property CDFXMLNodoTag_TimbreFiscal() As String
            Get
                Return ResourceManager.GetString("CDFXMLNodoTag_TimbreFiscal", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CDFXMLNodoTag_TimbreFiscal_Atributo_UUID.
        '''</summary>
        Friend ReadOnly Property CDFXMLNodoTag_TimbreFiscal_Atributo_UUID() As String
            Get
                Return ResourceManager.GetString("CDFXMLNodoTag_TimbreFiscal_Atributo_UUID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string CFDXMLAlreadyHasAddendaError.
        '''</summary>
        Friend ReadOnly Property CFDXMLAlreadyHasAddendaError() As String
            Get
                Return ResourceManager.GetString("CFDXMLAlreadyHasAddendaError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string db_query.
        '''</summary>
        Friend ReadOnly Property db_query() As String
            Get
                Return ResourceManager.GetString("db_query", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DBNameTheBook.
        '''</summary>
        Friend ReadOnly Property DBNameTheBook() As String
            Get
                Return ResourceManager.GetString("DBNameTheBook", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendaCamionera.
        '''</summary>
        Friend ReadOnly Property DFldAddendaCamionera() As String
            Get
                Return ResourceManager.GetString("DFldAddendaCamionera", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendaCamionera1.
        '''</summary>
        Friend ReadOnly Property DFldAddendaCamionera1() As String
            Get
                Return ResourceManager.GetString("DFldAddendaCamionera1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendacargoOperativo.
        '''</summary>
        Friend ReadOnly Property DFldAddendacargoOperativo() As String
            Get
                Return ResourceManager.GetString("DFldAddendacargoOperativo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendaDescripcionporDiferencia.
        '''</summary>
        Friend ReadOnly Property DFldAddendaDescripcionporDiferencia() As String
            Get
                Return ResourceManager.GetString("DFldAddendaDescripcionporDiferencia", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendaDescripcionServicioPrincipal.
        '''</summary>
        Friend ReadOnly Property DFldAddendaDescripcionServicioPrincipal() As String
            Get
                Return ResourceManager.GetString("DFldAddendaDescripcionServicioPrincipal", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendadiferencia.
        '''</summary>
        Friend ReadOnly Property DFldAddendadiferencia() As String
            Get
                Return ResourceManager.GetString("DFldAddendadiferencia", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendaFolio.
        '''</summary>
        Friend ReadOnly Property DFldAddendaFolio() As String
            Get
                Return ResourceManager.GetString("DFldAddendaFolio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendamasiiva.
        '''</summary>
        Friend ReadOnly Property DFldAddendamasiiva() As String
            Get
                Return ResourceManager.GetString("DFldAddendamasiiva", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendaNombredelCliente.
        '''</summary>
        Friend ReadOnly Property DFldAddendaNombredelCliente() As String
            Get
                Return ResourceManager.GetString("DFldAddendaNombredelCliente", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldAddendaTipoOpecfd.
        '''</summary>
        Friend ReadOnly Property DFldAddendaTipoOpecfd() As String
            Get
                Return ResourceManager.GetString("DFldAddendaTipoOpecfd", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldDefaultValueCerro.
        '''</summary>
        Friend ReadOnly Property DFldDefaultValueCerro() As String
            Get
                Return ResourceManager.GetString("DFldDefaultValueCerro", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldTypeBoolean.
        '''</summary>
        Friend ReadOnly Property DFldTypeBoolean() As String
            Get
                Return ResourceManager.GetString("DFldTypeBoolean", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldTypeCharacter.
        '''</summary>
        Friend ReadOnly Property DFldTypeCharacter() As String
            Get
                Return ResourceManager.GetString("DFldTypeCharacter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DFldTypeTextoFijo.
        '''</summary>
        Friend ReadOnly Property DFldTypeTextoFijo() As String
            Get
                Return ResourceManager.GetString("DFldTypeTextoFijo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DLtrDeLaTablaInferior.
        '''</summary>
        Friend ReadOnly Property DLtrDeLaTablaInferior() As String
            Get
                Return ResourceManager.GetString("DLtrDeLaTablaInferior", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DLtrDeLaTablaInferior0.
        '''</summary>
        Friend ReadOnly Property DLtrDeLaTablaInferior0() As String
            Get
                Return ResourceManager.GetString("DLtrDeLaTablaInferior0", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DLtrDeLaTablaInferior2.
        '''</summary>
        Friend ReadOnly Property DLtrDeLaTablaInferior2() As String
            Get
                Return ResourceManager.GetString("DLtrDeLaTablaInferior2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DLtrDeLaTablaInferior3.
        '''</summary>
        Friend ReadOnly Property DLtrDeLaTablaInferior3() As String
            Get
                Return ResourceManager.GetString("DLtrDeLaTablaInferior3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DLtrDeLaTablaInferior4.
        '''</summary>
        Friend ReadOnly Property DLtrDeLaTablaInferior4() As String
            Get
                Return ResourceManager.GetString("DLtrDeLaTablaInferior4", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DNFldAddendaCamionera.
        '''</summary>
        Friend ReadOnly Property DNFldAddendaCamionera() As String
            Get
                Return ResourceManager.GetString("DNFldAddendaCamionera", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DNFldAddendacargoOperativo.
        '''</summary>
        Friend ReadOnly Property DNFldAddendacargoOperativo() As String
            Get
                Return ResourceManager.GetString("DNFldAddendacargoOperativo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DNFldAddendaCTipoOpecfd.
        '''</summary>
        Friend ReadOnly Property DNFldAddendaCTipoOpecfd() As String
            Get
                Return ResourceManager.GetString("DNFldAddendaCTipoOpecfd", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DNFldAddendadescripcionPorDiferencia.
        '''</summary>
        Friend ReadOnly Property DNFldAddendadescripcionPorDiferencia() As String
            Get
                Return ResourceManager.GetString("DNFldAddendadescripcionPorDiferencia", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DNFldAddendaDsearvicioPrincipal.
        '''</summary>
        Friend ReadOnly Property DNFldAddendaDsearvicioPrincipal() As String
            Get
                Return ResourceManager.GetString("DNFldAddendaDsearvicioPrincipal", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DNFldAddendamasiiva.
        '''</summary>
        Friend ReadOnly Property DNFldAddendamasiiva() As String
            Get
                Return ResourceManager.GetString("DNFldAddendamasiiva", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DNFldAddendaNombredelCliente.
        '''</summary>
        Friend ReadOnly Property DNFldAddendaNombredelCliente() As String
            Get
                Return ResourceManager.GetString("DNFldAddendaNombredelCliente", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DNFldAdendadiferencia.
        '''</summary>
        Friend ReadOnly Property DNFldAdendadiferencia() As String
            Get
                Return ResourceManager.GetString("DNFldAdendadiferencia", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource document_1 of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property document_1() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("document_1", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string DTheBook.
        '''</summary>
        Friend ReadOnly Property DTheBook() As String
            Get
                Return ResourceManager.GetString("DTheBook", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string eProductSupplier.
        '''</summary>
        Friend ReadOnly Property eProductSupplier() As String
            Get
                Return ResourceManager.GetString("eProductSupplier", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ErrorProcessingAddendaNode.
        '''</summary>
        Friend ReadOnly Property ErrorProcessingAddendaNode() As String
            Get
                Return ResourceManager.GetString("ErrorProcessingAddendaNode", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ErrorXMLFinishedChilds.
        '''</summary>
        Friend ReadOnly Property ErrorXMLFinishedChilds() As String
            Get
                Return ResourceManager.GetString("ErrorXMLFinishedChilds", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string ErrorXMLUndefined.
        '''</summary>
        Friend ReadOnly Property ErrorXMLUndefined() As String
            Get
                Return ResourceManager.GetString("ErrorXMLUndefined", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string field_cancelado.
        '''</summary>
        Friend ReadOnly Property field_cancelado() As String
            Get
                Return ResourceManager.GetString("field_cancelado", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string field_cfdi_tipodocumento_facturaIVAIEPS.
        '''</summary>
        Friend ReadOnly Property field_cfdi_tipodocumento_facturaIVAIEPS() As String
            Get
                Return ResourceManager.GetString("field_cfdi_tipodocumento_facturaIVAIEPS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string field_fechatimbrado.
        '''</summary>
        Friend ReadOnly Property field_fechatimbrado() As String
            Get
                Return ResourceManager.GetString("field_fechatimbrado", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string field_i_identificador.
        '''</summary>
        Friend ReadOnly Property field_i_identificador() As String
            Get
                Return ResourceManager.GetString("field_i_identificador", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string field_I_TipoXBook.
        '''</summary>
        Friend ReadOnly Property field_I_TipoXBook() As String
            Get
                Return ResourceManager.GetString("field_I_TipoXBook", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string field_ID.
        '''</summary>
        Friend ReadOnly Property field_ID() As String
            Get
                Return ResourceManager.GetString("field_ID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string field_uuid.
        '''</summary>
        Friend ReadOnly Property field_uuid() As String
            Get
                Return ResourceManager.GetString("field_uuid", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string FieldFormatError.
        '''</summary>
        Friend ReadOnly Property FieldFormatError() As String
            Get
                Return ResourceManager.GetString("FieldFormatError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string FieldValueEror.
        '''</summary>
        Friend ReadOnly Property FieldValueEror() As String
            Get
                Return ResourceManager.GetString("FieldValueEror", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string FielListError.
        '''</summary>
        Friend ReadOnly Property FielListError() As String
            Get
                Return ResourceManager.GetString("FielListError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource folder_blue of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property folder_blue() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_blue", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GC_GuarDataReportAnualComprasProductosGeneric2 of type Byte().
        '''</summary>
        Friend ReadOnly Property GC_GuarDataReportAnualComprasProductosGeneric2() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GC_GuarDataReportAnualComprasProductosGeneric2", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GC_GuarDataReportComprasAnualProductos of type Byte().
        '''</summary>
        Friend ReadOnly Property GC_GuarDataReportComprasAnualProductos() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GC_GuarDataReportComprasAnualProductos", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GC_GuarDataReportComprasProductos of type Byte().
        '''</summary>
        Friend ReadOnly Property GC_GuarDataReportComprasProductos() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GC_GuarDataReportComprasProductos", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GC_GuarDataReporteComprasProductosGeneric of type Byte().
        '''</summary>
        Friend ReadOnly Property GC_GuarDataReporteComprasProductosGeneric() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GC_GuarDataReporteComprasProductosGeneric", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GC_GuarDataReporteComprasProductosGeneric2p of type Byte().
        '''</summary>
        Friend ReadOnly Property GC_GuarDataReporteComprasProductosGeneric2p() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GC_GuarDataReporteComprasProductosGeneric2p", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GC_GuarDataReporteVentasProductosGeneric of type Byte().
        '''</summary>
        Friend ReadOnly Property GC_GuarDataReporteVentasProductosGeneric() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GC_GuarDataReporteVentasProductosGeneric", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GC_GuarDataReportIngresosEgresos of type Byte().
        '''</summary>
        Friend ReadOnly Property GC_GuarDataReportIngresosEgresos() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GC_GuarDataReportIngresosEgresos", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string GetBookStructureError.
        '''</summary>
        Friend ReadOnly Property GetBookStructureError() As String
            Get
                Return ResourceManager.GetString("GetBookStructureError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string GetEstado_UUID.
        '''</summary>
        Friend ReadOnly Property GetEstado_UUID() As String
            Get
                Return ResourceManager.GetString("GetEstado_UUID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string GetReporteGetComprasProducto_310.
        '''</summary>
        Friend ReadOnly Property GetReporteGetComprasProducto_310() As String
            Get
                Return ResourceManager.GetString("GetReporteGetComprasProducto_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string GetReporteGetComprasProveedor_Name_310.
        '''</summary>
        Friend ReadOnly Property GetReporteGetComprasProveedor_Name_310() As String
            Get
                Return ResourceManager.GetString("GetReporteGetComprasProveedor_Name_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string GetReporteGetVentasProducto_310.
        '''</summary>
        Friend ReadOnly Property GetReporteGetVentasProducto_310() As String
            Get
                Return ResourceManager.GetString("GetReporteGetVentasProducto_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string GetValidos_VARIOS_Fechas.
        '''</summary>
        Friend ReadOnly Property GetValidos_VARIOS_Fechas() As String
            Get
                Return ResourceManager.GetString("GetValidos_VARIOS_Fechas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string GetValidos_VARIOS_Fechas_RFC.
        '''</summary>
        Friend ReadOnly Property GetValidos_VARIOS_Fechas_RFC() As String
            Get
                Return ResourceManager.GetString("GetValidos_VARIOS_Fechas_RFC", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraBAL_GetOrCreateGetReporteGetComprasProveedor_100.
        '''</summary>
        Friend ReadOnly Property gMaestraBAL_GetOrCreateGetReporteGetComprasProveedor_100() As String
            Get
                Return ResourceManager.GetString("gMaestraBAL_GetOrCreateGetReporteGetComprasProveedor_100", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100.
        '''</summary>
        Friend ReadOnly Property gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100() As String
            Get
                Return ResourceManager.GetString("gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100_01.
        '''</summary>
        Friend ReadOnly Property gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100_01() As String
            Get
                Return ResourceManager.GetString("gMaestraBAL_GetOrCreateGetReporteGetVentasCliente_100_01", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GuarDataReportAnualComprasProductosGeneric2 of type Byte().
        '''</summary>
        Friend ReadOnly Property GuarDataReportAnualComprasProductosGeneric2() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GuarDataReportAnualComprasProductosGeneric2", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GuarDataReportComprasAnualProductos of type Byte().
        '''</summary>
        Friend ReadOnly Property GuarDataReportComprasAnualProductos() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GuarDataReportComprasAnualProductos", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GuarDataReportComprasProductos of type Byte().
        '''</summary>
        Friend ReadOnly Property GuarDataReportComprasProductos() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GuarDataReportComprasProductos", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GuarDataReporteComprasProductosGeneric of type Byte().
        '''</summary>
        Friend ReadOnly Property GuarDataReporteComprasProductosGeneric() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GuarDataReporteComprasProductosGeneric", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GuarDataReporteComprasProductosGeneric2p of type Byte().
        '''</summary>
        Friend ReadOnly Property GuarDataReporteComprasProductosGeneric2p() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GuarDataReporteComprasProductosGeneric2p", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GuarDataReporteVentasProductosGeneric of type Byte().
        '''</summary>
        Friend ReadOnly Property GuarDataReporteVentasProductosGeneric() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GuarDataReporteVentasProductosGeneric", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource GuarDataReportIngresosEgresos of type Byte().
        '''</summary>
        Friend ReadOnly Property GuarDataReportIngresosEgresos() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("GuarDataReportIngresosEgresos", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource Payment_White of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Payment_White() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Payment_White", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource PaymentMade of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PaymentMade() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PaymentMade", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource rComprasAnualesGenericRpt_310 of type Byte().
        '''</summary>
        Friend ReadOnly Property rComprasAnualesGenericRpt_310() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("rComprasAnualesGenericRpt_310", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string RemoveAddendaNodeError.
        '''</summary>
        Friend ReadOnly Property RemoveAddendaNodeError() As String
            Get
                Return ResourceManager.GetString("RemoveAddendaNodeError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource Report_Details_white of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Report_Details_white() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Report_Details_white", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource ReporteFacturas of type Byte().
        '''</summary>
        Friend ReadOnly Property ReporteFacturas() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ReporteFacturas", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rIngresosAnuales.
        '''</summary>
        Friend ReadOnly Property rIngresosAnuales() As String
            Get
                Return ResourceManager.GetString("rIngresosAnuales", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrEnviosPorProveedor_20.
        '''</summary>
        Friend ReadOnly Property rStrEnviosPorProveedor_20() As String
            Get
                Return ResourceManager.GetString("rStrEnviosPorProveedor_20", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrEnviosPorProveedor_310.
        '''</summary>
        Friend ReadOnly Property rStrEnviosPorProveedor_310() As String
            Get
                Return ResourceManager.GetString("rStrEnviosPorProveedor_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrEnviosPorProveedor_330.
        '''</summary>
        Friend ReadOnly Property rStrEnviosPorProveedor_330() As String
            Get
                Return ResourceManager.GetString("rStrEnviosPorProveedor_330", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrEnviosPorProveedor_36.
        '''</summary>
        Friend ReadOnly Property rStrEnviosPorProveedor_36() As String
            Get
                Return ResourceManager.GetString("rStrEnviosPorProveedor_36", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrEnviosPorProveedor_510.
        '''</summary>
        Friend ReadOnly Property rStrEnviosPorProveedor_510() As String
            Get
                Return ResourceManager.GetString("rStrEnviosPorProveedor_510", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrEnviosPorProveedor_88.
        '''</summary>
        Friend ReadOnly Property rStrEnviosPorProveedor_88() As String
            Get
                Return ResourceManager.GetString("rStrEnviosPorProveedor_88", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrListaCfdisPorAnio_310.
        '''</summary>
        Friend ReadOnly Property rStrListaCfdisPorAnio_310() As String
            Get
                Return ResourceManager.GetString("rStrListaCfdisPorAnio_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrListaCfdisPorAnio_510.
        '''</summary>
        Friend ReadOnly Property rStrListaCfdisPorAnio_510() As String
            Get
                Return ResourceManager.GetString("rStrListaCfdisPorAnio_510", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrVentasPorCliente_310.
        '''</summary>
        Friend ReadOnly Property rStrVentasPorCliente_310() As String
            Get
                Return ResourceManager.GetString("rStrVentasPorCliente_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string rStrVentasPorCliente_510.
        '''</summary>
        Friend ReadOnly Property rStrVentasPorCliente_510() As String
            Get
                Return ResourceManager.GetString("rStrVentasPorCliente_510", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource rVentasAnualesGenericRpt_310 of type Byte().
        '''</summary>
        Friend ReadOnly Property rVentasAnualesGenericRpt_310() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("rVentasAnualesGenericRpt_310", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource Save of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Save() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Select_Comprobante_based_Book.
        '''</summary>
        Friend ReadOnly Property Select_Comprobante_based_Book() As String
            Get
                Return ResourceManager.GetString("Select_Comprobante_based_Book", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Select_Comprobante_based_Book_NoControl.
        '''</summary>
        Friend ReadOnly Property Select_Comprobante_based_Book_NoControl() As String
            Get
                Return ResourceManager.GetString("Select_Comprobante_based_Book_NoControl", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string Select_Comprobante_based_Book_SerieFolio.
        '''</summary>
        Friend ReadOnly Property Select_Comprobante_based_Book_SerieFolio() As String
            Get
                Return ResourceManager.GetString("Select_Comprobante_based_Book_SerieFolio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource Settings of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Settings() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Settings", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sFiltroVentasAnuales_18.
        '''</summary>
        Friend ReadOnly Property sFiltroVentasAnuales_18() As String
            Get
                Return ResourceManager.GetString("sFiltroVentasAnuales_18", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string SQL_BOOK_INVOICE_GENERIC_NAME.
        '''</summary>
        Friend ReadOnly Property SQL_BOOK_INVOICE_GENERIC_NAME() As String
            Get
                Return ResourceManager.GetString("SQL_BOOK_INVOICE_GENERIC_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string SQL_OBTENER_CATALOGO_BookByMonth.
        '''</summary>
        Friend ReadOnly Property SQL_OBTENER_CATALOGO_BookByMonth() As String
            Get
                Return ResourceManager.GetString("SQL_OBTENER_CATALOGO_BookByMonth", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string SQL_OBTENER_CATALOGO_LIBROS.
        '''</summary>
        Friend ReadOnly Property SQL_OBTENER_CATALOGO_LIBROS() As String
            Get
                Return ResourceManager.GetString("SQL_OBTENER_CATALOGO_LIBROS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string SQL_OBTIENE_FACTURA_BY_SERIE_FOLIO.
        '''</summary>
        Friend ReadOnly Property SQL_OBTIENE_FACTURA_BY_SERIE_FOLIO() As String
            Get
                Return ResourceManager.GetString("SQL_OBTIENE_FACTURA_BY_SERIE_FOLIO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string SQL_OBTIENE_FACTURA_BY_SERIE_FOLIO_RFC.
        '''</summary>
        Friend ReadOnly Property SQL_OBTIENE_FACTURA_BY_SERIE_FOLIO_RFC() As String
            Get
                Return ResourceManager.GetString("SQL_OBTIENE_FACTURA_BY_SERIE_FOLIO_RFC", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string SQL_OBTIENE_FACTURA_BY_UUID.
        '''</summary>
        Friend ReadOnly Property SQL_OBTIENE_FACTURA_BY_UUID() As String
            Get
                Return ResourceManager.GetString("SQL_OBTIENE_FACTURA_BY_UUID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sREPO_COMPRASANUALES_GENERIC_04.
        '''</summary>
        Friend ReadOnly Property sREPO_COMPRASANUALES_GENERIC_04() As String
            Get
                Return ResourceManager.GetString("sREPO_COMPRASANUALES_GENERIC_04", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sREPO_COMPRASANUALES_GENERIC_310.
        '''</summary>
        Friend ReadOnly Property sREPO_COMPRASANUALES_GENERIC_310() As String
            Get
                Return ResourceManager.GetString("sREPO_COMPRASANUALES_GENERIC_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sREPO_VENTASANUALES_GENERIC_02.
        '''</summary>
        Friend ReadOnly Property sREPO_VENTASANUALES_GENERIC_02() As String
            Get
                Return ResourceManager.GetString("sREPO_VENTASANUALES_GENERIC_02", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sREPO_VENTASANUALES_GENERIC_04.
        '''</summary>
        Friend ReadOnly Property sREPO_VENTASANUALES_GENERIC_04() As String
            Get
                Return ResourceManager.GetString("sREPO_VENTASANUALES_GENERIC_04", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sREPO_VENTASANUALES_GENERIC_06.
        '''</summary>
        Friend ReadOnly Property sREPO_VENTASANUALES_GENERIC_06() As String
            Get
                Return ResourceManager.GetString("sREPO_VENTASANUALES_GENERIC_06", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sREPO_VENTASANUALES_GENERIC_310.
        '''</summary>
        Friend ReadOnly Property sREPO_VENTASANUALES_GENERIC_310() As String
            Get
                Return ResourceManager.GetString("sREPO_VENTASANUALES_GENERIC_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sREPO_VENTASANUALES_GENERIC_510.
        '''</summary>
        Friend ReadOnly Property sREPO_VENTASANUALES_GENERIC_510() As String
            Get
                Return ResourceManager.GetString("sREPO_VENTASANUALES_GENERIC_510", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sREPO_VENTASPORCLIENTE_310.
        '''</summary>
        Friend ReadOnly Property sREPO_VENTASPORCLIENTE_310() As String
            Get
                Return ResourceManager.GetString("sREPO_VENTASPORCLIENTE_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteComprobantesDuplicados_510.
        '''</summary>
        Friend ReadOnly Property sReporteComprobantesDuplicados_510() As String
            Get
                Return ResourceManager.GetString("sReporteComprobantesDuplicados_510", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteComprobantesDuplicados_Name_310.
        '''</summary>
        Friend ReadOnly Property sReporteComprobantesDuplicados_Name_310() As String
            Get
                Return ResourceManager.GetString("sReporteComprobantesDuplicados_Name_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado1_330.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado1_330() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado1_330", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_00.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_00() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_00", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_01.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_01() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_01", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_02.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_02() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_02", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_03.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_03() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_03", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_04.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_04() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_04", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_05.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_05() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_05", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_10.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_10() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_10", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_11.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_11() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_11", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_18.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_18() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_18", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_20.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_20() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_20", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_30.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_30() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_30", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_31.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_31() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_31", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_310.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_310() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_310", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_410.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_410() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_410", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_411.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_411() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_411", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string sReporteFacturasCreadasDetallado_510.
        '''</summary>
        Friend ReadOnly Property sReporteFacturasCreadasDetallado_510() As String
            Get
                Return ResourceManager.GetString("sReporteFacturasCreadasDetallado_510", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource Storage of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Storage() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Storage", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource Store of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Store() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Store", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string strParamFaltante.
        '''</summary>
        Friend ReadOnly Property strParamFaltante() As String
            Get
                Return ResourceManager.GetString("strParamFaltante", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource Suppliers_Payment_white1 of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Suppliers_Payment_white1() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Suppliers_Payment_white1", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource Sync_White of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sync_White() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sync_White", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string TemplateVersionAddendas.
        '''</summary>
        Friend ReadOnly Property TemplateVersionAddendas() As String
            Get
                Return ResourceManager.GetString("TemplateVersionAddendas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up the resource XLS16x16_2 of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property XLS16x16_2() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("XLS16x16_2", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up the localized string XMLEnBlanco.
        '''</summary>
        Friend ReadOnly Property XMLEnBlanco() As String
            Get
                Return ResourceManager.GetString("XMLEnBlanco", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
