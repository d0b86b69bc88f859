Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports PagoEntities = LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports CFDPagos = CFDLib.Entities.Complementos.RecepcionPagos
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports eBook = LORVAVEX.MINETRA.CoreFoundation.eBook
Imports System.Data.SqlClient
Imports System.Linq

Namespace BusinessLayer

#Region "    Class CLS_ComplementosPagosBAL "
	''' <summary>
	''' Business layer for payment complements. Methods pass calls to one DAL instance and add the
	''' immediate-payment recording, conversion to the invoicing library, XML parsing and the six
	''' book layouts.
	''' </summary>
	Public Class CLS_ComplementosPagosBAL
#Region " Constructors "
		''' <summary>
		''' Each BAL instance creates and owns its own DAL. Settings such as ConnectionString are
		''' therefore per instance.
		''' </summary>
		Public Sub New()
			' VB runs the field initializers for _Version, _Modulo and the six _FieldName objects
			' before this statement, so they are already set when the DAL is created. The DAL is
			' made with its parameterless constructor, so any connection setting it needs comes
			' from its own defaults or from a later assignment through the ConnectionString
			' property.
			_ComplementoPagosDAL = New CLS_ComplementosPagosDAL()
		End Sub
#End Region

        ''' <summary>
        ''' Public field. Replacing it from outside redirects every data call made through this
        ''' instance.
        ''' </summary>
        Public _ComplementoPagosDAL As CLS_ComplementosPagosDAL
        ''' <summary>
        ''' Evaluated once per instance at construction. Every book template built here uses it as
        ''' its Version.
        ''' </summary>
        Public _Version As String = Assembly.c.s.a(538307816)
        ''' <summary>
        ''' Read once, when the instance is built. Modulo returns this field unchanged, so all six
        ''' book structures from one instance carry the same module name. Because the field is
        ''' Public, assigning it before a GetBookStructure call changes the module name used from
        ''' then on.
        ''' </summary>
        Public _Modulo As String = Assembly.c.m.ps()
        ''' <summary>
        ''' Typed As Object, so callers reach DAL members through late binding, which Option Strict
        ''' Off allows.
        ''' </summary>
        Public Overridable ReadOnly Property ComplementoPagosDAL() As Object
            Get
                ' Returns whatever object is in _ComplementoPagosDAL at the moment of the call.
                ' After that field is replaced, this property returns the replacement and not the
                ' DAL made in the constructor.
                Return _ComplementoPagosDAL
            End Get

        End Property

#Region " Properties "

        ''' <summary>
        ''' The Const and the overridable BookName property are separate members. The layouts use
        ''' the property, so an override changes the book name there while code reading _BookName
        ''' still sees the constant.
        ''' </summary>
        Public Const _BookName As String = "ComplementosPagos"

        ''' <summary>
        ''' GetBookStructure reads this property three times: for the book's Name, for its
        ''' Description and for the template's Description. An override therefore changes all three
        ''' together and keeps them equal.
        ''' </summary>
        Public Overridable ReadOnly Property BookName() As String
            Get
                ' The value comes from Assembly.c.s.a and not from the _BookName constant above.
                ' Nothing in this class ties the two values to each other.
                Return Assembly.c.s.a(538307814)
            End Get
        End Property
        ''' <summary>
        ''' BookName2 to BookName6 repeat the same pairing of a constant with an overridable
        ''' property. Each property is read by exactly one of GetBookStructure2 to
        ''' GetBookStructure6.
        ''' </summary>
        Public Const _BookName2 As String = "ComplementosPagosPago"

        ''' <summary>
        ''' Read only by GetBookStructure2, which uses it for the payment book's Name, Description
        ''' and template Description.
        ''' </summary>
        Public Overridable ReadOnly Property BookName2() As String
            Get
                ' As with BookName, the value is looked up through Assembly.c.s.a rather than
                ' taken from _BookName2.
                Return Assembly.c.s.a(538305294)
            End Get
        End Property
        Public Const _BookName3 As String = "ComplementosPagosDoctoRelacionado"

        ''' <summary>
        ''' Read only by GetBookStructure3, for the related-document book.
        ''' </summary>
        Public Overridable ReadOnly Property BookName3() As String
            Get
                Return Assembly.c.s.a(538305322)
            End Get
        End Property

        Public Const _BookName4 As String = "ComplementosPagosImpuestos"
        ''' <summary>
        ''' Read only by GetBookStructure4, for the tax-group book.
        ''' </summary>
        Public Overridable ReadOnly Property BookName4() As String
            Get
                Return Assembly.c.s.a(538305346)
            End Get
        End Property

        Public Const _BookName5 As String = "ComplementosPagosRetencion"
        ''' <summary>
        ''' Read only by GetBookStructure5, for the retention book.
        ''' </summary>
        Public Overridable ReadOnly Property BookName5() As String
            Get
                Return Assembly.c.s.a(538305381)
            End Get
        End Property
        Public Const _BookName6 As String = "ComplementosPagosTraslado"
        ''' <summary>
        ''' Read only by GetBookStructure6, for the transfer book.
        ''' </summary>
        Public Overridable ReadOnly Property BookName6() As String
            Get
                Return Assembly.c.s.a(538305412)
            End Get
        End Property
        ''' <summary>
        ''' GetBookFields reads Version, OperacionId, OperacionBookId and OperacionGenericId from
        ''' this object. Each value serves as both the Description and the FieldName of one template
        ''' field.
        ''' </summary>
        Public Overridable ReadOnly Property FieldName() As CLS_ComplementosPagosInfo.FieldNames
            Get
                ' Each read casts the same stored instance, so no new FieldNames object is created
                ' per call.
                Return CType(_FieldName, CLS_ComplementosPagosInfo.FieldNames)
            End Get
        End Property
        ''' <summary>
        ''' Supplies the names of the twenty fields that GetBookFields2 builds for the payment book.
        ''' </summary>
        Public Overridable ReadOnly Property FieldName2() As CLS_Pago.FieldNames
            Get
                Return CType(_FieldName2, CLS_Pago.FieldNames)
            End Get
        End Property
        ''' <summary>
        ''' Supplies the names that GetBookFields3 uses for the related-document book.
        ''' </summary>
        Public Overridable ReadOnly Property FieldName3() As CLS_DoctoRelacionado.FieldNames
            Get
                Return CType(_FieldName3, CLS_DoctoRelacionado.FieldNames)
            End Get
        End Property
        ''' <summary>
        ''' Supplies the names that GetBookFields4 uses for the tax-group book.
        ''' </summary>
        Public Overridable ReadOnly Property FieldName4() As CLS_Impuestos.FieldNames
            Get
                Return CType(_FieldName4, CLS_Impuestos.FieldNames)
            End Get
        End Property
        ''' <summary>
        ''' Supplies the names that GetBookFields5 uses for the retention book.
        ''' </summary>
        Public Overridable ReadOnly Property FieldName5() As CLS_Retencion.FieldNames
            Get
                Return CType(_FieldName5, CLS_Retencion.FieldNames)
            End Get
        End Property
        ''' <summary>
        ''' Supplies the names that GetBookFields6 uses for the transfer book.
        ''' </summary>
        Public Overridable ReadOnly Property FieldName6() As CLS_Traslado.FieldNames
            Get
                Return CType(_FieldName6, CLS_Traslado.FieldNames)
            End Get
        End Property

        ''' <summary>
        ''' The FieldNames instances are created once per BAL instance and stored as Object. The
        ''' FieldName properties cast them back on every read.
        ''' </summary>
        Private _FieldName As Object = New CLS_ComplementosPagosInfo.FieldNames()
        ''' <summary>
        ''' The fields are typed As Object, so the compiler does not check that each FieldName
        ''' property casts the field of the matching type. If a property were paired with the wrong
        ''' field, CType would throw an InvalidCastException at run time rather than fail at compile
        ''' time.
        ''' </summary>
        Private _FieldName2 As Object = New CLS_Pago.FieldNames()
        Private _FieldName3 As Object = New CLS_DoctoRelacionado.FieldNames()
        Private _FieldName4 As Object = New CLS_Impuestos.FieldNames()
        Private _FieldName5 As Object = New CLS_Retencion.FieldNames()
        Private _FieldName6 As Object = New CLS_Traslado.FieldNames()
        ''' <summary>
        ''' Module name placed on every book built by this class.
        ''' </summary>
        Public Overridable ReadOnly Property Modulo() As String
            Get
                ' Returns _Modulo as it stands now. A caller can overwrite that field because it
                ' is Public.
                Return _Modulo
            End Get
        End Property

#End Region
        Public Function GetComplementoByRFC(RFC As String, Generated As String) As List(Of CLS_Pago)
            ' The list comes straight from the DAL. This method adds no filtering, ordering or
            ' handling of Nothing of its own.
            Return _ComplementoPagosDAL.GetComplementoByRFC(RFC, Generated)
        End Function
        ''' <summary>
        ''' The caller supplies the connection string here, so this lookup does not depend on the
        ''' ConnectionString property.
        ''' </summary>
        Public Function GetCompPagoByOperationID(ByVal UUID As String, ByVal GuadataConnectionString As String) As Boolean
            ' The DAL member called is GetComplementoPagoByOperationID, whose name differs from
            ' this method's. A search for callers of one name will not find the other.
            Return _ComplementoPagosDAL.GetComplementoPagoByOperationID(UUID, GuadataConnectionString)
        End Function
        Public Function GetDocumentsByUUID(ByVal UUID As String) As List(Of CLS_DoctoRelacionado)
            ' Takes no connection argument, unlike GetCompPagoByOperationID and
            ' GetComprobantesByUUID next to it.
            Return _ComplementoPagosDAL.GetDocumentsByUUID(UUID)
        End Function
        ''' <summary>
        ''' GuardataConnetion defaults to an empty string and is passed through unchanged.
        ''' </summary>
        Public Function GetComprobantesByUUID(ByVal UUID As String, Optional ByVal GuardataConnetion As String = "") As DataTable
            Return _ComplementoPagosDAL.GetComprobantesByUUID(UUID, GuardataConnetion)
        End Function
        ''' <summary>
        ''' Pass-through. The return value is whatever the DAL reports.
        ''' </summary>
        Public Function UpdatePagoGen(ByVal PagoId As Integer, ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer) As Integer
            ' All three ids are Integer and are forwarded in the order they arrive. A call site
            ' that swaps ComprobanteId and ComprobanteBookId would still compile and would pass
            ' them on swapped.
            Return _ComplementoPagosDAL.UpdatePagoGen(PagoId, ComprobanteId, ComprobanteBookId)
        End Function
        ''' <summary>
        ''' Declared without an access modifier, which in a VB class makes the function Public, like
        ''' the explicitly Public pass-through methods around it.
        ''' </summary>
        Function GetComplementoByOperationId(ByVal OperationBookId As Integer, ByVal OperationId As Integer) As CLS_ComplementosPagosInfo
            ' Takes a book id as well as an operation id, unlike the numbered variants below,
            ' which take only OperationId.
            Return _ComplementoPagosDAL.GetComplementoByOperationId(OperationBookId, OperationId)
        End Function
        Public Function GetComplementoByOperationId2(ByVal OperationId As Integer) As List(Of CLS_Pago)
            ' The numeric suffixes 2 to 6 follow the same table order as Insert2 to Insert6 and
            ' GetBookStructure2 to GetBookStructure6: payment, related document, taxes, retention
            ' and transfer, as the return types show.
            Return _ComplementoPagosDAL.GetComplementoByOperationId2(OperationId)
        End Function
        Public Function GetComplementoByOperationId3(ByVal OperationId As Integer) As List(Of CLS_DoctoRelacionado)
            ' Returns CLS_DoctoRelacionado items. InsPagoInmediato takes the OperacionId that
            ' links such a row to its payment from the value Insert2 returns.
            Return _ComplementoPagosDAL.GetComplementoByOperationId3(OperationId)
        End Function
        Function GetComplementoByOperationId4(ByVal OperationId As Integer) As List(Of CLS_Impuestos)
            ' Returns a list of CLS_Impuestos as the DAL builds it. This layer does not fill each
            ' item's Retenciones or Traslados itself.
            Return _ComplementoPagosDAL.GetComplementoByOperationId4(OperationId)
        End Function
        Function GetComplementoByOperationId5(ByVal OperationId As Integer) As List(Of CLS_Retencion)
            ' Returns the retention rows for one operation id, as the DAL produces them.
            Return _ComplementoPagosDAL.GetComplementoByOperationId5(OperationId)
        End Function
        Function GetComplementoByOperationId6(ByVal OperationId As Integer) As List(Of CLS_Traslado)
            ' Returns the transfer rows for one operation id, as the DAL produces them.
            Return _ComplementoPagosDAL.GetComplementoByOperationId6(OperationId)
        End Function
        Function GetComplementoByNumDoc(ByVal NumDoc As Integer) As CLS_Pago
            ' Returns a single CLS_Pago rather than a list, looked up by an Integer document
            ' number.
            Return _ComplementoPagosDAL.GetComplementoByNumDoc(NumDoc)
        End Function

        'Tabla ComplementosPagos
        Public Function Insert(ByVal RecepcionPagos As CLS_ComplementosPagosInfo) As Integer
            ' Without a connection argument, the DAL chooses the connection. The overload below
            ' passes one explicitly.
            Return _ComplementoPagosDAL.Insert(RecepcionPagos)
        End Function
        Public Function Insert(ByVal RecepcionPagos As CLS_ComplementosPagosInfo, ByVal ConexionDataBase As String) As Integer
            ' Overloads are told apart by argument count first, so any two-argument call reaches
            ' this overload.
            Return _ComplementoPagosDAL.Insert(RecepcionPagos, ConexionDataBase)
        End Function

        Public Function Update(ByVal RecepcionPagos As CLS_ComplementosPagosInfo) As Integer
            ' Returns the DAL's Integer result unchanged. This layer does not check it.
            Return _ComplementoPagosDAL.Update(RecepcionPagos)
        End Function

        Public Function Update(ByVal RecepcionPagos As CLS_ComplementosPagosInfo, ByVal ConexionDataBase As String) As Integer
            ' Same as the overload above, with the connection string supplied by the caller.
            Return _ComplementoPagosDAL.Update(RecepcionPagos, ConexionDataBase)
        End Function

        'Tabla Pago
        Public Function Insert2(ByVal Pago As CLS_Pago, Optional ByVal Is_eFact_ReceivedCFD As Boolean = False) As Integer
            ' Callers that omit the flag, InsPagoInmediato among them, pass False.
            Return _ComplementoPagosDAL.Insert2(Pago, Is_eFact_ReceivedCFD)
        End Function
        ''' <summary>
        ''' A String second argument selects this overload and a Boolean selects the one above, so
        ''' no single call passes both a flag and a connection string.
        ''' </summary>
        Public Function Insert2(ByVal Pago As CLS_Pago, ByVal ConexionDataBase As String) As Integer
            Return _ComplementoPagosDAL.Insert2(Pago, ConexionDataBase)
        End Function

        Public Function Update2(ByVal Pago As CLS_Pago) As Integer
            ' Returns the DAL's result without checking it.
            Return _ComplementoPagosDAL.Update2(Pago)
        End Function
        Public Function Update2(ByVal Pago As CLS_Pago, ByVal ConexionDataBase As String) As Integer
            Return _ComplementoPagosDAL.Update2(Pago, ConexionDataBase)
        End Function

        'Tabla DoctoRelacionado
        Public Function Insert3(ByVal Doc As CLS_DoctoRelacionado, Optional ByVal Is_eFact_ReceivedCFD As Boolean = False) As Integer
            ' Uses the same optional-flag pattern as Insert2. InsPagoInmediato calls it with the
            ' flag left at False.
            Return _ComplementoPagosDAL.Insert3(Doc, Is_eFact_ReceivedCFD)
        End Function
        Public Function Insert3(ByVal Doc As CLS_DoctoRelacionado, ByVal ConexionDataBase As String) As Integer
            ' Connection-string overload for a related-document row.
            Return _ComplementoPagosDAL.Insert3(Doc, ConexionDataBase)
        End Function
        Public Function Update3(ByVal Doc As CLS_DoctoRelacionado) As Integer
            Return _ComplementoPagosDAL.Update3(Doc)
        End Function
        Public Function Update3(ByVal Doc As CLS_DoctoRelacionado, ByVal ConexionDataBase As String) As Integer
            Return _ComplementoPagosDAL.Update3(Doc, ConexionDataBase)
        End Function
        'Tabla Impuestos
        Public Function Insert4(ByVal Impuestos As CLS_Impuestos, Optional ByVal Is_eFact_ReceivedCFD As Boolean = False) As Integer
            ' Forwards one CLS_Impuestos together with the flag. This layer does not loop over the
            ' item's children.
            Return _ComplementoPagosDAL.Insert4(Impuestos, Is_eFact_ReceivedCFD)
        End Function
        Public Function Insert4(ByVal Impuestos As CLS_Impuestos, ByVal ConexionDataBase As String) As Integer
            Return _ComplementoPagosDAL.Insert4(Impuestos, ConexionDataBase)
        End Function
        Public Function Update4(ByVal Impuestos As CLS_Impuestos) As Integer
            Return _ComplementoPagosDAL.Update4(Impuestos)
        End Function
        Public Function Update4(ByVal Impuestos As CLS_Impuestos, ByVal ConexionDataBase As String) As Integer
            Return _ComplementoPagosDAL.Update4(Impuestos, ConexionDataBase)
        End Function
        'Tabla Retencion
        Public Function Insert5(ByVal Retencion As CLS_Retencion, Optional ByVal Is_eFact_ReceivedCFD As Boolean = False) As Integer
            ' Same optional-flag pattern, for one retention row.
            Return _ComplementoPagosDAL.Insert5(Retencion, Is_eFact_ReceivedCFD)
        End Function
        Public Function Insert5(ByVal Retencion As CLS_Retencion, ByVal ConexionDataBase As String) As Integer
            Return _ComplementoPagosDAL.Insert5(Retencion, ConexionDataBase)
        End Function
        Public Function Update5(ByVal Retencion As CLS_Retencion) As Integer
            Return _ComplementoPagosDAL.Update5(Retencion)
        End Function
        Public Function Update5(ByVal Retencion As CLS_Retencion, ByVal ConexionDataBase As String) As Integer
            Return _ComplementoPagosDAL.Update5(Retencion, ConexionDataBase)
        End Function
        'Tabla Traslado
        Public Function Insert6(ByVal Traslado As CLS_Traslado, Optional ByVal Is_eFact_ReceivedCFD As Boolean = False) As Integer
            ' Same optional-flag pattern, for one transfer row.
            Return _ComplementoPagosDAL.Insert6(Traslado, Is_eFact_ReceivedCFD)
        End Function
        Public Function Insert6(ByVal Traslado As CLS_Traslado, ByVal ConexionDataBase As String) As Integer
            Return _ComplementoPagosDAL.Insert6(Traslado, ConexionDataBase)
        End Function
        Public Function Update6(ByVal Traslado As CLS_Traslado) As Integer
            Return _ComplementoPagosDAL.Update6(Traslado)
        End Function
        Public Function Update6(ByVal Traslado As CLS_Traslado, ByVal ConexionDataBase As String) As Integer
            Return _ComplementoPagosDAL.Update6(Traslado, ConexionDataBase)
        End Function
        ''' <summary>
        ''' Records one payment that settles a whole invoice: one payment row and one
        ''' related-document row. Both rows take their amounts from TotalImporte, so the document
        ''' ends fully paid. Example: a TotalImporte of 1160.00 gives Monto 1160.00, ImpSaldoAnt
        ''' 1160.00, ImpPagado 1160.00 and ImpSaldoInsoluto 0. Returns the id that Insert2 produced.
        ''' </summary>
        Function InsPagoInmediato(ByVal Operation As CLS_OperacionInfo) As Integer
            ' Both entities start from their constructors' defaults. Any column not set below
            ' receives whatever default CLS_Pago or CLS_DoctoRelacionado supplies.
            Dim Pago As New CLS_Pago
            Dim DoctoRelacionado As New CLS_DoctoRelacionado
            ' Holds 0 until Insert2 returns.
            Dim OperacionId As Integer = 0

            ' The payment takes the invoice date, so an immediate payment carries the same date as
            ' its invoice.
            Pago.FechaPago = Operation.FechaFactura
            Pago.FormaDePagoP = Operation.FormaPago
            Pago.MonedaP = Operation.Moneda
            ' Paridad supplies the exchange rate for both rows, so the payment and its document
            ' always share one rate and one currency.
            Pago.TipoCambioP = Operation.Paridad
            Pago.Monto = Operation.TotalImporte
            ' Every payment row written by this method starts with IsGenerated 0.
            Pago.IsGenerated = 0
            ' Operation.Receptor must be set. If it is Nothing, this line throws before any row is
            ' inserted.
            Pago.RFC = Operation.Receptor.RFC
            ' CfdId and CfdBookId fill ComprobanteId and ComprobanteBookId, the same pair of names
            ' that UpdatePagoGen later receives along with a PagoId.
            Pago.ComprobanteId = Operation.CfdId
            Pago.ComprobanteBookId = Operation.CfdBookId

            ' The payment row must be inserted first. The value Insert2 returns becomes the
            ' document's OperacionId, and that id is the only link between the two rows. Swapping
            ' the order would file the document under OperacionId 0.
            OperacionId = Insert2(Pago)
            ' This method does not check Insert2's result. Whatever Integer it returns is stored
            ' as the link and returned to the caller.
            DoctoRelacionado.OperacionId = OperacionId
            ' The invoice UUID becomes the document's IdDocumento. ConvertPagotoCFDPago later
            ' copies that property to the library model unchanged.
            DoctoRelacionado.IdDocumento = Operation.UUID
            ' Serie and Folio come from the invoice's folio parts, FolioSerie and FolioNumber.
            DoctoRelacionado.Serie = Operation.FolioSerie
            DoctoRelacionado.Folio = Operation.FolioNumber
            DoctoRelacionado.MonedaDR = Operation.Moneda
            DoctoRelacionado.TipoCambioDR = Operation.Paridad
            ' MetodoPago is copied as is from the operation.
            DoctoRelacionado.MetodoDePagoDR = Operation.MetodoPago
            DoctoRelacionado.ImpSaldoAnt = Operation.TotalImporte
            ' ImpPagado equals ImpSaldoAnt, so this method covers only payment in full.
            ' NumParcialidad is never set and keeps its CLS_DoctoRelacionado default.
            DoctoRelacionado.ImpPagado = Operation.TotalImporte
            ' The remaining balance is stored as 0 because the whole previous balance is paid
            ' above.
            DoctoRelacionado.ImpSaldoInsoluto = 0

            ' The value Insert3 returns is discarded. The caller only receives the payment id from
            ' Insert2.
            Insert3(DoctoRelacionado)

            ' This method opens no transaction. If Insert3 throws, the exception reaches the
            ' caller after Insert2 has already run.
            Return OperacionId
        End Function
        ''' <summary>
        ''' Copies payments from the stored entity model into the invoicing library's model. Each
        ''' payment, document, tax group, retention and transfer gets a new object. Input order is
        ''' kept, and an empty PagoList gives an empty result. RFC, IsGenerated, ComprobanteId and
        ''' ComprobanteBookId are not copied.
        ''' </summary>
        Public Function ConvertPagotoCFDPago(ByVal PagoList As List(Of PagoEntities.CLS_Pago)) As List(Of CFDPagos.CLS_Pago)
            ' A new list is returned on every call. The input list and its objects are only read.
            Dim PagoCFDList As New List(Of CFDPagos.CLS_Pago)
            Dim PagoCFD As CFDPagos.CLS_Pago
            Dim Pago As PagoEntities.CLS_Pago
            Dim DoctoRelacionado As PagoEntities.CLS_DoctoRelacionado
            Dim DoctoRelacionadoCFD As CFDPagos.CLS_DoctoRelacionado
            Dim ImpuestosCFD As CFDPagos.CLS_Impuestos
            ' Despite their List suffix, ImpuestosCFDList, RetencionesCFDList and TrasladosCFDList
            ' each hold one entity item at a time, because they are the loop variables of the
            ' nested For Each loops below.
            Dim ImpuestosCFDList As PagoEntities.CLS_Impuestos
            Dim RetencionesCFD As CFDPagos.CLS_Retencion
            Dim RetencionesCFDList As PagoEntities.CLS_Retencion
            Dim TrasladosCFD As CFDPagos.CLS_Traslado
            Dim TrasladosCFDList As PagoEntities.CLS_Traslado

            ' PagoList must not be Nothing, because For Each over Nothing throws a
            ' NullReferenceException.
            For Each Pago In PagoList
                ' A fresh library object for each payment, so no value can carry over from the
                ' previous iteration.
                PagoCFD = New CFDPagos.CLS_Pago()
                With PagoCFD
                    ' Values are copied one to one, with no conversion or validation. Whatever the
                    ' entity holds reaches the library model unchanged.
                    .FechaPago = Pago.FechaPago
                    .FormaDePagoP = Pago.FormaDePagoP
                    .MonedaP = Pago.MonedaP
                    .TipoCambioP = Pago.TipoCambioP
                    .Monto = Pago.Monto
                    ' NumOperacion and the bank fields that follow are copied even when they are
                    ' empty or Nothing.
                    .NumOperacion = Pago.NumOperacion
                    .RfcEmisorCtaOrd = Pago.RfcEmisorCtaOrd
                    .NomBancoOrdExt = Pago.NomBancoOrdExt
                    .CtaOrdenante = Pago.CtaOrdenante
                    .RfcEmisorCtaBen = Pago.RfcEmisorCtaBen
                    .CtaBeneficiario = Pago.CtaBeneficiario
                    .TipoCadPago = Pago.TipoCadPago
                    .CertPago = Pago.CertPago
                    .CadPago = Pago.CadPago
                    .SelloPago = Pago.SelloPago
                    ' The target list is created before the loop, so the output's Documentos is
                    ' never Nothing, even for a payment with no documents.
                    .Documentos = New List(Of CFDPagos.CLS_DoctoRelacionado)
                End With
                ' Documentos, Impuestos and each tax group's Retenciones and Traslados must be
                ' non-null on the input. An empty list is fine; Nothing throws.
                For Each DoctoRelacionado In Pago.Documentos
                    ' A new object for each document, so the entity list and the library list
                    ' never share items.
                    DoctoRelacionadoCFD = New CFDPagos.CLS_DoctoRelacionado()
                    With DoctoRelacionadoCFD
                        .IdDocumento = DoctoRelacionado.IdDocumento
                        .Serie = DoctoRelacionado.Serie
                        .Folio = DoctoRelacionado.Folio
                        .MonedaDR = DoctoRelacionado.MonedaDR
                        .TipoCambioDR = DoctoRelacionado.TipoCambioDR
                        .MetodoDePagoDR = DoctoRelacionado.MetodoDePagoDR
                        ' NumParcialidad passes through unchanged, including its entity default
                        ' when no value was ever set.
                        .NumParcialidad = DoctoRelacionado.NumParcialidad
                        .ImpSaldoAnt = DoctoRelacionado.ImpSaldoAnt
                        .ImpPagado = DoctoRelacionado.ImpPagado
                        ' The three balances are copied as given. ImpSaldoAnt minus ImpPagado is
                        ' not compared with ImpSaldoInsoluto, so values of 1000, 400 and 700 pass
                        ' through as 1000, 400 and 700.
                        .ImpSaldoInsoluto = DoctoRelacionado.ImpSaldoInsoluto
                    End With
                    PagoCFD.Documentos.Add(DoctoRelacionadoCFD)
                Next

                ' As with Documentos, the output's Impuestos list always exists, even when empty.
                PagoCFD.Impuestos = New List(Of CFDPagos.CLS_Impuestos)
                ' Pago.Impuestos must not be Nothing. An empty list yields an empty output list.
                For Each ImpuestosCFDList In Pago.Impuestos
                    ImpuestosCFD = New CFDPagos.CLS_Impuestos
                    ' The parentheses around the source values have no effect on the copied
                    ' totals.
                    ImpuestosCFD.TotalImpuestosRetenidos = (ImpuestosCFDList.TotalImpuestosRetenidos)
                    ImpuestosCFD.TotalImpuestosTrasladados = (ImpuestosCFDList.TotalImpuestosTrasladados)
                    ' Retenciones and Traslados are always created on the output tax group, even
                    ' when the source has none.
                    ImpuestosCFD.Retenciones = New List(Of CFDPagos.CLS_Retencion)
                    ' Each tax group's Retenciones must be a list. If it is Nothing, the loop
                    ' throws.
                    For Each RetencionesCFDList In ImpuestosCFDList.Retenciones
                        RetencionesCFD = New CFDPagos.CLS_Retencion()
                        RetencionesCFD.Impuesto = RetencionesCFDList.Impuesto
                        RetencionesCFD.Importe = (RetencionesCFDList.Importe)
                        ImpuestosCFD.Retenciones.Add(RetencionesCFD)
                    Next
                    ImpuestosCFD.Traslados = New List(Of CFDPagos.CLS_Traslado)
                    ' Each tax group's Traslados must also be a list, for the same reason.
                    For Each TrasladosCFDList In ImpuestosCFDList.Traslados
                        TrasladosCFD = New CFDPagos.CLS_Traslado()
                        TrasladosCFD.Impuesto = TrasladosCFDList.Impuesto
                        TrasladosCFD.TipoFactor = TrasladosCFDList.TipoFactor
                        TrasladosCFD.TasaOCuota = (TrasladosCFDList.TasaOCuota)
                        ' Importe is copied without being checked against TasaOCuota. A TasaOCuota
                        ' of 0.16 and an Importe of 160 pass through as 0.16 and 160, whatever the
                        ' base.
                        TrasladosCFD.Importe = TrasladosCFDList.Importe
                        ImpuestosCFD.Traslados.Add(TrasladosCFD)
                    Next

                    ' The group is appended after both of its child lists are filled, so it is
                    ' complete when added.
                    PagoCFD.Impuestos.Add(ImpuestosCFD)

                Next

                ' Output order matches input order, with exactly one output payment per input
                ' payment.
                PagoCFDList.Add(PagoCFD)
            Next

            ' With an empty PagoList the loop body never runs, and the empty list created at the
            ' top is returned.
            Return PagoCFDList
        End Function
        ''' <summary>
        ''' Any failure from the DAL is rethrown as a plain Exception. Its message is built from a
        ''' format string and the original message. The original exception is not attached as the
        ''' inner exception, so callers lose its type and stack trace.
        ''' </summary>
        Public Function GetPagos(FechaInicio As Date, FechaFin As Date, ByVal TypeDate As Boolean, ByVal Filter As String) As DataTable
            Try
                ' The four arguments reach the DAL in the same order. TypeDate and Filter are not
                ' checked here.
                Return _ComplementoPagosDAL.GetPagos(FechaInicio, FechaFin, TypeDate, Filter)
            Catch ex As Exception
                ' The format string is obtained through Assembly.c.s.a, and ex.Message is its only
                ' argument.
                Throw New Exception(String.Format(Assembly.c.s.a(538305444), ex.Message))
            End Try
        End Function
        Function GetPagosDtByUUIDs(ByVal UUIDs As String, ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPago As CLS_Pago.FieldNames, ByVal FieldsDocto As CLS_DoctoRelacionado.FieldNames) As DataTable

            ' UUIDs is a single String, so a caller with several ids must combine them into one
            ' value before calling.
            Return _ComplementoPagosDAL.GetPagosDtByUUIDs(UUIDs, FieldsMaestra, FieldsPago, FieldsDocto)
        End Function
        ''' <summary>
        ''' Connection is passed ByRef, so the DAL may replace the caller's SqlConnection reference.
        ''' </summary>
        Function GetPagosDtByUUIDs2(ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPago As CLS_Pago.FieldNames, ByVal FieldsDocto As CLS_DoctoRelacionado.FieldNames, ByVal TableNameUUIDs As String, ByRef Connection As SqlConnection) As DataTable
            ' Takes a table name in place of the UUIDs string that GetPagosDtByUUIDs receives.
            Return _ComplementoPagosDAL.GetPagosDtByUUIDs2(FieldsMaestra, FieldsPago, FieldsDocto, TableNameUUIDs, Connection)
        End Function
        ''' <summary>
        ''' Connection is passed ByRef, so the caller's variable can change after the call.
        ''' </summary>
        Function GetPagosDtByUUIDsCalculado(ByVal FieldsMaestra As CLS_gMaestraInfo.FieldNames, ByVal FieldsPago As CLS_Pago.FieldNames, ByVal FieldsDocto As CLS_DoctoRelacionado.FieldNames, ByRef Connection As SqlConnection) As DataTable
            ' Takes neither a UUID string nor a table name, unlike the two methods above. Only the
            ' three field-name sets and the connection are passed.
            Return _ComplementoPagosDAL.GetPagosDtByUUIDsCalculado(FieldsMaestra, FieldsPago, FieldsDocto, Connection)
        End Function
        ''' <summary>
        ''' Parses the payments of an invoice XML into CLS_Pago objects, each with its related
        ''' documents and taxes. When esArchivo is True, FileName is a path to read. When it is
        ''' False, FileName holds the XML text itself. The result is an empty list when the payment
        ''' table is absent or has no rows, and never Nothing.
        ''' </summary>
        Public Function GetListPagosFromXML(FileName As String, esArchivo As Boolean) As List(Of CLS_Pago)
            Dim ComplementosPago = New CLS_ComplementosPagosInfo
            Dim Pago = New CLS_Pago
            Dim ComplementosPagosBLL As New CLS_ComplementosPagosBAL
            ' List is the only value returned. It starts empty and receives one entry per payment
            ' row.
            Dim List = New List(Of CLS_Pago)
            Dim Pago_Info = New CLS_Pago()
            ' Doctos_Info and the lists below are reassigned inside the loops, so their initial
            ' objects are replaced before anything is added to the result.
            Dim Doctos_Info = New CLS_DoctoRelacionado()
            Dim Doctos_Info_List = New List(Of CLS_DoctoRelacionado)()
            Dim Impuestos_Info_List = New List(Of CLS_Impuestos)()
            Dim Retenciones_Info_List = New List(Of CLS_Retencion)()
            Dim Traslados_Info_List = New List(Of CLS_Traslado)()
            ' Result holds the outcome of the most recent Columns.Contains call and is overwritten
            ' before each property is read.
            Dim Result As Boolean
            Dim Doc_Imp_Info As CLS_Impuestos
            Dim Doc_Ret_Info As CLS_Retencion
            Dim Doc_Tras_Info As CLS_Traslado
            ' comprobanteInfo carries the XML text through the CLS_IoXMLBAL calls below. Only its
            ' CFDXML is read afterwards.
            Dim comprobanteInfo As New CLS_ComprobanteInfo
            Dim XMl_DS As DataSet

            ' One CLS_IoXMLBAL instance serves the file read and both transformation calls.
            Dim iob As New CLS_IoXMLBAL
            If esArchivo = True Then
                ' ReadTextFile receives the path and Nothing. This method does not catch a failure
                ' from that call.
                comprobanteInfo.CFDXML = iob.ReadTextFile(FileName, Nothing)
            Else
                ' In this branch the parameter named FileName holds the XML document itself, and
                ' no check is made that it is XML.
                comprobanteInfo.CFDXML = FileName
            End If
            ' Both calls receive comprobanteInfo before the StringReader is created from its
            ' CFDXML. The DataSet is therefore built from whatever CFDXML holds after them.
            ' Creating the reader earlier would parse the text as it was first read.
            iob.RemoveAddendaNode(comprobanteInfo)
            ' ConservarPagos runs after RemoveAddendaNode on the same object, so it sees whatever
            ' that call left in CFDXML.
            iob.ConservarPagos(comprobanteInfo)
            Dim reader As New IO.StringReader(comprobanteInfo.CFDXML)
            ' A new DataSet for each call, so tables from an earlier parse never mix into this
            ' one.
            XMl_DS = New DataSet()

            ' Without a schema, ReadXml infers one. Each element becomes a table and each
            ' attribute becomes a string column. Nested elements get a generated key column that
            ' ties child rows to their parent row. All of the matching below depends on those key
            ' columns. XML that does not parse makes ReadXml throw, and nothing here catches it.
            XMl_DS.ReadXml(reader)
            If (Not XMl_DS Is Nothing) Then

                ' This one lookup key names the payment table for every access below. The element
                ' that the key names decides which rows become CLS_Pago objects.
                If XMl_DS.Tables.Contains(Assembly.c.s.a(538305480)) Then
                    ' If the payment table has no rows, everything below is skipped and the empty
                    ' list is returned.
                    If XMl_DS.Tables(Assembly.c.s.a(538305480)).Rows.Count > 0 Then
                        ' Each row of the payment table becomes one CLS_Pago, in the order ReadXml
                        ' loaded them.
                        For Each ResultEP As DataRow In XMl_DS.Tables(Assembly.c.s.a(538305480)).Rows
                            ' Replaces the Pago_Info created at declaration, so each list entry is
                            ' a separate object.
                            Pago_Info = New CLS_Pago()

                            ' A column exists only if the file supplied it. When it is missing,
                            ' the property keeps the default from the CLS_Pago constructor. Under
                            ' Option Strict Off, Result.ToString() gives "True" or "False", and
                            ' that string converts back to Boolean for the If.
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305477))
                            If Result.ToString() Then
                                ' FechaPago receives the cell's text. Any conversion follows the
                                ' declared type of FechaPago.
                                Pago_Info.FechaPago = ResultEP(Assembly.c.s.a(538305477)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305525))
                            If Result.ToString() Then
                                ' First read of FormaDePagoP, copied as text.
                                Pago_Info.FormaDePagoP = ResultEP(Assembly.c.s.a(538305525)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305510))
                            If Result.ToString() Then
                                Pago_Info.MonedaP = ResultEP(Assembly.c.s.a(538305510)).ToString()
                            End If
                            ' When this column exists, this second read replaces the value set
                            ' above. The only difference is that an empty cell now becomes 0.
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305525))
                            If Result.ToString Then
                                Pago_Info.FormaDePagoP = IIf(ResultEP(Assembly.c.s.a(538305525)).ToString() = String.Empty, 0, ResultEP(Assembly.c.s.a(538305525)).ToString())
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305044))
                            If Result.ToString Then
                                ' An empty cell becomes 0. Any other text is converted at runtime
                                ' to the type of Monto, and text that is not valid for that type
                                ' throws. IIf evaluates both branches, so the cell is read even
                                ' when it is empty.
                                Pago_Info.Monto = IIf(ResultEP(Assembly.c.s.a(538305044)).ToString() = String.Empty, 0, ResultEP(Assembly.c.s.a(538305044)).ToString())
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305024))
                            If Result.ToString Then
                                ' If the table has this column but the current element lacked the
                                ' attribute, the cell is DBNull and ToString returns an empty
                                ' string, which is what the property receives. The same holds for
                                ' every text field read below.
                                Pago_Info.NumOperacion = ResultEP(Assembly.c.s.a(538305024)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305077))
                            If Result.ToString Then
                                ' The bank and account fields are copied as text, with no
                                ' empty-to-0 rule.
                                Pago_Info.RfcEmisorCtaOrd = ResultEP(Assembly.c.s.a(538305077)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305115))
                            If Result.ToString Then
                                Pago_Info.NomBancoOrdExt = ResultEP(Assembly.c.s.a(538305115)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305102))
                            If Result.ToString Then
                                Pago_Info.CtaOrdenante = ResultEP(Assembly.c.s.a(538305102)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305139))
                            If Result.ToString Then
                                Pago_Info.RfcEmisorCtaBen = ResultEP(Assembly.c.s.a(538305139)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305177))
                            If Result.ToString Then
                                Pago_Info.CtaBeneficiario = ResultEP(Assembly.c.s.a(538305177)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305167))
                            If Result.ToString Then
                                Pago_Info.TipoCadPago = ResultEP(Assembly.c.s.a(538305167)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305201))
                            If Result.ToString Then
                                ' CertPago, CadPago and SelloPago are copied whole. The payment
                                ' book reserves Length 500, 8200 and 500 for them.
                                Pago_Info.CertPago = ResultEP(Assembly.c.s.a(538305201)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305198))
                            If Result.ToString Then
                                Pago_Info.CadPago = ResultEP(Assembly.c.s.a(538305198)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305244))
                            If Result.ToString Then
                                Pago_Info.SelloPago = ResultEP(Assembly.c.s.a(538305244)).ToString()
                            End If
                            Result = XMl_DS.Tables(Assembly.c.s.a(538305480)).Columns.Contains(Assembly.c.s.a(538305228))
                            If Result.ToString Then
                                ' Unlike Monto, this read has no empty-to-0 rule. An empty cell
                                ' gives an empty string, and whether that converts depends on the
                                ' type of TipoCambioP.
                                Pago_Info.TipoCambioP = ResultEP(Assembly.c.s.a(538305228)).ToString()
                            End If
                            ' Every payment in the file takes its RFC from the first row of
                            ' another table in the same DataSet, so all payments parsed from one
                            ' XML share one RFC. That table and column must exist and the table
                            ' must hold a row, or this line throws.
                            Pago_Info.RFC = XMl_DS.Tables(Assembly.c.s.a(538305278)).Rows(0)(Assembly.c.s.a(538303774))

                            ' Documents and taxes are read inside the per-payment loop, so they
                            ' attach to the payment currently held in ResultEP.
                            If (XMl_DS IsNot Nothing) Then
                                If XMl_DS.Tables.Contains(Assembly.c.s.a(538305261)) Then
                                    ' When the document table has no rows, Documentos keeps its
                                    ' default for every payment.
                                    If XMl_DS.Tables(Assembly.c.s.a(538305261)).Rows.Count > 0 Then
                                        ' A new list for each payment stops one payment's
                                        ' documents from being attached to the next.
                                        Doctos_Info_List = New List(Of CLS_DoctoRelacionado)()
                                        ' Example: two payments with keys 0 and 1 and three
                                        ' document rows with keys 0, 0 and 1 give the first
                                        ' payment two documents and the second payment one.
                                        For Each ResultDctoRel As DataRow In XMl_DS.Tables(Assembly.c.s.a(538305261)).Rows

                                            ' A related-document row belongs to the current
                                            ' payment only when its key column equals the payment
                                            ' row's. Both rows must have that column, or the
                                            ' indexer throws. The whole document table is scanned
                                            ' once per payment, so 10 payments and 50 documents
                                            ' cost 500 comparisons.
                                            If ResultDctoRel(Assembly.c.s.a(538304786)).ToString() = ResultEP(Assembly.c.s.a(538304786)).ToString() Then


                                                ' A new document object for each matched row.
                                                Doctos_Info = New CLS_DoctoRelacionado()
                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304768))
                                                If Result.ToString Then
                                                    ' IdDocumento is taken as text. InsPagoInmediato
                                                    ' fills the same property with an invoice UUID.
                                                    Doctos_Info.IdDocumento = ResultDctoRel(Assembly.c.s.a(538304768)).ToString()
                                                End If
                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304818))
                                                If Result.ToString Then
                                                    Doctos_Info.Serie = ResultDctoRel(Assembly.c.s.a(538304818)).ToString()
                                                End If
                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304814))
                                                If Result.ToString Then
                                                    Doctos_Info.Folio = ResultDctoRel(Assembly.c.s.a(538304814)).ToString()
                                                End If
                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304858))
                                                If Result.ToString Then
                                                    Doctos_Info.MonedaDR = ResultDctoRel(Assembly.c.s.a(538304858)).ToString()
                                                End If
                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304843))
                                                If Result.ToString Then
                                                    ' When the cell is not empty, the cell value itself
                                                    ' is stored rather than its text. Under the inferred
                                                    ' schema that value is a string, so it is converted
                                                    ' to the type of TipoCambioDR at assignment.
                                                    Doctos_Info.TipoCambioDR = IIf(ResultDctoRel(Assembly.c.s.a(538304843)).ToString() = String.Empty, 0, ResultDctoRel(Assembly.c.s.a(538304843)))
                                                End If
                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304892))
                                                If Result.ToString Then
                                                    Doctos_Info.MetodoDePagoDR = ResultDctoRel(Assembly.c.s.a(538304892)).ToString()
                                                End If
                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304867))
                                                If Result.ToString Then
                                                    ' NumParcialidad is copied as text, without the
                                                    ' empty-to-0 rule applied to the amounts below.
                                                    Doctos_Info.NumParcialidad = ResultDctoRel(Assembly.c.s.a(538304867)).ToString()
                                                End If

                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304918))
                                                If Result.ToString Then
                                                    ' The three amount columns follow the same rule:
                                                    ' empty text becomes 0, and other text must convert
                                                    ' to the property type or the assignment throws.
                                                    Doctos_Info.ImpSaldoAnt = IIf(ResultDctoRel(Assembly.c.s.a(538304918)).ToString() = String.Empty, 0, ResultDctoRel(Assembly.c.s.a(538304918)).ToString())
                                                End If
                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304952))
                                                If Result.ToString Then
                                                    Doctos_Info.ImpPagado = IIf(ResultDctoRel(Assembly.c.s.a(538304952)).ToString() = String.Empty, 0, ResultDctoRel(Assembly.c.s.a(538304952)).ToString())
                                                End If
                                                Result = XMl_DS.Tables(Assembly.c.s.a(538305261)).Columns.Contains(Assembly.c.s.a(538304936))
                                                If Result.ToString Then
                                                    Doctos_Info.ImpSaldoInsoluto = IIf(ResultDctoRel(Assembly.c.s.a(538304936)).ToString() = String.Empty, 0, ResultDctoRel(Assembly.c.s.a(538304936)).ToString())
                                                End If
                                                ' Only matched rows are added, so the list holds
                                                ' this payment's documents in file order.
                                                Doctos_Info_List.Add(Doctos_Info)
                                            End If
                                        Next

                                        ' Documentos is assigned only when at least one document
                                        ' matched. Otherwise it keeps the CLS_Pago default.
                                        If Doctos_Info_List.Count > 0 Then
                                            Pago_Info.Documentos = Doctos_Info_List
                                        End If
                                    End If
                                End If
                                If XMl_DS IsNot Nothing Then
                                    ' If the tax table is absent, Impuestos keeps its CLS_Pago
                                    ' default.
                                    If XMl_DS.Tables.Contains(Assembly.c.s.a(538304977)) Then
                                        ' The key column is checked before any tax row is read. A
                                        ' tax table without it leaves Impuestos at its default
                                        ' instead of throwing.
                                        If XMl_DS.Tables(Assembly.c.s.a(538304977)).Rows.Count > 0 AndAlso XMl_DS.Tables(Assembly.c.s.a(538304977)).Columns.Contains(Assembly.c.s.a(538304786)) Then
                                            ' Rebuilt for each payment, so tax groups never carry
                                            ' over from one payment to the next.
                                            Impuestos_Info_List = New List(Of CLS_Impuestos)()
                                            For Each ResultImpuestos As DataRow In XMl_DS.Tables(Assembly.c.s.a(538304977)).Rows
                                                ' Tax rows link to the payment through the same
                                                ' shared key column as the documents.
                                                If ResultImpuestos(Assembly.c.s.a(538304786)).ToString() = ResultEP(Assembly.c.s.a(538304786)).ToString Then


                                                    ' One CLS_Impuestos for each tax row that matched
                                                    ' the current payment.
                                                    Doc_Imp_Info = New CLS_Impuestos()
                                                    Result = XMl_DS.Tables(Assembly.c.s.a(538304977)).Columns.Contains(Assembly.c.s.a(538304961))
                                                    If Result.ToString Then
                                                        ' Empty tax totals become 0. They are read from the
                                                        ' tax row as given and are not recomputed from the
                                                        ' individual retentions or transfers.
                                                        Doc_Imp_Info.TotalImpuestosRetenidos = IIf(ResultImpuestos(Assembly.c.s.a(538304961)).ToString() = String.Empty, 0, ResultImpuestos(Assembly.c.s.a(538304961)).ToString())
                                                    End If
                                                    Result = XMl_DS.Tables(Assembly.c.s.a(538304977)).Columns.Contains(Assembly.c.s.a(538305007))
                                                    If Result.ToString Then
                                                        Doc_Imp_Info.TotalImpuestosTrasladados = IIf(ResultImpuestos(Assembly.c.s.a(538305007)).ToString() = String.Empty, 0, ResultImpuestos(Assembly.c.s.a(538305007)).ToString())
                                                    End If


                                                    If XMl_DS IsNot Nothing Then
                                                        ' The retention-group table is looked up again for
                                                        ' each matched tax row.
                                                        If XMl_DS.Tables.Contains(Assembly.c.s.a(538304527)) Then
                                                            If XMl_DS.Tables(Assembly.c.s.a(538304527)).Rows.Count > 0 Then
                                                                ' Retentions are matched in two steps. Rows of the
                                                                ' retention-group table link to the current tax row
                                                                ' by one key, and individual retention rows link to
                                                                ' that group row by a second key. Only the
                                                                ' individual rows produce CLS_Retencion objects. The
                                                                ' list is rebuilt for each tax row, so retentions
                                                                ' from one tax row do not carry into another.
                                                                Retenciones_Info_List = New List(Of CLS_Retencion)()
                                                                ' Example: one tax row, two retention-group rows of
                                                                ' which one matches, and five retention rows of
                                                                ' which two point to that group give a Retenciones
                                                                ' list of two items.
                                                                For Each ResultRetenciones As DataRow In XMl_DS.Tables(Assembly.c.s.a(538304527)).Rows
                                                                    If ResultRetenciones(Assembly.c.s.a(538304561)).ToString() = ResultImpuestos(Assembly.c.s.a(538304561)).ToString() Then
                                                                        If XMl_DS IsNot Nothing Then

                                                                            ' If the table of individual retentions is absent,
                                                                            ' group rows can still match but add nothing, and
                                                                            ' Retenciones keeps its default.
                                                                            If XMl_DS.Tables.Contains(Assembly.c.s.a(538304546)) Then

                                                                                If XMl_DS.Tables(Assembly.c.s.a(538304546)).Rows.Count > 0 Then
                                                                                    ' The whole retention table is scanned once per
                                                                                    ' matched group row. For example, 3 group rows and
                                                                                    ' 20 retention rows cost 60 comparisons for one tax
                                                                                    ' row.
                                                                                    For Each ResultR As DataRow In XMl_DS.Tables(Assembly.c.s.a(538304546)).Rows
                                                                                        ' Both rows must have this second key column, or the
                                                                                        ' indexer throws.
                                                                                        If ResultR(Assembly.c.s.a(538304594)).ToString() = ResultRetenciones(Assembly.c.s.a(538304594)).ToString() Then


                                                                                            Doc_Ret_Info = New CLS_Retencion()
                                                                                            Result = XMl_DS.Tables(Assembly.c.s.a(538304546)).Columns.Contains(Assembly.c.s.a(538304633))
                                                                                            If Result.ToString Then
                                                                                                ' Impuesto is taken as text.
                                                                                                Doc_Ret_Info.Impuesto = ResultR(Assembly.c.s.a(538304633)).ToString()
                                                                                            End If
                                                                                            Result = XMl_DS.Tables(Assembly.c.s.a(538304546)).Columns.Contains(Assembly.c.s.a(538304630))
                                                                                            If Result.ToString Then
                                                                                                ' An empty Importe becomes 0. Any other text must
                                                                                                ' convert to the type of Importe, or the assignment
                                                                                                ' throws.
                                                                                                Doc_Ret_Info.Importe = IIf(ResultR(Assembly.c.s.a(538304630)).ToString() = String.Empty, 0, ResultR(Assembly.c.s.a(538304630)).ToString())
                                                                                            End If
                                                                                            ' Retentions are added in file order.
                                                                                            Retenciones_Info_List.Add(Doc_Ret_Info)
                                                                                        End If
                                                                                    Next
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Next

                                                                ' Retenciones is set only when at least one
                                                                ' retention matched. Otherwise the CLS_Impuestos
                                                                ' default stays.
                                                                If Retenciones_Info_List.Count > 0 Then


                                                                    Doc_Imp_Info.Retenciones = Retenciones_Info_List
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                    If XMl_DS IsNot Nothing Then
                                                        ' The transfer-group table is looked up for each
                                                        ' matched tax row, independently of the retention
                                                        ' branch above.
                                                        If XMl_DS.Tables.Contains(Assembly.c.s.a(538304612)) Then
                                                            If XMl_DS.Tables(Assembly.c.s.a(538304612)).Rows.Count > 0 Then
                                                                ' Transfers follow the same two-step matching as
                                                                ' retentions. The first step uses the same key
                                                                ' between the tax row and the transfer-group row.
                                                                Traslados_Info_List = New List(Of CLS_Traslado)()
                                                                For Each ResultTraslados As DataRow In XMl_DS.Tables(Assembly.c.s.a(538304612)).Rows
                                                                    ' This uses the same key column as the
                                                                    ' retention-group match, so one tax row can own both
                                                                    ' retention groups and transfer groups.
                                                                    If ResultTraslados(Assembly.c.s.a(538304561)).ToString() = ResultImpuestos(Assembly.c.s.a(538304561)).ToString() Then

                                                                        If XMl_DS IsNot Nothing Then
                                                                            If XMl_DS.Tables.Contains(Assembly.c.s.a(538304660)) Then
                                                                                If XMl_DS.Tables(Assembly.c.s.a(538304660)).Rows.Count > 0 Then
                                                                                    For Each ResultT As DataRow In XMl_DS.Tables(Assembly.c.s.a(538304660)).Rows
                                                                                        ' This second key joins an individual transfer to
                                                                                        ' its group. A row without the column throws here.
                                                                                        If ResultT(Assembly.c.s.a(538304645)).ToString() = ResultTraslados(Assembly.c.s.a(538304645)).ToString() Then
                                                                                            Doc_Tras_Info = New CLS_Traslado()
                                                                                            ' Impuesto and Importe are read through the same
                                                                                            ' lookup keys as in the retention branch. Only
                                                                                            ' TipoFactor and TasaOCuota are specific to
                                                                                            ' transfers.
                                                                                            Result = XMl_DS.Tables(Assembly.c.s.a(538304660)).Columns.Contains(Assembly.c.s.a(538304633))
                                                                                            If Result.ToString Then
                                                                                                Doc_Tras_Info.Impuesto = ResultT(Assembly.c.s.a(538304633)).ToString()
                                                                                            End If
                                                                                            Result = XMl_DS.Tables(Assembly.c.s.a(538304660)).Columns.Contains(Assembly.c.s.a(538304694))
                                                                                            If Result.ToString Then
                                                                                                ' TipoFactor is copied as text, with no empty-to-0
                                                                                                ' rule, unlike TasaOCuota and Importe.
                                                                                                Doc_Tras_Info.TipoFactor = ResultT(Assembly.c.s.a(538304694)).ToString()
                                                                                            End If
                                                                                            Result = XMl_DS.Tables(Assembly.c.s.a(538304660)).Columns.Contains(Assembly.c.s.a(538304729))
                                                                                            If Result.ToString Then
                                                                                                ' An empty TasaOCuota is stored as 0 rather than
                                                                                                ' left at its default.
                                                                                                Doc_Tras_Info.TasaOCuota = IIf(ResultT(Assembly.c.s.a(538304729)).ToString() = String.Empty, 0, ResultT(Assembly.c.s.a(538304729)).ToString())
                                                                                            End If
                                                                                            Result = XMl_DS.Tables(Assembly.c.s.a(538304660)).Columns.Contains(Assembly.c.s.a(538304630))
                                                                                            If Result.ToString Then
                                                                                                ' An empty Importe becomes 0, as in the retention
                                                                                                ' branch.
                                                                                                Doc_Tras_Info.Importe = IIf(ResultT(Assembly.c.s.a(538304630)).ToString() = String.Empty, 0, ResultT(Assembly.c.s.a(538304630)).ToString())
                                                                                            End If
                                                                                            ' Transfers are added in file order.
                                                                                            Traslados_Info_List.Add(Doc_Tras_Info)
                                                                                        End If
                                                                                    Next
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Next

                                                                ' Traslados is set only when at least one transfer
                                                                ' matched.
                                                                If Traslados_Info_List.Count > 0 Then
                                                                    Doc_Imp_Info.Traslados = Traslados_Info_List
                                                                End If
                                                            End If
                                                        End If
                                                    End If


                                                    ' The tax row is added even when it matched no
                                                    ' retentions and no transfers.
                                                    Impuestos_Info_List.Add(Doc_Imp_Info)


                                                End If

                                            Next

                                            If Impuestos_Info_List.Count > 0 Then
                                                ' Assigned only when at least one tax row matched
                                                ' this payment.
                                                Pago_Info.Impuestos = Impuestos_Info_List
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                            ' Every payment row yields exactly one entry, even if nothing related
                            ' matched. The list length always equals the row count of the payment
                            ' table.
                            List.Add(Pago_Info)
                        Next

                    End If
                End If

            End If

            ' Also returned, empty, when the payment table is absent. Exceptions from reading,
            ' parsing or missing key columns propagate to the caller instead.
            Return List
        End Function
