' Stand-in for Microsoft WSE 1.0 (Microsoft.Web.Services): the SOAP context, the client protocol
' that sends it and the server SoapExtension that checks it. See Security.vb.
Imports Microsoft.Web.Services.Dime
Imports Microsoft.Web.Services.Security

Namespace Microsoft.Web.Services

    Public Class SoapContext
        Public ReadOnly Property Security As New Security.Security
        Public ReadOnly Property Attachments As New Collection(Of DimeAttachment)
    End Class

    Public Class HttpSoapContext
        ' Nothing when the current request did not come in as SOAP.
        Public Shared ReadOnly Property RequestContext As SoapContext
            Get
                Return CType(System.Web.HttpContext.Current.Items(GetType(SoapContext)), SoapContext)
            End Get
        End Property
    End Class

    ' Registered in web.config under system.web/webServices/soapExtensionTypes.
    Public Class WebServicesExtension
        Inherits SoapExtension

        Private wire As Stream
        Private buffer As Stream

        Public Overrides Function ChainStream(ByVal stream As Stream) As Stream
            wire = stream
            buffer = New MemoryStream
            Return buffer
        End Function

        Public Overloads Overrides Function GetInitializer(ByVal methodInfo As LogicalMethodInfo, ByVal attribute As SoapExtensionAttribute) As Object
            Return Nothing
        End Function

        Public Overloads Overrides Function GetInitializer(ByVal serviceType As Type) As Object
            Return Nothing
        End Function

        Public Overrides Sub Initialize(ByVal initializer As Object)
        End Sub

        ''' <summary>
        ''' Only the incoming request is parsed into a SoapContext; the reply is copied to the wire
        ''' unchanged, so responses get no security header or attachments, unlike WSE, which also
        ''' writes HttpSoapContext.ResponseContext into the outgoing reply.
        ''' </summary>
        Public Overrides Sub ProcessMessage(ByVal message As SoapMessage)
            If message.Stage = SoapMessageStage.BeforeDeserialize Then
                Dim document As New XmlDocument With {.PreserveWhitespace = True}
                document.Load(wire)
                System.Web.HttpContext.Current.Items(GetType(SoapContext)) = WseXml.Read(document)
                document.Save(buffer)
                buffer.Position = 0
            ElseIf message.Stage = SoapMessageStage.AfterSerialize Then
                buffer.Position = 0
                buffer.CopyTo(wire)
            End If
        End Sub
    End Class

    Public Class WebServicesClientProtocol
        Inherits SoapHttpClientProtocol

        Public ReadOnly Property RequestSoapContext As New SoapContext

        Protected Overrides Function GetWebRequest(ByVal uri As Uri) As WebRequest
            Return New ContextWebRequest(MyBase.GetWebRequest(uri), RequestSoapContext)
        End Function
    End Class

    ' Buffers the serialized SOAP request, adds the SoapContext to it and sends it on.
    Friend Class ContextWebRequest
        Inherits WebRequest

        Private ReadOnly inner As WebRequest
        Private ReadOnly context As SoapContext
        Private ReadOnly buffer As New MemoryStream

        Public Sub New(ByVal inner As WebRequest, ByVal context As SoapContext)
            Me.inner = inner
            Me.context = context
        End Sub

        Public Overrides Property Method As String
            Get
                Return inner.Method
            End Get
            Set(ByVal value As String)
                inner.Method = value
            End Set
        End Property

        Public Overrides Property ContentType As String
            Get
                Return inner.ContentType
            End Get
            Set(ByVal value As String)
                inner.ContentType = value
            End Set
        End Property

        Public Overrides Property Headers As WebHeaderCollection
            Get
                Return inner.Headers
            End Get
            Set(ByVal value As WebHeaderCollection)
                inner.Headers = value
            End Set
        End Property

        Public Overrides ReadOnly Property RequestUri As Uri
            Get
                Return inner.RequestUri
            End Get
        End Property

        Public Overrides Function GetRequestStream() As Stream
            Return buffer
        End Function

        Public Overrides Function GetResponse() As WebResponse
            Dim document As New XmlDocument With {.PreserveWhitespace = True}
            document.Load(New MemoryStream(buffer.ToArray()))
            WseXml.Write(document, context)
            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(document.OuterXml)
            inner.ContentLength = bytes.Length
            Using stream As Stream = inner.GetRequestStream()
                stream.Write(bytes, 0, bytes.Length)
            End Using
            Return inner.GetResponse()
        End Function

        Public Overrides Function BeginGetRequestStream(ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
            Return New Func(Of Stream)(AddressOf GetRequestStream).BeginInvoke(callback, state)
        End Function

        Public Overrides Function EndGetRequestStream(ByVal asyncResult As IAsyncResult) As Stream
            Return EndCall(Of Stream)(asyncResult)
        End Function

        Public Overrides Function BeginGetResponse(ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
            Return New Func(Of WebResponse)(AddressOf GetResponse).BeginInvoke(callback, state)
        End Function

        Public Overrides Function EndGetResponse(ByVal asyncResult As IAsyncResult) As WebResponse
            Return EndCall(Of WebResponse)(asyncResult)
        End Function

        ' Ends a call begun with BeginInvoke on a Func(Of T).
        Private Shared Function EndCall(Of T)(ByVal asyncResult As IAsyncResult) As T
            Return CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, Func(Of T)).EndInvoke(asyncResult)
        End Function
    End Class

    ' Writes a SoapContext into a SOAP envelope and reads and checks it back.
    Friend Module WseXml
        Public Const WsseNs As String = "http://schemas.xmlsoap.org/ws/2002/07/secext"
        Public Const AttachmentsNs As String = "http://schemas.microsoft.com/wse/attachments"

        ''' <summary>
        ''' No timestamp header is written here, and Read checks none, unlike WSE, which stamps each
        ''' SoapContext with creation and expiry times and refuses expired messages.
        ''' </summary>
        Public Sub Write(ByVal document As XmlDocument, ByVal context As SoapContext)
            Dim envelope As XmlElement = document.DocumentElement
            Dim body As XmlElement = envelope("Body", envelope.NamespaceURI)
            Dim header As XmlElement = envelope("Header", envelope.NamespaceURI)
            If header Is Nothing Then
                header = CType(envelope.InsertBefore(document.CreateElement(envelope.Prefix, "Header", envelope.NamespaceURI), body), XmlElement)
            End If
            body.SetAttribute("Id", "Body")
            Dim security As XmlNode = header.AppendChild(document.CreateElement("wsse", "Security", WsseNs))

            Dim tokens As New List(Of SecurityToken)(context.Security.Tokens)
            For Each signature As Signature In context.Security.Elements.OfType(Of Signature)()
                If Not tokens.Contains(signature.SecurityToken) Then tokens.Add(signature.SecurityToken)
            Next
            For i As Integer = 0 To tokens.Count - 1
                security.AppendChild(tokens(i).GetXml(document)).Attributes.Append(document.CreateAttribute("Id")).Value = "Token" & i
            Next

            If context.Attachments.Count > 0 Then
                Dim attachments As XmlNode = header.AppendChild(document.CreateElement("Attachments", AttachmentsNs))
                For Each attachment As DimeAttachment In context.Attachments
                    Dim content As New MemoryStream
                    attachment.Stream.CopyTo(content)
                    Dim element As XmlElement = document.CreateElement("Attachment", AttachmentsNs)
                    element.SetAttribute("Id", attachment.Id)
                    element.InnerText = Convert.ToBase64String(content.ToArray())
                    attachments.AppendChild(element)
                Next
            End If

            For Each signature As Signature In context.Security.Elements.OfType(Of Signature)()
                Dim id As String = "Token" & tokens.IndexOf(signature.SecurityToken)
                Dim signed As New XmlSecurity.SignedXml(document)
                signed.AddReference(New XmlSecurity.Reference("#" & id))
                If (signature.SignatureOptions And SignatureOptions.IncludeSoapBody) <> 0 Then
                    signed.AddReference(New XmlSecurity.Reference("#Body"))
                End If
                signed.KeyInfo.AddClause(New XmlSecurity.KeyInfoName(id))
                signature.SecurityToken.ComputeSignature(signed)
                security.AppendChild(document.ImportNode(signed.GetXml(), True))
            Next

            For Each encrypted As EncryptedData In context.Security.Elements.OfType(Of EncryptedData)()
                Dim data As New XmlSecurity.EncryptedData With {
                    .Type = XmlSecurity.EncryptedXml.XmlEncElementContentUrl,
                    .EncryptionMethod = New XmlSecurity.EncryptionMethod(XmlSecurity.EncryptedXml.XmlEncTripleDESUrl),
                    .KeyInfo = encrypted.EncryptionKey.KeyInfo}
                data.CipherData.CipherValue = New XmlSecurity.EncryptedXml().EncryptData(body, encrypted.EncryptionKey.Algorithm, True)
                XmlSecurity.EncryptedXml.ReplaceElement(body, data, True)
            Next
        End Sub

        Public Function Read(ByVal document As XmlDocument) As SoapContext
            Dim context As New SoapContext
            Dim names As New XmlNamespaceManager(document.NameTable)
            names.AddNamespace("wsse", WsseNs)
            names.AddNamespace("a", AttachmentsNs)
            names.AddNamespace("ds", XmlSecurity.SignedXml.XmlDsigNamespaceUrl)
            names.AddNamespace("xenc", XmlSecurity.EncryptedXml.XmlEncNamespaceUrl)

            For Each element As XmlElement In document.SelectNodes("//xenc:EncryptedData", names).Cast(Of XmlElement)().ToList()
                Dim data As New XmlSecurity.EncryptedData
                data.LoadXml(element)
                Dim provider As IDecryptionKeyProvider = CreateProvider(Of IDecryptionKeyProvider)("decryptionKeyProvider")
                Dim key As DecryptionKey = provider.GetDecryptionKey(data.EncryptionMethod.KeyAlgorithm, data.KeyInfo)
                If key Is Nothing Then Throw New SoapException("No key decrypts the message.", SoapException.ClientFaultCode)
                Dim decryptor As New XmlSecurity.EncryptedXml(document)
                Try
                    decryptor.ReplaceData(element, decryptor.DecryptData(data, key.Algorithm))
                Catch ex As Exception When TypeOf ex Is CryptographicException OrElse TypeOf ex Is XmlException
                    Throw New SoapException("The key does not decrypt the message.", SoapException.ClientFaultCode)
                End Try
            Next

            Dim tokens As New Dictionary(Of String, SecurityToken)
            For Each element As XmlElement In document.SelectNodes("//wsse:Security/wsse:UsernameToken", names)
                tokens(element.GetAttribute("Id")) = New UsernameToken(element("Username", WsseNs).InnerText, Nothing)
            Next
            For Each element As XmlElement In document.SelectNodes("//wsse:Security/wsse:BinarySecurityToken", names)
                tokens(element.GetAttribute("Id")) = New X509SecurityToken(New X509Certificate2(Convert.FromBase64String(element.InnerText)))
            Next
            For Each token As SecurityToken In tokens.Values
                context.Security.Tokens.Add(token)
            Next

            For Each element As XmlElement In document.SelectNodes("//wsse:Security/ds:Signature", names)
                Dim signed As New XmlSecurity.SignedXml(document)
                signed.LoadXml(element)
                Dim token As SecurityToken = Nothing
                Dim valid As Boolean = False
                For Each name As XmlSecurity.KeyInfoName In signed.KeyInfo.OfType(Of XmlSecurity.KeyInfoName)()
                    tokens.TryGetValue(name.Value, token)
                Next
                If TypeOf token Is UsernameToken Then
                    Dim provider As IPasswordProvider = CreateProvider(Of IPasswordProvider)("passwordProvider")
                    Dim password As String = provider.GetPassword(CType(token, UsernameToken))
                    valid = password IsNot Nothing AndAlso signed.CheckSignature(UsernameToken.Key(password))
                ElseIf TypeOf token Is X509SecurityToken Then
                    valid = signed.CheckSignature(CType(token, X509SecurityToken).Certificate, True)
                End If
                If Not valid Then Throw New SoapException("The security token or its signature is not valid.", SoapException.ClientFaultCode)
                Dim signature As New Signature(token) With {.SignatureOptions = SignatureOptions.IncludeNone}
                For Each reference As XmlSecurity.Reference In signed.SignedInfo.References
                    If reference.Uri = "#Body" Then signature.SignatureOptions = SignatureOptions.IncludeSoapBody
                Next
                context.Security.Elements.Add(signature)
            Next

            For Each element As XmlElement In document.SelectNodes("//a:Attachments/a:Attachment", names)
                context.Attachments.Add(New DimeAttachment(element.GetAttribute("Id"), New MemoryStream(Convert.FromBase64String(element.InnerText))))
            Next
            Return context
        End Function

        ' Creates the provider whose type web.config names in the microsoft.web.services section.
        Private Function CreateProvider(Of T)(ByVal name As String) As T
            Dim settings As Specialized.NameValueCollection = CType(Configuration.ConfigurationManager.GetSection("microsoft.web.services"), Specialized.NameValueCollection)
            Return CType(Activator.CreateInstance(Type.GetType(settings(name), True)), T)
        End Function
    End Module

End Namespace
