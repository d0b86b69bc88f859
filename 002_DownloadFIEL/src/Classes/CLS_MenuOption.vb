Imports LORVAVEX.PROCNASA.DataModel
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA
Namespace Classes
Public Class CLS_MenuOption
    Inherits LORVAVEX.MINETRA.WinForms.Common.BaseMenuOptions

    Public Sub New(ByVal MenuOptionKeys As String)
        MyBase.New(MenuOptionKeys)
    End Sub
    ''' <summary>
    ''' Only the key "FIEL" does anything, matched after trimming and upper-casing, so " fiel " also
    ''' opens DownloadKeys; other keys are ignored. ShowDialog blocks until the dialog closes.
    ''' </summary>
    Public Overrides Sub PerformOption()

        Select Case OptionKeys.Trim.ToUpper
            Case "FIEL"
                Dim _FIEL As New DownloadKeys

                _FIEL.ShowDialog()

        End Select

    End Sub
End Class
End Namespace
