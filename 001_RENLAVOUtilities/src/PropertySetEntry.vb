''' <summary>
''' Pairs a Guid with an integer offset; ToString shows both values in one labelled line.
''' </summary>
Public Class PropertySetEntry
    Public FMTID As System.Guid
    Public Offset As Integer

    Public Overrides Function ToString() As String
        Return String.Format("FMTID: {0} Offset: {1}", Me.FMTID.ToString, Me.Offset)
    End Function


End Class
