Imports System.Globalization
Imports Newtonsoft.Json

Namespace Shell
''' <summary>
''' Writes an integer or enumeration value as a hexadecimal string in the width of its type, such as
''' "0x1F" for a Byte or "0xBEEF0004" for an Integer, and reads such a string back.
''' </summary>
Public Class HexStringJsonConverter
    Inherits JsonConverter

    Public Overrides Function CanConvert(objectType As Type) As Boolean
        Dim t = If(Nullable.GetUnderlyingType(objectType), objectType)
        Return t.IsEnum OrElse (t.IsPrimitive AndAlso t IsNot GetType(Boolean) AndAlso t IsNot GetType(Char) AndAlso t IsNot GetType(Single) AndAlso t IsNot GetType(Double))
    End Function

    Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
        If value Is Nothing Then
            writer.WriteNull()
        ElseIf TypeOf value Is [Enum] Then
            ' Enum format "X" gives all the digits of the underlying type.
            writer.WriteValue("0x" & DirectCast(value, [Enum]).ToString("X"))
        Else
            Dim width = Runtime.InteropServices.Marshal.SizeOf(value.GetType()) * 2
            writer.WriteValue("0x" & DirectCast(value, IFormattable).ToString("X" & width, CultureInfo.InvariantCulture))
        End If
    End Sub

    Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
        If reader.TokenType = JsonToken.Null Then
            Return Nothing
        End If

        Dim t = If(Nullable.GetUnderlyingType(objectType), objectType)
        Dim numberType = If(t.IsEnum, [Enum].GetUnderlyingType(t), t)
        Dim text = reader.Value.ToString()
        If text.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
            text = text.Substring(2)
        End If

        ' Parsing in the number's own type keeps the sign bit of values such as 0xBEEF0004.
        Dim parse = numberType.GetMethod("Parse", {GetType(String), GetType(NumberStyles), GetType(IFormatProvider)})
        Dim number = parse.Invoke(Nothing, New Object() {text, NumberStyles.HexNumber, CultureInfo.InvariantCulture})
        Return If(t.IsEnum, [Enum].ToObject(t, number), number)
    End Function

End Class
End Namespace
