Imports System.Runtime.InteropServices

#Region " Enums "

''' <summary>
''' Specifies the GuidVersion.
''' </summary>
''' <remarks>See the first four bits in 9th group of the Guid bytes array.</remarks>
Public Enum GuidVersion
    ''' <summary>
    ''' Version 1 (time-based): the UUID is generated from the current timestamp and the MAC (48-bit hardware identifier) of the machine.
    ''' </summary>
    ''' <remarks>When a large batch of UUIDs is generated in a short period of time, often the UUIDs will exhibit small but noticeable patterns in a hex dump. This is an artifact of the reduced randomness in the node portion of the UUID.</remarks>
    TimeBased = 1

    ''' <summary>
    ''' Version 2 (DCE security): the UUID is generated from the current timestamp, the MAC hardware identifier of the machine and the user's or group's identity.
    ''' </summary>
    Reserved = 2

    ''' <summary>
    ''' Version 3 (name-based and MD5): the UUID is derived from the hash of XML namespace identifier (as UUID) and XML name (as string) using MD5 as hashing algorithm.
    ''' </summary>
    NameBased = 3

    ''' <summary>
    ''' Version 4 (random): the UUID is generated from random data based on cryptographically strong pseudo-random number generators.
    ''' </summary>
    ''' <remarks>Whereas, version 4 UUIDs use random numbers to attempt to mitigate the issue
    '''   of predictable UUIDs. The amount of pseudorandomness required in generating UUIDs is
    '''   very high anyway, so most generators use ordinary pseudorandom number generators,
    '''   at least to generate the node and clock sequence.</remarks>
    Random = 4
End Enum

''' <summary>
''' Specifies the binary prefix, also known as a memory prefix.
''' </summary>
''' <remarks>While in the past metric prefixes, which denote powers of 1000, have often been used in the computing field with powers of 1024, no prefix shall be used to represent powers of 1024 except with the IEC prefixes for binary multiples defined for this purpose in IEC 80000-13. Use of SI prefixes for a binary multiple originating in the pre-2009 metric conventions is thus banned in the IS. On 3 April 2007, the European Commission alerted the International Committee for Weights and Measures to the inconsistent use of SI prefixes for binary multiples in information technology and asked if the applicable SI prefixes and symbols could be used to denote binary powers. At its 96th meeting in 2007, the International Committee for Weights and Measures declared that the best solution to the problem of number designations in information technology would be the use of the prefixes aleady proposed for that purpose by IEC. With this declaration, the BIPM answered the European Commission's inquiry of 3 April 2007 and also responded to enquiries about this subject from IEC and ISO. Based on the BIPM declaration, IEC, ISO, and JEDEC specify that SI prefixes (kilo, mega, giga etc.) are decimal and their meanings must not be changed. Prefixes ending in bibinary accordingly refer to the corresponding binary multiples. (http://physics.nist.gov/cuu/Units/binary.html)</remarks>
Public Enum BinaryPrefix
    ''' <summary>
    ''' None (default): fixed value.
    ''' </summary>
    None
    ''' <summary>
    ''' B: byte
    ''' </summary>
    [Byte]
    ''' <summary>
    ''' KiB: kibibyte
    ''' </summary>
    Kilobyte
    ''' <summary>
    ''' MiB: mebibyte
    ''' </summary>
    Megabyte
    ''' <summary>
    ''' GiB: gibibyte
    ''' </summary>
    Gigabyte
    ''' <summary>
    ''' TiB: tebibyte
    ''' </summary>
    Terabyte
    ''' <summary>
    ''' PiB: pebibyte
    ''' </summary>
    Petabyte
End Enum

#End Region

