' Reads an NTFS file reference: a 64-bit value whose low 48 bits are the MFT entry and whose high
' 16 bits are the sequence number. It may be followed by a 32-bit file-size-high word and a
' reparse tag. TryRead consumes bytes from the reader's current position, and the JSON attributes
' omit the optional fields when they were absent or zero.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class MftReference
    Implements IBinaryTryReadable

    Private _entryId As ULong
    Private _sequenceNumber As UShort
    Private _fileSizeHigh As UInt32?
    Private _reparseTag As ReparseTag?

    Public ReadOnly Property EntryId As ULong
        Get
            Return _entryId
        End Get
    End Property

    Public ReadOnly Property SequenceNumber As UShort
        Get
            Return _sequenceNumber
        End Get
    End Property


    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public ReadOnly Property FileSizeHigh As UInt32?
        Get
            Return _fileSizeHigh
        End Get
    End Property

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    <JsonConverter(GetType(HexStringJsonConverter))>
    Public ReadOnly Property ReparseTag As ReparseTag?
        Get
            Return _reparseTag
        End Get
    End Property

    Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
        Try
            Dim offset = reader.BaseStream.Position

            If Not reader.CanRead(8) Then
                Return False
            End If

            Dim entryIdAndSequenceNumber As ULong
            entryIdAndSequenceNumber = reader.ReadUInt64()
            ' An all-zero reference counts as no reference, and nothing more is read.
            If entryIdAndSequenceNumber = 0UL Then
                Return False
            End If

            ' For 0x0003000000001234 the mask keeps entry 0x1234 and the shift leaves sequence 3.
            _entryId = entryIdAndSequenceNumber And 281474976710655UL
            _sequenceNumber = CType(((entryIdAndSequenceNumber >> 48) And 65535UL), UShort)

            ' Each trailing field is read only if CanRead reports four more bytes, and a zero
            ' value leaves the property Nothing.
            If reader.CanRead(4) Then
                Dim fsh As UInt32 = reader.ReadUInt32()
                If fsh <> 0UL Then
                    _fileSizeHigh = fsh
                End If
            End If

            If reader.CanRead(4) Then
                Dim tag As ReparseTag = CType(reader.ReadUInt32(), ReparseTag)
                If tag <> 0UI Then
                    _reparseTag = CType(tag, ReparseTag?)
                End If
            End If

            Return True
        Catch
            Return False
        End Try
    End Function


End Class
End Namespace
