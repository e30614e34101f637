' Wraps Microsoft.Win32 registry access in helpers that write, read and delete named values and
' list a key's subkeys and value names. Each public routine maps the RegistryHive argument to the
' matching root key, opens the subkey path, does one operation and closes both keys. Exceptions
' are caught rather than rethrown, and are shown in a critical message box when ErrShow is True,
' so callers get Nothing or a default instead. SaveRegistry alone creates a missing key path
' through CreateReg and then calls itself again to write the value.
Imports Microsoft.Win32

Public Module RegKey
    Public Sub SaveRegistry(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String, ByVal NewValue As Object, Optional ByRef ErrShow As Boolean = True)
        Dim strErr
        Dim regKeyHive As RegistryKey
        Dim regKeyRoot As RegistryKey

        ' A Nothing value is stored as an empty string, since SetValue needs a non-null object.
        If NewValue Is Nothing Then NewValue = ""

        ' Each RegistryHive member maps to the shared root key of the same name; a value outside
        ' these cases leaves regKeyHive as Nothing.
        Select Case Hive
            Case RegistryHive.ClassesRoot
                regKeyHive = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                regKeyHive = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                regKeyHive = Registry.CurrentUser
            Case RegistryHive.DynData
                regKeyHive = Registry.DynData
            Case RegistryHive.LocalMachine
                regKeyHive = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                regKeyHive = Registry.PerformanceData
            Case RegistryHive.Users
                regKeyHive = Registry.Users
        End Select

        Try
            If Not regKeyHive Is Nothing Then
                ' Opened writable so SetValue may change it; a missing path returns Nothing rather
                ' than throwing, which sends control to the create-and-retry step in Finally.
                regKeyRoot = regKeyHive.OpenSubKey(Key, True)
                If Not regKeyRoot Is Nothing Then
                    regKeyRoot.SetValue(ValueName, NewValue)
                    ' Exit Try still runs Finally, but regKeyRoot is set by now, so no retry
                    ' happens.
                    Exit Try
                End If
            Else
                regKeyHive.CreateSubKey(Key)
            End If
        Catch ex As Exception
            ' A recorded message blocks the retry in Finally, so a failed write is reported and
            ' not attempted again.
            strErr = ex.Message
            If ErrShow = True Then
                MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error!")
            End If
        Finally
            ' strErr is untyped and starts as Nothing, which Visual Basic treats as equal to an
            ' empty string, so this holds when no exception occurred and the key was not found.
            ' Example: saving under "Software\App\Opts" when only "Software" exists creates
            ' "Software\App" and "Software\App\Opts", and the second call then finds the key and
            ' writes the value.
            If strErr = "" And regKeyRoot Is Nothing Then
                Try
                    CreateReg(regKeyHive, Key)
                    SaveRegistry(Hive, Key, ValueName, NewValue, ErrShow)
                Catch ex As Exception
                    If ErrShow = True Then
                        MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error!")
                    End If
                End Try
            End If
        End Try

        If Not regKeyRoot Is Nothing Then regKeyRoot.Close()
        If Not regKeyHive Is Nothing Then regKeyHive.Close()
    End Sub
    ''' <summary>
    ''' Reads one value as a string, falling back to DefaultValue when the key or value is missing
    ''' or the stored value is empty; after a caught exception it returns whatever regValue holds,
    ''' usually Nothing.
    ''' </summary>
    Public Function GetRegistry(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String, ByVal DefaultValue As String, Optional ByRef ErrShow As Boolean = True) As String
        Dim strErr As String
        Dim regKeyHive As RegistryKey
        Dim regKeyRoot As RegistryKey
        Dim regValue As String

        Select Case Hive
            Case RegistryHive.ClassesRoot
                regKeyHive = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                regKeyHive = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                regKeyHive = Registry.CurrentUser
            Case RegistryHive.DynData
                regKeyHive = Registry.DynData
            Case RegistryHive.LocalMachine
                regKeyHive = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                regKeyHive = Registry.PerformanceData
            Case RegistryHive.Users
                regKeyHive = Registry.Users
        End Select

        Try
            ' Opened read-only; if regKeyHive is Nothing this throws and is handled by the Catch
            ' below.
            regKeyRoot = regKeyHive.OpenSubKey(Key)
            ' GetValue returns an Object that is converted to String on assignment; a missing
            ' value yields Nothing.
            If Not regKeyRoot Is Nothing Then regValue = regKeyRoot.GetValue(ValueName)
        Catch ex As Exception
            If ErrShow = True Then
                MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error!")
            End If
            strErr = ex.Message
        Finally
            ' Nothing and "" compare equal here, so missing and empty values both take
            ' DefaultValue, but only when no error message was recorded.
            If strErr = "" And regValue = "" Then regValue = DefaultValue
        End Try
        If Not regKeyRoot Is Nothing Then regKeyRoot.Close()
        If Not regKeyHive Is Nothing Then regKeyHive.Close()
        Return regValue
    End Function
    ''' <summary>
    ''' Removes a single named value from Key; the key itself and its subkeys stay.
    ''' </summary>
    Public Sub DeleteKey(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrShow As Boolean = True)
        Dim regKeyHive As RegistryKey
        Dim regKeyRoot As RegistryKey
        Select Case Hive
            Case RegistryHive.ClassesRoot
                regKeyHive = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                regKeyHive = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                regKeyHive = Registry.CurrentUser
            Case RegistryHive.DynData
                regKeyHive = Registry.DynData
            Case RegistryHive.LocalMachine
                regKeyHive = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                regKeyHive = Registry.PerformanceData
            Case RegistryHive.Users
                regKeyHive = Registry.Users
        End Select
        Try
            regKeyRoot = regKeyHive.OpenSubKey(Key, True)
            ' Passing True makes DeleteValue throw when the value is absent, so a missing value is
            ' reported when ErrShow is True, while a missing key is passed over silently.
            If Not regKeyRoot Is Nothing Then regKeyRoot.DeleteValue(ValueName, True)
        Catch ex As Exception
            If ErrShow = True Then
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Error!")
            End If
        Finally
            If Not regKeyRoot Is Nothing Then regKeyRoot.Close()
            If Not regKeyHive Is Nothing Then regKeyHive.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Builds a key path under objParent one level at a time, then closes objParent itself.
    ''' </summary>
    Private Sub CreateReg(ByVal objParent As RegistryKey, ByVal sKey As String)
        ' A leading backslash is dropped so the first prefix found by the loop is not empty.
        If Left(sKey, 1) = "\" Then sKey = Right(sKey, Len(sKey) - 1)
        Dim i As Integer
        Dim strTemp As String
        Dim sKeyParent As String
        Dim regSubKey As RegistryKey
        For i = 0 To Len(sKey)
            ' Left then Right picks the i-th character, counting from 1; at i = 0 the result is
            ' empty and never matches.
            strTemp = Right(Left(sKey, i), 1)
            If strTemp = "\" Then
                ' Example: for "A\B\C" the backslashes at i = 2 and i = 4 give the prefixes "A"
                ' and "A\B", each opened or created in turn.
                sKeyParent = Left(sKey, i - 1)
                regSubKey = objParent.OpenSubKey(sKeyParent)
                If regSubKey Is Nothing Then regSubKey = objParent.CreateSubKey(sKeyParent)
                If Not regSubKey Is Nothing Then regSubKey.Close()
            End If
        Next
        ' The full path is handled after the loop because it has no trailing backslash to trigger
        ' the loop's step.
        regSubKey = objParent.OpenSubKey(sKey)
        If regSubKey Is Nothing Then regSubKey = objParent.CreateSubKey(sKey)
        If Not regSubKey Is Nothing Then regSubKey.Close()
        If Not objParent Is Nothing Then objParent.Close()
    End Sub
    ''' <summary>
    ''' Returns the names of Key's direct subkeys, or Nothing when the key does not exist or opening
    ''' it fails.
    ''' </summary>
    Public Function GetSubKeys(ByVal Hive As RegistryHive, ByVal Key As String, Optional ByRef ErrShow As Boolean = True) As String()
        Dim regKeyHive As RegistryKey
        Dim regKeyRoot As RegistryKey

        Select Case Hive
            Case RegistryHive.ClassesRoot
                regKeyHive = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                regKeyHive = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                regKeyHive = Registry.CurrentUser
            Case RegistryHive.DynData
                regKeyHive = Registry.DynData
            Case RegistryHive.LocalMachine
                regKeyHive = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                regKeyHive = Registry.PerformanceData
            Case RegistryHive.Users
                regKeyHive = Registry.Users
        End Select
        Dim SubKeys As String()

        Try
            regKeyRoot = regKeyHive.OpenSubKey(Key)
            ' SubKeys stays Nothing unless the key opened.
            If Not regKeyRoot Is Nothing Then SubKeys = regKeyRoot.GetSubKeyNames()
        Catch ex As Exception
            If ErrShow = True Then
                MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error!")
            End If
        End Try
        If Not regKeyRoot Is Nothing Then regKeyRoot.Close()
        If Not regKeyHive Is Nothing Then regKeyHive.Close()
        Return SubKeys
    End Function
    ''' <summary>
    ''' Returns the names of the values stored directly in Key, or Nothing when the key is missing
    ''' or an error is caught.
    ''' </summary>
    Public Function GetValues(ByVal Hive As RegistryHive, ByVal Key As String, Optional ByRef ErrShow As Boolean = True) As String()
        Dim regKeyHive As RegistryKey
        Dim regKeyRoot As RegistryKey

        Select Case Hive
            Case RegistryHive.ClassesRoot
                regKeyHive = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                regKeyHive = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                regKeyHive = Registry.CurrentUser
            Case RegistryHive.DynData
                regKeyHive = Registry.DynData
            Case RegistryHive.LocalMachine
                regKeyHive = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                regKeyHive = Registry.PerformanceData
            Case RegistryHive.Users
                regKeyHive = Registry.Users
        End Select
        Dim Values As String()

        Try
            regKeyRoot = regKeyHive.OpenSubKey(Key)
            ' A key that exists but holds no values gives an empty array, not Nothing.
            If Not regKeyRoot Is Nothing Then Values = regKeyRoot.GetValueNames()
        Catch ex As Exception
            If ErrShow = True Then
                MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error!")
            End If
        End Try
        If Not regKeyRoot Is Nothing Then regKeyRoot.Close()
        If Not regKeyHive Is Nothing Then regKeyHive.Close()
        Return Values
    End Function
End Module
