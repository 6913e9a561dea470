' Example client of TransferSecureSvc. Sends a message and files, signed over the body as sampleuser,
' and prints the service's reply.
' Usage: TransferSecureClient.exe [--async] [--encrypt] [--plain] <message id> <message> [file ...]
'   --async    calls BeginTransferData/EndTransferData
'   --encrypt  encrypts the body with the shared TripleDES key
'   --plain    calls through the plain SOAP proxy, without signature, which the service refuses
Module Program
    Function Main(ByVal args As String()) As Integer
        Dim options As String() = args.Where(Function(arg) arg.StartsWith("--")).ToArray()
        Dim values As String() = args.Where(Function(arg) Not arg.StartsWith("--")).ToArray()
        Dim id As Integer = CInt(values(0))
        Try
            If options.Contains("--plain") Then
                Console.WriteLine(New Transfer().TransferData(id, values(1)))
                Return 0
            End If
            Dim proxy As New TransferWse()
            Dim token As New UsernameToken("sampleuser", "PASSWORD_PLACEHOLDER")
            proxy.RequestSoapContext.Security.Tokens.Add(token)
            proxy.RequestSoapContext.Security.Elements.Add(New Signature(token))
            If options.Contains("--encrypt") Then
                Dim key As New SymmetricEncryptionKey(New TripleDESCryptoServiceProvider With {.Key = System.Text.Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_")})
                key.KeyInfo.AddClause(New Xml.KeyInfoName("http://tempuri.org/TransferSecure/Key"))
                proxy.RequestSoapContext.Security.Elements.Add(New EncryptedData(key))
            End If
            For Each file As String In values.Skip(2)
                proxy.RequestSoapContext.Attachments.Add(New DimeAttachment(IO.Path.GetFileName(file), IO.File.OpenRead(file)))
            Next
            If options.Contains("--async") Then
                Console.WriteLine(proxy.EndTransferData(proxy.BeginTransferData(id, values(1), Nothing, Nothing)))
            Else
                Console.WriteLine(proxy.TransferData(id, values(1)))
            End If
            Return 0
        Catch ex As SoapException
            Console.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Module
