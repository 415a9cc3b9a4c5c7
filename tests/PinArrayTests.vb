Imports System.Runtime.InteropServices

Public Class PinArrayTests
    <Fact>
    Public Sub CopiesEachElementOutAndGivesTheirPointers()
        ' The ints 7, 8 and 9 go in, and Count matches the three elements.
        Using pinned As New PinArray(Of Integer)({7, 8, 9})
            Assert.Equal(3, pinned.Count)
            ' Ptr points at a table of pointers, one per element and IntPtr.Size apart, so each
            ' value is read through two steps: first the pointer at offset i times IntPtr.Size,
            ' then the Int32 it points to.
            Dim values = Enumerable.Range(0, 3).Select(Function(i) Marshal.ReadInt32(Marshal.ReadIntPtr(pinned.Ptr, i * IntPtr.Size)))
            Assert.Equal({7, 8, 9}, values)
            ' Disposing inside Using means End Using disposes a second time, so Dispose must
            ' tolerate repeated calls.
            pinned.Dispose()
            Assert.Equal(IntPtr.Zero, pinned.Ptr)
        End Using
        ' An empty list gives a zero Ptr and a Count of 0.
        Using empty As New PinArray(Of Integer)(New List(Of Integer))
            Assert.Equal(IntPtr.Zero, empty.Ptr)
            Assert.Equal(0, empty.Count)
        End Using
    End Sub
End Class
