Namespace BusinessLayer
    ''' <summary>
    ''' Mensajes y nombres del libro de certificados. Los nombres de campo son las columnas de CLS_CertificadoDAO; los textos que
    ''' ningún llamador muestra quedan vacíos.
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
        Public Const Msg_CertificadoRevoked As String = ""
        Public Const Msg_NoCompania As String = ""
        Public Const Msg_CertificadoBookName As String = ""
        Public Const Msg_AuxiliaryBkDescription As String = ""
        Public Const Msg_Description As String = ""
        Public Const Msg_SpecificDocDescription As String = ""
        Public Const Msg_CertNumber As String = ""
        Public Const Msg_SpecificDocSerialNumber As String = ""
        Public Const Msg_ValidFrom As String = ""
        Public Const Msg_SpecificDocValidFrom As String = ""
        Public Const Msg_ValidTo As String = ""
        Public Const Msg_SpecificDocValidTo As String = ""
        Public Const Msg_YN As String = ""
        Public Const Msg_Auxiliaries As String = ""
        Public Const Msg_SpecificDocAuxiliaries As String = ""
        Public Const Msg_VigenteSAT As String = ""
        Public Const Msg_VigenciaSAT As String = ""
        Public Const Msg_SpecificDocVigenciaSAT As String = ""
        Public Const Msg_SatStatus As String = ""
        Public Const Error_CargaBibliaLibros As String = ""
        Public Const Msg_ProgramName As String = ""
        Public Const Msg_SectionName As String = ""
        Public Const Msg_VariableName_CertBackup As String = ""
        Public Const Msg_CertExpirationSubject As String = ""
        Public Const Msg_CertExpirationBody As String = ""
        Public Const Msg_CertExpirationMessage As String = ""
    End Module
End Namespace
