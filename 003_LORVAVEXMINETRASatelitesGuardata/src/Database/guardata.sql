-- Libros de Guardata que lee y escribe la capa de datos del Core, registrados en el catálogo eBooks (Lorvavex/Database/lorvavex.sql).
-- Cada libro: Name = nombre que busca el código, HeaderTable = tabla que usa su SQL, PrimaryKey = columna de UpdateinBook.
CREATE TABLE gMaestra (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    uuid NVARCHAR(50) NULL,
    Serie NVARCHAR(50) NULL,
    Folio NVARCHAR(50) NULL,
    Origen NVARCHAR(50) NULL,
    TipoComprobante NVARCHAR(50) NULL,
    VersionCFDI NVARCHAR(10) NULL,
    RFCEmisor NVARCHAR(20) NULL,
    RazonSocialEmisor NVARCHAR(300) NULL,
    RFCReceptor NVARCHAR(20) NULL,
    RazonSocialReceptor NVARCHAR(300) NULL,
    FechaFacturacion DATETIME NULL,
    FechaTimbrado DATETIME NULL,
    FechaPago DATETIME NULL,
    FechaCancelacion DATETIME NULL,
    Año INT NULL,
    Mes NVARCHAR(20) NULL,
    Subtotal DECIMAL(18,6) NULL,
    Descuento DECIMAL(18,6) NULL,
    Iva DECIMAL(18,6) NULL,
    ISHPorcentaje DECIMAL(18,6) NULL,
    ISHImporte DECIMAL(18,6) NULL,
    Total DECIMAL(18,6) NULL,
    MontoPago DECIMAL(18,6) NULL,
    Moneda NVARCHAR(10) NULL,
    TipoDeCambio DECIMAL(18,6) NULL,
    FormaDePago NVARCHAR(50) NULL,
    MetodoDePago NVARCHAR(50) NULL,
    LugarExpedicion NVARCHAR(50) NULL,
    Cancelado BIT NULL,
    CanceladoContabilizado BIT NULL,
    AcuseCancelado NVARCHAR(MAX) NULL,
    IsValid BIT NULL,
    Informacion NVARCHAR(MAX) NULL,
    XML NVARCHAR(MAX) NULL,
    IdPDF INT NULL,
    AgrupacionId INT NULL,
    Sucursal INT NULL,
    ClaveNomina NVARCHAR(50) NULL,
    TipoNomina NVARCHAR(50) NULL,
    PeriodicidadPago NVARCHAR(50) NULL,
    PolizaGenerada BIT NULL,
    FechaGeneracionPoliza DATETIME NULL,
    Observaciones1 NVARCHAR(500) NULL,
    Observaciones2 NVARCHAR(500) NULL,
    Observaciones3 NVARCHAR(500) NULL,
    Observaciones4 NVARCHAR(500) NULL,
    Observaciones5 NVARCHAR(500) NULL,
    EstatusSAT NVARCHAR(50) NULL,
    FechaIniSAT DATETIME NULL,
    FechaUltSAT DATETIME NULL,
    FechaCambioEstatus DATETIME NULL,
    IdgEnvioCorreos INT NULL,
    numOrden NVARCHAR(50) NULL,
    PlantillaId INT NULL
)
GO
CREATE TABLE gComprobanteENC (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    IdgMaestra INT NULL,
    UUID NVARCHAR(60) NULL,
    Serie NVARCHAR(50) NULL,
    Folio NVARCHAR(50) NULL,
    FechaTimbrado DATETIME NULL,
    NoCertificadoSAT NVARCHAR(50) NULL,
    SelloCFD NVARCHAR(MAX) NULL,
    SelloSAT NVARCHAR(MAX) NULL,
    Confirmacion NVARCHAR(50) NULL,
    FormaDePago NVARCHAR(50) NULL,
    CondicionesDePago NVARCHAR(500) NULL,
    Subtotal DECIMAL(18,6) NULL,
    Descuento DECIMAL(18,6) NULL,
    Iva DECIMAL(18,6) NULL,
    Total DECIMAL(18,6) NULL,
    CantidadConLetra NVARCHAR(500) NULL,
    EmisorRFC NVARCHAR(20) NULL,
    EmisorRazonSocial NVARCHAR(300) NULL,
    EmisorCalle NVARCHAR(200) NULL,
    EmisorNoExterior NVARCHAR(50) NULL,
    EmisorColonia NVARCHAR(200) NULL,
    EmisorMunicipio NVARCHAR(200) NULL,
    EmisorEstado NVARCHAR(100) NULL,
    EmisorPais NVARCHAR(100) NULL,
    EmisorCodigoPostal NVARCHAR(10) NULL,
    ReceptorRFC NVARCHAR(20) NULL,
    ReceptorRazonSocial NVARCHAR(300) NULL,
    ReceptorCalle NVARCHAR(200) NULL,
    ReceptorNoExterior NVARCHAR(50) NULL,
    ReceptorColonia NVARCHAR(200) NULL,
    ReceptorMunicipio NVARCHAR(200) NULL,
    ReceptorEstado NVARCHAR(100) NULL,
    ReceptorPais NVARCHAR(100) NULL,
    ReceptorCodigoPostal NVARCHAR(10) NULL,
    ReceptorResidenciafiscal NVARCHAR(10) NULL,
    ReceptorNumRegIdTrib NVARCHAR(50) NULL,
    ReceptorUsoCFDI NVARCHAR(10) NULL,
    CfdiRelacionadoTipoRelacion NVARCHAR(10) NULL,
    CfdiRelacionadoUUID NVARCHAR(60) NULL
)
GO
CREATE TABLE gComprobanteDET (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    ComprobanteId INT NULL,
    Clave NVARCHAR(50) NULL,
    NoIdentificacion NVARCHAR(100) NULL,
    ClaveProdServ NVARCHAR(20) NULL,
    ClaveUnidad NVARCHAR(20) NULL,
    Unidad NVARCHAR(50) NULL,
    Descripcion NVARCHAR(1000) NULL,
    Cantidad DECIMAL(18,6) NULL,
    ValorUnitario DECIMAL(18,6) NULL,
    Importe DECIMAL(18,6) NULL,
    DescuentoC DECIMAL(18,6) NULL,
    Tras_Base DECIMAL(18,6) NULL,
    Tras_Impuesto NVARCHAR(10) NULL,
    Tras_TipoFactor NVARCHAR(10) NULL,
    Tras_TasaoCuota DECIMAL(18,6) NULL,
    Tras_Importe DECIMAL(18,6) NULL,
    Tras_Iva DECIMAL(18,6) NULL,
    Tras_IEPS DECIMAL(18,6) NULL,
    Ret_Base DECIMAL(18,6) NULL,
    Ret_Impuesto NVARCHAR(10) NULL,
    Ret_TipoFactor NVARCHAR(10) NULL,
    Ret_TasaoCuota DECIMAL(18,6) NULL,
    Ret_Importe DECIMAL(18,6) NULL
)
GO
CREATE TABLE gBitacora (
    IdgBitacora INT IDENTITY(1,1) PRIMARY KEY,
    FechaImportacion DATETIME NULL,
    FileName NVARCHAR(260) NULL,
    FullFileName NVARCHAR(1000) NULL,
    IdgMaestra INT NULL,
    Message NVARCHAR(MAX) NULL,
    XML NVARCHAR(MAX) NULL,
    Origen NVARCHAR(50) NULL,
    Usuario NVARCHAR(50) NULL,
    Evento NVARCHAR(100) NULL,
    FechaDeEvento DATETIME NULL,
    SolicitudId INT NULL,
    Bloqueado BIT NOT NULL DEFAULT 0
)
GO
-- CLS_AgrupacionesDAL filtra y borra por Id (su SQL); CLS_AgrupacionesInfo.FieldNames.Id dice NUM_DOC.
CREATE TABLE gAgrupaciones (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Nombre NVARCHAR(200) NULL,
    Descripcion NVARCHAR(500) NULL,
    ParentId INT NULL,
    PrintFormaName NVARCHAR(200) NULL,
    Origen NVARCHAR(50) NULL,
    TipoComprobante NVARCHAR(50) NULL,
    IsDefault BIT NULL,
    _createdby NVARCHAR(10) NULL
)
GO
-- CLS_FilesAttechedDAL lee y escribe Id; CLS_FilesAttechedInfo.DataBaseFieldName.Id dice Num_Doc.
CREATE TABLE gFilesAttached (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    gMaestraId INT NULL,
    FileUploadedId INT NULL,
    Nombre NVARCHAR(260) NULL,
    Descripcion NVARCHAR(500) NULL,
    Ruta_Archivo NVARCHAR(1000) NULL
)
GO
-- Columnas de CLS_GeneralConfigDAL, que lee y escribe el libro; CLS_GeneralConfigInfo.DataBaseFieldName da otros nombres.
CREATE TABLE gGeneralConfig (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    RUTA_IMPORTACION_ERROR NVARCHAR(500) NULL,
    RUTA_IMPORTACION_PROCESADO NVARCHAR(500) NULL,
    RUTA_IMPORTACION_XML NVARCHAR(500) NULL,
    N_CUENTA_IVA_X_PAGAR NVARCHAR(50) NULL,
    N_CUENTA_IVA_X_COBRAR NVARCHAR(50) NULL,
    TIPO_FECHA NVARCHAR(50) NULL,
    MOSTRAR_IMPUESTOS BIT NULL,
    MOSTRAR_IMPUESTOS_SUM BIT NULL,
    MOSTRAR_IMPUESTOS_DET BIT NULL,
    ORIGEN_DATOS INT NULL,
    IMPORTAR_CLIENTE_AUTO BIT NULL,
    IMPORTAR_PROVEEDOR_AUTO BIT NULL,
    IMPORTAR_TRABAJADOR_AUTO BIT NULL,
    IMPORTAR_PRODUCTO_AUTO BIT NULL,
    IMPORTAR_PRODUCTO_PROVEEDOR BIT NULL,
    IMPORTAR_PRODUCTO_TRABAJADOR BIT NULL,
    IMPORTAR_ESPIRIT BIT NULL,
    ID_PROYECTO_ESPIRIT NVARCHAR(50) NULL,
    FORMATO_NOMBRES_EXPORT NVARCHAR(200) NULL,
    VALIDAR_ESTATUS_SAT BIT NULL,
    LAYOUT_TO_USE INT NULL,
    TIPO_MIGRACION INT NULL
)
GO
CREATE TABLE gGruposComprobantes (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    GruposNombreId INT NULL,
    UUID NVARCHAR(60) NULL,
    gMaestraId INT NULL,
    Mes NVARCHAR(20) NULL,
    Año INT NULL,
    RFC NVARCHAR(20) NULL,
    Monto DECIMAL(18,6) NULL
)
GO
CREATE TABLE gGruposNombres (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    Nombre NVARCHAR(200) NULL,
    Descripcion NVARCHAR(500) NULL,
    MesGrupo INT NULL,
    AnioGrupo INT NULL
)
GO
CREATE TABLE gRetenciones (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    IdComprobante INT NULL,
    Clave_Impuesto NVARCHAR(10) NULL,
    impuesto NVARCHAR(10) NULL,
    importe DECIMAL(18,6) NULL
)
GO
CREATE TABLE gTraslados (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    IdComprobante INT NULL,
    Clave_Impuesto NVARCHAR(10) NULL,
    impuesto NVARCHAR(10) NULL,
    TipoFactor NVARCHAR(10) NULL,
    tasa DECIMAL(18,6) NULL,
    importe DECIMAL(18,6) NULL
)
GO
CREATE TABLE gImpuestoProducto (
    Num_Doc INT IDENTITY(1,1) PRIMARY KEY,
    IdDetalle INT NULL,
    Tipo NVARCHAR(20) NULL,
    Impuesto NVARCHAR(10) NULL,
    TipoFactor NVARCHAR(10) NULL,
    TasaOCuota DECIMAL(18,6) NULL,
    Base DECIMAL(18,6) NULL,
    Importe DECIMAL(18,6) NULL
)
GO
CREATE TABLE gCFDIRelacionado (
    num_doc INT IDENTITY(1,1) PRIMARY KEY,
    OperacionId INT NULL,
    UUID NVARCHAR(60) NULL
)
GO
CREATE TABLE gMaestraObservaciones (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    UUID NVARCHAR(60) NULL,
    Observaciones1 NVARCHAR(500) NULL,
    Observaciones2 NVARCHAR(500) NULL,
    Observaciones3 NVARCHAR(500) NULL,
    Observaciones4 NVARCHAR(500) NULL,
    Observaciones5 NVARCHAR(500) NULL,
    Estatus NVARCHAR(50) NULL
)
GO
-- Series y sucursales asignadas a cada usuario (CatUserSerie, CatUserSucursal).
CREATE TABLE Aud_UserSerie (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    AsignadoAUsuario NVARCHAR(50) NULL,
    Serie NVARCHAR(15) NULL
)
GO
CREATE TABLE Aud_UserSucursal (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    AsignadoAUsuario NVARCHAR(50) NULL,
    Sucursal NVARCHAR(100) NULL
)
GO
-- Encabezados de facturas DIOT y archivos XML que lee y borra CLS_DIOT_DAL.
CREATE TABLE ELE_HEADER_INVOICE_DIOT (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    BookCode NVARCHAR(50) NULL,
    Row NVARCHAR(50) NULL
)
GO
CREATE TABLE ELE_ARCHIVES (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    ArchiveName NVARCHAR(260) NULL,
    ArchiveContent NVARCHAR(MAX) NULL
)
GO
-- Columnas con los nombres de AddendasBook.Tags que usa CLS_AddendaDAO.
CREATE TABLE eFact_Addendas (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Rfc NVARCHAR(20) NULL,
    NombreComercial NVARCHAR(300) NULL,
    TipoComprobante INT NULL,
    AddendaXmlFile NVARCHAR(MAX) NULL,
    AddendaType NVARCHAR(50) NULL,
    AddendaBookId INT NULL,
    AdddendaViewId INT NULL,
    AddendaComplemento INT NULL,
    IsAddendaGeneral BIT NULL
)
GO
-- VC001 descripción, N1100 TipoCfd, N1101 CFDDirection, N1102 IsRetencion, N2110 TipoOperacion, VC028/VC504/VC505 reporte (VC504 VARBINARY(MAX) como en AlterTableFieldReport).
CREATE TABLE eFact_OperType (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    VC001 NVARCHAR(200) NULL,
    N1100 INT NULL,
    N1101 INT NULL,
    N1102 INT NULL,
    N2110 INT NULL,
    VC028 NVARCHAR(200) NULL,
    VC504 VARBINARY(MAX) NULL,
    VC505 NVARCHAR(50) NULL
)
GO
CREATE TABLE eduBOOK_COS_SERIES (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Serie NVARCHAR(15) NULL,
    NextFolio BIGINT NULL,
    Rfc NVARCHAR(20) NULL,
    OperationType INT NULL,
    Id_Libro INT NULL,
    Estado BIT NULL,
    Id_Retencion BIT NULL,
    TimbraFactura NVARCHAR(50) NULL,
    OmitirFactura BIT NULL
)
GO
CREATE TABLE eduBOOK_COS_SERIES_DET (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Id_Master INT NULL,
    ApprovalNumber INT NULL,
    ApprovalYear INT NULL,
    FirstFolio BIGINT NULL,
    LastFolio BIGINT NULL,
    SerialKey NVARCHAR(500) NULL,
    XmlFolios NVARCHAR(MAX) NULL
)
GO
-- Complementos de pago: campos de GetBookFields..GetBookFields6 de CLS_ComplementosPagosBAL (nombres de los FieldNames, tipos y largos de ahí).
CREATE TABLE ComplementosPagos (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    Version NVARCHAR(50) NULL,
    OperacionId INT NULL,
    OperacionBookId INT NULL,
    OperacionGenericId INT NULL
)
GO
CREATE TABLE ComplementosPagosPago (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    FechaPago DATETIME NULL,
    FormaDePagoP NVARCHAR(50) NULL,
    MonedaP NVARCHAR(50) NULL,
    TipoCambioP NVARCHAR(50) NULL,
    Monto NVARCHAR(50) NULL,
    NumOperacion NVARCHAR(100) NULL,
    RfcEmisorCtaOrd NVARCHAR(50) NULL,
    NomBancoOrdExt NVARCHAR(300) NULL,
    CtaOrdenante NVARCHAR(50) NULL,
    RfcEmisorCtaBen NVARCHAR(50) NULL,
    CtaBeneficiario NVARCHAR(50) NULL,
    TipoCadPago NVARCHAR(50) NULL,
    CertPago NVARCHAR(500) NULL,
    CadPago NVARCHAR(MAX) NULL,
    SelloPago NVARCHAR(500) NULL,
    IDENC INT NULL,
    RFC NVARCHAR(50) NULL,
    Generated NVARCHAR(50) NULL,
    Comprobante NVARCHAR(50) NULL,
    BookId NVARCHAR(50) NULL
)
GO
CREATE TABLE ComplementosPagosDoctoRelacionado (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    IdDocumento NVARCHAR(50) NULL,
    Serie NVARCHAR(50) NULL,
    Folio NVARCHAR(50) NULL,
    MonedaDR NVARCHAR(50) NULL,
    TipoCambioDR NVARCHAR(50) NULL,
    MetodoDePagoDR NVARCHAR(50) NULL,
    NumParcialidad NVARCHAR(50) NULL,
    ImpSaldoAnt NVARCHAR(50) NULL,
    ImpPagado NVARCHAR(50) NULL,
    ImpSaldoInsoluto NVARCHAR(50) NULL,
    OperacionId INT NULL
)
GO
CREATE TABLE ComplementosPagosImpuestos (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    TotalImpuestosRetenidos NVARCHAR(50) NULL,
    TotalImpuestosTrasladados NVARCHAR(50) NULL,
    OperacionId INT NULL
)
GO
CREATE TABLE ComplementosPagosRetencion (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    Impuesto NVARCHAR(50) NULL,
    Importe NVARCHAR(50) NULL,
    OperacionId INT NULL
)
GO
CREATE TABLE ComplementosPagosTraslado (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    Impuesto NVARCHAR(50) NULL,
    TipoFactor NVARCHAR(50) NULL,
    TasaOCuota NVARCHAR(50) NULL,
    Importe NVARCHAR(50) NULL,
    OperacionId INT NULL
)
GO
-- gMaestra se busca también como eBook_gMaestra (CLS_gMaestraDAL.Insert(info)) y MAESTRAS (CLS_gMaestraDAL.Update(info, Transaction)).
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gMaestra', N'gMaestra', N'ID')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'eBook_gMaestra', N'gMaestra', N'ID')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'MAESTRAS', N'gMaestra', N'ID')
INSERT INTO eBooks (Name, HeaderTable, DetailTable, PrimaryKey, LinkColumn) VALUES (N'gComprobanteENC', N'gComprobanteENC', N'gComprobanteDET', N'Id', N'ComprobanteId')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gBitacora', N'gBitacora', N'IdgBitacora')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gAgrupaciones', N'gAgrupaciones', N'Id')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gFilesAttached', N'gFilesAttached', N'Id')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gGeneralConfig', N'gGeneralConfig', N'Id')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gGruposComprobantes', N'gGruposComprobantes', N'NUM_DOC')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gGruposNombres', N'gGruposNombres', N'NUM_DOC')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gRetenciones', N'gRetenciones', N'Id')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gTraslados', N'gTraslados', N'Id')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gImpuestoProducto', N'gImpuestoProducto', N'Num_Doc')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gCFDIRelacionado', N'gCFDIRelacionado', N'num_doc')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gMaestraObservaciones', N'gMaestraObservaciones', N'Id')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'Aud_UserSerie', N'Aud_UserSerie', N'Id')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'Aud_UserSucursal', N'Aud_UserSucursal', N'Id')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'eFact_Addendas', N'eFact_Addendas', N'Id')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'eFact_OperType', N'eFact_OperType', N'ID')
INSERT INTO TAB_EST (Name, Tab_Tipo) VALUES (N'eFact_OperType', 3)
INSERT INTO eBooks (Name, HeaderTable, DetailTable, PrimaryKey, LinkColumn) VALUES (N'eduBOOK_COS_SERIES', N'eduBOOK_COS_SERIES', N'eduBOOK_COS_SERIES_DET', N'Id', N'Id_Master')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'ComplementosPagos', N'ComplementosPagos', N'NUM_DOC')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'ComplementosPagosPago', N'ComplementosPagosPago', N'NUM_DOC')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'ComplementosPagosDoctoRelacionado', N'ComplementosPagosDoctoRelacionado', N'NUM_DOC')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'ComplementosPagosImpuestos', N'ComplementosPagosImpuestos', N'NUM_DOC')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'ComplementosPagosRetencion', N'ComplementosPagosRetencion', N'NUM_DOC')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'ComplementosPagosTraslado', N'ComplementosPagosTraslado', N'NUM_DOC')
GO
-- Certificados de sello de la compañía (CLS_CertificadoDAO): los campos de su plantilla y Active; el .cer va en eBook_FileAttachments (campo CertName).
CREATE TABLE eFact_Certificados (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    CertName NVARCHAR(50) NULL,
    SerialNumber NVARCHAR(50) NULL,
    ValidFrom DATETIME NULL,
    ValidTo DATETIME NULL,
    Auxiliaries NVARCHAR(4000) NULL,
    VigenciaSAT NVARCHAR(50) NULL,
    Active BIT NOT NULL DEFAULT 1
)
GO
-- Lista de certificados del SAT por RFC; las vigencias como texto yyyy-MM-dd HH:mm:ss (CLS_CertificadoBAL las compara así).
CREATE TABLE eFact_CertificadosSAT (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NOT NULL,
    Certificado_No NVARCHAR(20) NOT NULL,
    VigenciaDel NVARCHAR(19) NULL,
    VigenciaAl NVARCHAR(19) NULL,
    Sta INT NOT NULL DEFAULT 0
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'eFact_Certificados', N'eFact_Certificados', N'Id')
GO
-- Recibos de nómina (CLS_ReciboBAL): el complemento nomina/nomina12 de cada CFDI; gMaestra.ClaveNomina guarda su Id.
CREATE TABLE gRecibo (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    IdComprobante INT NULL,
    UUID NVARCHAR(50) NULL,
    NumConceptoComplemento NVARCHAR(60) NULL,
    Version NVARCHAR(10) NULL,
    TipoNomina NVARCHAR(10) NULL,
    FechaPago NVARCHAR(30) NULL,
    FechaInicialPago NVARCHAR(30) NULL,
    FechaFinalPago NVARCHAR(30) NULL,
    NumDiasPagados NVARCHAR(20) NULL,
    PeriodicidadPago NVARCHAR(50) NULL,
    MetodoPago NVARCHAR(50) NULL,
    RFCEmisor NVARCHAR(20) NULL,
    RegistroPatronal NVARCHAR(50) NULL,
    RFCReceptor NVARCHAR(20) NULL,
    Curp NVARCHAR(20) NULL,
    NumEmpleado NVARCHAR(50) NULL,
    TotalPercepciones NVARCHAR(30) NULL,
    TotalDeducciones NVARCHAR(30) NULL,
    FechaAceptado DATETIME NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gRecibo', N'gRecibo', N'Id')
GO
-- Bitácora de las importaciones masivas (CLS_BitacoraMultiempresa_BAL): una corrida y el resultado de cada archivo.
CREATE TABLE gBitacoraMultiempresa (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    FechaEjecucion DATETIME NULL,
    FechaTerminacion DATETIME NULL,
    FechaInicio DATETIME NULL,
    FechaFin DATETIME NULL,
    RFC NVARCHAR(20) NULL,
    NumBuscados INT NULL,
    NumError INT NULL,
    NumImportados INT NULL
)
GO
CREATE TABLE gBitacoraMultiempresaDET (
    NUM_DOC INT IDENTITY(1,1) PRIMARY KEY,
    IdBitacora INT NULL,
    UUID NVARCHAR(50) NULL,
    FechaCreacion DATETIME NULL,
    RealizadoPor NVARCHAR(100) NULL,
    Archivo NVARCHAR(500) NULL,
    RFCEmpresa NVARCHAR(20) NULL,
    Status NVARCHAR(50) NULL,
    Mensaje NVARCHAR(MAX) NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, DetailTable, PrimaryKey, LinkColumn) VALUES (N'gBitacoraMultiempresa', N'gBitacoraMultiempresa', N'gBitacoraMultiempresaDET', N'NUM_DOC', N'IdBitacora')
GO
-- Empresas del usuario (CLS_ComConBAL): RFC y cadena de conexión de cada una.
CREATE TABLE gComCon (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(20) NULL,
    Conn NVARCHAR(500) NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'gComCon', N'gComCon', N'Id')
GO
-- Claves de configuración del sistema (CLS_gMaestraDAL: GuardataUseSerie, GuardataUseSucursal, AplicaConversion_*), activas con Active = 1.
CREATE TABLE CONFIGS (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    SystemKey NVARCHAR(100) NOT NULL,
    Value NVARCHAR(100) NULL,
    Active BIT NOT NULL DEFAULT 1
)
GO
-- Plantillas contables de la maestra (gMaestra.PlantillaId): su primera cuenta de mayor (CLS_gMaestraDAL.GetDtMaestraById).
CREATE TABLE tGEN_PLANTILLAS (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    PrimerCuentaMayor NVARCHAR(100) NULL
)
GO
-- Versión de la estructura de Guardata instalada (CLS_gMaestraDAL.getVersionAud_Sucursal lee el primer renglón; UpdateVersionAud_Suc la escribe).
CREATE TABLE tGEN_AUDITOR_CONT (
    [Version] NVARCHAR(50) NULL
)
GO
INSERT INTO tGEN_AUDITOR_CONT ([Version]) VALUES (NULL)
GO
