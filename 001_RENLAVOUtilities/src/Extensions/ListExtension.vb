Namespace Extensions

   ''' <summary>
   ''' These overloads let a List(Of String) collect a text report line by line, with optional
   ''' indentation.
   ''' </summary>
   <HideModuleName()>
   Public Module ListExtension

      ''' <summary>
      ''' Enables block format, see test
      ''' </summary>
      ''' <param name="info"></param>
      ''' <param name="format">Format string</param>
      ''' <param name="arg">String argument</param>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Sub Add(info As List(Of String),
                     format As String,
                     arg As Object)

         ' With a single argument, this overload is chosen over the ParamArray one. The format
         ' must use only {0}.
         info.Add(String.Format(format, arg))

      End Sub

      ''' <summary>
      ''' Enables block format, see test
      ''' </summary>
      ''' <param name="info"></param>
      ''' <param name="format">Format string</param>
      ''' <param name="args">String[] arguments</param>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Sub Add(info As List(Of String),
                     format As String,
                     ParamArray args() As Object)

         ' Each element of args fills {0}, {1} and so on in order. Too few elements make
         ' String.Format throw FormatException.
         info.Add(String.Format(format, args))

      End Sub

      ''' <summary>
      ''' Enables white space prepend
      ''' </summary>
      ''' <param name="info"></param>
      ''' <param name="padLeft">Pad text</param>
      ''' <param name="format">Format string</param>
      ''' <param name="arg">Object argument</param>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Sub Add(info As List(Of String),
                     padLeft As Integer,
                     format As String,
                     arg As Object)

         ' padLeft, "Id: {0}" and 7 with a padLeft of 3 add "   Id: 7". A negative padLeft makes
         ' the String constructor throw.
         Dim padding As String = New String(" "c, padLeft)
         info.Add(String.Format("{0}{1}", padding, String.Format(format, arg)))

      End Sub

      ''' <summary>
      ''' Enables white space prepend
      ''' </summary>
      ''' <param name="info"></param>
      ''' <param name="padLeft">Pad text</param>
      ''' <param name="format">Format string</param>
      ''' <param name="args">Object() arguments</param>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Sub Add(info As List(Of String),
                     padLeft As Integer,
                     format As String,
                     ParamArray args() As Object)

         Dim padding As String = New String(" "c, padLeft)
         ' The padding is placed before the formatted text, so braces in padding are never parsed.
         info.Add(String.Format("{0}{1}", padding, String.Format(format, args)))

      End Sub

      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Sub AppendLine(info As List(Of String))

         ' Adds an empty entry, which becomes a blank line when the list is joined.
         info.Add(String.Empty)

      End Sub

      ''' <summary>
      ''' Determine if an index exists within a List
      ''' </summary>
      ''' <param name="list"></param>
      ''' <param name="index"></param>
      ''' <returns>True if valid</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function HasIndexOf(Of T)(list As List(Of T), ByVal index As Integer) As Boolean

         ' The valid range is 0 to Count - 1. Nothing or empty lists have no valid index.
         If index <= -1 OrElse
            list.IsNullOrEmpty OrElse
            list.Count <= index Then
            Return False
         End If

         Return True

      End Function

      ''' <summary>
      ''' Determine is list is nothing or empty
      ''' </summary>
      ''' <param name="list">Generic type List</param>
      ''' <returns>True if empty</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden>
      Public Function IsNullOrEmpty(Of T)(list As List(Of T)) As Boolean

         ' A list that is Nothing counts as empty, so HasIndexOf can be called on Nothing.
         Return list Is Nothing OrElse
                list.Count = 0

      End Function

   End Module

End Namespace
