' DlsProvider calls this contract to obtain a license key and to check saved keys.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Public Interface IDlsLicensedComponent

    Function GetLicenseKey(ByVal usage As LicenseUsageMode) As String

    Function VerifyLicenseKey(ByVal RuntimeKey As String) As Boolean

End Interface
