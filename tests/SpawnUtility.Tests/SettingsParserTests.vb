Imports System.IO
Imports SpawnUtility
Imports Xunit

' The settings file is C:\Temp\YBSettings.xml. Under Mono a relative "C:\..." path is checked
' under its literal name but opened through C:/Temp when MONO_IOMAP is set, so each test works in a
' folder of its own where the literal name is a link to C:/Temp/YBSettings.xml, as the install lays it.
Public Class SettingsParserTests
    Private Const SettingsFile As String = "C:/Temp/YBSettings.xml"

    Private Shared Sub UseFolderWith(ByVal settingsXml As String)
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder & "/C:/Temp")
        Environment.CurrentDirectory = folder
        If settingsXml IsNot Nothing Then
            File.WriteAllText(SettingsFile, settingsXml)
            Process.Start("ln", "-s " & SettingsFile & " 'C:\Temp\YBSettings.xml'").WaitForExit()
        End If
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

    ' Sets the Office 12.0 InstallRoot path for a check, then restores what was installed.
    Private Shared Sub WithInstallRoot(ByVal folder As String, ByVal check As Action)
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\office\12.0\Powerpoint\InstallRoot")
        Dim installed As Object = key.GetValue("Path")
        key.SetValue("Path", folder)
        key.Flush()
        Try
            check()
        Finally
            If installed Is Nothing Then key.DeleteValue("Path") Else key.SetValue("Path", installed)
            key.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PowerPointPathIsReadFromTheInstallRootOfTheOfficeVersion()
        WithInstallRoot("/opt/powerpnt", Sub()
                                             Assert.Equal("/opt/powerpnt", utils.GetPowerPointInstallPathFromRegistry("12.0"))
                                             Assert.Equal("", utils.GetPowerPointInstallPathFromRegistry("9.0"))
                                         End Sub)
    End Sub

    ' The launcher as the README starts it, with the notice off: it starts the powerpnt.exe of the
    ' InstallRoot, which leaves a marker, and ends by itself.
    <Fact>
    Public Sub LauncherStartsPowerPointAndEnds()
        UseFolderWith("<settings><setting type=""spawnPowerPntMsg"" value=""false""/></settings>")
        Dim folder As String = Environment.CurrentDirectory
        File.WriteAllText("powerpnt.exe", "#!/bin/sh" & vbLf & "touch ""$(dirname ""$0"")/started""" & vbLf)
        Process.Start("chmod", "+x powerpnt.exe").WaitForExit()
        WithInstallRoot(folder, Sub()
                                    Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SpawnUtility.exe") & """") With {.UseShellExecute = False, .WorkingDirectory = folder}
                                    info.EnvironmentVariables("MONO_IOMAP") = "all"
                                    Using launcher As Process = Process.Start(info)
                                        Assert.True(launcher.WaitForExit(60000))
                                        Assert.Equal(0, launcher.ExitCode)
                                    End Using
                                    Assert.True(Threading.SpinWait.SpinUntil(Function() File.Exists(folder & "/started"), 10000))
                                End Sub)
    End Sub
End Class
