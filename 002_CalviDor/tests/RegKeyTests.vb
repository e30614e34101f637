Imports Microsoft.Win32
Imports Xunit

' Each test works under a key of its own in HKEY_CURRENT_USER\Software, removed afterwards.
' Mono lowercases key names, so sub-key names are compared without case.
Public Class RegKeyTests
    Implements IDisposable

    Private ReadOnly TestKey As String = "Software\CalviDorTests" & Guid.NewGuid().ToString("N")

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(TestKey, False)
    End Sub

    <Fact>
    Public Sub SaveRegistryCreatesTheMissingPathThenGetRegistryReadsIt()
        Dim nested As String = TestKey & "\Outer\Inner"
        SaveRegistry(RegistryHive.CurrentUser, nested, "Colour", "blue", False)
        Assert.Equal("blue", GetRegistry(RegistryHive.CurrentUser, nested, "Colour", "none", False))
        ' Under Mono a key whose name is longer than a file name may be cannot be created; with
        ' ErrShow False that failure stays silent and nothing is saved.
        Dim uncreatable As String = TestKey & "\" & New String("ä"c, 200)
        SaveRegistry(RegistryHive.CurrentUser, uncreatable, "Colour", "blue", False)
        Assert.Equal("none", GetRegistry(RegistryHive.CurrentUser, uncreatable, "Colour", "none", False))
    End Sub

    <Fact>
    Public Sub GetRegistryGivesTheDefaultForMissingOrEmptyValues()
        SaveRegistry(RegistryHive.CurrentUser, TestKey, "Empty", Nothing, False)
        Assert.Equal({"Empty"}, GetValues(RegistryHive.CurrentUser, TestKey, False))
        Assert.Equal("fallback", GetRegistry(RegistryHive.CurrentUser, TestKey, "Empty", "fallback", False))
        Assert.Equal("fallback", GetRegistry(RegistryHive.CurrentUser, TestKey, "Absent", "fallback", False))
        Assert.Equal("fallback", GetRegistry(RegistryHive.CurrentUser, TestKey & "\Missing", "Absent", "fallback", False))
    End Sub

    <Fact>
    Public Sub DeleteKeyRemovesOneValueAndAMissingOneFailsSilently()
        SaveRegistry(RegistryHive.CurrentUser, TestKey, "Gone", "1", False)
        SaveRegistry(RegistryHive.CurrentUser, TestKey, "Kept", "2", False)
        DeleteKey(RegistryHive.CurrentUser, TestKey, "Gone", False)
        Assert.Equal({"Kept"}, GetValues(RegistryHive.CurrentUser, TestKey, False))
        ' With ErrShow False the error of a missing value shows no message box.
        DeleteKey(RegistryHive.CurrentUser, TestKey, "Gone", False)
        Assert.Equal("2", GetRegistry(RegistryHive.CurrentUser, TestKey, "Kept", "", False))
    End Sub

    <Fact>
    Public Sub GetSubKeysAndGetValuesListNamesOrNothingForAMissingKey()
        SaveRegistry(RegistryHive.CurrentUser, TestKey & "\Child", "Inside", "x", False)
        SaveRegistry(RegistryHive.CurrentUser, TestKey, "Top", "y", False)
        Assert.Equal({"child"}, GetSubKeys(RegistryHive.CurrentUser, TestKey, False).Select(Function(name) name.ToLowerInvariant()))
        Assert.Equal({"Top"}, GetValues(RegistryHive.CurrentUser, TestKey, False))
        Assert.Null(GetSubKeys(RegistryHive.CurrentUser, TestKey & "\Missing", False))
        Assert.Null(GetValues(RegistryHive.CurrentUser, TestKey & "\Missing", False))
    End Sub

End Class
