' Stand-in for the program's web reference to the WITSML STORE API (WMLS): a SOAP client of the
' store's rpc/encoded interface, built from the URL and credentials the program passes in.
Imports System.Net
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace HawkEye

    <WebServiceBinding(Name:="StoreSoapBinding", [Namespace]:="http://www.witsml.org/wsdl/120")>
    Public Class WMLS
        Inherits SoapHttpClientProtocol
        Private Const Action As String = "http://www.witsml.org/action/120/Store."
        Private Const Msg As String = "http://www.witsml.org/message/120"

        ''' <summary>
        ''' A proxy generated from the WSDL has a parameterless constructor that takes its Url from
        ''' the service address. This one takes the URL directly and turns the username and password
        ''' into Credentials for every call.
        ''' </summary>
        Public Sub New(url As String, username As String, password As String)
            Me.Url = url
            Credentials = New NetworkCredential(username, password)
        End Sub

        <SoapRpcMethod(Action & "WMLS_GetVersion", RequestNamespace:=Msg, ResponseNamespace:=Msg)>
        Public Function WMLS_GetVersion() As <SoapElement("Result")> String
            Return CStr(Invoke("WMLS_GetVersion", New Object() {})(0))
        End Function

        <SoapRpcMethod(Action & "WMLS_GetFromStore", RequestNamespace:=Msg, ResponseNamespace:=Msg)>
        Public Function WMLS_GetFromStore(WMLtypeIn As String, QueryIn As String, OptionsIn As String, CapabilitiesIn As String, ByRef XMLout As String, ByRef SuppMsgOut As String) As <SoapElement("Result")> Short
            Dim r As Object() = Invoke("WMLS_GetFromStore", New Object() {WMLtypeIn, QueryIn, OptionsIn, CapabilitiesIn})
            XMLout = CStr(r(1)) : SuppMsgOut = CStr(r(2))
            Return CShort(r(0))
        End Function

        <SoapRpcMethod(Action & "WMLS_AddToStore", RequestNamespace:=Msg, ResponseNamespace:=Msg)>
        Public Function WMLS_AddToStore(WMLtypeIn As String, XMLin As String, OptionsIn As String, CapabilitiesIn As String, ByRef SuppMsgOut As String) As <SoapElement("Result")> Short
            Dim r As Object() = Invoke("WMLS_AddToStore", New Object() {WMLtypeIn, XMLin, OptionsIn, CapabilitiesIn})
            SuppMsgOut = CStr(r(1))
            Return CShort(r(0))
        End Function

        <SoapRpcMethod(Action & "WMLS_UpdateInStore", RequestNamespace:=Msg, ResponseNamespace:=Msg)>
        Public Function WMLS_UpdateInStore(WMLtypeIn As String, XMLin As String, OptionsIn As String, CapabilitiesIn As String, ByRef SuppMsgOut As String) As <SoapElement("Result")> Short
            Dim r As Object() = Invoke("WMLS_UpdateInStore", New Object() {WMLtypeIn, XMLin, OptionsIn, CapabilitiesIn})
            SuppMsgOut = CStr(r(1))
            Return CShort(r(0))
        End Function

        <SoapRpcMethod(Action & "WMLS_DeleteFromStore", RequestNamespace:=Msg, ResponseNamespace:=Msg)>
        Public Function WMLS_DeleteFromStore(WMLtypeIn As String, QueryIn As String, OptionsIn As String, CapabilitiesIn As String, ByRef SuppMsgOut As String) As <SoapElement("Result")> Short
            Dim r As Object() = Invoke("WMLS_DeleteFromStore", New Object() {WMLtypeIn, QueryIn, OptionsIn, CapabilitiesIn})
            SuppMsgOut = CStr(r(1))
            Return CShort(r(0))
        End Function
    End Class

End Namespace
