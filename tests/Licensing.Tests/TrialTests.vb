Imports GardaTia.Licensing
Imports QuaneFen
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' LicenseManager.checkTrialLicense with the trial licence installed: frmTrialBelrivo and its buttons.
Public Class TrialTests

    <Fact>
    Public Sub TrialScreenShowsTheDaysLeftAndContinueReturns()
        Install(5, Core & "=False$NA$False", Pack & "=False$NA$False")
        Dim text As String = Nothing
        Using New Driver(Function(f)
                             Dim t As frmTrialBelrivo = TryCast(f, frmTrialBelrivo)
                             If t Is Nothing Then Return False
                             text = t.LblText.Text
                             t.BeginInvoke(New Action(AddressOf t.CmdContinue.PerformClick))
                             Return True
                         End Function)
            Dim manager As New LicenseManager()
            Assert.True(manager.checkTrialLicense())
            Assert.False(manager.isEvaluationExpired)
        End Using
        Assert.Contains(Utils.GetString(300) & " 25" & Utils.GetString(184), text)
    End Sub

    <Fact>
    Public Sub ExpiredTrialShowsTheExpiredLayoutAndCloseCancels()
        Install(40, Core & "=False$NA$False", Pack & "=False$NA$False")
        Dim title As String = Nothing, text As String = Nothing, button As String = Nothing
        Using New Driver(Function(f)
                             Dim t As frmTrialBelrivo = TryCast(f, frmTrialBelrivo)
                             If t Is Nothing Then Return False
                             title = t.Text : text = t.LblEvalExpire.Text : button = t.CmdContinue.Text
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

    <Fact>
    Public Sub ActivateOpensTheActivationWizard()
        Install(5, Core & "=False$NA$False", Pack & "=False$NA$False")
        Dim wizardPacks As New List(Of String)
        Using driver As New Driver(Function(f)
                                       Dim t As frmTrialBelrivo = TryCast(f, frmTrialBelrivo)
                                       If t IsNot Nothing Then t.BeginInvoke(New Action(AddressOf t.cmdActivate.PerformClick))
                                       If TypeOf f Is SuiteActivation.ActivationWizard AndAlso wizardPacks.Count = 0 Then
                                           wizardPacks.AddRange(CType(f, SuiteActivation.ActivationWizard).clbPackList.Items.Cast(Of String)())
                                           f.BeginInvoke(New Action(AddressOf f.Close))
                                       End If
                                       Return True
                                   End Function)
            Call New LicenseManager().checkTrialLicense()
            Assert.Equal({SuiteActivation.Utils.GetString("NO_PACK_ACTIVATED")}, driver.Messages)
        End Using
        Assert.Equal({Core, Pack}, wizardPacks)
    End Sub

    ' Trial rules: the days left count from the install date the setup stored; a last-run date
    ' in the licence later than today (clock set back) ends the trial; each activity takes one use.
    <Fact>
    Public Sub TrialDaysExpiryAndUseCount()
        Install(12, Core & "=False$NA$False")
        Assert.True(Validate.CheckIfTrialVersion())
        Assert.Equal(18, Validate.GetRemainingDays())
        Dim manager As New LicenseManager()
        manager.decrementActivityCount(True)
        Assert.Equal(19, Validate.RemainingCountOfLicense())
        manager.decrementActivityCount(False)
        Assert.Equal(19, Validate.RemainingCountOfLicense())
        Dim later As Date = Today.AddDays(3)
        WriteLicence(later.Month & "/" & later.Day & "/" & later.Year, 20)
        Assert.True(Validate.CheckIfTrialVersion())
        Assert.Equal(-1, Validate.GetRemainingDays())
    End Sub

    <Fact>
    Public Sub LicenceStatusFollowsTheFiles()
        Install(5, Core & "=False$NA$False", Pack & "=True$1/1/2026$False")
        Dim manager As New LicenseManager()
        Dim extendedDaysOver As Boolean
        Assert.True(manager.IsPackActivated(Pack, extendedDaysOver))
        Assert.False(extendedDaysOver)
        Assert.False(manager.IsPackActivated(Core, extendedDaysOver))
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            key.SetValue("ProductId", "00000-00000")
        End Using
        Using driver As New Driver()
            Assert.False(manager.IsValidateLicense())
            Assert.Equal({Utils.GetString(176)}, driver.Messages)
        End Using
        Validate.CheckIfTrialVersion()
        Assert.False(manager.CheckIfNFR())
    End Sub

    <Fact>
    Public Sub BlowfishIsRealAndRoundTrips()
        ' Blowfish's published test vector: zero key, zero block gives 4EF997456198DD78.
        Assert.Equal("4EF997456198DD784EF997456198DD78", Utils.Encrypt(New String(ChrW(0), 16)))
        Assert.StartsWith("1.4=20-2", CStr(Utils.Decrypt(Utils.Encrypt("1.4=20-2"))))
    End Sub
End Class
