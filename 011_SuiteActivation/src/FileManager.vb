Imports System.IO
Imports CAPICOM

Public Class FileManager

    Private Const CLASSNAME As String = "FileManager"

    ''' <summary>
    ''' Folder that holds the trial file, its temporary copies and the IDX binaries. It is set once
    ''' in the constructor, and every path in the trial-file and file-swap methods is built from it.
    ''' </summary>
    Private _TrialFilePath As String
    Private _PackInfo As ArrayList
    ''' <summary>
    ''' Holds the names of packs whose first '$' field converted to True, filled from index 0 by
    ''' ReadPacks. It starts as two Nothing entries, and those stay if ReadPacks finds no such pack.
    ''' </summary>
    Private _ActivatedPackInfo As String() = New String(1) {}
    ''' <summary>
    ''' Holds the names of packs whose first field converted to False, or whose value did not split
    ''' into exactly three '$' fields. ReadPacks fills it the same way.
    ''' </summary>
    Private _DeactivatedPackInfo As String() = New String(1) {}
    Private _PackStatus As String() = New String(1) {}
    ''' <summary>
    ''' Scratch state for the pack line parsed most recently. ReadPacks and GetPackStatus both
    ''' overwrite these as they scan, so after a call they reflect the last line examined, not a
    ''' chosen pack.
    ''' </summary>
    Private _PackName As String
    Private _ActivatedStatus As Boolean
    ''' <summary>
    ''' Second and third '$' fields of the last three-field pack line seen by ReadPacks, kept as raw
    ''' text.
    ''' </summary>
    Private _ActivationDate As String
    Private _ExtendedDays As String

    Private _encrptObj As New Encrypt

    ''' <summary>
    ''' Secret passed to SetSecret by both Encrypt and Decrypt. Changing it leaves every trial file
    ''' already encrypted with it unreadable by Decrypt.
    ''' </summary>
    Private Const ENCRYPTION_PASSWORD As String = "<encryption-password>"


    Public gsRequest As String
    Public gsResponse As String

    ''' <summary>
    ''' Returns the same array instance that ReadPacks fills. ReDim Preserve allocates a new array,
    ''' so a caller still holding the old one does not see later ReadPacks results.
    ''' </summary>
    Public ReadOnly Property NonDeactivatedPacks() As String()
        Get
            Return _ActivatedPackInfo
        End Get
    End Property

    Public ReadOnly Property NonActivatedPacks() As String()
        Get
            Return _DeactivatedPackInfo
        End Get
    End Property

    Public ReadOnly Property PackStatus() As String()
        Get
            Return _PackStatus
        End Get
    End Property

    ''' <summary>
    ''' Builds _TrialFilePath from the machine-wide application data folder, the configured
    ''' application name and an Interactivities subfolder. If the name lookup throws, the error is
    ''' logged and the path stays Nothing.
    ''' </summary>
    Public Sub New()

        Try
            _TrialFilePath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & _
            Utils.GetStringForBrilanix("ApplicationName") + "\Interactivities"
        Catch ex As Exception
            Utils.LogException("FileManager.GetBelrivoPath, " & ex.Source, ex.Message, False)

        End Try

    End Sub

    ''' <summary>
    ''' Encrypts a string with CAPICOM's password-based EncryptedData using RC2 and returns the
    ''' encoded ciphertext that EncryptFile writes to disk. An empty input raises an exception that
    ''' the Catch logs, so the function then returns Nothing; it does the same on any CAPICOM
    ''' failure.
    ''' </summary>
    Public Function Encrypt(ByVal strSourceDataBuffer As String) As String
        Try

            ' Create the object that will do all the encryption heavy lifting
            Dim oEncryptedData As New CAPICOM.EncryptedData

            Dim oEncryptedValue As Object
            If strSourceDataBuffer = "" Then
                Throw New Exception("DataBuffer cannot be empty")
            Else

                With oEncryptedData

                    ' Set the encryption algorithm
                    .Algorithm.Name = CAPICOM.CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_RC2
                    .Algorithm.KeyLength = CAPICOM.CAPICOM_ENCRYPTION_KEY_LENGTH.CAPICOM_ENCRYPTION_KEY_LENGTH_40_BITS

                    ' Put the data to encrypt into the object
                    .Content = strSourceDataBuffer

                    ' Set up the password
                    .SetSecret(ENCRYPTION_PASSWORD, CAPICOM.CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD)

                    ' Now perform the actual encryption
                    oEncryptedValue = .Encrypt

                    ' Check to see if we've got a valid result
                    If Len(oEncryptedValue) < 1 Then
                        Encrypt = ""
                    Else
                        Encrypt = oEncryptedValue
                    End If

                End With
                oEncryptedData = Nothing
            End If

        Catch ex As Exception
            Utils.LogException("FileManager.Encrypt, " & ex.Source, ex.Message, False)

        End Try
    End Function

    ''' <summary>
    ''' Reverses Encrypt: it sets RC2 and the shared secret, hands the encoded text to CAPICOM and
    ''' returns the recovered plaintext from .Content. Any failure, such as text not produced with
    ''' this secret, is logged and the function returns Nothing.
    ''' </summary>
    Public Function Decrypt(ByVal strEncryptedData As String) As String

        Try

            Dim oEncryptedData As New CAPICOM.EncryptedDataClass

            With oEncryptedData


                .Algorithm.Name = CAPICOM.CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_RC2
                .Algorithm.KeyLength = CAPICOM.CAPICOM_ENCRYPTION_KEY_LENGTH.CAPICOM_ENCRYPTION_KEY_LENGTH_56_BITS
                .SetSecret(ENCRYPTION_PASSWORD, CAPICOM.CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD)

                ' Decrypt parses the encoded message and replaces .Content, so Content must be
                ' read only after this call.
                .Decrypt(strEncryptedData)

                Dim lsFileContents As String = .Content

                Decrypt = lsFileContents

            End With

        Catch ex As Exception
            Utils.LogException("FileManager.Decrypt, " & ex.Source, ex.Message, False)

        End Try
    End Function

    ''' <summary>
    ''' Encrypts the trial file in place. The whole plaintext is read, encrypted and written to a
    ''' temporary decty.txt in the same folder, which then replaces the original. DecryptFile is its
    ''' inverse. UpdateFileEntry, DeleteFileEntry, ReadAllPacksStatus and ReadAllPacksPaid call
    ''' DecryptFile first and this method afterwards, so the file is left encrypted again.
    ''' </summary>
    Public Function EncryptFile() As Boolean
        Dim lswriter As StreamWriter
        Dim lsreader As StreamReader
        Dim original As Object
        Dim encrypted As Object
        Dim filepath As String = _TrialFilePath + "\" + Utils.GetStringForBrilanix("Software_TrialFileName")
        Dim tempfilepath As String = _TrialFilePath + "\decty.txt"
        Try
            ' Clears any leftover temp file from an interrupted earlier run before a new one is
            ' created.
            If File.Exists(tempfilepath) Then
                File.Delete(tempfilepath)
            End If

            ' The writer is opened before the reader. If the trial file is missing, OpenText
            ' throws with the writer already open; the Finally block then closes the writer and
            ' removes the temp file.
            lswriter = File.CreateText(tempfilepath)
            lsreader = File.OpenText(filepath)

            original = lsreader.ReadToEnd
            encrypted = Encrypt(original)
            lswriter.Write(encrypted)


            ' Both streams must be closed before the Delete and Copy below, because an open handle
            ' on either file makes those calls fail. Setting them to Nothing keeps the Finally
            ' block from closing them a second time.
            If Not lsreader Is Nothing Then
                lsreader.Close()
                lsreader = Nothing
            End If

            If Not lswriter Is Nothing Then
                lswriter.Close()
                lswriter = Nothing
            End If

            ' File.Copy without an overwrite flag throws when the target exists, so the original
            ' is deleted first. Between these two calls, the temp file holds the only copy of the
            ' data.
            File.Delete(filepath)
            File.Copy(tempfilepath, filepath)
            File.Delete(tempfilepath)

            Return True

        Catch ex As Exception
            Utils.LogException("FileManager.EncryptFile, " & ex.Source, ex.Message, False)
            Return False

        Finally
            ' Runs on success and on failure. On the success path the streams are already Nothing
            ' and the temp file is already gone, so these checks do nothing.
            If Not lsreader Is Nothing Then
                lsreader.Close()
                lsreader = Nothing
            End If

            If Not lswriter Is Nothing Then
                lswriter.Close()
                lswriter = Nothing
            End If

            If File.Exists(tempfilepath) Then
                File.Delete(tempfilepath)
            End If
        End Try


    End Function

    ''' <summary>
    ''' Decrypts the trial file in place, using the same read, temp-write, delete and copy sequence
    ''' as EncryptFile. Plaintext stays on disk until EncryptFile runs again.
    ''' </summary>
    Public Function DecryptFile() As Boolean
        Dim lswriter As StreamWriter
        Dim lsreader As StreamReader
        Dim original As Object
        Dim encrypted As Object
        Dim filepath As String = _TrialFilePath + "\" + Utils.GetStringForBrilanix("Software_TrialFileName")
        Dim tempfilepath As String = _TrialFilePath + "\decty.txt"

        Try
            If File.Exists(tempfilepath) Then
                File.Delete(tempfilepath)
            End If

            lswriter = File.CreateText(tempfilepath)
            lsreader = File.OpenText(filepath)

            original = lsreader.ReadToEnd
            encrypted = Decrypt(original)
            lswriter.Write(encrypted)

            ' Closed before the delete-and-copy below. No Nothing check is needed here, because
            ' both streams were just opened successfully.
            lsreader.Close()
            lsreader = Nothing

            lswriter.Close()
            lswriter = Nothing

            File.Delete(filepath)
            File.Copy(tempfilepath, filepath)
            File.Delete(tempfilepath)

            Return True

        Catch ex As Exception
            Utils.LogException("FileManager.DecryptFile, " & ex.Source, ex.Message, False)
            Return False
        Finally
            If Not lsreader Is Nothing Then
                lsreader.Close()
                lsreader = Nothing
            End If

            If Not lswriter Is Nothing Then
                lswriter.Close()
                lswriter = Nothing
            End If

            If File.Exists(tempfilepath) Then
                File.Delete(tempfilepath)
            End If

        End Try


    End Function

    ''' <summary>
    ''' Parses an in-memory decryption of the trial file into the activated and non-activated pack
    ''' name arrays. Pack lines sit between a '&lt;PackInfo&gt;' line and a '&lt;/PackInfo&gt;'
    ''' line, which are matched case-insensitively after trimming. Each pack line has the form
    ''' name=first$second$third. Returns True when parsing completes, and False after logging any
    ''' exception.
    ''' </summary>
    Public Function ReadPacks() As Boolean
        Dim lsreader As StreamReader
        Dim lsFileContents As String

        Dim filepath As String = "\" + Utils.GetStringForBrilanix("Software_TrialFileName")

        Try
            lsreader = File.OpenText(_TrialFilePath + filepath)
            lsFileContents = lsreader.ReadToEnd

            lsreader.Close()
            lsreader = Nothing

            Dim liIndex As Integer
            Dim liLoopIndex As Integer
            Dim liActivatedPackCount As Integer = 0
            Dim liDeactivatedPackCount As Integer = 0
            Dim lsLine As String
            ' The file on disk stays encrypted; only this local copy is decrypted.
            Dim lsDecryptedContent As String = Decrypt(lsFileContents)
            ' Splitting on vbLf leaves a trailing vbCr on CRLF lines. Trim removes it for the tag
            ' checks, but the '=' and '$' pieces below are not trimmed, so names keep any leading
            ' spaces and the last field may keep the vbCr.
            Dim lsLineData() As String = Split(lsDecryptedContent, vbLf)
            Dim lsPackArray() As String
            Dim lsRemoveEqualTo As String
            Dim lsPackInfo() As String

            ' Each '<PackInfo>' line starts an inner scan up to the next '</PackInfo>'. The outer
            ' loop then continues through the block's own lines, which match no opening tag, so
            ' several blocks are each read once.
            For liIndex = 0 To lsLineData.Length - 1
                lsLine = lsLineData(liIndex)
                If StrComp(lsLine.Trim, "<PackInfo>", CompareMethod.Text) = 0 Then
                    For liLoopIndex = liIndex + 1 To lsLineData.Length - 1
                        ReDim lsPackInfo(5)
                        lsLine = lsLineData(liLoopIndex)
                        If StrComp(lsLine.Trim, "</PackInfo>", CompareMethod.Text) = 0 Then
                            Exit For
                        Else
                            ' Every line inside a block must contain '='. A line without one makes
                            ' lsPackArray(1) throw, which ends parsing with a logged error and
                            ' leaves the arrays partly filled. For example, 'Geometry=True$x$30'
                            ' gives {'Geometry', 'True$x$30'} and then {'True', 'x', '30'}.
                            lsPackArray = lsLine.Split("=")
                            lsRemoveEqualTo = lsPackArray(1)
                            lsPackInfo = lsRemoveEqualTo.Split("$")
                            ' With exactly three '$' fields, the first is converted to Boolean and
                            ' decides which list gets the name. For example, 'Geometry=True$x$30'
                            ' adds Geometry to _ActivatedPackInfo. A first field that cannot be
                            ' converted makes CType throw.
                            If lsPackInfo.Length = 3 Then

                                _PackName = lsPackArray(0)
                                _ActivatedStatus = CType(lsPackInfo(0).Trim, Boolean)
                                If _ActivatedStatus Then

                                    ' ReDim Preserve grows the array one slot at a time from index
                                    ' 0. After parsing, it therefore holds exactly the names
                                    ' added, and any older entries beyond that count are dropped.
                                    ReDim Preserve _ActivatedPackInfo(liActivatedPackCount)
                                    _ActivatedPackInfo(liActivatedPackCount) = _PackName
                                    ReDim Preserve _PackStatus(liActivatedPackCount)
                                    _PackStatus(liActivatedPackCount) = _ActivatedStatus
                                    liActivatedPackCount += 1


                                Else
                                    ReDim Preserve _DeactivatedPackInfo(liDeactivatedPackCount)
                                    _DeactivatedPackInfo(liDeactivatedPackCount) = _PackName
                                    ReDim Preserve _PackStatus(liDeactivatedPackCount)
                                    _PackStatus(liDeactivatedPackCount) = _ActivatedStatus
                                    liDeactivatedPackCount += 1

                                End If
                                _ActivationDate = lsPackInfo(1)
                                _ExtendedDays = lsPackInfo(2)
                            Else
                                ' Any other field count is treated as not activated, and the
                                ' second and third fields are not read.
                                _PackName = lsPackArray(0)
                                _ActivatedStatus = False
                                ReDim Preserve _PackStatus(liDeactivatedPackCount)
                                _PackStatus(liDeactivatedPackCount) = _ActivatedStatus
                                ReDim Preserve _DeactivatedPackInfo(liDeactivatedPackCount)
                                _DeactivatedPackInfo(liDeactivatedPackCount) = _PackName
                                liDeactivatedPackCount += 1

                            End If
                        End If
                    Next


                End If
            Next


            Return True

        Catch ex As Exception
            Utils.LogException("FileManager.ReadPacks, " & ex.Source, ex.Message, False)
            Return False
        Finally
            If Not lsreader Is Nothing Then
                lsreader.Close()
                lsreader = Nothing
            End If
        End Try


    End Function

    ''' <summary>
    ''' Looks up one pack's status in an in-memory decryption of the trial file, using the same
    ''' block and line format as ReadPacks. The name must equal the text before '=' exactly:
    ''' case-sensitive and including any spaces. A three-field line yields its first field as a
    ''' Boolean; any other matching line yields False. Returns False when the name is absent or on
    ''' any error.
    ''' </summary>
    Public Function GetPackStatus(ByVal packName As String) As Boolean
        Dim liIndex As Integer
        Dim liLoopIndex As Integer
        Dim liActivatedPackCount As Integer = 0
        Dim liDeactivatedPackCount As Integer = 0
        Dim lsLine As String
        Dim lsLineData() As String = Nothing
        Dim lsDecryptedContent As String = String.Empty
        Dim lsEncryptedContent As String = String.Empty
        Dim lsPackArray() As String = Nothing
        Dim lsRemoveEqualTo As String
        Dim lsPackInfo() As String
        Dim lsReader As StreamReader

        Dim lsrawKey As String = String.Empty
        lsReader = Nothing

        Dim lsFileName As String = "\" + Utils.GetStringForBrilanix("Software_TrialFileName")
        liIndex = 0
        Dim liPackCount As Integer = 0

        Try
            lsReader = File.OpenText(_TrialFilePath + lsFileName)
            lsEncryptedContent = lsReader.ReadToEnd
            lsReader.Close()
            lsReader = Nothing
            liIndex = 0
            liPackCount = 0

            lsDecryptedContent = Decrypt(lsEncryptedContent)
            Dim lsStatus As Boolean = False
            lsLineData = Split(lsDecryptedContent, vbLf)

            For liIndex = 0 To lsLineData.Length - 1
                lsLine = lsLineData(liIndex)
                If StrComp(lsLine.Trim, "<PackInfo>", CompareMethod.Text) = 0 Then
                    For liLoopIndex = liIndex + 1 To lsLineData.Length - 1
                        ReDim lsPackInfo(5)
                        lsLine = lsLineData(liLoopIndex)
                        If StrComp(lsLine.Trim, "</PackInfo>", CompareMethod.Text) = 0 Then
                            Exit For
                        Else
                            lsPackArray = lsLine.Split("=")
                            lsRemoveEqualTo = lsPackArray(1)
                            lsPackInfo = lsRemoveEqualTo.Split("$")
                            If lsPackInfo.Length = 3 Then

                                _PackName = lsPackArray(0)
                                ' Exit For leaves only the inner scan. The outer loop re-enters a
                                ' scan only at another '<PackInfo>' line, and lsStatus is not
                                ' reset, so a later block with the same name replaces an earlier
                                ' match.
                                If _PackName.Equals(packName) Then
                                    _ActivatedStatus = CType(lsPackInfo(0).Trim, Boolean)
                                    lsStatus = _ActivatedStatus
                                    Exit For
                                End If
                            Else

                                _PackName = lsPackArray(0)
                                _ActivatedStatus = False

                                If _PackName.Equals(packName) Then
                                    lsStatus = _ActivatedStatus
                                    Exit For
                                End If

                            End If
                        End If
                    Next
                End If
            Next

            Return lsStatus

        Catch ex As Exception
            Utils.LogException("FileManager.GetPackStatus, " & ex.Source, ex.Message, False)
            Return False
        Finally
            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sets the value of one name=value line. The trial file is decrypted in place and copied line
    ''' by line to temp.txt, with each matching line rewritten as lsAttribute=lsRawKey. The copy is
    ''' then moved back over the original and re-encrypted. Matching is case-insensitive on the
    ''' trimmed line, and only lines with exactly one '=' are candidates. If nothing matches, the
    ''' file is copied unchanged and no entry is added.
    ''' </summary>
    Public Function UpdateFileEntry(ByVal lsAttribute As String, ByVal lsRawKey As String) As Boolean

        Dim lsReader As StreamReader
        Dim lsWriter As StreamWriter
        Dim lsLine As String
        Dim lsTempArray As String()

        Dim lsFileName As String = "\" + Utils.GetStringForBrilanix("Software_TrialFileName")

        Try
            DecryptFile()
            lsWriter = File.CreateText(_TrialFilePath + "\temp.txt")
            lsReader = File.OpenText(_TrialFilePath + lsFileName)

            ' The first line is copied without being examined, so it is never rewritten.
            lsLine = lsReader.ReadLine
            lsWriter.WriteLine(lsLine)

            Do
                ' ReadLine returns Nothing at end of file; that value is neither split nor
                ' written, and it ends the loop.
                lsLine = lsReader.ReadLine
                If Not IsNothing(lsLine) Then
                    lsTempArray = Split(lsLine.Trim, "=")

                    If lsTempArray.Length = 2 Then

                        If StrComp(lsTempArray(0), lsAttribute, CompareMethod.Text) = 0 Then

                            ' The rewritten line uses the caller's spelling of the name and drops
                            ' the original indentation.
                            lsWriter.WriteLine(lsAttribute & "=" & lsRawKey)

                        Else
                            lsWriter.WriteLine(lsLine)
                        End If
                    Else

                        lsWriter.WriteLine(lsLine)

                    End If
                End If
            Loop Until lsLine Is Nothing

            lsReader.Close()
            lsWriter.Close()
            lsReader = Nothing
            lsWriter = Nothing

            ' File.Move fails if the target exists, so the original is deleted first. After a
            ' successful move, the following Delete finds no temp.txt, and File.Delete does not
            ' throw for a missing file.
            File.Delete(_TrialFilePath + lsFileName)
            File.Move(_TrialFilePath + "\temp.txt", _TrialFilePath + lsFileName)
            File.Delete(_TrialFilePath + "\temp.txt")
            ' Re-encrypts the edited plaintext, putting the file back into the form that the
            ' in-memory readers decrypt.
            EncryptFile()
        Catch ex As Exception
            Utils.LogException("FileManager.UpdateFileEntry, " & ex.Source, ex.Message, False)
        Finally
            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If

            If Not lsWriter Is Nothing Then
                lsWriter.Close()
                lsWriter = Nothing
            End If

            If File.Exists(_TrialFilePath + "\temp.txt") Then
                File.Delete(_TrialFilePath + "\temp.txt")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Clears an entry by rewriting its line as lsAttribute=NA, using the same decrypt, temp-copy,
    ''' move and re-encrypt sequence as UpdateFileEntry. 'NA' is the value ReadFileEntry returns for
    ''' a missing name and the one IsFileEntryPresent treats as absent, so after this call the entry
    ''' reads as not present. Returns True on success, or False after logging an error.
    ''' </summary>
    Public Function DeleteFileEntry(ByVal lsAttribute As String) As Boolean

        Dim lsReader As StreamReader
        Dim lsWriter As StreamWriter
        Dim lsLine As String
        Dim lsTempArray As String()
        Dim lsFileName As String = "\" + Utils.GetStringForBrilanix("Software_TrialFileName")

        Try
            DecryptFile()

            If File.Exists(_TrialFilePath + "\temp.txt") Then
                File.Delete(_TrialFilePath + "\temp.txt")
            End If

            lsWriter = File.CreateText(_TrialFilePath + "\temp.txt")
            lsReader = File.OpenText(_TrialFilePath + lsFileName)

            ' As in UpdateFileEntry, the first line is copied without being examined.
            lsLine = lsReader.ReadLine
            lsWriter.WriteLine(lsLine)

            Do

                lsLine = lsReader.ReadLine

                If Not IsNothing(lsLine) Then

                    lsTempArray = Split(lsLine.Trim, "=")

                    If lsTempArray.Length = 2 Then

                        If StrComp(lsTempArray(0), lsAttribute, CompareMethod.Text) = 0 Then

                            lsWriter.WriteLine(lsAttribute & "=NA")

                        Else
                            lsWriter.WriteLine(lsLine)
                        End If
                    Else

                        lsWriter.WriteLine(lsLine)

                    End If
                End If
            Loop Until lsLine Is Nothing

            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If

            If Not lsWriter Is Nothing Then
                lsWriter.Close()
                lsWriter = Nothing
            End If

            File.Delete(_TrialFilePath + lsFileName)
            File.Move(_TrialFilePath + "\temp.txt", _TrialFilePath + lsFileName)
            File.Delete(_TrialFilePath + "\temp.txt")

            EncryptFile()

            Return True

        Catch ex As Exception
            Utils.LogException("FileManager.DeleteFileEntry, " & ex.Source, ex.Message, False)
            Return False

        Finally
            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If

            If Not lsWriter Is Nothing Then
                lsWriter.Close()
                lsWriter = Nothing
            End If

            If File.Exists(_TrialFilePath + "\temp.txt") Then
                File.Delete(_TrialFilePath + "\temp.txt")
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns the value from the first line whose trimmed text splits on '=' into exactly two
    ''' parts with a case-insensitive name match. It reads a decrypted copy in memory and leaves the
    ''' file encrypted. For example, '  SessionID=12345' followed by vbCr trims to 'SessionID=12345'
    ''' and yields '12345'. Returns 'NA' when no line matches, and Nothing after logging an error.
    ''' </summary>
    Public Function ReadFileEntry(ByVal lsAttribute As String) As String

        Dim lsReader As StreamReader
        Dim lsLine As String
        Dim lsEncryptedContent As String
        Dim lsDecryptedContent As String
        Dim liIndex As Integer

        Dim lsLineData() As String
        Dim lsTempArray As String()
        Dim lsFileName As String = "\" + Utils.GetStringForBrilanix("Software_TrialFileName")

        Try
            'reading from the file
            lsReader = File.OpenText(_TrialFilePath + lsFileName)
            lsEncryptedContent = lsReader.ReadToEnd
            lsReader.Close()
            lsReader = Nothing

            lsDecryptedContent = Decrypt(lsEncryptedContent)
            lsLineData = Split(lsDecryptedContent, vbLf)

            For liIndex = 0 To lsLineData.Length - 1


                lsLine = lsLineData(liIndex)
                ' Trimming before the split removes the indentation and the vbCr left by splitting
                ' on vbLf, so the returned value carries neither. A line with two '=' signs splits
                ' into three parts and is skipped. Pack lines also qualify, so asking for a pack
                ' name returns its whole '$'-joined value.
                lsTempArray = Split(lsLine.Trim, "=")

                If lsTempArray.Length = 2 Then

                    If StrComp(lsTempArray(0), lsAttribute, CompareMethod.Text) = 0 Then

                        Return lsTempArray(1)

                    End If

                End If
            Next
            'no value in the file against this attribute
            Return "NA"

        Catch ex As Exception
            Utils.LogException("FileManager.ReadFileEntry, " & ex.Source, ex.Message, False)
        Finally
            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reports whether a name has a real value. Returns True for the first matching line whose
    ''' value is not 'NA' (compared case-insensitively). Returns False when that value is 'NA', when
    ''' no line matches, or on error. Matching follows the same trimmed, exactly-two-part rule as
    ''' ReadFileEntry.
    ''' </summary>
    Public Function IsFileEntryPresent(ByVal lsAttribute As Object) As Boolean

        Dim lsReader As StreamReader
        Dim lsLine As String
        Dim lsEncryptedContent As String
        Dim lsDecryptedContent As String
        Dim liIndex As Integer

        Dim lsLineData() As String
        Dim lsTempArray As String()
        Dim lsFileName As String = "\" + Utils.GetStringForBrilanix("Software_TrialFileName")

        Try
            'reading from the file
            lsReader = File.OpenText(_TrialFilePath + lsFileName)
            lsEncryptedContent = lsReader.ReadToEnd
            lsReader.Close()
            lsReader = Nothing

            lsDecryptedContent = Decrypt(lsEncryptedContent)
            lsLineData = Split(lsDecryptedContent, vbLf)

            For liIndex = 0 To lsLineData.Length - 1
                lsLine = lsLineData(liIndex)

                lsTempArray = Split(lsLine.Trim, "=")

                If lsTempArray.Length = 2 Then

                    ' lsAttribute is typed Object, so StrComp converts it to a string before the
                    ' case-insensitive comparison.
                    If StrComp(lsTempArray(0), lsAttribute, CompareMethod.Text) = 0 Then

                        If Not StrComp(lsTempArray(1), "NA", CompareMethod.Text) = 0 Then
                            Return True
                        Else
                            Return False
                        End If
                    End If

                End If
            Next
            'no value in the file against this attribute

        Catch ex As Exception
            Utils.LogException("FileManager.IsFileEntryPresent, " & ex.Source, ex.Message, False)
            Return False
        Finally
            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Swaps the installed binary, named by the configured file name, for the regular one. The
    ''' current file is first saved over IDX\TrialDLL.dll, then replaced by a copy of
    ''' IDX\RegularDLL.dll. Each step deletes its target first, because File.Copy without an
    ''' overwrite flag throws when the target exists.
    ''' </summary>
    Public Function ReplaceTrialToRegularFile() As Boolean
        Dim lsDestFileName As String = _TrialFilePath & "\IDX\RegularDLL.dll"
        Dim lsTrialFileName As String = _TrialFilePath & "\IDX\TrialDLL.dll"
        Dim lsAssetBrowserFileName As String = _TrialFilePath & "\" & Utils.GetStringForBrilanix("Software_EABFileName")
        Try

            If File.Exists(lsTrialFileName) Then
                File.Delete(lsTrialFileName)
            End If
            ' If the installed file is missing, this Copy throws and the method returns False,
            ' with TrialDLL.dll already deleted.
            File.Copy(lsAssetBrowserFileName, lsTrialFileName)

            If File.Exists(lsAssetBrowserFileName) Then
                File.Delete(lsAssetBrowserFileName)
            End If
            File.Copy(lsDestFileName, lsAssetBrowserFileName)
            Return True
        Catch ex As Exception
            Utils.LogException("FileManager.ReplaceTrialToRegularFile, " & ex.Source, ex.Message, False)
            Return False

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reverse of ReplaceTrialToRegularFile: the installed file is saved over IDX\RegularDLL.dll
    ''' and then replaced by IDX\TrialDLL.dll. Calling the two methods alternately keeps each
    ''' variant in IDX while the other one is installed.
    ''' </summary>
    Public Function ReplaceRegularToTrialFile() As Boolean
        Dim lsDestFileName As String = _TrialFilePath & "\IDX\RegularDLL.dll"
        Dim lsTrialFileName As String = _TrialFilePath & "\IDX\TrialDLL.dll"
        Dim lsAssetBrowserFileName As String = _TrialFilePath & "\" & Utils.GetStringForBrilanix("Software_EABFileName")
        Try

            If File.Exists(lsDestFileName) Then
                File.Delete(lsDestFileName)
            End If
            File.Copy(lsAssetBrowserFileName, lsDestFileName)

            If File.Exists(lsAssetBrowserFileName) Then
                File.Delete(lsAssetBrowserFileName)
            End If
            File.Copy(lsTrialFileName, lsAssetBrowserFileName)
            Return True
        Catch ex As Exception
            Utils.LogException("FileManager.ReplaceRegularToTrialFile, " & ex.Source, ex.Message, False)
            Return False

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Decrypts the trial file in place and reads every pack line inside a '&lt;packInfo&gt;'
    ''' block, with tags matched case-insensitively. Returns False as soon as a pack's first '$'
    ''' field equals Not lsAttribute, re-encrypting the file before returning. For example, with
    ''' lsAttribute True, the line 'Algebra=False$x$30' matches Not True and ends the scan with
    ''' False.
    ''' </summary>
    Public Function ReadAllPacksStatus(ByVal lsAttribute As Boolean) As Boolean
        Dim lsReader As StreamReader
        Dim lsLine As String
        Dim lsTempArray As String()
        Dim lsTempPartsArray As String()
        Dim lsFileName As String = "\" + Utils.GetStringForBrilanix("Software_TrialFileName")

        Try

            DecryptFile()

            lsReader = File.OpenText(_TrialFilePath + lsFileName)

            ' The first line is read and discarded, so a '<packInfo>' tag on the first line is not
            ' seen.
            lsLine = lsReader.ReadLine

            Do
                lsLine = lsReader.ReadLine

                If Not IsNothing(lsLine) Then


                    If StrComp(lsLine.Trim, "<packInfo>", CompareMethod.Text) = 0 Then
                        ' The loop test runs before each read. The closing tag line is therefore
                        ' read and split before the loop ends; it has no '=' and is skipped.
                        Do Until StrComp(lsLine.Trim, "</packInfo>", CompareMethod.Text) = 0

                            lsLine = lsReader.ReadLine
                            lsTempArray = Split(lsLine.Trim, "=")
                            If lsTempArray.Length = 2 Then
                                lsTempPartsArray = lsTempArray(1).Split("$")
                                If lsTempPartsArray(0).Trim = Not lsAttribute Then
                                    ReadAllPacksStatus = False
                                    ' The reader must be closed before EncryptFile rewrites the
                                    ' file.
                                    lsReader.Close()

                                    lsReader = Nothing
                                    EncryptFile()
                                    Return False
                                End If
                            End If

                        Loop

                    End If

                End If

            Loop Until lsLine Is Nothing
            lsReader.Close()
            lsReader = Nothing
            ReadAllPacksStatus = True
            EncryptFile()

        Catch ex As Exception
            Utils.LogException("FileManager.ReadAllPacksStatus, " & ex.Source, ex.Message, False)
        Finally
            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Decrypts the trial file in place and walks each '&lt;PackInfo&gt;' block. For each
    ''' three-field pack line whose third '$' field converts to False, it clears the result flag.
    ''' The file is then re-encrypted.
    ''' </summary>
    Public Function ReadAllPacksPaid() As Boolean
        Dim lsReader As StreamReader
        Dim lsLine As String
        Dim lsTempArray As String()
        Dim lsTempPartsArray As String()
        Dim lsFileName As String = "\" + Utils.GetStringForBrilanix("Software_TrialFileName")

        Try

            DecryptFile()

            lsReader = File.OpenText(_TrialFilePath + lsFileName)

            lsLine = lsReader.ReadLine

            Do
                lsLine = lsReader.ReadLine
                ReadAllPacksPaid = True
                If Not IsNothing(lsLine) Then


                    If StrComp(lsLine.Trim, "<PackInfo>", CompareMethod.Text) = 0 Then
                        Do Until StrComp(lsLine.Trim, "</PackInfo>", CompareMethod.Text) = 0
                            ReDim lsTempPartsArray(5)
                            lsLine = lsReader.ReadLine

                            ' The closing tag is checked right after each read, so it is never
                            ' split. Every other line in the block must contain '=', or
                            ' lsTempArray(1) throws.
                            If StrComp(lsLine.Trim, "</PackInfo>", CompareMethod.Text) = 0 Then Exit Do
                            lsTempArray = lsLine.Split("=")
                            lsTempPartsArray = lsTempArray(1).Split("$")

                            If lsTempPartsArray.Length = 3 Then
                                If Not CType(lsTempPartsArray(2).Trim, Boolean) Then
                                    ReadAllPacksPaid = False

                                End If
                            End If
                        Loop

                    End If

                End If

            Loop Until lsLine Is Nothing
            lsReader.Close()
            lsReader = Nothing


            ' The reader was closed just above, so EncryptFile can replace the file.
            EncryptFile()
            Return False


        Catch ex As Exception
            Utils.LogException("FileManager.ReadAllPacksPaid, " & ex.Source, ex.Message, False)
        Finally
            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reports whether one pack is paid, using an in-memory decryption of the trial file. Returns
    ''' False when a three-field line inside a '&lt;PackInfo&gt;' block has a name equal to
    ''' lsAttribute and a third '$' field that converts to False. The name comparison is
    ''' case-insensitive and untrimmed. Also returns False on error. In every other case, including
    ''' an unknown pack name, the result stays True.
    ''' </summary>
    Public Function ReadPackPaid(ByVal lsAttribute As String) As Boolean
        Dim lsReader As StreamReader
        Dim lsLine As String
        Dim lsTempArray As String()
        Dim lsPackArray As String()
        Dim lsPackInfo() As String
        Dim lsEncryptedContent As String
        Dim lsDecryptedContent As String
        Dim liIndex As Integer
        Dim liLoopIndex As Integer
        Dim lsLineData() As String
        Dim lsFileName As String = "\" + Utils.GetStringForBrilanix("Software_TrialFileName")

        Try
            'reading from the file
            lsReader = File.OpenText(_TrialFilePath + lsFileName)
            lsEncryptedContent = lsReader.ReadToEnd
            lsReader.Close()
            lsReader = Nothing

            lsDecryptedContent = Decrypt(lsEncryptedContent)
            lsLineData = Split(lsDecryptedContent, vbLf)

            For liIndex = 0 To lsLineData.Length - 1
                lsLine = lsLineData(liIndex)
                ' Set on every outer line, so the result is True unless the Exit Function below
                ' runs.
                ReadPackPaid = True

                If StrComp(lsLine.Trim, "<PackInfo>", CompareMethod.Text) = 0 Then
                    For liLoopIndex = liIndex + 1 To lsLineData.Length - 1
                        ReDim lsPackInfo(5)
                        lsLine = lsLineData(liLoopIndex)

                        If StrComp(lsLine.Trim, "</PackInfo>", CompareMethod.Text) = 0 Then
                            Exit For

                        End If
                        lsTempArray = lsLine.Split("=")

                        lsPackArray = lsTempArray(1).Split("$")
                        If lsPackArray.Length = 3 Then
                            If StrComp(lsTempArray(0), lsAttribute, CompareMethod.Text) = 0 Then
                                ' For example, 'Algebra=True$x$False' splits into {'True', 'x',
                                ' 'False'} and, when Algebra is the requested name, returns False.
                                If Not CType(lsPackArray(2).Trim, Boolean) Then
                                    ReadPackPaid = False
                                    Exit Function
                                End If
                            End If
                        End If
                    Next

                End If
            Next

        Catch ex As Exception
            Utils.LogException("FileManager.ReadPackPaid, " & ex.Source, ex.Message, False)
            Return False
        Finally
            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If
        End Try

    End Function


    ''' <summary>
    ''' Rewrites one value in the file named by the 'FileName' entry of the encrypted Pyramid.000
    ''' file under Utils.GetBelrivoPath(). That file, in the system folder, is decrypted line by
    ''' line with decryptRegistryCode into a buffer, up to the line whose name matches lsAttribute
    ''' case-insensitively. That line becomes its name=lsRawKey, keeping the file's spelling of the
    ''' name. The file is then truncated and rewritten from the buffer with EncryptRegistryCode.
    ''' Errors are shown in a message box rather than logged.
    ''' </summary>
    Public Function UpdatePyramidFileEntry(ByVal lsAttribute As String, ByVal lsRawKey As String) As Boolean

        Dim lsReader As StreamReader
        Dim lsFilestream As Stream
        Dim lsWriter As StreamWriter
        Dim lsLine As String
        Dim lsecrptObj As New Encrypt
        Dim lsLines(15) As String
        Dim liCount As Integer
        Dim litempCount As Integer
        Dim lsDllName As String
        Dim lsDeCryptedLine As String
        Dim lsDecyrptedValue() As String
        Dim lsDOSFileReader As StreamReader
        Dim lspyramidfilepath As String
        Dim lscontentline As String
        Dim lsdecyrptvalue As String
        Dim lstempContentValue() As String


        Try

            If File.Exists(Utils.GetBelrivoPath() & "\Pyramid.000") Then
                Dim asdf As Integer
                lspyramidfilepath = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
                If File.Exists(Utils.GetBelrivoPath() & "\Pyramid.000") Then
                    lsDOSFileReader = File.OpenText(Utils.GetBelrivoPath() & "\Pyramid.000")

                    Do
                        lscontentline = lsDOSFileReader.ReadLine

                        If Not StrComp(lscontentline, "", CompareMethod.Binary) = 0 Then
                            lsdecyrptvalue = lsecrptObj.decryptRegistryCode(lscontentline)
                            lstempContentValue = lsdecyrptvalue.Split("=")

                            ' Every 'FileName' line overwrites lsDllName, so the last one in the
                            ' file wins.
                            If StrComp(lstempContentValue(0), "FileName", CompareMethod.Binary) = 0 Then
                                lsDllName = lstempContentValue(1)
                            End If


                        End If

                    Loop Until lscontentline Is Nothing

                    lsDOSFileReader.Close()
                    lsDOSFileReader = Nothing

                    litempCount = 0
                    liCount = 0
                    ' Cuts the name just after its last '.dat', dropping any trailing characters
                    ' left after decryption.
                    lsDllName = PopUnecessaryChars(lsDllName)
                    If File.Exists(lspyramidfilepath & "\" & lsDllName) Then
                        lsReader = File.OpenText(lspyramidfilepath & "\" & lsDllName)

                        ' lsLines holds sixteen entries (indices 0 to 15), so the matching line
                        ' must be among the first sixteen. Scanning stops at the match, and lines
                        ' after it are not buffered.
                        Do
                            lsLine = lsReader.ReadLine
                            lsLines(litempCount) = lsecrptObj.decryptRegistryCode(lsLine)
                            lsDeCryptedLine = lsLines(litempCount)
                            lsDecyrptedValue = lsDeCryptedLine.Split("=")

                            If StrComp(LCase(lsDecyrptedValue(0)), LCase(lsAttribute), CompareMethod.Binary) = 0 Then
                                liCount = litempCount
                                lsLines(litempCount) = lsDecyrptedValue(0) & "=" & lsRawKey
                                Exit Do
                            End If

                            litempCount = litempCount + 1

                        Loop Until lsLine Is Nothing

                        lsReader.Close()
                        lsReader = Nothing

                        ' FileMode.Truncate empties the existing file, so AppendText then writes
                        ' from the start.
                        lsFilestream = File.Open(lspyramidfilepath & "\" & lsDllName, FileMode.Truncate)
                        lsFilestream.Close()
                        lsFilestream = Nothing
                        lsWriter = File.AppendText(lspyramidfilepath & "\" & lsDllName)

                        ' Only the first three buffer entries, lsLines(0) to lsLines(2), are
                        ' re-encrypted and written back.
                        For asdf = 0 To 2
                            lsWriter.WriteLine(lsecrptObj.EncryptRegistryCode((lsLines(asdf))))
                        Next

                        lsWriter.Close()
                        lsWriter = Nothing
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)

        Finally
            If Not lsDOSFileReader Is Nothing Then
                lsDOSFileReader.Close()
                lsDOSFileReader = Nothing
            End If

            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If

            If Not lsWriter Is Nothing Then
                lsWriter.Close()
                lsWriter = Nothing
            End If

            If Not lsFilestream Is Nothing Then
                lsFilestream.Close()
                lsFilestream = Nothing
            End If


        End Try


    End Function
    ''' <summary>
    ''' Keeps at most the first five characters; for example, '1234567' becomes '12345'. Shorter
    ''' text is returned whole.
    ''' </summary>
    Private Function GetProperSessionID(ByVal prmsTargetStr As String) As String
        Try
            Return Mid(prmsTargetStr, 1, 5)

        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Returns the text up to and including its last '.dat'. For example, 'lic.dat' followed by
    ''' padding gives LastIndexOf 3, and Mid(s, 1, 7) = 'lic.dat'. Without '.dat', LastIndexOf is -1
    ''' and only the first three characters remain.
    ''' </summary>
    Private Function PopUnecessaryChars(ByVal prmsTargetStr As String) As String
        Try
            Dim liLength As Integer = prmsTargetStr.LastIndexOf(".dat")
            Return Mid(prmsTargetStr, 1, liLength + 4)
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Checks that the session ID stored in the trial file matches the one in the system-folder
    ''' file named by the 'FileName' entry. The external value comes from the first line whose name
    ''' lowercases to 'sessionid'. It is cut to five characters by GetProperSessionID and stripped
    ''' of NUL characters and whitespace at both ends. The trial-file value comes from
    ''' ReadFileEntry. The two are compared case-sensitively; errors are shown in a message box and
    ''' return False.
    ''' </summary>
    Public Function VerifySessionID() As Boolean
        Dim lsReader As StreamReader
        Dim lsLine As String
        Dim lsFileData As String
        Dim lsSplitString() As String
        Dim lsFinalDllName As String
        Dim lsProperSessionID As String
        Dim lsDOSReader As StreamReader
        Dim lsecrptObj As New Encrypt
        Dim lsTempSessionID As String
        Dim lspyramidfilepath As String

        Try
            If File.Exists(Utils.GetBelrivoPath() & "\Pyramid.000") Then
                lspyramidfilepath = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
                lsDOSReader = File.OpenText(Utils.GetBelrivoPath() & "\Pyramid.000")

                Do
                    lsLine = lsDOSReader.ReadLine

                    If Not StrComp(lsLine, "", CompareMethod.Binary) = 0 Then
                        lsFileData = lsecrptObj.decryptRegistryCode(lsLine)
                        lsSplitString = Split(lsFileData, "=")
                        ' As in UpdatePyramidFileEntry, the last 'FileName' line wins.
                        If StrComp(lsSplitString(0), "FileName", CompareMethod.Binary) = 0 Then
                            lsFinalDllName = lsSplitString(1).ToString
                        End If
                    End If

                Loop Until lsLine Is Nothing

                lsDOSReader.Close()
                lsDOSReader = Nothing

                lsFinalDllName = PopUnecessaryChars(lsFinalDllName)
                Dim lsDllPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\" & lsFinalDllName.ToString
                lsDllPath = lsDllPath.Trim
                If File.Exists(lsDllPath) Then
                    lsReader = File.OpenText(lspyramidfilepath & "\" & lsFinalDllName)

                    Do
                        lsTempSessionID = lsReader.ReadLine
                        lsTempSessionID = lsecrptObj.decryptRegistryCode(lsTempSessionID)
                        lsSplitString = lsTempSessionID.Split("=")

                        If StrComp(lsSplitString(0).ToLower, "sessionid", CompareMethod.Binary) = 0 Then
                            lsProperSessionID = lsSplitString(1)
                            ' Only the first sessionid line is used.
                            Exit Do
                        End If
                    Loop Until lsTempSessionID Is Nothing

                    lsReader.Close()
                    lsReader = Nothing
                End If
            End If

            Dim lssettingSessionID As String
            ' ReadFileEntry returns 'NA' when the trial file has no SessionID entry, so the
            ' comparison then succeeds only if the external ID is also 'NA'.
            lssettingSessionID = ReadFileEntry("SessionID")
            lsProperSessionID = GetProperSessionID(lsProperSessionID)
            ' Trim(NullChar) removes NUL padding at both ends, and the following Trim removes
            ' whitespace before the binary comparison.
            Dim lssID As String = lsProperSessionID.Trim(ControlChars.NullChar)
            If StrComp(lssID.Trim, lssettingSessionID, CompareMethod.Binary) = 0 Then
                VerifySessionID = True
            Else
                VerifySessionID = False
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally
            If Not lsDOSReader Is Nothing Then
                lsDOSReader.Close()
                lsDOSReader = Nothing
            End If

            If Not lsReader Is Nothing Then
                lsReader.Close()
                lsReader = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Same swap as ReplaceTrialToRegularFile, but the replacement comes from IDX\RFN.dll. The
    ''' installed file is still saved over IDX\TrialDLL.dll, so ReplaceRegularToTrialFile can
    ''' restore it.
    ''' </summary>
    Public Function ReplaceTrialToNFRFile() As Boolean
        Dim lsDestFileName As String = _TrialFilePath & "\IDX\RFN.dll"
        Dim lsTrialFileName As String = _TrialFilePath & "\IDX\TrialDLL.dll"
        Dim lsAssetBrowserFileName As String = _TrialFilePath & "\" & Utils.GetStringForBrilanix("Software_EABFileName")
        Try

            If File.Exists(lsTrialFileName) Then
                File.Delete(lsTrialFileName)
            End If
            File.Copy(lsAssetBrowserFileName, lsTrialFileName)

            If File.Exists(lsAssetBrowserFileName) Then
                File.Delete(lsAssetBrowserFileName)
            End If
            File.Copy(lsDestFileName, lsAssetBrowserFileName)
            Return True
        Catch ex As Exception
            Utils.LogException("FileManager.ReplaceTrialToRegularFile, " & ex.Source, ex.Message, False)
            Return False

        Finally

        End Try
    End Function

    Public Function MakeAllPacksDeactivated() As Boolean

    End Function
    Public Function IsAnyPackExists() As Boolean

    End Function
    Public Function DeactivateAllPacks() As Boolean

    End Function
End Class
