Namespace BusinessLayer
    ''' <summary>
    ''' Mensajes y nombres del libro de certificados. Los nombres de campo son las columnas de CLS_CertificadoDAO; las letras
    ''' de plantilla de sus campos lógicos, que ningún llamador muestra, quedan vacías.
    ''' </summary>
    Public Module MOD_Mensajes
        Public Const Msg_FieldNameCertName As String = DataLayer.CLS_CertificadoDAO.FileFieldName
        Public Const Msg_FieldNameCertNumber As String = "SerialNumber"
        Public Const Msg_FieldNameValidFrom As String = "ValidFrom"
        Public Const Msg_FieldNameValidTo As String = "ValidTo"
        Public Const Msg_FieldNameAuxiliaries As String = "Auxiliaries"
        Public Const Msg_FieldNameVigenciaSAT As String = "VigenciaSAT"
        ''' <summary>Archivo del certificado restaurado: {0} número de serie, {1} Id del registro.</summary>
        Public Const Msg_CertificadoName As String = "{0}_{1}.cer"
        Public Const Error_AuxiliarNoPudoRestaurarseDeBase As String = "{0}"
        Public Const Msg_CertificadoRevoked As String = "CertificadoRevocado.cer"
        Public Const Msg_NoCompania As String = "No se ha capturado la información de la compañía."
        ''' <summary>Nombre del libro de certificados, el de CLS_CertificadoDAO (sin marcas, así sirve formateado o tal cual).</summary>
        Public Const Msg_CertificadoBookName As String = DataLayer.CLS_CertificadoDAO.BookName
        Public Const Msg_AuxiliaryBkDescription As String = "Certificados de sello digital de la compañía"
        Public Const Msg_Description As String = "Certificado"
        Public Const Msg_SpecificDocDescription As String = "Archivo del certificado de sello digital (.cer)."
        Public Const Msg_CertNumber As String = "Número de serie"
        Public Const Msg_SpecificDocSerialNumber As String = "Número de serie del certificado."
        Public Const Msg_ValidFrom As String = "Vigente desde"
        Public Const Msg_SpecificDocValidFrom As String = "Fecha de inicio de la vigencia del certificado."
        Public Const Msg_ValidTo As String = "Vigente hasta"
        Public Const Msg_SpecificDocValidTo As String = "Fecha de fin de la vigencia del certificado."
        Public Const Msg_Auxiliaries As String = "Auxiliares"
        Public Const Msg_SpecificDocAuxiliaries As String = "Datos auxiliares del certificado."
        Public Const Msg_VigenteSAT As String = "Vigente"
        Public Const Msg_VigenciaSAT As String = "Vigencia ante el SAT"
        Public Const Msg_SpecificDocVigenciaSAT As String = "Estado del certificado en la lista de certificados del SAT."
        Public Const Msg_SatStatus As String = ""
        Public Const Error_CargaBibliaLibros As String = "No se pudo cargar la estructura del libro de certificados: "
        Public Const Msg_ProgramName As String = "GuarData"
        Public Const Msg_SectionName As String = "Certificados"
        Public Const Msg_VariableName_CertBackup As String = "AvisoVencimientoCertificado"
        Public Const Msg_CertExpirationSubject As String = "Vencimiento del certificado de sello digital"
        Public Const Msg_CertExpirationBody As String = "El certificado de sello digital de la compañía está por vencer; registre uno nuevo antes de su vencimiento para seguir emitiendo facturas."
        ''' <summary>{0} número de serie del certificado, {1} días que le quedan de vigencia.</summary>
        Public Const Msg_CertExpirationMessage As String = "El certificado con número de serie {0} vence en {1} días."
    End Module
End Namespace
