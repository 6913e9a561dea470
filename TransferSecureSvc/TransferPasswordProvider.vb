' Gives WSE the password to verify a UsernameToken against, for one fixed user name only; any
' other name falls through and returns Nothing.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml

Imports Microsoft.Web.Services
Imports Microsoft.Web.Services.Security

Public Class TransferPasswordProvider
    Implements IPasswordProvider

    Public Function GetPassword(ByVal token As UsernameToken) As String Implements IPasswordProvider.GetPassword
        If token.Username = "sampleuser" Then
            Return "PASSWORD_PLACEHOLDER"
        End If
    End Function
End Class
