' Builds a sorted, duplicate-free array of date and time format strings by merging the
' culture-independent patterns for several standard format specifiers with a fixed list of extra
' custom patterns. Each batch goes into one set, so exact repeats are dropped as they arrive. The
' set is then copied to a list, sorted and returned as an array.
Imports System.Globalization

Public Class DateTimePatterns
    Public Shared Function GetAllDateTimePatterns() As String()
        Dim patterns() As String
        ' Ordinal comparison keeps patterns that differ only in letter case apart, which matters
        ' because "M" means month and "m" means minute.
        Dim uniquePatterns = New HashSet(Of String)(StringComparer.Ordinal)
        ' The parameterless constructor gives invariant formatting data, so the standard patterns
        ' below do not depend on the machine's culture.
        Dim format As DateTimeFormatInfo = New DateTimeFormatInfo

        ' Add default DateTime patterns
        patterns = format.GetAllDateTimePatterns("d"c)
        uniquePatterns.UnionWith(patterns)

        patterns = format.GetAllDateTimePatterns("D"c)
        uniquePatterns.UnionWith(patterns)

        patterns = format.GetAllDateTimePatterns("f"c)
        uniquePatterns.UnionWith(patterns)

        patterns = format.GetAllDateTimePatterns("g"c)
        uniquePatterns.UnionWith(patterns)

        patterns = format.GetAllDateTimePatterns("G"c)
        uniquePatterns.UnionWith(patterns)

        patterns = format.GetAllDateTimePatterns("s"c)
        uniquePatterns.UnionWith(patterns)

        patterns = format.GetAllDateTimePatterns("U"c)
        uniquePatterns.UnionWith(patterns)

        ' Add more patterns that was found in actual files
        uniquePatterns.Add("M/d/yyyy h:mm:ss tt")
        uniquePatterns.Add("M/d/yyyy h:mm:ss")

        uniquePatterns.Add("M/d/yyyy")
        uniquePatterns.Add("M/d/yy")
        uniquePatterns.Add("M/d")

        uniquePatterns.Add("yyyy-M-d")
        uniquePatterns.Add("yy-M-d")
        uniquePatterns.Add("M-d")

        uniquePatterns.Add("d-M-yyyy")
        uniquePatterns.Add("d-M-yy")
        uniquePatterns.Add("d/M/yyyy")
        uniquePatterns.Add("d/M/yy")

        uniquePatterns.Add("M/dd/yyyy")
        uniquePatterns.Add("MM/d/yyyy")

        uniquePatterns.Add("M/dd/yy")
        uniquePatterns.Add("MM/d/yy")

        uniquePatterns.Add("dd-M-yyyy")
        uniquePatterns.Add("dd-M-yy")
        uniquePatterns.Add("d-MM-yyyy")
        uniquePatterns.Add("d-MM-yy")

        uniquePatterns.Add("yy-MM-dd")
        uniquePatterns.Add("yyyy-M-dd")
        uniquePatterns.Add("yyyy-MM-d")

        Dim listOfPatterns = uniquePatterns.ToList
        ' Sort uses the default string comparer, so callers get alphabetical order rather than
        ' insertion order.
        listOfPatterns.Sort
        patterns = listOfPatterns.ToArray
        Return patterns
    End Function
End Class
