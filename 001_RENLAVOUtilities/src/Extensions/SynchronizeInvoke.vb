Imports System.ComponentModel

Namespace Extensions

    ''' <summary>
    ''' Extension module providing versions of <see cref="ISynchronizeInvoke.Invoke"/> and
    ''' <see cref="ISynchronizeInvoke.BeginInvoke"/> designed to ignore attempts to invoke on
    ''' objects which have already been disposed.
    ''' </summary>
    ''' <remarks>
    ''' These extension methods are placed as extensions methods on
    ''' the ISynchronizeInvoke interface.
    ''' </remarks>
    Public Module SynchronizeInvoke

        ''' <summary>
        ''' Execute the delegate synchronously on the thread that the underlying Invoke
        ''' instance was created and ignore exceptions thrown as a result of the underlying
        ''' instance already having been disposed.
        ''' </summary>
        ''' <param name="sync">The ISynchronizeInvoke instance on which to perform the Invoke</param>
        ''' <param name="action">The delegate representing the procedure to execute</param>
        ''' <param name="args">A list of arguments to be passed to the procedure represented in
        ''' action. Can be Nothing.
        ''' </param>
        ''' <exception cref="System.ArgumentNullException">Thrown if either sync or action is Nothing</exception>
        ''' <exception cref="System.Reflection.TargetInvocationException">
        ''' Thrown if any exceptions occur when invoking a non-system method.
        ''' </exception>
        ''' <exception cref="System.ComponentModel.Win32Exception">
        ''' Thrown a general error occurs when calling system methods.
        ''' </exception>
        <Runtime.CompilerServices.Extension>
        Public Sub SafeInvoke(sync As ISynchronizeInvoke, action As Action, args() As Object)
            ' The argument checks run before the Try, so these exceptions always reach the caller.
            If sync Is Nothing Then
                Throw New ArgumentNullException("sync")
            End If
            If action Is Nothing Then
                Throw New ArgumentNullException("action")
            End If

            ' Both caught types are swallowed whichever path raised them, including one thrown by
            ' the action itself. Any other exception propagates.
            Try
                ' For a Windows Forms control whose handle does not exist yet, InvokeRequired is
                ' False and the action runs on the calling thread.
                If sync.InvokeRequired Then
                    sync.Invoke(action, args)
                Else
                    ' The direct call ignores args, since Action takes no parameters.
                    action.Invoke()
                End If
            Catch ex As ObjectDisposedException
                ' The target has already been disposed; the call is ignored.
            Catch ex As InvalidOperationException
                ' The target's handle is no longer available; the call is ignored.
            End Try

        End Sub

        ''' <summary>
        ''' Executes the delegate asynchronously on the thread that the underlying Invoke
        ''' instance was created and ignore exceptions thrown as a result of the underlying
        ''' instance already having been disposed.
        ''' </summary>
        ''' <param name="sync">The ISynchronizeInvoke instance on which to perform the Invoke</param>
        ''' <param name="action">The delegate representing the procedure to execute</param>
        ''' <param name="args">A list of arguments to be passed to the procedure represented in
        ''' action. Can be Nothing.
        ''' </param>
        ''' <exception cref="System.ArgumentNullException">Thrown if either sync or action is Nothing</exception>
        ''' <exception cref="System.Reflection.TargetInvocationException">
        ''' Thrown if any exceptions occur when invoking a non-system method.
        ''' </exception>
        ''' <exception cref="System.ComponentModel.Win32Exception">
        ''' Thrown a general error occurs when calling system methods.
        ''' </exception>
        <Runtime.CompilerServices.Extension>
        Public Sub SafeBeginInvoke(sync As ISynchronizeInvoke, action As Action, args() As Object)
            If sync Is Nothing Then
                Throw New ArgumentNullException("sync")
            End If
            If action Is Nothing Then
                Throw New ArgumentNullException("action")
            End If

            ' Same swallowing rule as SafeInvoke: only these two exception types are ignored.
            Try
                If sync.InvokeRequired Then
                    ' The IAsyncResult is discarded, so the call is never waited on or ended here.
                    ' Only errors raised while posting are caught.
                    sync.BeginInvoke(action, args)
                Else
                    ' On the owning thread the action runs synchronously before this method
                    ' returns, unlike the posted path.
                    action.Invoke()
                End If
            Catch ex As ObjectDisposedException
                ' The target has already been disposed; the call is ignored.
            Catch ex As InvalidOperationException
                ' The target's handle is no longer available; the call is ignored.
            End Try

        End Sub

    End Module

End Namespace
