Imports System.Net
Imports System.Net.Sockets

Namespace Extensions

   <HideModuleName()>
   Public Module DateTimeExtension

      ''' <summary>
      ''' Use to return the local datetime (current time). Need an NIST server to query.
      ''' NIST list: http://www.nist.gov/pml/div688/grp40/remote.cfm
      ''' </summary>
      ''' <param name="value">This datetime to set the value in from the network query</param>
      ''' <param name="ntpHost">DateTime server host to query. NIST DNS: time.nist.gov (IP:129.6.15.28)</param>
      ''' <returns>DateTime of UtcNow</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function GetNetworkTime(value As DateTime, ntpHost As String) As DateTime

         ' An empty host gives MinValue, the same value as any failure. Callers can test it with
         ' IsEmpty.
         If String.IsNullOrEmpty(ntpHost) Then
            Return DateTime.MinValue
         End If

         Dim result As DateTime = DateTime.MinValue
         ' An NTP packet is 48 bytes. The first byte, 27, sets leap indicator 0, version 3 and
         ' client mode 3.
         Dim networkDateTimeData(47) As Byte

         ' Set the first byte of the datetime data (version, protocol etc).
         networkDateTimeData(0) = 27

         ' Any DNS, socket or parse error is caught and gives MinValue.
         Try

            ' Compute a connection to the host address
            Dim hostIP As IPAddress() = Dns.GetHostEntry(ntpHost).AddressList
            ' Port 123 is NTP. Only the first resolved address is tried, IPv4 or IPv6.
            Dim ep As New IPEndPoint(hostIP(0), 123)
            Using socketClient As New Socket(ep.AddressFamily, SocketType.Dgram, ProtocolType.Udp)
               ' Connect to host
               socketClient.Connect(ep)
               ' Without a reply, Receive gives up after 3000 ms and MinValue is returned.
               socketClient.ReceiveTimeout = 3000
               ' Send network datetime data
               ' Request is always 48 bytes long (could be bigger if using encryption)
               socketClient.Send(networkDateTimeData)
               ' Receive and overwrite the same data array
               socketClient.Receive(networkDateTimeData)
               socketClient.Close()
            End Using

            If networkDateTimeData.IsNullOrEmpty Then
               Return result
            End If

            ' Offset 40 bytes is the start of the transmit timestamp
            Dim secsSince1900 As UInt32 = BitConverter.SwapEndian(System.BitConverter.ToUInt32(networkDateTimeData, 40)) ' offset contained in byte 40
            ' NTP counts seconds from 1900-01-01, stored big-endian at bytes 40 to 43. Bytes 44 to
            ' 47 hold the fraction and are not read, so the result has whole seconds only.
            result = DateConverter.FromNetworkTime(secsSince1900)

         Catch
            Return result
         End Try

         Return result

      End Function

      ''' <summary>
      ''' DateTime to Unix long
      ''' </summary>
      ''' <param name="value"></param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function ToUnix(value As DateTime) As Long

         ' DateTime subtraction ignores Kind, so value should be UTC for a true Unix time. Dates
         ' before 1970 give negative numbers.
         Dim epoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
         Dim unixTime As Long = 0

         Try
            Dim span As TimeSpan = (value - epoch)
            ' CLng rounds half to even instead of truncating, so 2.5 s gives 2 and 3.5 s gives 4.
            unixTime = CLng(span.TotalSeconds)
         Catch
            Return unixTime
         End Try

         Return unixTime

      End Function

      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function ToUnixMicroseconds(value As DateTime) As Long

         Dim epoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
         ' A tick is 100 ns, so \ 10 gives microseconds, truncated toward zero. 15 ticks gives 1.
         Return (value - epoch).Ticks \ 10

      End Function

      ''' <summary>
      ''' Determine if DateTime value is 'empty = MinValue'
      ''' </summary>
      ''' <param name="value"></param>
      ''' <returns>Boolean True if is empty, otherwise false</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IsEmpty(value As DateTime) As Boolean

         ' Only the exact MinValue counts as empty.
         Return value = DateTime.MinValue

      End Function

      ''' <summary>
      ''' Determine if a dt is between min and max
      ''' </summary>
      ''' <param name="dt">Date to check</param>
      ''' <param name="rangeMin">Minimum to check against</param>
      ''' <param name="rangeMax">Maximum to check against</param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function InRange(dt As DateTime, rangeMin As DateTime, rangeMax As DateTime) As Boolean

         ' Both ends are inclusive. Ticks ignore Kind, and a rangeMin later than rangeMax always
         ' gives False.
         If dt.Ticks < rangeMin.Ticks OrElse
            dt.Ticks > rangeMax.Ticks Then
            Return False
         End If
         Return True

      End Function

   End Module


End Namespace
