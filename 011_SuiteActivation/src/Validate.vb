''' <summary>
''' Checks and splits activation codes: each Check...Format method needs a 96-character code,
''' decrypts it with Encrypt, needs a 48-character result, and slices it into fixed-width public
''' fields, which callers read after True. Request codes fill the req* fields and gsVersionNo;
''' response codes fill the gs* fields and gsNFR. CheckValidRandomKey and CheckValidPacksKey return
''' True for any input, so the two length checks decide the outcome. Fields keep earlier values when
''' a check fails, and an exception is logged and gives False.
''' </summary>
Public Class Validate

#Region "Declarations"
    Private Const CLASSNAME As String = "Validate"

    Public gsSerialKey As String
    Public gsRandomKey As String
    Public gsPacksKey As String
    Public gsUnusedCode As String
    Public gsPaidPackKey As String

    Public reqSerialKey As String
    Public reqRandomKey As String
    Public reqPacksKey As String
    Public reqUnusedCode As String

    Public gsVersionNo As String 'Contains ER version no.
    Public gsNFR As String 'Contains ER NFR 
#End Region

    Function CheckValidRandomKey(ByVal lsRequestCode As String) As Boolean

        Return True

    End Function

    Function CheckValidPacksKey(ByVal lsRequestCode As String) As Boolean

        Return True

    End Function

    Function CheckValidRequestCodeFormat(ByVal lsRequestCode As String) As Boolean
        Try

            Dim lsDecryppedRequestcode As String
            Dim Enc As New Encrypt

            ' A new Encrypt is made per call, so nothing carries over between decryptions.
            If Len(lsRequestCode) <> 96 Then 'That means It is not valid 
                Return False
            Else
                lsDecryppedRequestcode = Enc.decryptRequestcode(lsRequestCode)
                If Len(lsDecryppedRequestcode) <> 48 Then
                    Return False
                Else
                    ' Request layout over the 48 characters: 1-7 packs key (its "?" padding turned
                    ' back into "0"), 8-15 random key, 16-34 serial key, 35-41 unused code.
                    ' Characters 42-48 are not read.
                    reqPacksKey = Replace(Microsoft.VisualBasic.Left(lsDecryppedRequestcode, 7), "?", "0") 'Left 7 -- Essential Pack key
                    reqRandomKey = Mid(lsDecryppedRequestcode, 8, 8) 'Next 8 -- Random Key 
                    ' The version number is the first 3 characters of the random key, which are
                    ' characters 8-10 of the decrypted request.
                    gsVersionNo = Mid(reqRandomKey, 1, 3)
                    reqSerialKey = Mid(lsDecryppedRequestcode, 16, 19) 'Next 19   -- Serial Key 
                    reqUnusedCode = Mid(lsDecryppedRequestcode, 35, 7)
                    If (CheckValidRandomKey(reqRandomKey)) Then
                        If (CheckValidPacksKey(reqPacksKey)) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            End If

        Catch ex As Exception
            Utils.LogException("Validate.CheckValidRequestCodeFormat, " & ex.Source, ex.Message)
        End Try

    End Function

    Function CheckValidResponseCodeFormat(ByVal lsResponseCode As String) As Boolean
        Try
            Dim lsDecryppedResponseCode As String
            Dim Enc As New Encrypt

            If Len(lsResponseCode) <> 96 Then 'That means It is not valid 
                Return False
            Else
                lsDecryppedResponseCode = Enc.decryptResponseCode(lsResponseCode)
                If Len(lsDecryppedResponseCode) <> 48 Then 'Length validation
                    Return False
                Else
                    ' Response layout: 1-8 random key, 9-27 serial key, 28-34 packs key with "?"
                    ' turned into "0", 35-41 unused code, 42-48 paid pack key, which Right takes
                    ' from the end.
                    gsRandomKey = Microsoft.VisualBasic.Left(lsDecryppedResponseCode, 8)
                    gsSerialKey = Mid(lsDecryppedResponseCode, 9, 19)
                    gsPacksKey = Replace(Mid(lsDecryppedResponseCode, 28, 7), "?", "0")
                    gsUnusedCode = Mid(lsDecryppedResponseCode, 35, 7)
                    gsPaidPackKey = Microsoft.VisualBasic.Right(lsDecryppedResponseCode, 7)


                    ' The NFR flag is the 4th character of the unused code, which is character 38
                    ' of the decrypted response.
                    gsNFR = Mid(gsUnusedCode, 4, 1)


                    If (CheckValidRandomKey(gsRandomKey)) Then   'If Random key is Validated then check Packs Key
                        If (CheckValidPacksKey(gsPacksKey)) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            Utils.LogException("Validate.CheckValidResponseCodeFormat, " & ex.Source, ex.Message)
        End Try
    End Function
End Class
