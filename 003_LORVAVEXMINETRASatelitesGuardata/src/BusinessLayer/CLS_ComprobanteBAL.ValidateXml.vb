Imports System.Xml.Schema

Namespace BusinessLayer
    Partial Public Class CLS_ComprobanteBAL
        ''' <summary>Columna de la operación con los pedimentos separados por comas (como "Pedimento" en el detalle).</summary>
        Private Const PedimentoField As String = "Pedimento"

        ''' <summary>Problema del esquema o del XML en IsCFDXmlValid: lo marca inválido y junta el mensaje.</summary>
        Private Sub Validate(ByVal sender As Object, ByVal e As ValidationEventArgs)
            bh = False
            bi &= e.Message & Environment.NewLine
        End Sub
    End Class
End Namespace
