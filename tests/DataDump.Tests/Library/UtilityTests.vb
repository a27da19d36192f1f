''' <summary>
''' Encoders, environment and helpers of the library that the program relies on.
''' </summary>
Public Class UtilityTests
    <Fact>
    Public Sub Ascii85_EncodesGroupsAndWrapsLines()
        ' With EnforceMarks off, the output is compared bare: each 4-byte group becomes five
        ' characters, and a group of four zero bytes becomes the single z.
        Dim codec As New Utils.Encoders.Ascii85() With {.EnforceMarks = False}
        Assert.Equal("9jqo^", codec.Encode(Encoding.ASCII.GetBytes("Man ")))
        Assert.Equal("z", codec.Encode(New Byte(3) {}))

        ' 200 bytes give 250 characters, written in lines of 75.
        Dim lines = codec.Encode(Encoding.ASCII.GetBytes(String.Concat(Enumerable.Repeat("The quick brown fox. ", 10)).Substring(0, 200))).Split(ControlChars.Lf)
        Assert.Equal({75, 75, 75, 25}, lines.Select(Function(l) l.Length))
    End Sub

    <Fact>
    Public Sub Ciphers_MatchKnownVectorAndRoundTrip()
        Using rc4 As New Utils.Cryptography.RC4Managed(Encoding.ASCII.GetBytes("Key"))
            ' Utils.BitConverter writes the RC4 output as uppercase hex with no separators, which
            ' is the form compared here.
            Assert.Equal("BBF316E8D940AF0AD3", Utils.BitConverter.ToString(rc4.Encrypt(Encoding.ASCII.GetBytes("Plaintext"))))
        End Using
        Dim plain = Encoding.ASCII.GetBytes("sector 0 of the image")
        Using aes As New Utils.Cryptography.AesManaged(New Byte(31) {}, New Byte(15) {})
            Dim cipher = aes.Encrypt(plain)
            ' The 21-byte plaintext is padded up to two 16-byte AES blocks, which gives 32 bytes.
            Assert.Equal(32, cipher.Length)
            Assert.Equal(plain, aes.Decrypt(cipher))
        End Using
        ' The padding is cut off: the plaintext comes back at its own length.
        Dim key = Enumerable.Range(1, 24).Select(Function(i) CByte(i)).ToArray()
        Dim iv = Enumerable.Range(1, 8).Select(Function(i) CByte(i)).ToArray()
        ' The framework's TripleDES encrypts and the library class decrypts, with the same 24-byte
        ' key and 8-byte IV, so both sides must agree on mode and padding.
        Using des As New Security.Cryptography.TripleDESCryptoServiceProvider With {.Key = key, .IV = iv},
              tripleDes As New Utils.Cryptography.TripleDESCrypto(key, iv)
            Assert.Equal(plain, tripleDes.DecryptBytes(des.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)))
        End Using
    End Sub

    <Fact>
    Public Sub EnvironmentHelper_JoinsOperatingSystemInfo()
        Dim fields = Utils.EnvironmentHelper.GetOperatingSystemInfo().Split(";"c)
        ' The info is five fields joined by semicolons, the last being the default code page
        ' number.
        Assert.Equal(5, fields.Length)
        Assert.Equal(Encoding.Default.CodePage.ToString(), fields(4))
    End Sub

    <Fact>
    Public Sub BitConverter_WritesHashBytesAsHex()
        Assert.Equal("1FA00B", Utils.BitConverter.ToString(New Byte() {&H1F, &HA0, &HB}))
        Assert.Equal(String.Empty, Utils.BitConverter.ToString(Nothing))
        ' SwapEndian reverses the eight bytes of the value, so F1 moves from the top byte to the
        ' bottom.
        Assert.Equal(&HF8F7F6F5F4F3F2F1UL, Utils.BitConverter.SwapEndian(&HF1F2F3F4F5F6F7F8UL))
        ' Data center 11 (bits 17 to 21), worker 26 (bits 12 to 16), sequence 5.
        Dim id As New Utils.Decoders.Twitter.Snowflake((1000L << 22) Or (11L << 17) Or (26L << 12) Or 5L)
        Assert.Equal({11, 26, 5}, {id.DataCenterId, id.WorkerId, id.SequenceNumber})
    End Sub

    <Fact>
    Public Sub StringExtension_FormatsSizesAndCutsOneNewline()
        ' 1500000 / 1024 / 1024 ≈ 1.4305 shows as 1.43 with two decimals, and 65536 / 1024 = 64
        ' shows as 64.0000 with four. Both results end in a space.
        Assert.Equal("1.43 ", 1500000L.ToFormattedString(2))
        Assert.Equal("64.0000 ", 65536L.ToFormattedString(4))
        Assert.Equal("ab", ("ab" & Environment.NewLine).RemoveTrailingNewline())
    End Sub

    <Fact>
    Public Sub UTF16Validator_KeepsThePrefixBeforeAnOddTrailingByte()
        ' A and B are UTF-16 little-endian, followed by a fifth byte with no partner: the
        ' four-byte prefix decodes, and the odd byte sets DecoderException.
        Dim check As New Utils.UTF16Validator(New Byte() {&H41, 0, &H42, 0, &H43})
        Assert.True(check.DecoderException)
        Assert.Equal({4, 5}, {check.Length, check.OriginalLength})
        Assert.Equal("AB", check.Value)
    End Sub

    <Fact>
    Public Sub BinaryCodedDecimal_SwapsTimeZoneNibblesOnlyWhenAsked()
        Dim eightHours = TimeZoneInfo.CreateCustomTimeZone("UTC+8", TimeSpan.FromHours(8), "UTC+8", "UTC+8")
        ' The zone has a fixed +8 hour offset with no adjustment rules, so Date.Now does not
        ' change the result. The last argument swaps the nibbles, turning &H32 into &H23.
        Assert.Equal(CByte(&H32), Utils.BinaryCodedDecimal.SetTomeZoneOffset(Date.Now, eightHours, False))
        Assert.Equal(CByte(&H23), Utils.BinaryCodedDecimal.SetTomeZoneOffset(Date.Now, eightHours, True))
        Assert.Equal(TimeSpan.FromHours(8), Utils.BinaryCodedDecimal.GetTimeZoneOffset(&H32, False))
    End Sub

    <Fact>
    Public Sub Calculation_ConvertsBetweenAddressAndLba()
        ' 1000 \ 512 = 1 and 3 × 512 = 1536, so addresses map to 512-byte blocks, rounding down.
        Assert.Equal(1L, Utils.SourceUtils.Calculation.LbaFromAddress(1000))
        Assert.Equal(1536L, Utils.SourceUtils.Calculation.AddressFromLba(3))
    End Sub

    ''' <summary>
    ''' The class is NotInheritable with only a private constructor, so Instance must get its object
    ''' through SingletonBase.
    ''' </summary>
    Private NotInheritable Class Settings
        Inherits Utils.Patterns.SingletonBase(Of Settings)
        Private Sub New()
        End Sub
    End Class

    <Fact>
    Public Sub SingletonBase_CreatesOneInstanceThroughPrivateConstructor()
        Assert.NotNull(Settings.Instance)
        Assert.Same(Settings.Instance, Settings.Instance)
    End Sub
End Class
