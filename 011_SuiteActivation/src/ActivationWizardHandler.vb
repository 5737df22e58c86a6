' Drives a four-step activation wizard on an ActivationWizard form. The user ticks packs and
' enters a serial key, then either sends an encrypted request code to an online service or
' exchanges it for a response by hand. The Frame enum orders the steps: ShowFrame hides every
' group box and shows one, and NavigateToNextFrame and NavigateToPreviousFrame choose the next
' step from _CurrentFrame. GenerateRequestCode builds the request from a 23-character pack flag
' string, encrypts it and saves it as the ActivationRequest file entry. RequestResponseValidate
' later rereads that entry, checks the response, records each granted pack through FileManager,
' and Viewlog appends the outcome to a shared log. Exceptions caught in the Try blocks are logged
' with Utils.LogException and not rethrown, so the Function returns its type's default.
Imports System.IO.File
Imports System.IO
Imports GardaTia.Resources

Public Class ActivationWizardHandler

#Region "Private Constants"
    Private Const CLASSNAME As String = "ActivationWizardHandler"
#End Region

#Region "Private Variables"
    Private _ActivationForm As ActivationWizard
    ''' <summary>
    ''' _StartFrame and _EndFrame bound the wizard for the button-enabling checks; with Frame values
    ''' 0 to 3 they are the first and last steps.
    ''' </summary>
    Private _StartFrame As Frame = Frame.PackSelection
    Private _EndFrame As Frame = Frame.Finish
    ''' <summary>
    ''' Set by ShowFrame after each switch and read by both navigation methods, the button checks
    ''' and the step label.
    ''' </summary>
    Private _CurrentFrame As Frame
    '******************************************************
    Private _NotActivatedPacks As ArrayList
    '******************************************************
    Private _PackInfoArr() As String
    ''' <summary>
    ''' Twenty-three '0'/'1' characters, reset by UpdatePackIndexes, where position n flags the pack
    ''' named at _PackInfoArr(n) as selected; AppendPackInfo sets flags and GenerateRequestCode
    ''' turns the string into the request's pack field.
    ''' </summary>
    Private _PackBinary As String
    Private _Utils As New Utils
    Private _EncObj As New Encrypt
    Private _ValidateObj As New Validate
    Private _FileObj As New FileManager
    ''' <summary>
    ''' _ValidRequest and _InvalidRequest collect comma-separated pack names granted or refused by
    ''' RequestResponseValidate for Viewlog; _RandomStr is created once per handler by
    ''' GenerateRequestCode, so every request built in one wizard session reuses the same five
    ''' characters.
    ''' </summary>
    Private _InvalidRequest, _ValidRequest, _RandomStr As String
    ''' <summary>
    ''' Set by IsRequestGenerated and read by ShowFrame to decide whether the stored request is
    ''' reloaded into the request text box.
    ''' </summary>
    Private _bRequestGenerated As Boolean
    Private _VersonNo As String
#End Region

#Region "Constructor"
    ''' <summary>
    ''' A stored ActivationRequest entry means a request was generated in an earlier session, so the
    ''' user can resume at the response step, where ShowFrame reloads that request, or discard it
    ''' and start at pack selection. _ActivationForm must be assigned before ShowFrame, which reads
    ''' the form's controls.
    ''' </summary>
    Public Sub New(ByRef prmObjFrm As Form)
        _RandomStr = ""

        If (IsRequestGenerated()) Then
            ' Utils.GetString accepts both resource keys and numeric ids; 1026 supplies the
            ' message box title used throughout this class.
            If MsgBox(Utils.GetString("WARNING_ACT"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Utils.GetString(1026)) = MsgBoxResult.Yes Then
                _CurrentFrame = Frame.ReqResponseHandler
                _ActivationForm = CType(prmObjFrm, ActivationWizard)
                ShowFrame(Frame.ReqResponseHandler)
            Else
                _FileObj.DeleteFileEntry("ActivationRequest")
                _CurrentFrame = Frame.PackSelection
                _ActivationForm = CType(prmObjFrm, ActivationWizard)
                ShowFrame(Frame.PackSelection)
            End If
        Else
            _CurrentFrame = Frame.PackSelection
            _ActivationForm = CType(prmObjFrm, ActivationWizard)
            ShowFrame(Frame.PackSelection)
        End If
        'show frame is called where the necessary updation is done based on teh currentframe, but since scenario - I resume wizard does not come to this loop, want to updatepackindexes
        UpdatePackIndexes()
    End Sub
#End Region

#Region "Public Properties"
    Public Property Wizard() As System.Windows.Forms.Form
        Get
            Return _ActivationForm
        End Get
        Set(ByVal Value As Form)
            _ActivationForm = CType(Value, ActivationWizard)
        End Set
    End Property

    Public Property CurrentFrame() As Frame
        Get
            Return _CurrentFrame
        End Get
        Set(ByVal Value As Frame)
            _CurrentFrame = Value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Checks for the ActivationRequest file entry and caches the answer in _bRequestGenerated; if
    ''' FileManager throws, the error is logged and the function returns False.
    ''' </summary>
    Public Function IsRequestGenerated() As Boolean
        Try
            If _FileObj.IsFileEntryPresent("ActivationRequest") Then
                _bRequestGenerated = True
                Return True
            Else
                _bRequestGenerated = False
                Return False
            End If
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.IsRequestGenerated, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Hides every group box, shows the one for prmFrameName, and only then records it as
    ''' _CurrentFrame, so the step label and button checks follow the frame actually displayed.
    ''' </summary>
    Public Function ShowFrame(ByVal prmFrameName As Frame)
        Try
            MakeAllFramesVisible(False)
            Select Case prmFrameName
                Case Frame.PackSelection
                    ' The first call fills the empty list. The second then returns True when packs
                    ' were added, because a populated list returns True at once. A list left empty
                    ' is refilled and falls through to the default False, which closes the wizard
                    ' with the all-activated message.
                    UpdatePacksListBox()

                    If Not UpdatePacksListBox() Then
                        MsgBox(Utils.GetString("activatedAll"), MsgBoxStyle.Information, Utils.GetString(1026))
                        _ActivationForm.Close()
                    Else
                        GetFrame(Frame.PackSelection).Visible = True
                        UpdatePacksListBox()
                    End If

                Case Frame.Finish
                    _ActivationForm.btnViewLog.Visible = True
                    _ActivationForm.btnExit2.Text = "&Finish"
                    GetFrame(Frame.Finish).Visible = True

                Case Frame.ReqResponseHandler
                    ' Only True when IsRequestGenerated found a stored request, as on the
                    ' constructor's resume path; after GenerateRequestCode the text box already
                    ' holds the new request.
                    If _bRequestGenerated Then
                        _ActivationForm.tbRequest.Text = _FileObj.ReadFileEntry("ActivationRequest")
                    End If
                    GetFrame(Frame.ReqResponseHandler).Visible = True
                Case Frame.SerialKey
                    GetFrame(Frame.SerialKey).Visible = True
            End Select
            _CurrentFrame = prmFrameName
            ' Concatenation binds more loosely than addition, so 1 is added to the enum value
            ' first: SerialKey, value 1, shows as 'Step 2'.
            _ActivationForm.lblStepInfo.Text = "Step " & _CurrentFrame + 1
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.ShowFrame, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills the checked list box once with the packs FileManager reports as not activated, after
    ''' ReadPacks refreshes that list; a list that already has items is left alone.
    ''' </summary>
    Public Function UpdatePacksListBox() As Boolean

        Dim iCount As Integer
        Try
            If _ActivationForm.clbPackList.Items.Count > 0 Then Return True
            'add non-activated packs to the list

            _FileObj.ReadPacks()
            _Utils.XmlReaderForPacks()

            _NotActivatedPacks = New ArrayList()

            ' Comparing a String to Nothing in Visual Basic treats Nothing as an empty string, so
            ' null and empty entries are both skipped.
            For iCount = 0 To UBound(_FileObj.NonActivatedPacks)
                If _FileObj.NonActivatedPacks(iCount) <> Nothing Then
                    FillListBox(_FileObj.NonActivatedPacks(iCount))
                End If
            Next
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.UpdatePacksListBox, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Adds one pack to the list, already checked. The core pack is listed under its screen display
    ''' name, which GetPackIndexFromPackRepo and Viewlog map back to the internal name.
    ''' </summary>
    Public Function FillListBox(ByVal NonActivated As String)
        Try
            If (StrComp(NonActivated, Utils.GetStringForBrilanix("Software_Core_Pack_Name"), CompareMethod.Text) = 0) Then
                _ActivationForm.clbPackList.Items.Add(Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name"), True)
            Else
                _ActivationForm.clbPackList.Items.Add(NonActivated, True)
            End If
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.FillListBox, " + ex.Source, ex.Message, False)
        End Try
    End Function


    ''' <summary>
    ''' Maps each Frame value to its group box on the form; any other value returns Nothing.
    ''' </summary>
    Public Function GetFrame(ByVal prmFrameName As Frame) As System.Windows.Forms.GroupBox
        Dim objFrameName As GroupBox
        Try
            Select Case prmFrameName
                Case Frame.PackSelection
                    objFrameName = _ActivationForm.grpPackSelect
                Case Frame.Finish
                    objFrameName = _ActivationForm.grpFinishPage
                Case Frame.ReqResponseHandler
                    objFrameName = _ActivationForm.grpReqResHandler
                Case Frame.SerialKey
                    objFrameName = _ActivationForm.grpSerialKey
            End Select
            Return objFrameName
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.GetFrame, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' ShowFrame calls this with False so that only one step's group box is visible at a time.
    ''' </summary>
    Public Function MakeAllFramesVisible(ByVal prmbVisible As Boolean)
        Try
            GetFrame(Frame.PackSelection).Visible = prmbVisible
            GetFrame(Frame.Finish).Visible = prmbVisible
            GetFrame(Frame.ReqResponseHandler).Visible = prmbVisible
            GetFrame(Frame.SerialKey).Visible = prmbVisible
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.MakeAllFramesVisible, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Next is disabled only on the Finish step.
    ''' </summary>
    Public Function IsNextButtonEnabled() As Boolean
        Try
            If _CurrentFrame = _EndFrame Then Return False
            Return True
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.IsNextButtonEnabled, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Previous is disabled on the first step, on Finish and on the request/response step; on any
    ''' exception the default False also disables it.
    ''' </summary>
    Public Function IsPreviousButtonEnabled() As Boolean
        Try
            If _CurrentFrame = _StartFrame Then Return False
            If _CurrentFrame = _EndFrame Then Return False
            'takes care of bug #1597
            If _CurrentFrame = Frame.ReqResponseHandler Then Return False
            Return True
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.IsPreviousButtonEnabled, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Handles Next for the current step and returns True when a step handled it, or False on
    ''' Finish and on error. Failed checks show a message and stay on the same step. The Finally
    ''' block restores the normal cursor even when the online call throws.
    ''' </summary>
    Public Function NavigateToNextFrame() As Boolean
        Dim bFlag As Boolean
        Dim iCount As Integer
        Dim bPreviousRecord As Boolean
        Dim bIsRecordPresent As Boolean
        Dim bIsOnlineActivated As Boolean

        Try
            bFlag = True
            Select Case _CurrentFrame

                Case Frame.PackSelection
                    ' bFlag stays True only when every item is unchecked; any checked or
                    ' indeterminate item clears it.
                    For iCount = 0 To _ActivationForm.clbPackList.Items.Count - 1
                        If _ActivationForm.clbPackList.GetItemCheckState(iCount) <> CheckState.Unchecked Then
                            bFlag = False
                        End If
                    Next iCount
                    If bFlag Then
                        MsgBox(Utils.GetString("warningSelect"), MsgBoxStyle.Information, Utils.GetString(1026))
                        ShowFrame(Frame.PackSelection)
                    Else
                        ShowFrame(Frame.SerialKey)
                    End If
                    Return True
                Case Frame.Finish
                    'no self-loop needed because the finish page buttons are Exit and view log activation log
                    Return False

                ' The user has pasted a response into tbResponse, which RequestResponseValidate
                ' checks against the stored request.
                Case Frame.ReqResponseHandler
                    If RequestResponseValidate() Then
                        ShowFrame(Frame.Finish)
                        'write to the log file only if successfully activated
                        Viewlog()
                    Else
                        ' The response stays in the box, so it can be corrected and Next pressed
                        ' again.
                        MsgBox(Utils.GetString("warningRes"), MsgBoxStyle.Information, Utils.GetString(1026))
                    End If
                    Return True

                Case Frame.SerialKey

                    ' An empty serial key keeps the user on this step.
                    If _ActivationForm.txtSerialkey.Text.Length < 1 Then
                        MsgBox(Utils.GetString("warningSerial"), MsgBoxStyle.Information, Utils.GetString(1026))
                        ShowFrame(Frame.SerialKey)
                    Else
                        ' Online path. When an earlier activation saved a serial key, the typed
                        ' key must match it, ignoring case, before any request is made; otherwise
                        ' message 1002 is shown and nothing is generated.
                        If _ActivationForm.rbOnline.Checked Then
                            bPreviousRecord = _FileObj.IsFileEntryPresent("SerialKey")

                            If bPreviousRecord Then
                                Dim sTempKey As String
                                sTempKey = _FileObj.ReadFileEntry("SerialKey")
                                If StrComp(_ActivationForm.txtSerialkey.Text, sTempKey, vbTextCompare) = 0 Then
                                    ' Order matters here. GenerateRequestCode writes tbRequest and
                                    ' the stored request, IsOnlineActivated sends tbRequest and
                                    ' fills tbResponse, and RequestResponseValidate then compares
                                    ' the stored request with that response.
                                    GenerateRequestCode()
                                    _ActivationForm.Cursor = Cursors.WaitCursor
                                    bIsOnlineActivated = IsOnlineActivated()
                                    If bIsOnlineActivated Then
                                        bIsRecordPresent = RequestResponseValidate()
                                        If bIsRecordPresent Then
                                            ShowFrame(Frame.Finish)
                                            'write to the log file only if successfully activated
                                            Viewlog()
                                        Else
                                            _ActivationForm.tbResponse.Text = ""
                                            MsgBox(Utils.GetString("warningRes"), MsgBoxStyle.Information, Utils.GetString(1026))
                                        End If
                                    End If
                                    _ActivationForm.Cursor = Cursors.Default
                                Else
                                    'added for bug fix: 1855
                                    MsgBox(Utils.GetString(1002), MsgBoxStyle.Information, Utils.GetString(1026))
                                End If
                            Else
                                ' No key was saved yet, so the request is generated at once and
                                ' sent the same way as above.
                                GenerateRequestCode()
                                _ActivationForm.Cursor = Cursors.WaitCursor
                                bIsOnlineActivated = IsOnlineActivated()
                                If bIsOnlineActivated Then
                                    bIsRecordPresent = RequestResponseValidate()
                                    If bIsRecordPresent Then
                                        ShowFrame(Frame.Finish)
                                        'write to the log file only if successfully activated
                                        Viewlog()
                                    Else
                                        _ActivationForm.tbResponse.Text = ""
                                        MsgBox(Utils.GetString("warningRes"), MsgBoxStyle.Information, Utils.GetString(1026))
                                    End If
                                End If
                                _ActivationForm.Cursor = Cursors.Default
                            End If
                        Else
                            ' Offline path. The response box is cleared and the same saved-key
                            ' check applies; the new request is then shown on the request/response
                            ' step for the user to exchange by hand.
                            _ActivationForm.tbResponse.Text = ""
                            bPreviousRecord = _FileObj.IsFileEntryPresent("SerialKey")

                            If bPreviousRecord Then
                                Dim sTempKey As String
                                sTempKey = _FileObj.ReadFileEntry("SerialKey")
                                If StrComp(_ActivationForm.txtSerialkey.Text, sTempKey, vbTextCompare) = 0 Then
                                    GenerateRequestCode()
                                    ShowFrame(Frame.ReqResponseHandler)
                                Else
                                    MsgBox(Utils.GetString(1002), MsgBoxStyle.Information, Utils.GetString(1026))
                                End If
                            Else
                                GenerateRequestCode()
                                ShowFrame(Frame.ReqResponseHandler)
                            End If
                        End If
                    End If
                    Return True
            End Select
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.NavigateToNextFrame, " + ex.Source, ex.Message, False)
        Finally
            _ActivationForm.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Sends the request code to the online activation service by appending tbRequest's text to the
    ''' Online_Activate_String resource and issuing a web request, then classifies the reply by its
    ''' length.
    ''' </summary>
    Public Function IsOnlineActivated() As Boolean

        Dim respStream As Stream = Nothing
        Dim sReq As String
        Dim sResp As String
        Dim sResponse As String
        Dim iBufferSize As Integer
        Dim iCountOfCharsRead As Integer
        Dim cCharsRead() As Char
        Dim strmResponse As StreamReader = Nothing
        Dim WebRequest As Net.WebRequest
        Dim WebResponse As Net.WebResponse
        Try
            sReq = _ActivationForm.tbRequest.Text
            sResponse = ResourceHandler.GetString("Online_Activate_String")
            WebRequest = Net.WebRequest.Create(sResponse & sReq)
            WebResponse = WebRequest.GetResponse()
            respStream = WebResponse.GetResponseStream()
            strmResponse = New StreamReader(respStream)
            'read data
            ReDim cCharsRead(256)
            ' A single Read of at most 256 characters is made, and iBufferSize is the count
            ' actually read, so the new String covers only the data returned.
            iBufferSize = strmResponse.Read(cCharsRead, 0, 256)
            sResp = New String(cCharsRead, 0, iBufferSize)
            If iBufferSize > 0 Then
                _ActivationForm.tbResponse.Text = sResp
            End If

            ' More than 10 characters is taken as a response code and left in tbResponse for
            ' RequestResponseValidate. Exactly 4 characters is used as a key for Utils.GetString
            ' and shown as a message; any other length is reported as an invalid serial key. Both
            ' failure branches delete the stored request, so the next start does not offer to
            ' resume it.
            If iBufferSize > 10 Then
                Return True
            ElseIf iBufferSize = 4 Then
                MsgBox(Utils.GetString(sResp), MsgBoxStyle.Information, Utils.GetString(1026))
                _ActivationForm.tbResponse.Text = ""
                _FileObj.DeleteFileEntry("ActivationRequest")
                Return False
            Else
                MsgBox("Invalid Serial Key.", MsgBoxStyle.Information, Utils.GetString(1026))
                _ActivationForm.tbResponse.Text = ""
                _FileObj.DeleteFileEntry("ActivationRequest")
                Return False
            End If
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.IsOnlineActivated, " + ex.Source, ex.Message, False)
            ' Errors from GetResponse or the read land here and yield False, after which
            ' NavigateToNextFrame neither validates nor moves on.
            _ActivationForm.Cursor = Cursors.Default
            Return False
        Finally
            ' Closing the StreamReader also closes the response stream it wraps.
            If Not strmResponse Is Nothing Then
                strmResponse.Close()
                strmResponse = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Steps back one frame in enum order; it returns False on the first step and on any exception.
    ''' </summary>
    Public Function NavigateToPreviousFrame() As Boolean
        Try
            Select Case _CurrentFrame
                Case Frame.PackSelection
                    'no self-loop needed because the pack selection page is the first page
                    Return False
                Case Frame.Finish
                    ShowFrame(Frame.ReqResponseHandler)
                    Return True

                Case Frame.ReqResponseHandler
                    ShowFrame(Frame.SerialKey)
                    Return True

                Case Frame.SerialKey
                    ShowFrame(Frame.PackSelection)
                    Return True

            End Select
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.NavigateToPreviousFrame, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds the request from the checked packs, the version, the per-session random string, the
    ''' serial key and a days field. It encrypts the result, shows it in tbRequest and saves it as
    ''' the ActivationRequest entry that RequestResponseValidate and the constructor read later.
    ''' </summary>
    Public Function GenerateRequestCode() As Boolean
        Dim iCount As Integer
        Dim iPackIndex As Integer
        Dim bFlag As Boolean
        Dim iPackCount As Integer = 0 'keeps track of the number of selected packs
        Dim sBinary, sDateKey, sUnusedCode, sSerialkey, sRequestCode, sTemp, sEncryptedCode As String
        Dim saTemp() As String
        Try

            ' Only fully checked items count, and each one sets its pack's flag in _PackBinary;
            ' flags set here stay set until UpdatePackIndexes resets the string.
            For iCount = 0 To _ActivationForm.clbPackList.Items.Count - 1
                If _ActivationForm.clbPackList.GetItemCheckState(iCount) = CheckState.Checked Then
                    iPackIndex = GetPackIndexFromPackRepo(_ActivationForm.clbPackList.Items.Item(iCount))
                    AppendPackInfo(iPackIndex)
                End If
            Next

            ' _PackBinary is passed to Utils.BinarytoDecimal, and a result of 19 characters or
            ' fewer also goes through Utils.StringFiller with 7 and True before it leads the
            ' request.
            sBinary = Utils.BinarytoDecimal(_PackBinary)
            If sBinary.Length <= 19 Then
                sBinary = Utils.StringFiller(sBinary, 7, True)
            End If

            ' The first two dot-separated parts of the version string are joined after a 'V'. A
            ' version string with no dot makes saTemp(1) throw, which is logged and leaves no
            ' request.
            saTemp = Utils.GetBelrivoVersion.Split(".")
            _ValidateObj.gsVersionNo = "V" & saTemp(0) & saTemp(1)

            ' Generated only once per handler, so regenerating a request in the same session keeps
            ' the same random part.
            If _RandomStr = "" Then
                _RandomStr = Utils.RandomString(5, False)
            End If

            sSerialkey = _ActivationForm.txtSerialkey.Text
            ' Keys of 19 characters or fewer go through Utils.StringFiller with width 19 and
            ' False.
            If sSerialkey.Length <= 19 Then
                sSerialkey = Utils.StringFiller(sSerialkey, 19, False)
            End If

            sUnusedCode = Utils.RandomString(7, False)

            ' sDateKey comes from Extended_Days only after an extended start date was recorded.
            ' One character is zero-padded, so '7' becomes '07', and three characters are replaced
            ' by '-2', as is a missing start date; other lengths pass unchanged.
            If _FileObj.IsFileEntryPresent("Extended_Start_Date") = True Then
                sDateKey = _FileObj.ReadFileEntry("Extended_Days")
                If sDateKey.Length = 1 Then
                    sDateKey = "0" & sDateKey
                Else
                    If sDateKey.Length = 3 Then
                        sDateKey = "-2"
                    End If
                End If
            Else
                sDateKey = "-2"
            End If

            ' The unused-code field is the date key, then '1', then the last four of seven random
            ' characters. With '07' it starts '071', and with '-2' it starts '-21', so the '1' is
            ' third, the position RequestResponseValidate checks in the parsed response.
            sUnusedCode = sDateKey & "1" & Right(sUnusedCode, 4)
            sTemp = GenerateDaysUsed(_PackBinary)
            ' The fields are joined in a fixed order with no separators, followed by the constant
            ' '1234567'.
            sRequestCode = sBinary & _ValidateObj.gsVersionNo & _RandomStr & sSerialkey & sUnusedCode & "1234567"

            If _EncObj Is Nothing Then
                _EncObj = New Encrypt
            End If

            sEncryptedCode = _EncObj.EncryptRequestCode(sRequestCode)
            _ActivationForm.tbRequest.Text = sEncryptedCode
            ' Saving the encrypted code lets the constructor offer to resume and gives
            ' RequestResponseValidate the request to compare with.
            _FileObj.UpdateFileEntry("ActivationRequest", sEncryptedCode)

        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.GenerateRequestCode, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Checks the stored request and the tbResponse text with Validate. When the unused-code
    ''' marker, serial key and random key agree, it records every requested pack the response grants
    ''' and every one it refuses. It returns True once those checks pass, even if no pack is
    ''' granted, and False otherwise or on error.
    ''' </summary>
    Public Function RequestResponseValidate() As Boolean
        Dim _EncObj As New Encrypt
        Dim iCount As Integer
        Try
            Dim bIsPrimaryPack As Boolean
            If _ValidateObj.CheckValidRequestCodeFormat(_FileObj.ReadFileEntry("ActivationRequest")) Then

                ' The requested packs come back as a binary flag string from reqPacksKey, read
                ' from _ValidateObj after the request format check; 1-based position n refers to
                ' _PackInfoArr(n - 1).
                Dim sRequestedPacks As String = Utils.DecialtoBinary(CLng(_ValidateObj.reqPacksKey))
                Dim sResponseCode As String = _ActivationForm.tbResponse.Text

                If _ValidateObj.CheckValidResponseCodeFormat(sResponseCode) Then
                    'unused code has 1 in the third position
                    If CInt(Mid(_ValidateObj.gsUnusedCode, 3, 1)) = 1 Then
                        'valid serial key
                        If StrComp(_ValidateObj.gsSerialKey, _ValidateObj.reqSerialKey, CompareMethod.Binary) = 0 Then
                            'strip off the V
                            _ValidateObj.gsVersionNo = _ValidateObj.gsVersionNo.Remove(0, 1)
                            ' Turns the response's version field 'Vxy' into 'x.y'; the value is
                            ' not compared afterwards.
                            _ValidateObj.gsVersionNo = _ValidateObj.gsVersionNo.Insert(1, ".")
                            'check the random key
                            If StrComp(Mid(_ValidateObj.gsRandomKey, 4, 5), Mid(_ValidateObj.reqRandomKey, 4, 5), CompareMethod.Binary) = 0 Then
                                'Version no is not being checked now
                                _FileObj.DeleteFileEntry("ActivationRequest")
                                'generates a random 5 characters string
                                Dim Unicodestr As String
                                ' A successful match consumes the stored request and writes a
                                ' fresh five-character session ID to both FileManager stores.
                                Unicodestr = Utils.RandomString(5, True)
                                _FileObj.UpdatePyramidFileEntry("SessionID", Unicodestr)
                                _FileObj.UpdateFileEntry("SessionID", Unicodestr)
                                Dim sPaidPacks, sAllPacks, sTempString, sTempBinary As String
                                ' Reloads _PackInfoArr so the pack names used below match the
                                ' current pack list.
                                UpdatePackIndexes()
                                ' sAllPacks flags the packs the response grants and sPaidPacks
                                ' those that are paid; both line up with sRequestedPacks by
                                ' position.
                                sAllPacks = Utils.DecialtoBinary(CLng(_ValidateObj.gsPacksKey))
                                sPaidPacks = Utils.DecialtoBinary(CLng(_ValidateObj.gsPaidPackKey))
                                _InvalidRequest = ""

                                Dim bPraxisFirst As Boolean
                                RequestResponseValidate = True

                                ' Position iCount is read in all three flag strings: requested and
                                ' granted records the pack, while requested but not granted adds
                                ' it to _InvalidRequest. For example, position 3 set in both gives
                                ' _PackInfoArr(2) its file, its entry and a place in
                                ' _ValidRequest.
                                For iCount = 1 To Len(sRequestedPacks) - 1
                                    If CDbl(Mid(sRequestedPacks, iCount, 1)) = 1 Then
                                        If CDbl(Mid(sAllPacks, iCount, 1)) = 1 Then
                                            'If either the first(Praxis) or Brilanix pack (ninth pack is activated for the first time
                                            If iCount = 1 Or iCount = 9 Then
                                                If _ValidateObj.gsNFR = "1" Then
                                                    _FileObj.ReplaceTrialToNFRFile()
                                                Else
                                                    _FileObj.ReplaceTrialToRegularFile()
                                                End If
                                            End If
                                            'create file only if the pack is validated
                                            CreateFile(_PackInfoArr(iCount - 1))
                                            'If serial key is not present before saved it will save else it won't.
                                            If _FileObj.IsFileEntryPresent("SerialKey") = False Then
                                                _FileObj.UpdateFileEntry("SerialKey", _ValidateObj.gsSerialKey)
                                            End If
                                            ' Paid packs store 'True$<date>$False'. Unpaid packs
                                            ' store 'True$<date>$True' and also restart the
                                            ' extension period, taking Extended_Days from the
                                            ' first three characters of the response's random key.
                                            If CDbl(Mid(sPaidPacks, iCount, 1)) = 1 Then
                                                'trial has expired 
                                                sTempBinary = "True$" & Now.ToShortDateString & "$False"
                                            Else
                                                'Update the days used for the first activation.
                                                _FileObj.UpdateFileEntry("Extended_Days", Left(_ValidateObj.gsRandomKey, 3))
                                                _FileObj.UpdateFileEntry("Extended_Start_Date", Now.ToShortDateString)
                                                sTempBinary = "True$" & Now.ToShortDateString & "$True"
                                            End If
                                            ' The entry is keyed by the pack name, and the name is
                                            ' added to the comma-separated list that Viewlog
                                            ' reports.
                                            _FileObj.UpdateFileEntry(_PackInfoArr(iCount - 1), sTempBinary)
                                            If _ValidRequest = Nothing Then
                                                _ValidRequest = _PackInfoArr(iCount - 1)
                                            Else
                                                _ValidRequest = _ValidRequest & "," & _PackInfoArr(iCount - 1)
                                            End If
                                        Else
                                            If _InvalidRequest = Nothing Then
                                                _InvalidRequest = _PackInfoArr(iCount - 1)
                                            Else
                                                _InvalidRequest = _InvalidRequest & "," & _PackInfoArr(iCount - 1)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Else
                        'upgradeNFR or evaluationkey
                    End If
                End If
            End If
            ' Runs after the checks whatever their outcome. A zero day count in the random key
            ' marks the start date as not applicable, and once every pack is paid the extension
            ' days become 'NA' too. A non-numeric prefix makes CDbl throw, which is logged and
            ' leaves the return value as already set.
            If CDbl(Left(_ValidateObj.gsRandomKey, 3)) = 0 Then
                _FileObj.UpdateFileEntry("Extended_Start_Date", "NA")
            End If
            If _FileObj.ReadAllPacksPaid() Then
                _FileObj.UpdateFileEntry("Extended_Days", "NA")
            End If

        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.RequestResponseValidate, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Appends a timestamp line to c:\temp\&lt;pack name&gt;.txt, creating the folder and file when
    ''' missing; RequestResponseValidate calls it for each granted pack.
    ''' </summary>
    Public Function CreateFile(ByVal prmsFileName As String)
        Try
            Dim sFileName As String = "c:\temp\"
            Dim sFileFullName As String = sFileName + prmsFileName + ".txt"
            Dim sCurrentTime As String
            Dim outputFile As StreamWriter
            ' Day and month come from Integer.ToString, so they have no leading zeros, and they
            ' are followed by the locale's short time.
            sCurrentTime = System.DateTime.Now.Day.ToString() + "/" &
                           System.DateTime.Now.Month.ToString() + "/" &
                           System.DateTime.Now.Year.ToString() + " " &
                           System.DateTime.Now.ToShortTimeString()
            If Directory.Exists(sFileName) Then
                'Dont do anything
            Else
                Directory.CreateDirectory(sFileName)
            End If
            If Exists(sFileFullName) = True Then
                outputFile = File.AppendText(sFileFullName)
            Else
                outputFile = File.CreateText(sFileFullName)
            End If
            outputFile.WriteLine("Created on : " + sCurrentTime)
            outputFile.Close()
            outputFile = Nothing
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.CreateFile, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Resets every pack flag to zero and reloads the pack names in the order the flag positions
    ''' refer to; the constructor and RequestResponseValidate call it.
    ''' </summary>
    Public Function UpdatePackIndexes()
        Try
            _PackBinary = "00000000000000000000000"
            _PackInfoArr = _Utils.XmlReaderForPacks()
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.UpdatePackIndexes, " + ex.Source, ex.Message, False)
        End Try
    End Function

    Public Function GenerateDaysUsed(ByVal prmsBinaryPack As String)
        Try
            Dim KeyCount As Integer
            Dim DayIndicator As String
            Dim sReturnKey As String = Nothing
            Dim sWholeKey As String = ""
            Dim sTempStr As String

        Catch ex As Exception
            Utils.LogException("ActivationWizardHandler.GenerateDaysUsed, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the position of a pack name in _PackInfoArr by comparing trimmed lower-case text,
    ''' after mapping the core pack's display name back to its internal name. An unmatched name
    ''' falls through to the Integer default of 0.
    ''' </summary>
    Public Function GetPackIndexFromPackRepo(ByVal prmsPackName As String) As Integer
        Dim iCount As Integer
        Try
            If StrComp(prmsPackName, Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name"), CompareMethod.Text) = 0 Then
                prmsPackName = Utils.GetStringForBrilanix("Software_Core_Pack_Name")
            End If
            For iCount = 0 To _PackInfoArr.Length - 1
                If Trim(LCase(_PackInfoArr(iCount))) = Trim(LCase(prmsPackName)) Then
                    Return iCount
                End If
            Next
        Catch ex As Exception
            Utils.LogException("ActivationWizardHandler.GetPackIndexFromPackRepo, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Sets the character at prmiPackIndex of _PackBinary to '1' by splicing, so index 2 turns
    ''' '000…' into '001…'. An index outside 0 to 22 makes Substring throw, which is logged and
    ''' leaves the flags unchanged.
    ''' </summary>
    Public Function AppendPackInfo(ByVal prmiPackIndex As Integer)
        Dim sTempBinaryFirstDiv As String
        Dim sTempBinarySecDiv As String
        Try
            sTempBinaryFirstDiv = Me._PackBinary.Substring(0, prmiPackIndex)
            sTempBinarySecDiv = Me._PackBinary.Substring(prmiPackIndex + 1)
            Me._PackBinary = sTempBinaryFirstDiv & "1" & sTempBinarySecDiv
        Catch ex As Exception
            'write to error log that error was encountered
            Utils.LogException("ActivationWizardHandler.AppendPackInfo, " + ex.Source, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Appends a block to License_ViewLog.txt in the application's folder under
    ''' CommonApplicationData, listing the serial key and each pack in _ValidRequest and
    ''' _InvalidRequest. It has no Try block, so I/O errors reach the caller, and
    ''' NavigateToNextFrame catches and logs them there.
    ''' </summary>
    Public Function Viewlog() As Boolean
        Dim sInvalidRequestLog() As String
        Dim iCount As Integer
        Dim sFilePath As String
        Dim bPackInstalled As Boolean

        Dim sFileFullname As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Utils.GetStringForBrilanix("ApplicationName") & "\License_ViewLog.txt"
        Dim outputFile As StreamWriter
        If Exists(sFileFullname) = True Then
            outputFile = File.AppendText(sFileFullname)
        Else
            outputFile = File.CreateText(sFileFullname)
        End If

        Dim sCurrentTimeString As String
        sCurrentTimeString = System.DateTime.Now.Day.ToString() + "/" &
                        System.DateTime.Now.Month.ToString() + "/" &
                        System.DateTime.Now.Year.ToString() + " " &
                        System.DateTime.Now.ToShortTimeString()
        ' The time zone's standard name is added after the day/month/year timestamp.
        sCurrentTimeString = sCurrentTimeString + " {" + System.TimeZone.CurrentTimeZone.StandardName + "}"
        outputFile.WriteLine("====================================================================" + ControlChars.CrLf)
        outputFile.WriteLine(vbCrLf + ResourceHandler.ApplicationName + " Activation Log" + ControlChars.CrLf)
        outputFile.WriteLine("Log creation occured on: " & sCurrentTimeString)
        outputFile.WriteLine("Type: Activation")
        outputFile.WriteLine("Your Serial Key is: " & _ValidateObj.gsSerialKey + ControlChars.CrLf)
        ' The core pack is logged under its screen display name, matched case-insensitively
        ' against the stored internal name.
        If Not _ValidRequest = "" Then
            Dim saValidRequest As String() = _ValidRequest.Split(",")
            For iCount = 0 To saValidRequest.Length - 1
                If StrComp(Utils.GetStringForBrilanix("Software_Core_Pack_Name"), saValidRequest(iCount), CompareMethod.Text) = 0 Then
                    outputFile.WriteLine(Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name") & " : Activated")
                Else
                    outputFile.WriteLine(saValidRequest(iCount) & ": Activated ")
                End If
            Next
        End If

        If Not _InvalidRequest = "" Then
            sInvalidRequestLog = _InvalidRequest.Split(",")
            For iCount = 0 To sInvalidRequestLog.Length - 1
                If StrComp(Utils.GetStringForBrilanix("Software_Core_Pack_Name"), sInvalidRequestLog(iCount), CompareMethod.Text) = 0 Then
                    outputFile.WriteLine(Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name") & ": Not Activated ")
                Else
                    outputFile.WriteLine(sInvalidRequestLog(iCount) & ": Not Activated ")
                End If
            Next
        End If
        outputFile.WriteLine("====================================================================" + ControlChars.CrLf)
        outputFile.Close()
        outputFile = Nothing


    End Function
#End Region

#Region "Public Enums"
    ''' <summary>
    ''' The values fix the step order: ShowFrame shows value + 1 as the step number, and
    ''' NavigateToPreviousFrame walks them downward.
    ''' </summary>
    Public Enum Frame As Integer
        PackSelection = 0
        SerialKey = 1
        ReqResponseHandler = 2
        Finish = 3
    End Enum
#End Region

End Class
