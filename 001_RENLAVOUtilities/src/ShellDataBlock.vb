Imports System.Runtime.InteropServices

''' <summary>
''' Without StructLayout a VB structure is Sequential. Its marshaled size is a 20-byte header plus
''' 131068 payload bytes, 131088 in all.
''' </summary>
Friend Structure ShellDataBlock
    Public Size As UInteger
    Public MajorVersion As UShort
    Public MinorVersion As UShort
    Public BuildNumber As UShort
    Public Flags As UShort
    Public Reserved1 As UShort
    Public Reserved2 As UShort
    Public Timestamp As UInteger
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=131068)>
    Public Payload As Byte()
End Structure
