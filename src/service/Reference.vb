Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace service
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The endpoint comes from the application setting PmsUpdater_service_Service, so pointing
        ''' the client at another server means changing that setting or assigning Url after
        ''' construction.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.PmsUpdater.My.MySettings.Default.PmsUpdater_service_Service
        End Sub
        
        ''' <summary>
        ''' The attribute fixes the SOAPAction and wrapped literal format, so the server must expose
        ''' GetProdID under the tempuri.org namespace.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetProdID", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProdID(ByVal regNo As String) As String
            ' Invoke sends regNo as the only parameter and blocks until the reply comes back; a
            ' SOAP fault surfaces as an exception here, and results(0) holds the returned value.
            Dim results() As Object = Me.Invoke("GetProdID", New Object() {regNo})
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
