' Copies each element of a list or array into its own unmanaged block, then builds an unmanaged
' array of pointers to those blocks, exposed through Ptr, for native code that takes an array of
' structure pointers. Dispose frees all of it.
Imports System.Runtime.InteropServices

Public Class PinArray(Of SomeType)
    Implements IDisposable

    Private m_ptr As IntPtr = IntPtr.Zero
    Private m_array() As IntPtr = Nothing
    Private Sub Initialize(ByVal data As IEnumerable(Of SomeType), ByVal count As Integer)
        If count <> 0 Then
            ' Every block is sized from the first element; an empty input allocates nothing, so
            ' Ptr stays zero and Count is 0.
            Dim size As Integer = Marshal.SizeOf(data(0))
            ReDim m_array(0 To count - 1)
            m_ptr = Marshal.AllocHGlobal(count * Marshal.SizeOf(m_array(0)))
            For i As Integer = 0 To count - 1
                m_array(i) = Marshal.AllocHGlobal(size)
                ' False because a new block holds no earlier contents to free.
                Marshal.StructureToPtr(data(i), m_array(i), False)
            Next i
            ' Pointers land in m_ptr in input order, one per element.
            Marshal.Copy(m_array, 0, m_ptr, count)
        End If
    End Sub
    Public Sub New(ByVal data As List(Of SomeType))
        Initialize(data, data.Count)
    End Sub
    Public Sub New(ByVal data() As SomeType)
        Initialize(data, data.Count)
    End Sub
    Public ReadOnly Property Ptr() As IntPtr
        Get
            Return m_ptr
        End Get
    End Property
    Public ReadOnly Property Count As Integer
        Get
            If IsNothing(m_array) Then
                Return 0
            Else
                Return m_array.Count
            End If
        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Since m_ptr is zeroed afterwards, a second Dispose call frees nothing.
        If m_ptr <> IntPtr.Zero Then
            For i As Integer = 0 To m_array.Count - 1
                ' Frees what StructureToPtr allocated for the element's strings and arrays first.
                Marshal.DestroyStructure(m_array(i), GetType(SomeType))
                Marshal.FreeHGlobal(m_array(i))
            Next
            Marshal.FreeHGlobal(m_ptr)
        End If
        m_ptr = IntPtr.Zero
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
