' Supplies the symmetric key WSE uses to decrypt incoming encrypted parts. GetDecryptionKey looks
' for a KeyInfoName clause matching one fixed key name and, on a match, returns a Triple DES key
' built from fixed key and IV bytes.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml

Imports Microsoft.Web.Services
Imports Microsoft.Web.Services.Security

Public Class TransferDecryptionKeyProvider
    Implements IDecryptionKeyProvider

    Public Function GetDecryptionKey(ByVal algorithmUri As String, ByVal keyInfo As System.Security.Cryptography.Xml.KeyInfo) As Microsoft.Web.Services.Security.DecryptionKey Implements IDecryptionKeyProvider.GetDecryptionKey
        ' If no clause carries the expected name, the loop ends and the function returns Nothing,
        ' as a VB function without a Return does.
        For Each clause As KeyInfoClause In keyInfo
            If TypeOf clause Is KeyInfoName Then
                If CType(clause, KeyInfoName).Value = "http://tempuri.org/TransferSecure/Key" Then
                    Dim mKey() As Byte
                    ' mIV(7) declares eight bytes, the 64-bit block size Triple DES requires for
                    ' its IV.
                    Dim mIV(7) As Byte
                    ' These values should be stored in a secure location. In this
                    ' example they are hardcoded.
                    mIV(0) = 0
                    mIV(1) = 1
                    mIV(2) = 2
                    mIV(3) = 3
                    mIV(4) = 4
                    mIV(5) = 5
                    mIV(6) = 6
                    mIV(7) = 7

                    ' Placeholder: replace with the real 16-byte key.
                    mKey = System.Text.Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_")

                    ' Instantiate the key
                    Dim cryptoProvider As TripleDESCryptoServiceProvider
                    Dim cryptoKey As SymmetricDecryptionKey

                    cryptoProvider = New TripleDESCryptoServiceProvider
                    ' Triple DES accepts only 16- or 24-byte keys, and setting Key to any other
                    ' length throws CryptographicException.
                    cryptoProvider.Key = mKey
                    cryptoProvider.IV = mIV
                    cryptoKey = New SymmetricDecryptionKey(cryptoProvider, cryptoProvider.Key)

                    Return cryptoKey
                End If
            End If
        Next
    End Function
End Class
