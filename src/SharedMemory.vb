Imports System.IO.MemoryMappedFiles
''' <summary>
''' The named shared memory through which the author's ZJS program hears of the running apps. A
''' message is written as UTF-16 text from the start of the block, the rest of the block is zeros.
''' </summary>
Public Class SharedMemory
    Private Const Size As Integer = 1024
    Private Memory As MemoryMappedFile
    Private View As MemoryMappedViewAccessor

    ''' <summary>
    ''' Opens the named block, creating it when no one has yet.
    ''' </summary>
    Public Sub Open(ByVal Name As String)
        Memory = MemoryMappedFile.CreateOrOpen(Name, Size)
        View = Memory.CreateViewAccessor
    End Sub

    Public Sub Put(ByVal Message As String)
        ResetMemory()
        Dim Bytes() As Byte = Text.Encoding.Unicode.GetBytes(Message)
        View.WriteArray(0, Bytes, 0, Bytes.Length)
    End Sub

    Public Sub ResetMemory()
        View.WriteArray(0, New Byte(Size - 1) {}, 0, Size)
    End Sub
End Class
