Imports System.ComponentModel
Imports System.Security.Cryptography

''' <summary>
''' Licenses a component through DlsProvider, with its key from the activation service at the URL
''' given as the only argument.
''' </summary>
Module Program

    Private ServiceUrl As String

    <LicenseProvider(GetType(DlsProvider))>
    Public Class ActivatedComponent
        Implements IDlsLicensedComponent

        ' Only a key that activation granted in this run is accepted.
        Private Shared GrantedKey As String = ""

        Public Function GetLicenseKey(ByVal usage As LicenseUsageMode) As String Implements IDlsLicensedComponent.GetLicenseKey
            Dim caller As New ActivationCaller
            caller.Url = ServiceUrl
            Dim result As SigningResults
            Dim signed As Byte() = caller.Activate("ActivationExample", Text.Encoding.UTF8.GetBytes(Environment.MachineName), Aes.Create().Key, result)
            Console.WriteLine("Activation result: " & result.ToString())
            If result = SigningResults.Success Then GrantedKey = Convert.ToBase64String(signed)
            Return GrantedKey
        End Function

        Public Function VerifyLicenseKey(ByVal RuntimeKey As String) As Boolean Implements IDlsLicensedComponent.VerifyLicenseKey
            Return GrantedKey <> "" AndAlso RuntimeKey = GrantedKey
        End Function
    End Class

    Sub Main(ByVal args As String())
        ServiceUrl = args(0)
        Try
            Dim license As License = LicenseManager.Validate(GetType(ActivatedComponent), New ActivatedComponent)
            Console.WriteLine("License granted: " & license.LicenseKey)
        Catch ex As LicenseException
            Console.WriteLine("No license granted: " & ex.Message)
        End Try
    End Sub

End Module
