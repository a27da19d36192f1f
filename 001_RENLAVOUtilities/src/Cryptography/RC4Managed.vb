' Implements the RC4 stream cipher over whole byte arrays, using a key copied at construction.
' Each Encrypt call rebuilds the 256-byte state from the key and then XORs the input with the
' generated keystream. Every call therefore starts the keystream afresh, and Decrypt is the same
' operation. Dispose zeroes and drops the key copy.
Namespace Cryptography
Public Class RC4Managed
    Implements IDisposable
    Private ReadOnly keyLength As Integer

    Private keyBytes As Byte()

    Private disposed As Boolean

    Sub New(ByVal key As Byte())
        If key Is Nothing Then Throw New ArgumentNullException("key")
        ' Cloning stops later changes to the caller's array from altering this key. An empty key
        ' is accepted here but makes the Mod in InitializeState divide by zero.
        Me.keyBytes = DirectCast(key.Clone(), Byte())
        Me.keyLength = key.Length
    End Sub

    Public Function Decrypt(ByVal inputBuffer As Byte()) As Byte()
        Return Me.Encrypt(inputBuffer)
    End Function

    Public Function Encrypt(ByVal inputBuffer As Byte()) As Byte()
        Dim state As Byte() = New Byte(255) {}
        Me.InitializeState(state)
        Return Me.Process(state, inputBuffer)
    End Function

    Private Sub InitializeState(ByRef state As Byte())
        Dim i As Integer
        For i = 0 To 255
            state(i) = CByte(i)
        Next

        Dim swapIndex As Integer = 0
        For j = 0 To 255
            ' Key scheduling example with key {1, 2}: j=0 gives swapIndex (0+0+1) Mod 256 = 1 and
            ' swaps state(0) with state(1), then j=1 gives (1+0+2) = 3.
            swapIndex = (swapIndex + state(j) + Me.keyBytes(j Mod Me.keyLength)) Mod 256
            Me.Swap(state, j, swapIndex)
        Next
    End Sub

    Private Sub Swap(ByRef a As Byte(), ByVal b As Integer, ByVal c As Integer)
        Dim temp As Byte = a(b)
        a(b) = a(c)
        a(c) = temp
    End Sub

    Private Function Process(ByRef state As Byte(), ByVal input As Byte()) As Byte()
        Dim output As Byte() = New Byte(input.Length - 1) {}
        Dim first As Integer = 0
        Dim second As Integer = 0

        For i = 0 To input.Length - 1
            first = (first + 1) Mod 256
            second = (second + state(first)) Mod 256
            Me.Swap(state, first, second)
            Dim keyIndex As Integer = (CInt(state(first)) + state(second)) Mod 256
            output(i) = CByte(CInt(input(i)) Xor CInt(state(keyIndex)))
        Next

        Return output
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed AndAlso disposing Then
            Array.Clear(Me.keyBytes, 0, Me.keyBytes.Length)
            Me.keyBytes = Nothing
        End If

        Me.disposed = True
    End Sub
End Class
End Namespace
