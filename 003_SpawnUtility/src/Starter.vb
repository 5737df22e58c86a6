Public Class Starter
    Dim lObjSettingsHandler As New SettingsParser
    Private Sub Starter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Read the settings file to see if we need to show the launch page. If we do, show the 
        ' YBLauncher form, else start PowerPoint and terminate 
        ' this app. 
        Dim status As Boolean = False
        Try

            If lObjSettingsHandler.ShowLaunchPage() Then
                Dim oYB As New YBLauncher
                oYB.Show()
                ' Hiding, not closing, keeps the main form alive, so the process runs until the
                ' notice form exits the application.
                Me.Hide()
            Else
                SpawnUtility.utils.StartPowerPointApplication()
                ' Exit once the form has loaded: exiting inside Load disposes the form that is about
                ' to be shown.
                Me.BeginInvoke(New MethodInvoker(AddressOf Application.Exit))
            End If
        Catch ex As Exception
            Application.Exit()
        End Try
    End Sub

End Class
