Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
    ''' <summary>Nombres de libros, plantillas y columnas de los modelos de datos (conceptos de CFD, proveedores); sus valores no están en el repositorio.</summary>
    Public Class DataModels
        Public Const eBook As String = ""
        Public Const CFDConcept As String = ""
        Public Const Supplier As String = ""
        Public Const ReducedCFDIssuerTemplate As String = ""
        Public Const Id As String = ""
        Public Const CFDConcept_ComponentId As String = ""
        Public Const CFDConcept_ClassificationType_Id As String = ""
        Public Const CFDConcept_Description As String = ""
        Public Const CFDConcept_InternalPrice As String = ""
        Public Const CFDConcept_Barcode As String = ""
        Public Const CFDConcept_Reference As String = ""
        Public Const Contact As String = ""
        Public Const Phone_1 As String = ""
        Public Const EMail As String = ""
    End Class
End Namespace
