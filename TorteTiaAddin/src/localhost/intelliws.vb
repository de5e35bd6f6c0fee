' A SOAP client for a web service offering three operations: reading a workspace DataSet, reading
' a folder DataSet for an id, and uploading a file with its description and credentials. Each
' operation has a blocking method and a Begin/End pair. The inherited SoapHttpClientProtocol
' serializes the argument array, sends the request and returns the response parts as an object
' array. Every method casts the first element of that array to its declared result type. The
' endpoint is set in the constructor and can be reassigned through Url before any call.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace localhost
    
    ''' <summary>
    ''' The binding name and namespace, together with each method's SOAP action, must match the
    ''' service description, or the server will not recognise the requests.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="intelliwsSoap", [Namespace]:="http://tempuri.org/EasyColl/intelliws")>  _
    Public Class intelliws
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' This is the default endpoint; callers can assign Url after construction to reach a
            ' different server.
            Me.Url = "http://localhost/tortetia/intelliws.asmx"
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EasyColl/intelliws/getWorkspace", RequestNamespace:="http://tempuri.org/EasyColl/intelliws", ResponseNamespace:="http://tempuri.org/EasyColl/intelliws", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getWorkspace() As System.Data.DataSet
            ' The operation takes no parameters, so an empty argument array is sent; the first
            ' response element is the returned DataSet.
            Dim results() As Object = Me.Invoke("getWorkspace", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BegingetWorkspace(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same request without blocking; the callback receives the IAsyncResult
            ' that must be passed to EndgetWorkspace.
            Return Me.BeginInvoke("getWorkspace", New Object(-1) {}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndgetWorkspace(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' EndInvoke waits for the call to finish if it has not yet done so, and raises any
            ' SOAP fault the server returned.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EasyColl/intelliws/UploadFile", RequestNamespace:="http://tempuri.org/EasyColl/intelliws", ResponseNamespace:="http://tempuri.org/EasyColl/intelliws", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal ofile() As Byte, ByVal strName As String, ByVal strDesc As String, ByVal intFolder As Integer, ByVal bAllow As Boolean, ByVal intWS As Integer, ByVal strUsername As String, ByVal strPassword As String) As String
            ' The argument order must match the parameter order of the service operation. The file
            ' bytes are sent base64-encoded, as set by the XmlElement attribute on ofile, and the
            ' username and password travel as ordinary arguments.
            Dim results() As Object = Me.Invoke("UploadFile", New Object() {ofile, strName, strDesc, intFolder, bAllow, intWS, strUsername, strPassword})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginUploadFile(ByVal ofile() As Byte, ByVal strName As String, ByVal strDesc As String, ByVal intFolder As Integer, ByVal bAllow As Boolean, ByVal intWS As Integer, ByVal strUsername As String, ByVal strPassword As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Builds the same ordered argument array as UploadFile; the string result is read
            ' later through EndUploadFile.
            Return Me.BeginInvoke("UploadFile", New Object() {ofile, strName, strDesc, intFolder, bAllow, intWS, strUsername, strPassword}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndUploadFile(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EasyColl/intelliws/getFolders", RequestNamespace:="http://tempuri.org/EasyColl/intelliws", ResponseNamespace:="http://tempuri.org/EasyColl/intelliws", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getFolders(ByVal intrid As Integer) As System.Data.DataSet
            ' intrid is the only argument sent; the folders come back as a DataSet in the first
            ' response element.
            Dim results() As Object = Me.Invoke("getFolders", New Object() {intrid})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Function BegingetFolders(ByVal intrid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Non-blocking form of getFolders; its result is read through EndgetFolders with the
            ' returned IAsyncResult.
            Return Me.BeginInvoke("getFolders", New Object() {intrid}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndgetFolders(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
End Namespace
