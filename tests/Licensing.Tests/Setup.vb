Imports System.IO
Imports System.Reflection
Imports GardaTia.Resources
Imports Microsoft.Win32

' The licensing parts read fixed places: CommonApplicationData (/usr/share on Mono) and the
' setup's registry key. Each test writes what the installer and prm would have put there: the
' trial state file, the pack list, a trial licence file and the registry values.
Friend Module Setup
    Friend ReadOnly AppData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceHandler.ApplicationName)
    Friend ReadOnly StateFile As String = Path.Combine(AppData, "Interactivities", ResourceHandler.GetString("Software_TrialFileName"))
    Friend ReadOnly LicenceFile As String = Path.Combine(AppData, "Interactivities", ResourceHandler.GetString("Software_EABFileName"))
    Friend Const Core As String = "YawnBuster Essentials"
    Friend Const Pack As String = "Quiz Pack"

    ' packLines: "name=Activated$Date$Paid" lines of the <PackInfo> block.
    Friend Sub Install(ByVal installedDaysAgo As Integer, ByVal ParamArray packLines() As String)
        Directory.CreateDirectory(Path.Combine(AppData, "Interactivities"))
        Directory.CreateDirectory(Path.Combine(AppData, "Packs"))
        File.WriteAllText(Path.Combine(AppData, "Packs", ResourceHandler.GetString("PACK_INFO_XML_FILE")),
            "<PackInfo><Pack name=""" & Core & """/><Pack name=""" & Pack & """/></PackInfo>")
        Dim state As String = String.Join(vbLf, {"[State]", "SerialKey=NA", "ActivationRequest=NA", "DeactivationRequest=NA",
            "SessionID=NA", "Extended_Days=NA", "Extended_Start_Date=NA", "MagicNo=NA", "<PackInfo>"}) & vbLf &
            String.Join(vbLf, packLines) & vbLf & "</PackInfo>" & vbLf
        File.WriteAllText(StateFile, New SuiteActivation.FileManager().Encrypt(state))
        WriteLicence(Today.Month & "/" & Today.Day & "/" & Today.Year, 20)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(ResourceHandler.GetString("Registry_Key_Path") & "\" & ResourceHandler.ApplicationName)
            key.SetValue("Version", "1.0")
            key.SetValue("ActivityBuilderKey", Today.AddDays(-installedDaysAgo).ToString("MM-dd-yyyy"))
        End Using
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE")
            key.SetValue(ResourceHandler.GetString("Registry_Install_Protection_Key_Name"), "1")
        End Using
        Environment.CurrentDirectory = Path.GetTempPath()
        GardaTia.Licensing.LicenseManager.init_LicenseVars()
    End Sub

    ' A trial licence: the lines Validate reads (3 days, 5 interactivities, 6 last-run date,
    ' 7 uses left), each Blowfish-encrypted as a 32-digit hex line.
    Friend Sub WriteLicence(ByVal lastRun As String, ByVal usesLeft As Integer)
        Dim lines() As String = {"YawnBuster", "Trial", "3.1=30 DAYS", "1.3=20 COUNT", "1.2=50 ACT",
                                 "1.5=" & lastRun & "-2", "1.4=" & usesLeft & "-2", "1.6=0-2", "1.7=0$", "1.8=0-2"}
        File.WriteAllText(LicenceFile, "/*********Do not delete this file********/" & vbCrLf &
            String.Join(vbCrLf, lines.Select(Function(l) QuaneFen.Utils.Encrypt(l))) & vbCrLf)
    End Sub

    Friend Function Entry(ByVal name As String) As String
        Return New SuiteActivation.FileManager().ReadFileEntry(name)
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
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(dir, "stubs", "LicenceServer"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        _process = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(dir, "stubs", "LicenceServer", "licence_server.py") & """ " & New Uri(ResourceHandler.GetString("Online_Activate_String")).Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        _process.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _process.Kill()
        _process.WaitForExit()
    End Sub
End Class
