' Drives a four-step deactivation wizard on a DeactivationWizard form. The user ticks packs and
' enters a serial key. The request is then either sent to a web address and its reply checked at
' once, or shown so a response can be pasted in. Checked packs become positions in a 23-character
' bit string, which is turned into a number, joined with version, random, serial and filler parts,
' encrypted and stored under the "DeactivationRequest" entry. Validation re-reads that stored
' request and parses the response; each pack whose bit is set in both is marked "False", has its
' file deleted and is recorded for the log. Most methods catch and log exceptions, so a failure
' shows up as a default return value rather than an error.
Option Explicit On 

Imports System.IO
Imports System.Net

Imports GardaTia.Resources

Public Class DeactivationWizardHandler

  Private Const CLASSNAME As String = "DeactivationWizardHandler"

  Private _ActivationForm As DeactivationWizard
  ''' <summary>
  ''' Bounds used by the button-enabling checks: Next is off only on _EndFrame, and Previous is off
  ''' on _StartFrame among others.
  ''' </summary>
  Private _StartFrame As Frame = Frame.PackSelection
  Private _EndFrame As Frame = Frame.Finish
  Private _CurrentFrame As Frame
  Private _NotActivatedPacks As ArrayList
  ''' <summary>
  ''' Pack names in bit order: the name at index i matches character i of _PackBinary and position i
  ''' + 1 in the binary strings compared in RequestResponseValidate.
  ''' </summary>
  Private _PackInfoArr() As String
  Private _FileObj As New FileManager
  ''' <summary>
  ''' One character per pack index, set to "1" by AppendPackInfo for each checked pack. Bits already
  ''' set stay set until UpdatePackIndexes resets the string.
  ''' </summary>
  Private _PackBinary As String
  Private _Utils As New Utils
  Private _EncObj As New Encrypt()
  Private _ValidateObj As New Validate
  ''' <summary>
  ''' Comma-separated pack names built by RequestResponseValidate; Viewlog writes those in
  ''' _InvalidRequest as not deactivated and those in _ValidRequest as deactivated.
  ''' </summary>
  Private _InvalidRequest As String
  Private _ValidRequest As String
  ''' <summary>
  ''' Created on the first request generation and then reused, so every request this instance builds
  ''' carries the same random part.
  ''' </summary>
  Private _RandomStr As String = ""
  ''' <summary>
  ''' Set by IsRequestGenerated; ShowFrame reads it to decide whether to reload the stored request
  ''' into the request box.
  ''' </summary>
  Private _bRequestGenerated As Boolean
  Private temp As String

 
  ''' <summary>
  ''' Picks the first frame by whether a deactivation request is already stored, so a wizard
  ''' reopened after an offline request resumes at the request/response step. IsRequestGenerated
  ''' must run first, and the form must be assigned before ShowFrame, which reads its controls.
  ''' </summary>
  Public Sub New(ByRef prmObjFrm As System.Windows.Forms.Form)
    If IsRequestGenerated() Then
      _CurrentFrame = Frame.ReqResponseHandler
      _ActivationForm = DirectCast(prmObjFrm, DeactivationWizard)
      ShowFrame(Frame.ReqResponseHandler)
    Else
      _CurrentFrame = Frame.PackSelection
      _ActivationForm = DirectCast(prmObjFrm, DeactivationWizard)
      ShowFrame(Frame.PackSelection)
    End If

    ' make View button visible only when deactivation is successful
    _ActivationForm.btnViewLog.Visible = False
    ' Loads pack names and clears the bit string after the first frame is shown; request
    ' generation and validation both rely on these.
    UpdatePackIndexes()

  End Sub

  Public Property Wizard() As System.Windows.Forms.Form
    Get
      Return _ActivationForm
    End Get
    Set(ByVal value As System.Windows.Forms.Form)
      _ActivationForm = DirectCast(value, DeactivationWizard)
    End Set
  End Property

  Public Property CurrentFrame() As Frame
    Get
      Return _CurrentFrame
    End Get
    Set(ByVal value As Frame)
      _CurrentFrame = value
    End Set
  End Property

#Region "implementation"

  ''' <summary>
  ''' The values give the step order: ShowFrame shows the value plus one as the step number, so
  ''' SerialKey (1) shows "Step 2".
  ''' </summary>
  Public Enum Frame
    PackSelection = 0
    SerialKey
    ReqResponseHandler
    Finish
  End Enum

  ''' <summary>
  ''' Returns whether a "DeactivationRequest" entry exists and stores the answer in
  ''' _bRequestGenerated. On an exception it logs and returns the default False, leaving the flag
  ''' unchanged.
  ''' </summary>
  Public Function IsRequestGenerated() As Boolean

    Try
      If _FileObj.IsFileEntryPresent("DeactivationRequest") Then
        _bRequestGenerated = True
        Return True

      Else
        _bRequestGenerated = False
        Return False
      End If

    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.IsRequestGenerated, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Hides every group box and then shows only the requested one. The frame is recorded and the
  ''' step label updated even when the pack page closes the form instead.
  ''' </summary>
  Public Function ShowFrame(ByVal prmFrameName As Frame)
    Try

      MakeAllFramesVisible(False)

      Select Case (prmFrameName)

        Case Frame.PackSelection

          ' On an empty list the first call fills it and returns False. The second call then
          ' returns True only if at least one pack was added, so False here means no pack is left
          ' to deactivate.
          UpdatePacksListBox()
          If (UpdatePacksListBox() = False) Then
            MsgBox(Utils.GetString("ALL_PACKS_DEACTIVATED"), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Utils.GetString(1026))
            _ActivationForm.Close()
          Else
            GetFrame(Frame.PackSelection).Visible = True
            UpdatePacksListBox()
          End If

        Case Frame.Finish

          ' Offline runs write the log here. The online paths in NavigateToNextFrame call Viewlog
          ' themselves after showing Finish, so each successful path writes one log block.
          _ActivationForm.btnViewLog.Visible = True
          If _ActivationForm.rbOffline.Checked Then
            'Offline Activation
            Viewlog()
          End If
          _ActivationForm.btnExit2.Text = "&Finish"
          GetFrame(Frame.Finish).Visible = True

        Case Frame.ReqResponseHandler

          ' Only a request found by IsRequestGenerated is reloaded; a request generated in this
          ' session is already in the box.
          If _bRequestGenerated Then
            _ActivationForm.tbRequest.Text = _FileObj.ReadFileEntry("DeactivationRequest")
          End If

          GetFrame(Frame.ReqResponseHandler).Visible = True

        Case Frame.SerialKey
          GetFrame(Frame.SerialKey).Visible = True

      End Select

      _CurrentFrame = prmFrameName
      ' _CurrentFrame + 1 is computed as a number before the concatenation, so ReqResponseHandler
      ' (2) gives "Step 3".
      _ActivationForm.lblStepInfo.Text = "Step " & _CurrentFrame + 1

    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.ShowFrame, " & ex.Source, ex.Message, False)
    End Try

  End Function

  ''' <summary>
  ''' Returns True at once if the list already has items. Otherwise it reads the packs, adds each
  ''' non-empty not-deactivated name through FillListBox and falls through, returning False.
  ''' </summary>
  Public Function UpdatePacksListBox() As Boolean
    Try

      If (_ActivationForm.clbPackList.Items.Count > 0) Then

        Return True
      Else

        _FileObj.ReadPacks()

        _NotActivatedPacks = New ArrayList

        Dim i As Integer
        For i = 0 To UBound(_FileObj.NonDeactivatedPacks)
          If (_FileObj.NonDeactivatedPacks(i) <> Nothing) Then
            FillListBox(_FileObj.NonDeactivatedPacks(i))
          End If
        Next
      End If
    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.UpdatePacksListBox, " & ex.Source, ex.Message, False)
    End Try
  End Function

  Public Function FillListBox(ByVal NonDeActivated As [String])
    Try
      ' The core pack is listed under its display name, which GetPackIndexFromPackRepo maps back.
      ' Every item is added already checked.
      If StrComp(NonDeActivated, Utils.GetStringForBrilanix("Software_Core_Pack_Name"), CompareMethod.Text) = 0 Then
        _ActivationForm.clbPackList.Items.Add(Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name"), True)
      Else
        _ActivationForm.clbPackList.Items.Add(NonDeActivated, True)
      End If
    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.FillListBox, " & ex.Source, ex.Message, False)
    End Try
  End Function


  ''' <summary>
  ''' Maps each frame to its group box on the form; ShowFrame and MakeAllFramesVisible rely on every
  ''' enum value having a case here.
  ''' </summary>
  Public Function GetFrame(ByVal prmFrameName As Frame) As GroupBox
    Try
      Dim retFrame As GroupBox

      Select Case prmFrameName
        Case Frame.PackSelection
          retFrame = _ActivationForm.grpPackSelect
        Case Frame.Finish
          retFrame = _ActivationForm.grpFinishPage
        Case Frame.ReqResponseHandler
          retFrame = _ActivationForm.grpReqResHandler
        Case Frame.SerialKey
          retFrame = _ActivationForm.grpSerialKey
      End Select

      Return retFrame

    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.GetFrame, " & ex.Source, ex.Message, False)
    End Try
  End Function

  Public Function MakeAllFramesVisible(ByVal prmbVisible As [Boolean])
    Try
      GetFrame(Frame.PackSelection).Visible = prmbVisible
      GetFrame(Frame.Finish).Visible = prmbVisible
      GetFrame(Frame.ReqResponseHandler).Visible = prmbVisible
      GetFrame(Frame.SerialKey).Visible = prmbVisible
    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.MakeAllFramesVisible, " & ex.Source, ex.Message, False)
    End Try
  End Function


  Public Function IsNextButtonEnabled() As Boolean
    Try
      If _CurrentFrame = _EndFrame Then
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.IsNextButtonEnabled, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Previous is also off on the request/response frame, so once a request exists the button cannot
  ''' step back from it.
  ''' </summary>
  Public Function IsPreviousButtonEnabled() As Boolean
    Try
      If _CurrentFrame = _StartFrame Then
        Return False
      ElseIf _CurrentFrame = _EndFrame Then
        Return False
      ElseIf _CurrentFrame = Frame.ReqResponseHandler Then
        Return False
      Else
        Return True

      End If

    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.IsPreviousButtonEnabled, " & ex.Source, ex.Message, False)
    End Try
  End Function


  ''' <summary>
  ''' Moves forward from the current frame and returns True on every frame except Finish. A failed
  ''' check shows a message and leaves the user on the same frame.
  ''' </summary>
  Public Function NavigateToNextFrame() As Boolean
    Try
      Dim bOne As Boolean
      Dim iIndex As Integer
      Dim bSerialKeyPresent As Boolean
      Dim strSerialkey As String
      Dim bUncheckedAllPacks As Boolean = True
      Dim sMessage As String
      Dim sTitle As String

      Select Case _CurrentFrame
        Case Frame.PackSelection
          ' Disallow moving to next frame (serial key page) without selecting any packs
          For iIndex = 0 To _ActivationForm.clbPackList.Items.Count - 1
            ' Any state other than Unchecked counts as a selection here.
            If _ActivationForm.clbPackList.GetItemCheckState(iIndex) <> Windows.Forms.CheckState.Unchecked Then
              bUncheckedAllPacks = False
            End If
          Next

          If bUncheckedAllPacks = True Then
            sMessage = Utils.GetString("SELECT_PACKS_TO_DEACTIVATE")
            sTitle = Utils.GetString(1026)

            MsgBox(sMessage, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, sTitle)
            bOne = True
          End If

          If bOne = True Then
            ShowFrame(Frame.PackSelection)
            Return True
          Else
            ShowFrame(Frame.SerialKey)
            Return True
          End If
        Case Frame.Finish
          Return False

        Case Frame.ReqResponseHandler

          ' Checks the response in tbResponse against the stored request. On failure a warning is
          ' shown and the frame does not change.
          If (RequestResponseValidate() = True) Then
            ShowFrame(Frame.Finish)
            If (_ActivationForm.rbOffline.Checked = False) Then
              ' online activation
              Viewlog()

            End If
          Else
            sMessage = Utils.GetString("warningRes")
            sTitle = Utils.GetString(1026)

            MsgBox(sMessage, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, sTitle)

          End If
          Return True

        Case Frame.SerialKey

          ' An empty serial key box keeps the user on this frame.
          If (_ActivationForm.txtSerialkey.Text.Length < 1) Then

            sMessage = Utils.GetString("warningSerial")
            sTitle = Utils.GetString(1026)

            MsgBox(sMessage, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, sTitle)
            If (True = True) Then
              ShowFrame(Frame.SerialKey)
            End If
          Else
            If (_ActivationForm.rbOnline.Checked = True) Then ' online activation
              ' A stored serial key must match the typed one, ignoring case. When no key is
              ' stored, any non-empty key is accepted.
              bSerialKeyPresent = _FileObj.IsFileEntryPresent("SerialKey")

              If (bSerialKeyPresent = True) Then    ' checks the presence of serial key
                strSerialkey = _FileObj.ReadFileEntry("SerialKey")

                If (StrComp(_ActivationForm.txtSerialkey.Text, strSerialkey, CompareMethod.Text) = 0) Then

                  ' The request must exist before IsOnlineActivated, which sends tbRequest's text.
                  ' A server reply longer than 10 characters is already in tbResponse when
                  ' RequestResponseValidate reads it.
                  GenerateRequestCode()
                  If IsOnlineActivated() Then
                    _ActivationForm.Cursor = Cursors.WaitCursor
                    If (RequestResponseValidate() = True) Then
                      ShowFrame(Frame.Finish)
                      Viewlog()
                    Else
                      _ActivationForm.tbResponse.Text = ""
                      sMessage = Utils.GetString("warningRes")
                      sTitle = Utils.GetString(1026)

                      MsgBox(sMessage, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, sTitle)
                    End If
                    _ActivationForm.Cursor = Cursors.Default

                  End If
                Else
                  ' Shown when the typed key differs from the stored one; no request is generated.
                  sMessage = Utils.GetString(1002)
                  sTitle = Utils.GetString(1026)

                  MsgBox(sMessage, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, sTitle)

                End If
              Else

                GenerateRequestCode()
                If IsOnlineActivated() Then
                  _ActivationForm.Cursor = Cursors.WaitCursor
                  If (RequestResponseValidate() = True) Then
                    ShowFrame(Frame.Finish)

                    Viewlog()
                  Else
                    _ActivationForm.tbResponse.Text = ""
                    sMessage = Utils.GetString("warningRes")
                    sTitle = Utils.GetString(1026)

                    MsgBox(sMessage, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, sTitle)
                  End If
                  _ActivationForm.Cursor = Cursors.Default

                End If
              End If
            Else
              ' offline activation: checks the presence of serial key

              _ActivationForm.tbResponse.Text = ""

              bSerialKeyPresent = _FileObj.IsFileEntryPresent("SerialKey")

              If bSerialKeyPresent Then
                strSerialkey = _FileObj.ReadFileEntry("SerialKey")

                If (StrComp(_ActivationForm.txtSerialkey.Text, strSerialkey, CompareMethod.Text) = 0) Then

                  _ActivationForm.tbResponse.Text = ""
                  ' Offline: the request is generated and displayed so it can be passed on;
                  ' validation waits until a pasted response is submitted with Next.
                  GenerateRequestCode()
                  ShowFrame(Frame.ReqResponseHandler)

                Else
                  sMessage = Utils.GetString(1002)
                  sTitle = Utils.GetString(1026)

                  MsgBox(sMessage, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, sTitle)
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
      ' Puts the cursor back in case the exception came while the wait cursor was showing.
      _ActivationForm.Cursor = Cursors.Arrow
      Utils.LogException("DeactivationWizardHandler.NavigateToNextFrame, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Sends the request text appended to the configured address and reads at most 256 characters in
  ''' one Read call. The reply is judged by length: more than 10 characters is a response code,
  ''' exactly 4 is a message key shown to the user, and anything else is reported as an invalid key.
  ''' </summary>
  Public Function IsOnlineActivated() As Boolean
    Dim sResponseCode As String
    Dim iIndex As Integer
    Dim cResCode(256) As Char
    Dim sData As String
    Dim strRequest As String

    Dim webreq As WebRequest
    Dim webres As WebResponse
    Dim strm As Stream
    Dim urlstream As StreamReader
    Try
      strRequest = _ActivationForm.tbRequest.Text
      webreq = WebRequest.Create(ResourceHandler.GetString("Online_Activate_String") & strRequest)
      webres = webreq.GetResponse()

      strm = webres.GetResponseStream()
      urlstream = New StreamReader(strm)

      iIndex = urlstream.Read(cResCode, 0, 256)
      sData = New String(cResCode, 0, iIndex)

      If (iIndex > 0) Then
        _ActivationForm.tbResponse.Text = sData

      End If

      If iIndex > 10 Then
        Return True

      ElseIf iIndex = 4 Then
        sResponseCode = Utils.GetString(sData)
        MsgBox(sResponseCode, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Utils.GetString(1026))
        _ActivationForm.tbResponse.Text = ""
        _FileObj.DeleteFileEntry("ActivationRequest")
        Return False

      Else
        sResponseCode = Utils.GetString("INVALID_KEY")
        MsgBox(sResponseCode, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Utils.GetString(1026))
        _ActivationForm.tbResponse.Text = ""
        _FileObj.DeleteFileEntry("ActivationRequest")
        Return False

      End If

    Catch ex As Exception
      ' Exceptions are not logged here; the caller only sees False.
      _ActivationForm.Cursor = Cursors.Arrow
      Return False
    Finally
      ' Closing the reader in Finally covers every return and exception path.
      If Not urlstream Is Nothing Then
        urlstream.Close()
        urlstream = Nothing
      End If
    End Try

  End Function

  ''' <summary>
  ''' Steps back one frame; on PackSelection nothing changes and False is returned.
  ''' </summary>
  Public Function NavigateToPreviousFrame() As Boolean
    Try
      Select Case _CurrentFrame
        Case Frame.PackSelection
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
      Utils.LogException("DeactivationWizardHandler.IsOnlineActivated, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Builds the request: the bit of each checked pack is set, and the bit string is converted to
  ''' decimal. Five parts are joined in fixed order (packs, version, random, serial, filler) and
  ''' encrypted. The result goes both to the request box and to the stored "DeactivationRequest"
  ''' entry that RequestResponseValidate later parses.
  ''' </summary>
  Public Function GenerateRequestCode() As Boolean
    Dim sReqCode As String
    Dim sTempString As String
    Dim sUnusedCode As String
    Dim sSerialKey As String
    Dim iPackIndex As Integer
    Dim iIndex As Integer
    Dim counter As Integer = 0

    Try
      Dim sVersion() As String

      For iIndex = 0 To _ActivationForm.clbPackList.Items.Count - 1

        If _ActivationForm.clbPackList.GetItemCheckState(iIndex) = _
                  Windows.Forms.CheckState.Checked Then

          ' Display names are mapped back to pack names before the lookup. AppendPackInfo then
          ' sets that index, so index 2 gives "00100000000000000000000".
          iPackIndex = GetPackIndexFromPackRepo( _
           CType(_ActivationForm.clbPackList.Items.Item(iIndex), String))
          AppendPackInfo(iPackIndex)
        End If
      Next

      sTempString = CType(Utils.BinarytoDecimal(_PackBinary), String)

      If sTempString.Length <= 19 Then
        sTempString = Utils.StringFiller(sTempString, 7, True)
      End If

      ' Only the first two version parts are used, so "3.2.1" yields "V32";
      ' RequestResponseValidate turns the response's version back into "3.2".
      sVersion = Utils.GetBelrivoVersion().Split(".")
      _ValidateObj.gsVersionNo = "V" + sVersion(0) + sVersion(1)

      If _RandomStr = "" Then
        _RandomStr = Utils.RandomString(5, False)
      End If

      sSerialKey = _ActivationForm.txtSerialkey.Text

      If (sSerialKey.Length <= 19) Then
        sSerialKey = Utils.StringFiller(sSerialKey, 19, False)
      End If

      sUnusedCode = Utils.RandomString(7, False)
      ' Keeps seven characters with "0" forced into the third, so "ABCDEFG" becomes "AB0DEFG". The
      ' response check tests that third character for 0.
      sUnusedCode = (Left(sUnusedCode, 2) & "0" + Right(sUnusedCode, 4))

      sReqCode = (sTempString & _ValidateObj.gsVersionNo & _RandomStr & _
        sSerialKey & sUnusedCode)

      temp = (_ValidateObj.gsVersionNo & _RandomStr & sSerialKey & sTempString & _
        sUnusedCode)

      If _EncObj Is Nothing Then
        _EncObj = New Encrypt
      End If

      temp = _EncObj.EncryptResponseCode(temp)
      sReqCode = _EncObj.EncryptRequestCode(sReqCode)

      _ActivationForm.tbRequest.Text = sReqCode
      _FileObj.UpdateFileEntry("DeactivationRequest", sReqCode)

    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.GenerateRequestCode, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Returns True only when all of these hold: the stored request and the response both parse, the
  ''' response's filler has 0 as its third character, the serial keys match exactly
  ''' (case-sensitive), and characters 4 to 8 of both random parts match. Any other outcome,
  ''' including an exception from CInt, leaves the default False.
  ''' </summary>
  Public Function RequestResponseValidate() As Boolean
    Dim DecryptVariable As New Encrypt()
    Try

      If (_ValidateObj.CheckValidRequestCodeFormat(_FileObj.ReadFileEntry("DeactivationRequest")) = True) Then
        Dim strReqPacksBinary As String = Utils.DecialtoBinary(_ValidateObj.reqPacksKey)
        Dim strCode As String = _ActivationForm.tbResponse.Text
        Dim strGenPacksBinary As String

        If (_ValidateObj.CheckValidResponseCodeFormat(strCode) = True) Then
          If (CInt(Mid(_ValidateObj.gsUnusedCode, 3, 1)) = 0) Then
            If (StrComp(_ValidateObj.gsSerialKey, _ValidateObj.reqSerialKey, CompareMethod.Binary) = 0) Then

              ' Reverses the "V" prefix built at request time: "V32" becomes "32", then "3.2".
              _ValidateObj.gsVersionNo = _ValidateObj.gsVersionNo.Remove(0, 1)
              _ValidateObj.gsVersionNo = _ValidateObj.gsVersionNo.Insert(1, ".")

              ' comparing random number
              If (StrComp(Mid(_ValidateObj.gsRandomKey, 4, 5), Mid(_ValidateObj.reqRandomKey, 4, 5), CompareMethod.Binary) = 0) Then

                ' validate only those requested packs
                UpdatePackIndexes()
                ' The pack names were just reloaded, so bit positions map onto the current pack
                ' list.
                strGenPacksBinary = Utils.DecialtoBinary(_ValidateObj.gsPacksKey)
                _InvalidRequest = ""

                ' The result is set before the pack loop. A response that confirms none of the
                ' requested packs still returns True, with those packs listed in _InvalidRequest.
                RequestResponseValidate = True

                Dim strSessionId As String

                ' A new 5-character session id is written to both entries below.
                strSessionId = Utils.RandomString(5, True)
                _FileObj.UpdatePyramidFileEntry("SessionID", strSessionId)
                _FileObj.UpdateFileEntry("SessionID", strSessionId)

                ' Delete deactivation request
                If _FileObj.IsFileEntryPresent("DeactivationRequest") Then
                  ' Removing the stored request makes the next wizard open on pack selection.
                  _FileObj.DeleteFileEntry("DeactivationRequest")
                End If

                ' Position i maps to _PackInfoArr(i - 1). A pack counts as deactivated only when
                ' its bit is 1 in both the request and the response.
                For iIndex As Integer = 1 To CType(Len(strReqPacksBinary) - 1, Integer)
                  ' Compare the requested pack bit and generated pack bit

                  If Mid(strReqPacksBinary, iIndex, 1) = 1 Then
                    If (Mid(strGenPacksBinary, iIndex, 1) = 1) Then

                      ' Positions 1 and 9 also call ReplaceRegularToTrialFile.
                      If iIndex = 1 Or iIndex = 9 Then
                        _FileObj.ReplaceRegularToTrialFile()

                      End If

                      ' Deletes the pack's file and records its status as "False".
                      DeleteFile(CType(_PackInfoArr(iIndex - 1), String))
                      Dim strTempPackStatus As String
                      strTempPackStatus = (CStr("False"))
                      _FileObj.UpdateFileEntry(CType(_PackInfoArr(iIndex - 1), String), strTempPackStatus)

                      ' collect only those validated
                      If _ValidRequest = Nothing Then
                        _ValidRequest = _PackInfoArr(iIndex - 1)
                      Else
                        _ValidRequest += "," & _PackInfoArr(iIndex - 1)
                      End If

                      _FileObj.UpdateFileEntry(CType(_PackInfoArr(iIndex - 1), String), strTempPackStatus)

                    Else
                      ' unable to validate this pack!
                      If (_InvalidRequest = Nothing) Then

                        _InvalidRequest = _PackInfoArr(iIndex - 1)
                      Else
                        _InvalidRequest += "," & _PackInfoArr(iIndex - 1)
                      End If


                    End If
                  End If
                Next

              End If
            End If

          End If

        End If

      End If

      ' Runs whether or not validation succeeded: once ReadAllPacksStatus(False) reports True, the
      ' stored serial key is removed.
      If (_FileObj.ReadAllPacksStatus(False) = True) Then
        ' Remove the sn during deactivation.
        _FileObj.DeleteFileEntry("SerialKey")
      End If

    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.RequestResponseValidate, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Deletes "&lt;name&gt;.txt" from the fixed directory if it is there; a missing file is not an
  ''' error.
  ''' </summary>
  Public Function DeleteFile(ByVal prmsFileName As String)
    Dim sFilePath As String
    Try
      Dim sDirectory As String = "c:\temp\"
      sFilePath = sDirectory & prmsFileName & ".txt"

      If System.IO.File.Exists(sFilePath) = True Then
        System.IO.File.Delete(sFilePath)
      End If
    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.DeleteFile, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Resets the bit string to 23 zeros, one per possible pack index, and reloads the pack name
  ''' array.
  ''' </summary>
  Public Function UpdatePackIndexes()
    Try

      _PackBinary = "00000000000000000000000"

      _PackInfoArr = _Utils.XmlReaderForPacks()
    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.UpdatePackIndexes, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Finds the index by a trimmed, case-insensitive comparison, after turning the core pack's
  ''' display name back into its internal name.
  ''' </summary>
  Public Function GetPackIndexFromPackRepo(ByVal prmsPackName As String) As Integer
    Try
      Dim dwCount As Integer
      ' return the pack index from the pack list
      If StrComp(prmsPackName, Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name"), CompareMethod.Text) = 0 Then
        prmsPackName = Utils.GetStringForBrilanix("Software_Core_Pack_Name")
      End If

      For dwCount = 0 To _PackInfoArr.Length - 1

        If Trim(LCase(_PackInfoArr(dwCount))) = _
                Trim(LCase(prmsPackName)) Then

          Return dwCount
        End If
      Next
    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.GetPackIndexFromPackRepo, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Puts "1" at the given index while keeping the string length; an index outside the string
  ''' throws, and the exception is logged.
  ''' </summary>
  Public Function AppendPackInfo(ByVal prmiPackIndex As Integer)
    Try
      ' Append the 1 on the packindex position
      Dim sString1, sString2 As String
      sString1 = _PackBinary.Substring(0, prmiPackIndex)
      sString2 = _PackBinary.Substring(prmiPackIndex + 1)
      _PackBinary = (sString1 + "1" + sString2)

    Catch ex As Exception
      Utils.LogException("DeactivationWizardHandler.AppendPackInfo, " & ex.Source, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Appends a block to License_ViewLog.txt under the common application data folder, creating the
  ''' file on first use. The block holds the time, the serial key from the last parsed response,
  ''' each pack in _ValidRequest as deactivated and each in _InvalidRequest as not. Always returns
  ''' False.
  ''' </summary>
  Public Function Viewlog() As Boolean
    Dim strLog As String
    Dim sw As StreamWriter
    Dim Datenow As String
    Dim variable As String
    Dim findex As Integer
    Dim strInvalid As String
    Dim strRoot As String
    strRoot = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Utils.GetStringForBrilanix("ApplicationName")
    strLog = strRoot & "\" & "License_ViewLog.txt"
    If File.Exists(strLog) Then
      sw = File.AppendText(strLog)
    Else
      sw = File.CreateText(strLog)
    End If

    ' Day/month/year order without padding, followed by the short time and the standard time zone
    ' name.
    Datenow = DateTime.Now.Day.ToString & "/" & DateTime.Now.Month.ToString & "/" & DateTime.Now.Year.ToString & " " & DateTime.Now.ToShortTimeString
    Datenow += " " & "{" & TimeZone.CurrentTimeZone.StandardName & "}"
    sw.WriteLine("====================================================================" & _
                       vbNewLine)
    sw.WriteLine(vbNewLine & ResourceHandler.ApplicationName + " Deactivation Log " & vbNewLine)
    sw.WriteLine("Log creation occured on: " + Datenow)
    sw.WriteLine("Type: Deactivation")
    sw.WriteLine("Your Serial Key is: " & _ValidateObj.gsSerialKey & vbNewLine)

    If _ValidRequest <> "" Then
      Dim activ() As String = _ValidRequest.Split(",")
      Dim index As Integer
      For index = 0 To CType(activ.Length - 1, Integer)
        ' The core pack is logged under its display name, as in the pack list.
        If StrComp(Utils.GetStringForBrilanix("Software_Core_Pack_Name"), activ(index), CompareMethod.Text) = 0 Then
          sw.WriteLine(Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name") & " : " & "Deactivated ")
        Else
          sw.WriteLine(activ(index) & ": " & "Deactivated ")
        End If

      Next
    End If
    If _InvalidRequest <> "" Then
      strInvalid = _InvalidRequest
      variable = strInvalid
      Dim invalid() As String = variable.Split(",")
      For findex = 0 To CType(invalid.Length - 1, Integer)
        If StrComp(Utils.GetStringForBrilanix("Software_Core_Pack_Name"), invalid(findex), CompareMethod.Text) = 0 Then
          sw.WriteLine(Utils.GetStringForBrilanix("Software_Core_Pack_Screen_Display_Name") & ": " & "Not Deactivated ")
        Else
          sw.WriteLine(invalid(findex) & ": " & "Not Deactivated ")
        End If

      Next
    End If
    sw.WriteLine("====================================================================" & vbNewLine)
    sw.Close()
    sw = Nothing
    Return False


  End Function
#End Region

End Class
