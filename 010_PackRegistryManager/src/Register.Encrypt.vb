Partial Friend Module Register

    'Function:      EncryptFile
    'Purpose:       This will encrypt the file which contains the attributes of installed packs with their session 
    'Arguments:     None
    'Return value:  True if file encrypted successfully else False 
    Public Function EncryptFile() As Boolean
        Dim lsTrialFileName As String = _TrialFilePath & _
                                    "\" & GardaTia.Resources.ResourceHandler.GetString("Software_TrialFileName")
        Try
            System.IO.File.WriteAllText(lsTrialFileName, Encrypt(System.IO.File.ReadAllText(lsTrialFileName)))
            Return True
        Catch exp As Exception
            LogException("Register.EncryptFile, " & exp.Source, exp.Message)
            Return False
        End Try

    End Function

End Module
