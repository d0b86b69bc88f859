-- Tablas del marco (base del sistema): usuarios, catálogo de libros, bloques de folios, adjuntos, reportes y el libro Aud_FielTemporal.
CREATE TABLE Usuarios (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    Login NVARCHAR(50) NOT NULL,
    Password NVARCHAR(100) NOT NULL,
    Nombre NVARCHAR(200) NULL,
    Iniciales NVARCHAR(10) NULL,
    Puesto NVARCHAR(100) NULL,
    GroupId INT NULL
)
GO
CREATE TABLE eBooks (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(100) NOT NULL,
    HeaderTable NVARCHAR(128) NOT NULL,
    DetailTable NVARCHAR(128) NULL,
    PrimaryKey NVARCHAR(128) NULL,
    LinkColumn NVARCHAR(128) NULL,
    TemplateId INT NULL
)
GO
CREATE TABLE eBook_Conf_Bloq (
    BookId INT NOT NULL PRIMARY KEY,
    UltimoFolio INT NOT NULL,
    Bloqueado BIT NOT NULL
)
GO
CREATE TABLE eBook_FileAttachments (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    BookId INT NOT NULL,
    SectionType NCHAR(1) NOT NULL,
    RecordId INT NOT NULL,
    FieldName NVARCHAR(128) NOT NULL,
    FileName NVARCHAR(260) NOT NULL,
    FileData VARBINARY(MAX) NULL
)
GO
CREATE TABLE eBook_FileAttach (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    ProgramSec NVARCHAR(100) NOT NULL,
    IdSec INT NOT NULL,
    AttachDate DATETIME NOT NULL,
    FileName NVARCHAR(260) NOT NULL,
    FileData VARBINARY(MAX) NULL
)
GO
CREATE TABLE eBook_Reports (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(100) NOT NULL,
    SQLStatement NVARCHAR(MAX) NULL,
    Description NVARCHAR(MAX) NULL,
    ReportType INT NOT NULL DEFAULT 0,
    ActualizarPorChk BIT NOT NULL DEFAULT 1
)
GO
CREATE TABLE eBook_ReportQuestions (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    ReportId INT NOT NULL,
    FilterName NVARCHAR(100) NOT NULL,
    FilterPrompt NVARCHAR(MAX) NULL,
    FieldType NVARCHAR(50) NULL,
    CompareOperator NVARCHAR(50) NULL,
    Obligatorio BIT NOT NULL DEFAULT 0,
    DefaultValue NVARCHAR(MAX) NULL,
    HelpId INT NOT NULL DEFAULT 0
)
GO
CREATE TABLE TAB_EST (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(100) NULL,
    Tab_Tipo INT NULL,
    Description NVARCHAR(200) NULL,
    Code NVARCHAR(MAX) NULL,
    TableName NVARCHAR(128) NULL,
    Field1 NVARCHAR(100) NULL,
    Field2 NVARCHAR(100) NULL,
    Header1 NVARCHAR(100) NULL,
    Header2 NVARCHAR(100) NULL
)
GO
CREATE TABLE Aud_FielTemporal (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NOT NULL,
    ClavePrivada NVARCHAR(100) NULL,
    RutaCertificado NVARCHAR(260) NULL,
    RutaKey NVARCHAR(260) NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'Aud_FielTemporal', N'Aud_FielTemporal', N'Id')
GO
CREATE TABLE CompanyInfo (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Rfc NVARCHAR(13) NULL,
    Calle NVARCHAR(200) NULL,
    noExterior NVARCHAR(50) NULL,
    noInterior NVARCHAR(50) NULL,
    Colonia NVARCHAR(200) NULL,
    Localidad NVARCHAR(200) NULL,
    Referencia NVARCHAR(200) NULL,
    Municipio NVARCHAR(200) NULL,
    Estado NVARCHAR(100) NULL,
    Pais NVARCHAR(100) NULL,
    CodigoPostal NVARCHAR(10) NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'CompanyInfo', N'CompanyInfo', N'Id')
