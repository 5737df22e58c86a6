Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' xunit builds a new PrmTests for each test and disposes it after, so each test gets its own
''' InstallFolder and then uninstalls the core pack and removes the folder.
''' </summary>
Public Class PrmTests
    Implements IDisposable

    ''' <summary>
    ''' The InstallFolder constructor waits for the lock file, clears the all-users folder, lays the
    ''' install folder and writes the setup's registry values before any test code runs.
    ''' </summary>
    Private ReadOnly _folder As New InstallFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        _folder.Dispose()
    End Sub

    <Fact>
    Public Sub CorePackInstallLaysTheAllUsersFilesAndUninstallTakesThemAway()
        ' Prm returns False only when prm runs past 120 seconds; its exit code is not checked, so
        ' the results are asserted through the files.
        Assert.True(_folder.Prm("i", InstallFolder.Core))
        Dim info As New Xml.XmlDocument()
        info.Load(InstallFolder.AllUsers & "/AssemblyInfo.xml")
        Dim assembly As Xml.XmlElement = CType(info.DocumentElement.FirstChild, Xml.XmlElement)
        Assert.Equal(InstallFolder.Core, assembly.GetAttribute("name"))
        Assert.Equal("127.0.0.1", assembly.GetAttribute("YBServerIP"))
        Assert.NotNull(InstallFolder.PackList().SelectSingleNode("/Packs/Pack[@Name='" & InstallFolder.Core & "']"))
        ' State holds name=value entries, and a newly installed pack is added with false.
        Assert.Contains(InstallFolder.Core & "=false", InstallFolder.State)
        Assert.True(File.Exists(_folder.Dir & "/C:/Temp/YBSettings.xml"))
        Assert.True(File.Exists(_folder.Dir & "/Macromed/Flash/FlashPlayerTrust/YawnBuster.txt"))
        ' Installing the core pack removes PackInstaller.config from the install folder.
        Assert.False(File.Exists(_folder.Dir & "/PackInstaller.config"))

        Assert.True(_folder.Prm("u", InstallFolder.Core))
        Assert.False(File.Exists(InstallFolder.AllUsers & "/AssemblyInfo.xml"))
        ' The list is kept without packs: the setup reads it to see that no pack is left.
        Assert.Equal(0, InstallFolder.PackList().SelectNodes("Packs/Pack").Count)
        ' Uninstall removes the core entry from State entirely, not just its value.
        Assert.DoesNotContain(InstallFolder.Core & "=", InstallFolder.State)
        Assert.False(Directory.Exists(_folder.Dir & "/YawnBuster/Activities/" & InstallFolder.Core))
    End Sub

    ' An add-on pack's setup lays it under Program Files (the root here), with its description
    ' and pack list, and writes its registry key; its name has "_" for spaces.
    <Fact>
    Public Sub AddOnPackMovesIntoActivitiesUnderItsNameAndUninstallRemovesIt()
        Const source As String = "/Contoso Interactive/QuizPack"
        Assert.True(_folder.Prm("i", InstallFolder.Core))
        ' The list as it ships, without packs.
        File.Copy(InstallFolder.Repo & "/setup/temp/PackMetaData.xml", InstallFolder.AllUsers & "/Packs/PackMetaData.xml", True)
        Directory.CreateDirectory(source & "/Quiz_Pack/Info")
        File.WriteAllText(source & "/Quiz_Pack/Info/Quiz.xml", "<Quiz />")
        File.WriteAllText(source & "/PackInstaller.config", "<PackInstaller Name=""Quiz Pack"" Description=""Quiz activities."" />")
        ' The pack info names the pack "Quiz Pack" with a space, and that name is the one that
        ' appears in State below.
        File.WriteAllText(source & "/YBPackInfo.xml", "<PackInfo><Pack id=""1"" name=""YawnBuster Essentials"" /><Pack id=""2"" name=""Quiz Pack"" /></PackInfo>")
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Northwind Software\Quiz_Pack")
            ' The add-on's ApplicationPath mixes / and \ and is read with MONO_IOMAP set.
            key.SetValue("ApplicationPath", _folder.Dir & "/YawnBuster\Activities\")
        End Using
        Try
            ' The second argument is the source folder name under the root.
            Assert.True(_folder.Prm("i", "Quiz_Pack", "QuizPack"))
            Assert.True(File.Exists(_folder.Dir & "/YawnBuster/Activities/Quiz_Pack/Info/Quiz.xml"))
            ' The pack folder is moved, so nothing of it is left at the source.
            Assert.False(Directory.Exists(source & "/Quiz_Pack"))
            ' The first pack in the list keeps the list.
            Dim pack As Xml.XmlElement = CType(InstallFolder.PackList().SelectSingleNode("/Packs/Pack"), Xml.XmlElement)
            Assert.Equal("Quiz_Pack", pack.GetAttribute("Name"))
            Assert.Equal("Quiz activities.", pack.GetAttribute("Description"))
            ' The list uses the folder name Quiz_Pack, while State uses the "Quiz Pack" name.
            Assert.Contains("Quiz Pack=false", InstallFolder.State)

            Assert.True(_folder.Prm("u", "Quiz_Pack"))
            Assert.False(Directory.Exists(_folder.Dir & "/YawnBuster/Activities/Quiz_Pack"))
            Assert.Equal(0, InstallFolder.PackList().SelectNodes("Packs/Pack").Count)
            Assert.DoesNotContain("Quiz Pack=", InstallFolder.State)
        Finally
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Northwind Software\Quiz_Pack", False)
            Directory.Delete("/Contoso Interactive", True)
        End Try
    End Sub

    <Fact>
    Public Sub CheckCommandsWriteTheirMarkers()
        ' Mono makes the marker c:\ybtemp\PacksActivatedyb.txt a file of that name in the folder.
        Const activated As String = "*PacksActivatedyb.txt"
        Assert.True(_folder.Prm("i", InstallFolder.Core))
        ' While the core pack is not activated, no marker is written.
        Assert.True(_folder.Prm("checkPacksActivated"))
        Assert.Empty(Directory.GetFiles(_folder.Dir, activated))
        ' Setting State encrypts the edited text back into the trial file, so prm reads the core
        ' pack as activated.
        InstallFolder.State = InstallFolder.State.Replace(InstallFolder.Core & "=false", InstallFolder.Core & "=true$1/1/2010$0")
        Assert.True(_folder.Prm("checkPacksActivated"))
        Assert.Single(Directory.GetFiles(_folder.Dir, activated))

        ' The marker is deleted first, so its presence afterwards shows that prm wrote it.
        File.Delete("/TestAuthenticationF.txt")
        Assert.True(_folder.Prm("checkUserAndLicenseFile"))
        Assert.True(File.Exists("/TestAuthenticationF.txt"))
    End Sub
End Class
