' Against TransferSecureSvc as services.sh serves it on localhost, through its proxies in TransferSecureClient/TransferSecureSvc.
' test.sh makes sender.pfx, a certificate with its key, beside this assembly.
Public Class TransferTests
    ''' <summary>
    ''' Folder splits this into the parent "/tmp/TransferSecureSvc" and the prefix "Transfer", so
    ''' sender "sampleuser" with id 42 matches folders named like Transfer_sampleuser_42_*.
    ''' </summary>
    Const Directory As String = "/tmp/TransferSecureSvc/Transfer"
    ''' <summary>
    ''' Random.Next gives a non-negative id per test, so that Folder finds exactly one matching
    ''' folder even when earlier runs have left folders in the same directory.
    ''' </summary>
    Shared ReadOnly Random As New Random

    ''' <summary>
    ''' Only the signature is added, not the token; the stub's Write still puts the signature's
    ''' token into the Security header, so the service receives it.
    ''' </summary>
    Shared Function SignedProxy(ByVal password As String, ByVal options As SignatureOptions) As TransferWse
        Dim proxy As New TransferWse()
        proxy.RequestSoapContext.Security.Elements.Add(New Signature(New UsernameToken("sampleuser", password)) With {.SignatureOptions = options})
        Return proxy
    End Function

    ''' <summary>
    ''' The attachment's id is the name the test later expects as a saved file, and returning the
    ''' proxy lets calls nest, as in the next test.
    ''' </summary>
    Shared Function Attach(ByVal proxy As TransferWse, ByVal name As String, ByVal content As String) As TransferWse
        proxy.RequestSoapContext.Attachments.Add(New DimeAttachment(name, New MemoryStream(System.Text.Encoding.UTF8.GetBytes(content))))
        Return proxy
    End Function

    Shared Function Folder(ByVal sender As String, ByVal id As Integer) As String
        ' Single fails the test when no folder, or more than one folder, carries this sender and
        ' id.
        Return IO.Directory.GetDirectories(Path.GetDirectoryName(Directory), Path.GetFileName(Directory) & "_" & sender & "_" & id & "_*").Single()
    End Function

    <Fact>
    Public Sub SignedTransferSavesTheMessageAndTheAttachments()
        Dim id As Integer = Random.Next()
        Dim proxy As TransferWse = Attach(Attach(SignedProxy("PASSWORD_PLACEHOLDER", SignatureOptions.IncludeSoapBody), "first.txt", "one"), "second.txt", "two")
        ' The service answers 0 when it accepts the transfer.
        Assert.Equal(0, proxy.TransferData(id, "hello"))
        Dim saved As String = Folder("sampleuser", id)
        Assert.Equal("one", File.ReadAllText(Path.Combine(saved, "first.txt")))
        Assert.Equal("two", File.ReadAllText(Path.Combine(saved, "second.txt")))
        ' The message text is saved beside the attachments as OptionalContent.txt.
        Assert.Equal("hello", File.ReadAllText(Path.Combine(saved, "OptionalContent.txt")))
    End Sub

    <Fact>
    Public Sub BeginAndEndSendTheSignedRequestToo()
        Dim id As Integer = Random.Next()
        Dim proxy As TransferWse = SignedProxy("PASSWORD_PLACEHOLDER", SignatureOptions.IncludeSoapBody)
        ' This goes through ContextWebRequest's BeginGetResponse and EndGetResponse, which run the
        ' same GetResponse on a delegate.
        Assert.Equal(0, proxy.EndTransferData(proxy.BeginTransferData(id, "later", Nothing, Nothing)))
        Assert.Equal("later", File.ReadAllText(Path.Combine(Folder("sampleuser", id), "OptionalContent.txt")))
    End Sub

    <Fact>
    Public Sub EncryptedBodyIsReadWithTheSharedKeyOnly()
        ' Only the key name containing TransferSecure is expected to let the service decrypt the
        ' body; the other name must make the call fault, although the key bytes are the same.
        For Each keyName As String In {"http://tempuri.org/TransferSecure/Key", "http://tempuri.org/Other/Key"}
            Dim id As Integer = Random.Next()
            Dim proxy As TransferWse = SignedProxy("PASSWORD_PLACEHOLDER", SignatureOptions.IncludeSoapBody)
            Dim key As New SymmetricEncryptionKey(New TripleDESCryptoServiceProvider With {.Key = System.Text.Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_")})
            key.KeyInfo.AddClause(New Xml.KeyInfoName(keyName))
            proxy.RequestSoapContext.Security.Elements.Add(New EncryptedData(key))
            If keyName.Contains("TransferSecure") Then
                Assert.Equal(0, proxy.TransferData(id, "secret"))
                Assert.Equal("secret", File.ReadAllText(Path.Combine(Folder("sampleuser", id), "OptionalContent.txt")))
            Else
                Assert.Throws(Of SoapException)(Function() proxy.TransferData(id, "secret"))
            End If
        Next
    End Sub

    <Fact>
    Public Sub X509SignatureNamesTheCertificatesSubject()
        ' The pfx must hold the private key, because X509SecurityToken.ComputeSignature signs with
        ' Certificate.PrivateKey.
        Dim certificate As New X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sender.pfx"), "sender")
        Dim proxy As New TransferWse()
        proxy.RequestSoapContext.Security.Elements.Add(New Signature(New X509SecurityToken(certificate)))
        Dim id As Integer = Random.Next()
        Assert.Equal(0, proxy.TransferData(id, "from a certificate"))
        ' With a certificate, the certificate's subject takes the place of the user name in the
        ' folder name.
        Assert.NotNull(Folder("CN=Test Sender", id))
    End Sub

    <Fact>
    Public Sub ServiceRefusesWhatItCannotTake()
        ' Each key is a fragment expected in the fault message. An unsigned body leaves no sender,
        ' an empty message leaves nothing to transfer, and a wrong password fails the HMAC check
        ' in the stub's Read.
        Dim refusals As New Dictionary(Of String, Func(Of Integer)) From {
            {"Missing signature!", Function() New Transfer().TransferData(1, "unsigned")},
            {"Missing sender name!", Function() SignedProxy("PASSWORD_PLACEHOLDER", SignatureOptions.IncludeNone).TransferData(1, "body not signed")},
            {"There is nothing to transfer!", Function() SignedProxy("PASSWORD_PLACEHOLDER", SignatureOptions.IncludeSoapBody).TransferData(1, "")},
            {"not valid", Function() SignedProxy("wrong", SignatureOptions.IncludeSoapBody).TransferData(1, "wrong password")}}
        For Each refusal In refusals
            Assert.Contains(refusal.Key, Assert.Throws(Of SoapException)(Function() refusal.Value.Invoke()).Message)
        Next
        ' A form post is not a SOAP request; WebClient throws WebException on the error status,
        ' and the response body still carries the service's own refusal text.
        Dim form As New Net.WebClient()
        form.Headers(Net.HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
        Dim notSoap As Net.WebException = Assert.Throws(Of Net.WebException)(
            Function() form.UploadString(New Transfer().Url & "/TransferData", "OriginalMessageID=1&OptionalMessage=x"))
        Assert.Contains("This service can be called only via SOAP!", New StreamReader(notSoap.Response.GetResponseStream()).ReadToEnd())
    End Sub
End Class
