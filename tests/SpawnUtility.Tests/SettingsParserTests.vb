Imports System.IO
Imports SpawnUtility
Imports Xunit

' The settings file is C:\Temp\YBSettings.xml, which Mono reads as a file of that name in the
' working folder, so each test works in a folder of its own.
Public Class SettingsParserTests
    Private Const SettingsFile As String = "C:\Temp\YBSettings.xml"

    Private Shared Sub UseFolderWith(ByVal settingsXml As String)
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        If settingsXml IsNot Nothing Then File.WriteAllText(SettingsFile, settingsXml)
    End Sub

    <Fact>
    Public Sub NoticeIsShownUntilTheUserTurnsItOff()
        UseFolderWith("<settings><setting type=""spawnPowerPntMsg"" value=""true""/></settings>")
        Assert.True(New SettingsParser().ShowLaunchPage())
        Assert.True(New SettingsParser().UpdateSettingsXml("spawnPowerPntMsg", "false"))
        Assert.False(New SettingsParser().ShowLaunchPage())
        Assert.Contains("value=""false""", File.ReadAllText(SettingsFile))
    End Sub

    <Fact>
    Public Sub MissingFileOrSettingStartsPowerPointWithoutNotice()
        UseFolderWith(Nothing)
        Assert.False(New SettingsParser().ShowLaunchPage())
        Assert.True(New SettingsParser().UpdateSettingsXml("spawnPowerPntMsg", "false"))
        Assert.False(File.Exists(SettingsFile))
        UseFolderWith("<settings><setting type=""other"" value=""true""/></settings>")
        Assert.False(New SettingsParser().ShowLaunchPage())
    End Sub

    <Fact>
    Public Sub SettingWithoutValueIsNotUpdated()
        UseFolderWith("<settings><setting type=""spawnPowerPntMsg""/></settings>")
        Assert.False(New SettingsParser().UpdateSettingsXml("spawnPowerPntMsg", "false"))
    End Sub

    <Fact>
    Public Sub PowerPointPathIsReadFromTheInstallRootOfTheOfficeVersion()
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\office\12.0\Powerpoint\InstallRoot")
        key.SetValue("Path", "/opt/powerpnt")
        key.Close()
        Assert.Equal("/opt/powerpnt", utils.GetPowerPointInstallPathFromRegistry("12.0"))
        Assert.Equal("", utils.GetPowerPointInstallPathFromRegistry("9.0"))
    End Sub
End Class
