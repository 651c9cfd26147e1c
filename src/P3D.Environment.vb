' Keeps named groups of loaded root chunks and lets callers query them as if they were one parent
' chunk. Every LoadChunk overload ends in the one that files a chunk under a group, and Reset
' drops one group or all of them. The IChunk lookups walk each group and each root in it,
' delegating to the root's own child lookups. The result is that the environment's children are
' the children of all loaded roots.
Imports System.IO

Partial Friend NotInheritable Class P3D
    ''' <summary>
    ''' Lookup contract implemented by the environment, so code can search it the same way it
    ''' searches a single chunk.
    ''' </summary>
    Public Interface IChunk
        Function GetChildrenOfType(Of T As Chunk)(ByVal Type As Chunk._Identifier) As T()
        Function GetChildOfType(Of T As Chunk)(ByVal Type As Chunk._Identifier) As T
        Function GetChildrenOfType(Of T As NamedChunk)(ByVal Type As Chunk._Identifier, ByVal Name As String) As T()
        Function GetChildOfType(Of T As NamedChunk)(ByVal Type As Chunk._Identifier, ByVal Name As String) As T
        Function GetChildren() As Chunk()
    End Interface
    ''' <summary>
    ''' Adds bitmap access to the chunk lookups; CanGetBitmap exists so callers can check before
    ''' calling GetBitmap.
    ''' </summary>
    Public Interface IImageChunk
        Inherits IChunk
        Function GetBitmap() As Bitmap
        Sub SetBitmap(ByVal Bitmap As Bitmap)
        Function CanGetBitmap() As Boolean
    End Interface
    Partial Public Class Environment
        Implements IChunk

        ''' <summary>
        ''' Group name to root chunks in load order; names match case-insensitively, so "Car" and
        ''' "car" share one list.
        ''' </summary>
        Private LoadedGroups As New Dictionary(Of String, List(Of Chunk))(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Creates the group on first use and appends otherwise. The same chunk can be added twice
        ''' and will then be searched twice; the argument is returned unchanged.
        ''' </summary>
        Public Function LoadChunk(ByVal Chunk As Chunk, ByVal Group As String) As Chunk
            Dim c As List(Of P3D.Chunk)
            If LoadedGroups.ContainsKey(Group) Then
                c = LoadedGroups(Group)
            Else
                c = New List(Of P3D.Chunk)
                LoadedGroups.Add(Group, c)
            End If
            c.Add(Chunk)
            Return Chunk
        End Function

        ''' <summary>
        ''' Whatever LoadFile builds from the stream is filed under Group and returned.
        ''' </summary>
        Public Function LoadChunk(ByVal Stream As Stream, ByVal Group As String) As Chunk
            Dim Chunk As Chunk = LoadFile(Stream)
            Return LoadChunk(Chunk, Group)
        End Function

        Public Function LoadChunk(ByVal Path As String, ByVal Group As String) As Chunk
            ' The file is opened read-only, and the Using block closes it once loading returns or
            ' throws.
            Using fs As New FileStream(Path, FileMode.Open, FileAccess.Read)
                Return LoadChunk(fs, Group)
            End Using
        End Function

        Public Function LoadChunk(ByVal Path As String) As Chunk
            ' The group name is the file name with its extension, so "C:\art\car.p3d" is filed
            ' under "car.p3d".
            Return LoadChunk(Path, My.Computer.FileSystem.GetName(Path))
        End Function

        ''' <summary>
        ''' Only the children of each root are collected, never the roots themselves; with nothing
        ''' loaded the array is empty.
        ''' </summary>
        Public Function GetChildren() As Chunk() Implements IChunk.GetChildren
            Dim c As New List(Of Chunk)
            For i As Integer = 0 To LoadedGroups.Count - 1
                For j As Integer = 0 To LoadedGroups.Values(i).Count - 1
                    c.AddRange(LoadedGroups.Values(i)(j).Children)
                Next
            Next
            Return c.ToArray
        End Function

        Public Sub Reset(ByVal Group As String)
            ' A name that was never loaded is ignored rather than raising an error.
            If LoadedGroups.ContainsKey(Group) Then
                LoadedGroups.Remove(Group)
            End If
        End Sub

        Public Sub Reset()
            LoadedGroups.Clear()
        End Sub

        ''' <summary>
        ''' Returns the first match found, with groups taken in the dictionary's enumeration order
        ''' and roots in load order; returns Nothing when no root has a match.
        ''' </summary>
        Public Function GetChildOfType(Of T As Chunk)(ByVal Type As Chunk._Identifier) As T Implements IChunk.GetChildOfType
            For i As Integer = 0 To LoadedGroups.Count - 1
                For j As Integer = 0 To LoadedGroups.Values(i).Count - 1
                    Dim c As Chunk = LoadedGroups.Values(i)(j).GetChildOfType(Of T)(Type)
                    If c IsNot Nothing Then
                        Return c
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Like the lookup above, but on a match Group receives the stored key with its original
        ''' casing. On no match Group keeps its incoming value.
        ''' </summary>
        Public Function GetChildOfType(Of T As Chunk)(ByRef Group As String, ByVal Type As Chunk._Identifier) As T
            For i As Integer = 0 To LoadedGroups.Count - 1
                For j As Integer = 0 To LoadedGroups.Values(i).Count - 1
                    Dim c As Chunk = LoadedGroups.Values(i)(j).GetChildOfType(Of T)(Type)
                    If c IsNot Nothing Then
                        Group = LoadedGroups.Keys(i)
                        Return c
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Name is passed through to each root's named lookup; the first hit ends the search.
        ''' </summary>
        Public Function GetChildOfType(Of T As NamedChunk)(ByVal Type As Chunk._Identifier, ByVal Name As String) As T Implements IChunk.GetChildOfType
            For i As Integer = 0 To LoadedGroups.Count - 1
                For j As Integer = 0 To LoadedGroups.Values(i).Count - 1
                    Dim c As Chunk = LoadedGroups.Values(i)(j).GetChildOfType(Of T)(Type, Name)
                    If c IsNot Nothing Then
                        Return c
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' On a match, reports the owning group through Group as well; on no match Group is left as
        ''' it was.
        ''' </summary>
        Public Function GetChildOfType(Of T As NamedChunk)(ByRef Group As String, ByVal Type As Chunk._Identifier, ByVal Name As String) As T
            For i As Integer = 0 To LoadedGroups.Count - 1
                For j As Integer = 0 To LoadedGroups.Values(i).Count - 1
                    Dim c As Chunk = LoadedGroups.Values(i)(j).GetChildOfType(Of T)(Type, Name)
                    If c IsNot Nothing Then
                        Group = LoadedGroups.Keys(i)
                        Return c
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Concatenates each root's matches in search order, so the same chunk loaded twice appears
        ''' twice.
        ''' </summary>
        Public Function GetChildrenOfType(Of T As Chunk)(ByVal Type As Chunk._Identifier) As T() Implements IChunk.GetChildrenOfType
            Dim c As New List(Of T)
            For i As Integer = 0 To LoadedGroups.Count - 1
                For j As Integer = 0 To LoadedGroups.Values(i).Count - 1
                    c.AddRange(LoadedGroups.Values(i)(j).GetChildrenOfType(Of T)(Type))
                Next
            Next
            Return c.ToArray
        End Function

        ''' <summary>
        ''' Gathers the named matches from every root into one array, which is empty when no root
        ''' has any.
        ''' </summary>
        Public Function GetChildrenOfType(Of T As NamedChunk)(ByVal Type As Chunk._Identifier, ByVal Name As String) As T() Implements IChunk.GetChildrenOfType
            Dim c As New List(Of T)
            For i As Integer = 0 To LoadedGroups.Count - 1
                For j As Integer = 0 To LoadedGroups.Values(i).Count - 1
                    c.AddRange(LoadedGroups.Values(i)(j).GetChildrenOfType(Of T)(Type, Name))
                Next
            Next
            Return c.ToArray
        End Function
    End Class
End Class
