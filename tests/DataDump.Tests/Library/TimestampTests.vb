''' <summary>
''' Timestamp classification and conversion.
''' </summary>
Public Class TimestampTests
    <Fact>
    Public Sub TimestampUtils_IdentifiesAlgorithmByMagnitude()
        Assert.Equal(Utils.TimestampAlgorithm.UnixSeconds, Utils.TimestampUtils.IdentifyAlgorithm(1600000000L))
        Assert.Equal(Utils.TimestampAlgorithm.ChromiumTimeMicroseconds, Utils.TimestampUtils.IdentifyAlgorithm(13000000000000000L))
        Assert.Equal(Utils.TimestampAlgorithm.WindowsFiletime, Utils.TimestampUtils.IdentifyAlgorithm(132000000000000000L))
        Assert.Equal(Utils.TimestampAlgorithm.Unknown, Utils.TimestampUtils.IdentifyAlgorithm(5000000000L))
        Assert.Equal(Utils.TimestampAlgorithm.UnixMilliseconds, Utils.TimestampUtils.IdentifyAlgorithm(New Decimal?(1600000000000D)))
        Assert.Equal(Utils.TimestampAlgorithm.Unknown, Utils.TimestampUtils.IdentifyAlgorithm(New Decimal?()))
        Assert.Equal(Utils.TimestampResolution.Milliseconds, Utils.TimestampUtils.GetUnixResolution(1600000000000L))
        Assert.Equal(Utils.TimestampResolution.Filetime, Utils.TimestampUtils.GetTickResolution(132000000000000000L))
    End Sub

    <Fact>
    Public Sub DateConverter_ConvertsFiletimeUnixAndDosTimestamps()
        Dim d As New Date(2021, 6, 30, 23, 59, 58, 123)
        Assert.Equal(d, Utils.DateConverter.FromFiletime(Utils.DateConverter.ToFiletime(d)))
        Assert.Equal(New Date(2020, 9, 13, 12, 26, 40), Utils.DateConverter.FromUnixSeconds(1600000000L))
        ' A low part with its top bit set counts as unsigned.
        Assert.Equal(New Date(2024, 1, 1, 14, 0, 22), Utils.DateConverter.FromFiletime(-597401856, 31079610))
        ' The bytes of each 16-bit half are swapped before the DOS date and time are read.
        Assert.Equal(New Date(2017, 3, 14, 10, 30, 20), Utils.DateConverter.FromWinDosBE(&HCA536E4AUI))
    End Sub

    <Fact>
    Public Sub DateConverter_MapsEmptyAndOutOfRangeValues()
        Assert.Equal(Date.MinValue, Utils.DateConverter.FromFiletime(0L))
        Assert.Equal(Utils.DateConverter.DateMaximum, Utils.DateConverter.FromFiletime(Long.MaxValue))
        Assert.Equal(Date.MinValue, Utils.DateConverter.FromUnixSeconds(0L))
        Assert.Equal(Utils.DateConverter.DateMaximum, Utils.DateConverter.FromUnixSeconds(253402300800L))
    End Sub
End Class
