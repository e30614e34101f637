' A license provider for components that implement IDlsLicensedComponent. At runtime it first
' reuses the context's saved key if the component verifies it. Otherwise it asks the component for
' a key under a shared lock and saves any non-empty key back into the context. Failure returns
' Nothing, or throws LicenseException when allowExceptions is set.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary

Public Class DlsProvider
    Inherits LicenseProvider

    Private m_acd As IDlsLicensedComponent
    Friend Shared CurrentLicenseContext As LicenseContext
    Friend Shared LicenseLock As New System.Text.StringBuilder

    Public Overrides Function GetLicense(ByVal context As System.ComponentModel.LicenseContext, ByVal mytype As System.Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As System.ComponentModel.License

        Dim stLic As String

        If context Is Nothing OrElse Not TypeOf (instance) Is IDlsLicensedComponent Then
            If allowExceptions Then
                Throw New LicenseException(mytype)
            End If
            Return Nothing
        End If

        m_acd = DirectCast(instance, IDlsLicensedComponent)

        If context.UsageMode = LicenseUsageMode.Runtime Then
            stLic = context.GetSavedLicenseKey(mytype, Nothing)

            ' An empty or rejected saved key does not fail here; it falls through to requesting a
            ' new key.
            If stLic = "" OrElse Not m_acd.VerifyLicenseKey(stLic) Then
            Else
                Return New DlsLicense(stLic)
            End If
        End If

        ' calling code in the application domain is the Designer- using
        ' the utility server should be by a serialized call
        SyncLock LicenseLock
            ' The shared field lets the component read the active context inside GetLicenseKey.
            ' The lock stops concurrent calls from overwriting it, and the field is reset once the
            ' call returns.
            CurrentLicenseContext = context
            stLic = m_acd.GetLicenseKey(context.UsageMode)
            CurrentLicenseContext = Nothing
        End SyncLock
        If Not (stLic = "") Then
            context.SetSavedLicenseKey(mytype, stLic)
            Return New DlsLicense(stLic)
        End If

        If allowExceptions Then
            Throw New LicenseException(mytype)
        End If
        Return Nothing

    End Function

End Class
