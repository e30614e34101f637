Option Explicit On

Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization
Imports System.IO
Imports System.Security

Imports System.Security.Cryptography
Imports System.Security.Permissions

''' <summary>
''' Turns a date into an encrypted base64 token and back. Decoding needs the same password that was
''' used to encode.
''' </summary>
Friend Class DateTokenCodec

    '' do an in-memory binary serialize and then convert to a base64 string
    Friend Shared Function EncodeBinaryDate( _
    ByVal InDate As Date, ByVal password As String) As String

        Dim bf As New BinaryFormatter ' create a formatter object
        Dim ms As New MemoryStream ' and a memory stream

        Dim bytestream() As Byte
        ' Asserts only the serialization formatter permission, so serializing works even when
        ' callers lack that permission.
        Dim ps As New PermissionSet(System.Security.Permissions.PermissionState.None)
        ps.AddPermission(New SecurityPermission(SecurityPermissionFlag.SerializationFormatter))
        ps.Assert()

        ' With simple assembly naming, reading the token back does not require the exact assembly
        ' version.
        bf.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
        bf.Serialize(ms, InDate)
        ms.Flush()

        ' The encryption key is derived from the password, so any password change makes existing
        ' tokens unreadable.
        bytestream = CryptoHelper.EncryptBytes(ms.ToArray(), CryptoHelper.MD5StringToBin(password))
        ms.Close()
        Return Convert.ToBase64String(bytestream)


    End Function

    '' do an in-memory ml serialize and then convert to a base64 string
    Friend Shared Function EncodeXmlDate( _
    ByVal InDate As Date, ByVal password As String) As String

        Dim xm As New XmlSerializer(GetType(DateTime)) ' create a formatter object
        Dim ms As New MemoryStream ' and a memory stream
        Dim bytestream() As Byte

        Dim ps As New PermissionSet(System.Security.Permissions.PermissionState.None)
        ps.AddPermission(New SecurityPermission(SecurityPermissionFlag.SerializationFormatter))
        ps.Assert()

        xm.Serialize(ms, InDate)
        ms.Flush()

        bytestream = CryptoHelper.EncryptBytes(ms.ToArray(), CryptoHelper.MD5StringToBin(password))
        ms.Close()
        Return Convert.ToBase64String(bytestream)


    End Function

    ''' <summary>
    ''' Tries XML first, then binary with simple naming, then binary with full naming. Invalid
    ''' base64 text, a wrong password or all readers failing raise an exception.
    ''' </summary>
    Friend Shared Function DecodeDate( _
    ByVal objString As String, ByVal password As String) As Date

        Dim bytestream() As Byte
        '' convert from base64 to a binary array
        bytestream = CryptoHelper.DecryptBytes(Convert.FromBase64String(objString), CryptoHelper.MD5StringToBin(password))
        '' convert binary array to a memory stream
        Dim ms As New MemoryStream(bytestream)

        '' Here's the hard part- we serialized to version 1.0 of the framework
        '' using serialized binary formats, which aren't so nice (and have
        '' caused problems since). 1.1 serializes to XML. So to be compatible
        '' with 1.0 we have to check the version format used and read one way
        '' or another

        Dim xm As New XmlSerializer(GetType(DateTime)) ' create a formatter object
        Try

            ' Tokens from EncodeXmlDate are read here. Any failure falls through to the binary
            ' readers.
            Dim objdate As Date = CType(xm.Deserialize(ms), Date)
            ms.Close()
            Return objdate
        Catch ex As Exception
            '' ok, might've been 1.0
        End Try
        ' Ok, now we want to read as XML and we can't
        Dim bf As New BinaryFormatter ' create a formatter object
        ' The binder rejects every type except DateTime, so a token cannot yield any other object.
        bf.Binder = New DateOnlyBinder
        Try
            bf.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
            ' The failed XML read has moved the stream position, so the stream must be rewound
            ' first.
            ms.Seek(0, SeekOrigin.Begin)
            Dim objdate As Date = CType(bf.Deserialize(ms), Date)
            ms.Close()
            Return objdate

        Catch ex As Exception
            ' So there might've been a partial name, that was improperly stored...
            bf.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Full
            ' This last attempt is not wrapped, so its exception reaches the caller.
            ms.Seek(0, SeekOrigin.Begin)
            Dim objdate As Date = CType(bf.Deserialize(ms), Date)
            ms.Close()
            Return objdate
        End Try

    End Function

    ' only a serialized date may be read back
    Private Class DateOnlyBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Only the type name is compared and assemblyName is ignored, so both naming styles
        ''' resolve.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(DateTime).FullName Then
                Return GetType(DateTime)
            End If
            Throw New SerializationException("Unexpected type in date token")
        End Function
    End Class

End Class
