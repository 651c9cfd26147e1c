' Stand-in for Managed DirectX 1.1 (Microsoft.DirectX.GraphicsStream): the locked part of a
' VertexBuffer, into which vertex structures are written as their bytes.
Imports System.Runtime.InteropServices

Public Class GraphicsStream
    Inherits IO.MemoryStream

    Friend Sub New(ByVal Buffer As Byte(), ByVal Offset As Integer, ByVal Count As Integer)
        MyBase.New(Buffer, Offset, Count, True)
    End Sub

    Public Overloads Sub Write(ByVal value As ValueType)
        Dim Bytes(Marshal.SizeOf(value) - 1) As Byte
        Dim Handle As GCHandle = GCHandle.Alloc(Bytes, GCHandleType.Pinned)
        Try
            Marshal.StructureToPtr(value, Handle.AddrOfPinnedObject(), False)
        Finally
            Handle.Free()
        End Try
        Write(Bytes, 0, Bytes.Length)
    End Sub
End Class