GO
CREATE TABLE eBook_Templates (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Description NVARCHAR(200) NULL,
    Version NVARCHAR(50) NULL,
    TemplateType INT NOT NULL DEFAULT 0,
    PnlHeight INT NOT NULL DEFAULT 0,
    BookId INT NULL,
    ParentTemplate INT NULL
)
GO
CREATE TABLE eBook_TemplateFields (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    TemplateId INT NOT NULL,
    FieldName NVARCHAR(128) NOT NULL,
    FieldType NVARCHAR(50) NULL,
    Description NVARCHAR(200) NULL,
    Documentation NVARCHAR(MAX) NULL,
    Letter NVARCHAR(10) NULL,
    DefaultValue NVARCHAR(MAX) NULL,
    SectionType NCHAR(1) NOT NULL,
    Coord_X INT NOT NULL DEFAULT 0,
    Coord_Y INT NOT NULL DEFAULT 0,
    Width INT NOT NULL DEFAULT 0,
    Length INT NOT NULL DEFAULT 0,
    TabIndex INT NOT NULL DEFAULT 0,
    BaseField INT NOT NULL DEFAULT 0,
    isMandatory BIT NOT NULL DEFAULT 0,
    Read_Only BIT NOT NULL DEFAULT 0,
    Hide BIT NOT NULL DEFAULT 0,
    MultiLine BIT NOT NULL DEFAULT 0,
    ActualizaChecka BIT NOT NULL DEFAULT 0,
    HelpId INT NOT NULL DEFAULT 0
)
GO
-- Permisos (ABCP): sistemas, los permisos que declara cada uno y los otorgados a un usuario, puesto o grupo.
CREATE TABLE ABCP_Sistemas (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Code NVARCHAR(20) NOT NULL,
    Description NVARCHAR(200) NULL
)
GO
CREATE TABLE ABCP_Permisos (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    SystemId INT NOT NULL,
    Numero INT NOT NULL,
    Descripcion NVARCHAR(200) NULL,
    Defecto BIT NOT NULL DEFAULT 0
)
GO
CREATE TABLE ABCP_PermisosOtorgados (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    SystemId INT NOT NULL,
    Numero INT NOT NULL,
    UserId INT NULL,
    Puesto NVARCHAR(100) NULL,
    GroupId INT NULL,
    Permitido BIT NOT NULL
)
GO
-- Configuración del cliente (Estuder): correo del administrador, servidor SMTP y proxy de red.
CREATE TABLE Est_ClientConfiguration (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    AdministratorEmail NVARCHAR(200) NULL,
    SmtpServer NVARCHAR(200) NULL,
    SmtpPort INT NOT NULL DEFAULT 0,
    SmtpLogin NVARCHAR(200) NULL,
    SmtpPass NVARCHAR(200) NULL,
    SmtpSSL BIT NOT NULL DEFAULT 0,
    IsProxy BIT NOT NULL DEFAULT 0,
    ProxyServer NVARCHAR(200) NULL,
    ProxyLogin NVARCHAR(200) NULL,
    ProxyPass NVARCHAR(200) NULL
)
GO
CREATE TABLE eBook_Anios (
    Anio INT PRIMARY KEY
)
GO
INSERT INTO eBook_Anios (Anio) VALUES (2010), (2011), (2012), (2013), (2014), (2015), (2016), (2017), (2018), (2019), (2020), (2021), (2022), (2023), (2024), (2025), (2026), (2027), (2028), (2029), (2030)
GO
CREATE TABLE eBook_Meses (
    Mes INT PRIMARY KEY,
    Nombre NVARCHAR(20) NOT NULL
)
GO
INSERT INTO eBook_Meses (Mes, Nombre) VALUES (1, N'Enero'), (2, N'Febrero'), (3, N'Marzo'), (4, N'Abril'), (5, N'Mayo'), (6, N'Junio'), (7, N'Julio'), (8, N'Agosto'), (9, N'Septiembre'), (10, N'Octubre'), (11, N'Noviembre'), (12, N'Diciembre')
GO
CREATE TABLE eBook_Dashboards (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(100) NOT NULL,
    Description NVARCHAR(MAX) NULL,
    XMLName NVARCHAR(260) NULL,
    XMLContent NVARCHAR(MAX) NULL,
    DashboardType INT NOT NULL DEFAULT 0,
    UpdateByChk BIT NOT NULL DEFAULT 1
)
GO
CREATE TABLE eBook_DashboardQuestions (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    DashboardId INT NOT NULL,
    FilterName NVARCHAR(100) NOT NULL,
    FilterPrompt NVARCHAR(MAX) NULL,
    FieldType NVARCHAR(50) NULL,
    CompareOperator NVARCHAR(50) NULL,
    Obligatorio BIT NOT NULL DEFAULT 0
)
GO
CREATE TABLE eBook_OLAPCubes (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(100) NOT NULL,
    Description NVARCHAR(MAX) NULL,
    ReportSourceId INT NOT NULL DEFAULT 0,
    AllowExportExcel BIT NOT NULL DEFAULT 0,
    AllowPrintPreview BIT NOT NULL DEFAULT 0
)
GO
-- Programas satélite (Chk_Net): un código de programa y si está activo.
CREATE TABLE Chk_Satellites (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    ProgramCode NVARCHAR(50) NOT NULL,
    IsActive BIT NOT NULL DEFAULT 1
)
GO
-- Variables de los programas (CLS_ProjectVariableBAL).
CREATE TABLE eBook_ProjectVariables (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    ProgramName NVARCHAR(100) NOT NULL,
    SectionName NVARCHAR(100) NOT NULL,
    VariableName NVARCHAR(100) NOT NULL,
    ValueType NVARCHAR(50) NULL,
    FechaValue DATETIME NULL
)
GO
-- Subconjuntos (pantallas de consulta) de los libros: su fuente es un sublibro o una vista (SourceType 0/1).
CREATE TABLE eBook_Subsets (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Code NVARCHAR(100) NOT NULL,
    Title NVARCHAR(200) NULL,
    SourceId INT NOT NULL DEFAULT 0,
    SourceType INT NOT NULL DEFAULT 0,
    AllowEdit BIT NOT NULL DEFAULT 0,
    AllowDelete BIT NOT NULL DEFAULT 0,
    AllowEditOnGrid BIT NOT NULL DEFAULT 0,
    DisplayEmailButton BIT NOT NULL DEFAULT 0,
    DisplayExcelButton BIT NOT NULL DEFAULT 0,
    DisplayPreviewButton BIT NOT NULL DEFAULT 0
)
GO
-- Libro predeterminado de clientes (DefaultBooks.Client, CLS_ConstBooksCode.CodeClient).
CREATE TABLE Receptor (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NULL,
    [Organización] NVARCHAR(300) NULL,
    [Razons social] NVARCHAR(300) NULL,
    [Domicilio FISCAL 1] NVARCHAR(300) NULL,
    Calle NVARCHAR(200) NULL,
    [Número externo] NVARCHAR(50) NULL,
    [Número interno] NVARCHAR(50) NULL,
    Colonia NVARCHAR(200) NULL,
    Localidad NVARCHAR(200) NULL,
    [Municipio o delegación] NVARCHAR(200) NULL,
    [Estado o departamento] NVARCHAR(100) NULL,
    [País] NVARCHAR(100) NULL,
    [Codigo postal] NVARCHAR(10) NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'Receptor', N'Receptor', N'Id')
