Imports Microsoft.DirectX

Partial Friend NotInheritable Class P3D

    Partial Class TextureGlyphListChunk
        ''' <summary>
        ''' One glyph record. Every field is 4 bytes in the file, in the order ReadHeader reads them.
        ''' </summary>
        Public Class Glyph
            Public TextureNum As UInt32
            Public BottomLeft As Vector2
            Public TopRight As Vector2
            Public LeftBearing As Single
            Public RightBearing As Single
            Public Width As Single
            Public Advance As Single
            Public Code As Int32
        End Class
    End Class

#Region "Geometry for the 3D preview"
    Public Structure Vertex
        Public Position As Vector3
        Public Normal As Vector3
        Public Colour As _Colour
        Public UV() As _UV

        Public Structure _Colour
            Public Red, Green, Blue, Alpha As Byte
            Public Sub New(ByVal Colour As Color)
                Red = Colour.R
                Green = Colour.G
                Blue = Colour.B
                Alpha = Colour.A
            End Sub
        End Structure

        Public Structure _UV
            Public U, V As Single
        End Structure
    End Structure

    ''' <summary>
    ''' One triangle as three indices into a vertex array.
    ''' </summary>
    Public Structure uint16array3
        Public A, B, C As UInt16
    End Structure

    Public Class FaceList
        Public Faces() As uint16array3
        Public Shader As String

        ''' <summary>
        ''' Takes the indices of a triangle list three at a time.
        ''' </summary>
        Public Sub New(ByVal Indices() As UInt32, ByVal Shader As String)
            ReDim Faces(Indices.Length \ 3 - 1)
            For F As Integer = 0 To Faces.Length - 1
                Faces(F) = New uint16array3 With {.A = Indices(3 * F), .B = Indices(3 * F + 1), .C = Indices(3 * F + 2)}
            Next
            Me.Shader = Shader
        End Sub
    End Class

    Partial Public Class GroundCollisionChunk

        ''' <summary>
        ''' One opaque white vertex per position. Normals are stored one per triangle, so each
        ''' vertex takes the normal of the last triangle that uses it.
        ''' </summary>
        Public ReadOnly Property Vertices As Vertex()
            Get
                Dim Result(Positions.Length - 1) As Vertex
                For I As Integer = 0 To Positions.Length - 1
                    Result(I).Position = Positions(I)
                    Result(I).Colour = New Vertex._Colour(Color.White)
                Next
                For I As Integer = 0 To Indices.Length - 1
                    Result(Indices(I)).Normal = Normals(I \ 3)
                Next
                Return Result
            End Get
        End Property

        Public ReadOnly Property PrimGroup As FaceList
            Get
                Return New FaceList(Indices, Nothing)
            End Get
        End Property

    End Class

    Partial Public Class OldPrimGroupChunk

        ''' <summary>
        ''' One vertex per position, with the normal, colour and first UV list where the group has
        ''' them. Without a colour list the vertices are opaque white.
        ''' </summary>
        Public ReadOnly Property Vertices As Vertex()
            Get
                Dim Positions() As Vector3 = GetPositionList().Positions
                Dim NormalList As NormalListChunk = GetNormalList()
                Dim ColourList As ColourListChunk = GetColourList()
                Dim UVList As UVListChunk = GetUVList()
                Dim Result(Positions.Length - 1) As Vertex
                For I As Integer = 0 To Positions.Length - 1
                    Result(I).Position = Positions(I)
                    If NormalList IsNot Nothing Then Result(I).Normal = NormalList.Normals(I)
                    Result(I).Colour = New Vertex._Colour(If(ColourList IsNot Nothing, ColourList.Colours(I), Color.White))
                    Dim UV As Vector2 = If(UVList IsNot Nothing, UVList.UVs(I), New Vector2(0, 0))
                    Result(I).UV = {New Vertex._UV With {.U = UV.X, .V = UV.Y}}
                Next
                Return Result
            End Get
        End Property

        ''' <summary>
        ''' The faces as a triangle list. Without an index list the positions are used in order, and
        ''' a strip gives one triangle for each index after the second, as in ConvertToOBJ.
        ''' </summary>
        Public ReadOnly Property TriangleList As FaceList
            Get
                Dim Indices() As UInt32
                If GetIndexList() IsNot Nothing Then
                    Indices = GetIndexList().Indices
                Else
                    ReDim Indices(GetPositionList().Positions.Length - 1)
                    For I As Integer = 0 To Indices.Length - 1
                        Indices(I) = I
                    Next
                End If
                If PrimitiveType = _PrimitiveType.TriangleStrip Then
                    Dim List As New List(Of UInt32)
                    For I As Integer = 2 To Indices.Length - 1
                        List.AddRange({Indices(I - 2), Indices(I - 1), Indices(I)})
                    Next
                    Indices = List.ToArray
                ElseIf PrimitiveType <> _PrimitiveType.TriangleList Then
                    Throw New Exception("Unsupported primitive type.")
                End If
                Return New FaceList(Indices, ShaderName)
            End Get
        End Property

    End Class
#End Region

End Class
