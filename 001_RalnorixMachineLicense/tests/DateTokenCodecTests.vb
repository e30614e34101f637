Imports Xunit

Public Class DateTokenCodecTests

    ''' <summary>
    ''' Whole-second moment; the exact Assert.Equal requires both XML and binary tokens to
    ''' round-trip it without loss.
    ''' </summary>
    Private ReadOnly Moment As New Date(2026, 12, 16, 10, 30, 15)

    <Fact>
    Public Sub XmlAndBinaryTokensDecodeWithTheSamePassword()
        Assert.Equal(Moment, DateTokenCodec.DecodeDate(DateTokenCodec.EncodeXmlDate(Moment, "secret"), "secret"))
        Assert.Equal(Moment, DateTokenCodec.DecodeDate(DateTokenCodec.EncodeBinaryDate(Moment, "secret"), "secret"))
    End Sub

    <Fact>
    Public Sub WrongPasswordOrBrokenTokenRaises()
        Dim token As String = DateTokenCodec.EncodeXmlDate(Moment, "secret")
        ' ThrowsAny because a wrong key can fail on padding or while reading, so the exception
        ' type varies; a malformed string gives FormatException.
        Assert.ThrowsAny(Of Exception)(Function() DateTokenCodec.DecodeDate(token, "other"))
        Assert.Throws(Of FormatException)(Function() DateTokenCodec.DecodeDate("not a token!", "secret"))
    End Sub

End Class
