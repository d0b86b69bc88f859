Namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
    ''' <summary>Nombres de libros, títulos y columnas de los libros de proveedores y trabajadores. Los que el repositorio no muestra quedan vacíos.</summary>
    Public Module InternalBooksNames
        ''' <summary>El de eSupplier.SubsetCode.</summary>
        Public Const eSupplier_Guardata_Subset As String = "eSupplier_Guardata_Subset"
        ''' <summary>
        ''' Title that goes with the eSupplier_Guardata_Subset code above.
        ''' </summary>
        Public Const eSupplier_Guardata_Title As String = ""
        ''' <summary>
        ''' The two title tags go with the supplier title and with eTrabajador_Title_Guardata below.
        ''' </summary>
        Public Const TableTinyNameTAG As String = ""
        Public Const SupplierTitleTAG As String = ""
        Public Const TrabajadorTitleTAG As String = ""
        Public Const eTrabajador_Title_Guardata As String = ""
        ''' <summary>
        ''' Names of the supplier book columns, one constant per column: previous code, RFC, name,
        ''' reference, street, interior and exterior numbers, district, town, country, state,
        ''' nationality and postal code.
        ''' </summary>
        Public Const Supplier_PreviusCode As String = ""
        Public Const Supplier_RFC As String = ""
        Public Const Supplier_Name As String = ""
        Public Const Supplier_Reference As String = ""
        Public Const Supplier_Street As String = ""
        Public Const Supplier_NoInt As String = ""
        Public Const Supplier_NoExt As String = ""
        Public Const Supplier_District As String = ""
        Public Const Supplier_Town As String = ""
        Public Const Supplier_Country As String = ""
        Public Const Supplier_State As String = ""
        Public Const Supplier_Nationality As String = ""
        Public Const Supplier_Postal_Code As String = ""
        ''' <summary>
        ''' Names of the client book columns are also kept in this module: fiscal address, credit
        ''' limit, mobile phone and contact.
        ''' </summary>
        Public Const Client_DomicilioFiscal As String = ""
        Public Const Client_LimiteDeCredito As String = ""
        Public Const Client_TelefonoCelular As String = ""
        Public Const Client_Contacto As String = ""
    End Module
End Namespace
