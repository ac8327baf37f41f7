' Stand-in for the outside SOAP client TorneRel.Libraries.WebService.wsRef.Service of the market-data
' service, which no registry serves. A real SOAP 1.1 / 1.2 client of the one method the control
' calls, ReturnValue(keyauth, code, param) As String; stubs/WarrantService is the server it talks to.
Namespace TorneRel.Libraries.WebService.wsRef
    Public Delegate Sub ReturnValueCompletedEventHandler(ByVal sender As Object, ByVal e As ReturnValueCompletedEventArgs)

    <WebServiceBinding(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>
    Public Class Service
        Inherits SoapHttpClientProtocol

        Public MyKeepAlive As Boolean = True
        Public MyHttpVersion As Version = HttpVersion.Version11

        Public Event ReturnValueCompleted As ReturnValueCompletedEventHandler

        Protected Overrides Function GetWebRequest(ByVal uri As Uri) As WebRequest
            Dim oRequest As HttpWebRequest = CType(MyBase.GetWebRequest(uri), HttpWebRequest)
            oRequest.KeepAlive = MyKeepAlive
            oRequest.ProtocolVersion = MyHttpVersion
            Return oRequest
        End Function

        <SoapDocumentMethod("http://tempuri.org/ReturnValue", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)>
        Public Function ReturnValue(ByVal keyauth As String, ByVal code As String, ByVal param As String) As String
            Return CStr(Invoke("ReturnValue", New Object() {keyauth, code, param})(0))
        End Function

        ' Raises ReturnValueCompleted on the caller's thread when the call ends.
        Public Sub ReturnValueAsync(ByVal keyauth As String, ByVal code As String, ByVal param As String)
            InvokeAsync("ReturnValue", New Object() {keyauth, code, param}, AddressOf OnReturnValueCompleted, Nothing)
        End Sub

        Private Sub OnReturnValueCompleted(ByVal arg As Object)
            Dim oArgs As InvokeCompletedEventArgs = CType(arg, InvokeCompletedEventArgs)
            RaiseEvent ReturnValueCompleted(Me, New ReturnValueCompletedEventArgs(oArgs.Results, oArgs.Error, oArgs.Cancelled, oArgs.UserState))
        End Sub
    End Class

    Public Class ReturnValueCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private ReadOnly m_Results() As Object

        Friend Sub New(ByVal Results() As Object, ByVal oError As Exception, ByVal Cancelled As Boolean, ByVal UserState As Object)
            MyBase.New(oError, Cancelled, UserState)
            m_Results = Results
        End Sub

        ' Rethrows a failed call's error.
        Public ReadOnly Property Result As String
            Get
                RaiseExceptionIfNecessary()
                Return CStr(m_Results(0))
            End Get
        End Property
    End Class
End Namespace
