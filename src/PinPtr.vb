Imports System.Runtime.InteropServices

''' <summary>
''' Pins one object so native code can use its address. Keep the instance alive only for the native
''' call, then dispose it. Only reference types, such as arrays: a structure would be pinned as a boxed
''' copy, and what native code writes would never reach the caller's variable.
''' </summary>
Public Class PinPtr(Of SomeType As Class)
    Implements IDisposable

    Private disposedValue As Boolean = False        ' To detect redundant calls
    Private m_handle As GCHandle = New GCHandle()   ' Pinned handle

    Public ReadOnly Property Ptr() As IntPtr
        Get
            ' For an array such as Byte(), this is the address of element 0. It stays valid only
            ' until Dispose.
            Return m_handle.AddrOfPinnedObject()
        End Get
    End Property
    Public Sub New(ByRef data As SomeType)
        m_handle = GCHandle.Alloc(data, GCHandleType.Pinned)
    End Sub
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                m_handle.Free()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
