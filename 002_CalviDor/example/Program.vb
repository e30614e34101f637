Imports Microsoft.Win32

''' <summary>
''' Saves a value under HKEY_CURRENT_USER, reads it back, lists the key and its parent, then
''' deletes the value. Arguments: key path, value name, value.
''' </summary>
Module Program

    Sub Main(ByVal args As String())
        Dim key As String = args(0)
        Dim name As String = args(1)
        Dim parent As String = key.Substring(0, Math.Max(key.LastIndexOf("\"c), 0))

        SaveRegistry(RegistryHive.CurrentUser, key, name, args(2))
        Console.WriteLine("Read back: " & GetRegistry(RegistryHive.CurrentUser, key, name, "(default)"))
        Console.WriteLine("Sub-keys of " & parent & ": " & String.Join(", ", GetSubKeys(RegistryHive.CurrentUser, parent)))
        Console.WriteLine("Values of " & key & ": " & String.Join(", ", GetValues(RegistryHive.CurrentUser, key)))
        DeleteKey(RegistryHive.CurrentUser, key, name)
        Console.WriteLine("After DeleteKey: " & GetRegistry(RegistryHive.CurrentUser, key, name, "(default)"))
    End Sub

End Module
