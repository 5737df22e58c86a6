Imports System.IO
Imports Microsoft.Win32

' prm works on fixed places: the all-users folder (/usr/share/YawnBuster on Mono), the setup's
' registry key, and the Windows folders that Mono finds under its working folder. Each test lays
' an install folder as setup/install.sh does, writes the registry values that the setup's custom
' action writes, and runs prm there as the custom action runs it. Tests that change these places
' take turns through a lock file.
Public Class InstallFolder
    Implements IDisposable

    Public Const Core As String = "YawnBuster Essentials"
    Public Const AllUsers As String = "/usr/share/YawnBuster"
    Private Const LockFile As String = "/tmp/YawnBuster.tests.lock"
    Public Shared ReadOnly Repo As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "prm-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _lock As FileStream

    Public Sub New()
        Dim waited As Integer = 0
        Do
            Try
                _lock = New FileStream(LockFile, FileMode.CreateNew)
            Catch ex As IOException
                If waited > 600 Then File.Delete(LockFile)
                Threading.Thread.Sleep(1000)
                waited += 1
            End Try
        Loop While _lock Is Nothing
        If Directory.Exists(AllUsers) Then Directory.Delete(AllUsers, True)
        Directory.CreateDirectory(Dir)
        Run("sh", "-c ""cp -r $1/. $0 && cp $1/libdi_Blowfish.so $0/di_Blowfish.dll && cd $2/setup && cp -r temp PackInstaller.config c: 'c:\IPAddress.txt' ../stubs/RegSvr32/RegSvr32.exe ../stubs/CACLS/CACLS $0 && mkdir -p $0/YawnBuster/Activities $0/C:/Temp $0/c:/ybtemp $0/Macromed/Flash/FlashPlayerTrust && cp -r 'YawnBuster Essentials' $0/YawnBuster/Activities"" " &
            Dir & " " & AppDomain.CurrentDomain.BaseDirectory & " " & Repo)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Northwind Software\YawnBuster")
            key.SetValue("ApplicationPath", Dir & "/")
            key.SetValue("IMPackMetaDataPath", AllUsers & "\Packs\PackMetaData.xml")
            key.SetValue("ActivityBuilderKey", Today.ToString("MM-dd-yyyy"))
            key.SetValue("Version", "1.0")
        End Using
    End Sub

    ' Runs a program in the install folder, as the setup starts prm there; False when it hangs.
    Public Function Run(ByVal program As String, ByVal arguments As String) As Boolean
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .WorkingDirectory = If(Directory.Exists(Dir), Dir, Path.GetTempPath())}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("PATH") = Dir & ":" & Environment.GetEnvironmentVariable("PATH")
        Using p As Process = Process.Start(info)
            If p.WaitForExit(120000) Then Return True
            p.Kill()
            Return False
        End Using
    End Function

    Public Function Prm(ByVal ParamArray args() As String) As Boolean
        Return Run("mono", "prm.exe " & String.Join(" ", Array.ConvertAll(args, Function(a) """" & a & """")))
    End Function

    ' The trial state file, decrypted as prm and FileManager read it.
    Public Shared Property State() As String
        Get
            Dim data As New CAPICOM.EncryptedData()
            data.SetSecret("<encryption-password>")
            data.Decrypt(File.ReadAllText(AllUsers & "/Interactivities/YBTrial.dat"))
            Return data.Content
        End Get
        Set(ByVal value As String)
            Dim data As New CAPICOM.EncryptedData With {.Content = value}
            data.SetSecret("<encryption-password>")
            File.WriteAllText(AllUsers & "/Interactivities/YBTrial.dat", data.Encrypt())
        End Set
    End Property

    Public Shared Function PackList() As Xml.XmlDocument
        Dim doc As New Xml.XmlDocument()
        doc.Load(AllUsers & "/Packs/PackMetaData.xml")
        Return doc
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Prm("u", Core)
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Northwind Software", False)
            Registry.LocalMachine.OpenSubKey("SOFTWARE", True).DeleteValue("InstallKey", False)
            ' rm, as the folder holds names with \ that Mono's Directory.Delete maps to other paths.
            Run("rm", "-rf " & Dir & " " & AllUsers & " /TestAuthenticationF.txt")
        Finally
            _lock.Dispose()
            File.Delete(LockFile)
        End Try
    End Sub
End Class
