' Finds the PowerPoint install folder in the local machine registry and starts powerpnt.exe from
' it. StartPowerPointApplication asks GetPowerPointInstallPathFromRegistry for Office 10.0, then
' 11.0, then 12.0, and uses the first path that is not empty. Both methods turn exceptions into a
' return value.
Imports Microsoft.Win32
Imports System.Diagnostics
Public Class utils
    Public Shared Function StartPowerPointApplication() As Boolean
        Dim FilePath As String = String.Empty
        Try
            'get the PowerPoint install path from registry first, start with Office XP
            Dim sOfficeVersion As String = "10.0"
            FilePath = GetPowerPointInstallPathFromRegistry(sOfficeVersion)
            If FilePath = "" Then
                'go to office 2003
                sOfficeVersion = "11.0"
                FilePath = GetPowerPointInstallPathFromRegistry(sOfficeVersion)
                If FilePath = "" Then
                    sOfficeVersion = "12.0"
                    FilePath = GetPowerPointInstallPathFromRegistry(sOfficeVersion)
                End If
            End If

            ' If no version gives a path, FilePath is empty and the start is tried with
            ' "\powerpnt.exe" alone; any failure to start returns False.
            Process.Start(FilePath + "\powerpnt.exe")
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Shared Function GetPowerPointInstallPathFromRegistry(ByRef prmsOfficeVersion As String) As String
        Dim treeName As String = "SOFTWARE\Microsoft\office\" + prmsOfficeVersion + "\Powerpoint\InstallRoot"
        Dim key As RegistryKey
        Dim value As String = String.Empty
        Try
            key = Registry.LocalMachine.OpenSubKey(treeName, False)
            If key Is Nothing Then
                Return ""
            End If
            ' GetValue returns Nothing when there is no Path value; VB's = treats Nothing as equal
            ' to "", so the caller moves on to the next version.
            value = key.GetValue("Path")
            key.Close()
            Return value
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
