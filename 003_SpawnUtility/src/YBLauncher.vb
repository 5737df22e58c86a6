Public Class YBLauncher
    Dim lObjSettingsParser As New SettingsParser
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            If chkSettings.Checked = True Then
                ' Storing false makes the next run skip this notice and start PowerPoint directly.
                lObjSettingsParser.UpdateSettingsXml("spawnPowerPntMsg", "false")
            End If
            SpawnUtility.utils.StartPowerPointApplication()
            Application.Exit()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub YBLauncher_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The hidden Starter form is the main form, so closing only this form would leave the
        ' process running. Application.Exit closes this form again, which needs no second exit.
        If e.CloseReason <> CloseReason.ApplicationExitCall Then Application.Exit()
    End Sub

    Private Sub YBLauncher_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub lblMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMessage.Click

    End Sub
End Class
