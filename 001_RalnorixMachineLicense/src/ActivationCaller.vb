' Client proxy for a SOAP web service's Activate operation. It sends an application name, a data
' blob and a symmetric key, with the byte arrays carried as base64 XML elements. It gets back a
' byte array and a SigningResults code.
Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

<System.Web.Services.WebServiceBindingAttribute(Name:="ActivatorSoap", [Namespace]:="http://licenseserver.ralnorix.com/")> _
Public Class ActivationCaller
	Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licenseserver.ralnorix.com/Activate", RequestNamespace:="http://licenseserver.ralnorix.com/", ResponseNamespace:="http://licenseserver.ralnorix.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function Activate(ByVal AppName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal datastream() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal symmetrickey() As Byte, ByRef ActivationResult As SigningResults) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
        ' Invoke returns the response's return value first, then the ByRef parameters in
        ' declaration order. So index 0 is the byte array and index 1 is the result code.
        ' ActivationResult's current value is also sent as input.
        Dim results As Object() = Me.Invoke("Activate", New Object() {AppName, datastream, symmetrickey, ActivationResult})
        ActivationResult = CType(results(1), SigningResults)
        Return CType(results(0), Byte())
    End Function

End Class

''' <summary>
''' XmlSerializer writes these enum members by name, so renaming one changes what is exchanged with
''' the server. The numbers matter only inside this code.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://licenseserver.ralnorix.com/")> _
Public Enum SigningResults
    Success = 0
    DemoExpired = 1
    InvalidCode = 2
    CodeReuseWarning = 3
    CodeReuseBlock = 4
    CertInvalid = 5
    ServerError = 6
    AlreadySigned = 7
    NoSuchApplication = 8
    DemoInstallOnRegisteredSystem = 9
    NoLicenseServer = 10
End Enum
