' Two client proxies call the same remote TransferData SOAP operation: each sends a message number
' and optional text and returns the Integer the service replies with. TransferWse derives from the
' WSE client protocol, while Transfer uses the plain SOAP HTTP client. Both constructors read the
' endpoint from one appSettings key and fall back to a localhost address. Each class offers a
' blocking call and a Begin/End pair, and End must receive the IAsyncResult that its matching
' Begin returned.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Web.Services
Imports System.Web.Services.Protocols


<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="TransferSoap", [Namespace]:="http://tempuri.org/TransferSecureSvc/Transfer")>  _
Public Class TransferWse
    Inherits Microsoft.Web.Services.WebServicesClientProtocol
    
    Public Sub New()
        MyBase.New
        ' Only a missing key, which yields Nothing, selects the localhost default; any value
        ' that is found is used unchanged as the URL.
        Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("TransferSecureClient.TransferSecureSvc.Transfer")
        If (Not (urlSetting) Is Nothing) Then
            Me.Url = String.Concat(urlSetting, "")
        Else
            Me.Url = "http://localhost/TransferSecureSvc/Transfer.asmx"
        End If
    End Sub
    
    ''' <summary>
    ''' Wrapped document/literal style serializes both arguments as child elements of a single
    ''' TransferData element in the request namespace, and the first URI is sent as the
    ''' SOAPAction.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TransferSecureSvc/Transfer/TransferData", RequestNamespace:="http://tempuri.org/TransferSecureSvc/Transfer", ResponseNamespace:="http://tempuri.org/TransferSecureSvc/Transfer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function TransferData(ByVal OriginalMessageID As Integer, ByVal OptionalMessage As String) As Integer
        ' Invoke binds the array to the parameters by position, so its order must match the
        ' signature; element 0 of the reply is the return value, unboxed to Integer.
        Dim results() As Object = Me.Invoke("TransferData", New Object() {OriginalMessageID, OptionalMessage})
        Return CType(results(0),Integer)
    End Function
    
    ''' <summary>
    ''' Returns at once; the callback runs when the reply arrives, and asyncState comes back
    ''' through IAsyncResult.AsyncState.
    ''' </summary>
    Public Function BeginTransferData(ByVal OriginalMessageID As Integer, ByVal OptionalMessage As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("TransferData", New Object() {OriginalMessageID, OptionalMessage}, callback, asyncState)
    End Function
    
    Public Function EndTransferData(ByVal asyncResult As System.IAsyncResult) As Integer
        ' EndInvoke waits until the call finishes and rethrows any error raised during it.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Integer)
    End Function
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="TransferSoap", [Namespace]:="http://tempuri.org/TransferSecureSvc/Transfer")>  _
Public Class Transfer
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Public Sub New()
        MyBase.New
        ' Same lookup as in TransferWse, so a change to the key or default must be made in
        ' both classes to keep them on one endpoint.
        Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("TransferSecureClient.TransferSecureSvc.Transfer")
        If (Not (urlSetting) Is Nothing) Then
            Me.Url = String.Concat(urlSetting, "")
        Else
            Me.Url = "http://localhost/TransferSecureSvc/Transfer.asmx"
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TransferSecureSvc/Transfer/TransferData", RequestNamespace:="http://tempuri.org/TransferSecureSvc/Transfer", ResponseNamespace:="http://tempuri.org/TransferSecureSvc/Transfer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function TransferData(ByVal OriginalMessageID As Integer, ByVal OptionalMessage As String) As Integer
        ' Same operation as in TransferWse, but sent through SoapHttpClientProtocol with no
        ' WSE processing.
        Dim results() As Object = Me.Invoke("TransferData", New Object() {OriginalMessageID, OptionalMessage})
        Return CType(results(0),Integer)
    End Function
    
    Public Function BeginTransferData(ByVal OriginalMessageID As Integer, ByVal OptionalMessage As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("TransferData", New Object() {OriginalMessageID, OptionalMessage}, callback, asyncState)
    End Function
    
    Public Function EndTransferData(ByVal asyncResult As System.IAsyncResult) As Integer
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Integer)
    End Function
End Class
