Imports System.ComponentModel
Imports Xunit

''' <summary>
''' Each test installs its own KeyStoreContext as LicenseManager.CurrentContext in the constructor
''' and clears it in Dispose, so the saved key starts empty for every test.
''' </summary>
Public Class DlsProviderTests
    Implements IDisposable

    ' The caller's component: GetLicenseKey hands out IssuedKey, VerifyLicenseKey accepts only AcceptedKey.
    <LicenseProvider(GetType(DlsProvider))>
    Public Class KeyedComponent
        Implements IDlsLicensedComponent

        Public IssuedKey As String
        Public AcceptedKey As String
        ''' <summary>
        ''' Counts GetLicenseKey calls, letting tests see whether the provider asked the component
        ''' for a fresh key.
        ''' </summary>
        Public Asked As Integer

        Public Function GetLicenseKey(ByVal usage As LicenseUsageMode) As String Implements IDlsLicensedComponent.GetLicenseKey
            Asked += 1
            Return IssuedKey
        End Function

        Public Function VerifyLicenseKey(ByVal RuntimeKey As String) As Boolean Implements IDlsLicensedComponent.VerifyLicenseKey
            Return RuntimeKey = AcceptedKey
        End Function
    End Class

    ''' <summary>
    ''' Carries the provider attribute but doesn't implement IDlsLicensedComponent, so the provider
    ''' has no component to ask for a key.
    ''' </summary>
    <LicenseProvider(GetType(DlsProvider))>
    Public Class UnlicensableComponent
    End Class

    ''' <summary>
    ''' In-memory LicenseContext: one field holds the saved key for every type, and UsageMode can be
    ''' switched per test, defaulting to Runtime.
    ''' </summary>
    Private Class KeyStoreContext
        Inherits LicenseContext

        Public Mode As LicenseUsageMode = LicenseUsageMode.Runtime
        Public SavedKey As String

        Public Overrides ReadOnly Property UsageMode As LicenseUsageMode
            Get
                Return Mode
            End Get
        End Property

        Public Overrides Function GetSavedLicenseKey(ByVal type As Type, ByVal resourceAssembly As Reflection.Assembly) As String
            Return SavedKey
        End Function

        Public Overrides Sub SetSavedLicenseKey(ByVal type As Type, ByVal key As String)
            SavedKey = key
        End Sub
    End Class

    Private ReadOnly Context As New KeyStoreContext

    Public Sub New()
        LicenseManager.CurrentContext = Context
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LicenseManager.CurrentContext = Nothing
    End Sub

    <Fact>
    Public Sub KeyFromTheComponentIsLicensedAndSaved()
        ' In Designtime the key from GetLicenseKey is expected to become the license and be
        ' written back through SetSavedLicenseKey.
        Context.Mode = LicenseUsageMode.Designtime
        Dim component As New KeyedComponent With {.IssuedKey = "granted"}
        Dim license As License = LicenseManager.Validate(GetType(KeyedComponent), component)
        Assert.IsType(Of DlsLicense)(license)
        Assert.Equal("granted", license.LicenseKey)
        Assert.Equal("granted", Context.SavedKey)
    End Sub

    <Fact>
    Public Sub SavedRuntimeKeyIsUsedOnlyWhenVerified()
        ' At runtime the saved key is offered to VerifyLicenseKey first; once accepted,
        ' GetLicenseKey is not called and Asked stays 0.
        Context.SavedKey = "saved"
        Dim component As New KeyedComponent With {.IssuedKey = "fresh", .AcceptedKey = "saved"}
        Assert.Equal("saved", LicenseManager.Validate(GetType(KeyedComponent), component).LicenseKey)
        Assert.Equal(0, component.Asked)

        ' When verification rejects the saved key, the provider falls back to GetLicenseKey,
        ' returning "fresh" and raising Asked to 1.
        component.AcceptedKey = "something else"
        Assert.Equal("fresh", LicenseManager.Validate(GetType(KeyedComponent), component).LicenseKey)
        Assert.Equal(1, component.Asked)
    End Sub

    <Fact>
    Public Sub NoKeyOrNoLicensedComponentEndsInLicenseException()
        Dim granted As License = Nothing
        ' An empty issued key counts as no license: Validate throws, IsValid returns False, and
        ' nothing is saved.
        Dim keyless As New KeyedComponent With {.IssuedKey = ""}
        Assert.Throws(Of LicenseException)(Function() LicenseManager.Validate(GetType(KeyedComponent), keyless))
        Assert.False(LicenseManager.IsValid(GetType(KeyedComponent), keyless, granted))
        Assert.Null(Context.SavedKey)

        Dim stranger As New UnlicensableComponent
        Assert.Throws(Of LicenseException)(Function() LicenseManager.Validate(GetType(UnlicensableComponent), stranger))
        Assert.False(LicenseManager.IsValid(GetType(UnlicensableComponent), stranger, granted))
        ' granted remains Nothing because a failed IsValid hands out no license.
        Assert.Null(granted)
    End Sub

End Class
