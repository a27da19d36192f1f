''' <summary>
''' Timestamp classification and conversion.
''' </summary>
Public Class TimestampTests
    <Fact>
    Public Sub TimestampUtils_IdentifiesAlgorithmByMagnitude()
        Assert.Equal(Utils.TimestampAlgorithm.UnixSeconds, Utils.TimestampUtils.IdentifyAlgorithm(1600000000L))
        Assert.Equal(Utils.TimestampAlgorithm.ChromiumTimeMicroseconds, Utils.TimestampUtils.IdentifyAlgorithm(13000000000000000L))
        Assert.Equal(Utils.TimestampAlgorithm.WindowsFiletime, Utils.TimestampUtils.IdentifyAlgorithm(132000000000000000L))
        ' 5000000000 lies between the ranges assigned to the other kinds.
        Assert.Equal(Utils.TimestampAlgorithm.Unknown, Utils.TimestampUtils.IdentifyAlgorithm(5000000000L))
        Assert.Equal(Utils.TimestampAlgorithm.UnixMilliseconds, Utils.TimestampUtils.IdentifyAlgorithm(New Decimal?(1600000000000D)))
        ' An empty Decimal? is Unknown rather than an error.
        Assert.Equal(Utils.TimestampAlgorithm.Unknown, Utils.TimestampUtils.IdentifyAlgorithm(New Decimal?()))
        Assert.Equal(Utils.TimestampResolution.Milliseconds, Utils.TimestampUtils.GetUnixResolution(1600000000000L))
        Assert.Equal(Utils.TimestampResolution.Filetime, Utils.TimestampUtils.GetTickResolution(132000000000000000L))
    End Sub

    <Fact>
    Public Sub DateConverter_ConvertsFiletimeUnixAndDosTimestamps()
        Dim d As New Date(2021, 6, 30, 23, 59, 58, 123)
        ' The round trip keeps the 123 milliseconds.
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
        ' A high part of &H80000000 would be negative as a signed FILETIME; it maps to
        ' DateMaximum.
        Assert.Equal(Utils.DateConverter.DateMaximum, Utils.DateConverter.FromFiletime(0UI, &H80000000UI))
        Assert.Equal(Date.MinValue, Utils.DateConverter.FromUnixSeconds(0L))
        ' 253402300800 seconds after 1970 is the first second past 9999-12-31 23:59:59, out of
        ' Date's range.
        Assert.Equal(Utils.DateConverter.DateMaximum, Utils.DateConverter.FromUnixSeconds(253402300800L))
    End Sub

    <Fact>
    Public Sub GetNetworkTime_AsksAnIPv6HostAndGivesUpOnASilentOne()
        ' A loopback stand-in on the NTP port answers 2024-01-01, 3913056000 seconds after 1900.
        Using server As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetworkV6, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)
            server.Bind(New Net.IPEndPoint(Net.IPAddress.IPv6Loopback, 123))
            Dim reply = Task.Run(Sub()
                                     Dim packet(47) As Byte
                                     Dim client As Net.EndPoint = New Net.IPEndPoint(Net.IPAddress.IPv6Any, 0)
                                     server.ReceiveFrom(packet, client)
                                     ' The seconds go big-endian into bytes 40–43 of the 48-byte
                                     ' reply, the NTP transmit timestamp; Reverse assumes a
                                     ' little-endian host.
                                     System.BitConverter.GetBytes(3913056000UI).Reverse().ToArray().CopyTo(packet, 40)
                                     server.SendTo(packet, client)
                                 End Sub)
            Assert.Equal(New Date(2024, 1, 1), Date.Now.GetNetworkTime("::1"))
        End Using
        ' A host that never answers gives MinValue instead of a query that waits forever.
        Using silent As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)
            silent.Bind(New Net.IPEndPoint(Net.IPAddress.Loopback, 123))
            Dim query = Task.Run(Function() Date.Now.GetNetworkTime("127.0.0.1"))
            ' The socket is bound but never replies, so the query must return within 10 seconds.
            Assert.True(query.Wait(10000))
            Assert.Equal(Date.MinValue, query.Result)
        End Using
    End Sub
End Class
