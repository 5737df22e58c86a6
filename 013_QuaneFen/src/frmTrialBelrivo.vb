' Shows the trial dialog, which tells the user how much of the trial is left or that it has ended,
' and lets them continue, activate, deactivate or open a purchase page. On load, the wording and
' the choice between the Continue and Close images come from module-level trial state
' (mgMainInvokeType, mglngRemainingDays, mglngRemainingCount), and the address panel is filled
' from Company.dat or from a built-in block. Every exit runs through CmdContinue_Click, which sets
' Tag to "OK" or "CANCEL" by the same day and count rules; the Closing and Closed handlers then
' turn Tag into mgbFormClosed and related global flags. Activation and deactivation hide the form
' and run a wizard modally, then re-read pack state and either reload and reshow the form or close
' it. Each pic* image pair acts as a hover button: the plain image swaps with its "Up" image on
' mouse move and swaps back on leave, and a click on the "Up" image forwards to the matching
' command handler.
Imports SuiteActivation
Imports System.IO
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32.Registry
Imports System.ComponentModel
Imports GardaTia.Resources

''' <summary>
''' Keeps a shared default instance, so callers can reach the form through DefInstance in the VB6
''' style instead of holding their own reference.
''' </summary>
Public Class frmTrialBelrivo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Joined with each method's PROCNAME to build the location string passed to LogException.
    ''' </summary>
    Private Const CLASSNAME As String = "frmTrialBelrivo.vb"

    ''' <summary>
    ''' m_vb6FormDefInstance caches the default form, and m_InitializingDefInstance is True only
    ''' while the DefInstance getter is constructing one, which tells the constructor to register
    ''' itself.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As frmTrialBelrivo
    Private Shared m_InitializingDefInstance As Boolean

    Private pathSuitAct As String
    ''' <summary>
    ''' Set by cmdActivate_Click to whether a core or essential pack is active once the activation
    ''' wizard returns.
    ''' </summary>
    Private mbActivated As Boolean = False
    ''' <summary>
    ''' Backing fields for CompAddr, BuyUrl and NewsLetterUrl. Load clears them when GetAddrUrl
    ''' returns False; an empty CompAddr selects the built-in address text, and an empty BuyUrl
    ''' selects the resource buy URL.
    ''' </summary>
    Dim msAddr, msUrl, msNewsLetterUrl As String

    Public Sub New()
        MyBase.New()
        ' Only the first eligible instance becomes the default; any later construction leaves the
        ' cached instance unchanged.
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                ' If the entry-point lookup throws, the exception is swallowed and this instance
                ' is simply not registered as the default.
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' StrComp with CompareMethod.Text compares without regard to case. The pack name is looked
        ' up only while the global is still empty, so later instances reuse the value already
        ' loaded.
        If StrComp(mgstrPackName, "", CompareMethod.Text) = 0 Then
            GetPackName()
        End If
    End Sub

    Public Shared Property DefInstance() As frmTrialBelrivo
        Get
            ' A disposed form cannot be shown again. When the cached form has been closed and
            ' disposed, for example by CmdContinue_Click, the getter builds a fresh one.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag is raised only around the constructor call, so the constructor stores
                ' the new object as the default without the entry-point check.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmTrialBelrivo()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmTrialBelrivo)
            ' Setting Nothing forces the next Get to create a new form.
            m_vb6FormDefInstance = Value
        End Set
    End Property

    Public Property CompAddr() As String
        Set(ByVal Value As String)
            msAddr = Value
        End Set
        Get
            Return msAddr
        End Get
    End Property

    Public Property BuyUrl() As String
        Set(ByVal Value As String)
            msUrl = Value
        End Set
        Get
            Return msUrl
        End Get
    End Property

    Public Property NewsLetterUrl() As String
        Set(ByVal Value As String)
            msNewsLetterUrl = Value
        End Set
        Get
            Return msNewsLetterUrl
        End Get
    End Property


    ''' <summary>
    ''' Also called directly by cmdActivate_Click and cmdDeactivate_Click after their wizards close,
    ''' so each run re-derives the button layout, captions and label visibility from the current
    ''' pack and trial state.
    ''' </summary>
    Private Sub frmTrialBelrivo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const PROCNAME As String = "frmTrialBelrivo_Load"

        Dim objFileMgr As New SuiteActivation.FileManager

        Try

            ' Starts with the plain buy image showing; picBuy_MouseMove brings the highlighted
            ' image up.
            Me.picBuyUp.Visible = False

            ' Runs before the trial text so button placement reflects the packs that are active
            ' now. It also hides picClose, which the expired branches below turn back on.
            Me.ChangeButtonsPosition()

            ' For an invalid installation, a combined message goes in LblEvalExpire, the Close
            ' image replaces Continue and the support link is shown. Exit Try then skips the
            ' trial-mode logic and the address block, so lblAddress keeps its current text.
            If Not IsValidInstallation() Then
                Me.Text = GetString(181)


                Me.LblEvalExpire.Text = GetString(308) & _
                     System.Environment.NewLine & _
                     System.Environment.NewLine & _
                     GetString(316) & _
                     System.Environment.NewLine & _
                     System.Environment.NewLine & _
                     GetString(317)

                Me.LblEvalExpire.Visible = True
                Me.LblText.Visible = False
                ' cmdActivate_Click later compares CmdContinue.Text with this same string to tell
                ' whether the form was in the expired or invalid layout.
                Me.CmdContinue.Text = GetString(130)
                Me.lnkSupport.Visible = True
                ' Tab index 0 gives the buy button initial focus when the trial can no longer
                ' continue.
                Me.CmdVisit.TabIndex = 0
                Me.picContinue.Visible = False
                Me.picClose.Visible = True

                Exit Try
            End If

            ' Reached only by valid installations; invalid ones left at Exit Try above.
            mgbCheckExpiry = True


            ' The data file path is appended straight onto mgstrActivityBuilderPath. If GetAddrUrl
            ' returns False, all three properties are cleared so the fallbacks below apply.
            If Not GetAddrUrl(mgstrActivityBuilderPath & "Images\Company.dat") Then
                CompAddr = ""
                BuyUrl = ""
                NewsLetterUrl = ""
            End If

            ' Only the three trial modes are handled. Any other value leaves the labels as the
            ' designer or an earlier Load left them.
            Select Case mgMainInvokeType

                Case TrialOptions.enumTrialAll

                    Dim objSuitact As SuiteActivation.FileManager = Nothing
                    objSuitact = New SuiteActivation.FileManager

                    ' In combined mode, an active essential pack shows only the header text and
                    ' skips the remaining-days logic.
                    If objSuitact.GetPackStatus(ResourceHandler.GetString("EssentialPackName")) Then

                        Me.Text = GetString(113)
                        Me.LblText.Text = GetString(182) & vbCrLf & vbCrLf

                        Exit Select

                    End If

                    ' A value of 0 days gets its own message. Otherwise the day count is inserted,
                    ' e.g. 5 days gives GetString(300) & " 5" followed by the two suffix strings.
                    If (mglngRemainingDays) >= 0 Then

                        Select Case mglngRemainingDays
                            Case 0
                                Me.Text = GetString(113)
                                Me.LblText.Text = GetString(182) & vbCrLf & vbCrLf & _
                                                  GetString(309)
                            Case Else
                                Me.Text = GetString(113)
                                Me.LblText.Text = GetString(182) & vbCrLf & vbCrLf & _
                                                  GetString(300) & " " & CStr(mglngRemainingDays) & GetString(184) & GetString(318)
                        End Select

                        ' LblText and LblEvalExpire overlap, so z-order and visibility are both
                        ' set to leave only LblText in view.
                        Me.LblEvalExpire.SendToBack()
                        Me.LblEvalExpire.Visible = False
                        Me.LblText.Visible = True
                        Me.LblText.BringToFront()
                        Me.CmdContinue.TabIndex = 0

                    ElseIf (mglngRemainingDays) < 0 Then

                        Me.Text = GetString(181)
                        Me.LblEvalExpire.Text = GetString(182) & vbCrLf & vbCrLf & _
                                                GetString(250)
                        Me.LblEvalExpire.Visible = True
                        Me.LblText.Visible = False
                        Me.CmdContinue.Text = GetString(130)
                        Me.lnkSupport.Visible = False
                        Me.CmdVisit.TabIndex = 0
                        Me.picContinue.Visible = False
                        Me.picClose.Visible = True

                    Else

                        Me.Text = GetString(181)
                        Me.LblEvalExpire.Text = GetString(182) & vbCrLf & vbCrLf & _
                                                GetString(250)
                        Me.LblEvalExpire.Visible = True
                        Me.LblText.Visible = False

                        Me.CmdContinue.Text = GetString(130)

                        Me.lnkSupport.Visible = False

                        Me.CmdVisit.TabIndex = 0

                        Me.picContinue.Visible = False
                        Me.picClose.Visible = True

                    End If

                ' Count mode allows continuing only while mglngRemainingCount is above zero. At
                ' zero or below, the expired text quotes the total mglngInteractivitiesAllowed
                ' instead of the remaining count.
                Case TrialOptions.enumTrialCount

                    If mglngRemainingCount > 0 Then
                        Me.Text = GetString(113)
                        Me.LblText.Text = GetString(182) & vbCrLf & vbCrLf & _
                                          GetString(185) & CStr(mglngRemainingCount) & GetString(186) & _
                                          vbCrLf & vbCrLf & vbCrLf & _
                                          GetString(188)
                        Me.LblEvalExpire.Visible = False
                        Me.LblText.Visible = True
                        Me.CmdContinue.TabIndex = 0
                    Else
                        Me.Text = GetString(181)
                        Me.LblEvalExpire.Text = GetString(182) & vbCrLf & vbCrLf & _
                                  GetString(190) & CStr(mglngInteractivitiesAllowed) & GetString(191) & vbCrLf & vbCrLf & _
                                  GetString(188)
                        Me.LblEvalExpire.Visible = True
                        Me.LblText.Visible = False
                        Me.CmdContinue.Text = GetString(130)
                        Me.lnkSupport.Visible = False
                        Me.CmdVisit.TabIndex = 0
                        Me.picContinue.Visible = False
                        Me.picClose.Visible = True
                    End If

                ' Days mode also prints 20 minus mglngRemainingCount, e.g. a remaining count of 15
                ' shows 5.
                Case TrialOptions.enumTrialDays

                    If (mglngRemainingDays) >= 0 Then

                        If (mglngRemainingDays) = 0 Then

                            Me.Text = GetString(113)
                            Me.LblText.Text = GetString(182) & vbCrLf & vbCrLf & _
                                                          GetString(309) & _
                                                          GetString(310) & CStr(20 - mglngRemainingCount) & GetString(305)
                        Else
                            Me.Text = GetString(113)
                            Me.LblText.Text = GetString(182) & vbCrLf & vbCrLf & _
                                                      GetString(300) & " " & CStr(mglngRemainingDays) & GetString(184) & GetString(301) & CStr(20 - mglngRemainingCount) & GetString(305)
                        End If

                        Me.LblEvalExpire.Visible = False
                        Me.LblText.Visible = True
                        Me.CmdContinue.TabIndex = 0

                    Else

                        Me.Text = GetString(181)
                        Me.LblEvalExpire.Text = GetString(182) & vbCrLf & vbCrLf & _
                                                GetString(250)

                        Me.LblEvalExpire.Visible = True
                        Me.LblText.Visible = False
                        Me.CmdContinue.Text = GetString(130)
                        Me.lnkSupport.Visible = False
                        Me.CmdVisit.TabIndex = 0
                        Me.picContinue.Visible = False
                        Me.picClose.Visible = True
                    End If

            End Select

            ' With no stored address, a fixed multi-line block is shown. Otherwise each "$%$"
            ' token in the stored text becomes a line break, e.g. "A$%$B" shows as two lines.
            If StrComp(CompAddr, "", CompareMethod.Text) = 0 Then

                Me.lblAddress.Text = _
                "Sample Vendor Inc." & vbCrLf & _
                "POBox 1000" & vbCrLf & _
                "Springfield, ST 00000" & vbCrLf & _
                "Sales: (555) 010-0100" & vbCrLf & _
                "Fax:    (555) 010-0199" & vbCrLf & _
                "Support: support@vendor.example" & vbCrLf & _
                "Web: http://www.vendor.example"

            Else

                Dim str As String
                str = CompAddr
                str = Replace(Trim(str), "$%$", vbCrLf)
                Me.lblAddress.Text = Trim(str)

            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the form shows with whatever state was set
            ' before the failure.
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Tag is normally set by CmdContinue_Click just before Close. "CANCEL" creates or overwrites
    ''' Cancel.txt in the current working directory, "OK" clears mgbFormClosed, and an untagged
    ''' close sets it.
    ''' </summary>
    Private Sub frmTrialBelrivo_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Const PROCNAME As String = "frmTrialBelrivo_Closing"

        Try
            If Me.Tag = "CANCEL" Then
                File.CreateText(Environment.CurrentDirectory & "\Cancel.txt")
            ElseIf Me.Tag = "OK" Then
                mgbFormClosed = False
            ElseIf Me.Tag = Nothing Then
                mgbFormClosed = True
            End If
        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Marks the core pack as not activated and the evaluation as expired before anything else.
    ''' CmdContinue_Click then rewrites Tag for each of the three trial modes, so the checks below
    ''' see that result rather than any earlier tag.
    ''' </summary>
    Private Sub frmTrialBelrivo_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Const PROCNAME As String = "frmTrialBelrivo_Closed"

        Try

            mgbIsCorePackActivated = False
            mgbIsEvalutionPeriodExpired = True

            CmdContinue_Click(sender, e)

            ' CStr of an unset Tag yields an empty string, which is why the last check treats an
            ' untagged close like a cancel.
            If StrComp(CStr(Me.Tag), "CANCEL", CompareMethod.Text) = 0 Then

                mgbFormClosed = True
                Exit Try
            End If

            If StrComp(CStr(Me.Tag), "OK", CompareMethod.Text) = 0 Then

                mgbFormClosed = False
                Exit Try
            End If

            If StrComp(CStr(Me.Tag), "", CompareMethod.Text) = 0 Then

                mgbFormClosed = True
                Exit Try
            End If

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Shared exit path for the Continue button, the Close and Continue images, Closed and
    ''' activation. "OK" is chosen while the trial is still usable and "CANCEL" otherwise. Close
    ''' raises Closing and Closed, and Dispose afterwards makes DefInstance build a new form next
    ''' time.
    ''' </summary>
    Private Sub CmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdContinue.Click
        Const PROCNAME As String = "CmdContinue_Click"
        Try

            Select Case mgMainInvokeType

                Case TrialOptions.enumTrialAll
                    ' Combined mode needs both conditions; e.g. 3 days left with a count of 0
                    ' still gives CANCEL.
                    If mglngRemainingDays >= 0 And mglngRemainingCount > 0 Then

                        Me.Tag = "OK"
                        Me.Close()
                        Me.Dispose()
                        ' mgbTrialVersion is set only on the OK path, after the form is already
                        ' disposed.
                        mgbTrialVersion = True
                    Else
                        Me.Tag = "CANCEL"
                        Me.Close()
                        Me.Dispose()
                    End If

                Case TrialOptions.enumTrialCount
                    If mglngRemainingCount > 0 Then

                        Me.Tag = "OK"
                        Me.Close()
                        Me.Dispose()
                        mgbTrialVersion = True
                    Else
                        Me.Tag = "CANCEL"
                        Me.Close()
                        Me.Dispose()
                    End If

                Case TrialOptions.enumTrialDays
                    If mglngRemainingDays >= 0 Then

                        Me.Tag = "OK"
                        Me.Close()
                        Me.Dispose()
                        mgbTrialVersion = True
                    Else
                        Me.Tag = "CANCEL"
                        Me.Close()
                        Me.Dispose()
                    End If

            End Select

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the quick start guide; any failure is only logged.
    ''' </summary>
    Private Sub cmdQuickStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Const PROCNAME As String = "cmdQuickStart_Click"
        Try
            StartQuickStartGuide()

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        End Try
    End Sub

    Private Sub CmdVisit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdVisit.Click
        Const PROCNAME As String = "CmdVisit_Click"

        Try

            ' A non-empty BuyUrl from Company.dat wins. Otherwise the BUY_NOW_URL resource string
            ' is opened, and Process.Start hands either one to the shell's default handler.
            If StrComp(Me.BuyUrl, "", CompareMethod.Text) <> 0 Then
                System.Diagnostics.Process.Start(Me.BuyUrl)
            Else
                System.Diagnostics.Process.Start(ResourceHandler.GetString("BUY_NOW_URL"))
            End If

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        End Try

    End Sub

    Private Sub LblTelterixSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblTelterixSite.Click
        Const PROCNAME As String = "LblTelterixSite_Click"
        Try
            ' Chr(34) quotes the executable path so that spaces in mgstrActivityBuilderPath
            ' survive the command line.
            Shell(Chr(34) & mgstrActivityBuilderPath & "\iexplore.exe" & Chr(34) & _
                                            " " & "www.product.example", AppWinStyle.NormalFocus)

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        End Try
    End Sub

    Private Sub cmdTPI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTPI.Click
        Const PROCNAME As String = "cmdTPI_Click"

        Try

            ' Shows the TPI document; failures are logged and the form stays open.
            ShowTPIDocument()

        Catch ex As Exception

            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Hides the dialog while the activation wizard runs modally, then re-reads the packs to see
    ''' whether activation succeeded.
    ''' </summary>
    Private Sub cmdActivate_Click(sender As System.Object, e As System.EventArgs) Handles cmdActivate.Click

        Const PROCNAME As String = "cmdActivate_Click"
        Dim fm As FileManager
        Dim wizActivate As New SuiteActivation.ActivationWizard

        Try

            Me.Hide()

            wizActivate.ShowDialog(ResourceHandler.GetPowerPointIWin32Window)
            wizActivate.TopMost = True

            fm = Nothing

            fm = New FileManager

            Dim blnCoreOrCompPackActivated As Boolean = False

            fm.ReadPacks()

            ' A pack counts when it matches the core pack name, or matches mgstrEssentialPackName
            ' and that name has been set; case is ignored in both comparisons.
            For i As Integer = 0 To fm.NonDeactivatedPacks.Length - 1

                If (StrComp(fm.NonDeactivatedPacks(i), ResourceHandler.GetString("Software_Core_Pack_Name"), CompareMethod.Text) = 0) Then
                    blnCoreOrCompPackActivated = True
                ElseIf (StrComp(fm.NonDeactivatedPacks(i), mgstrEssentialPackName, CompareMethod.Text) = 0) Then
                    If Not (StrComp(mgstrEssentialPackName, "", CompareMethod.Text) = 0) Then
                        blnCoreOrCompPackActivated = True
                    End If
                End If

            Next

            mbActivated = blnCoreOrCompPackActivated

            ' With nothing activated, Load re-derives the trial text and the same form is shown
            ' again over the same owner window.
            If Not (blnCoreOrCompPackActivated) Then
                frmTrialBelrivo_Load(sender, e)
                Me.Show(ResourceHandler.GetPowerPointIWin32Window)
            Else

                ' On success, CmdContinue_Click tags and closes the form first, then
                ' mgbTrialVersion is forced to False, overriding the True that the OK path may
                ' have set.
                CmdContinue_Click(sender, e)
                mgbTrialVersion = False
                ' The caption still matches only if Load had put the form in the invalid or
                ' expired layout; in that case the installation and core pack flags are raised
                ' now.
                If CmdContinue.Text = GetString(130) Then
                    mgbValidInstallation = True
                    mgbIsCorePackActivated = True

                End If

                Me.Close()
                Me.Dispose()


            End If
        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        Finally
            ' The Finally block clears both references whether or not activation succeeded.
            wizActivate = Nothing
            fm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Hides the form while the deactivation wizard runs modally.
    ''' </summary>
    Private Sub cmdDeactivate_Click(sender As System.Object, e As System.EventArgs) Handles cmdDeactivate.Click
        Const PROCNAME As String = "cmdDeactivate_Click"

        Dim wizDeactivate As New SuiteActivation.DeactivationWizard

        Dim fm As New FileManager

        Try

            Me.Hide()

            wizDeactivate.ShowDialog(ResourceHandler.GetPowerPointIWin32Window)
            wizDeactivate.TopMost = True

            ' A pending "DeactivationRequest" entry triggers a message and a global flag, and the
            ' form stays hidden. Otherwise the form is reloaded and shown again so its layout
            ' reflects the new pack state.
            If fm.IsFileEntryPresent("DeactivationRequest") Then
                MsgBox(GetString(254), 64, GetString(101))
                mgbIsDeactivationReqPresent = True
            Else
                frmTrialBelrivo_Load(sender, e)
                Me.Show(ResourceHandler.GetPowerPointIWin32Window)
            End If
        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        Finally
            wizDeactivate = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Lays out the command buttons and their images in three or four slots, depending on whether
    ''' any pack is still active. The hover images start hidden.
    ''' </summary>
    Public Sub ChangeButtonsPosition()
        Const PROCNAME As String = "ChangeButtonsPosition"
        Dim fm As New FileManager
        Try

            Me.picClose.Visible = False
            Me.picContinueUp.Visible = False
            Me.picCloseUp.Visible = False
            Me.picActivateUp.Visible = False
            Me.picDeactivateUp.Visible = False

            fm.ReadPacks()
            Dim deactivated As Integer = 0
            For i As Integer = 0 To fm.NonDeactivatedPacks.Length - 1
                ' In VB, comparing a string with Nothing is also true for an empty string, so
                ' empty slots count as no pack.
                If fm.NonDeactivatedPacks(i) = Nothing Then
                Else
                    deactivated = 1
                End If
            Next

            ' The Integer flag is compared with False, which VB converts to 0, so this branch runs
            ' when no non-empty pack was found.
            If deactivated = False Then
                Me.cmdDeactivate.Visible = False
                Me.picDeactivate.Visible = False

                ' Three slots 120 pixels apart. Each button shares its Left with its plain and
                ' "Up" images so the images sit over it, and Close shares the Continue slot
                ' because the two are never shown together.
                Me.CmdContinue.Left = 72
                Me.cmdActivate.Left = 192
                Me.CmdVisit.Left = 312
                Me.picContinue.Left = 72
                Me.picActivate.Left = 192
                Me.picBuy.Left = 312
                Me.picClose.Left = 72

                Me.picContinueUp.Left = 72
                Me.picActivateUp.Left = 192
                Me.picBuyUp.Left = 312
                Me.picCloseUp.Left = 72

            Else
                ' With a pack present, Deactivate takes a fourth slot and the row shifts left to
                ' 8, 128, 248 and 368.
                Me.cmdDeactivate.Visible = True
                Me.picDeactivate.Visible = True
                Me.CmdContinue.Left = 8
                Me.cmdActivate.Left = 128
                Me.cmdDeactivate.Left = 248
                Me.CmdVisit.Left = 368

                Me.picContinue.Left = 8
                Me.picActivate.Left = 128
                Me.picDeactivate.Left = 248
                Me.picBuy.Left = 368
                Me.picClose.Left = 8

                Me.picContinueUp.Left = 8
                Me.picActivateUp.Left = 128
                Me.picDeactivateUp.Left = 248
                Me.picCloseUp.Left = 8
                Me.picBuyUp.Left = 368
            End If
        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)
        Finally
            fm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Swaps in the highlighted buy image; picBuyUp_MouseLeave swaps it back.
    ''' </summary>
    Private Sub picBuy_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBuy.MouseMove
        Me.picBuyUp.Visible = True
        Me.picBuy.Visible = False
    End Sub

    Private Sub picBuyUp_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picBuyUp.MouseLeave
        Me.picBuy.Visible = True
        Me.picBuyUp.Visible = False
    End Sub

    ''' <summary>
    ''' Clicks land on the "Up" image because it covers the plain one while hovered.
    ''' </summary>
    Private Sub picBuyUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picBuyUp.Click
        Const PROCNAME As String = "picBuyUp_Click"
        Try
            CmdVisit_Click(sender, e)

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)

        End Try

    End Sub

    Private Sub picClose_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClose.MouseMove
        Me.picCloseUp.Visible = True
        Me.picClose.Visible = False
    End Sub

    Private Sub picCloseUp_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picCloseUp.MouseLeave
        Me.picClose.Visible = True
        Me.picCloseUp.Visible = False
    End Sub

    ''' <summary>
    ''' Raises the same flags as the Closed handler before taking the shared exit path.
    ''' </summary>
    Private Sub picCloseUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picCloseUp.Click
        Const PROCNAME As String = "picCloseUp_Click"
        Try
            mgbIsCorePackActivated = False
            mgbIsEvalutionPeriodExpired = True
            CmdContinue_Click(sender, e)

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)

        End Try
    End Sub
    Private Sub picContinue_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picContinue.MouseMove
        Me.picContinueUp.Visible = True
        Me.picContinue.Visible = False
    End Sub

    Private Sub picContinueUp_LoadProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles picContinueUp.LoadProgressChanged

    End Sub

    Private Sub picContinueUp_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picContinueUp.MouseLeave
        Me.picContinue.Visible = True
        Me.picContinueUp.Visible = False
    End Sub

    Private Sub picContinueUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picContinueUp.Click
        Const PROCNAME As String = "picContinueUp_Click"
        Try
            ' Forwards to the shared exit path, which decides OK or CANCEL from the trial state.
            CmdContinue_Click(sender, e)

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)

        End Try

    End Sub

    Private Sub picActivate_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picActivate.MouseMove
        Me.picActivateUp.Visible = True
        Me.picActivate.Visible = False
    End Sub


    Private Sub picActivateUp_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picActivateUp.MouseLeave
        Me.picActivate.Visible = True
        Me.picActivateUp.Visible = False
    End Sub

    Private Sub picActivateUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picActivateUp.Click
        Const PROCNAME As String = "picActivateUp_Click"
        Try
            ' Runs the full activation flow, which hides the form and may close it.
            cmdActivate_Click(sender, e)

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)

        End Try
    End Sub

    Private Sub picDeactivate_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDeactivate.MouseMove
        Me.picDeactivateUp.Visible = True
        Me.picDeactivate.Visible = False
    End Sub

    Private Sub picDeactivateUp_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picDeactivateUp.MouseLeave
        Me.picDeactivate.Visible = True
        Me.picDeactivateUp.Visible = False
    End Sub

    Private Sub picDeactivateUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picDeactivateUp.Click
        Const PROCNAME As String = "picDeactivateUp_Click"
        Try
            ' Runs the full deactivation flow, which hides the form and may leave it hidden.
            cmdDeactivate_Click(sender, e)

        Catch ex As Exception
            LogException(CLASSNAME & "." & PROCNAME & ", " & ex.Source, ex.Message, False)

        End Try
    End Sub

    Private Sub frmTrialBelrivo_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The wait screen is dismissed only once the dialog has actually appeared.
        ResourceHandler.hideWaitScreen()
    End Sub

    Private Sub lnkSupport_LinkClicked(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
                                       Handles lnkSupport.LinkClicked
        Try
            ' Opens the default mail client addressed to the support string, and any failure is
            ' ignored without logging.
            System.Diagnostics.Process.Start("mailto:" & GetString(315))
        Catch ex As Exception
        End Try
    End Sub

End Class