GO
-- Libro predeterminado de trabajadores (DefaultBooks.Trabajador, CLS_EmployeeBAL).
CREATE TABLE TODOS_CP_CLIENTES (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NULL,
    RAZON_SOCIAL NVARCHAR(300) NULL,
    NOMBRE_FISCAL NVARCHAR(300) NULL,
    DOMICILIO_FISCAL NVARCHAR(300) NULL,
    CALLE NVARCHAR(200) NULL,
    NUMERO_EXTERIOR NVARCHAR(50) NULL,
    NUMERO_INTERIOR NVARCHAR(50) NULL,
    COLONIA NVARCHAR(200) NULL,
    LOCALIDAD NVARCHAR(200) NULL,
    MUNICIPIO NVARCHAR(200) NULL,
    ESTADO NVARCHAR(100) NULL,
    PAIS NVARCHAR(100) NULL,
    CODIGO_POSTAL NVARCHAR(10) NULL,
    EMAIL NVARCHAR(200) NULL,
    CURP NVARCHAR(18) NULL,
    SANCIONADO BIT NULL,
    [NOMINATRABAJADORES.NUMEMPLEADO] NVARCHAR(50) NULL,
    [NOMINATRABAJADORES.CURP] NVARCHAR(18) NULL,
    [NOMINATRABAJADORES.DEPARTAMENTO] NVARCHAR(100) NULL,
    [NOMINATRABAJADORES.PUESTO] NVARCHAR(100) NULL,
    [NOMINATRABAJADORES.ANTIGUEDAD] NVARCHAR(50) NULL,
    [NOMINATRABAJADORES.NSS] NVARCHAR(20) NULL,
    [NOMINATRABAJADORES.RIESGOPUESTO] NVARCHAR(10) NULL,
    [NOMINATRABAJADORES.TIPOREGIMEN] NVARCHAR(10) NULL,
    [NOMINATRABAJADORES.TIPOJORNADA] NVARCHAR(10) NULL,
    [NOMINATRABAJADORES.TIPOCONTRATO] NVARCHAR(10) NULL,
    [NOMINATRABAJADORES.SINDICALIZADO] NVARCHAR(10) NULL,
    [NOMINATRABAJADORES.FECHAINICIORELLAB] DATETIME NULL,
    [NOMINATRABAJADORES.PERIODICIDADPAGO] NVARCHAR(10) NULL,
    [NOMINATRABAJADORES.SALARIODIARIO] DECIMAL(18, 6) NULL,
    [NOMINATRABAJADORES.SALARIODIARIOINT] DECIMAL(18, 6) NULL,
    [NOMINATRABAJADORES.CUENTABANCARIA] NVARCHAR(50) NULL,
    [NOMINATRABAJADORES.BANCO] NVARCHAR(10) NULL,
    [NOMINATRABAJADORES.ClaveEntFed] NVARCHAR(10) NULL,
    [NOMINATRABAJADORES.PATRONALREGISTRY] NVARCHAR(50) NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'TODOS.CP.CLIENTES', N'TODOS_CP_CLIENTES', N'Id')
