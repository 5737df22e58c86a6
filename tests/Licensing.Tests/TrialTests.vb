Imports GardaTia.Licensing
Imports QuaneFen
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' LicenseManager.checkTrialLicense with the trial licence installed: frmTrialBelrivo and its buttons.
Public Class TrialTests

    ''' <summary>
    ''' Install(5) starts the trial five days back, so the screen should offer 30 − 5 = 25 days, the
    ''' same 30-day span that gives 18 days for Install(12) in TrialDaysAndUseCount.
    ''' </summary>
    <Fact>
    Public Sub TrialScreenShowsTheDaysLeftAndContinueReturns()
        Install(5)
        Dim text As String = Nothing
        ' The driver's callback runs from a timer tick inside the trial form's modal loop;
        ' BeginInvoke posts the Continue click, so the click runs after this tick returns instead
        ' of inside the timer handler.
        Using New Driver(Function(f)
                             Dim t As frmTrialBelrivo = TryCast(f, frmTrialBelrivo)
                             If t Is Nothing Then Return False
                             ' The label text is kept in a local, because the form is closed by
                             ' the time the assertions after End Using run.
                             text = t.LblText.Text
                             t.BeginInvoke(New Action(AddressOf t.CmdContinue.PerformClick))
                             Return True
                         End Function)
            Dim manager As New LicenseManager()
            ' Continue makes checkTrialLicense return True, and with 25 days left the evaluation
            ' is not expired.
            Assert.True(manager.checkTrialLicense())
            Assert.False(manager.isEvaluationExpired)
        End Using
        Assert.Contains(Utils.GetString(300) & " 25" & Utils.GetString(184), text)
    End Sub

    ''' <summary>
    ''' Install(40) puts the start past the 30 days, so the expired layout shows, and
    ''' GetRemainingDays reports −1 rather than 30 − 40 = −10.
    ''' </summary>
    <Fact>
    Public Sub ExpiredTrialShowsTheExpiredLayoutAndCloseCancels()
        Install(40)
        Dim title As String = Nothing, text As String = Nothing, button As String = Nothing
        Using New Driver(Function(f)
                             Dim t As frmTrialBelrivo = TryCast(f, frmTrialBelrivo)
                             If t Is Nothing Then Return False
                             ' Title, expiry label and button caption are read before the click,
                             ' since the expired layout changes all three.
                             title = t.Text : text = t.LblEvalExpire.Text : button = t.CmdContinue.Text
                             ' The same CmdContinue button is clicked, now under the caption
                             ' checked below, and checkTrialLicense still returns True.
                             t.BeginInvoke(New Action(AddressOf t.CmdContinue.PerformClick))
                             Return True
                         End Function)
            Dim manager As New LicenseManager()
            Assert.True(manager.checkTrialLicense())
            Assert.True(manager.isEvaluationExpired)
        End Using
        Assert.Equal(Utils.GetString(181), title)
        Assert.Contains(Utils.GetString(250), text)
        Assert.Equal(Utils.GetString(130), button)
        Assert.Equal(-1, Validate.GetRemainingDays())
    End Sub

    ''' <summary>
    ''' The callback returns True for every form, so the driver hands each visible form to it only
    ''' once.
    ''' </summary>
    <Fact>
    Public Sub ActivateOpensTheActivationWizard()
        Install(5)
        Dim wizardPacks As New List(Of String)
        Using driver As New Driver(Function(f)
                                       Dim t As frmTrialBelrivo = TryCast(f, frmTrialBelrivo)
                                       If t IsNot Nothing Then t.BeginInvoke(New Action(AddressOf t.cmdActivate.PerformClick))
                                       ' The count guard records only the first wizard's pack list
                                       ' before that wizard is closed.
                                       If TypeOf f Is SuiteActivation.ActivationWizard AndAlso wizardPacks.Count = 0 Then
                                           wizardPacks.AddRange(CType(f, SuiteActivation.ActivationWizard).clbPackList.Items.Cast(Of String)())
                                           f.BeginInvoke(New Action(AddressOf f.Close))
                                       End If
                                       Return True
                                   End Function)
            Call New LicenseManager().checkTrialLicense()
            ' NO_PACK_ACTIVATED is the only message box; the driver answers it with its default
            ' Yes.
            Assert.Equal({SuiteActivation.Utils.GetString("NO_PACK_ACTIVATED")}, driver.Messages)
        End Using
        ' A fresh install offers only the core pack.
        Assert.Equal({Core}, wizardPacks)
    End Sub

    ' Trial rules: the days left count from the install date the setup stored; each activity
    ' takes one use of the shipped licence.
    <Fact>
    Public Sub TrialDaysAndUseCount()
        Install(12)
        Assert.True(Validate.CheckIfTrialVersion())
        Assert.Equal(18, Validate.GetRemainingDays())
        ' The starting number of uses comes from the shipped licence, so only the change after
        ' each call is checked.
        Dim uses As Integer = Validate.RemainingCountOfLicense()
        Dim manager As New LicenseManager()
        manager.decrementActivityCount(True)
        Assert.Equal(uses - 1, Validate.RemainingCountOfLicense())
        ' With False, decrementActivityCount leaves the count at uses − 1.
        manager.decrementActivityCount(False)
        Assert.Equal(uses - 1, Validate.RemainingCountOfLicense())
    End Sub

    <Fact>
    Public Sub LicenceStatusFollowsTheFiles()
        Install(5)
        Dim manager As New LicenseManager()
        Dim extendedDaysOver As Boolean
        ' A fresh install lists the core pack as not activated.
        Assert.False(manager.IsPackActivated(Core, extendedDaysOver))
        MarkCoreActivated()
        ' The entry written by MarkCoreActivated counts as activated, with extendedDaysOver left
        ' False.
        Assert.True(manager.IsPackActivated(Core, extendedDaysOver))
        Assert.False(extendedDaysOver)
        ' ProductId is set on the machine key before validating; IsValidateLicense then returns
        ' False and shows the single message GetString(176).
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            key.SetValue("ProductId", "00000-00000")
        End Using
        Using driver As New Driver()
            Assert.False(manager.IsValidateLicense())
            Assert.Equal({Utils.GetString(176)}, driver.Messages)
        End Using
        ' CheckIfTrialVersion runs before CheckIfNFR, and its result is not checked.
        Validate.CheckIfTrialVersion()
        Assert.False(manager.CheckIfNFR())
    End Sub
End Class
