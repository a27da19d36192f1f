Namespace Patterns
'' Singleton base class 
Public MustInherit Class SingletonBase(Of T As Class)

    ''' <summary>
    ''' Lazy singleton instance
    ''' </summary>
    ''' <remarks>
    ''' Using Lazy(Of T) for thread-safe lazy initialization. 
    ''' Ensures that the instance is only created when it is first accessed, 
    ''' and avoids potential issues with choosing the right constructor signature.
    ''' </remarks>
    Private Shared ReadOnly _instance As New Lazy(Of T)(
        Function() CreateInstance(),
        Threading.LazyThreadSafetyMode.ExecutionAndPublication
    )

    ''' <summary>
    ''' Public access to the singleton instance
    ''' </summary>
    Public Shared ReadOnly Property Instance As T
        Get
            ' The first access from any thread runs CreateInstance once while other threads wait.
            ' A failure is cached, so later accesses rethrow the same exception.
            Return _instance.Value
        End Get
    End Property

    ''' <summary>
    ''' Creates an instance of type T using Activator with reflection
    ''' </summary>
    ''' <returns>Instance of type T</returns>
    Private Shared Function CreateInstance() As T
        ' T needs a parameterless constructor, which may be private; otherwise creation fails and
        ' is wrapped below.
        Try

            ' Use Activator to create an instance of the class type with a private constructor 
            Return TryCast(Activator.CreateInstance(GetType(T), True), T)

        Catch ex As Exception
            Throw New InvalidOperationException($"Instance creation failed for {GetType(T).Name}.", ex)
        End Try
    End Function
End Class
End Namespace
