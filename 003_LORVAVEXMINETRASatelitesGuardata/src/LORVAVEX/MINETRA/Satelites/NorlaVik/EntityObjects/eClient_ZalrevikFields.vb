Namespace Global.LORVAVEX.MINETRA.Satelites.NorlaVik.EntityObjects
    ''' <summary>Columnas del libro de clientes (las que CLS_AdditionalComponentsBAL.eClient escribe con el mismo dato del receptor); las que ningún código muestra quedan vacías.</summary>
    Public Class eClient_ZalrevikFields
        ''' <summary>
        ''' Each constant's value is a column title in the clients book, and its name is the CFDI
        ''' receptor value written into that column. Code uses the values as they stand, so renaming
        ''' a column in the book means changing the value here, not the constant's name.
        ''' </summary>
        Public Const Correo_Electronico_Receptor As String = "Domicilio FISCAL 1"
        Public Const RFC_Receptor As String = "Organización"
        ''' <summary>
        ''' The fiscal address is split across nine columns, one for each part from street through
        ''' postal code.
        ''' </summary>
        Public Const Domicilio_Fiscal_Calle_Receptor As String = "Calle"
        Public Const Domicilio_Fiscal_Numero_Exterior_Receptor As String = "Número externo"
        Public Const Domicilio_Fiscal_Numero_Interior_Receptor As String = "Número interno"
        Public Const Domicilio_Fiscal_Colonia_Receptor As String = "Colonia"
        Public Const Domicilio_Fiscal_Poblacion_Receptor As String = "Localidad"
        Public Const Domicilio_Fiscal_Municipio_Receptor As String = "Municipio o delegación"
        Public Const Domicilio_Fiscal_Estado_Receptor As String = "Estado o departamento"
        Public Const Domicilio_Fiscal_Pais_Receptor As String = "País"
        Public Const Domicilio_Fiscal_CP_Receptor As String = "Codigo postal"
        Public Const Razon_Social_Receptor As String = ""
        Public Const Nombre_Comercial_Receptor As String = ""
        Public Const Telefono_Receptor As String = ""
        Public Const Email_Receptor As String = ""
    End Class
End Namespace
