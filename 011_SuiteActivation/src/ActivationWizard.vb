' Runs a Windows Forms activation wizard. Page navigation is delegated to an
' ActivationWizardHandler created on load: Next, Back and Enter in the serial key box all call the
' handler and then read back whether each button should be enabled. The Exit button, the Escape
' key and closing the window all ask for confirmation unless the handler reports the finish frame.
' A confirmed exit from the serial key frame deletes the "ActivationRequest" file entry. The
' lbExitButton flag passes a confirmed exit from the Exit handler to the Closing handler so the
' user is not asked twice, and the pack list handlers keep the core or mini pack item checked.
Imports CAPICOM
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic
Imports GardaTia.Resources
Imports System.Resources

Public Class ActivationWizard
    Inherits System.Windows.Forms.Form

#Region "Constants"

    ''' <summary>
    ''' Prefixed to the method name in every logged exception so log entries show which handler
    ''' failed.
    ''' </summary>
    Private Const CLASSNAME As String = "ActivationWizard"
    ''' <summary>
    ''' Topic name opened both by F1 and by the Help button.
    ''' </summary>
    Private Const HELP_PAGE As String = "Activation.htm"

#End Region

#Region "Objects and variables"
    Private _Utils As Utils
    ''' <summary>
    ''' Stays Nothing until Load runs; the Closing handler tests for this and skips its confirmation
    ''' prompt when the form closes before loading.
    ''' </summary>
    Private gFormController As ActivationWizardHandler
    ''' <summary>
    ''' True once exit has been confirmed or the finish frame was reached; the Closing handler reads
    ''' it to decide whether to prompt again.
    ''' </summary>
    Private lbExitButton As Boolean

#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "Procedures"

    ''' <summary>
    ''' Order matters here: the handler must exist before selecting item 0, because that selection
    ''' raises SelectedIndexChanged and later navigation relies on gFormController.
    ''' </summary>
    Private Sub ActivationWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The new instance should be created here only
        gFormController = New ActivationWizardHandler(Me)

        ' Adding key down event handler
        AddHandler KeyDown, AddressOf ActivationWizard_KeyDown

        ' Setting SelectedIndex to 0 on an empty list would throw, so the first item is selected
        ' only when there is one.
        If clbPackList.Items.Count <> 0 Then
            clbPackList.SelectedIndex = 0
        End If

        ' The help file is found under the Belrivo path, then the application name, then a Help
        ' folder. SetHelpFileNamespace can replace this path later.
        hlpEditor.HelpNamespace = Utils.GetBelrivoPath() + ResourceHandler.ApplicationName + "\Help\" _
                             + GardaTia.Resources.ResourceHandler.GetString("Help_File")

    End Sub

    Private Sub btnNext2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext2.Click
        ' The handler owns the frame position and the bounds; the form only mirrors its answers
        ' onto the two buttons after each move.
        gFormController.NavigateToNextFrame()
        btnNext2.Enabled = gFormController.IsNextButtonEnabled()
        btnBack2.Enabled = gFormController.IsPreviousButtonEnabled()
    End Sub

    Private Sub btnBack2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack2.Click
        ' Same refresh pattern as Next, so the first frame disables Back and the last disables
        ' Next according to the handler.
        gFormController.NavigateToPreviousFrame()
        btnNext2.Enabled = gFormController.IsNextButtonEnabled()
        btnBack2.Enabled = gFormController.IsPreviousButtonEnabled()
    End Sub

    Private Sub btnExit2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit2.Click
        Dim nMessageBoxResult As Integer
        Dim objFileManager As FileManager
        Try

            ' Cleared first so that, if the user declines below, a later window close still runs
            ' its own confirmation prompt.
            lbExitButton = False
            ' Check current frame. If current frame is finish page set exitbutton to true, and 
            ' exit the wizard
            If gFormController.CurrentFrame = ActivationWizardHandler.Frame.Finish Then
                ' This flag is set to inform that Activation has been completed.
                lbExitButton = True
                ' Close raises ActivationWizard_Closing, which does nothing more because
                ' lbExitButton is already True.
                Me.Close()
            Else
                nMessageBoxResult = MsgBox(Utils.GetString("NO_ACTIVATION_COMPLETED") _
                                           , MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Utils.GetString(1026))
                ' If Yes option is clicked
                If nMessageBoxResult = MsgBoxResult.Yes Then

                    ' The request entry is removed only when leaving from the serial key frame;
                    ' from any other frame the exit leaves it alone.
                    If gFormController.CurrentFrame = ActivationWizardHandler.Frame.SerialKey Then
                        objFileManager = New FileManager
                        objFileManager.DeleteFileEntry("ActivationRequest")
                    End If
                    ' Set this flag to inform to close code that this is exit button operation
                    lbExitButton = True
                    Me.Close()
                Else
                    ' Abort current button operation
                    Me.DialogResult = DialogResult.None
                End If
            End If

        Catch exp As System.Exception
            ' Failures are logged without a message box and are not rethrown, so the wizard stays
            ' usable.
            Utils.LogException(CLASSNAME + ".btnExit2_Click, " + exp.Source, exp.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Load assigns HelpNamespace itself, so a path set here before the form loads is overwritten;
    ''' call it afterwards.
    ''' </summary>
    Public Sub SetHelpFileNamespace(ByVal filename As String)
        hlpEditor.HelpNamespace = filename
    End Sub

    Private Sub linkActivate_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkActivate.LinkClicked
        Try
            ' The target address comes from resources and is opened with the shell's default
            ' handler.
            System.Diagnostics.Process.Start(ResourceHandler.GetString("Activate_URL"))
        Catch exp As System.Exception
            Utils.LogException(CLASSNAME + ".linkActivate_LinkClicked, " + exp.Source, exp.Message, False)
        End Try

    End Sub
    Private Sub linkSupport_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start("mailto:" + ResourceHandler.GetString("Support_Link"))
        Catch exp As System.Exception
            Utils.LogException(CLASSNAME + ".linkSupport_LinkClicked, " + exp.Source, exp.Message, False)
        End Try

    End Sub
    Private Sub linksamples_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start("http://www.softwarevendor.example/Demo%20Courses/Interactivity%20Builder%20Sample%20Course/Content/All.htm")
        Catch exp As System.Exception

        End Try
    End Sub
    Private Sub linkWebinar_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start("http://softwarevendor.example/Webinar/webinar_registration.htm")
        Catch exp As System.Exception

        End Try
    End Sub
    Private Sub linkNewsLetter_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            System.Diagnostics.Process.Start("http://softwarevendor.example/News%20And%20Events/news.htm")
        Catch exp As System.Exception

        End Try
    End Sub
    ''' <summary>
    ''' F1 opens the same help topic as the Help button; Escape is routed through the Exit handler
    ''' so it gets the same confirmation and cleanup.
    ''' </summary>
    Private Sub ActivationWizard_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = Keys.F1 Then
            hlpEditor.SetShowHelp(Me, True)
            hlpEditor.SetHelpKeyword(Me, HELP_PAGE)
            System.Windows.Forms.Help.ShowHelp(Me, hlpEditor.HelpNamespace, HelpNavigator.Topic, HELP_PAGE)
        End If
        If e.KeyCode = Keys.Escape Then
            ' The KeyEventArgs is passed on as plain EventArgs, which btnExit2_Click accepts.
            btnExit2_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Prefixing "mailto:" makes the shell open the default mail client addressed to the support
    ''' address from resources; errors are ignored.
    ''' </summary>
    Private Sub linkSupport_LinkClicked_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkSupport.LinkClicked
        Try
            System.Diagnostics.Process.Start("mailto:" + ResourceHandler.GetString("Support_Link"))
        Catch exp As System.Exception
        End Try
    End Sub

    Private Sub btnViewLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnViewLog.Click

        Try

            Dim FilePath As String
            ' For example, with CommonApplicationData at C:\ProgramData and an application name of
            ' App, this gives C:\ProgramData\App\License_ViewLog.txt, which Process.Start opens in
            ' the program associated with .txt files.
            FilePath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\" + Utils.GetStringForBrilanix("ApplicationName") + "\License_ViewLog.txt"
            System.Diagnostics.Process.Start(FilePath)

        Catch exp As System.Exception
            Utils.LogException(CLASSNAME + ".btnViewLog_Click, " + exp.Source, exp.Message, False)
        End Try
    End Sub

    Private Sub txtSerialkey_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSerialkey.KeyUp
        ' Enter in the serial key box behaves exactly like clicking Next, including the button
        ' refresh.
        If (e.KeyValue = Keys.Enter) Then
            gFormController.NavigateToNextFrame()
            btnNext2.Enabled = gFormController.IsNextButtonEnabled()
            btnBack2.Enabled = gFormController.IsPreviousButtonEnabled()
        End If
    End Sub

    ''' <summary>
    ''' Runs for every close, including the Me.Close calls made by the Exit handler. It prompts only
    ''' when gFormController exists, lbExitButton is False and the frame is not Finish.
    ''' </summary>
    Private Sub ActivationWizard_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim nMessageBoxResult As Integer
        Dim objFileManager As FileManager
        Try
            ' Initialized only when main window is created. 
            If Not gFormController Is Nothing Then
                ' This flag is set when Exit button is clicked.
                If lbExitButton = False Then
                    ' If it is finish page, code should not prompt for exit confirmation.
                    If gFormController.CurrentFrame = ActivationWizardHandler.Frame.Finish Then
                        ' Reaching the finish frame means activation is complete, so the window
                        ' closes without a prompt.
                        lbExitButton = True
                        Me.Close()
                    Else
                        ' Uses a different message key from the Exit button, though the Yes/No
                        ' handling is the same.
                        nMessageBoxResult = MsgBox(Utils.GetString("NO_PACK_ACTIVATED") _
                            , MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Utils.GetString(1026))

                        If nMessageBoxResult = MsgBoxResult.Yes Then
                            If gFormController.CurrentFrame = ActivationWizardHandler.Frame.SerialKey Then
                                ' Requirement from QA.
                                ' If mode of activation selected is offline, this file contains request key
                                ' generated by user. If user decides not to complete activation, this file
                                ' shouldn't be kept.
                                objFileManager = New FileManager
                                ' In offline mode this entry holds the request key the user
                                ' generated, so it is dropped when activation is abandoned.
                                objFileManager.DeleteFileEntry("ActivationRequest")
                            End If

                            lbExitButton = True
                            Me.Close()
                        Else
                            ' Abort close operation
                            Me.DialogResult = DialogResult.None
                            ' Setting Cancel keeps the window open after the user answers No.
                            e.Cancel = True
                        End If
                    End If
                End If
            End If
        Catch exp As System.Exception
            Utils.LogException(CLASSNAME + ".ActivationWizard_Closing, " + exp.Source, exp.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The compare is binary and therefore case-sensitive. Selecting an unchecked core pack item
    ''' checks it, and selecting one that is already checked enables Next.
    ''' </summary>
    Private Sub clbPackList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles clbPackList.SelectedIndexChanged
        ' if the item selected is core pack then disable next button
        ' Will enable the button after clbPackList_SelectedValueChanged event.
        Dim sItem As String
        sItem = CStr(clbPackList.Items(clbPackList.SelectedIndex))
        If StrComp(sItem, Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name"), CompareMethod.Binary) = 0 Then
            If clbPackList.GetItemChecked(clbPackList.SelectedIndex) = False Then
                clbPackList.SetItemChecked(clbPackList.SelectedIndex, True)
            Else
                btnNext2.Enabled = True
            End If
        End If
    End Sub

#End Region

#Region "Help"

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            hlpEditor.SetShowHelp(Me, True)
            hlpEditor.SetHelpKeyword(Me, HELP_PAGE)
            System.Windows.Forms.Help.ShowHelp(Me, hlpEditor.HelpNamespace, HelpNavigator.Topic, HELP_PAGE)
        Catch exp As System.Exception
            Utils.LogException(CLASSNAME + ".btnHelp_Click, " + exp.Source, exp.Message, False)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' When the list loses focus, the core or mini pack item is re-checked with a notice if the
    ''' user unchecked it; otherwise Next is enabled.
    ''' </summary>
    Private Sub clbPackList_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles clbPackList.LostFocus

        Dim nCorePackIndex As Integer = 0
        Dim bIsMiniPack As Boolean
        Dim messageString As String

        ' With items {"A", core name, "B"}, this returns 1 and bIsMiniPack stays False, so item 1
        ' is compared with the core name and matches.
        nCorePackIndex = Me.GetCorePackIndex(bIsMiniPack)

        If bIsMiniPack = True Then
            messageString = Utils.GetStringForBrilanix("Software_Mini_Pack_Name")
        Else
            messageString = Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name")
        End If

        ' If Item is selected change to unselect then select it back. An empty list has no item 0.
        If clbPackList.Items.Count <> 0 AndAlso StrComp(CStr(clbPackList.Items(nCorePackIndex)), _
                   messageString, _
                   CompareMethod.Binary) = 0 Then
            ' Unchecking the required pack is undone immediately, after a message naming that
            ' pack.
            If clbPackList.GetItemChecked(nCorePackIndex) = False Then
                MsgBox(" You need to select " + messageString + " for Activation.", MsgBoxStyle.Information, ResourceHandler.ApplicationName)
                clbPackList.SetItemChecked(nCorePackIndex, True)
            Else
                btnNext2.Enabled = True
            End If
        End If

    End Sub

#Region "Functions and Procedures"
    ''' <summary>
    ''' Get the Core Pack's index in the CheckedListBox. 
    ''' </summary>
    ''' <param name="prmIsMiniPack">Whether the name contained was a Mini Pack instead of a Course Pack.</param>
    ''' <returns>Course or Mini Pack's index. </returns>
    ''' <remarks></remarks>
    Private Function GetCorePackIndex(Optional ByRef prmIsMiniPack As Boolean = False) As Integer

        ' Returns the first item matching either the core pack name or the mini pack name,
        ' whichever comes first in the list. It returns 0 when neither is present, and callers
        ' must then compare item 0 themselves. prmIsMiniPack is only ever set to True, so a
        ' caller's prior True value survives.
        Dim nIndex As Integer
        Dim nCorePackIndex As Integer = 0

        ' Any exception is swallowed, and the index found so far (0 if none) is returned.
        Try
            ' Check whether its first index
            For nIndex = 0 To (clbPackList.Items.Count - 1)

                ' Each item is tested against the core name before the mini name, so an item equal
                ' to both counts as the core pack.
                If (clbPackList.Items.Item(nIndex)) = Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name") Then
                    nCorePackIndex = nIndex
                    Exit For
                ElseIf (clbPackList.Items.Item(nIndex)) = Utils.GetStringForBrilanix("Software_Mini_Pack_Name") Then
                    ' This flag tells clbPackList_LostFocus which display name to compare against
                    ' and to show in its message.
                    prmIsMiniPack = True
                    nCorePackIndex = nIndex
                    Exit For
                End If

            Next
        Catch ex As Exception
        End Try

        Return nCorePackIndex

    End Function

#End Region

End Class
