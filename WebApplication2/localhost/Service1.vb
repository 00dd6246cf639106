Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace localhost
    
    ''' <summary>
    ''' This SOAP client proxy offers the pfnm web method as a blocking call and as a Begin/End
    ''' pair. All of them go through the inherited Invoke methods, using the method name and
    ''' namespace given in the attributes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/WebService2/Service1")>  _
    Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '<remarks/>
        Public Sub New()
            MyBase.New
            ' Every new instance targets this local endpoint; set Url on the instance to call a
            ' different host.
            Me.Url = "http://localhost/garvonor/WebService2/Service1.asmx"
        End Sub
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/WebService2/Service1/pfnm", RequestNamespace:="http://tempuri.org/WebService2/Service1", ResponseNamespace:="http://tempuri.org/WebService2/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pfnm() As System.Data.DataSet
            ' New Object(-1) {} is a zero-length argument array, since pfnm takes no parameters.
            ' The first result element is cast to DataSet.
            Dim results() As Object = Me.Invoke("pfnm", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '<remarks/>
        Public Function Beginpfnm(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same call without blocking; pass the returned IAsyncResult to Endpfnm.
            Return Me.BeginInvoke("pfnm", New Object(-1) {}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function Endpfnm(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' Waits for the call started by Beginpfnm to finish, then casts its first result to
            ' DataSet.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
End Namespace
