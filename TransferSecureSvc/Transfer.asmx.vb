' Accepts a signed SOAP request through the WSE pipeline and saves its DIME attachments and
' optional text into a new folder on disk. TransferData reads the request's SoapContext and takes
' the sender name from a signature that covers the body. It then builds a unique folder name from
' configuration, the sender, the caller's message ID and a GUID, and passes each payload to
' SaveAttachedFile or SaveTextFile. A rejected request ends in an ApplicationException, and
' success returns 0.
Imports System.Web.Services

Imports Microsoft.Web.Services
Imports Microsoft.Web.Services.Security
Imports Microsoft.Web.Services.Security.X509
Imports Microsoft.Web.Services.Dime

<WebService(Namespace:="http://tempuri.org/TransferSecureSvc/Transfer")> _
Public Class Transfer
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub
    
    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    <WebMethod(Description:="This method is used to Transfer Data over the HTTP Channel")> _
    Public Function TransferData(ByVal OriginalMessageID As Integer, ByVal OptionalMessage As String) As Integer
        ' Null when the request did not arrive through the WSE SOAP pipeline, such as a plain HTTP
        ' GET or POST test call.
        Dim ctx As SoapContext = HttpSoapContext.RequestContext

        If ctx Is Nothing Then
            Throw New ApplicationException("This service can be called only via SOAP!")
        End If

        Dim Sender As String = ""
        If ctx.Security.Elements.Count = 0 Then
            Throw New ApplicationException("Missing signature!")
        End If

        Dim element As Object
        ' Only Signature elements whose options include the SOAP body set Sender, and other
        ' elements are passed over. With several such signatures, the last one wins.
        For Each element In ctx.Security.Elements
            If TypeOf element Is Signature Then
                Dim sig As Signature = CType(element, Signature)
                If sig Is Nothing Then
                    Throw New ApplicationException("Missing signature!")
                End If
                If (sig.SignatureOptions And SignatureOptions.IncludeSoapBody) <> 0 Then
                    If TypeOf sig.SecurityToken Is UsernameToken Then
                        Sender = CType(sig.SecurityToken, UsernameToken).Username
                    ElseIf TypeOf sig.SecurityToken Is X509SecurityToken Then
                        Sender = CType(sig.SecurityToken, X509SecurityToken).Certificate.GetName
                    Else
                        ' A body signature whose token is neither a user name nor X.509 rejects
                        ' the whole request, even if an earlier signature already set Sender.
                        Throw New ApplicationException("Missing signature!")
                    End If
                End If
            End If
        Next

        If (Sender = "") Then
            Throw New ApplicationException("Missing sender name!")
        End If

        Dim NumAttachedFiles As Integer = ctx.Attachments.Count
        If NumAttachedFiles = 0 AndAlso OptionalMessage = "" Then
            Throw New ApplicationException("There is nothing to transfer!")
        End If

        'create target dir
        Dim FileSystemPath As String = System.Configuration.ConfigurationSettings.AppSettings("Directory")
        ' The folder is a sibling of the configured path, not a child: with Directory C:\Drop,
        ' sender a/b and ID 42 it is C:\Drop_a_b_42_ plus a GUID. The GUID keeps repeated sends
        ' with the same sender and ID apart.
        FileSystemPath &= "_" & ToFolderNamePart(Sender) & "_" & OriginalMessageID.ToString() & "_" & System.Guid.NewGuid.ToString
        System.IO.Directory.CreateDirectory(FileSystemPath)

        'transfer data
        Dim att As DimeAttachment
        If NumAttachedFiles > 0 Then
            For Each att In HttpSoapContext.RequestContext.Attachments()
                ' Only the last path segment of the attachment Id becomes the file name, so files
                ' stay in the new folder. Attachments whose Ids end in the same name leave only
                ' the later file.
                SaveAttachedFile(System.IO.Path.Combine(FileSystemPath, System.IO.Path.GetFileName(att.Id)), att)
            Next
        End If
        If OptionalMessage <> "" Then
            SaveTextFile(System.IO.Path.Combine(FileSystemPath, "OptionalContent.txt"), OptionalMessage)
        End If

        'return
        Return 0

    End Function

    ''' <summary>
    ''' Replaces directory and volume separators with underscores so the sender's name stays one
    ''' folder-name segment; C:\x/y becomes C__x_y.
    ''' </summary>
    Private Function ToFolderNamePart(ByVal Value As String) As String
        Return Value.Replace(System.IO.Path.DirectorySeparatorChar, "_"c) _
                    .Replace(System.IO.Path.AltDirectorySeparatorChar, "_"c) _
                    .Replace(System.IO.Path.VolumeSeparatorChar, "_"c)
    End Function

    Private Sub SaveTextFile(ByVal FileName As String, ByVal Content As String)
        If System.IO.File.Exists(FileName) Then
            System.IO.File.Delete(FileName)
        End If
        Dim Writer As System.IO.TextWriter = System.IO.File.CreateText(FileName)
        Try
            Writer.Write(Content)
        Finally
            Writer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The attachment is buffered whole, sized from the stream length. CInt throws
    ''' OverflowException for lengths above Integer.MaxValue, and a zero length gives an empty file.
    ''' </summary>
    Private Sub SaveAttachedFile(ByVal FileName As String, ByRef att As DimeAttachment)
        Dim buf(CInt(att.Stream.Length) - 1) As Byte

        Dim Offset As Integer = 0
        Do While Offset < buf.Length
            ' Read may return fewer bytes than requested, so the loop keeps filling from Offset. A
            ' 0 return ends it early, and only the Offset bytes read are written.
            Dim Count As Integer = att.Stream.Read(buf, Offset, buf.Length - Offset)
            If Count = 0 Then Exit Do
            Offset += Count
        Loop

        ' OpenWrite does not truncate, so without this delete a longer existing file would keep
        ' its old trailing bytes.
        If System.IO.File.Exists(FileName) Then
            System.IO.File.Delete(FileName)
        End If
        Dim Writer As System.IO.FileStream = System.IO.File.OpenWrite(FileName)
        Try
            Writer.Write(buf, 0, Offset)
        Finally
            Writer.Close()
        End Try
    End Sub

End Class
