Imports GardaTia.Licensing
Imports SuiteActivation
Imports Xunit

' The activation and deactivation wizards as LicenseManager opens them, driven through their buttons.
Public Class WizardTests
    ''' <summary>
    ''' Fixed serial, typed into each wizard and read back from the parsed request as reqSerialKey.
    ''' </summary>
    Private Const Serial As String = "ABCD-EFGH-IJKL-MNOP"

    ''' <summary>
    ''' The first Next leaves the pack page; the second Next, after the serial and the channel are
    ''' set, builds the request offline or sends it online.
    ''' </summary>
    Private Shared Sub ToRequest(ByVal w As ActivationWizard, ByVal online As Boolean)
        w.btnNext2.PerformClick()
        w.txtSerialkey.Text = Serial
        If online Then w.rbOnline.Checked = True Else w.rbOffline.Checked = True
        w.btnNext2.PerformClick()
    End Sub

    ''' <summary>
    ''' The same steps for the deactivation wizard's own controls.
    ''' </summary>
    Private Shared Sub ToRequest(ByVal w As DeactivationWizard, ByVal online As Boolean)
        w.btnNext2.PerformClick()
        w.txtSerialkey.Text = Serial
        If online Then w.rbOnline.Checked = True Else w.rbOffline.Checked = True
        w.btnNext2.PerformClick()
    End Sub

    <Fact>
    Public Sub OfflineActivationRefusesAnInvalidResponseAndOffersTheRequestAgain()
        Install(5)
        Using driver As New Driver()
            Dim w As New ActivationWizard()
            w.Show()
            ' Only the core pack that the install lays is offered.
            Assert.Equal({Core}, w.clbPackList.Items.Cast(Of String)())
            ToRequest(w, False)
            Dim request As String = w.tbRequest.Text
            ' The request is 96 upper-case hex characters and is stored in the pack state file
            ' under ActivationRequest, which lets a later wizard resume it.
            Assert.Matches("^[0-9A-F]{96}$", request)
            Assert.Equal(request, Entry("ActivationRequest"))
            ' Request layout: packs (decimal of the pack bits), version and random key, serial key.
            Dim v As New Validate()
            Assert.True(v.CheckValidRequestCodeFormat(request))
            ' Only the core pack is selected, so the pack bits make 1, written as the seven digits
            ' 0000001.
            Assert.Equal("0000001", v.reqPacksKey)
            Assert.Equal(Serial, v.reqSerialKey)
            ' A response of the right length that is not valid: the wizard shows warningRes and
            ' stays on the request/response page.
            w.tbResponse.Text = New String("7"c, 96)
            w.btnNext2.PerformClick()
            Assert.True(w.grpReqResHandler.Visible)
            w.Close()
            ' The second wizard opens on the stored request instead of building a new one.
            Dim again As New ActivationWizard()
            again.Show()
            Assert.Equal(request, again.tbRequest.Text)
            again.Close()
            ' The expected messages follow the steps: warningRes for the refused response,
            ' NO_PACK_ACTIVATED on each Close, and WARNING_ACT when the second wizard opens on the
            ' stored request.
            Assert.Equal({Utils.GetString("warningRes"), Utils.GetString("NO_PACK_ACTIVATED"), Utils.GetString("WARNING_ACT"),
                          Utils.GetString("NO_PACK_ACTIVATED")}, driver.Messages)
        End Using
        ' The first $ field of the core entry stays false, since nothing was activated.
        Assert.Equal("false", New FileManager().ReadFileEntry(Core).Split("$"c)(0))
    End Sub

    <Fact>
    Public Sub OnlineActivationShowsWhyTheLicenceServerRefused()
        Install(5)
        ' The stub server listens on the activation URL's port and refuses the request.
        Using server As New LicenceServer(), driver As New Driver()
            Dim w As New ActivationWizard()
            w.Show()
            ToRequest(w, True)
            ' Single also checks that the refusal produced exactly one message.
            Assert.Equal(Utils.GetString("1004"), driver.Messages.Single())
            Assert.True(w.grpSerialKey.Visible)
            ' After the refusal the wizard is back on the serial page, and the stored request is
            ' reset to NA.
            Assert.Equal("NA", Entry("ActivationRequest"))
            w.Dispose()
        End Using
    End Sub

    ' A resumed request opens on the response page with the pack list still empty: focus leaves
    ' that list, shown here, without an error and without asking to close.
    <Fact>
    Public Sub LeavingTheEmptyPackListOfAResumedRequest()
        Install(5)
        Using driver As New Driver()
            Dim w As New ActivationWizard()
            w.Show()
            ToRequest(w, False)
            ' Dispose, unlike Close, shows no closing message, so only WARNING_ACT from the
            ' reopened wizard is expected.
            w.Dispose()
            w = New ActivationWizard()
            w.Show()
            Assert.Empty(w.clbPackList.Items)
            ' The resumed wizard opens on the response page, so the test shows the pack page
            ' itself.
            w.grpPackSelect.Visible = True
            w.clbPackList.Focus()
            ' DoEvents lets the focus change and its Enter/Leave handlers run before Focused is
            ' checked.
            Application.DoEvents()
            Assert.True(w.clbPackList.Focused)
            w.btnNext2.Focus()
            Application.DoEvents()
            Assert.True(w.btnNext2.Focused)
            Assert.Equal({Utils.GetString("WARNING_ACT")}, driver.Messages)
            w.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub DeactivationWithNoActivatedPackSaysSoAndCloses()
        Install(5)
        Using driver As New Driver()
            Dim w As New DeactivationWizard()
            w.Show()
            ' With no activated pack, Show reports ALL_PACKS_DEACTIVATED and the wizard hides
            ' itself.
            Assert.Equal({Utils.GetString("ALL_PACKS_DEACTIVATED")}, driver.Messages)
            Assert.False(w.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DeactivationListsTheActivatedPackAndRefusesAnInvalidResponse()
        Install(5)
        ' Without this mark the deactivation wizard would have no pack to list.
        MarkCoreActivated()
        Using driver As New Driver()
            Dim w As New DeactivationWizard()
            w.Show()
            Assert.Equal({Core}, w.clbPackList.Items.Cast(Of String)())
            ToRequest(w, False)
            Assert.Matches("^[0-9A-F]{96}$", w.tbRequest.Text)
            ' A deactivation request is stored under its own DeactivationRequest entry.
            Assert.Equal(w.tbRequest.Text, Entry("DeactivationRequest"))
            w.tbResponse.Text = New String("7"c, 96)
            w.btnNext2.PerformClick()
            ' The refused response shows warningRes and nothing else, since the wizard stays open
            ' until Dispose.
            Assert.Equal({Utils.GetString("warningRes")}, driver.Messages)
            w.Dispose()
        End Using
    End Sub

    ' Unreachable server: the request stays for a later offline answer. A refusal: the server's
    ' message is shown and the refused request is dropped.
    <Fact>
    Public Sub FailedOnlineDeactivation()
        Install(5)
        MarkCoreActivated()
        ' No LicenceServer runs yet, so the online send cannot reach a server.
        Using driver As New Driver()
            Dim w As New DeactivationWizard()
            w.Show()
            ToRequest(w, True)
            ' An unreachable server shows no message, and the built request stays stored.
            Assert.Empty(driver.Messages)
            Assert.Matches("^[0-9A-F]{96}$", Entry("DeactivationRequest"))
            w.Dispose()
            w = New DeactivationWizard()
            w.Show()
            ' The reopened wizard shows the stored request.
            Assert.Equal(Entry("DeactivationRequest"), w.tbRequest.Text)
            w.Dispose()
            ' A second install and mark start the server case from an activated core pack again.
            Install(5)
        MarkCoreActivated()
            Using server As New LicenceServer()
                w = New DeactivationWizard()
                w.Show()
                ToRequest(w, True)
                ' The stub's refusal is shown as the single message GetString("1004").
                Assert.Equal(Utils.GetString("1004"), driver.Messages.Single())
                Assert.Matches("^[0-9A-F]{96}$", Entry("DeactivationRequest"))
                w.Dispose()
            End Using
        End Using
    End Sub
End Class
