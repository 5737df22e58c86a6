Imports Microsoft.Win32
Imports System.Xml

Public Class Utils

    Private Const CLASSNAME As String = "Utils"

    Public Shared mgstrActivityBuilderPath As String
    Public Shared mgstrLicenseFilePath As String

    Public Shared mglngRemainingDays As Long
    Public Shared mglngRemainingCount As Long
    Public Shared mglngInteractivitiesAllowed As Long
    Public Shared mgbCheckExpiry As Boolean
    Public Shared mgbTrialVersion As Boolean
    Public Shared mgbFormClosed As Boolean
    Public Shared mgbResale As Boolean
    Public Shared mgMainInvokeType As TrialOptions
    Public Shared mgbIsDeactivationReqPresent As Boolean
    Public Shared mgbIsEvalutionPeriodExpired As Boolean
    Public Shared mgstrPackName As String
    Public Shared mgstrEssentialPackName As String

    Public Const mgOk As String = "OK"
    Public Const mgCancel As String = "CANCEL"

    'Registry key to check whether an Acrobat Reader is present or not 
    Const AcrobatReader = "SOFTWARE\Adobe\Acrobat Reader"

    ' Path to find information related to the user 
    Public Shared AllUsersApplicationDataPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    Public Shared UserApplicationData As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

    Private Declare Function bf_StringEnc Lib "di_Blowfish.dll" (ByRef aResult As Byte, _
                                                                ByRef aData As Byte, _
                                                                ByVal lngDataLen As Integer, _
                                                                ByRef aKey As Byte, _
                                                                ByVal lngKeyLen As Integer) As Integer

    Private Declare Function bf_StringDec Lib "di_Blowfish.dll" (ByRef aResult As Byte, _
                                                                ByRef aData As Byte, _
                                                                ByVal lngDataLen As Integer, _
                                                                ByRef aKey As Byte, _
                                                                ByVal lngKeyLen As Integer) As Integer

    Private Shared myManager As System.Resources.ResourceManager = New System.Resources.ResourceManager("QuaneFen.Resource", System.Reflection.Assembly.GetExecutingAssembly)

    Public Shared mgbValidInstallation As Boolean = True
    Public Shared mgbIsCorePackActivated As Boolean = True
    Enum TrialOptions
        enumTrialAll = 0
        enumTrialDays = 1
        enumTrialCount = 2
    End Enum

    Shared Property InteractivityBuilderPath() As String
        Get
            Return mgstrActivityBuilderPath
        End Get
        Set(ByVal Value As String)
            mgstrActivityBuilderPath = Value
        End Set
    End Property
    Shared Property LicenseFilePath() As String
        Get
            Return mgstrLicenseFilePath
        End Get
        Set(ByVal Value As String)
            mgstrLicenseFilePath = Value
        End Set
    End Property

    Shared Property Resale() As Boolean
        Get
            Return mgbResale
        End Get
        Set(ByVal Value As Boolean)
            mgbResale = Value
        End Set
    End Property

    ' Method for logging the exception.
    Public Shared Function LogException(ByVal pstrErrorSource As String, ByVal pstrErrorDescription As String, _
                                 Optional ByVal pbRaiseEexception As Boolean = False) As Boolean

        Const ERROR_LOG_FILE_NAME As String = "IB_ErrorLog.txt"
        Dim strLogFilePath As String
        Dim strErrorOccuranceTime As String
        Dim ErrorFileStream As System.IO.StreamWriter

        strLogFilePath = AllUsersApplicationDataPath & "\" & SuiteActivation.Utils.GetStringForBrilanix("ApplicationName") & "\" & ERROR_LOG_FILE_NAME
        strErrorOccuranceTime = System.DateTime.Now.Day.ToString() & "/" & System.DateTime.Now.Month.ToString & "/" & System.DateTime.Now.Year.ToString & " " & System.DateTime.Now.ToShortTimeString
        If System.IO.File.Exists(strLogFilePath) Then
            ErrorFileStream = System.IO.File.AppendText(strLogFilePath)
        Else
            ErrorFileStream = System.IO.File.CreateText(strLogFilePath)
        End If

        ErrorFileStream.WriteLine("Error occured on : " & strErrorOccuranceTime)
        ErrorFileStream.WriteLine("Source : " & pstrErrorSource)
        ErrorFileStream.WriteLine("Error Description : " & pstrErrorDescription & vbCrLf)

        ErrorFileStream.Close()
        ErrorFileStream = Nothing

    End Function

    '  This method takes a string Id as input and get the corresponding string from the String Table
    Public Shared Function GetString(ByRef pId As Integer) As String

        Dim strStringName As String
        Try
            strStringName = myManager.GetString("str" & CStr(pId))
        Catch ex As Exception
            LogException(CLASSNAME & "." & "GetString" & ", " & ex.Source, ex.Message)
        End Try

        Return strStringName

    End Function

    'Sets path variables 
    Shared Function SetPathVariables() As Boolean
        '****************************************************************************************
        ' Function name    :  SetPathVariables
        ' Parameters       :  None
        ' Return value     :  Boolean
        ' Dependencies     :  GetStringForBrilanix
        '
        ' Description      :  Sets path variables
        '****************************************************************************************

        Try
            mgstrLicenseFilePath = AllUsersApplicationDataPath & "\" & SuiteActivation.Utils.GetStringForBrilanix("ApplicationName") & "\Interactivities\" & SuiteActivation.Utils.GetStringForBrilanix("Software_EABFileName")
            Return True
        Catch ex As Exception
            LogException("Utils.SetPathVariables" & ", " & ex.Source, ex.Message)
        End Try
    End Function

    'Start quickstart guide
    Shared Sub StartQuickStartGuide()
        '****************************************************************************************
        ' Function name    :  StartQuickStartGuide
        ' Parameters       :  None
        ' Return value     :  None
        '
        ' Description      :  Starts quickstart guide
        '****************************************************************************************

        Dim strQuickStart As String

        Try
            If (GetAcrobatReaderValue(AcrobatReader)) Then
                Cursor.Current = Cursors.WaitCursor

                strQuickStart = Chr(34) & mgstrActivityBuilderPath & "Images\Telterix Interactivity Builder Quick Start.pdf" & Chr(34)

                Shell(Chr(34) & mgstrActivityBuilderPath & "Images\iexplore.exe" & Chr(34) & " " & strQuickStart, AppWinStyle.NormalFocus)

                Cursor.Current = Cursors.Default
            Else
                MsgBox(Utils.GetString(171), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, GetString(101))
                Exit Sub
            End If
        Catch ex As Exception
            LogException("Utils.StartQuickStartGuide" & ", " & ex.Source, ex.Message)
        End Try

    End Sub

    '' Function used to get the value of the Acrobat reader key in the registry
    Public Shared Function GetAcrobatReaderValue(ByRef SubKey As String) As Boolean
        '****************************************************************************************
        ' Function name    :  GetAcrobatReaderValue
        ' Parameters       :  Byref SubKey as string
        ' Return value     :  boolean 
        '
        ' Description      :  function used to get the value of the Acrobat reader key in the registry
        '****************************************************************************************


        Try
            Dim RegistryKey As RegistryKey
            Dim bRegValueExists As Boolean = False
            RegistryKey = Registry.LocalMachine.OpenSubKey(SubKey)
            If Not (IsNothing(RegistryKey)) Then
                bRegValueExists = True
            Else
                bRegValueExists = False
            End If
            Return bRegValueExists
        Catch ex As Exception
            LogException(CLASSNAME & "." & "GetAcrobatReaderValue" & ", " & ex.Source, ex.Message)
        End Try

    End Function


    Public Shared Function GetAddrUrl(ByVal prmsFileName As String) As Boolean
        '****************************************************************************************
        ' Function name    :  GetAddrUrl
        ' Parameters       :  prmsFileName As String
        ' Return value     :  boolean 
        '
        ' Description      :  Reads the company address, buy URL and newsletter URL from the given file
        '****************************************************************************************

        Dim i As Integer
        Dim strLine As String
        Dim bParentCompanyStart As Boolean
        Dim bProductNewsURlStart As Boolean
        Dim strParentCompany As String
        Dim strBuyUrl As String
        Dim strDecryptedStr As String
        Dim j As Integer
        Dim strProductNewsUrl As String
        Dim iKeyCount As Integer
        Dim GetsDataStream As System.IO.StreamReader

        Try
            If System.IO.File.Exists(prmsFileName) Then
                GetsDataStream = System.IO.File.OpenText(prmsFileName)

                If Not IsNothing(GetsDataStream) Then

                    ' Read all the text from the file
                    strLine = GetsDataStream.ReadToEnd()

                    ' Close the reading stream
                    GetsDataStream.Close()
                    strLine = Replace(strLine, vbLf, "")

                    ' Tokenize the file into the array
                    Dim arrTokens() As String = Split(strLine, vbCr)

                    ' Lets read the tokens and get the value form it
                    strParentCompany = ""
                    strBuyUrl = ""
                    If UBound(arrTokens) > 0 Then

                        For i = 0 To UBound(arrTokens) - 1
                            If arrTokens(i) <> "" Then

                                'Decrypt the Str and set it to the variables 
                                strDecryptedStr = Decrypt(arrTokens(i))

                                'Adding String to "CompAddr"
                                If InStr(1, strDecryptedStr, "URL") Then
                                    bParentCompanyStart = True
                                    Exit For
                                Else
                                    strParentCompany = strParentCompany & strDecryptedStr
                                End If 'End of if reading "CompAddr" Ends here
                            End If

                        Next i

                        If bParentCompanyStart Then
                            iKeyCount = i + 1

                            For j = iKeyCount To UBound(arrTokens) - 1
                                If arrTokens(j) <> "" Then

                                    'Decrypt the Str and set it to the variables 
                                    strDecryptedStr = Decrypt(arrTokens(j))

                                    'Adding String to "BuyURL"
                                    If InStr(1, strDecryptedStr, "NewsletterURL") Then
                                        bProductNewsURlStart = True
                                        Exit For
                                    Else
                                        strBuyUrl = strBuyUrl & strDecryptedStr
                                    End If 'End of if reading "BuyURL"
                                End If
                            Next j
                        End If

                        If (bProductNewsURlStart) Then
                            iKeyCount = j + 1
                            For j = iKeyCount To UBound(arrTokens) - 1
                                If arrTokens(j) <> "" Then

                                    'Decrypt the Str and set it to the variables 
                                    strDecryptedStr = Decrypt(arrTokens(j))

                                    'Adding String to "NewsletterURL"
                                    strProductNewsUrl = strProductNewsUrl & strDecryptedStr

                                End If 'End of if reading "NewsletterURL"
                            Next j
                        End If

                        frmTrialBelrivo.DefInstance.CompAddr = strParentCompany
                        frmTrialBelrivo.DefInstance.BuyUrl = strBuyUrl
                        frmTrialBelrivo.DefInstance.NewsLetterUrl = strProductNewsUrl
                    End If
                End If

            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            LogException(CLASSNAME & "." & "GetAddrUrl" & ", " & ex.Source, ex.Message)
        Finally
        End Try

    End Function


    '' Utility to show TPI doc
    Public Shared Sub ShowTPIDocument()
        '****************************************************************************************
        ' Function name    :  ShowTPIDocument
        ' Parameters       :  none
        ' Return value     :  none
        '
        ' Description      :  Utility to show TPI doc
        '****************************************************************************************

        Try
            Shell(InteractivityBuilderPath & "images\iexplore.exe " & GetString(193), AppWinStyle.NormalFocus)
        Catch ex As Exception
            LogException(CLASSNAME & "." & "ShowTPIDocument" & ", " & ex.Source, ex.Message)
        Finally
        End Try

    End Sub

    '' Utility to view Adobe Flash player settings
    Public Shared Sub ShowFlashPlayerSettings()
        '****************************************************************************************
        ' Function name    :  ShowFlashPlayerSettings
        ' Parameters       :  none
        ' Return value     :  none
        '
        ' Description      :  Utility to view Adobe Flash player settings
        '****************************************************************************************

        Try
            Shell(InteractivityBuilderPath & "images\iexplore.exe " & GetString(194), AppWinStyle.NormalFocus)
        Catch ex As Exception
            LogException(CLASSNAME & "." & "ShowFlashPlayerSettings" & ", " & ex.Source, ex.Message)
        Finally
        End Try

    End Sub

    '' Function used to decrypt the given string
    Public Shared Function Decrypt(ByVal pCipher As String)
        '****************************************************************************************
        ' Function name    :  Decrypt
        ' Parameters       :  pCipher as String
        ' Return value     :  Object
        '
        ' Description      :  function used to decrypt the given string
        '****************************************************************************************

        Dim retStr As Object
        Dim linBytes(15) As Byte
        Dim loutBytes(15) As Byte
        Dim decBytes(15) As Byte

        Dim KeyBytes(7) As Byte
        Dim lnBytes As Integer
        Dim lerr As Integer

        Try
            KeyBytes(0) = &H0
            KeyBytes(1) = &H0
            KeyBytes(2) = &H0
            KeyBytes(3) = &H0
            KeyBytes(4) = &H0
            KeyBytes(5) = &H0
            KeyBytes(6) = &H0
            KeyBytes(7) = &H0

            'Convert Hex String to Array of Bytes
            lnBytes = bu_HexStr2Bytes(pCipher, loutBytes)

            'Decrypt Array of Bytes using Blowfish
            lerr = bf_StringDec(decBytes(0), loutBytes(0), 16, KeyBytes(0), 8)

            'Convert Array of Bytes back to String
            retStr = bu_Bytes2String(decBytes, 16)

            Return retStr
        Catch ex As Exception
            LogException(CLASSNAME & "." & "Decrypt" & ", " & ex.Source, ex.Message)
        End Try
    End Function
    '' Function used to encrypt the given string
    Public Shared Function Encrypt(ByVal pPlain As String) As String
        '****************************************************************************************
        ' Function name    :  Encrypt
        ' Parameters       :  pPlain as String
        ' Return value     :  String
        '
        ' Description      :  function used to encrypt the given string
        '****************************************************************************************

        Dim retStr As String
        Dim linBytes(15) As Byte
        Dim loutBytes(15) As Byte
        Dim decBytes(15) As Byte

        Dim KeyBytes(7) As Byte
        Dim lnBytes As Integer
        Dim lerr As Integer
        Dim lstr As String

        Try
            'Blowfish 8 Bytes Key
            KeyBytes(0) = &H0
            KeyBytes(1) = &H0
            KeyBytes(2) = &H0
            KeyBytes(3) = &H0
            KeyBytes(4) = &H0
            KeyBytes(5) = &H0
            KeyBytes(6) = &H0
            KeyBytes(7) = &H0

            'Encrypt String
            lstr = bu_Str2Hex(pPlain)
            'Convert Hex String to Array of Bytes
            lnBytes = bu_HexStr2Bytes(lstr, linBytes)


            'Encrypt Array of Bytes using Blowfish
            lerr = bf_StringEnc(loutBytes(0), linBytes(0), 16, KeyBytes(0), 8)

            'Convert Array of Bytes back to String
            lstr = bu_Bytes2String(loutBytes, 16)

            'Convert HexString 
            retStr = bu_Str2Hex(lstr)
            Return retStr

        Catch ex As Exception
            LogException(CLASSNAME & "." & "Encrypt" & ", " & ex.Source, ex.Message)
        End Try
    End Function

    Public Shared Function bu_HexStr2Bytes(ByRef Str_Renamed As String, ByRef aBytes() As Byte) As Short
        '****************************************************************************************
        ' Function name    :  bu_HexStr2Bytes
        ' Parameters       :  ByRef Str_Renamed as string
        '                  :  ByRef aBytes() as Byte
        ' Return value     :  Short
        '
        ' Description      :  Used to convert the hexstr to Bytes
        '****************************************************************************************

        Dim i, N As Short


        Try
            N = CShort(Len(Str_Renamed) \ 2)
            For i = 0 To N - 1
                aBytes(i) = CByte("&H" & Mid(Str_Renamed, (i * 2) + 1, 2))
            Next
            bu_HexStr2Bytes = N
        Catch ex As Exception
            LogException("Utils.bu_HexStr2Bytes, " & ex.Source, ex.Message)
        End Try

    End Function

    Public Shared Function bu_Bytes2String(ByRef aBytes() As Byte, ByRef nBytes As Integer) As String
        '****************************************************************************************
        ' Function name    :  bu_Bytes2String
        ' Parameters       :  ByRef aBytes() as Byte
        '                  :  ByRef nBytes as int
        ' Return value     :  String
        '
        ' Description      :  Used  to convert the Bytes to String
        '****************************************************************************************

        Dim i As Short
        Dim Str_Renamed As String

        Try
            For i = 0 To nBytes - 1
                Str_Renamed = Str_Renamed & ChrW(aBytes(i))
            Next

            bu_Bytes2String = Str_Renamed
        Catch ex As Exception
            LogException("Utils.bu_Bytes2String, " & ex.Source, ex.Message)
        End Try

    End Function
    Public Shared Function bu_Str2Hex(ByRef Str_Renamed As String) As String
        '****************************************************************************************
        ' Function name    :  bu_Str2Hex
        ' Parameters       :  ByRef Str_Renamed as String
        ' Return value     :  String
        '
        ' Description      :  Used to convert the String to the Hex String
        '****************************************************************************************

        Dim i, n As Short
        Dim c As Byte

        Dim hStr As String

        Try

            hStr = ""
            n = Len(Str_Renamed)
            For i = 1 To n
                c = AscW(Mid(Str_Renamed, i, 1))


                If Len(Hex(c)) = 1 Then
                    hStr = hStr & "0" & Hex(c)
                Else
                    hStr = hStr & Hex(c)
                End If

            Next

            bu_Str2Hex = hStr
        Catch ex As Exception
            LogException("Utils.bu_Str2Hex, " & ex.Source, ex.Message)
        End Try

    End Function
    Public Shared Function IsValidInstallation() As Boolean
        '****************************************************************************************
        ' Function name    :  IsValidInstallation
        ' Parameters       :  none
        ' Return value     :  boolean 
        '
        ' Description      :  function used to validate installation
        '****************************************************************************************

        Dim RegistryKey As RegistryKey
        Dim strKey As String
        Dim strValue As String
        Dim bIsValidInstallation As Boolean

        Try
            bIsValidInstallation = True
            RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
            If Not (IsNothing(RegistryKey)) Then
                strKey = SuiteActivation.Utils.GetStringForBrilanix("Registry_Install_Protection_Key_Name")
                strValue = CStr(RegistryKey.GetValue(strKey))
                If Not (IsNothing(strValue)) Then
                    If strValue = "0" Then
                        bIsValidInstallation = False
                    End If
                Else
                    bIsValidInstallation = False
                End If
            End If
            IsValidInstallation = bIsValidInstallation
            mgbValidInstallation = bIsValidInstallation
        Catch ex As Exception
            LogException("Utils.IsValidInstallation, " & ex.Source, ex.Message)
        End Try

    End Function

    Public Shared Function GetPackName() As Boolean
        '****************************************************************************************
        ' Function name    :  GetPackName
        ' Parameters       :  none
        ' Return value     :  boolean 
        '
        ' Description      :  Function used to retrieve name of packs installed. The information retrieved
        '                     from the file is stored in public variables to be read later by other forms.
        '****************************************************************************************

        Dim xmlFileMgr As New XmlDocument
        Dim XmlNode As XmlNode
        Dim strPackInfoFile As String

        Try
            strPackInfoFile = AllUsersApplicationDataPath & "\" & SuiteActivation.Utils.GetStringForBrilanix("ApplicationName") & "\AssemblyInfo.xml"

            xmlFileMgr.Load(strPackInfoFile)

            If Not (xmlFileMgr Is Nothing) Then

                XmlNode = xmlFileMgr.DocumentElement.SelectSingleNode("//AssemblyInfo")
                mgstrPackName = XmlNode.FirstChild.Attributes("name").Value
                mgstrEssentialPackName = XmlNode.FirstChild.Attributes("EssentialPackName").Value
            End If

        Catch ex As Exception
            LogException("Utils.GetPackName, " & ex.Source, ex.Message)
        Finally
            xmlFileMgr = Nothing
        End Try

    End Function
End Class
