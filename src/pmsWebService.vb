Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.Web.Services.Protocols

Namespace com.telsavia

    ''' <summary>
    ''' Client of the pmsWebService web service, in the form a web reference generates.
    ''' </summary>
    <WebServiceBinding(Name:="pmsWebServiceSoap", [Namespace]:="http://tempuri.org/")>
    Partial Public Class pmsWebService
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' Default endpoint. Each call posts to whatever Url holds at the time of the call.
        ''' </summary>
        Public Sub New()
            Me.Url = "http://telsavia.example/pmsWebService.asmx"
        End Sub

        <SoapDocumentMethod("http://tempuri.org/SendMail", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Sub SendMail(ByVal [to] As String, ByVal subject As String, ByVal body As String)
            ' Invoke sends a wrapped, literal SOAP request: the three arguments become child
            ' elements of a SendMail element in the tempuri namespace. No result is read back.
            Me.Invoke("SendMail", New Object() {[to], subject, body})
        End Sub

        <SoapDocumentMethod("http://tempuri.org/AutoUpdaterCredentialjk", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function AutoUpdaterCredentialjk() As String()
            ' The operation takes no arguments, hence the empty array. The single return value
            ' comes back as results(0), the string array from AutoUpdaterCredentialjkResult.
            Dim results() As Object = Me.Invoke("AutoUpdaterCredentialjk", New Object(-1) {})
            Return CType(results(0), String())
        End Function
    End Class
End Namespace
