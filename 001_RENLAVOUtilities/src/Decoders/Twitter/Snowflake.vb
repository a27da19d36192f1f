Namespace Decoders.Twitter
Public Class Snowflake
    Private _id As Long
    Private _isValid As Boolean
    Private _milliseconds As Long
    Private _timestamp As DateTime
    Private _dataCenterId As Integer
    Private _workerId As Integer
    Private _sequenceNumber As Integer

    ''' <summary>
    ''' Sets IsValid to True before Build runs, so it becomes False only when Build throws.
    ''' </summary>
    Public Sub New(ByVal id As Long)
        Me._isValid = True
        Me.Build(id)
    End Sub

    ''' <summary>
    ''' Splits the id into bit fields. For example, 4608007 is (1 &lt;&lt; 22) + (3 &lt;&lt; 17) +
    ''' (5 &lt;&lt; 12) + 7, which gives Milliseconds 1, DataCenterId 3, WorkerId 5 and
    ''' SequenceNumber 7.
    ''' </summary>
    Private Sub Build(ByVal value As Long)
        Try
            Me._id = value
            ' The mask keeps bits 22 to 62 and clears the sign bit, so Milliseconds is never
            ' negative.
            Me._milliseconds = (value And 9223372036850581504) >> 22
            ' Bits 17 to 21, so DataCenterId is 0 to 31.
            Me._dataCenterId = CInt((value And 4063232) >> 17)
            ' Bits 12 to 16, so WorkerId is 0 to 31.
            Me._workerId = CInt((value And 126976) >> 12)
            ' The low 12 bits.
            Me._sequenceNumber = CInt(value And 4095)
            Me._timestamp = ToUnixEpoch(Me._milliseconds)
        Catch
            Me._isValid = False
        End Try
    End Sub

    Private Function ToUnixEpoch(ByVal milliseconds As Long) As DateTime
        ' Adds a fixed offset to get Unix milliseconds; Milliseconds 0 maps to Unix time
        ' 1288834974657 ms.
        Return DateConverter.FromUnixMilliseconds(milliseconds + 1288834974657)
    End Function

    Public ReadOnly Property Id As Long
        Get
            Return Me._id
        End Get
    End Property

    ''' <summary>
    ''' False only when Build threw; the id gets no range check.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return Me._isValid
        End Get
    End Property

    Public ReadOnly Property Milliseconds As Long
        Get
            Return Me._milliseconds
        End Get
    End Property

    Public ReadOnly Property SequenceNumber As Integer
        Get
            Return Me._sequenceNumber
        End Get
    End Property

    ''' <summary>
    ''' Set last in Build, so it stays at its default whenever IsValid is False.
    ''' </summary>
    Public ReadOnly Property Timestamp As DateTime
        Get
            Return Me._timestamp
        End Get
    End Property

    Public ReadOnly Property WorkerId As Integer
        Get
            Return Me._workerId
        End Get
    End Property

    Public ReadOnly Property DataCenterId As Integer
        Get
            Return Me._dataCenterId
        End Get
    End Property
End Class
End Namespace