#Region " Structures "
''' <summary>
''' Contains information about a device or type of device.
'''</summary>
''' <remarks>https://blogs.msdn.microsoft.com/winsdk/2009/12/30/visual-basic-pinvoke-signatures-part-4-user-mode-kernel-mode/</remarks>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
Public Structure DEV_BROADCAST_DEVICEINTERFACE
    ''' <summary>
    ''' dbcc_size must hold the marshaled size of this whole structure in bytes. That is three
    ''' 4-byte integers (12), 16 GUID bytes (28) and 128 Unicode chars of 2 bytes each (256),
    ''' for 284 in all.
    ''' </summary>
    Public dbcc_size As Integer
    ''' <summary>
    ''' The device type in this common header tells the receiver which broadcast layout follows,
    ''' so it has to match the device-interface layout declared here.
    ''' </summary>
    Public dbcc_devicetype As Integer
    ''' <summary>
    ''' Reserved; left at zero.
    ''' </summary>
    Public dbcc_reserved As Integer
    ''' <summary>
    ''' The class GUID is kept as 16 raw bytes laid inline. U1 keeps each element at one byte,
    ''' so this field takes exactly 16 bytes of the layout.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, ArraySubType:=UnmanagedType.U1, SizeConst:=16)>
    Public dbcc_classguid() As Byte
    ''' <summary>
    ''' The name is an inline buffer of 128 chars; with CharSet.Unicode each char is 2 bytes.
    ''' The text ends at its first null char, and anything after it is padding.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128)>
    Public dbcc_name() As Char
End Structure
#End Region

#Region " Interfaces "

''' <summary>
''' Defines the requirements for reading a binary data from a BinaryReader object.
''' </summary>
Public Interface IBinaryReadable
    ''' <summary>
    ''' Reads the bytes from a binary stream and initializes the fields from the same object into this instance.
    ''' </summary>
    ''' <param name="reader">The binary reader which can reads the primitive data types as binary values in a specific encoding.</param>
    Sub ReadFrom(reader As IO.BinaryReader)
End Interface

''' <summary>
''' Defines the requirements for a try-read the binary data from a BinaryReader object.
''' </summary>
Public Interface IBinaryTryReadable
    ''' <summary>
    ''' Reads the bytes from a binary stream and initializes the fields from the same object into this instance.
    ''' </summary>
    ''' <param name="reader">The binary reader which can reads the primitive data types as binary values in a specific encoding.</param>
    ''' <returns><c>True</c> if succeeded; otherwise <c>false</c>.</returns>
    Function TryRead(reader As IO.BinaryReader) As Boolean
End Interface

''' <summary>
''' Defines the requirements for a try-read the binary data with status from a BinaryReader object.
''' </summary>
Public Interface IBinaryTryReadableWithStatus(Of TEnum As Structure) ' VB.NET does not support the Enum type constraint 
    ''' <summary>
    ''' Reads the bytes from a binary stream and initializes the fields from the same object into this instance.
    ''' </summary>
    ''' <param name="reader">The binary reader which can reads the primitive data types as binary values in a specific encoding.</param>
    ''' <param name="status">When this method returns, contains the TEnum status that indicates if the source stream is correct or damaged.</param>
    ''' <returns><c>True</c> if succeeded; otherwise <c>false</c>.</returns>
    Function TryRead(reader As IO.BinaryReader, ByRef status As TEnum) As Boolean
End Interface

''' <summary>
''' Defines the requirements for a try-read the binary data with passing a structure from a BinaryReader object.
''' </summary>
''' <typeparam name="T">The type of structure.</typeparam>
Public Interface IBinaryTryReadable(Of In T)

    ''' <summary>
    ''' Reads the bytes from a binary stream and initializes the fields from the same object into this instance.
    ''' </summary>
    ''' <param name="reader">The binary reader which can reads the primitive data types as binary values in a specific encoding.</param>
    ''' <param name="value">A type T to try read as.</param>
    ''' <returns><c>True</c> if succeeded; otherwise <c>false</c>.</returns>
    Function TryRead(reader As System.IO.BinaryReader, value As T) As Boolean
End Interface

''' <summary>
''' Defines the requirements for reading a binary data from a Stream object.
''' </summary>
Public Interface IStreamReadable
    ''' <summary>
    ''' Reads the bytes from a stream and initializes the fields from the same object into this instance.
    ''' </summary>
    ''' <param name="inStream">The IO stream path to read from.</param>
    Sub ReadFrom(inStream As System.IO.Stream)
End Interface

''' <summary>
''' Defines the requirements for a try-read the binary data from a Stream object.
''' </summary>
Public Interface IStreamTryReadable

    ''' <summary>
    ''' Reads the bytes from a stream and initializes the fields from the same object into this instance.
    ''' </summary>
    ''' <param name="stream">The input stream path to read from.</param>
    ''' <returns><c>True</c> if succeeded; otherwise <c>false</c>.</returns>
    Function TryRead(stream As System.IO.Stream) As Boolean
End Interface

#End Region
