Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace My
Partial Friend Class MyApplication

    ''' <summary>
    ''' Sets the culture, loads configuration if needed and checks the database. When arguments are
    ''' given, it logs a user in and can run one menu option and then exit.
    ''' </summary>
    Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
        Try

            ' es-MX applies to the startup thread and affects how dates and numbers are formatted
            ' there.
            Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("es-MX")

            ' Configuration is read only when it is missing or its system connection string is
            ' blank, so existing settings are kept.
            If [GLOBAL].CONFIG Is Nothing OrElse [GLOBAL].CONFIG.SystemConnectionString.Trim = "" Then
                [GLOBAL].CONFIG = New CLS_Config99("Lorvavex")
                With [GLOBAL].CONFIG
                    .Read()
                    .CONN_STRING_SIST = .EstuderConnectionString
                    .CONN_STRING_PASS = .PassConnectionString
                    .CONN_STRING_BOOK = .SystemConnectionString
                    .CLAVE_SISTEMA = My.Resources.SystemName
                End With
            End If

            ' End stops the whole process at once when the system database cannot be reached.
            If Not SqlHelper.VerifyDatabaseConnection([GLOBAL].CONFIG.SystemConnectionString) Then
                MessageBox.Show("No hay conexión a la base de datos, o verificar lorvavex.sys", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End
                Return
            End If

            If [GLOBAL].gUsuario Is Nothing OrElse [GLOBAL].gUsuario.Login.Trim = "" Then

                ' Items 0 and 1 go to ExistUsuario_, and item 0 alone is used to load the user. A
                ' single argument takes the Else path and ends the app.
                If e.CommandLine.Count > 0 Then

                    If e.CommandLine.Count > 1 AndAlso CLS_USUARIO.ExistUsuario_(e.CommandLine.Item(0), e.CommandLine.Item(1)) Then
                        [GLOBAL].gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(e.CommandLine.Item(0))
                    Else
                        MessageBox.Show("No existe el usuario", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End
                    End If

                    ' Item 2 is the option key, and items 3 onward are added to ParameterList in
                    ' order. For example, "u p FIEL x" runs FIEL with ParameterList ["x"], and End
                    ' exits once the dialog closes. Without a third argument, normal startup
                    ' continues.
                    If e.CommandLine.Count > 2 Then
                        Dim OptionKeys As String = e.CommandLine.Item(2)
                        Dim _OptionSelected As New DownloadFIEL.Classes.CLS_MenuOption(OptionKeys)
                        If e.CommandLine.Count > 3 Then
                            For _index = 3 To e.CommandLine.Count - 1
                                _OptionSelected.ParameterList.Add(e.CommandLine.Item(_index))
                            Next
                        End If
                        _OptionSelected.PerformOption()
                        End
                    End If
                End If
            End If

        Catch ex As Exception
            ' Shows the name of the failing method with the message, then cancels startup.
            MessageBox.Show(String.Format("{0} ::: {1}", ex.TargetSite.Name, ex.Message))
            e.Cancel = True
        End Try
    End Sub

End Class
End Namespace
