' Two SOAP client proxies call the same remote TransferData operation: TransferWse derives from
' WebServicesClientProtocol and Transfer from SoapHttpClientProtocol, and their members are
' otherwise the same. Each constructor picks the endpoint URL from an application setting, or uses
' a local address when that setting is absent. TransferData makes a blocking call.
' BeginTransferData and EndTransferData split the same call into a start and a completion, and
' EndTransferData must receive the IAsyncResult that BeginTransferData returned.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="TransferSoap", [Namespace]:="http://tempuri.org/TransferSecureSvc/Transfer")>  _
Public Class TransferWse
    Inherits Microsoft.Web.Services.WebServicesClientProtocol
    
    Public Sub New()
        MyBase.New
        ' AppSettings returns Nothing when the key is missing, which is the only case that selects
        ' the fallback URL.
        Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("TransferSecureClient.TransferSecureSvc.Transfer")
        If (Not (urlSetting) Is Nothing) Then
            ' The configured text is used as it is, so a key that is present but empty sets Url to
            ' an empty string and does not fall back.
            Me.Url = String.Concat(urlSetting, "")
        Else
            ' Reached only when the setting key is absent.
            Me.Url = "http://localhost/TransferSecureSvc/Transfer.asmx"
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TransferSecureSvc/Transfer/TransferData", RequestNamespace:="http://tempuri.org/TransferSecureSvc/Transfer", ResponseNamespace:="http://tempuri.org/TransferSecureSvc/Transfer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function TransferData(ByVal OriginalMessageID As Integer, ByVal OptionalMessage As String) As Integer
        ' Invoke serializes the array by position, so the order {OriginalMessageID,
        ' OptionalMessage} must match the service's parameter order. The service's return value
        ' arrives as results(0).
        Dim results() As Object = Me.Invoke("TransferData", New Object() {OriginalMessageID, OptionalMessage})
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Function BeginTransferData(ByVal OriginalMessageID As Integer, ByVal OptionalMessage As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Returns at once and passes the same argument order as TransferData. The callback and
        ' asyncState reach the caller through the returned IAsyncResult.
        Return Me.BeginInvoke("TransferData", New Object() {OriginalMessageID, OptionalMessage}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndTransferData(ByVal asyncResult As System.IAsyncResult) As Integer
        ' Collects the outcome of the call started by BeginTransferData. Its first element holds
        ' the Integer result.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Integer)
    End Function
End Class

'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="TransferSoap", [Namespace]:="http://tempuri.org/TransferSecureSvc/Transfer")>  _
Public Class Transfer
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Public Sub New()
        MyBase.New
        ' Uses the same setting key and fallback as TransferWse, so both proxies target the same
        ' endpoint.
        Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("TransferSecureClient.TransferSecureSvc.Transfer")
        If (Not (urlSetting) Is Nothing) Then
            Me.Url = String.Concat(urlSetting, "")
        Else
            Me.Url = "http://localhost/TransferSecureSvc/Transfer.asmx"
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TransferSecureSvc/Transfer/TransferData", RequestNamespace:="http://tempuri.org/TransferSecureSvc/Transfer", ResponseNamespace:="http://tempuri.org/TransferSecureSvc/Transfer", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function TransferData(ByVal OriginalMessageID As Integer, ByVal OptionalMessage As String) As Integer
        ' Uses positional argument packing and unpacks results(0), as TransferWse.TransferData
        ' does.
        Dim results() As Object = Me.Invoke("TransferData", New Object() {OriginalMessageID, OptionalMessage})
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Function BeginTransferData(ByVal OriginalMessageID As Integer, ByVal OptionalMessage As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("TransferData", New Object() {OriginalMessageID, OptionalMessage}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndTransferData(ByVal asyncResult As System.IAsyncResult) As Integer
        ' Must receive the IAsyncResult from this instance's BeginTransferData.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Integer)
    End Function
End Class
