Namespace Converters
    ''' <summary>
    ''' Provides methods to convert a database value to a nullable data type.
    ''' </summary>
    Public Class ConvertNullable
        ''' <summary>
        ''' Converts the specified value to a nullable Int64.
        ''' </summary>
        ''' <param name="value">The value to convert to a nullable Int64.</param>
        ''' <returns>A nullable Int64 containing the converted result, or null if the value is null.</returns>
        Public Shared Function ToInt64(ByVal value As Object) As Int64?
            ' Only Nothing yields null. DBNull.Value reaches CType and throws
            ' InvalidCastException. CType also converts strings and other numbers: 2.5 rounds to
            ' 2, and values out of range throw OverflowException.
            Return If(value Is Nothing, New Int64?(), CType(value, Int64))
        End Function

        ''' <summary>
        ''' Converts the specified value to a nullable Int32.
        ''' </summary>
        ''' <param name="value">The value to convert to a nullable Int32.</param>
        ''' <returns>A nullable Int32 containing the converted result, or null if the value is null.</returns>
        Public Shared Function ToInt32(ByVal value As Object) As Int32?
            ' Doubles round half to even: 3.5 gives 4, 2.5 gives 2. A value above Int32.MaxValue
            ' throws OverflowException.
            Return If(value Is Nothing, New Int32?(), CType(value, Int32))
        End Function

        ''' <summary>
        ''' Converts the specified value to a nullable Int16.
        ''' </summary>
        ''' <param name="value">The value to convert to a nullable Int16.</param>
        ''' <returns>A nullable Int16 containing the converted result, or null if the value is null.</returns>
        Public Shared Function ToInt16(ByVal value As Object) As Int16?
            ' A value of 40000 exceeds Int16 and throws OverflowException.
            Return If(value Is Nothing, New Int16?(), CType(value, Int16))
        End Function

        ''' <summary>
        ''' Converts the specified value to a nullable ULong.
        ''' </summary>
        ''' <param name="value">The value to convert to a nullable ULong.</param>
        ''' <returns>A nullable ULong containing the converted result, or null if the value is null.</returns>
        Public Shared Function ToUInt64(ByVal value As Object) As ULong?
            ' Negative input throws OverflowException.
            Return If(value Is Nothing, New ULong?(), CType(value, ULong))
        End Function

        ''' <summary>
        ''' Converts the specified value to a nullable UInt32.
        ''' </summary>
        ''' <param name="value">The value to convert to a nullable UInt32.</param>
        ''' <returns>A nullable UInt32 containing the converted result, or null if the value is null.</returns>
        Public Shared Function ToUInt32(ByVal value As Object) As UInt32?
            ' Negative input throws OverflowException.
            Return If(value Is Nothing, New UInt32?(), CType(value, UInt32))
        End Function

        ''' <summary>
        ''' Converts the specified value to a nullable UInt16.
        ''' </summary>
        ''' <param name="value">The value to convert to a nullable UInt16.</param>
        ''' <returns>A nullable UInt16 containing the converted result, or null if the value is null.</returns>
        Public Shared Function ToUInt16(ByVal value As Object) As UInt16?
            ' A value above 65535 or below 0 throws OverflowException.
            Return If(value Is Nothing, New UInt16?(), CType(value, UInt16))
        End Function

        ''' <summary>
        ''' Converts the specified value to a nullable boolean.
        ''' </summary>
        ''' <param name="value">The value to convert to a boolean.</param>
        ''' <returns>A nullable boolean containing the converted result, or null if the value is null.</returns>
        Public Shared Function ToBoolean(ByVal value As Object) As Boolean?
            ' A number converts as 0 to False and anything else to True.
            Return If(value Is Nothing, New Boolean?(), CType(value, Boolean))
        End Function

        ''' <summary>
        ''' Converts the specified value to a nullable Guid.
        ''' </summary>
        ''' <param name="value">The value to convert to a nullable Guid.</param>
        ''' <returns>A nullable Guid containing the converted result, or null if the value is null or an error occurs.</returns>
        Public Shared Function ToGuid(ByVal value As Object) As Guid?
            Dim nullable As Guid?

            If value Is Nothing Then
                nullable = New Guid?()
            Else

                Try

                    ' Only a boxed Guid is accepted. A Guid string, a byte array or DBNull gives
                    ' null rather than an exception.
                    If TypeOf value Is Guid Then
                        nullable = New Guid?(CType(value, Guid))
                    Else
                        nullable = New Guid?()
                    End If

                Catch
                    nullable = New Guid?()
                End Try

            End If

            Return nullable
        End Function

        ''' <summary>
        ''' Converts the specified value to a nullable DateTime.
        ''' </summary>
        ''' <param name="value">The value to convert to a nullable DateTime.</param>
        ''' <returns>A nullable DateTime containing the converted result, or null if the value is null or an error occurs.</returns>
        Public Shared Function ToDateTime(ByVal value As Object) As DateTime?
            Dim nullable As DateTime?

            If value Is Nothing Then
                nullable = New DateTime?()
            Else

                Try

                    ' Only a boxed DateTime is accepted. A date string or DBNull gives null and is
                    ' not parsed.
                    If TypeOf value Is DateTime Then
                        nullable = New DateTime?(CType(value, DateTime))
                    Else
                        nullable = New DateTime?()
                    End If

                Catch
                    nullable = New DateTime?()
                End Try

            End If

            Return nullable
        End Function

        ''' <summary>
        ''' Converts the specified value to a nullable Double.
        ''' </summary>
        ''' <param name="value">The value to convert to a nullable Double.</param>
        ''' <returns>A nullable Double containing the converted result, or null if the value is null or cannot be cast.</returns>
        Public Shared Function ToDouble(ByVal value As Object) As Double?
            Dim nullable As Double?

            If value Is Nothing Then
                nullable = New Double?()
            Else

                Try
                    ' DBNull.Value throws InvalidCastException here and so becomes null. Strings
                    ' are parsed with the current culture.
                    nullable = New Double?(Convert.ToDouble(value))
                Catch ex As InvalidCastException
                    nullable = New Double?()
                End Try
            End If

            Return nullable
        End Function
    End Class
End Namespace
