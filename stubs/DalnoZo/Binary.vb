' Replaces the maker's DalnoZo library (not available): the BinaryReader and BinaryWriter
' extensions and the alignment rule the editor's file code calls, written from those calls.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.DirectX

Public Module BinaryReaderExtension

    <Extension()> _
    Public Function ReadVector2(ByVal Reader As BinaryReader) As Vector2
        Return New Vector2(Reader.ReadSingle, Reader.ReadSingle)
    End Function

    <Extension()> _
    Public Function ReadVector3(ByVal Reader As BinaryReader) As Vector3
        Return New Vector3(Reader.ReadSingle, Reader.ReadSingle, Reader.ReadSingle)
    End Function

    <Extension()> _
    Public Function ReadQuaternion(ByVal Reader As BinaryReader) As Quaternion
        Return New Quaternion(Reader.ReadSingle, Reader.ReadSingle, Reader.ReadSingle, Reader.ReadSingle)
    End Function
End Module

Public Module BinaryWriterExtension

    <Extension()> _
    Public Sub Write(ByVal Writer As BinaryWriter, ByVal Value As Vector2)
        Writer.Write(Value.X)
        Writer.Write(Value.Y)
    End Sub

    <Extension()> _
    Public Sub Write(ByVal Writer As BinaryWriter, ByVal Value As Vector3)
        Writer.Write(Value.X)
        Writer.Write(Value.Y)
        Writer.Write(Value.Z)
    End Sub

    <Extension()> _
    Public Sub Write(ByVal Writer As BinaryWriter, ByVal Value As Quaternion)
        Writer.Write(Value.X)
        Writer.Write(Value.Y)
        Writer.Write(Value.Z)
        Writer.Write(Value.W)
    End Sub

    ''' <summary>
    ''' Writes exactly Length bytes: the encoded text, cut off or padded with zeros.
    ''' </summary>
    <Extension()> _
    Public Sub Write(ByVal Writer As BinaryWriter, ByVal Value As String, ByVal Length As Integer, ByVal Encoding As Text.Encoding)
        Dim Bytes As Byte() = Encoding.GetBytes(Value)
        ReDim Preserve Bytes(Length - 1)
        Writer.Write(Bytes)
    End Sub

    ''' <summary>
    ''' One length byte, then the ASCII text and the zero padding that GetAlignSize gives for it.
    ''' </summary>
    <Extension()> _
    Public Sub WriteLengthedAlignedString(ByVal Writer As BinaryWriter, ByVal Value As String, ByVal Alignment As Integer, ByVal PadAligned As Boolean)
        Dim Bytes As Byte() = Text.Encoding.ASCII.GetBytes(Value)
        ReDim Preserve Bytes(Bytes.Length + BytesUtil.GetAlignSize(Bytes.Length, Alignment, PadAligned) - 1)
        Writer.Write(CByte(Bytes.Length))
        Writer.Write(Bytes)
    End Sub
End Module

Public NotInheritable Class BytesUtil

    ''' <summary>
    ''' The number of bytes that bring Length up to a multiple of Alignment, e.g. 3 for 5 and 4.
    ''' An aligned length needs none, or a whole Alignment with PadAligned.
    ''' </summary>
    Public Shared Function GetAlignSize(ByVal Length As Long, ByVal Alignment As Integer, ByVal PadAligned As Boolean) As Integer
        Dim Size As Integer = CInt(Alignment - Length Mod Alignment)
        If Size = Alignment AndAlso Not PadAligned Then Return 0
        Return Size
    End Function
End Class
