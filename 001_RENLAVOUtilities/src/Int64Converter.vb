Imports System.Runtime.InteropServices

''' <summary>
''' Reads the bits of a 64-bit integer as signed or unsigned: both fields share the same 8 bytes.
''' </summary>
<StructLayout(LayoutKind.Explicit)>
Public Structure Int64Converter
    <FieldOffset(0)> Public Int64 As Long
    <FieldOffset(0)> Public UInt64 As ULong
End Structure
