' A minimal license that only carries the runtime key string it was built with. DlsProvider
' returns it for a verified or newly obtained key, and Dispose releases nothing.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary

Public Class DlsLicense
    Inherits License

    Private m_licensekey As String

    Public Sub New(ByVal RuntimeKey As String)
        m_licensekey = RuntimeKey
    End Sub


    Public Overrides ReadOnly Property LicenseKey() As String
        Get
            Return m_licensekey
        End Get
    End Property

    Public Overrides Sub Dispose()
    End Sub

End Class