GO
-- Libros predeterminados de proveedores y clientes (CLS_SupplierBAL.Save, Client.Save; AuditaNET los une entre proyectos): Num_doc es el número de documento del libro.
CREATE TABLE eSupplier (
    Num_doc INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NULL,
    NombreComercial NVARCHAR(300) NULL,
    RazonSocial NVARCHAR(300) NULL,
    Calle NVARCHAR(200) NULL,
    NoExterior NVARCHAR(50) NULL,
    NoInterior NVARCHAR(50) NULL,
    Referencia NVARCHAR(200) NULL,
    Colonia NVARCHAR(200) NULL,
    Localidad NVARCHAR(200) NULL,
    Municipio NVARCHAR(200) NULL,
    Estado NVARCHAR(100) NULL,
    Pais NVARCHAR(100) NULL,
    CodigoPostal NVARCHAR(10) NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'eSupplier', N'eSupplier', N'Num_doc')
GO
CREATE TABLE eClient (
    Num_doc INT IDENTITY(1,1) PRIMARY KEY,
    RFC NVARCHAR(13) NULL,
    NombreComercial NVARCHAR(300) NULL,
    RazonSocial NVARCHAR(300) NULL,
    Calle NVARCHAR(200) NULL,
    NoExterior NVARCHAR(50) NULL,
    NoInterior NVARCHAR(50) NULL,
    Referencia NVARCHAR(200) NULL,
    Colonia NVARCHAR(200) NULL,
    Localidad NVARCHAR(200) NULL,
    Municipio NVARCHAR(200) NULL,
    Estado NVARCHAR(100) NULL,
    Pais NVARCHAR(100) NULL,
    CodigoPostal NVARCHAR(10) NULL
)
GO
INSERT INTO eBooks (Name, HeaderTable, PrimaryKey) VALUES (N'eClient', N'eClient', N'Num_doc')
GO
-- Bitácora de Estuder (CLS_Bitacora.PushBitacora): lo que anotan los programas, por usuario.
CREATE TABLE Est_Bitacora (
    Id INT IDENTITY(1,1) PRIMARY KEY,
    Fecha DATETIME NOT NULL,
    UserId INT NOT NULL,
    Tipo NVARCHAR(50) NOT NULL,
    Mensaje NVARCHAR(MAX) NULL
)
GO
