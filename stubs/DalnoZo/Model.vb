' Replaces the maker's DalnoZo library (not available): the Wavefront OBJ model that the editor
' exports meshes to and imports them from, written from the editor's calls.
Imports System.Globalization
Imports System.IO
Imports Microsoft.DirectX

Public Class Model
    Public VertexPositions As New List(Of VertexPosition)
    Public VertexTextureCoordinates As New List(Of Vector2)
    Public VertexNormals As New List(Of Vector3)
    Public Faces As New List(Of Face)
    ''' <summary>
    ''' The material file the OBJ names, Nothing for none.
    ''' </summary>
    Public MTLLib As String

    Public Class VertexPosition
        Public Position As Vector3

        Public Sub New(ByVal Position As Vector3)
            Me.Position = Position
        End Sub
    End Class

    Public Class Face
        Public ReadOnly Model As Model
        Public Groups As String()
        ''' <summary>
        ''' Nothing for a face without material.
        ''' </summary>
        Public Material As String
        Public Vertices As New List(Of Vertex)

        Public Sub New(ByVal Model As Model, ByVal Groups As String(), ByVal Material As String)
            Me.Model = Model
            Me.Groups = Groups
            Me.Material = Material
        End Sub
    End Class

    ''' <summary>
    ''' Indices start at 1 as in OBJ files; 0 means none. A negative index counts back from the
    ''' end of the model's list at the time the vertex is made, as in OBJ files.
    ''' </summary>
    Public Class Vertex
        Public PositionIndex As Integer
        Public TextureCoordinateIndex As Integer
        Public NormalIndex As Integer

        ''' <summary>
        ''' The editor always passes 0 for Reserved.
        ''' </summary>
        Public Sub New(ByVal Face As Face, ByVal PositionIndex As Integer, ByVal TextureCoordinateIndex As Integer, ByVal NormalIndex As Integer, ByVal Reserved As Integer)
            Me.PositionIndex = If(PositionIndex < 0, Face.Model.VertexPositions.Count + 1 + PositionIndex, PositionIndex)
            Me.TextureCoordinateIndex = If(TextureCoordinateIndex < 0, Face.Model.VertexTextureCoordinates.Count + 1 + TextureCoordinateIndex, TextureCoordinateIndex)
            Me.NormalIndex = If(NormalIndex < 0, Face.Model.VertexNormals.Count + 1 + NormalIndex, NormalIndex)
        End Sub
    End Class

    ''' <summary>
    ''' Each material once, in the order of the faces; with IncludeNoMaterial also Nothing when a
    ''' face has no material.
    ''' </summary>
    Public Function GetMaterials(ByVal IncludeNoMaterial As Boolean) As IEnumerable(Of String)
        Return Faces.Select(Function(Face) Face.Material).Distinct.Where(Function(Material) IncludeNoMaterial OrElse Material IsNot Nothing)
    End Function

    ''' <summary>
    ''' Whether any (or with AllVertices every) vertex of the faces, or of those with Material when
    ''' SingleMaterial is set, has a normal; with NonZero a zero-length normal counts as none.
    ''' </summary>
    Public Function HasVertexNormals(Optional ByVal AllVertices As Boolean = False, Optional ByVal NonZero As Boolean = False, Optional ByVal SingleMaterial As Boolean = False, Optional ByVal Material As String = Nothing) As Boolean
        Return CheckVertices(AllVertices, SingleMaterial, Material, Function(Vertex) HasNormal(Vertex, NonZero))
    End Function

    Public Function HasTextureCoordinates(ByVal AllVertices As Boolean, ByVal SingleMaterial As Boolean, ByVal Material As String) As Boolean
        Return CheckVertices(AllVertices, SingleMaterial, Material, Function(Vertex) Vertex.TextureCoordinateIndex <> 0)
    End Function

    Private Function CheckVertices(ByVal AllVertices As Boolean, ByVal SingleMaterial As Boolean, ByVal Material As String, ByVal Test As Func(Of Vertex, Boolean)) As Boolean
        For Each Face In Faces
            If SingleMaterial = False OrElse NullAwareCompare(Face.Material, Material, True) Then
                For Each Vertex In Face.Vertices
                    If Test(Vertex) <> AllVertices Then Return Not AllVertices
                Next
            End If
        Next
        Return AllVertices
    End Function

    Private Function HasNormal(ByVal Vertex As Vertex, ByVal NonZero As Boolean) As Boolean
        Return Vertex.NormalIndex <> 0 AndAlso (Not NonZero OrElse VertexNormals(Vertex.NormalIndex - 1).Length <> 0)
    End Function

    ''' <summary>
    ''' Splits every face of more than three vertices into a fan of triangles, in place.
    ''' </summary>
    Public Sub ConvertFacesToTriangles()
        Dim Triangles As New List(Of Face)
        For Each Face In Faces
            For I As Integer = 1 To Face.Vertices.Count - 2
                Dim Triangle As New Face(Me, Face.Groups, Face.Material)
                Triangle.Vertices.AddRange({Face.Vertices(0), Face.Vertices(I), Face.Vertices(I + 1)})
                Triangles.Add(Triangle)
            Next
            If Face.Vertices.Count < 3 Then Triangles.Add(Face)
        Next
        Faces = Triangles
    End Sub

    ''' <summary>
    ''' Gives every vertex without a normal (or with a zero-length one) the normalised sum of the
    ''' normals of the faces that share its position; normals already there are kept.
    ''' </summary>
    Public Sub UpdateVertexNormals()
        Dim Sums(VertexPositions.Count - 1) As Vector3
        For Each Face In Faces
            ' Newell's method: the normal of a polygon of any size, counter-clockwise as in OBJ files.
            Dim Normal As New Vector3
            For I As Integer = 0 To Face.Vertices.Count - 1
                Dim A As Vector3 = VertexPositions(Face.Vertices(I).PositionIndex - 1).Position
                Dim B As Vector3 = VertexPositions(Face.Vertices((I + 1) Mod Face.Vertices.Count).PositionIndex - 1).Position
                Normal += New Vector3((A.Y - B.Y) * (A.Z + B.Z), (A.Z - B.Z) * (A.X + B.X), (A.X - B.X) * (A.Y + B.Y))
            Next
            For Each Vertex In Face.Vertices
                Sums(Vertex.PositionIndex - 1) += Normal
            Next
        Next
        Dim FirstIndex As Integer = VertexNormals.Count + 1
        VertexNormals.AddRange(Sums.Select(Function(Sum) Vector3.Normalize(Sum)))
        For Each Face In Faces
            For Each Vertex In Face.Vertices
                If Not HasNormal(Vertex, True) Then Vertex.NormalIndex = FirstIndex + Vertex.PositionIndex - 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads v, vt, vn, g, usemtl, mtllib and f lines; other lines are skipped. Faces take
    ''' "a", "a/b", "a//c" or "a/b/c" vertices.
    ''' </summary>
    Public Sub LoadOBJ(ByVal Path As String)
        Dim Groups As String() = {}
        Dim Material As String = Nothing
        For Each Line In File.ReadAllLines(Path)
            Dim Words As String() = Line.Split("#"c)(0).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If Words.Length = 0 Then Continue For
            Dim Rest As String = String.Join(" ", Words, 1, Words.Length - 1)
            Select Case Words(0)
                Case "v"
                    VertexPositions.Add(New VertexPosition(New Vector3(ParseSingle(Words(1)), ParseSingle(Words(2)), ParseSingle(Words(3)))))
                Case "vt"
                    VertexTextureCoordinates.Add(New Vector2(ParseSingle(Words(1)), If(Words.Length > 2, ParseSingle(Words(2)), 0)))
                Case "vn"
                    VertexNormals.Add(New Vector3(ParseSingle(Words(1)), ParseSingle(Words(2)), ParseSingle(Words(3))))
                Case "g"
                    Groups = Words.Skip(1).ToArray
                Case "usemtl"
                    Material = If(Rest = "", Nothing, Rest)
                Case "mtllib"
                    MTLLib = Rest
                Case "f"
                    Dim Face As New Face(Me, Groups, Material)
                    For Each Word In Words.Skip(1)
                        Dim Indices As String() = Word.Split("/"c)
                        Face.Vertices.Add(New Vertex(Face, Integer.Parse(Indices(0)), ParseIndex(Indices, 1), ParseIndex(Indices, 2), 0))
                    Next
                    Faces.Add(Face)
            End Select
        Next
    End Sub

    Private Shared Function ParseSingle(ByVal Text As String) As Single
        Return Single.Parse(Text, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ParseIndex(ByVal Indices As String(), ByVal Index As Integer) As Integer
        If Indices.Length <= Index OrElse Indices(Index) = "" Then Return 0
        Return Integer.Parse(Indices(Index))
    End Function

    ''' <summary>
    ''' Writes the lists, then the faces; a g or usemtl line comes wherever the groups or the
    ''' material change ("usemtl" alone for a face without material).
    ''' </summary>
    Public Sub SaveOBJ(ByVal Path As String)
        Using Writer As New StreamWriter(Path)
            If MTLLib IsNot Nothing Then Writer.WriteLine("mtllib " & MTLLib)
            For Each Position In VertexPositions
                Writer.WriteLine("v " & Number(Position.Position.X) & " " & Number(Position.Position.Y) & " " & Number(Position.Position.Z))
            Next
            For Each UV In VertexTextureCoordinates
                Writer.WriteLine("vt " & Number(UV.X) & " " & Number(UV.Y))
            Next
            For Each Normal In VertexNormals
                Writer.WriteLine("vn " & Number(Normal.X) & " " & Number(Normal.Y) & " " & Number(Normal.Z))
            Next
            Dim Groups As String = ""
            Dim Material As String = Nothing
            For Each Face In Faces
                If String.Join(" ", Face.Groups) <> Groups Then
                    Groups = String.Join(" ", Face.Groups)
                    Writer.WriteLine(("g " & Groups).Trim)
                End If
                If Not NullAwareCompare(Face.Material, Material, True) Then
                    Material = Face.Material
                    Writer.WriteLine(("usemtl " & Material).Trim)
                End If
                Writer.Write("f")
                For Each Vertex In Face.Vertices
                    Writer.Write(" " & Vertex.PositionIndex)
                    If Vertex.TextureCoordinateIndex <> 0 OrElse Vertex.NormalIndex <> 0 Then Writer.Write("/" & If(Vertex.TextureCoordinateIndex <> 0, CStr(Vertex.TextureCoordinateIndex), ""))
                    If Vertex.NormalIndex <> 0 Then Writer.Write("/" & Vertex.NormalIndex)
                Next
                Writer.WriteLine()
            Next
        End Using
    End Sub

    Private Shared Function Number(ByVal Value As Single) As String
        Return Value.ToString("R", CultureInfo.InvariantCulture)
    End Function
End Class
