Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices
Imports SuiteActivation
Imports GardaTia.Resources
Imports System.Globalization
Public NotInheritable Class Validate
    Private Const CLASSNAME As String = "Validate"
    Private Shared mDiffDays As Short
    Public Shared mgbNFR As Boolean

    'These functions are used to find the values in the registry
    Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    Public Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    'the contents of the license file must be in the following order
    Private Enum EnmLicenseFileSequence
        EnmDays = 3
        EnmCount = 4
        EnmInteractivity = 5
        EnmInstalldate = 6
        EnmCountRemaining = 7
        EnmChecklock = 8
        EnmMacAddress = 9
        EnmNFR = 11
    End Enum
    'This Sub is responsible for initializing Path variables for a session
    Public Sub New()
        Utils.SetPathVariables()
    End Sub

    ''' <summary>
    ''' Controls whether or not to show the Trial limited message
    ''' </summary>
    ''' <returns>False for open, true for not</returns>
    Public Shared Function CheckFormStatus() As Boolean
        Try
            Dim bOpen As Boolean = False
            If mgbFormClosed = True Then bOpen = True
            Return bOpen
        Catch ex As Exception
            Utils.LogException("Validate.CheckFormStatus, " & ex.Source, ex.Message, False)
        End Try

    End Function

    'Returns the current interactions allowed from the license file
    Public Shared Function GetInteractionFromLicense() As Long
        Try
            Return mglngInteractivitiesAllowed
        Catch ex As Exception
            Utils.LogException("Validate.GetInteractionFromLicense, " & ex.Source, ex.Message, False)
        End Try

    End Function

    'Returns true if it's a trial license
    Public Shared Function GetTrialLicense() As Boolean
        Try
            Dim gbTrial As Boolean = False
            If mgbTrialVersion = True Then gbTrial = True
            Return gbTrial
        Catch ex As Exception
            Utils.LogException("Validate.GetTrialLicense, " & ex.Source, ex.Message, False)
        End Try

    End Function

    Public Shared Function CheckLicenseFileExists() As Boolean
        Try
            Dim gbExist As Boolean
            gbExist = True
            If File.Exists(LicenseFilePath) = False Then
                MsgBox(Utils.GetString(176), 16, Utils.GetString(101))
                gbExist = False
            End If
            Return gbExist
        Catch ex As Exception
            Utils.LogException("Validate.CheckLicenseFileExists, " & ex.Source, ex.Message, False)
        End Try
    End Function

    'Returns the RemainingCount for the license
    Public Shared Function RemainingCountOfLicense() As Long
        Try
            'charSeparator is vbcrLF
            Const charSeparator As String = vbCrLf
            Dim iLen As Integer
            Dim iLoc As Integer
            'created a LicenseFileData array which is going to store the datalines from license file
            Dim LicenseFileData() As String
            Dim licenseFileString As String
            Dim strData As String, strLicenseFilePath As String
            Dim intRemainingCount As Integer

            Dim lineFromLicenseFile As String
            Dim objReader As StreamReader
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")


            strLicenseFilePath = LicenseFilePath
            If File.Exists(strLicenseFilePath) Then
                'creating a stream reader to read the license file
                objReader = File.OpenText(strLicenseFilePath)
                If Not IsNothing(objReader) Then
                    lineFromLicenseFile = objReader.ReadToEnd
                    If Not IsNothing(lineFromLicenseFile) Then
                        iLoc = InStr(1, lineFromLicenseFile, "*/")
                        'lineFromLicenseFile contains data which needs to be splitted
                        licenseFileString = Trim(Mid(lineFromLicenseFile, iLoc + 2))
                        LicenseFileData = Split(licenseFileString, charSeparator)
                        objReader.Close()
                    End If
                End If

                'Fetch the dates from array.
                strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmInstalldate))
                iLen = InStr(1, strData, "=") + 1
                iLoc = InStr(1, strData, "-2")
                'trying to find out the install date
                strData = Mid(Trim(strData), iLen, iLoc - iLen)

                'get the remainingcount from the license file
                strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmCountRemaining))
                iLen = InStr(1, strData, "=") + 1
                iLoc = InStr(1, strData, "-2")
                'trying to find out the Count
                intRemainingCount = CInt(Mid(Trim(strData), iLen, iLoc - iLen))
                'as the return value is of type long so assigning the integer value to funtions return value
                RemainingCountOfLicense = intRemainingCount

            Else
                'For InstallTrial file  should not exit 

            End If
        Catch ex As Exception
            Utils.LogException("Validate.RemainingCountOfLicense, " & ex.Source, ex.Message, False)
        End Try


    End Function


    'returns Remaining days from the license file.
    Public Shared Function GetRemainingDays() As Long
        Try
            Return mglngRemainingDays
        Catch ex As Exception
            Utils.LogException("Validate.GetRemainingDays, " & ex.Source, ex.Message, False)
        End Try

    End Function

    ' Reduce 1 from the updateCountLicense.
    Public Shared Function UpdateCountLicenseDecrement()
        Try
            Dim strrowtoupdate As String, strChar As String

            Dim lineFromLicenseFile As String
            'created a LicenseFileData array which is going to store the datalines from license file
            Dim LicenseFileData() As String
            Dim objReader As StreamReader

            Dim iLoc As Integer

            'Declare other variables
            Dim counter As Integer
            Dim iLen As Integer
            Dim update As Boolean
            Dim strData As String
            Dim strLicenseFilePath As String


            strLicenseFilePath = LicenseFilePath
            If File.Exists(strLicenseFilePath) Then
                'creating a stream reader to read the license file
                objReader = File.OpenText(strLicenseFilePath)
                If Not IsNothing(objReader) Then
                    lineFromLicenseFile = objReader.ReadToEnd
                    If Not IsNothing(lineFromLicenseFile) Then
                        iLoc = InStr(1, lineFromLicenseFile, "*/")
                        'lineFromLicenseFile contains data which needs to be splitted
                        strData = Trim(Mid(lineFromLicenseFile, iLoc + 2))
                        LicenseFileData = Split(strData, vbCrLf)
                        objReader.Close()
                    End If
                End If
            End If

            'after upgradation for decrement remaining count use the bellow code
            'to reduce the counter for reccord.

            update = False
            strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmCountRemaining))
            iLen = InStr(1, strData, "=") + 1
            iLoc = InStr(1, strData, "-2")
            strrowtoupdate = Mid(Trim(strData), iLen, iLoc - iLen)
            strrowtoupdate = Replace(strrowtoupdate, vbLf & vbCr, "")
            If StrComp(strrowtoupdate, "-1", CompareMethod.Text) <> 0 Then
                strChar = "1.4=" & mglngRemainingCount - 1 & "-2"
                strChar = Utils.Encrypt(strChar)
                LicenseFileData(EnmLicenseFileSequence.EnmCountRemaining) = strChar
                update = True
            End If
            If update Then
                ReCreateLicenseFile(LicenseFileData)
            End If
        Catch ex As Exception
            Utils.LogException("Validate.UpdateCountLicenseDecrement, " & ex.Source, ex.Message, False)
        End Try

    End Function

    'Checks to see whether trial version is being used. This function returns true when the trial is over or packs are not activated
    Public Shared Function CheckIfTrialVersionUsingTrialFile() As Boolean
        Dim FileManagerObj As FileManager
        Dim bActivatedPack As Boolean
        Try
            Dim dtCurrentDate As Date
            Dim strData As String
            Dim strNewDate As String
            Dim intRemDays As Integer
            Dim strAllowedDays As String

            Dim intLen As Integer
            Dim intLoc As Integer
            Dim strLicenseFilePath As String
            Dim lineFromLicenseFile As String
            Dim LicenseFileData() As String
            Dim objReader As StreamReader

            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            strLicenseFilePath = LicenseFilePath


            If File.Exists(strLicenseFilePath) Then
                'creating a stream reader to read the LicenseFilePath
                objReader = File.OpenText(strLicenseFilePath)
                If Not IsNothing(objReader) Then
                    lineFromLicenseFile = objReader.ReadToEnd
                    If StrComp(lineFromLicenseFile.Trim, "", CompareMethod.Text) <> 0 Then
                        intLoc = InStr(1, lineFromLicenseFile, "*/")
                        'lineFromLicenseFile contains data which needs to be splitted
                        strData = Trim(Mid(lineFromLicenseFile, intLoc + 2))
                        LicenseFileData = Split(strData, vbCrLf)
                        objReader.Close()
                    Else
                        MsgBox("No data in file.")
                        Exit Function
                    End If
                End If

                'Fetch the dates from array.
                strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmInstalldate))
                intLen = InStr(1, strData, "=") + 1
                intLoc = InStr(1, strData, "-2")
                strNewDate = Mid(Trim(strData), intLen, intLoc - intLen)

                'here we're fetching the Remaining count value from array.
                strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmCountRemaining))
                intLen = InStr(1, strData, "=") + 1
                intLoc = InStr(1, strData, "-2")
                mglngRemainingCount = Mid(Trim(strData), intLen, intLoc - intLen)

                'fetch the Interactivities
                strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmInteractivity))
                intLoc = InStr(1, UCase(strData), "ACT")
                If intLoc <> 0 Then
                    intLen = InStr(1, strData, "=") + 1
                    intLoc = InStr(1, strData, " ")
                    mglngInteractivitiesAllowed = CLng(Mid(strData, intLen, intLoc - intLen))
                End If

                If UBound(LicenseFileData) >= EnmLicenseFileSequence.EnmNFR Then
                    strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmNFR))
                    intLoc = InStr(1, UCase(strData), "PARTNER@")
                    If intLoc > 0 Then
                        mgbNFR = True
                    Else
                        mgbNFR = False
                    End If
                Else
                    mgbNFR = False
                End If

                'Checks whether the license is a trial version or not
                If StrComp(Replace(strNewDate, vbLf & vbCr, ""), "-1", CompareMethod.Text) <> 0 Then
                    'Check if the trial period is expired by comparing today and the filled Install date in the license file
                    If CheckDate(strNewDate) = False Then
                        'Trial period is already over
                        mglngRemainingDays = -1
                        Return True
                    Else
                        'Calls a private function to update the install date in the license file.
                        UpdateDtLiscense(LicenseFileData)

                        'Allowed days for the trial version, fetched from the license file
                        strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmDays))
                        intLoc = InStr(1, UCase(strData), "DAYS")
                        If intLoc <> 0 Then
                            intLen = InStr(1, strData, "=") + 1
                            intLoc = InStr(1, strData, " ")
                            strAllowedDays = Mid(strData, intLen, intLoc - intLen)
                        Else
                            'Trial period is already over
                            mglngRemainingDays = -1
                            Return True
                        End If

                        'Check if the trial period is over by comparing today to the installdate and allowed days.
                        'If mdiffdays is more than the allowed days then trial period is over
                        If CheckForNotExpire(strAllowedDays) = False Then
                            'Trial period is already over
                            mglngRemainingDays = -1
                            'Return that the trial period is over
                            Return True
                        End If

                        'Calculates the remaining days of the trial period
                        mglngRemainingDays = CStr(strAllowedDays - mDiffDays)
                        'if mglngRemainingDays < 0 then the trial period is over
                        If mglngRemainingDays < 0 Then
                            'update the install date in the license file with current date
                            UpdateDtLiscense(LicenseFileData)
                        End If

                    End If
                Else
                    'if the license file is trial write to HKEY then update
                    'the count and days attributes in registry
                    If WriteToRegistry(LicenseFileData) = False Then
                        MsgBox("Failed to write registry value", 16, Utils.GetString(101))
                    End If
                End If
            Else
                'Write the registry with invalid license details
                If WriteToRegistry(LicenseFileData) = False Then
                    MsgBox("Failed to write registry value", 16, Utils.GetString(101))
                End If
            End If
            bActivatedPack = False
            FileManagerObj = New FileManager
            FileManagerObj.ReadPacks()
            If FileManagerObj.NonActivatedPacks.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Utils.LogException("Validate.CheckIfTrialVersionUsingTrialFile, " & ex.Source, ex.Message, False)
            CheckIfTrialVersionUsingTrialFile = False
        End Try

    End Function

    'Checks to see whether trial version is being used. This function returns true for a trial version
    Public Shared Function CheckIfTrialVersion() As Boolean
        Try
            Dim intLen As Integer
            Dim intLoc As Integer
            Dim strData As String, strNewDate As String, strTest As String, strLicenseFilePath As String

            Dim lineFromLicenseFile As String
            Dim LicenseFileData() As String
            Dim objReader As StreamReader
            'these are going to store the license file datalines

            'Declare variables
            Dim strAllowedDays As String
            Dim intRemDays As Integer, intAllowedDays As Integer

            Dim dtCurrentDate As Date
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            strLicenseFilePath = LicenseFilePath


            If File.Exists(strLicenseFilePath) Then
                'creating a stream reader to read the LicenseFilePath
                objReader = File.OpenText(strLicenseFilePath)
                If Not IsNothing(objReader) Then
                    lineFromLicenseFile = objReader.ReadToEnd
                    If StrComp(lineFromLicenseFile.Trim, "", CompareMethod.Text) <> 0 Then
                        intLoc = InStr(1, lineFromLicenseFile, "*/")
                        'lineFromLicenseFile contains data which needs to be splitted
                        strData = Trim(Mid(lineFromLicenseFile, intLoc + 2))
                        LicenseFileData = Split(strData, vbCrLf)
                        objReader.Close()
                    Else
                        MsgBox("No data in file.")
                        Exit Function
                    End If

                End If


                'Fetch the dates from array.
                strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmInstalldate))
                intLen = InStr(1, strData, "=") + 1
                intLoc = InStr(1, strData, "-2")
                strNewDate = Mid(Trim(strData), intLen, intLoc - intLen)
                'here we're fetching the Remaining count value from array.
                strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmCountRemaining))
                intLen = InStr(1, strData, "=") + 1
                intLoc = InStr(1, strData, "-2")
                mglngRemainingCount = Mid(Trim(strData), intLen, intLoc - intLen)

                'fetch the Interactivities
                strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmInteractivity))
                intLoc = InStr(1, UCase(strData), "ACT")
                If intLoc <> 0 Then
                    intLen = InStr(1, strData, "=") + 1
                    intLoc = InStr(1, strData, " ")
                    mglngInteractivitiesAllowed = CLng(Mid(strData, intLen, intLoc - intLen))
                End If

                If UBound(LicenseFileData) >= EnmLicenseFileSequence.EnmNFR Then
                    strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmNFR))
                    intLoc = InStr(1, UCase(strData), "PARTNER@")
                    If intLoc > 0 Then
                        mgbNFR = True
                    Else
                        mgbNFR = False
                    End If
                Else
                    mgbNFR = False
                End If

                If StrComp(Replace(strNewDate, vbLf & vbCr, ""), "-1", CompareMethod.Text) <> 0 Then
                    'Check if the trial period is expired by comparing today and the filled Install date in the license file
                    If CheckDate(strNewDate) = False Then
                        'Trial period is already over
                        mglngRemainingDays = -1
                        Return True
                    Else
                        'It is indeed a Trial version.
                        CheckIfTrialVersion = True

                        'update the install date in the license file with current date
                        UpdateDtLiscense(LicenseFileData)

                        'Allowed days for the trial version, fetched from the license file
                        strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmDays))
                        intLoc = InStr(1, UCase(strData), "DAYS")
                        If intLoc <> 0 Then
                            intLen = InStr(1, strData, "=") + 1
                            intLoc = InStr(1, strData, " ")
                            strAllowedDays = Mid(strData, intLen, intLoc - intLen)
                        Else
                            'Trial period is already over
                            mglngRemainingDays = -1
                            Return True
                        End If

                        'Check if the trial period is over by comparing today to the installdate and allowed days.
                        'If mdiffdays is more than the allowed days then trial period is over
                        If CheckForNotExpire(strAllowedDays) = False Then
                            'Trial period is already over
                            mglngRemainingDays = -1
                            'Return that the trial period is over
                            Return True
                        End If

                        'Calculates the remaining days of the trial period
                        mglngRemainingDays = CStr(strAllowedDays - mDiffDays)
                        'if mglngRemainingDays < 0 then the trial period is over
                        If mglngRemainingDays < 0 Then
                            'update the install date in the license file with current date
                            UpdateDtLiscense(LicenseFileData)
                        End If

                    End If
                Else
                    CheckIfTrialVersion = False
                    'if the license file is trial writes to HKEY
                    'then update the count and days attributes in registry
                    If WriteToRegistry(LicenseFileData) = False Then
                        MsgBox("Failed to write registry value", 16, Utils.GetString(101))
                    End If
                End If
            Else
                CheckIfTrialVersion = False
                'Write the registry with invalid license details
                If WriteToRegistry(LicenseFileData) = False Then
                    MsgBox("Failed to write registry value", 16, Utils.GetString(101))
                End If
            End If
        Catch ex As Exception
            Utils.LogException("Validate.CheckIfTrialVersion, " & ex.Source, ex.Message, False)
        End Try

    End Function

    '*******************************************************************************************
    'Routine:                   ReCreateLicenseFile
    'Description:               This private function is used to recreate the license
    '                           file after updating the dtinstalldate value.
    'Called By:                 Validate.vb    UpdateDtLiscense()
    'Input:                     ArrayList value
    'Output:                    Recreate LicenseFile
    '*******************************************************************************************
    Private Shared Sub ReCreateLicenseFile(ByRef prmsAry() As String)
        Dim FS As FileStream
        Dim objReader As StreamWriter
        Dim strLicenseFilePath As String
        Dim strLicenseBakFilePath As String
        Try


            Dim bFile As Boolean
            Dim i As Integer


            strLicenseFilePath = LicenseFilePath
            strLicenseBakFilePath = AllUsersApplicationDataPath & "\" & SuiteActivation.Utils.GetStringForBrilanix("ApplicationName") & "\Interactivities\EABlicense_bak.dat"
            If File.Exists(strLicenseFilePath) Then
                File.Copy(strLicenseFilePath, strLicenseBakFilePath, True)
                File.Delete(strLicenseFilePath)
            End If

            FS = File.Open(strLicenseFilePath, FileMode.OpenOrCreate)
            File.SetAttributes(strLicenseFilePath, FileAttributes.Normal)
            FS.Close()

            'To write the firstline separately only one time.
            objReader = New StreamWriter(strLicenseFilePath, True)
            objReader.Write("/*********Do not delete this file********/" & vbCrLf)

            'To write rest of the data to the license file.
            For i = 1 To UBound(prmsAry) - 1
                objReader.Write(prmsAry(i) & vbCrLf)
            Next
            objReader.Close()
            If File.Exists(strLicenseFilePath) Then
                File.Delete(strLicenseBakFilePath)
            End If

            If WriteToRegistry(prmsAry) = False Then
                MsgBox("Failed to write registry value", 16, Utils.GetString(101))
            End If
        Catch ex As Exception
            If File.Exists(strLicenseFilePath) Then
                File.Delete(strLicenseFilePath)
            End If
            File.Copy(strLicenseBakFilePath, strLicenseFilePath, True)
            File.Delete(strLicenseBakFilePath)
            Utils.LogException("Validate.ReCreateLicenseFile, " & ex.Source, ex.Message, False)
        Finally
            If Not IsNothing(FS) Then FS = Nothing
            If Not IsNothing(objReader) Then objReader = Nothing
        End Try
    End Sub

    'Function to check whether the trial period is over
    Private Shared Function CheckDate(ByRef psDate As String) As Boolean
        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            psDate = Replace(psDate, "/", "-")
            Dim aryDate() As String = Split(psDate, "-")
            Dim dtStartDate As Date = New Date(aryDate(2), aryDate(0), aryDate(1))
            Dim dtEndDate As Date = Today.Date

            'check the Exit date with today date;
            If dtEndDate < dtStartDate Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Utils.LogException("Validate.CheckDate, " & ex.Source, ex.Message, False)
        End Try

    End Function

    'Function to assign current date to install date
    Private Shared Function UpdateDtLiscense(ByRef prmsAry() As String)
        Try
            Dim iLen As Integer
            Dim iLoc As Integer
            Dim strTestDate As String
            Dim strdate As String
            Dim strChar As String
            Dim ChangedInLicense As Boolean
            ChangedInLicense = False

            'Declare other variables
            Dim strMonth As String, strDay As String, strYear As String

            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")

            strTestDate = Decrypt(prmsAry(EnmLicenseFileSequence.EnmMacAddress))
            iLoc = InStr(1, strTestDate, "$")
            If iLoc > 0 Then
                strTestDate = Left(strTestDate, iLoc - 1)
            End If

            'Fetch the dates from array.
            strdate = Decrypt(prmsAry(EnmLicenseFileSequence.EnmInstalldate))
            iLen = InStr(1, strdate, "=") + 1
            iLoc = InStr(1, strdate, "-2")
            strdate = Mid(Trim(strdate), iLen, iLoc - iLen)
            strdate = Replace(strdate, vbLf & vbCr, "")

            If StrComp(strdate, "-1", CompareMethod.Text) <> 0 Then 'if -1 found, then trial period is already over
                'assign installdate with current date 
                strDay = Today.Day
                strMonth = Today.Month
                strYear = Today.Year

                strChar = "1.5=" & CStr(strMonth) & "/" & CStr(strDay) & "/" & CStr(strYear) & "-2"
                strChar = Utils.Encrypt(strChar)
                prmsAry(EnmLicenseFileSequence.EnmInstalldate) = strChar
                ChangedInLicense = True
            End If
            If ChangedInLicense = True Then
                ReCreateLicenseFile(prmsAry)
            End If
        Catch ex As Exception
            Utils.LogException("Validate.UpdateDtLiscense, " & ex.Source, ex.Message, False)
        End Try

    End Function

    'Function to return boolean value on the basis of current date and install date
    Private Shared Function CheckForNotExpire(ByRef psDate As String) As Boolean
        Try
            'Declare variables
            Dim strStartDate As String
            Dim aryStartDate() As String
            Dim intDays As Short

            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            'Fetching the Installdate from registry
            strStartDate = GetStringValue(SuiteActivation.Utils.GetStringForBrilanix("Registry_Key_Path") & "\" & SuiteActivation.Utils.GetStringForBrilanix("ApplicationName"), "ActivityBuilderKey")
            aryStartDate = Split(strStartDate, "-")
            Dim dtStartDate As Date = New Date(CInt(aryStartDate(2)), CInt(aryStartDate(0)), CInt(aryStartDate(1)))
            Dim dtEndDate As Date = Today

            intDays = CShort(psDate)

            'match the current date with install date.
            If dtEndDate < dtStartDate Then
                Return False
            End If

            'Calculate the difference between install date and other date IN DAYS 
            mDiffDays = dtEndDate.ToOADate - dtStartDate.ToOADate
            If mDiffDays > intDays Then
                Return False
            Else
                'if everything is verified it is not expired.
                Return True
            End If
        Catch ex As Exception
            Utils.LogException("Validate.CheckForNotExpire, " & ex.Source, ex.Message, False)
        End Try

    End Function

    'Function to fetch the .Net key from registry
    Private Shared Function GetStringValue(ByRef SubKey As String, ByRef Entry As String) As String
        Try


            Dim Regis As RegistryKey = Registry.LocalMachine
            Dim ScanKey As RegistryKey = Registry.LocalMachine.OpenSubKey(SubKey)
            Dim sPath As String

            'Open the sub-key.

            If Not IsNothing(ScanKey) Then
                sPath = ScanKey.GetValue(Entry)
            Else
                MsgBox(Utils.GetString(172))
                Exit Function
            End If
            Return sPath
        Catch ex As Exception
            Utils.LogException("Validate.GetStringValue, " & ex.Source, ex.Message, False)
        End Try
    End Function

    'Function to validate license
    Public Shared Function IsValidateLicense() As Boolean
        Dim clsFileManager As New FileManager()
        Try
            Dim DWObj As SuiteActivation.DeactivationWizard
            Dim blnCheckLicense As Boolean
            'Product.ID changes for checking license file path 

            blnCheckLicense = False
            If CheckProductId() = True Then
                blnCheckLicense = True
                If clsFileManager.IsFileEntryPresent("DeactivationRequest") Then
                    MsgBox(Utils.GetString(251), 64 + 0, Utils.GetString(101))
                    DWObj = New SuiteActivation.DeactivationWizard
                    DWObj.ShowDialog(GardaTia.Resources.ResourceHandler.GetPowerPointIWin32Window())
                    If clsFileManager.IsFileEntryPresent("DeactivationRequest") Then
                        blnCheckLicense = False
                    Else
                        blnCheckLicense = True
                    End If
                End If
            Else
                blnCheckLicense = False
                MsgBox(Utils.GetString(176), 16, Utils.GetString(101))
            End If
            Return blnCheckLicense
        Catch ex As Exception
            Utils.LogException("Validate.IsValidateLicense, " & ex.Source, ex.Message, False)
        Finally
            clsFileManager = Nothing
        End Try

    End Function

    'for write to registry
    Public Shared Function WriteToRegistry(ByRef regData() As String) As Boolean
        Try
            WriteToRegistry = True
        Catch ex As Exception
            Utils.LogException("Validate.WriteToRegistry, " & ex.Source, ex.Message, False)
        End Try

    End Function

    '' --------------------------------------------------------------------------
    '' NAME:       MainInvoke
    '' TYPE:       Private
    '' PURPOSE:    Please Don't Modify this portion Of Code.
    '' --------------------------------------------------------------------------

    '''<exclude />
    ''' <summary>
    ''' This function is invoked from Main 
    ''' </summary>
    ''' <remarks>
    ''' This function checks whether the trial period is over or not.
    ''' It checks for license file existence.
    ''' Form TrialExpiry is invoked here.
    ''' </remarks>
    Public Shared Sub MainInvoke()
        Dim lstrFileName As String
        Try

            Utils.mgMainInvokeType = Utils.TrialOptions.enumTrialAll

            If Validate.CheckLicenseFileExists = False Then
                'Make temp file instead of terminating calling application object
                lstrFileName = Utils.mgstrActivityBuilderPath & "Cancel.txt"
                System.IO.File.Create(lstrFileName)
            Else
                If CheckIfTrialVersion() = True Then
                    Utils.Resale = False
                    frmTrialBelrivo.DefInstance.ShowDialog(GardaTia.Resources.ResourceHandler.GetPowerPointIWin32Window())
                End If
            End If

        Catch ex As Exception
            Utils.LogException("Validate.MainInvoke, " & ex.Source, ex.Message, False)
        End Try
    End Sub
    Public Shared Sub MainInvoke(ByVal invokeType As Utils.TrialOptions)
        Dim lstrFileName As String
        Try

            Utils.mgMainInvokeType = invokeType

            If Validate.CheckLicenseFileExists = False Then
                'Make temp file instead of terminating calling application object
                lstrFileName = Utils.mgstrActivityBuilderPath & "Cancel.txt"
                System.IO.File.Create(lstrFileName)
            Else
                If CheckIfTrialVersion() = True Then
                    Utils.Resale = False
                    frmTrialBelrivo.DefInstance.ShowDialog(GardaTia.Resources.ResourceHandler.GetPowerPointIWin32Window())
                End If
            End If

        Catch ex As Exception
            Utils.LogException("Validate.MainInvoke, " & ex.Source, ex.Message, False)
        End Try
    End Sub


    'new function to check registered machine
    Public Shared Function CheckProductId() As Boolean
        Dim gblnValidLicense As Boolean
        Dim strProductId As String 'store current product id
        Dim objRegKey As Microsoft.Win32.RegistryKey
        Dim clsFileManager As New FileManager()
        Try

            objRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion", False)

            gblnValidLicense = False
            If Not IsNothing(objRegKey) Then
                'gets current machine product id from registry
                strProductId = objRegKey.GetValue("ProductId")
                If Not clsFileManager.IsFileEntryPresent("MagicNo") Then
                    If Not clsFileManager.UpdateFileEntry("MagicNo", strProductId) Then
                    End If
                End If
                'compares if the registered product is same as now
                If StrComp(clsFileManager.ReadFileEntry("MagicNo"), strProductId, CompareMethod.Text) = 0 Then
                    gblnValidLicense = CheckValidEABLicense()
                End If
            End If
            If gblnValidLicense Then
                If clsFileManager.VerifySessionID Then
                    gblnValidLicense = True
                Else
                    gblnValidLicense = False
                End If
            End If
            Return gblnValidLicense
        Catch ex As Exception
            Utils.LogException("Validate.CheckProductId, " & ex.Source, ex.Message, False)
        Finally
            clsFileManager = Nothing
        End Try
    End Function

    'Function to check validity for the given EAB license file 
    Public Shared Function CheckValidEABLicense() As Boolean
        Dim FileManagerObj As FileManager
        Try
            Dim blnLicenseExists As Boolean
            Dim i As Integer = 0
            Dim strFileName As String
            Dim objReader As StreamReader
            Dim LineFromLicense As String
            Dim blnValidLicense As Boolean
            blnLicenseExists = False
            strFileName = AllUsersApplicationDataPath & "\" & SuiteActivation.Utils.GetStringForBrilanix("ApplicationName") & "\Interactivities\" & SuiteActivation.Utils.GetStringForBrilanix("Software_EABFileName")
            'If abcd.eab file exists in interactivities folder... 
            If Not File.Exists(strFileName) Then
                Return False
            Else
                FileManagerObj = New FileManager
                FileManagerObj.ReadPacks()
                For i = 0 To FileManagerObj.NonActivatedPacks.Length - 1
                    blnLicenseExists = True
                Next
                If Not blnLicenseExists Then
                    For i = 0 To FileManagerObj.NonActivatedPacks.Length - 1
                        blnLicenseExists = True
                    Next
                End If
                If blnLicenseExists Then
                    objReader = File.OpenText(strFileName)
                    If Not IsNothing(objReader) Then
                        'Checks whether the license is valid
                        LineFromLicense = objReader.ReadLine
                        While Not LineFromLicense Is Nothing
                            LineFromLicense = objReader.ReadLine
                            If LineFromLicense Is Nothing Then
                                Exit While
                            End If
                            If (LineFromLicense.Trim.StartsWith("15084B05F0DA8834B149BDC3708339C4")) Then
                                blnValidLicense = True
                                Exit While
                            ElseIf (LineFromLicense.Trim.StartsWith("C490A4B351490C0720D711D6C3AD9E37")) Then
                                blnValidLicense = True
                                Exit While
                            End If
                        End While
                        objReader.Close()
                    End If

                    If blnValidLicense = False Then
                        Return False
                    End If
                Else
                    Return True
                End If
                Return True
            End If
        Catch ex As Exception
            Utils.LogException("Validate.CheckValidEABLicense, " & ex.Source, ex.Message, False)
        Finally
            If Not IsNothing(FileManagerObj) Then
                FileManagerObj = Nothing
            End If
        End Try
    End Function


    'if the given pack is activated or not
    Public Shared Function IsPackActivated(ByVal prmsPackName As String, ByRef prmbInValidExtendedDays As Boolean) As Boolean
        Dim FileManagerObj As FileManager
        Dim intIterator As Integer
        Dim dtExtendedDaysStart As Date
        Dim intExtendedDays As Integer
        Dim blnPackActivated As Boolean
        prmbInValidExtendedDays = True
        Try
            'JIRA EAB-3325 - Fix the timebomb
            blnPackActivated = False
            FileManagerObj = New FileManager
            FileManagerObj.ReadPacks()
            'check if given pack is activated or not         
            For intIterator = 0 To FileManagerObj.NonDeactivatedPacks.Length - 1
                If StrComp(FileManagerObj.NonDeactivatedPacks(intIterator), prmsPackName, 0) = 0 Then
                    blnPackActivated = True
                End If
            Next
            'return if the pack is activated or not in case of personal machine
            If blnPackActivated Then
                'read the pack paid or not, if paid read the extended dates for server machine
                If FileManagerObj.ReadPackPaid(prmsPackName) Then
                    If FileManagerObj.IsFileEntryPresent("Extended_Days") Then
                        intExtendedDays = FileManagerObj.ReadFileEntry("Extended_Days")
                        If intExtendedDays > 0 Then
                            dtExtendedDaysStart = FileManagerObj.ReadFileEntry("Extended_Start_Date")
                            If CDate(Now.ToShortDateString) > dtExtendedDaysStart Then
                                intIterator = 0
                                Do
                                    intIterator = intIterator + 1
                                    intExtendedDays = intExtendedDays - 1
                                    dtExtendedDaysStart = dtExtendedDaysStart.AddDays(1)
                                Loop While CDate(Now.ToShortDateString) > dtExtendedDaysStart
                                If intExtendedDays <= 0 Then
                                    prmbInValidExtendedDays = True 'if extended days are over
                                    FileManagerObj.UpdateFileEntry("Extended_Days", "0")
                                Else
                                    prmbInValidExtendedDays = False
                                    FileManagerObj.UpdateFileEntry("Extended_Start_Date", Now.ToShortDateString)
                                    FileManagerObj.UpdateFileEntry("Extended_Days", intExtendedDays)
                                End If
                            Else
                                If CDate(Now.ToShortDateString) = dtExtendedDaysStart Then
                                    prmbInValidExtendedDays = False 'Check and return false if startDate and current date are same.
                                Else
                                    prmbInValidExtendedDays = True
                                End If
                            End If

                        Else
                            If FileManagerObj.ReadFileEntry("Extended_Start_Date") = "NA" And Convert.ToInt32(FileManagerObj.ReadFileEntry("Extended_Days")) = 0 Then
                                prmbInValidExtendedDays = False 'check and returns false when extended days are 0 for first time.
                            Else
                                prmbInValidExtendedDays = True
                            End If
                        End If
                    Else
                        prmbInValidExtendedDays = False
                    End If
                Else
                    prmbInValidExtendedDays = False
                End If
            Else
                prmbInValidExtendedDays = False
            End If
            Return blnPackActivated
        Catch ex As Exception
            Utils.LogException("Validate.IsPackActivated, " & ex.Source, ex.Message, False)
        Finally
            If Not IsNothing(FileManagerObj) Then
                FileManagerObj = Nothing
            End If
        End Try

    End Function

    'function to verify max days of nonportable installation
    Public Shared Function GetMaxNumberOfDays() As Integer
        Try
            Dim intLen As Integer
            Dim intLoc As Integer
            Dim strData As String
            Dim strLicenseFilePath As String
            Dim lineFromLicenseFile As String
            Dim LicenseFileData() As String
            Dim objReader As StreamReader
            Dim strMaxDays As String
            Dim intMaxDays As Integer

            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")

            strLicenseFilePath = LicenseFilePath

            If File.Exists(strLicenseFilePath) Then
                'creating a stream reader to read the LicenseFilePath
                objReader = File.OpenText(strLicenseFilePath)
                If Not IsNothing(objReader) Then
                    lineFromLicenseFile = objReader.ReadToEnd
                    If Not IsNothing(lineFromLicenseFile) Then
                        intLoc = InStr(1, lineFromLicenseFile, "*/")
                        'lineFromLicenseFile contains data which needs to be splitted
                        strData = Trim(Mid(lineFromLicenseFile, intLoc + 2))
                        LicenseFileData = Split(strData, vbCrLf)
                        objReader.Close()
                    End If
                End If
                'fetch the max no of days
                strData = Decrypt(LicenseFileData(EnmLicenseFileSequence.EnmDays))
                intLoc = InStr(1, strData, "=")
                strData = strData.Substring(intLoc, 2)
                intMaxDays = CInt(strData)
                GetMaxNumberOfDays = intMaxDays
            Else

            End If
        Catch ex As Exception
            Utils.LogException("Validate.GetMaxNumberOfDays, " & ex.Source, ex.Message, False)
        End Try


    End Function

End Class
