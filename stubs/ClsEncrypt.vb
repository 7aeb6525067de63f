' STAND-IN for ElriDor's own ClsEncrypt, which hides the project's strings (the encrypted default
' passwords and the key, kept as placeholders in ClsSettings). It decodes nothing: DecryptData
' returns an empty string, so ClsSettings.Load marks the password unused, and EncryptData returns
' an empty string, so ClsSettings.Save stores no password in plain text.
Public Class ClsEncrypt

    Public Function EncryptData(sText As String, sKey As String) As String
        Return ""
    End Function

    Public Function DecryptData(sText As String, sKey As String, bFlag As Boolean) As String
        Return ""
    End Function

End Class
