Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.telsavia
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="pmsWebServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class pmsWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Builds the client with its endpoint taken from the application's settings, so changing
        ''' that setting points every client constructed afterwards at another server.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Read once, at construction: a client created before the setting changes keeps its
            ' old Url unless Url is set again.
            Me.Url = Global.PmsUpdater.My.MySettings.Default.PmsUpdater_com_telsavia_pmsWebService
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AutoUpdaterCredentialjk", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AutoUpdaterCredentialjk() As String()
            ' New Object(-1) {} is a zero-length array, so the request carries no parameters;
            ' Invoke sends the SOAP call synchronously, blocks until the reply is parsed, and
            ' throws rather than returning when the server answers with a fault.
            Dim results() As Object = Me.Invoke("AutoUpdaterCredentialjk", New Object(-1) {})
            ' Element 0 holds the deserialized return value; a reply with no value comes back as
            ' Nothing rather than an empty array.
            Return CType(results(0),String())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SendMail", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SendMail(ByVal toAddress As String, ByVal subject As String, ByVal body As String)
            ' The arguments are sent by position, so this array must keep the same order as the
            ' method's parameters; the reply carries no value, and a failure surfaces only as an
            ' exception from Invoke.
            Me.Invoke("SendMail", New Object() {toAddress, subject, body})
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class mpUploadOrderToDatabaseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Values the call returned, in order; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code inside this assembly can build one; results is kept as given and
        ''' only read later through Result.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Must run before results is read: it throws if the call failed (wrapping the
                ' error) or was cancelled, cases where results may hold nothing.
                Me.RaiseExceptionIfNecessary
                ' Element 0 is the text the service returned; a null element comes back as
                ' Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class mpConstrCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the values the call returned, in order; as with the upload result, only element 0
        ''' is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Same rule as the upload result: a failed or cancelled call throws here, before
                ' results is touched.
                Me.RaiseExceptionIfNecessary
                ' Each read of Result re-checks the stored error first, then returns the same
                ' element 0, so reading it twice gives the same value.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
