' A Windows Forms wizard for license deactivation that hands frame navigation to a
' DeactivationWizardHandler created on Load. After each Next, Back or Enter move, the form asks
' the handler whether the Next and Back buttons should be enabled. The Exit button, the Escape key
' and closing the window all ask the user to confirm unless the current frame is Finish.
' Confirming while on the SerialKey frame also deletes the "DeactivationRequest" file entry. The
' lbExitButton flag, shared by the exit handler and Closing, stops the user from being asked
' twice.
Option Strict On
Option Explicit On 

Public Class DeactivationWizard

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub DeactivationWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The controller must exist before any button handler runs, since every handler and the
        ' Closing check read its CurrentFrame or button states.
        gFormController = New DeactivationWizardHandler(Me)
        AddHandler Me.KeyDown, AddressOf DeactivationWizard_KeyDown
        ' Preselect the first pack only when the list has items; setting SelectedIndex to 0 on an
        ' empty list would throw.
        If clbPackList.Items.Count <> 0 Then
            Me.clbPackList.SelectedIndex = 0
        End If
        ' The help file path is the base path, then the application name, then "\Help\", then the
        ' file name from resources; SetHelpFileNamespace can replace it later.
        Me.hlpEditor.HelpNamespace = GetBelrivoPath() & GardaTia.Resources.ResourceHandler.ApplicationName & "\Help\" & GardaTia.Resources.ResourceHandler.GetString("Help_File")
    End Sub

#Region " variables and constants "
    Private Const CLASSNAME As String = "DeactivationWizard"
    Private Const HELP_PAGE As String = "Deactivation.htm"
    Private gFormController As DeactivationWizardHandler
    ''' <summary>
    ''' True once an exit path has already finished or been confirmed, so the Closing handler lets
    ''' the close through without prompting again.
    ''' </summary>
    Private lbExitButton As Boolean

#End Region

