' Converts between a raw byte count and a whole number of binary units (powers of 1024), in either
' direction. Each constructor stores its inputs and at once computes the missing side, so the
' three read-only properties are fixed after construction. Choosing a unit rounds down, so a count
' may not survive a round trip through its unit form.
#Region "Using Directives"
#End Region

Public Class BinaryPrefixConverter
  Private readBinaryPrefix As BinaryPrefix = BinaryPrefix.None
  Private readPrefixValue As Long
  Private readValue As Long

  Public Sub New(ByVal value As Long)
    Me.readValue = value
    CalculatePrefixValue()
  End Sub ' New

  Public Sub New(ByVal prefixValue As Long, ByVal binaryPrefix As BinaryPrefix)
    Me.readPrefixValue = prefixValue
    Me.readBinaryPrefix = binaryPrefix
    CalculateValue()
  End Sub ' New

  Public ReadOnly Property BinaryPrefix As BinaryPrefix
    Get
      Return readBinaryPrefix
    End Get
  End Property ' BinaryPrefix

  Public ReadOnly Property PrefixValue As Long
    Get
      Return readPrefixValue
    End Get
  End Property ' PrefixValue

  Public ReadOnly Property Value As Long
    Get
      Return readValue
    End Get
  End Property ' Value

  ''' <summary>
  ''' Picks the largest unit whose threshold the count reaches and divides with integer division,
  ''' which truncates. For example, 5,000,000 is below 1024^3, so it becomes 4 Megabyte (5,000,000 \
  ''' 1,048,576). Negative counts fall into the first case and stay as bytes.
  ''' </summary>
  Private Sub CalculatePrefixValue()
    Select Case readValue
      Case < 1024
        readPrefixValue = Me.readValue
        readBinaryPrefix = BinaryPrefix.Byte

      Case < (1024 * 1024)
        readPrefixValue = readValue \ (1024)
        readBinaryPrefix = BinaryPrefix.Kilobyte

      Case < (1024 * 1024 * 1024)
        readPrefixValue = readValue \ (1024 * 1024)
        readBinaryPrefix = BinaryPrefix.Megabyte

      ' The L suffix keeps the product in Long, because Integer arithmetic would overflow at
      ' 1024^4.
      Case < (1024L * 1024L * 1024L * 1024L)
        readPrefixValue = readValue \ (1024 * 1024 * 1024)
        readBinaryPrefix = BinaryPrefix.Gigabyte

      Case < (1024L * 1024L * 1024L * 1024L * 1024L)
        readPrefixValue = readValue \ (1024L * 1024L * 1024L * 1024L)
        readBinaryPrefix = BinaryPrefix.Terabyte

      Case Else
        readPrefixValue = readValue \ (1024L * 1024L * 1024L * 1024L * 1024L)
        readBinaryPrefix = BinaryPrefix.Petabyte
    End Select
  End Sub ' CalculatePrefixValue

  ''' <summary>
  ''' Multiplies through Double and converts back with rounding, so 3 Kilobyte gives 3072. None is
  ''' treated as a plain byte count.
  ''' </summary>
  Private Sub CalculateValue()
    Select Case readBinaryPrefix
      Case BinaryPrefix.None
        readValue = readPrefixValue

      Case BinaryPrefix.Byte
        readValue = readPrefixValue

      Case BinaryPrefix.Kilobyte
        readValue = CType(readPrefixValue * 1024.0, Long)

      Case BinaryPrefix.Megabyte
        readValue = CType(readPrefixValue * 1024 ^ 2, Long)

      Case BinaryPrefix.Gigabyte
        readValue = CType(readPrefixValue * 1024 ^ 3, Long)

      Case BinaryPrefix.Terabyte
        readValue = CType(readPrefixValue * 1024 ^ 4, Long)

      Case BinaryPrefix.Petabyte
        readValue = CType(readPrefixValue * 1024 ^ 5, Long)
    End Select
  End Sub ' CalculateValue

End Class ' BinaryPrefixConverter
