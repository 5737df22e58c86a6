Imports System.IO
Imports System.Xml

Public Class Utils

    Private Const CLASSNAME As String = "Utils"
    Public Enc As New Encrypt
    Private _Utils As Utils
    ''' <summary>
    ''' Computed once when the class is first used; the methods below call GetFolderPath again
    ''' rather than reading this field.
    ''' </summary>
    Public Shared AllUsersApplicationDataPath As String = _
        Environment.GetFolderPath _
            (Environment.SpecialFolder.CommonApplicationData)
    ''' <summary>
    ''' Created once per type and shared by GetString; it reads the "SuiteActivation.rescString"
    ''' resources embedded in the executing assembly.
    ''' </summary>
    Private Shared _ResourceManagerObject As New System.Resources.ResourceManager("SuiteActivation.rescString", System.Reflection.Assembly.GetExecutingAssembly())
    Public val As New Validate
    Public lreturn As Boolean
    Public createReg As Microsoft.Win32.RegistryKey
    Public lsRegPath As String
    Public openReg As Microsoft.Win32.RegistryKey
    Public getReg As Microsoft.Win32.RegistryKey
    Public decRegkey As String
    Public binaryData As String
    ''' <summary>
    ''' Builds the digits least significant first, so 6 gives "011" (6 gives 0 then n=3, 3 gives 1
    ''' then n=1, 1 gives 1 then n=0); the result is then right-padded with "0" to 24 characters.
    ''' Zero skips the loop and gives 24 zeros; values needing more than 24 digits are not cut.
    ''' </summary>
    Shared Function DecialtoBinary(ByVal lldecimal As Long) As String
        Try
            Dim binary As String = ""
            Dim n As Long = lldecimal
            While n <> 0
                binary &= n Mod 2
                If (n Mod 2 <> 0) Then
                    ' For odd n, n/2 - 0.5 is an exact whole number, so the assignment back to
                    ' Long drops the remainder without rounding.
                    n = (n) / 2 - 0.5
                Else
                    n = (n) / 2
                End If
            End While
            Dim length As Integer = Len(binary)
            While length <= 23
                binary += "0"
                length += 1
            End While
            Return binary
        Catch ex As Exception
            LogException("Utils.DecialtoBinary, " & ex.Source, ex.Message)
        End Try
    End Function 'Convert decimal to binary 
    ''' <summary>
    ''' Inverse of DecialtoBinary: the first character has weight 1 and each later one doubles, so
    ''' "011" gives 2 + 4 = 6, and trailing "0" padding adds nothing. Any nonzero digit counts as 1;
    ''' a non-digit makes CInt throw, and the catch returns 0.
    ''' </summary>
    Shared Function BinarytoDecimal(ByVal lsBinaryInfo As String) As Long
        Try
            Dim lsMultiplevalue As Long = 1
            Dim lsDecimalValue As Long
            Dim index As Integer
            For index = 1 To Len(lsBinaryInfo)
                If CInt(Mid(lsBinaryInfo, index, 1)) <> 0 Then
                    lsDecimalValue += lsMultiplevalue
                End If
                lsMultiplevalue = lsMultiplevalue * 2
            Next
            Return (lsDecimalValue)
        Catch ex As Exception
            LogException("Utils.BinarytoDecimal, " & ex.Source, ex.Message)
        End Try
    End Function 'Convert Binary to decimal
    ''' <summary>
    ''' Each character is the first character of the text of a value in [0, 10), which is its
    ''' integer digit, so the result is size digits 0-9.
    ''' </summary>
    Shared Function RandomString(ByVal size As Integer, ByVal lowerCase As Boolean) As String
        Try
            Dim sb As New System.Text.StringBuilder
            Dim ch As Char
            Dim ntr As Integer
            Dim random As New Random

            For ntr = 0 To size - 1
                ch = CChar(CStr(10 * random.NextDouble()))
                sb.Append(ch)
            Next
            If lowerCase Then
                Return sb.ToString.ToLower
            End If
            Return sb.ToString
        Catch ex As Exception
            LogException("Utils.RandomString, " & ex.Source, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pads with "?" up to prmiLength, on the right by default or on the left when the flag is
    ''' True: "AB" with length 5 gives "AB???". A longer string comes back unchanged; Nothing throws
    ''' and the catch returns Nothing. Validate turns these "?" back into "0" when it reads pack
    ''' keys.
    ''' </summary>
    Shared Function StringFiller(ByVal prmString As String, ByVal prmiLength As Integer, Optional ByVal prmbLeftJustfied As Boolean = False) As String
        Try
            If prmString.Length <= prmiLength Then
                Dim lsPatch As String
                lsPatch = ""
                Dim i As Integer
                Dim iCount As Integer
                iCount = prmiLength - prmString.Length

                For i = 0 To iCount - 1
                    lsPatch += "?"
                Next

                If prmbLeftJustfied = False Then
                    prmString += lsPatch
                Else
                    prmString = lsPatch & prmString
                End If
            End If
            Return prmString
        Catch ex As Exception
            LogException("Utils.StringFiller, " & ex.Source, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads the pack XML file from the all-users data folder, takes the first PackInfo element
    ''' anywhere in the document, and returns the name attribute of each of its children in document
    ''' order.
    ''' </summary>
    Public Function XmlReaderForPacks() As String()
        Try
            Dim doc As New XmlDocument
            doc.Load(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "/" & GetStringForBrilanix("ApplicationName") & "/Packs/" & GardaTia.Resources.ResourceHandler.GetString("PACK_INFO_XML_FILE"))
            Dim lsPackNames() As String
            Dim nodes As XmlNodeList
            Dim node As XmlNode
            Dim j1 As Integer
            nodes = doc.DocumentElement.SelectNodes("//PackInfo")
            node = nodes.Item(0)

            ' With no PackInfo element, node is Nothing and this line throws, so the catch logs it
            ' and the method returns Nothing.
            ReDim lsPackNames(node.ChildNodes.Count - 1)
            If Not nodes Is Nothing Then
                For j1 = 0 To node.ChildNodes.Count - 1
                    lsPackNames(j1) = node.ChildNodes.Item(j1).Attributes("name").Value
                Next
            End If
            Return lsPackNames
        Catch ex As Exception
            LogException("Utils.XmlReaderForPacks, " & ex.Source, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' ResourceManager returns Nothing for a key it does not hold; only an exception gives "".
    ''' </summary>
    Public Overloads Shared Function GetString(ByRef pId As String) As [String]

        Try
            Dim lsValue As [String] = _ResourceManagerObject.GetString(pId)
            Return lsValue

        Catch ex As Exception
            LogException("Utils.GetString, " & ex.Source, ex.Message)
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Writes a timestamp (day/month/year plus short time), the source and the description, then a
    ''' blank line, to License_ErrorLog.txt under the application's folder in the all-users data
    ''' folder. It has no Return, so the result is always False.
    ''' </summary>
    Public Shared Function LogException(ByVal pstrErrorSource As String, _
           ByVal pstrErrorDescription As String, _
           Optional ByVal pbRaiseEexception As Boolean = False) As Boolean

        Dim lsGlobalErrorFilePath As String, lsErrorMessage As String
        Dim lGlobalErrorLogStreamingObj As StreamWriter

        lsGlobalErrorFilePath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & GetStringForBrilanix("ApplicationName") & "\License_ErrorLog.txt"

        lsErrorMessage = System.DateTime.Now.Day.ToString() & "/" + System.DateTime.Now.Month.ToString() & "/" & System.DateTime.Now.Year.ToString() & " " & System.DateTime.Now.ToShortTimeString

        'Check whether global error log file exist or not 
        If File.Exists(lsGlobalErrorFilePath) Then 'File Exists 
            ' The folder must already exist. Any I/O failure here is not caught and leaves this
            ' method, even when it is called from a caller's Catch block.
            lGlobalErrorLogStreamingObj = File.AppendText(lsGlobalErrorFilePath)
        Else 'create file 
            lGlobalErrorLogStreamingObj = File.CreateText(lsGlobalErrorFilePath)
        End If
        lGlobalErrorLogStreamingObj.WriteLine("Error occured on : " & lsErrorMessage)
        lGlobalErrorLogStreamingObj.WriteLine("Source : " & pstrErrorSource)
        lGlobalErrorLogStreamingObj.WriteLine("Error Description : " + pstrErrorDescription + vbNewLine)
        If pbRaiseEexception Then


        End If
        lGlobalErrorLogStreamingObj.Close()
        lGlobalErrorLogStreamingObj = Nothing


    End Function
    ''' <summary>
    ''' Opens HKLM\&lt;Registry_Key_Path&gt;\&lt;ApplicationName&gt; read-only and returns its
    ''' ApplicationPath value. A missing key or an empty value falls back to the running program's
    ''' startup folder.
    ''' </summary>
    Public Shared Function GetBelrivoPath() As String
        Dim SECTION1 As String = GetStringForBrilanix("Registry_Key_Path") & "\"

        Dim lsApplicationName As Object = GetStringForBrilanix("ApplicationName")
        Dim bRet As Boolean
        Dim oRegKey As Microsoft.Win32.RegistryKey
        Dim sAppPath As String
        Try
            bRet = True
            oRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(SECTION1 & lsApplicationName, False)
            If Not IsNothing(oRegKey) Then sAppPath = CStr(oRegKey.GetValue("ApplicationPath"))
            ' Comparing Nothing with "" counts as equal in Visual Basic, so a missing value
            ' reaches the fallback without throwing even though And evaluates both sides.
            If Not sAppPath Is Nothing And sAppPath <> "" Then
                Return sAppPath
            Else
                Return Application.StartupPath
            End If
        Catch ex As Exception
            LogException("Utils.GetBelrivoPath, " & ex.Source, ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Reads the Version value from the same key as GetBelrivoPath; a missing key or value gives
    ''' Nothing, with no fallback.
    ''' </summary>
    Public Shared Function GetBelrivoVersion() As String
        Dim oRegKey As Microsoft.Win32.RegistryKey
        Dim sAppVersion As String
        Try
            oRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(GetStringForBrilanix("Registry_Key_Path") + "\" + GetStringForBrilanix("ApplicationName"), False)
            If Not IsNothing(oRegKey) Then
                sAppVersion = CStr(oRegKey.GetValue("Version"))
                Return sAppVersion
            End If
        Catch ex As Exception
            LogException("Utils.GetBelrivoVersion, " & ex.Source, ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Gives the shared resource handler's text for pId, or "" if that lookup throws; every
    ''' registry path and file path in this class is built from it.
    ''' </summary>
    Public Overloads Shared Function GetStringForBrilanix(ByRef pId As String) As [String]

        Try
            Dim lsValue As [String] = GardaTia.Resources.ResourceHandler.GetString(pId)
            Return lsValue

        Catch ex As Exception
            LogException("Utils.GetStringForBrilanix, " & ex.Source, ex.Message)
            Return ""
        End Try

    End Function
End Class

Public Class BufferedGroupBox : Inherits GroupBox
    Public Sub New()
        MyBase.New()
        ' Double buffering with all painting done in WM_PAINT reduces flicker, and ResizeRedraw
        ' repaints the whole control after each resize.
        SetStyle(ControlStyles.UserPaint Or _
                 ControlStyles.ResizeRedraw Or _
                 ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.DoubleBuffer, True)
    End Sub
End Class
Public Class BufferedPanel : Inherits Panel
    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.UserPaint Or _
                 ControlStyles.ResizeRedraw Or _
                 ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.DoubleBuffer, True)
    End Sub
End Class
Public Class BufferedCheckedListBox : Inherits CheckedListBox

    Public Sub New()
        MyBase.New()
        ' Opaque skips the background erase, and ResizeRedraw repaints the whole control on each
        ' resize.
        SetStyle(ControlStyles.Opaque Or _
                ControlStyles.ResizeRedraw, True)
    End Sub
End Class
