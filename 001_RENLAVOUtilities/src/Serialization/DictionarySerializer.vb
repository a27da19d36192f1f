' Converts dictionaries of primitive, array, Guid, DateTime, List(Of Object) or nested dictionary
' values to and from a binary layout written by BinaryWriter and read by BinaryReader in UTF-8.
' Each buffer holds an Int32 header code (1 for integer keys, 2 for string keys), an Int32 entry
' count, and then for each entry the key, an Int32 value-kind code from GetDictionaryValueType and
' the payload from WriteDictionaryValue. ReadObject mirrors WriteDictionaryValue case by case, so
' the two must change together. Enum-keyed overloads convert keys to Int32 and reuse the
' integer-key path.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports RENLAVO.Utilities.Extensions

Namespace Serialization
''' <summary>
''' Provides static methods for serializing and deserializing <see cref="Dictionary(Of TKey, TValue)"></see>
''' objects to and from <see cref="Byte()"></see> arrays.
''' </summary>
Public Class DictionarySerializer
    ''' <summary>
    ''' Converts the specified array into an instance of <see cref="Dictionary(Of TKey, TValue)"></see>
    ''' which has its type sum equal to the <b>DictionaryType.IntegerKey</b> member and contains the
    ''' supported value types.
    ''' </summary>
    ''' <param name="buffer">The input <see cref="T:Byte()"></see> array to convert and assign
    ''' to its equivalent <see cref="Dictionary(Of TKey, TValue)"></see>.</param>
    ''' <param name="dictionary">The output <see cref="Dictionary(Of TKey, TValue)"></see> to
    ''' receive assignment of its equivalent array value.</param>
    Public Overloads Shared Sub Deserialize(Of T As Structure)(ByVal buffer As Byte(), ByRef dictionary As Dictionary(Of T, Object))
        ' Unlike the non-generic overloads, a null or empty buffer yields an empty dictionary here
        ' rather than Nothing.
        If buffer Is Nothing OrElse buffer.Length = 0 Then
            dictionary = New Dictionary(Of T, Object)()
            Return
        End If

        Dim integerKeyed As New Dictionary(Of Integer, Object)()
        ' Parsing goes through the integer-key overload, so the buffer's header must be the
        ' integer-key code.
        Deserialize(buffer, integerKeyed)
        dictionary = New Dictionary(Of T, Object)()

        For Each kvp In integerKeyed
            ' Enum.ToObject requires T to be an enum type; any other structure throws. A stored
            ' key of 3 becomes the T value 3 even when no member of T is defined with that value.
            dictionary.Add(CType([Enum].ToObject(GetType(T), kvp.Key), T), kvp.Value)
        Next
    End Sub

    ''' <summary>
    ''' Converts the specified array into an instance of <see cref="Dictionary(Of TKey, TValue)"></see>
    ''' which has its type sum equal to the <b>DictionaryType.StringKey</b> member and contains the
    ''' supported value types.
    ''' </summary>
    ''' <param name="buffer">The input <see cref="T:Byte()"></see> array to convert and assign
    ''' to its equivalent <see cref="Dictionary(Of TKey, TValue)"></see>.</param>
    ''' <param name="dictionary">The output <see cref="Dictionary(Of TKey, TValue)"></see> to
    ''' receive assignment of its equivalent array value.</param>
    ''' <exception cref="InvalidDataException">The input values are invalid.</exception>
    Public Overloads Shared Sub Deserialize(ByVal buffer As Byte(), ByRef dictionary As Dictionary(Of String, Object))
        ' A null or empty buffer gives Nothing, not an empty dictionary.
        If buffer.IsNullOrEmpty() Then
            dictionary = Nothing
            Return
        End If

        dictionary = New Dictionary(Of String, Object)()

        Try
            Using stream = New MemoryStream(buffer)
                stream.Seek(0, SeekOrigin.[Begin])

                Using reader = New BinaryReader(stream, System.Text.Encoding.UTF8)
                    ' The header is read first. A buffer written by the integer-key serializers
                    ' fails this check with InvalidDataException.
                    Dim kind = CType(reader.ReadInt32(), DictionaryType)

                    If kind <> DictionaryType.StringKey Then
                        Throw New InvalidDataException(String.Format("Invalid dictionary type [{0}].", CInt(kind)))
                    End If

                    Dim dictionaryLength As Integer = reader.ReadInt32()

                    ' A count of zero or less gives Nothing. The serializers never write such a
                    ' count, because they return Nothing for empty input.
                    If dictionaryLength < 1 Then
                        dictionary = Nothing
                        Return
                    End If

                    For i As Integer = 0 To dictionaryLength - 1
                        ' ReadString reads the length-prefixed UTF-8 string that
                        ' BinaryWriter.Write(String) produced for the key.
                        Dim key As String = reader.ReadString()
                        Dim kindCode As Integer = reader.ReadInt32()
                        ' The order here (key, then kind code, then payload) must match the order
                        ' the serializers write.
                        Dim value As Object = ReadObject(reader, kindCode)
                        ' Add throws ArgumentException if the data holds the same key twice.
                        dictionary.Add(key, value)
                    Next
                End Using
            End Using
        Catch
            ' The exception is rethrown unchanged, so callers see the original type and stack
            ' trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Converts the specified array into an instance of <see cref="Dictionary(Of TKey, TValue)"></see>
    ''' which has its type sum equal to the <b>DictionaryType.IntegerKey</b> member and contains the
    ''' supported value types.
    ''' </summary>
    ''' <param name="buffer">The input <see cref="T:Byte()"></see> array to convert and assign
    ''' to its equivalent <see cref="Dictionary(Of TKey, TValue)"></see>.</param>
    ''' <param name="dictionary">The output <see cref="Dictionary(Of TKey, TValue)"></see> to
    ''' receive assignment of its equivalent array value.</param>
    ''' <exception cref="InvalidDataException">The input values are invalid.</exception>
    Public Overloads Shared Sub Deserialize(ByVal buffer As Byte(), ByRef dictionary As Dictionary(Of Integer, Object))
        If buffer.IsNullOrEmpty() Then
            dictionary = Nothing
            Return
        End If

        dictionary = New Dictionary(Of Integer, Object)()

        Try
            Using stream = New MemoryStream(buffer)
                stream.Seek(0, SeekOrigin.[Begin])

                Using reader = New BinaryReader(stream, System.Text.Encoding.UTF8)
                    Dim kind = CType(reader.ReadInt32(), DictionaryType)

                    ' Reading back works only while DictionaryType.IntegerKey has the value 1 that
                    ' Serialize writes as its header.
                    If kind <> DictionaryType.IntegerKey Then
                        Throw New InvalidDataException(String.Format("Invalid dictionary type [{0}].", CInt(kind)))
                    End If

                    Dim dictionaryLength As Integer = reader.ReadInt32()

                    If dictionaryLength < 1 Then
                        dictionary = Nothing
                        Return
                    End If

                    For i As Integer = 0 To dictionaryLength - 1
                        ' Keys are fixed four-byte Int32 values here, not length-prefixed strings.
                        Dim key As Integer = reader.ReadInt32()
                        Dim kindCode As Integer = reader.ReadInt32()
                        Dim value As Object = ReadObject(reader, kindCode)
                        dictionary.Add(key, value)
                    Next
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Interrogates the provided array to and returns the <see cref="DictionaryType" /> of
    ''' the array's serialized <see cref="Dictionary(Of TKey, TValue)"></see>.
    ''' </summary>
    ''' <param name="buffer">The <see cref="T:Byte()"></see> array to interrogate.</param>
    ''' <returns>One of the members of the <see cref="DictionaryType"/> enumeration.</returns>
    Public Shared Function GetDictionaryType(ByVal buffer As Byte()) As DictionaryType
        ' Anything shorter than the four-byte header is reported as Unknown without reading.
        If buffer.IsNullOrEmpty() OrElse buffer.Length < 4 Then
            Return DictionaryType.Unknown
        End If

        ' The header is cast without checking it against defined members, so corrupt data can
        ' return an undefined DictionaryType value.
        Return CType(System.BitConverter.ToInt32(buffer, 0), DictionaryType)
    End Function


    Public Shared Function SerializeAsStream(ByVal dictionary As Dictionary(Of Int32, Object)) As Stream
        ' Header code 1 marks an integer-keyed buffer, the same code Serialize writes for Int32
        ' keys.
        Const typeCode As Integer = 1

        ' Null or empty input returns Nothing rather than an empty stream.
        If dictionary Is Nothing OrElse dictionary.Count = 0 Then
            Return Nothing
        End If

        Try

            Using stream = New MemoryStream()

                Using writer = New BinaryWriter(stream, System.Text.Encoding.UTF8)
                    writer.Write(typeCode)
                    writer.Write(dictionary.Count)

                    For Each kvp In dictionary
                        ' The kind is worked out before the key is written. An unsupported value
                        ' type throws before any bytes for that entry are emitted, and the whole
                        ' call fails.
                        Dim kindCode As Integer = GetDictionaryValueType(kvp.Value)
                        writer.Write(kvp.Key)
                        writer.Write(kindCode)
                        WriteDictionaryValue(writer, kvp.Value, kindCode)
                    Next
                End Using

                ' The bytes are copied into a new MemoryStream, positioned at 0, which stays open
                ' after the Using block disposes the stream that was written to.
                Return New MemoryStream(stream.ToArray())
            End Using
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Keys go through Convert.ToInt32, so an enum key is stored as its numeric value. Underlying
    ''' values outside the Int32 range throw OverflowException.
    ''' </summary>
    Public Shared Function Serialize(Of T As Structure)(ByVal dictionary As Dictionary(Of T, Object)) As Byte()
        If dictionary Is Nothing OrElse dictionary.Count = 0 Then
            Return Nothing
        End If


        Dim integerKeyed As New Dictionary(Of Int32, Object)()

        For Each kvp In dictionary
            integerKeyed.Add(System.Convert.ToInt32(kvp.Key), kvp.Value)
        Next

        ' The result carries header code 1, so it can be read back with the generic Deserialize
        ' for the same T.
        Return Serialize(integerKeyed)
    End Function

    Public Shared Function Serialize(ByVal dictionary As Dictionary(Of Int32, Object)) As Byte()
        Const typeCode As Integer = 1

        If dictionary Is Nothing OrElse dictionary.Count = 0 Then
            Return Nothing
        End If

        Try

            Using stream = New MemoryStream()

                Using writer = New BinaryWriter(stream, System.Text.Encoding.UTF8)
                    ' Example: {5 -> Nothing} gives 16 bytes: header 1, count 1, key 5, and the
                    ' Nothing kind code, with no payload after it.
                    writer.Write(typeCode)
                    writer.Write(dictionary.Count)

                    For Each kvp In dictionary
                        Dim kindCode As Integer = GetDictionaryValueType(kvp.Value)
                        writer.Write(kvp.Key)
                        writer.Write(kindCode)
                        WriteDictionaryValue(writer, kvp.Value, kindCode)
                    Next
                End Using

                ' ToArray runs after the writer's Using block so that all buffered output has been
                ' flushed. MemoryStream.ToArray still works after the writer has closed the
                ' stream.
                Return stream.ToArray()
            End Using
        Catch
            Throw
        End Try
    End Function

    Public Shared Function SerializeAsStream(ByVal dictionary As Dictionary(Of String, Object)) As Stream
        ' Header code 2 marks a string-keyed buffer. Reading back needs DictionaryType.StringKey
        ' to equal 2.
        Const typeCode As Integer = 2

        If dictionary Is Nothing OrElse dictionary.Count = 0 Then
            Return Nothing
        End If


        Try

            Using stream = New MemoryStream()

                Using writer = New BinaryWriter(stream, System.Text.Encoding.UTF8)
                    writer.Write(typeCode)
                    writer.Write(dictionary.Count)

                    For Each kvp In dictionary
                        Dim kindCode As Integer = GetDictionaryValueType(kvp.Value)
                        ' Example: {"a" -> 5} gives 18 bytes: header 2, count 1, the key as length
                        ' byte 1 followed by "a", the four-byte Int32 kind code, then 5 as four
                        ' bytes.
                        writer.Write(kvp.Key)
                        writer.Write(kindCode)
                        WriteDictionaryValue(writer, kvp.Value, kindCode)
                    Next
                End Using

                Return New MemoryStream(stream.ToArray())
            End Using
        Catch
            Throw
        End Try
    End Function

    Public Shared Function Serialize(ByVal dictionary As Dictionary(Of String, Object)) As Byte()
        Const typeCode As Integer = 2

        If dictionary Is Nothing OrElse dictionary.Count = 0 Then
            Return Nothing
        End If


        Try

            Using stream = New MemoryStream()

                Using writer = New BinaryWriter(stream, System.Text.Encoding.UTF8)
                    ' The layout is the same as SerializeAsStream for string keys, returned as a
                    ' byte array instead of a stream.
                    writer.Write(typeCode)
                    writer.Write(dictionary.Count)

                    For Each kvp In dictionary
                        Dim kindCode As Integer = GetDictionaryValueType(kvp.Value)
                        writer.Write(kvp.Key)
                        writer.Write(kindCode)
                        WriteDictionaryValue(writer, kvp.Value, kindCode)
                    Next
                End Using

                Return stream.ToArray()
            End Using
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Types are matched by exact runtime type. Subclasses and other collections, such as List(Of
    ''' Integer) or Dictionary(Of String, String), fall through to the exception below. A boxed
    ''' nullable arrives as its underlying type or as Nothing.
    ''' </summary>
    Private Shared Function GetDictionaryValueType(ByVal value As Object) As ValueKind
        If value Is Nothing Then
            Return ValueKind.Nothing
        End If

        Dim runtimeType As Type = value.[GetType]()

        If runtimeType = GetType(Byte) Then
            Return ValueKind.[Byte]
        End If

        If runtimeType = GetType(Byte()) Then
            Return ValueKind.ByteArray
        End If

        If runtimeType = GetType(Boolean) Then
            Return ValueKind.[Boolean]
        End If

        If runtimeType = GetType(Char) Then
            Return ValueKind.[Char]
        End If

        If runtimeType = GetType(Char()) Then
            Return ValueKind.CharArray
        End If

        If runtimeType = GetType(DateTime) Then
            Return ValueKind.DateTime
        End If

        If runtimeType = GetType(Decimal) Then
            Return ValueKind.Decimal
        End If

        If runtimeType = GetType(Double) Then
            Return ValueKind.[Double]
        End If

        If runtimeType = GetType(Int16) Then
            Return ValueKind.Int16
        End If

        If runtimeType = GetType(Int32) Then
            Return ValueKind.Int32
        End If

        If runtimeType = GetType(Int32()) Then
            Return ValueKind.Int32Array
        End If

        If runtimeType = GetType(Int64) Then
            Return ValueKind.Int64
        End If

        If runtimeType = GetType(Int64()) Then
            Return ValueKind.Int64Array
        End If

        If runtimeType = GetType(SByte) Then
            Return ValueKind.SByte
        End If

        If runtimeType = GetType(Single) Then
            Return ValueKind.[Single]
        End If

        If runtimeType = GetType(String) Then
            Return ValueKind.String
        End If

        If runtimeType = GetType(String()) Then
            Return ValueKind.StringArray
        End If

        If runtimeType = GetType(UInt16) Then
            Return ValueKind.UInt16
        End If

        If runtimeType = GetType(UInt32) Then
            Return ValueKind.UInt32
        End If

        If runtimeType = GetType(UInt64) Then
            Return ValueKind.UInt64
        End If

        ' Only an exact List(Of Object) counts as a nested list. An Object() array is not
        ' recognized.
        If runtimeType = GetType(List(Of Object)) Then
            Return ValueKind.ObjectArray
        End If

        If runtimeType = GetType(Dictionary(Of String, Object)) Then
            Return ValueKind.StringObjectDictionary
        End If

        If runtimeType = GetType(Dictionary(Of Int32, Object)) Then
            Return ValueKind.IntegerObjectDictionary
        End If

        If runtimeType = GetType(Guid) Then
            Return ValueKind.GUID
        End If

        ' The exception stops the whole serialize call, because callers rethrow it.
        Throw New ApplicationException("Unrecognized or Unsupported Type")
    End Function

    ''' <summary>
    ''' Reads an Int32 count and rejects it if it is negative or larger than the bytes left in the
    ''' stream.
    ''' </summary>
    Private Shared Function ReadLength(ByVal reader As BinaryReader) As Integer
        Dim length As Integer = reader.ReadInt32()

        ' Every element takes at least one byte, so a count above the remaining byte total cannot
        ' be valid. Rejecting it stops a corrupt count from causing a huge allocation or a long
        ' loop.
        If length < 0 OrElse length > reader.BaseStream.Length - reader.BaseStream.Position Then
            Throw New InvalidDataException(String.Format("Invalid length [{0}].", length))
        End If

        Return length
    End Function

    Private Shared Function ReadObject(ByVal reader As BinaryReader, ByVal kindCode As Integer) As Object
        ' Deeply nested lists or dictionaries raise InsufficientExecutionStackException here
        ' instead of overflowing the stack during recursion.
        RuntimeHelpers.EnsureSufficientExecutionStack()

        Select Case CType(kindCode, ValueKind)
            Case ValueKind.[Boolean]
                Return reader.ReadBoolean()
            Case ValueKind.[Byte]
                Return reader.ReadByte()
            Case ValueKind.ByteArray
                Dim _len As Integer = ReadLength(reader)
                ' ReadLength has already checked that this many bytes remain, so ReadBytes returns
                ' the full array.
                Return reader.ReadBytes(_len)
            Case ValueKind.[Char]
                Return reader.ReadChar()
            Case ValueKind.CharArray
                Dim _len As Integer = ReadLength(reader)
                ' The length counts characters, not bytes. They are decoded as UTF-8 through the
                ' reader's encoding.
                Return reader.ReadChars(_len)
            Case ValueKind.DateTime
                ' The Int64 written by DateConverter.ToFiletime is turned back into a DateTime by
                ' its FromFiletime counterpart.
                Return DateConverter.FromFiletime(reader.ReadInt64())
            Case ValueKind.Decimal
                Return reader.ReadDecimal()
            Case ValueKind.[Double]
                Return reader.ReadDouble()
            Case ValueKind.GUID
                Dim _len As Integer = ReadLength(reader)
                ' The stored length is 16 for data this class writes. The Guid constructor throws
                ' ArgumentException for any other array size.
                Return New Guid(reader.ReadBytes(_len))
            Case ValueKind.Int16
                Return reader.ReadInt16()
            Case ValueKind.Int32
                Return reader.ReadInt32()
            Case ValueKind.Int32Array
                Dim _len As Integer = ReadLength(reader)
                ' Elements are collected in a list and returned as Integer(), the exact type
                ' GetDictionaryValueType maps to Int32Array, so the value can be serialized again.
                Dim values As New List(Of Integer)()

                For i As Integer = 0 To _len - 1
                    values.Add(reader.ReadInt32())
                Next

                Return values.ToArray()
            Case ValueKind.Int64
                Return reader.ReadInt64()
            Case ValueKind.Int64Array
                Dim _len As Integer = ReadLength(reader)
                Dim values As New List(Of Long)()

                For i As Integer = 0 To _len - 1
                    values.Add(reader.ReadInt64())
                Next

                Return values.ToArray()
            Case ValueKind.SByte
                Return reader.ReadSByte()
            Case ValueKind.[Single]
                Return reader.ReadSingle()
            Case ValueKind.String
                Return reader.ReadString()
            Case ValueKind.StringArray
                Dim _len As Integer = ReadLength(reader)
                Dim values As New List(Of String)()

                For i As Integer = 0 To _len - 1
                    values.Add(reader.ReadString())
                Next

                Return values.ToArray()
            Case ValueKind.UInt16
                Return reader.ReadUInt16()
            Case ValueKind.UInt32
                Return reader.ReadUInt32()
            Case ValueKind.UInt64
                Return reader.ReadUInt64()
            Case ValueKind.ObjectArray
                'Serialize: System.Collections.Generic.List<object>
                Dim _len As Integer = ReadLength(reader)
                Dim values As New List(Of Object)()

                For i As Integer = 0 To _len - 1
                    Dim kind = reader.ReadInt32()
                    Dim value = ReadObject(reader, kind)
                    values.Add(value)
                Next

                Return values
            Case ValueKind.StringObjectDictionary
                ' Each nested entry is stored as key kind, key, value kind, value. The key is read
                ' as an object and turned into the dictionary key with ToString.
                Dim _len As Integer = ReadLength(reader)
                Dim values = New Dictionary(Of String, Object)()

                For i As Integer = 0 To _len - 1
                    Dim kind = reader.ReadInt32()
                    Dim key = ReadObject(reader, kind)
                    kind = reader.ReadInt32()
                    Dim item = ReadObject(reader, kind)
                    values.Add(key.ToString(), item)
                Next

                Return values
            Case ValueKind.IntegerObjectDictionary
                Dim _len As Integer = ReadLength(reader)
                Dim values = New Dictionary(Of Integer, Object)()

                For i As Integer = 0 To _len - 1
                    Dim kind = reader.ReadInt32()
                    Dim key = ReadObject(reader, kind)
                    kind = reader.ReadInt32()
                    Dim item = ReadObject(reader, kind)
                    ' CInt converts the key read back, which the writer stored under the Int32
                    ' kind.
                    values.Add(CInt(key), item)
                Next

                Return values
            ' These kinds have no payload, so no bytes are consumed and Nothing is returned.
            Case ValueKind.Nothing
                Return Nothing
            Case ValueKind.Unknown
                Return Nothing
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Writes only the payload; the caller writes the kind code first. The kind code must match the
    ''' value's runtime type, or the CType conversion throws InvalidCastException.
    ''' </summary>
    Private Shared Sub WriteDictionaryValue(ByVal writer As BinaryWriter, ByVal value As Object, ByVal kindCode As Integer)
        Select Case CType(kindCode, ValueKind)
            ' A null value is recorded by its kind code alone, with nothing after it.
            Case ValueKind.Nothing
                Return
            Case ValueKind.Boolean
                writer.Write(CType(value, Boolean))
            Case ValueKind.[Byte]
                writer.Write(CType(value, Byte))
            Case ValueKind.ByteArray
                Dim array As Byte() = CType(value, Byte())
                ' Arrays are written as an Int32 element count followed by the elements, which
                ' ReadLength checks on the way back in.
                writer.Write(array.Length)
                writer.Write(array)
            Case ValueKind.[Char]
                writer.Write(CType(value, Char))
            Case ValueKind.CharArray
                Dim array As Char() = CType(value, Char())
                writer.Write(array.Length)
                writer.Write(array)
            Case ValueKind.DateTime
                ' The Kind is reset to Unspecified before conversion, so the Kind flag of the
                ' input value is not passed to DateConverter.
                Dim _value = DateTime.SpecifyKind(CType(value, DateTime), DateTimeKind.Unspecified)
                writer.Write(DateConverter.ToFiletime(_value))
            Case ValueKind.Decimal
                writer.Write(CType(value, Decimal))
            Case ValueKind.[Double]
                writer.Write(CType(value, Double))
            Case ValueKind.GUID
                Dim _value As Guid = CType(value, Guid)
                ' A Guid is written as its byte length (16), followed by its bytes, matching the
                ' length-prefixed read in ReadObject.
                writer.Write(_value.ToByteArray().Length)
                writer.Write(_value.ToByteArray())
            Case ValueKind.Int16
                writer.Write(CType(value, Short))
            Case ValueKind.Int32
                writer.Write(CType(value, Int32))
            Case ValueKind.Int32Array
                Dim array As Integer() = CType(value, Integer())
                writer.Write(array.Length)

                For Each element As Integer In array
                    writer.Write(element)
                Next
            Case ValueKind.Int64
                writer.Write(CType(value, Long))
            Case ValueKind.Int64Array
                Dim array As Long() = CType(value, Long())
                writer.Write(array.Length)

                For Each element As Long In array
                    writer.Write(element)
                Next
            Case ValueKind.SByte
                writer.Write(CType(value, SByte))
            Case ValueKind.[Single]
                writer.Write(CType(value, Single))
            Case ValueKind.String
                writer.Write(CType(value, String))
            Case ValueKind.StringArray
                Dim array As String() = CType(value, String())
                writer.Write(array.Length)

                For Each element As String In array
                    writer.Write(element)
                Next
            Case ValueKind.UInt16
                writer.Write(CType(value, UInt16))
            Case ValueKind.UInt32
                writer.Write(CType(value, UInt32))
            Case ValueKind.UInt64
                writer.Write(CType(value, UInt64))
            Case ValueKind.ObjectArray
                Dim _value = CType(value, List(Of Object))
                ' The count comes first. Each element then gets its own kind code, computed here,
                ' and is written by recursion, so an unsupported element type throws partway
                ' through the output.
                writer.Write(_value.Count)

                For Each obj In _value
                    Dim kind = GetDictionaryValueType(obj)
                    writer.Write(CType(kind, Integer))
                    WriteDictionaryValue(writer, obj, kind)
                Next
            Case ValueKind.StringObjectDictionary
                Dim _value = CType(value, Dictionary(Of String, Object))
                writer.Write(_value.Count)

                For Each kvp In _value
                    ' Nested keys get a kind code of their own (String or Int32) even though the
                    ' dictionary type already fixes the key type, because ReadObject reads keys
                    ' through the same kind-driven path.
                    Dim keyKind = GetDictionaryValueType(kvp.Key)
                    writer.Write(CType(keyKind, Integer))
                    WriteDictionaryValue(writer, kvp.Key, keyKind)
                    Dim itemKind = GetDictionaryValueType(kvp.Value)
                    writer.Write(CType(itemKind, Integer))
                    WriteDictionaryValue(writer, kvp.Value, itemKind)
                Next
            Case ValueKind.IntegerObjectDictionary
                Dim _value = CType(value, Dictionary(Of Integer, Object))
                writer.Write(_value.Count)

                For Each kvp In _value
                    Dim keyKind = GetDictionaryValueType(kvp.Key)
                    writer.Write(CType(keyKind, Integer))
                    WriteDictionaryValue(writer, kvp.Key, keyKind)
                    Dim itemKind = GetDictionaryValueType(kvp.Value)
                    writer.Write(CType(itemKind, Integer))
                    WriteDictionaryValue(writer, kvp.Value, itemKind)
                Next
            ' Unknown is never returned by GetDictionaryValueType, so it is reached only when a
            ' caller passes it directly.
            Case ValueKind.Unknown
                Throw New ApplicationException("A known DictionaryType must be specified.")
            ' Codes with no case write no payload, which matches ReadObject consuming nothing for
            ' unrecognized codes.
            Case Else
                Return
        End Select
    End Sub
End Class
End Namespace