#Region "    Property - Methods "
        ''' <summary>
        ''' Reads and writes the DAL's own connection string. A new value applies to every later
        ''' call through this instance that relies on that setting.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                ' Reads from the object held in _ComplementoPagosDAL now. If that public field was
                ' set to Nothing, this throws.
                Return Me._ComplementoPagosDAL.ConnectionString
            End Get
            Set(value As String)
                ' The value is stored on the DAL object, not in this class. Another BAL that
                ' shares the same DAL through the public field sees the change too.
                Me._ComplementoPagosDAL.ConnectionString = value
            End Set
        End Property
#End Region
#Region "    Public Methods for create book structure "
        ''' <summary>
        ''' Builds the storage layout for the main complement book: book metadata under BookName and
        ''' Modulo, plus a template holding the GetBookFields list and _Version. It never returns
        ''' Nothing: any failure is rethrown with the original exception as the inner one.
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            ' Starts as Nothing, but the method either assigns it or throws, so Nothing never
            ' reaches the caller.
            Dim objBookStruct As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try

                ' IsForModule is True in all six books.
                Dim oBookInfo As New eBook.EntityObjects.CLS_BookInfo
                With oBookInfo
                    .Description = BookName
                    .IsForModule = True
                    .Name = BookName
                    .ModuleName = Modulo
                End With

                Dim oTemplate As New eBook.BusinessLayer.CLS_Template
                With oTemplate
                    .Description = BookName
                    ' GetBookFields is called here, so a failure inside it reaches the Catch below
                    ' already rewrapped once, with only its message.
                    .Fields = GetBookFields()
                    ' _Version is read at this moment, so a change to the public field before the
                    ' call shows up in the template.
                    .Version = _Version
                End With
                ' The third constructor argument comes from Assembly.c.s.a. Each of the six
                ' builders passes a different key in this position.
                objBookStruct = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, oBookInfo, Assembly.c.s.a(538304712), oTemplate)
            Catch ex As Exception
                ' Each builder has its own format key, and the caught exception becomes the inner
                ' exception.
                Throw New Exception(String.Format(Assembly.c.s.a(538301040), ex.Message), ex)
            End Try
            Return (objBookStruct)
        End Function
        ''' <summary>
        ''' Fields of the main complement book, placed top to bottom with Coord_Y rising by 20. The
        ''' visible version field comes first with TabIndex 1. The hidden id fields follow with
        ''' TabIndex 29 to 31.
        ''' </summary>
        Private Function GetBookFields() As CLS_Template_Field_Collection

            Try
                ' Fields are added in layout order, following Coord_Y values of 20, 40, 60 and 80.
                Dim FieldCol As New CLS_Template_Field_Collection()
                ' The same variable is pointed at a new CLS_Template_Fields before each field, so
                ' each Add receives a distinct object.
                Dim oField = New CLS_Template_Fields
                With oField
                    ' Coord_X is 5 here and 50 for OperacionBookId and OperacionGenericId below.
                    .Coord_X = 5
                    .Coord_Y = 20
                    .Description = FieldName.Version
                    .FieldName = FieldName.Version
                    ' The visible fields in every book share this FieldType key. OperacionId and
                    ' the other id fields of this book use a second key.
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    ' Length 50 is the length most fields in all six books use.
                    .Length = 50
                    .isMandatory = True
                    .Letter = String.Empty
                    .Read_Only = True
                    ' SectionType "E" and Width 112 are the same on every field in all six books.
                    .SectionType = "E"
                    ' Every visible field has TabIndex 1. Hidden id fields start at 29.
                    .TabIndex = 1
                    .Width = 112
                    ' The version field is mandatory and read-only, with a fixed default value.
                    .DefaultValue = Assembly.c.s.a(538304752)
                    .Documentation = Assembly.c.s.a(538304746)
                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 40
                    ' Description and FieldName both take the same FieldNames member, as with
                    ' every field in this class.
                    .Description = FieldName.OperacionId
                    .Documentation = Assembly.c.s.a(538306315)
                    ' No Length is set for OperacionId, so it keeps the CLS_Template_Fields
                    ' default. The same holds for OperacionId in every other book.
                    .FieldName = FieldName.OperacionId
                    ' OperacionId, OperacionBookId and OperacionGenericId share this FieldType
                    ' key.
                    .FieldType = Assembly.c.s.a(538297297)
                    ' Hidden and read-only in the layout, unlike the visible data fields.
                    .Hide = True
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 29
                    .Width = 112

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    ' OperacionBookId and OperacionGenericId are the only fields in any of the six
                    ' books placed at Coord_X 50.
                    .Coord_X = 50
                    .Coord_Y = 60
                    .Description = FieldName.OperacionBookId
                    .Documentation = Assembly.c.s.a(538306401)
                    .FieldName = FieldName.OperacionBookId
                    .FieldType = Assembly.c.s.a(538297297)
                    .Hide = True
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 30
                    .Width = 112
                    ' OperacionBookId and OperacionGenericId both default to 0 and stay editable,
                    ' unlike OperacionId.
                    .DefaultValue = 0

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 50
                    .Coord_Y = 80
                    .Description = FieldName.OperacionGenericId
                    .Documentation = Assembly.c.s.a(538306522)
                    .FieldName = FieldName.OperacionGenericId
                    .FieldType = Assembly.c.s.a(538297297)
                    .Hide = True
                    .Length = 50
                    .isMandatory = False
                    ' OperacionGenericId is the only field in the six books with a non-empty
                    ' Letter.
                    .Letter = Assembly.c.s.a(538306058)
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 31
                    .Width = 112
                    .DefaultValue = 0

                End With
                FieldCol.Add(oField)


                ' Returns a collection of four fields.
                Return FieldCol
            Catch ex As Exception
                ' Only the message is kept here. The inner exception and stack trace are dropped,
                ' unlike the GetBookStructure methods that wrap with the inner exception.
                Throw New Exception(ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Same construction as GetBookStructure for the payment book. Only the name, the field
        ''' list and the format strings differ.
        ''' </summary>
        Public Function GetBookStructure2(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            ' Follows the same pattern as GetBookStructure: the variable is assigned or the method
            ' throws, so it never returns Nothing.
            Dim objBookStruct As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try

                Dim oBookInfo As New eBook.EntityObjects.CLS_BookInfo
                With oBookInfo
                    .Description = BookName2
                    .IsForModule = True
                    .Name = BookName2
                    .ModuleName = Modulo
                End With

                Dim oTemplate As New eBook.BusinessLayer.CLS_Template
                With oTemplate
                    .Description = BookName2
                    ' Errors from GetBookFields2 arrive here already rewrapped with only their
                    ' message.
                    .Fields = GetBookFields2()
                    .Version = _Version
                End With
                ' The third argument uses a key specific to the payment book.
                objBookStruct = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, oBookInfo, Assembly.c.s.a(538306053), oTemplate)
            Catch ex As Exception
                ' This format key differs from the other builders' keys, and the caught exception
                ' is kept as the inner exception.
                Throw New Exception(String.Format(Assembly.c.s.a(538306139), ex.Message), ex)
            End Try
            Return (objBookStruct)
        End Function
        ''' <summary>
        ''' Payment book fields. Most have Length 50, with these exceptions: NumOperacion 100,
        ''' NomBancoOrdExt 300, CertPago 500, SelloPago 500 and CadPago 8200. Visible fields all
        ''' share TabIndex 1.
        ''' </summary>
        Private Function GetBookFields2() As CLS_Template_Field_Collection

            Try
                Dim FieldCol As New CLS_Template_Field_Collection()
                ' Fifteen visible fields come first, one for each payment property that
                ' GetListPagosFromXML reads, followed by five hidden fields.
                Dim oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 20
                    .Description = FieldName2.FechaPago
                    .FieldName = FieldName2.FechaPago
                    ' This FieldType key appears only on FechaPago. Every other visible field uses
                    ' the key shared with the other books.
                    .FieldType = Assembly.c.s.a(538297844)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    ' FechaPago and FormaDePagoP use documentation keys that differ from the
                    ' column keys GetListPagosFromXML uses. From MonedaP onward, each
                    ' documentation key is the same as that field's column key.
                    .Documentation = Assembly.c.s.a(538306118)
                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 40
                    .Description = FieldName2.FormaDePagoP
                    .FieldName = FieldName2.FormaDePagoP
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538306154)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 60
                    .Description = FieldName2.MonedaP
                    .FieldName = FieldName2.MonedaP
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    ' This is the same key that GetListPagosFromXML uses to find the MonedaP
                    ' column.
                    .Documentation = Assembly.c.s.a(538305510)

                End With
                FieldCol.Add(oField)

                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 80
                    ' TipoCambioP is placed fourth here, although GetListPagosFromXML reads it
                    ' last.
                    .Description = FieldName2.TipoCambioP
                    .FieldName = FieldName2.TipoCambioP
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305228)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 100
                    .Description = FieldName2.Monto
                    .FieldName = FieldName2.Monto
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305044)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 120
                    .Description = FieldName2.NumOperacion
                    .FieldName = FieldName2.NumOperacion
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    ' NumOperacion gets Length 100, twice the 50 most fields use.
                    .Length = 100
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305024)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    ' Coord_Y jumps from 120 to 160 here, leaving one slot empty in the layout.
                    .Coord_Y = 160
                    .Description = FieldName2.RfcEmisorCtaOrd
                    .FieldName = FieldName2.RfcEmisorCtaOrd
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305077)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 180
                    .Description = FieldName2.NomBancoOrdExt
                    .FieldName = FieldName2.NomBancoOrdExt
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    ' NomBancoOrdExt gets Length 300.
                    .Length = 300
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305115)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 200
                    .Description = FieldName2.CtaOrdenante
                    .FieldName = FieldName2.CtaOrdenante
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305102)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 220
                    .Description = FieldName2.RfcEmisorCtaBen
                    .FieldName = FieldName2.RfcEmisorCtaBen
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305139)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 240
                    .Description = FieldName2.CtaBeneficiario
                    .FieldName = FieldName2.CtaBeneficiario
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305177)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 260
                    .Description = FieldName2.TipoCadPago
                    .FieldName = FieldName2.TipoCadPago
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305167)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 280
                    ' The layout order CertPago, CadPago, SelloPago matches the order in which
                    ' ConvertPagotoCFDPago copies these fields.
                    .Description = FieldName2.CertPago
                    .FieldName = FieldName2.CertPago
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    ' CertPago and SelloPago both get Length 500.
                    .Length = 500
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305201)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 300
                    .Description = FieldName2.CadPago
                    .FieldName = FieldName2.CadPago
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    ' CadPago has the largest Length in any of these books, 8200.
                    .Length = 8200
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305198)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 320
                    .Description = FieldName2.SelloPago
                    .FieldName = FieldName2.SelloPago
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 500
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305244)

                End With
                FieldCol.Add(oField)


                oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    ' OperacionId, RFC, IsGenerated, ComprobanteId and ComprobanteBookId are
                    ' hidden and read-only. Their TabIndex runs from 29 to 33, after all the
                    ' visible fields.
                    .Coord_Y = 340
                    .Description = FieldName2.OperacionId
                    .Documentation = Assembly.c.s.a(538306315)
                    ' OperacionId sets no Length, unlike the four hidden fields after it, which
                    ' each have 50.
                    .FieldName = FieldName2.OperacionId
                    .FieldType = Assembly.c.s.a(538297297)
                    .Hide = True
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 29
                    .Width = 112

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 360
                    ' RFC, IsGenerated, ComprobanteId and ComprobanteBookId use the visible
                    ' fields' FieldType key rather than OperacionId's.
                    .Description = FieldName2.RFC
                    .Documentation = Assembly.c.s.a(538306193)
                    .FieldName = FieldName2.RFC
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = True
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 30
                    .Width = 112

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 380
                    ' IsGenerated is the property that InsPagoInmediato sets to 0.
                    .Description = FieldName2.IsGenerated
                    .Documentation = Assembly.c.s.a(538306239)
                    .FieldName = FieldName2.IsGenerated
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = True
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 31
                    .Width = 112

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 400
                    ' ComprobanteId and ComprobanteBookId have the same names as the values
                    ' UpdatePagoGen receives alongside PagoId.
                    .Description = FieldName2.ComprobanteId
                    .Documentation = Assembly.c.s.a(538306209)
                    .FieldName = FieldName2.ComprobanteId
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = True
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 32
                    .Width = 112

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 420
                    .Description = FieldName2.ComprobanteBookId
                    .Documentation = Assembly.c.s.a(538306261)
                    .FieldName = FieldName2.ComprobanteBookId
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = True
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 33
                    .Width = 112
                End With
                FieldCol.Add(oField)


                ' Returns twenty fields in total, with Coord_Y running from 20 to 420.
                Return FieldCol
            Catch ex As Exception
                ' Rethrows only the message, as GetBookFields does.
                Throw New Exception(ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Same construction for the related-document book.
        ''' </summary>
        Public Function GetBookStructure3(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim objBookStruct As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try

                Dim oBookInfo As New eBook.EntityObjects.CLS_BookInfo
                With oBookInfo
                    .Description = BookName3
                    .IsForModule = True
                    .Name = BookName3
                    .ModuleName = Modulo
                End With

                Dim oTemplate As New eBook.BusinessLayer.CLS_Template
                With oTemplate
                    .Description = BookName3
                    ' Errors from GetBookFields3 arrive here already reduced to their message.
                    .Fields = GetBookFields3()
                    .Version = _Version
                End With
                ' The third argument uses a key specific to the related-document book.
                objBookStruct = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, oBookInfo, Assembly.c.s.a(538306301), oTemplate)
            Catch ex As Exception
                ' Uses its own format key and keeps the caught exception as the inner one.
                Throw New Exception(String.Format(Assembly.c.s.a(538305807), ex.Message), ex)
            End Try
            Return (objBookStruct)
        End Function
        ''' <summary>
        ''' Related-document book fields, one per CLS_DoctoRelacionado property read in
        ''' GetListPagosFromXML, followed by the hidden OperacionId.
        ''' </summary>
        Private Function GetBookFields3() As CLS_Template_Field_Collection

            Try
                Dim FieldCol As New CLS_Template_Field_Collection()
                ' Ten visible fields at Coord_Y 20 to 200 with no gap, then OperacionId at 220.
                Dim oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 20
                    .Description = FieldName3.IdDocumento
                    .FieldName = FieldName3.IdDocumento
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    ' Each visible field's Documentation key is the same key GetListPagosFromXML
                    ' uses to find that field's column in the related-document table.
                    .Documentation = Assembly.c.s.a(538304768)
                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 40
                    .Description = FieldName3.Serie
                    .FieldName = FieldName3.Serie
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304818)
                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 60
                    .Description = FieldName3.Folio
                    .FieldName = FieldName3.Folio
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304814)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 80
                    .Description = FieldName3.MonedaDR
                    .FieldName = FieldName3.MonedaDR
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304858)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 100
                    ' In GetListPagosFromXML, TipoCambioDR is the one field assigned from the raw
                    ' cell value rather than its text. In this layout it is set up like the other
                    ' fields.
                    .Description = FieldName3.TipoCambioDR
                    .FieldName = FieldName3.TipoCambioDR
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304843)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 120
                    .Description = FieldName3.MetodoDePagoDR
                    .FieldName = FieldName3.MetodoDePagoDR
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304892)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 140
                    ' NumParcialidad stays in this layout, although InsPagoInmediato never sets
                    ' it.
                    .Description = FieldName3.NumParcialidad
                    .FieldName = FieldName3.NumParcialidad
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304867)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 160
                    ' ImpSaldoAnt, ImpPagado and ImpSaldoInsoluto appear in the same order in
                    ' which InsPagoInmediato sets them.
                    .Description = FieldName3.ImpSaldoAnt
                    .FieldName = FieldName3.ImpSaldoAnt
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304918)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 180
                    .Description = FieldName3.ImpPagado
                    .FieldName = FieldName3.ImpPagado
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304952)

                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 200
                    .Description = FieldName3.ImpSaldoInsoluto
                    .FieldName = FieldName3.ImpSaldoInsoluto
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304936)

                End With
                FieldCol.Add(oField)

                oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 220
                    .Description = FieldName3.OperacionId
                    ' OperacionId uses the same documentation key, FieldType and TabIndex 29 in
                    ' every book, so the id field looks the same across all six layouts.
                    .Documentation = Assembly.c.s.a(538306315)
                    .FieldName = FieldName3.OperacionId
                    .FieldType = Assembly.c.s.a(538297297)
                    .Hide = True
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 29
                    .Width = 112

                End With
                FieldCol.Add(oField)
                ' Returns eleven fields.
                Return FieldCol
            Catch ex As Exception
                ' Rethrows only the message.
                Throw New Exception(ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Same construction for the tax-group book.
        ''' </summary>
        Public Function GetBookStructure4(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim objBookStruct As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try

                Dim oBookInfo As New eBook.EntityObjects.CLS_BookInfo
                With oBookInfo
                    .Description = BookName4
                    .IsForModule = True
                    .Name = BookName4
                    .ModuleName = Modulo
                End With

                Dim oTemplate As New eBook.BusinessLayer.CLS_Template
                With oTemplate
                    .Description = BookName4
                    ' Errors from GetBookFields4 arrive here already reduced to their message.
                    .Fields = GetBookFields4()
                    .Version = _Version
                End With
                ' The third argument uses a key specific to the tax-group book.
                objBookStruct = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, oBookInfo, Assembly.c.s.a(538305834), oTemplate)
            Catch ex As Exception
                ' Uses its own format key and keeps the caught exception as the inner one.
                Throw New Exception(String.Format(Assembly.c.s.a(538305868), ex.Message), ex)
            End Try
            Return (objBookStruct)
        End Function
        ''' <summary>
        ''' Tax-group book fields: the two totals plus the hidden OperacionId.
        ''' </summary>
        Private Function GetBookFields4() As CLS_Template_Field_Collection

            Try
                Dim FieldCol As New CLS_Template_Field_Collection()
                ' Both totals keep the same documentation keys that GetListPagosFromXML uses as
                ' their column keys.
                Dim oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 20
                    .Description = FieldName4.TotalImpuestosRetenidos
                    .FieldName = FieldName4.TotalImpuestosRetenidos
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304961)
                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 40
                    .Description = FieldName4.TotalImpuestosTrasladados
                    .FieldName = FieldName4.TotalImpuestosTrasladados
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538305007)
                End With
                FieldCol.Add(oField)

                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 60
                    ' OperacionId sits at Coord_Y 60, right after the two totals.
                    .Description = FieldName4.OperacionId
                    .Documentation = Assembly.c.s.a(538306315)
                    .FieldName = FieldName4.OperacionId
                    .FieldType = Assembly.c.s.a(538297297)
                    .Hide = True
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 29
                    .Width = 112

                End With
                FieldCol.Add(oField)
                ' Returns three fields.
                Return FieldCol
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Same construction for the retention book.
        ''' </summary>
        Public Function GetBookStructure5(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim objBookStruct As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try

                Dim oBookInfo As New eBook.EntityObjects.CLS_BookInfo
                With oBookInfo
                    .Description = BookName5
                    .IsForModule = True
                    .Name = BookName5
                    .ModuleName = Modulo
                End With

                Dim oTemplate As New eBook.BusinessLayer.CLS_Template
                With oTemplate
                    .Description = BookName5
                    ' Errors from GetBookFields5 arrive here already reduced to their message.
                    .Fields = GetBookFields5()
                    .Version = _Version
                End With
                ' The third argument uses a key specific to the retention book.
                objBookStruct = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, oBookInfo, Assembly.c.s.a(538305899), oTemplate)
            Catch ex As Exception
                ' Uses its own format key and keeps the caught exception as the inner one.
                Throw New Exception(String.Format(Assembly.c.s.a(538305924), ex.Message), ex)
            End Try
            Return (objBookStruct)
        End Function
        ''' <summary>
        ''' Retention book fields: Impuesto and Importe plus the hidden OperacionId.
        ''' </summary>
        Private Function GetBookFields5() As CLS_Template_Field_Collection

            Try
                Dim FieldCol As New CLS_Template_Field_Collection()
                ' Impuesto and Importe use the same documentation keys here as in the transfer
                ' book, and the same keys GetListPagosFromXML uses to read them.
                Dim oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 20
                    .Description = FieldName5.Impuesto
                    .FieldName = FieldName5.Impuesto
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304633)
                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 40
                    .Description = FieldName5.Importe
                    .FieldName = FieldName5.Importe
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304630)
                End With
                FieldCol.Add(oField)

                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 60
                    .Description = FieldName5.OperacionId
                    .Documentation = Assembly.c.s.a(538306315)
                    .FieldName = FieldName5.OperacionId
                    .FieldType = Assembly.c.s.a(538297297)
                    .Hide = True
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 29
                    .Width = 112

                End With
                FieldCol.Add(oField)
                ' Returns three fields.
                Return FieldCol
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Same construction for the transfer book.
        ''' </summary>
        Public Function GetBookStructure6(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim objBookStruct As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try

                Dim oBookInfo As New eBook.EntityObjects.CLS_BookInfo
                With oBookInfo
                    .Description = BookName6
                    .IsForModule = True
                    .Name = BookName6
                    .ModuleName = Modulo
                End With

                Dim oTemplate As New eBook.BusinessLayer.CLS_Template
                With oTemplate
                    .Description = BookName6
                    ' Errors from GetBookFields6 arrive here already reduced to their message.
                    .Fields = GetBookFields6()
                    .Version = _Version
                End With
                ' The third argument uses a key specific to the transfer book.
                objBookStruct = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, oBookInfo, Assembly.c.s.a(538305955), oTemplate)
            Catch ex As Exception
                ' Uses its own format key and keeps the caught exception as the inner one.
                Throw New Exception(String.Format(Assembly.c.s.a(538306045), ex.Message), ex)
            End Try
            Return (objBookStruct)
        End Function
        ''' <summary>
        ''' Transfer book fields: Impuesto, TipoFactor, TasaOCuota and Importe plus the hidden
        ''' OperacionId.
        ''' </summary>
        Private Function GetBookFields6() As CLS_Template_Field_Collection

            Try
                Dim FieldCol As New CLS_Template_Field_Collection()
                ' Four visible fields, in the same order in which ConvertPagotoCFDPago copies a
                ' transfer: Impuesto, TipoFactor, TasaOCuota and Importe.
                Dim oField = New CLS_Template_Fields
                With oField
                    .Coord_X = 5
                    .Coord_Y = 20
                    .Description = FieldName6.Impuesto
                    .FieldName = FieldName6.Impuesto
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304633)
                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 40
                    ' TipoFactor is the one transfer field that GetListPagosFromXML copies as text
                    ' without the empty-to-0 rule.
                    .Description = FieldName6.TipoFactor
                    .FieldName = FieldName6.TipoFactor
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304694)
                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 60
                    ' TasaOCuota's documentation key is the same key used to read the rate in
                    ' GetListPagosFromXML.
                    .Description = FieldName6.TasaOCuota
                    .FieldName = FieldName6.TasaOCuota
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304729)
                End With
                FieldCol.Add(oField)
                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    .Coord_Y = 80
                    .Description = FieldName6.Importe
                    .FieldName = FieldName6.Importe
                    .FieldType = Assembly.c.s.a(538297104)
                    .Hide = False
                    .Length = 50
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 1
                    .Width = 112
                    .Documentation = Assembly.c.s.a(538304630)
                End With
                FieldCol.Add(oField)

                oField = New CLS_Template_Fields()
                With oField
                    .Coord_X = 5
                    ' OperacionId sits at Coord_Y 100, after the four visible fields.
                    .Coord_Y = 100
                    .Description = FieldName6.OperacionId
                    .Documentation = Assembly.c.s.a(538306315)
                    .FieldName = FieldName6.OperacionId
                    .FieldType = Assembly.c.s.a(538297297)
                    .Hide = True
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 29
                    .Width = 112

                End With
                FieldCol.Add(oField)
                ' Returns five fields.
                Return FieldCol
            Catch ex As Exception
                ' Rethrows only the message, like the other field builders.
                Throw New Exception(ex.Message)
            End Try

        End Function
#End Region

    End Class
#End Region
End Namespace