#Region " button handlers "

    Private Sub btnNext2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext2.Click
        ' The new frame decides which buttons apply, so both enabled states are read back from the
        ' controller after every move.
        Me.gFormController.NavigateToNextFrame()
        Me.btnNext2.Enabled = Me.gFormController.IsNextButtonEnabled()
        Me.btnBack2.Enabled = Me.gFormController.IsPreviousButtonEnabled()
    End Sub

    Private Sub btnBack2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack2.Click
        Me.gFormController.NavigateToPreviousFrame()
        Me.btnNext2.Enabled = Me.gFormController.IsNextButtonEnabled()
        Me.btnBack2.Enabled = Me.gFormController.IsPreviousButtonEnabled()
    End Sub


    Private Sub btnExit2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit2.Click
        Try
            ' Reset on each click so an earlier value cannot skip the Closing prompt.
            Me.lbExitButton = False 'clicking the Exit Button

            ' On the Finish frame deactivation is complete, so the form closes with no question.
            If Me.gFormController.CurrentFrame = DeactivationWizardHandler.Frame.Finish Then
                Me.lbExitButton = True
                Me.Close()
            ElseIf MsgBox(GetString("NO_DEACTIVATION_COMPLETED"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, GetString(CStr(1026))) = MsgBoxResult.Yes Then
                ' Leaving from the SerialKey frame with Yes removes the "DeactivationRequest"
                ' entry as the wizard is abandoned.
                If Me.gFormController.CurrentFrame = DeactivationWizardHandler.Frame.SerialKey Then
                    Dim lofileManageSer As New FileManager

                    lofileManageSer.DeleteFileEntry("DeactivationRequest")

                End If
                ' Set before Close because Close raises Closing, which reads this flag and would
                ' otherwise ask again.
                Me.lbExitButton = True
                Me.Close()
            Else
                ' Answering No sets DialogResult to None so a modal form stays open.
                Me.DialogResult = System.Windows.Forms.DialogResult.None
            End If
        Catch ex As Exception
            LogException("DeactivationWizard.btnExit2_Click, " & ex.Source, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the page through the shell in the default browser; a failure to launch is logged.
    ''' </summary>
    Private Sub linkActivate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start("http://www.vendor.example/ProductLicense/Deactivate.aspx")
        Catch ex As Exception
            LogException("DeactivationWizard.btnExit2_Click, " & ex.Source, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Launch failures here and in the next two link handlers are ignored without logging.
    ''' </summary>
    Private Sub linksamples_LinkClicked_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start("http://www.vendor.example/Demo%20Courses/Interactivity%20Builder%20Sample%20Course/Content/All.htm")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub linkNewsLetter_LinkClicked_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start("http://vendor.example/News%20And%20Events/news.htm")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub linkWebinar_LinkClicked_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start("http://vendor.example/Webinar/webinar_registration.htm")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub linkSupport_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkSupport.LinkClicked
        Try
            ' Builds a mailto link from the support address in resources, so the default mail
            ' client opens.
            System.Diagnostics.Process.Start("mailto:" & GardaTia.Resources.ResourceHandler.GetString("Support_Link"))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the help path that Load built.
    ''' </summary>
    Public Sub SetHelpFileNamespace(ByVal filename As String)
        Me.hlpEditor.HelpNamespace = filename
    End Sub

    Private Sub DeactivationWizard_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' F1 shows the HELP_PAGE topic from the current help file, following the same steps as the
        ' Help button.
        If e.KeyValue = CInt(Keys.F1) Then
            Me.hlpEditor.SetShowHelp(Me, True)
            Me.hlpEditor.SetHelpKeyword(Me, HELP_PAGE)
            Help.ShowHelp(Me, Me.hlpEditor.HelpNamespace, HelpNavigator.Topic, HELP_PAGE)
        End If
        ' Escape takes the same confirm-and-close path as the Exit button.
        If e.KeyCode = System.Windows.Forms.Keys.Escape Then
            btnExit2_Click(sender, e)
        End If

    End Sub

    Private Sub btnViewLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLog.Click
        Try
            ' Opens License_ViewLog.txt from the shared application data folder with whatever
            ' program is linked to .txt files.
            System.Diagnostics.Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & GetStringForBrilanix("ApplicationName") & "\License_ViewLog.txt")
        Catch ex As Exception
            LogException("DeactivationWizard.btnViewLog_Click, " & ex.Source, ex.Message, False)
        End Try
    End Sub

    Private Sub txtSerialkey_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSerialkey.KeyUp
        ' Asc(vbCr) is 13, the same value as Keys.Enter, so pressing Enter in the serial key box
        ' works like Next.
        If e.KeyValue = Microsoft.VisualBasic.Asc(vbCr) Then
            Me.gFormController.NavigateToNextFrame()
            Me.btnNext2.Enabled = Me.gFormController.IsNextButtonEnabled()
            Me.btnBack2.Enabled = Me.gFormController.IsPreviousButtonEnabled()
        End If

    End Sub

#End Region

    Private Sub DeactivationWizard_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' The controller is Nothing if the form closes before Load has run, and then no prompt
            ' is shown.
            If Not Me.gFormController Is Nothing Then
                ' Skipped when an exit path already set the flag, which prevents a second prompt.
                If Not Me.lbExitButton Then
                    If Me.gFormController.CurrentFrame = DeactivationWizardHandler.Frame.Finish Then
                        Me.lbExitButton = True
                        Me.Close()
                    ElseIf MsgBox(GetString("NO_PACK_DEACTIVATED"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, GetString(CStr(1026))) = MsgBoxResult.Yes Then
                        If Me.gFormController.CurrentFrame = DeactivationWizardHandler.Frame.SerialKey Then
                            Dim lofileManageSer As New FileManager

                            lofileManageSer.DeleteFileEntry("DeactivationRequest")

                        End If
                        Me.lbExitButton = True
                        Me.Close()
                    Else
                        Me.DialogResult = System.Windows.Forms.DialogResult.None
                        ' Cancelling the event keeps the form open after the user answers No.
                        e.Cancel = True
                    End If
                End If
            End If
        Catch ex As Exception
            LogException("DeactivationWizard.DeactivationWizard_Closing, " & ex.Source, ex.Message, False)
        End Try
    End Sub

    Private Sub linkActivate_LinkClicked_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkDeactivate.LinkClicked
        Try
            ' The deactivation address comes from resources, so it can change without editing this
            ' code.
            System.Diagnostics.Process.Start(GardaTia.Resources.ResourceHandler.GetString("Deactivate_URL"))
        Catch ex As Exception
            LogException("DeactivationWizard.linkActivate_LinkClicked, " & ex.Source, ex.Message, False)
        End Try
    End Sub


    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            ' Shows the same help topic as F1, and any error is logged instead of raised.
            Me.hlpEditor.SetShowHelp(Me, True)
            Me.hlpEditor.SetHelpKeyword(Me, HELP_PAGE)
            Help.ShowHelp(Me, Me.hlpEditor.HelpNamespace, HelpNavigator.Topic, HELP_PAGE)
        Catch ex As Exception
            LogException("DeactivationWizard.btnHelp_Click, " & ex.Source, ex.Message, False)
        End Try
    End Sub
End Class
