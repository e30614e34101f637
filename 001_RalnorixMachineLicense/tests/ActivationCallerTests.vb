Imports System.Net
Imports System.Net.Sockets
Imports Xunit

Public Class ActivationCallerTests

    ''' <summary>
    ''' Binds a loopback listener to port 0 so the OS picks a free port, then releases it for the
    ''' test to reuse; another process could take that port in between.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    <Fact>
    Public Sub ActivateIsRefusedByTheStandIn()
        Dim port As Integer = FreePort()
        Dim listener As HttpListener = ActivationServer.ActivationServer.Start(port)
        Try
            Dim caller As New ActivationCaller
            caller.Url = "http://127.0.0.1:" & port & "/Activator.asmx"
            ' Starts as Success so the assertion proves Activate overwrote the ByRef result with
            ' the InvalidCode the local ActivationServer always answers.
            Dim result As SigningResults = SigningResults.Success
            Dim signed As Byte() = caller.Activate("TestApp", New Byte() {1, 2, 3}, New Byte() {4, 5}, result)
            Assert.Equal(SigningResults.InvalidCode, result)
            Assert.Empty(signed)
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ActivateWithNoServiceRaisesWebException()
        Dim caller As New ActivationCaller
        ' Nothing listens on this fresh port, so the connection is refused and the call raises a
        ' WebException.
        caller.Url = "http://127.0.0.1:" & FreePort() & "/Activator.asmx"
        Assert.Throws(Of WebException)(Sub() caller.Activate("TestApp", New Byte() {1}, New Byte() {2}, SigningResults.Success))
    End Sub

End Class
