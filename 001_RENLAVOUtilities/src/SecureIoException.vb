' Defines an IOException subtype whose instances come from shared factory functions. Each factory
' passes a fixed numeric key to ResourceStrings.hb and uses the returned string as the message, so
' no message text is stored in this class. All but two factories take no arguments and build a
' plain exception. WrapException and WrapIOException instead attach a caught exception as the
' inner exception, which keeps the original cause and stack trace available. None of the factories
' throws; callers throw the returned object themselves. Both constructors are Friend, so code
' outside the assembly cannot create instances.
Partial Friend NotInheritable Class SecureIoException
    Inherits System.IO.IOException

    Friend Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Friend Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Friend Shared Function CreateError1() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798177))
    End Function

    Friend Shared Function CreateTruncatedError() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798034))
    End Function

    Friend Shared Function CreateError3() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798850))
    End Function

    Friend Shared Function CreateMalformedVarintError() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798748))
    End Function

    Friend Shared Function CreateError5() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798757))
    End Function

    Friend Shared Function CreateError6() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798701))
    End Function

    Friend Shared Function WrapException(ByVal inner As Exception) As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798635), inner)
    End Function

    Friend Shared Function WrapIOException(ByVal inner As Exception) As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798545), inner)
    End Function

    Friend Shared Function CreateError7() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798578))
    End Function

    Friend Shared Function CreateError8() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013798513))
    End Function

    Friend Shared Function CreateError9() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013797346))
    End Function

    Friend Shared Function CreateError10() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013797220))
    End Function

    Friend Shared Function CreateError11() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013797099))
    End Function

    Friend Shared Function CreateError12() As SecureIoException
        Return New SecureIoException(ResourceStrings.hb(1013796942))
    End Function

End Class
