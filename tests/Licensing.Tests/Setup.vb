Imports System.IO
Imports System.Reflection
Imports GardaTia.Resources

' The licensing parts read fixed places: CommonApplicationData (/usr/share on Mono) and the
' setup's registry key. Each test installs as a user does: setup/install.sh runs the setup's custom
' action, whose prm lays the trial state file, the pack list and the trial licence that ship.
Friend Module Setup
    Friend Const Core As String = "YawnBuster Essentials"

    ' When the tests end (xunit unloads their domain), the last install goes with all that it laid
    ' outside its folder.
    Sub New()
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() RunInstallScript("")
    End Sub

    ' An install that fails stops the test with its exit status and what it printed.
    Private Sub RunInstallScript(ByVal arguments As String)
        Using install As Process = Process.Start(New ProcessStartInfo(Path.Combine(Repo(), "tests", "Shared", "install.sh"), arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim printed As String = install.StandardOutput.ReadToEnd()
            install.WaitForExit()
            If install.ExitCode <> 0 Then Throw New InvalidOperationException("tests/Shared/install.sh " & arguments & " exited with " & install.ExitCode & ":" & Environment.NewLine & printed)
        End Using
    End Sub

    ' A fresh install whose trial began installedDaysAgo days ago: the setup's install date is set back.
    Friend Sub Install(ByVal installedDaysAgo As Integer)
        RunInstallScript(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()) & " " & installedDaysAgo)
        ' Mono keeps the registry keys that a process has read in memory: this process forgets them,
        ' to read what the install (another process) wrote.
        For Each field As String In {"key_to_handler", "dir_to_handler"}
            CType(GetType(Object).Assembly.GetType("Microsoft.Win32.KeyHandler").GetField(field, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Hashtable).Clear()
        Next
        Environment.CurrentDirectory = Path.GetTempPath()
        GardaTia.Licensing.LicenseManager.init_LicenseVars()
    End Sub

    ' The test's own mark of the core pack as activated in the pack state file, for the deactivation branches.
    Friend Sub MarkCoreActivated()
        Call New SuiteActivation.FileManager().UpdateFileEntry(Core, "True$1/1/2026$False")
    End Sub

    Friend Function Entry(ByVal name As String) As String
        Return New SuiteActivation.FileManager().ReadFileEntry(name)
    End Function

    Friend Function Repo() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(dir, "setup"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Return dir
    End Function
End Module

' Answers the message boxes and drives the dialogs that the code under test opens, from a
' Windows Forms timer that ticks inside their modal loops. onForm gets each other visible form
' and returns True once it has acted on it.
Friend Class Driver
    Implements IDisposable
    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.Yes
    Private ReadOnly _timer As New Timer With {.Interval = 100}
    Private ReadOnly _done As New HashSet(Of Form)
    Private ReadOnly _onForm As Func(Of Form, Boolean)

    Public Sub New(Optional ByVal onForm As Func(Of Form, Boolean) = Nothing)
        _onForm = onForm
        AddHandler _timer.Tick, AddressOf Tick
        _timer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible OrElse _done.Contains(f) Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                _done.Add(f)
                f.DialogResult = Answer
            ElseIf _onForm IsNot Nothing AndAlso _onForm(f) Then
                _done.Add(f)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class

' Runs stubs/LicenceServer on the port that Sink's Online_Activate_String names.
Friend Class LicenceServer
    Implements IDisposable
    Private ReadOnly _process As Process

    Public Sub New()
        _process = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(Repo(), "stubs", "LicenceServer", "licence_server.py") & """ " & New Uri(ResourceHandler.GetString("Online_Activate_String")).Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        _process.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _process.Kill()
        _process.WaitForExit()
    End Sub
End Class
