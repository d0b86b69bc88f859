-- Libros de recepción de pagos de NorlaVik (CLS_RecepcionPagosDAO): el complemento, sus pagos (IDENC = Id del complemento),
-- los documentos relacionados e impuestos de cada pago (IDENC = Id del pago). Columnas de los Insert/Update y lecturas de esa clase.
CREATE TABLE CPENC_DOCPAGOS (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    Version NVARCHAR(50) NULL,
    IDENC INT NULL,
    OperacionId INT NULL,
    OperacionBookId INT NULL,
    OperacionGenericId INT NULL
)
GO
CREATE TABLE CPENC (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    CUENTA NVARCHAR(50) NULL,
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
    CertPago NVARCHAR(MAX) NULL,
    CadPago NVARCHAR(MAX) NULL,
    SelloPago NVARCHAR(MAX) NULL,
    IDENC INT NULL,
    RFC NVARCHAR(50) NULL,
    Generated NVARCHAR(50) NULL,
    Comprobante NVARCHAR(50) NULL,
    BookId NVARCHAR(50) NULL,
    PROPINA NVARCHAR(50) NULL,
    GranTotal NVARCHAR(50) NULL,
    NO_CONTROL NVARCHAR(50) NULL,
    Num_Doc NVARCHAR(50) NULL
)
GO
-- XML timbrado de los comprobantes de pago (IDENC = el IDENC de su renglón en CPENC), que lee CLS_RecepcionPagosDAO.GetCFDXMLFactByPago.
CREATE TABLE CFDXML_FACT (
    Id_CFDXML_FACT INT IDENTITY(1,1) PRIMARY KEY,
    IDENC INT NULL,
    UUID NVARCHAR(50) NULL,
    cfdi_xml NVARCHAR(MAX) NULL
)
GO
CREATE TABLE CDETA (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    IDDocumento NVARCHAR(60) NULL,
    Serie NVARCHAR(50) NULL,
    Folio NVARCHAR(50) NULL,
    MonedaDR NVARCHAR(50) NULL,
    TipoCambioDR NVARCHAR(50) NULL,
    MetodoDePagoDR NVARCHAR(50) NULL,
    NumParcialidad NVARCHAR(50) NULL,
    ImpSaldoAnt NVARCHAR(50) NULL,
    ImpPagado NVARCHAR(50) NULL,
    ImpSaldoInsoluto NVARCHAR(50) NULL,
    IDENC INT NULL,
    PropinaAnt NVARCHAR(50) NULL,
    PropinaPagada NVARCHAR(50) NULL,
    PropinaInsoluto NVARCHAR(50) NULL,
    GranTotal NVARCHAR(50) NULL
)
GO
CREATE TABLE CPIMPUESTOS (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    TOTALIMPRETENID NVARCHAR(50) NULL,
    TOTALIMPTRASLAD NVARCHAR(50) NULL,
    IDENC INT NULL
)
GO
CREATE TABLE CPRETENCIONES (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    IMPUESTO NVARCHAR(50) NULL,
    IMPORTE NVARCHAR(50) NULL,
    IDENC INT NULL
)
GO
CREATE TABLE CPTRASLADOS (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    IMPUESTO NVARCHAR(50) NULL,
    TIPOFACTOR NVARCHAR(50) NULL,
    TASAOCUOTA NVARCHAR(50) NULL,
    IMPORTE NVARCHAR(50) NULL,
    IDENC INT NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'CPENC_DOCPAGOS', N'CPENC_DOCPAGOS', N'ID')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'eBooks CPENC', N'CPENC', N'ID')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'eBooks CDETA', N'CDETA', N'ID')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'Impuestos General', N'CPIMPUESTOS', N'ID')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'Complementos Retenciones', N'CPRETENCIONES', N'ID')
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'Complementos Impuesto Trasladados', N'CPTRASLADOS', N'ID')
GO
