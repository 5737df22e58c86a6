Partial Friend Module Register

    'Function:      EncryptFile
    'Purpose:       This will encrypt the file which contains the attributes of installed packs with their session 
    'Arguments:     None
    'Return value:  True if file encrypted successfully else False 
    Public Function EncryptFile() As Boolean
        Dim lsTrialFileName As String = _TrialFilePath & _
                                    "\" & GardaTia.Resources.ResourceHandler.GetString("Software_TrialFileName")
        Dim FileReader As System.IO.StreamReader
        Dim FileWriter As System.IO.StreamWriter
        Dim strFileData As String
        Dim strEncryptedData As String
        Dim strPath As String = _TrialFilePath & "\decty.txt"

        Try
            If System.IO.File.Exists(strPath) Then
                System.IO.File.Delete(strPath)
            End If
            FileWriter = System.IO.File.CreateText(strPath)
            FileReader = System.IO.File.OpenText(lsTrialFileName)
            'Read the decrypted file in one go
            strFileData = FileReader.ReadToEnd()
            'Encrypt
            strEncryptedData = Encrypt(strFileData)
            'Write the encrypted data to a temporary file
            FileWriter.Write(strEncryptedData)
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
            LogException("Register.EncryptFile, " & exp.Source, exp.Message)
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

End Module
