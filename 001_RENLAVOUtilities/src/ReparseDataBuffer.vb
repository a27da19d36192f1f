' Mirrors the Win32 reparse data buffer layout for symbolic links: tag, lengths and name offsets,
' then the name bytes.
Imports System.Runtime.InteropServices

Friend Structure ReparseDataBuffer
    Public ReparseTag As UInteger
    Public ReparseDataLength As UShort
    Public Reserved As UShort
    Public SubstituteNameOffset As UShort
    Public SubstituteNameLength As UShort
    Public PrintNameOffset As UShort
    Public PrintNameLength As UShort
    Public Flags As UInteger
    ''' <summary>
    ''' Marshaled inline as a fixed block; the name offsets and lengths count bytes within it.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=131068)>
    Public PathBuffer As Byte()
End Structure
