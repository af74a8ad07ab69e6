' Client proxy for a SOAP update-check service. GetUpdateDetails sends a software name and gets
' back a SoftwarePackage holding the latest version string and installer path. It can be called
' synchronously, or asynchronously through the Begin/End pair.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.talnovan.AppUpdate
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="CheckVersionSoap", [Namespace]:="http://talnovan.com/AppUpdate/CheckVersion")>  _
    Public Class CheckVersion
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' This is the default endpoint. Setting Url before a call redirects the request.
            Me.Url = "http://talnovan.com/AppUpdate/CheckVersion.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://talnovan.com/AppUpdate/CheckVersion/GetUpdateDetails", RequestNamespace:="http://talnovan.com/AppUpdate/CheckVersion", ResponseNamespace:="http://talnovan.com/AppUpdate/CheckVersion", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateDetails(ByVal SoftwareName As String) As SoftwarePackage
            ' Invoke serializes the argument in the wrapped document-literal style set above. The
            ' first element of the result array is the return value.
            Dim results() As Object = Me.Invoke("GetUpdateDetails", New Object() {SoftwareName})
            Return CType(results(0),SoftwarePackage)
        End Function
        
        Public Function BeginGetUpdateDetails(ByVal SoftwareName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The returned IAsyncResult must be passed to EndGetUpdateDetails to collect the
            ' result.
            Return Me.BeginInvoke("GetUpdateDetails", New Object() {SoftwareName}, callback, asyncState)
        End Function
        
        Public Function EndGetUpdateDetails(ByVal asyncResult As System.IAsyncResult) As SoftwarePackage
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),SoftwarePackage)
        End Function
    End Class
    
    ''' <summary>
    ''' The XML namespace must match the service's namespace, or the public fields will not
    ''' deserialize.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://talnovan.com/AppUpdate/CheckVersion")>  _
    Public Class SoftwarePackage
        
        Public AppVersion As String
        
        Public InstallerPath As String
    End Class
End Namespace
