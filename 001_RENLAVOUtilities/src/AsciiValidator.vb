Imports System.Text
Imports RENLAVO.Utilities.Extensions

''' <summary>
''' Determines whether a given buffer contains 7-bit ASCII values.
''' </summary>
Public Class AsciiValidator
    ''' <summary>
    ''' Only the code page is kept, so Validate can build an ASCII encoding with exception
    ''' fallbacks.
    ''' </summary>
    Private ReadOnly _codePage As Integer = Encoding.ASCII.CodePage
    Private _decoderException As Boolean
    Private _length As Integer
    Private _originalLength As Integer
    Private _value As String = String.Empty

    ''' <summary>
    ''' Initializes a new instance of the AsciiValidator class starting from the first item and for the total length in
    ''' the specified byte array.
    ''' </summary>
    ''' <param name="buffer">The byte array to convert into a validated 7-bit ASCII string.</param>
    Public Sub New(buffer As Byte())
        ' For a null or empty buffer, Length and OriginalLength stay 0, Value stays empty and
        ' DecoderException stays false.
        If Not buffer.IsNullOrEmpty Then
            Me.Validate(buffer)
        End If
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether an exception occured when the byte array was decoded to a 7-bit ASCII string.
    ''' </summary>
    ''' <value>true if an exception occured; otherwise, false.</value>
    Public ReadOnly Property DecoderException As Boolean
        Get
            Return _decoderException
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of items returned in the output 7-bit ASCII string.
    ''' </summary>
    ''' <value>The number of items returned in the 7-bit ASCII string.</value>
    Public ReadOnly Property Length As Integer
        Get
            Return _length
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of items in the input byte array.
    ''' </summary>
    ''' <value>The number of items in the input byte array.</value>
    Public ReadOnly Property OriginalLength As Integer
        Get
            Return _originalLength
        End Get
    End Property

    ''' <summary>
    ''' Gets the output validated 7-bit ASCII string.
    ''' </summary>
    ''' <value>The output string.</value>
    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property

    Private Sub Validate(buffer As Byte())
        Try
            ' With exception fallbacks, any byte above 0x7F throws instead of being replaced with
            ' '?'.
            Dim enc As Encoding = Encoding.GetEncoding(_codePage, New EncoderExceptionFallback(),
                                                   New DecoderExceptionFallback())
            _originalLength = buffer.Length
            ' Set before decoding so that Recover can shorten it on failure, while OriginalLength
            ' keeps the full length.
            _length = buffer.Length
            _value = enc.GetString(buffer)
        Catch decEx As DecoderFallbackException
            _decoderException = True
            Me.Recover(buffer, decEx.Index)
        End Try
    End Sub

    Private Sub Recover(buffer As Byte(), index As Integer)
        ' The valid prefix before the offending byte is kept; for example, bytes 41 42 C3 give
        ' Index 2, Value "AB" and Length 2. A negative index keeps nothing.
        If index >= 0 Then
            _length = index
            _value = Encoding.ASCII.GetString(buffer, 0, _length)
        Else
            _length = 0
            _value = String.Empty
        End If
    End Sub
End Class
