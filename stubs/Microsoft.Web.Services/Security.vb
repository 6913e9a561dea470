' Stand-in for Microsoft WSE 1.0 (Microsoft.Web.Services), which no package registry serves.
' It holds only the members that this project calls. Security tokens, signatures and encrypted
' bodies travel in a <Security> SOAP header, signed and encrypted with System.Security.Cryptography.Xml;
' attachments travel base64-encoded in an <Attachments> SOAP header instead of DIME.
Namespace Microsoft.Web.Services.Security

    Public Class Security
        Public ReadOnly Property Tokens As New Collection(Of SecurityToken)
        Public ReadOnly Property Elements As New Collection(Of Object)
    End Class

    Public MustInherit Class SecurityToken
        Friend MustOverride Function GetXml(ByVal document As XmlDocument) As XmlElement
        Friend MustOverride Sub ComputeSignature(ByVal signed As XmlSecurity.SignedXml)
    End Class

    Public Class UsernameToken
        Inherits SecurityToken

        Public ReadOnly Property Username As String
        Public ReadOnly Property Password As String

        Public Sub New(ByVal username As String, ByVal password As String)
            Me.Username = username
            Me.Password = password
        End Sub

        Friend Overrides Function GetXml(ByVal document As XmlDocument) As XmlElement
            Dim element As XmlElement = document.CreateElement("wsse", "UsernameToken", WseXml.WsseNs)
            ' Only the user name is written into the token, and Key below uses the password's
            ' UTF-8 bytes as the HMAC-SHA1 key as they are, unlike WSE, whose UsernameToken
            ' carries a nonce and a creation time and derives its signing key from them together
            ' with the password.
            element.AppendChild(document.CreateElement("wsse", "Username", WseXml.WsseNs)).InnerText = Username
            Return element
        End Function

        ' The password itself never travels: it is the key of the HMAC signature.
        Friend Overrides Sub ComputeSignature(ByVal signed As XmlSecurity.SignedXml)
            signed.ComputeSignature(Key(Password))
        End Sub

        Friend Shared Function Key(ByVal password As String) As KeyedHashAlgorithm
            Return New HMACSHA1(System.Text.Encoding.UTF8.GetBytes(password))
        End Function
    End Class

    Public Class X509SecurityToken
        Inherits SecurityToken

        Public ReadOnly Property Certificate As X509Certificate2

        Public Sub New(ByVal certificate As X509Certificate2)
            Me.Certificate = certificate
        End Sub

        Friend Overrides Function GetXml(ByVal document As XmlDocument) As XmlElement
            Dim element As XmlElement = document.CreateElement("wsse", "BinarySecurityToken", WseXml.WsseNs)
            element.InnerText = Convert.ToBase64String(Certificate.RawData)
            Return element
        End Function

        Friend Overrides Sub ComputeSignature(ByVal signed As XmlSecurity.SignedXml)
            signed.SigningKey = Certificate.PrivateKey
            signed.ComputeSignature()
        End Sub
    End Class

    <Flags()> Public Enum SignatureOptions
        IncludeNone = 0
        IncludeSoapBody = 16
    End Enum

    ' A signature always covers its token, and the body when SignatureOptions says so.
    Public Class Signature
        Public ReadOnly Property SecurityToken As SecurityToken
        Public Property SignatureOptions As SignatureOptions = SignatureOptions.IncludeSoapBody

        Public Sub New(ByVal token As SecurityToken)
            SecurityToken = token
        End Sub
    End Class

    Public Class SymmetricEncryptionKey
        Public ReadOnly Property Algorithm As SymmetricAlgorithm
        Public ReadOnly Property KeyInfo As New XmlSecurity.KeyInfo

        Public Sub New(ByVal algorithm As SymmetricAlgorithm)
            Me.Algorithm = algorithm
        End Sub
    End Class

    ' Encrypts the content of the SOAP body.
    Public Class EncryptedData
        Public ReadOnly Property EncryptionKey As SymmetricEncryptionKey

        Public Sub New(ByVal key As SymmetricEncryptionKey)
            EncryptionKey = key
        End Sub
    End Class

    Public MustInherit Class DecryptionKey
        Friend MustOverride ReadOnly Property Algorithm As SymmetricAlgorithm
    End Class

    Public Class SymmetricDecryptionKey
        Inherits DecryptionKey

        Private ReadOnly _algorithm As SymmetricAlgorithm

        Public Sub New(ByVal algorithm As SymmetricAlgorithm, ByVal key As Byte())
            algorithm.Key = key
            _algorithm = algorithm
        End Sub

        Friend Overrides ReadOnly Property Algorithm As SymmetricAlgorithm
            Get
                Return _algorithm
            End Get
        End Property
    End Class

    Public Interface IPasswordProvider
        Function GetPassword(ByVal token As UsernameToken) As String
    End Interface

    Public Interface IDecryptionKeyProvider
        Function GetDecryptionKey(ByVal algorithmUri As String, ByVal keyInfo As XmlSecurity.KeyInfo) As DecryptionKey
    End Interface

End Namespace

Namespace Microsoft.Web.Services.Dime

    Public Class DimeAttachment
        Public Property Id As String
        Public Property Stream As Stream

        Public Sub New(ByVal id As String, ByVal stream As Stream)
            Me.Id = id
            Me.Stream = stream
        End Sub
    End Class

End Namespace
