' Stand-in for the activation service, the licence server that ActivationCaller calls and that
' can't be had here. It reads the SOAP 1.1 Activate request and always refuses: it answers an
' empty result with InvalidCode and grants nothing, ever. Any other request gets a SOAP fault.
Option Strict On
Option Explicit On

Imports System.Net
Imports System.Security
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Module ActivationServer

    Private Const ServiceNamespace As String = "http://licenseserver.ralnorix.com/"
    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"

    ''' <summary>
    ''' Serves on 127.0.0.1 at the port given as the only argument until the process is ended.
    ''' </summary>
    Public Sub Main(ByVal args As String())
        Dim listener As HttpListener = Start(CInt(args(0)))
        Console.WriteLine("Activation stand-in listening on http://127.0.0.1:" & args(0) & "/ (it refuses every activation)")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts listening on loopback and answers requests on a background thread until the
    ''' listener is stopped.
    ''' </summary>
    Public Function Start(ByVal port As Integer) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim worker As New Thread(Sub() Serve(listener))
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Sub Serve(ByVal listener As HttpListener)
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Answer(context)
        End While
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim body As String
        Try
            Dim request As New XmlDocument
            request.Load(context.Request.InputStream)
            Dim names As New XmlNamespaceManager(request.NameTable)
            names.AddNamespace("soap", SoapNamespace)
            names.AddNamespace("svc", ServiceNamespace)
            Dim activate As XmlNode = request.SelectSingleNode("/soap:Envelope/soap:Body/svc:Activate", names)
            If context.Request.HttpMethod <> "POST" OrElse context.Request.Headers("SOAPAction") <> """" & ServiceNamespace & "Activate""" OrElse activate Is Nothing Then
                Throw New InvalidOperationException("Not an Activate request")
            End If
            ' The keys must be base64; a malformed one ends in the fault below.
            For Each field As XmlNode In activate.SelectNodes("svc:datastream | svc:symmetrickey", names)
                Convert.FromBase64String(field.InnerText)
            Next
            Dim appName As XmlNode = activate.SelectSingleNode("svc:AppName", names)
            Console.WriteLine("Refused activation of " & If(appName Is Nothing, "(no AppName)", appName.InnerText))
            body = "<ActivateResponse xmlns=""" & ServiceNamespace & """><ActivateResult /><ActivationResult>InvalidCode</ActivationResult></ActivateResponse>"
            context.Response.StatusCode = 200
        Catch ex As Exception
            body = "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" & SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>"
            context.Response.StatusCode = 500
        End Try
        Dim reply As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNamespace & """><soap:Body>" & body & "</soap:Body></soap:Envelope>")
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.OutputStream.Write(reply, 0, reply.Length)
        context.Response.Close()
    End Sub

End Module
