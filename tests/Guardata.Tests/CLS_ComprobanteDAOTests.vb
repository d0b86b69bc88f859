Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer

''' <summary>CLS_ComprobanteDAO's column list, which every look-up of the invoice books selects.</summary>
Public Class CLS_ComprobanteDAOTests
    <Fact>
    Public Sub GetComprobanteFieldList_IsOneCommaSeparatedList_ReceivedAddsTheSatColumns()
        Dim oDao As New CLS_ComprobanteDAO
        Dim aCampos() As String = oDao.GetComprobanteFieldList(False).Split(","c).Select(Function(s) s.Trim).ToArray
        Assert.All(aCampos, Sub(s) Assert.Matches("^\w+$", s))
        Assert.Equal({"NUM_DOC", "PaidOn", "MetodoPago", "Verificado"}, {aCampos.First, aCampos(37), aCampos(38), aCampos.Last})
        Assert.Equal(aCampos.Length + 3, oDao.GetComprobanteFieldList(True).Split(","c).Length)
    End Sub
End Class
