Partial Friend Module Register
    ''' <summary>
    ''' Shared RPathManager instance, created in main after RegisterCapicom; Install and Uninstall
    ''' use it for file copying, permissions, pack info and other per-pack bookkeeping.
    ''' </summary>
    Private _PathManager As RPathManager
    ''' <summary>
    ''' Folder that holds the trial file and the scratch files (temp.txt, decty.txt, tempsF.txt)
    ''' used to rewrite it; filled in by TrialFilePath, which main calls before any mode that reads
    ''' or writes the trial file.
    ''' </summary>
    Private _TrialFilePath As String
    ''' <summary>
    ''' Secret handed to CAPICOM SetSecret in both Encrypt and Decrypt; data written with one
    ''' password can only be read back with the same one, so changing it makes existing trial files
    ''' unreadable.
    ''' </summary>
    Private Const ENCRYPTION_PASSWORD As String = "<encryption-password>"
    Private Const CLASSNAME As String = "Register"

    ''' <summary>
    ''' Entry point; the first command-line argument picks the mode: i installs, u uninstalls,
    ''' checkPacksActivated writes a marker file, checkUserAndLicenseFile checks rights and the
    ''' trial file. Any exception, including a missing argument, is swallowed and the function ends
    ''' with the Integer default 0.
    ''' </summary>
    Function main() As Integer
        Try
            ' Runs first in every mode so the CAPICOM component is registered before Encrypt or
            ' Decrypt create CAPICOM.EncryptedData objects.
            RegisterCapicom()
            _PathManager = New RPathManager()

            ' Must come before any mode below, because every trial-file method builds its paths
            ' from _TrialFilePath.
            TrialFilePath()

            Dim lsCommandLineArgument As String = Environment.GetCommandLineArgs(1)
            If lsCommandLineArgument = "i" Then 'Command line parameter for installing packs
                ' Install reports failure through its return value after logging; only a False
                ' here produces the ERR102 message box.
                If Install() = False Then
                    MsgBox("ERR102: Some of the components could not be installed.")
                End If
            ElseIf lsCommandLineArgument = "u" Then 'command line argument for uninstalling packs
                Uninstall()
            ElseIf lsCommandLineArgument = "checkPacksActivated" Then
                CheckAnyPackActivated()
            ElseIf lsCommandLineArgument = "checkUserAndLicenseFile" Then
                CheckUserAndLicenseFile()
            End If
        Catch exp As Exception
        End Try
    End Function

    ''' <summary>
    ''' Copies CAPICOM.dll and di_Blowfish.dll from the application folder into the system folder
    ''' when they are not already there, then runs RegSvr32 once with both paths and /s so
    ''' registration shows no dialogs. Returns True once RegSvr32 has exited, whatever its exit
    ''' code; only an exception from the copy or the process start gives False.
    ''' </summary>
    Private Function RegisterCapicom() As Boolean
        Dim currentProcess As New Process()
        Dim startInfo As New ProcessStartInfo()
        Dim filePath As String
        Dim capicom As String
        Dim diBlowFish As String = "di_Blowfish.dll"

        Try
            Dim folderSystem32 As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
            filePath = System.IO.Path.Combine(folderSystem32, "RegSvr32.exe")
            capicom = System.IO.Path.Combine(folderSystem32, "CAPICOM.dll")
            diBlowFish = System.IO.Path.Combine(folderSystem32, "di_Blowfish.dll")
            If Not System.IO.File.Exists(capicom) Then
                System.IO.File.Copy(System.Windows.Forms.Application.StartupPath & "\Capicom.dll", capicom)
            End If

            If Not System.IO.File.Exists(diBlowFish) Then
                System.IO.File.Copy(System.Windows.Forms.Application.StartupPath & "\di_Blowfish.dll", diBlowFish)
            End If
            startInfo.FileName = filePath
            startInfo.Arguments = capicom & " " & diBlowFish & " /s"
            currentProcess.StartInfo = startInfo
            currentProcess.Start()
            ' Blocks until registration finishes, so callers can create CAPICOM objects straight
            ' after this returns.
            currentProcess.WaitForExit()
            Return True
        Catch exp As Exception
            LogException("Register.RegisterCapicom, " & exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads argument 2 as the pack name, optionally several names joined by $, and for non-core
    ''' packs argument 3 as the pack's folder under Program Files. Places the pack's files, then
    ''' adds one trial-file entry per name between DecryptFile and EncryptFile, and for the core
    ''' pack records the Windows ProductId with the session code. Any exception is logged and gives
    ''' False.
    ''' </summary>
    Public Function Install() As Boolean
        Dim intFileEntry As Integer
        Dim lsPackXMLfilePath As String
        Dim ProductID, lsSessionCode As String
        Dim lsPackFolderName As String
        Dim DestinationFolderPath As String
        Dim lsFile As String

        Try
            Dim xmlNode As Xml.XmlNode
            Dim xmlDoc As New Xml.XmlDocument()

            lsFile = Environment.GetCommandLineArgs(2)

            ' StrComp with CompareMethod.Text already ignores case, so the core pack name matches
            ' however it is cased on the command line.
            If StrComp(lsFile.ToLower, _
                RPathManager.GetStringForBrilanix("Software_Core_Pack_Name"), _
                CompareMethod.Text) = 0 Then
                If Not _PathManager.CopyAlluserFiles() Then
                    MsgBox(RPathManager.GetString("FILE_COPY_ERROR") + vbCrLf + _
                        RPathManager.GetString("CONTACT_DETAILS"), _
                        MsgBoxStyle.Exclamation, RPathManager.GetStringForBrilanix("ApplicationName"))
                    Return False
                End If

                ' Only the core pack takes this branch; every other pack goes through the pack
                ' info check and folder move below.
                _PathManager.RemovePackInsallerConfigXMLFileOnInstallation()
            Else
                lsPackFolderName = Environment.GetCommandLineArgs(3)
                If Not _PathManager.CheckAndUpdatePackInfoXmlFile() Then
                    MsgBox(RPathManager.GetString("UPDATE_ERROR") + vbCrLf + _
                        RPathManager.GetString("CONTACT_DETAILS"), _
                        MsgBoxStyle.Exclamation, RPathManager.GetStringForBrilanix("ApplicationName"))
                    Return False
                End If
                DestinationFolderPath = Environment.GetFolderPath( _
                    Environment.SpecialFolder.ProgramFiles) + _
                    "\Contoso Interactive\" & lsPackFolderName & "\"
                ' Directory.Move throws when the destination already exists, so an earlier copy of
                ' the pack under Activities is deleted before the move; both branches then make
                ' the same MoveDirectory call.
                If System.IO.Directory.Exists( _
                    RPathManager.GetBelrivoPath() + _
                    "YawnBuster\Activities\" & lsFile) Then
                    System.IO.Directory.Delete(RPathManager.GetBelrivoPath() + _
                        "YawnBuster\Activities\" & lsFile, True)
                    MoveDirectory(DestinationFolderPath + lsFile,
                                  RPathManager.GetBelrivoPath() +
                                  "YawnBuster\Activities\" + lsFile, True)
                Else
                    MoveDirectory(DestinationFolderPath + lsFile, _
                                  RPathManager.GetBelrivoPath() +
                                  "YawnBuster\Activities\" + lsFile, True)
                End If

                ' The pack's PackInstaller.config sits in the same Program Files folder the pack
                ' was moved out of; its root PackInstaller element must carry a Description
                ' attribute, otherwise the lookup throws and the install is logged as failed.
                lsPackXMLfilePath = Environment.GetFolderPath( _
                    Environment.SpecialFolder.ProgramFiles) & _
                    "\Contoso Interactive\" & lsPackFolderName & "\PackInstaller.config"
                xmlDoc.Load(lsPackXMLfilePath)
                xmlNode = xmlDoc.SelectSingleNode("/PackInstaller")
                Dim packDescription As String = xmlNode.Attributes("Description").Value
                RPathManager.UpdatePackMetaDataXML("INSTALL", lsFile, packDescription)
            End If

            ' The steps from here on run for the core pack and for ordinary packs alike.
            _PathManager.AssignPermission(System.IO.Path.Combine(RPathManager.GetBelrivoPath(), "YawnBuster"))
            ' AddFileEntry reads and writes the trial file as plain lines, so the file is
            ' decrypted in place first and re-encrypted by EncryptFile once all entries are added.
            DecryptFile()
            _PathManager.RemoveHashtableFile()

            ' Underscores stand for spaces in the argument. For example "Word_Pack$Math_Pack"
            ' becomes "Word Pack$Math Pack" and is split into two entries, "Word Pack" and "Math
            ' Pack".
            lsFile = lsFile.Replace("_", " ")
            Dim larrAttributes() As String

            larrAttributes = Split(lsFile, "$")

            For intFileEntry = 0 To larrAttributes.Length - 1
                AddFileEntry(larrAttributes(intFileEntry))
            Next


            EncryptFile()
            ' Argument 2 is read again because lsFile was rewritten above with spaces in place of
            ' underscores.
            lsFile = Environment.GetCommandLineArgs(2)
            If StrComp(lsFile.ToLower(), _
                       RPathManager.GetStringForBrilanix("Software_Core_Pack_Name"), _
                       CompareMethod.Text) = 0 Then
                Dim productKey As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.LocalMachine.OpenSubKey( _
                    "SOFTWARE\Microsoft\Windows NT\CurrentVersion", False)
                If Not IsNothing(productKey) Then
                    ProductID = CType(productKey.GetValue("ProductId"), String)
                End If
                ' ReadFileEntry runs the whole file through Decrypt itself, so it is called only
                ' after EncryptFile has put the file back in its encrypted form. When no SessionID
                ' line exists it returns "NA".
                lsSessionCode = ReadFileEntry("SessionID")
                _PathManager.CreatePyramidFileEntry(ProductID, lsSessionCode)
            End If

            _PathManager.CreateFlashPlayerTrustFile()
            Return True
        Catch exp As Exception
            LogException("Register.Install, " & exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves a folder tree. On the same drive root a single Directory.Move renames it; across
    ''' roots, where Directory.Move cannot work, the tree is copied file by file and the source is
    ''' deleted only when bDelSource is True. A missing source is silently ignored.
    ''' </summary>
    Public Sub MoveDirectory(ByVal strSourceDir As String, ByVal strDestDir As String, ByRef bDelSource As Boolean)
        If System.IO.Directory.Exists(strSourceDir) Then
            If System.IO.Directory.GetDirectoryRoot(strSourceDir) = System.IO.Directory.GetDirectoryRoot(strDestDir) Then
                System.IO.Directory.Move(strSourceDir, strDestDir)
            Else

                CopyDirectory(New System.IO.DirectoryInfo(strSourceDir), New System.IO.DirectoryInfo(strDestDir))
                If bDelSource Then
                    System.IO.Directory.Delete(strSourceDir, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recursively recreates diSourceDir under diDestDir, creating folders as needed;
    ''' FileInfo.CopyTo is called without overwrite, so a file already present at the destination
    ''' makes it throw.
    ''' </summary>
    Private Sub CopyDirectory(ByVal diSourceDir As System.IO.DirectoryInfo, ByVal diDestDir As System.IO.DirectoryInfo)
        If Not diDestDir.Exists Then
            diDestDir.Create()
        End If
        Dim fiCurrFile As System.IO.FileInfo
        For Each fiCurrFile In diSourceDir.GetFiles()
            fiCurrFile.CopyTo(System.IO.Path.Combine(diDestDir.FullName, fiCurrFile.Name))
        Next
        Dim diCurrDir As System.IO.DirectoryInfo
        For Each diCurrDir In diSourceDir.GetDirectories()
            CopyDirectory(diCurrDir, New System.IO.DirectoryInfo(System.IO.Path.Combine(diDestDir.FullName, diCurrDir.Name)))
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Install: decrypts the trial file, removes the entry for each $-separated pack name
    ''' (underscores read as spaces), and re-encrypts. For the core pack it also clears the
    ''' RPathManager entries and all-user files and removes its Activities folder; other packs lose
    ''' their installed folder if it exists.
    ''' </summary>
    Public Function Uninstall() As Boolean
        Try
            Dim intFileEntry As Integer
            Dim larrAttributes() As String
            Dim lsAttributes As String
            Dim strPack As String
            DecryptFile()
            lsAttributes = Environment.GetCommandLineArgs(2)
            lsAttributes = lsAttributes.Replace("_", " ")
            larrAttributes = Split(lsAttributes, "$")

            For intFileEntry = 0 To UBound(larrAttributes)
                DeleteFileEntry(larrAttributes(intFileEntry))
            Next

            EncryptFile()
            ' The raw argument, with underscores intact, is what UpdatePackMetaDataXML and the
            ' folder paths below use, matching the name Install gave the Activities folder.
            lsAttributes = Environment.GetCommandLineArgs(2)
            If StrComp(lsAttributes.ToLower, _
                      RPathManager.GetStringForBrilanix("Software_Core_Pack_Name"), _
                      CompareMethod.Text) = 0 Then
                _PathManager.DeletePyramidFileEntry()
                _PathManager.DeletAlluserFiles()
            End If

            RPathManager.UpdatePackMetaDataXML("UNINSTALL", lsAttributes, "")
            If StrComp(lsAttributes.ToLower, _
                      RPathManager.GetStringForBrilanix("Software_Core_Pack_Name"), _
                      CompareMethod.Text) = 0 Then

                ' Unlike the ordinary pack branch there is no existence check here, so a core pack
                ' folder that is already gone throws; the exception is logged and Uninstall
                ' returns False.
                System.IO.Directory.Delete( _
                    RPathManager.GetBelrivoPath() & "\YawnBuster\Activities\" & _
                    lsAttributes, _
                    True)

            ElseIf System.IO.Directory.Exists(RPathManager.GetPackInstalledPath(lsAttributes)) Then
                System.IO.Directory.Delete(RPathManager.GetPackInstalledPath(lsAttributes), True)
            End If
            Return True
        Catch exp As Exception
            LogException("Register.Uninstall, " & exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets _TrialFilePath to the Interactivities folder under the common application data folder
    ''' and the resource ApplicationName; it builds a path only and does not check that the folder
    ''' exists.
    ''' </summary>
    Public Function TrialFilePath() As Boolean
        Try
            _TrialFilePath = Environment.GetFolderPath( _
             Environment.SpecialFolder.CommonApplicationData) & _
             "\" & RPathManager.GetStringForBrilanix("ApplicationName") & "\Interactivities"

            Return True
        Catch exp As Exception
            LogException("Register.TrialFilePath, " & exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the plain-text trial file through temp.txt so that lsAttribute ends up with an
    ''' entry. Inside the PackInfo block a key matching case-insensitively with an activated value
    ''' is kept and blocks a new line; a matching inactive line is dropped and replaced. A new
    ''' lsAttribute=false line is written just before &lt;/PackInfo&gt;, so a file lacking that
    ''' closing tag gets no new entry.
    ''' </summary>
    Function AddFileEntry(ByVal lsAttribute As String) As Boolean
        Dim lsTrialFileName As String = "\" & GardaTia.Resources.ResourceHandler.GetString("Software_TrialFileName")

        Dim FileReader As System.IO.StreamReader
        Dim FileWriter As System.IO.StreamWriter
        Dim lsline As String
        Dim lsvalues() As String
        Dim lbentryfound As Boolean = False
        Dim anypackfound As Boolean = False

        Try
            ' A temp.txt left behind by an earlier run is removed so the rewrite starts from an
            ' empty copy.
            If System.IO.File.Exists(_TrialFilePath & "\temp.txt") Then
                System.IO.File.Delete(_TrialFilePath & "\temp.txt")
            End If

            FileWriter = System.IO.File.CreateText(_TrialFilePath & "\temp.txt")

            FileReader = System.IO.File.OpenText(_TrialFilePath & lsTrialFileName)
            'Read the file line by line
            lsline = FileReader.ReadLine()
            ' The first line is copied unchanged; it holds the header IsFileCorrupted checks, so
            ' it never goes through key matching.
            FileWriter.WriteLine(lsline)
            Do
                lsline = FileReader.ReadLine()
                If Not IsNothing(lsline) Then
                    If StrComp(lsline.Trim, "</PackInfo>", CompareMethod.Text) = 0 Then
                        ' Worked cases: no line for the pack leaves both flags False, so Word
                        ' Pack=false is added; an existing Word Pack=false line was dropped and
                        ' sets anypackfound, so it is written back as false; an existing Word
                        ' Pack=true$x line set lbentryfound only, so nothing is added.
                        If lbentryfound = False Or anypackfound = True Then
                            FileWriter.WriteLine(lsAttribute + "=false")
                        End If
                        FileWriter.WriteLine(lsline)
                    Else
                        ' Only lines that split into exactly two parts on = are treated as
                        ' entries; a line with no = or with a second = in its value is copied as
                        ' it stands.
                        lsvalues = Split(lsline.Trim, "=")
                        If lsvalues.Length = 2 Then
                            If StrComp(lsvalues(0), lsAttribute, CompareMethod.Text) = 0 And findActivated(lsvalues(1)) = True Then
                                lbentryfound = True
                                FileWriter.WriteLine(lsline)
                            ElseIf StrComp(lsvalues(0), lsAttribute, CompareMethod.Text) = 0 And findActivated(lsvalues(1)) = False Then
                                anypackfound = True
                            Else
                                FileWriter.WriteLine(lsline)
                            End If
                        Else
                            FileWriter.WriteLine(lsline)
                        End If
                    End If
                End If
            Loop While Not lsline Is Nothing

            If Not FileReader Is Nothing Then
                FileReader.Close()
                FileReader = Nothing
            End If

            If Not FileWriter Is Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If

            ' The original is deleted and temp.txt moved into its place; after the move temp.txt
            ' no longer exists, so the next delete finds nothing. On failure the Finally block
            ' closes both streams and removes any leftover temp.txt.
            System.IO.File.Delete(_TrialFilePath & lsTrialFileName)
            System.IO.File.Move(_TrialFilePath & "\temp.txt", _TrialFilePath & lsTrialFileName)
            System.IO.File.Delete(_TrialFilePath & "\temp.txt")

            Return True
        Catch exp As Exception
            LogException("Register.AddFileEntry, " & exp.Source, exp.Message)
            Return False
        Finally
            If Not FileReader Is Nothing Then
                FileReader.Close()
                FileReader = Nothing
            End If
            If Not FileWriter Is Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If
            If System.IO.File.Exists(_TrialFilePath & "\temp.txt") Then
                System.IO.File.Delete(_TrialFilePath & "\temp.txt")
            End If
        End Try
    End Function
    ''' <summary>
    ''' Decides whether an entry value marks a pack as activated: only the text before the first $
    ''' counts, trimmed and case-insensitive. For example "True$abc" and " true " give True, while
    ''' "false$true" gives False.
    ''' </summary>
    Function findActivated(ByVal prmstr As String) As Boolean
        Dim arrStr() As String
        Dim strVal As String = ""

        arrStr = prmstr.Split("$"c)
        strVal = arrStr(0)
        If strVal.ToLower.Trim = "true" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Rewrites the plain-text trial file through temp.txt, leaving out every name=value line whose
    ''' name equals lsAttribute case-insensitively; the first line and any line without exactly one
    ''' = are kept. File.CreateText truncates an existing temp.txt, so no delete is needed
    ''' beforehand.
    ''' </summary>
    Public Function DeleteFileEntry(ByVal lsAttribute As String) As Boolean
        Dim lsTrialFileName As String = "\" & GardaTia.Resources.ResourceHandler.GetString("Software_TrialFileName")

        Dim FileReader As System.IO.StreamReader
        Dim FileWriter As System.IO.StreamWriter
        Dim lsline As String
        Dim lsvalues() As String
        Try

            FileWriter = System.IO.File.CreateText(_TrialFilePath & "\temp.txt")
            FileReader = System.IO.File.OpenText(_TrialFilePath & lsTrialFileName)
            'Read the file line by line
            lsline = FileReader.ReadLine()
            FileWriter.WriteLine(lsline)
            Do
                lsline = FileReader.ReadLine
                If Not IsNothing(lsline) Then
                    lsvalues = Split(lsline.Trim, "=")
                    If lsvalues.Length = 2 Then
                        If StrComp(lsvalues(0), lsAttribute, CompareMethod.Text) = 0 Then

                        Else
                            FileWriter.WriteLine(lsline)
                        End If
                    Else
                        FileWriter.WriteLine(lsline)
                    End If
                End If
            Loop While Not lsline Is Nothing

            If Not FileReader Is Nothing Then
                FileReader.Close()
                FileReader = Nothing
            End If

            If Not FileWriter Is Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If

            System.IO.File.Delete(_TrialFilePath & lsTrialFileName)
            System.IO.File.Move(_TrialFilePath & "\temp.txt", _TrialFilePath & lsTrialFileName)
            System.IO.File.Delete(_TrialFilePath & "\temp.txt")

            Return True
        Catch exp As Exception
            LogException("Register.DeleteFileEntry, " & exp.Source, exp.Message)
            Return False
        Finally
            If Not FileReader Is Nothing Then
                FileReader.Close()
                FileReader = Nothing
            End If
            If Not FileWriter Is Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If
            If System.IO.File.Exists(_TrialFilePath & "\temp.txt") Then
                System.IO.File.Delete(_TrialFilePath & "\temp.txt")
            End If
        End Try
    End Function
    'Function:      ReadFileEntry
    'Purpose:       This reads the specified field value from   
    '               Trial file.
    'Arguments:     field name
    'Return value:  field value

    Public Function ReadFileEntry(ByVal lsAttribute As String) As String
        ' Unlike AddFileEntry and DeleteFileEntry, this works on the encrypted file: it decrypts
        ' the whole content in memory and never changes the file on disk.
        Dim lsTrialFileName As String = "\" & GardaTia.Resources.ResourceHandler.GetString("Software_TrialFileName")
        Dim TrialFileReader As System.IO.StreamReader
        Try
            TrialFileReader = System.IO.File.OpenText(_TrialFilePath & lsTrialFileName)
            Dim lsEncryptedData, lsDecryptedData, lsValue As String
            Dim larrEntries() As String
            Dim lsLine() As String
            Dim intFileEntry As Integer

            'Read the entire encrypted file in one go
            lsEncryptedData = TrialFileReader.ReadToEnd()
            TrialFileReader.Close()
            TrialFileReader = Nothing
            lsDecryptedData = Decrypt(lsEncryptedData)

            ' Splitting on line feed alone leaves a trailing carriage return on each line; the
            ' Trim below removes it, so "SessionID=abc" followed by CR LF returns "abc". The first
            ' matching line wins; a value containing = is skipped, and "NA" means no match, while
            ' an exception gives Nothing after logging.
            larrEntries = Split(lsDecryptedData, vbLf)
            For intFileEntry = 0 To larrEntries.Length - 1
                lsValue = larrEntries(intFileEntry)
                lsLine = Split(lsValue.Trim, "=")
                If lsLine.Length = 2 Then
                    If StrComp(lsLine(0), lsAttribute, CompareMethod.Text) = 0 Then
                        Return lsLine(1)
                    End If
                End If
            Next
            Return "NA"
        Catch exp As Exception
            LogException("Register.ReadFileEntry, " & exp.Source, exp.Message)
        Finally
            If Not TrialFileReader Is Nothing Then
                TrialFileReader.Close()
                TrialFileReader = Nothing
            End If
        End Try
    End Function

    'Function:      LogException
    'Purpose:       Logs the exception in an exception log file
    'Arguments:     as follows
    '             pstrErrorSource - calling function name
    '             pstrErrorDescription - error description as
    '                                    returned by err.description
    '             pbRaiseEexception - flag indicating if the control
    '                               need to be returned to calling 
    '                               function
    Function LogException( _
    ByVal pstrErrorSource As String, _
    ByVal pstrErrorDescription As String, _
    Optional ByVal pbRaiseEexception As Boolean = False) As Boolean
        ' Appends one three-line record to Setup_ErrorLog.txt in the application's common data
        ' folder; the file is created on first use. The method has no handler of its own, so a
        ' failure to open or write the log goes back to the caller.
        Dim lstrErrorText As String
        Dim FileWriter As System.IO.StreamWriter
        Dim lstrErrFilePath As String = Environment.GetFolderPath( _
           Environment.SpecialFolder.CommonApplicationData) & _
           "\" & RPathManager.GetStringForBrilanix("ApplicationName") & "\Setup_ErrorLog.txt"
        ' The timestamp is day/month/year without zero padding plus the short time in the current
        ' culture's format.
        lstrErrorText = Date.Now.Day.ToString + "/" + _
                            Date.Now.Month.ToString + "/" + _
                            Date.Now.Year.ToString + " " + _
                            Date.Now.ToShortTimeString

        If System.IO.File.Exists(lstrErrFilePath) Then
            FileWriter = System.IO.File.AppendText(lstrErrFilePath)
        Else
            FileWriter = System.IO.File.CreateText(lstrErrFilePath)
        End If

        FileWriter.WriteLine("Error occured on : " & lstrErrorText)
        FileWriter.WriteLine("Source : " & pstrErrorSource)
        FileWriter.WriteLine("Error Description : " & pstrErrorDescription + Chr(13) + Chr(10))

        If pbRaiseEexception Then
        End If


        'close the file
        FileWriter.Close()
        FileWriter = Nothing
    End Function

    ''' <summary>
    ''' Encrypts a string with CAPICOM EncryptedData using RC2 and the password secret, and returns
    ''' CAPICOM's encrypted output as a string, "" when that output is empty, or Nothing when an
    ''' exception is logged.
    ''' </summary>
    Function Encrypt(ByVal strSourceDataBuffer As String) As String
        'Variable declaration
        Dim objEncryptedData As CAPICOM.EncryptedData
        Try
            Dim vntEncryptedData As Object
            'Object instantiation
            objEncryptedData = New CAPICOM.EncryptedData
            ' An empty buffer only shows a message box; encryption still goes ahead with the empty
            ' content.
            If strSourceDataBuffer = "" Then
                MsgBox("Databuffer can not be empty")
            End If

            'Setting the properties for encryption
            objEncryptedData.Algorithm.Name = CAPICOM.CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_RC2
            objEncryptedData.Algorithm.KeyLength = CAPICOM.CAPICOM_ENCRYPTION_KEY_LENGTH.CAPICOM_ENCRYPTION_KEY_LENGTH_40_BITS

            'Setting the source data 
            objEncryptedData.Content = strSourceDataBuffer
            'Setting the password
            objEncryptedData.SetSecret(ENCRYPTION_PASSWORD, CAPICOM.CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD)
            'Encrypt the data
            vntEncryptedData = objEncryptedData.Encrypt()
            If Len(vntEncryptedData) < 1 Then
                Encrypt = ""
            Else
                Encrypt = CStr(vntEncryptedData)
            End If

            objEncryptedData = Nothing
        Catch exp As Exception
            LogException("Register.Encrypt, " & exp.Source, exp.Message)
        End Try
    End Function
    'Function       Decrypt
    'Purpose:       This function decrypts the encrypted string passed to it
    'Arguments:     Encrypted string
    'Return value:  Decrypted string or NULL in case of any exception
    Function Decrypt(ByVal strEncryptedData As String) As String
        ' Sets RC2 and the same password as Encrypt, then lets CAPICOM decrypt the string and
        ' reads the plain text back from Content. On any exception the error is logged and the
        ' function returns Nothing, which callers then split or write as it is.
        Try
            'object instantiation
            Dim objEncryptedData As New CAPICOM.EncryptedData
            'setting algorithm
            objEncryptedData.Algorithm.Name = CAPICOM.CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_RC2
            objEncryptedData.Algorithm.KeyLength = CAPICOM.CAPICOM_ENCRYPTION_KEY_LENGTH.CAPICOM_ENCRYPTION_KEY_LENGTH_56_BITS
            'setting the password
            objEncryptedData.SetSecret(ENCRYPTION_PASSWORD, CAPICOM.CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD)
            'Decrypt the data
            objEncryptedData.Decrypt(strEncryptedData)
            Dim vntDecryptedData As String = objEncryptedData.Content
            Decrypt = vntDecryptedData
        Catch exp As Exception
            LogException("Register.Decrypt, " & exp.Source, exp.Message)
        End Try
    End Function

    'Function:      DecryptFile
    'Purpose:       This will decrypt the file which contains the attributes of installed packs with their session 
    'Arguments:     None
    'Return value:  True if file decrypted successfully else False 
    Public Function DecryptFile() As Boolean
        ' Replaces the trial file's encrypted content with its decrypted text, staging the result
        ' in decty.txt; callers that edit entries line by line must run this first.
        Dim lsTrialFileName As String = _TrialFilePath & _
                                    "\" & GardaTia.Resources.ResourceHandler.GetString("Software_TrialFileName")
        Dim FileReader As System.IO.StreamReader
        Dim FileWriter As System.IO.StreamWriter
        Dim strFileData As String
        Dim strDecryptedData As String
        Dim strPath As String = _TrialFilePath & "\decty.txt"

        Try
            If System.IO.File.Exists(strPath) Then
                System.IO.File.Delete(strPath)
            End If
            ' The plain text is written to decty.txt rather than over the trial file directly,
            ' because the trial file is still open for reading at this point.
            FileWriter = System.IO.File.CreateText(strPath)
            FileReader = System.IO.File.OpenText(lsTrialFileName)
            'Read the encrptyed file in one go
            strFileData = FileReader.ReadToEnd()
            'Decrypt 
            strDecryptedData = Decrypt(strFileData)
            'Write the decyrted data to a temporary file
            FileWriter.Write(strDecryptedData)
            ' Both streams are closed before File.Copy, since open handles on either file would
            ' make the copy or the delete fail on Windows.
            If Not FileReader Is Nothing Then
                FileReader.Close()
                FileReader = Nothing
            End If
            If Not FileWriter Is Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If
            System.IO.File.Copy(strPath, lsTrialFileName, True)
            System.IO.File.Delete(strPath)
            Return True
        Catch exp As Exception
            LogException("Register.DecryptFile, " & exp.Source, exp.Message)
            Return False
        Finally
            If Not FileReader Is Nothing Then
                FileReader.Close()
                FileReader = Nothing
            End If
            If Not FileWriter Is Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Decrypts the trial file in memory and looks in its PackInfo block for an entry whose value,
    ''' before any $, is true. On the first such entry it recreates PacksActivatedyb.txt under
    ''' c:\ybtemp and leaves the Try, which skips Return True so the function ends with its default
    ''' False; main ignores the result, and only the marker file reports the outcome.
    ''' </summary>
    Function CheckAnyPackActivated() As Boolean
        Dim lsTrialFileName As String = _TrialFilePath & _
                                    "\" & GardaTia.Resources.ResourceHandler.GetString("Software_TrialFileName")
        Dim FileReader As System.IO.StreamReader
        Dim FileWriter As System.IO.StreamWriter
        Dim strFileData As String
        Dim strDecryptedData As String
        Dim strPath As String = _TrialFilePath & "\tempsF.txt"
        Dim i As Integer
        Dim j As Integer
        Dim strline As String
        Dim array1() As String
        Dim array2() As String
        Try
            If System.IO.File.Exists(_TrialFilePath & "\tempsF.txt") Then
                System.IO.File.Delete(_TrialFilePath & "\tempsF.txt")
            End If

            ' A missing trial file is not an error here: no marker is written and the function
            ' returns True.
            If System.IO.File.Exists(lsTrialFileName) Then
                FileReader = System.IO.File.OpenText(lsTrialFileName)
                'Read the encrptyed file in one go
                strFileData = FileReader.ReadToEnd()
                FileReader.Close()
                FileReader = Nothing

                'Decrypt 
                strDecryptedData = Decrypt(strFileData)
                array1 = Split(strDecryptedData, vbLf)
                For i = 0 To array1.Length - 1
                    strline = array1(i)
                    If StrComp(strline.Trim, "<PackInfo>", CompareMethod.Text) = 0 Then
                        For j = i + 1 To array1.Length - 1
                            strline = array1(j)
                            If StrComp(strline.Trim, "</PackInfo>", CompareMethod.Text) = 0 Then
                                Exit Try
                            End If
                            ' Each line inside the block is expected to be name=value; a line
                            ' without = makes array2(1) throw, which is logged and gives False
                            ' without writing a marker.
                            array2 = strline.Split("="c)
                            If StrComp(array2(1).Split("$"c)(0).ToLower, "true", CompareMethod.Text) = 0 Then
                                If Not System.IO.Directory.Exists("c:\ybtemp") Then
                                    System.IO.Directory.CreateDirectory("c:\ybtemp")
                                End If
                                If System.IO.File.Exists("c:\ybtemp\PacksActivatedyb.txt") Then
                                    System.IO.File.Delete("c:\ybtemp\PacksActivatedyb.txt")
                                End If
                                System.IO.File.Create("c:\ybtemp\PacksActivatedyb.txt")
                                Exit Try
                            End If
                        Next
                    End If
                Next
            End If

            If System.IO.File.Exists(_TrialFilePath & "\tempsyb.txt") Then
                System.IO.File.Delete(_TrialFilePath & "\tempsyb.txt")
            End If

            Return True
        Catch exp As Exception
            LogException("Register.CheckAnyPackActivated, " & exp.Source, exp.Message)
            Return False
        Finally
            If Not FileReader Is Nothing Then
                FileReader.Close()
                FileReader = Nothing
            End If
            If Not FileWriter Is Nothing Then
                FileWriter.Close()
                FileWriter = Nothing
            End If
            If System.IO.File.Exists(_TrialFilePath & "\tempsF.txt") Then
                System.IO.File.Delete(_TrialFilePath & "\tempsF.txt")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Fails with a message box when the user is not authenticated or registration in
    ''' IsAuthenticatedUser fails, or when the Interactivities folder exists and its trial file is
    ''' missing or fails the header check. Otherwise it creates TestAuthenticationF.txt in the
    ''' system folder.
    ''' </summary>
    Function CheckUserAndLicenseFile() As Boolean
        Try
            Dim strFilePath As String
            Dim strFileName As String
            Dim lsMessage As String
            If Not IsAuthenticatedUser() Then
                lsMessage = RPathManager.GetString("AUTHENTICATION_ISSUE")
                MsgBox(lsMessage, MsgBoxStyle.Critical, RPathManager.GetStringForBrilanix("ApplicationName"))
                Return False
            End If

            strFilePath = Environment.GetFolderPath( _
                Environment.SpecialFolder. _
                                       CommonApplicationData) & _
                               "\" & RPathManager.GetStringForBrilanix("ApplicationName") & "\Interactivities"

            ' The corruption check runs only when the folder exists, so on a machine with no
            ' Interactivities folder this step passes.
            If System.IO.Directory.Exists(strFilePath) Then
                If IsFileCorrupted() Then
                    lsMessage = RPathManager.GetString("LICENSE_FILE_CORRUPTED")
                    MsgBox(lsMessage, MsgBoxStyle.Critical, RPathManager.GetStringForBrilanix("ApplicationName"))
                    Return False
                End If
            End If

            strFileName = Environment.GetFolderPath( _
                                          Environment.SpecialFolder. _
                                          System) & "\TestAuthenticationF.txt"
            If Not System.IO.File.Exists(strFileName) Then
                ' Creating a file in the system folder throws when the process lacks write access
                ' there; that exception is logged and the method returns False.
                System.IO.File.CreateText(strFileName)
            End If

            Return True
        Catch exp As Exception
            LogException("Register.CheckUserAndLicenseFile, " & exp.Source, exp.Message)
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Treats a user as authenticated only when Windows reports the current identity as
    ''' authenticated and RegisterCapicom succeeds, which needs the rights to copy DLLs into the
    ''' system folder and run RegSvr32.
    ''' </summary>
    Public Function IsAuthenticatedUser() As Boolean
        Dim wi As Security.Principal.WindowsIdentity
        Dim wp As Security.Principal.WindowsPrincipal
        Try
            'get the currently logged in user (Window identity)
            wi = Security.Principal.WindowsIdentity.GetCurrent()

            'use that to get the Principal
            wp = New Security.Principal.WindowsPrincipal(wi)

            'see if the Principal is an Authenticated User
            If Not wp.Identity.IsAuthenticated Then
                Return False
            End If

            'Registering the Capicom.dll - If any exception returns failed
            'This way we can check if user has the proper credentials to register the 
            'the dll
            If Not RegisterCapicom() Then
                Return False
            End If
            'Everything checks out
            Return True

        Catch exp As Exception
            LogException("Register.IsAuthenticatedUser, " & exp.Source, exp.Message)
            Return False
        Finally
            ' Inside Finally, IsAuthenticatedUser names this function's own return value, so every
            ' False result, including the one set in the Catch block, is also logged with a fixed
            ' message.
            If Not IsAuthenticatedUser Then
                LogException("Register.IsAuthenticatedUser, ", "User is not authenticated user.")
            End If
        End Try
    End Function
    'Function       IsFileCorrupted()
    'Purpose:       Checks if the file is corrupted or not
    'Arguments:     none
    'Return Type:   True or False
    Public Function IsFileCorrupted() As Boolean
        ' Reports the trial file as corrupted when it is missing, when any step throws, or when
        ' the first decrypted line, trimmed and compared case-insensitively, is not the expected
        ' header line; only a file whose header matches counts as sound.
        Dim FileReader As System.IO.StreamReader
        Dim lsEncryptedData As String
        Dim lsDecryptedData As String
        Dim larrEntries() As String
        Dim lsTrialFilePath As String
        Try
            lsTrialFilePath = _TrialFilePath & "\" & GardaTia.Resources.ResourceHandler.GetString("Software_TrialFileName")
            If Not System.IO.File.Exists(lsTrialFilePath) Then
                Return True
            Else
                FileReader = System.IO.File.OpenText(lsTrialFilePath)
                lsEncryptedData = FileReader.ReadToEnd()
                FileReader.Close()
                FileReader = Nothing
                lsDecryptedData = Decrypt(lsEncryptedData)
                ' Only the first line is examined; the remaining entries are not checked here.
                larrEntries = Split(lsDecryptedData, vbLf)
                If StrComp(larrEntries(0).Trim, "/*********Do not delete this file********/", CompareMethod.Text) = 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch exp As Exception
            LogException("Register.IsFileCorrupted, " & exp.Source, exp.Message)
            Return True 'Assume file is corrupted
        Finally
            If Not FileReader Is Nothing Then
                FileReader.Close()
                FileReader = Nothing
            End If
        End Try
    End Function
End Module
