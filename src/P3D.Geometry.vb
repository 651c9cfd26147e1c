' Reads and writes the binary headers of the geometry chunks in a P3D chunk tree, and turns
' primitive groups and ground collision data into faces of an OBJ Model. Each chunk class pairs
' ReadHeader with a WriteHeader that uses the same field order, so what one writes the other reads
' back. Most list chunks store a UInt32 element count followed by the elements. A primitive group
' finds its vertex data in child chunks looked up by identifier and derives its vertex-type flags
' from which of those children exist. Its ConvertToOBJ appends positions, UVs and normals to the
' model, then emits faces that index them, and Environment gathers root chunks and their direct
' children from its loaded groups.
Imports Microsoft.DirectX

Partial Friend NotInheritable Class P3D

    Partial Public Class OldPrimGroupChunk : Inherits Chunk

        ''' <summary>
        ''' PrimitiveType is read and written as one of these raw values; ConvertToOBJ handles these
        ''' two and throws for any other value.
        ''' </summary>
        Public Enum _PrimitiveType As UInt32
            TriangleList = 0
            TriangleStrip = 1
        End Enum

        ''' <summary>
        ''' Computed from the children present rather than stored. A UV list count of 1, 2, 3 or 4
        ''' sets bit 1, 2, 4 or 8 respectively, and a count of zero or more than four sets none. Any
        ''' normal list adds 16, a colour list 32, a matrix list or palette 128, and a weight list
        ''' 256. Example: two UV lists plus a packed normal list give 2 + 16 + 8192 = 8210.
        ''' </summary>
        <System.ComponentModel.Description("Vertex Type")> _
        Public ReadOnly Property VertexType() As UInt32
            Get
                Dim Flags As Integer = 0
                Dim UVListCount As Integer = GetChildrenOfType(Of Chunk)(Chunk._Identifier.UVList).Length
                If UVListCount = 1 Then
                    Flags += 1
                ElseIf UVListCount = 2 Then
                    Flags += 2
                ElseIf UVListCount = 3 Then
                    Flags += 4
                ElseIf UVListCount = 4 Then
                    Flags += 8
                End If
                ' Or does not short-circuit, so both lookups always run; a packed or plain normal
                ' list sets the same bit.
                If GetChildOfType(Of Chunk)(Chunk._Identifier.PackedNormalList) IsNot Nothing Or GetChildOfType(Of Chunk)(Chunk._Identifier.NormalList) IsNot Nothing Then
                    Flags += 16
                End If
                If GetChildOfType(Of Chunk)(Chunk._Identifier.ColourList) IsNot Nothing Then
                    Flags += 32
                End If
                If GetChildOfType(Of Chunk)(Chunk._Identifier.MatrixList) IsNot Nothing Or GetChildOfType(Of Chunk)(Chunk._Identifier.MatrixPalette) IsNot Nothing Then
                    Flags += 128
                End If
                If GetChildOfType(Of Chunk)(Chunk._Identifier.WeightList) IsNot Nothing Then
                    Flags += 256
                End If
                ' Added unconditionally, so even a group with no optional lists reports 8192.
                Flags += 8192
                Return CUInt(Flags)
            End Get
        End Property

        ''' <summary>
        ''' Each getter returns whatever GetChildOfType finds for that identifier; ConvertToOBJ
        ''' tests the UV, normal and index results for Nothing before using them.
        ''' </summary>
        Public Function GetVertexShader() As VertexShaderChunk
            Return GetChildOfType(Of VertexShaderChunk)(Chunk._Identifier.VertexShader)
        End Function

        Public Function GetPositionList() As PositionListChunk
            Return GetChildOfType(Of PositionListChunk)(Chunk._Identifier.PositionList)
        End Function

        Public Function GetUVList() As UVListChunk
            Return GetChildOfType(Of UVListChunk)(Chunk._Identifier.UVList)
        End Function

        Public Function GetColourList() As ColourListChunk
            Return GetChildOfType(Of ColourListChunk)(Chunk._Identifier.ColourList)
        End Function

        Public Function GetIndexList() As IndexListChunk
            Return GetChildOfType(Of IndexListChunk)(Chunk._Identifier.IndexList)
        End Function

        Public Function GetNormalList() As NormalListChunk
            Return GetChildOfType(Of NormalListChunk)(Chunk._Identifier.NormalList)
        End Function

        Public Function GetMatrixList() As MatrixListChunk
            Return GetChildOfType(Of MatrixListChunk)(Chunk._Identifier.MatrixList)
        End Function

        Public Function GetMatrixPalette() As MatrixPaletteChunk
            Return GetChildOfType(Of MatrixPaletteChunk)(Chunk._Identifier.MatrixPalette)
        End Function

        Public Function GetWeightList() As WeightListChunk
            Return GetChildOfType(Of WeightListChunk)(Chunk._Identifier.WeightList)
        End Function


        ''' <summary>
        ''' Writes fields in the order ReadHeader consumes them. The vertex type and the three
        ''' counts come from the current property values, so they describe the children as they are
        ''' at write time. The writer is not disposed, which leaves the caller's stream open.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Version)
            WriteString(BW, ShaderName)
            BW.Write(PrimitiveType)

            BW.Write(VertexType)
            BW.Write(NumVertices)
            BW.Write(NumIndices)
            BW.Write(NumMatrices)
        End Sub

        ''' <summary>
        ''' Version, shader name and primitive type are stored. The vertex type and the three counts
        ''' are read only to be compared with the values this instance reports, and are then
        ''' dropped. A mismatch adds a warning and reading continues, so a header that disagrees
        ''' with its children never stops the load.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Version = BR.ReadUInt32()
            ShaderName = ReadString(BR, Warnings)
            PrimitiveType = BR.ReadUInt32()

            Dim VertexType As UInt32 = BR.ReadUInt32()
            Dim NumVertices As UInt32 = BR.ReadUInt32()
            Dim NumIndices As UInt32 = BR.ReadUInt32()
            Dim NumMatrices As UInt32 = BR.ReadUInt32()

            If VertexType <> Me.VertexType Then
                Warnings.Add("Vertex type differs from expected when reading old primitive group chunk header.")
            End If
            If NumVertices <> Me.NumVertices Then
                Warnings.Add("Number of vertices differs from expected when reading old primitive group chunk header.")
            End If
            If NumIndices <> Me.NumIndices Then
                Warnings.Add("Number of indices differs from expected when reading old primitive group chunk header.")
            End If
            If NumMatrices <> Me.NumMatrices Then
                Warnings.Add("Number of matrices differs from expected when reading old primitive group chunk header.")
            End If
        End Sub

        ''' <summary>
        ''' Appends this group's vertex data to the shared model and adds one face per triangle,
        ''' each tagged with the given groups and the shader name. Chunk indices are zero-based and
        ''' local to this group. Each OBJ index is therefore the model's list count captured before
        ''' appending, plus the local index, plus one. Example: if the model already holds 100
        ''' positions, local vertex 5 becomes position 106.
        ''' </summary>
        Public Sub ConvertToOBJ(ByVal OBJ As Model, ByVal ParamArray Groups() As String)
            ' Captured before anything is appended; reading the counts later would point every
            ' index past this group's own data.
            Dim BaseVertexCount As Integer = OBJ.VertexPositions.Count
            Dim BaseTextureCoordinateCount As Integer = OBJ.VertexTextureCoordinates.Count
            Dim BaseNormalCount As Integer = OBJ.VertexNormals.Count

            ' A position list child must be present, since its positions are iterated without a
            ' check; the UV, normal and index lists are optional.
            Dim PositionListChunk As PositionListChunk = GetPositionList()
            Dim UVListChunk As UVListChunk = GetUVList()
            Dim NormalListChunk As NormalListChunk = GetNormalList()
            Dim IndexListChunk As IndexListChunk = GetIndexList()

            ' Positions - load all
            For Each Position As Vector3 In PositionListChunk.Positions
                ' Positions and normals pass through FlipX, while UVs are copied unchanged.
                OBJ.VertexPositions.Add(New Model.VertexPosition(Position.FlipX()))
            Next

            ' Texture coordinates - load all
            If UVListChunk IsNot Nothing Then ' Some meshes don't have UVs.
                ' UVs and normals are later indexed with the same local index as positions, so
                ' each list is taken to hold one entry per position.
                For Each UV As Vector2 In UVListChunk.UVs
                    OBJ.VertexTextureCoordinates.Add(UV)
                Next
            End If

            ' Normals - load all
            If NormalListChunk IsNot Nothing Then
                For Each Normal As Vector3 In NormalListChunk.Normals
                    OBJ.VertexNormals.Add(Normal.FlipX())
                Next
            End If

            ' Without an index list, each position is used once in order, so the number of
            ' positions stands in for the index count.
            Dim IndexCount As Integer
            If IndexListChunk IsNot Nothing Then ' If there is a separate indexlist, count the indices in it
                IndexCount = IndexListChunk.Indices.Count
            Else ' If there is something else providing the indices, count the vertices
                IndexCount = PositionListChunk.Positions.Count
            End If
            ' Faces - load all
            If PrimitiveType = _PrimitiveType.TriangleList Then
                ' Steps three indices per triangle, so the index count is taken to be a multiple
                ' of three; for example, 6 indices give faces at F = 0 and F = 3.
                For F As Integer = 0 To IndexCount - 1 Step 3
                    ' Create a new face.
                    Dim Face As New Model.Face(OBJ, Groups, ShaderName)
                    ' Process vertices
                    For V As Integer = 0 To 3 - 1
                        ' Get the index of this vertex.
                        Dim VertexIndex As Integer
                        If IndexListChunk IsNot Nothing Then
                            ' F + 2 - V walks each triangle backwards as F+2, F+1, F, which
                            ' reverses the stored winding; for F = 3 the face uses indices 5, 4,
                            ' 3.
                            VertexIndex = IndexListChunk.Indices(F + 2 - V)
                        Else
                            VertexIndex = F + 2 - V ' This mimics the behaviour of pdgTriListIter::Advance.
                        End If

                        ' Create a new vertex.
                        ' All indices start at 1 in .obj files so we'll increment the values.
                        Dim Vertex As New Model.Vertex(Face, BaseVertexCount + VertexIndex + 1, _
                        0, 0, _
                        0)
                        ' Add optional texture coordinates and normals.
                        If UVListChunk IsNot Nothing Then
                            ' When the list is absent, the index keeps the value passed to the
                            ' constructor.
                            Vertex.TextureCoordinateIndex = BaseTextureCoordinateCount + VertexIndex + 1
                        End If
                        If NormalListChunk IsNot Nothing Then
                            Vertex.NormalIndex = BaseNormalCount + VertexIndex + 1
                        End If

                        ' Add the new vertex to the face.
                        Face.Vertices.Add(Vertex)
                    Next
                    ' Add the new face to the .obj face list.
                    OBJ.Faces.Add(Face)
                Next
            ElseIf PrimitiveType = _PrimitiveType.TriangleStrip Then
                ' Technically this is supposed to be UU.
                Dim Indices As New List(Of UInt32)
                ' After the first triangle, each step reads one new index A and pairs it with the
                ' last two entries of Indices. Those entries always hold the previous triangle's
                ' last two vertices in strip order. Indices grows by three per triangle and is
                ' only read from its end.
                Dim F As Integer = 0
                While F < IndexCount
                    ' A fresh array each iteration, because it is reversed in place and its values
                    ' feed the face built below.
                    Dim Tri(3 - 1) As UInt32 ' Three elements: A B C
                    ' The first triangle consumes three indices at once, which moves F to 3.
                    If F = 0 Then
                        If IndexListChunk IsNot Nothing Then
                            Tri(0) = IndexListChunk.Indices(F)
                            Tri(1) = IndexListChunk.Indices(F + 1)
                            Tri(2) = IndexListChunk.Indices(F + 2)
                        Else
                            Tri(0) = F
                            Tri(1) = F + 1
                            Tri(2) = F + 2
                        End If
                        F += 3
                    Else
                        ' Read A
                        Dim A As UInt32
                        If IndexListChunk IsNot Nothing Then
                            A = IndexListChunk.Indices(F)
                        Else
                            A = F
                        End If
                        ' Use B and C from the previous tri
                        Dim B As UInt32 = Indices(Indices.Count - 1)
                        Dim C As UInt32 = Indices(Indices.Count - 2)
                        ' Ordered C, B, A so the new triangle continues the strip: after a first
                        ' triangle (i0, i1, i2), index i3 gives (i1, i2, i3).
                        Tri(0) = C
                        Tri(1) = B
                        Tri(2) = A
                        F += 1
                    End If

                    ' Stored before the reversal below, so the next step's B and C come from strip
                    ' order rather than from the order the face is emitted in.
                    Indices.AddRange(Tri) ' Now save changes
                    ' F has already advanced, so an odd F flips the face. Tracing the strip: F = 3
                    ' after the first triangle emits (i2, i1, i0), then F = 4 emits (i1, i2, i3)
                    ' unflipped, then F = 5 emits (i4, i3, i2). This undoes the winding swap a
                    ' strip makes on every other triangle.
                    If F Mod 2 = 1 Then
                        Array.Reverse(Tri)
                    End If

                    ' And then convert to .obj format (same as above.)
                    Dim Face As New Model.Face(OBJ, Groups, ShaderName)
                    For T As Integer = 0 To 3 - 1
                        ' Uses the same offset rule as the triangle-list branch: base count plus
                        ' local index plus one.
                        Dim Vertex As New Model.Vertex(Face, BaseVertexCount + Tri(T) + 1, _
                                      0, 0, _
                                      0)
                        ' Add optional texture coordinates and normals.
                        If UVListChunk IsNot Nothing Then
                            Vertex.TextureCoordinateIndex = BaseTextureCoordinateCount + Tri(T) + 1
                        End If
                        If NormalListChunk IsNot Nothing Then
                            Vertex.NormalIndex = BaseNormalCount + Tri(T) + 1
                        End If
                        Face.Vertices.Add(Vertex)
                    Next
                    OBJ.Faces.Add(Face)
                End While
            Else
                ' Thrown after this group's positions, UVs and normals were already appended to
                ' the model, so a caller that catches it keeps those entries with no faces using
                ' them.
                Throw New Exception("Unsupported primitive type.")
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Extends the old header with four UInt32 fields written after the matrix count; the shared
    ''' fields keep the base class order.
    ''' </summary>
    Public Class PrimGroupChunk : Inherits OldPrimGroupChunk

        ''' <summary>
        ''' These four values are stored as read and written back unchanged; nothing in this code
        ''' interprets them.
        ''' </summary>
        <System.ComponentModel.Description("Memory Imaged")> _
        Public MemoryImaged As UInt32
        <System.ComponentModel.Description("Optimised")> _
        Public Optimized As UInt32
        <System.ComponentModel.Description("Vertex Animated")> _
        Public VertexAnimated As UInt32
        <System.ComponentModel.Description("Vertex Animated Mask")> _
        Public VertexAnimatedMask As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        ''' <summary>
        ''' Same layout as the base header with the four extra fields appended, which matches the
        ''' order ReadHeader below reads them.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Version)
            WriteString(BW, ShaderName)
            BW.Write(PrimitiveType)

            BW.Write(VertexType)
            BW.Write(NumVertices)
            BW.Write(NumIndices)
            BW.Write(NumMatrices)

            BW.Write(MemoryImaged)
            BW.Write(Optimized)
            BW.Write(VertexAnimated)
            BW.Write(VertexAnimatedMask)
        End Sub

        ''' <summary>
        ''' Unlike the base class, the vertex type and counts read here are discarded without
        ''' comparison, so this chunk type raises no mismatch warnings.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Version = BR.ReadUInt32()
            ShaderName = ReadString(BR, Warnings)

            PrimitiveType = BR.ReadUInt32()

            Dim VertexType As UInt32 = BR.ReadUInt32()
            Dim NumVertices As UInt32 = BR.ReadUInt32()
            Dim NumIndices As UInt32 = BR.ReadUInt32()
            Dim NumMatrices As UInt32 = BR.ReadUInt32()

            MemoryImaged = BR.ReadUInt32()
            Optimized = BR.ReadUInt32()
            VertexAnimated = BR.ReadUInt32()
            VertexAnimatedMask = BR.ReadUInt32()
        End Sub

    End Class

    ''' <summary>
    ''' Its header is only the vertex shader name, in the string format shared through ReadString
    ''' and WriteString.
    ''' </summary>
    Public Class VertexShaderChunk : Inherits Chunk

        <System.ComponentModel.Description("Vertex Shader Name")> _
        Public VertexShaderName As String

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            WriteString(BW, VertexShaderName)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            VertexShaderName = ReadString(BR, Warnings)
        End Sub

    End Class

    ''' <summary>
    ''' Layout is a 32-bit count followed by that many Vector3 values. The array constructor sets
    ''' the PositionList identifier itself, while the identifier constructor leaves Positions unset
    ''' until ReadHeader fills it.
    ''' </summary>
    Public Class PositionListChunk : Inherits Chunk

        Public Positions() As Vector3

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Positions() As Vector3)
            MyBase.New(ParentChunk, Chunk._Identifier.PositionList)
            Me.Positions = Positions
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            ' Length is an Integer and is written as four bytes, which ReadHeader reads back as a
            ' UInt32.
            BW.Write(Positions.Length)

            For P As Integer = 0 To Positions.Length - 1
                BW.Write(Positions(P))
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Dim NumElements As UInt32 = BR.ReadUInt32()
            Dim NewPositions As New List(Of Vector3)()
            ' NumElements - 1 mixes UInt32 and Integer and is evaluated as a signed Long, so a
            ' count of zero gives a bound of -1 and an empty array instead of wrapping.
            For I As Integer = 0 To NumElements - 1
                NewPositions.Add(BR.ReadVector3())
            Next
            ' Replaces the array rather than adding to it, so any positions assigned earlier are
            ' discarded.
            Positions = NewPositions.ToArray()
        End Sub

    End Class

    ''' <summary>
    ''' Uses the same count-then-Vector3 layout as PositionListChunk; ConvertToOBJ pairs normal k
    ''' with position k.
    ''' </summary>
    Public Class NormalListChunk : Inherits Chunk

        Public Normals() As Vector3

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Normals() As Vector3)
            MyBase.New(ParentChunk, Chunk._Identifier.NormalList)
            Me.Normals = Normals
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Normals.Length)

            For I As Integer = 0 To Normals.Length - 1
                BW.Write(Normals(I))
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Dim NumElements As UInt32 = BR.ReadUInt32()
            Dim NewNormals As New List(Of Vector3)
            For I As Integer = 0 To NumElements - 1
                NewNormals.Add(BR.ReadVector3())
            Next
            Normals = NewNormals.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Layout is the count, then the channel, then one pair of 32-bit floats per UV; the count
    ''' comes before the channel in both directions.
    ''' </summary>
    Public Class UVListChunk : Inherits Chunk

        ''' <summary>
        ''' Stored and written back as read; ConvertToOBJ does not consult it.
        ''' </summary>
        Public Channel As UInt32
        Public UVs() As Vector2

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Channel As UInt32, ByVal UVs() As Vector2)
            MyBase.New(ParentChunk, Chunk._Identifier.UVList)
            Me.Channel = Channel
            Me.UVs = UVs
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(UVs.Length)
            BW.Write(Channel)

            For I As Integer = 0 To UVs.Length - 1
                Dim UV As Vector2 = UVs(I)
                BW.Write(UV.X)
                BW.Write(UV.Y)
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Dim NumElements As UInt32 = BR.ReadUInt32()
            Channel = BR.ReadUInt32()
            Dim NewUVs As New List(Of Vector2)
            For I As Integer = 0 To NumElements - 1
                Dim U As Single = BR.ReadSingle()
                Dim V As Single = BR.ReadSingle()
                Dim ThisUV As New Vector2(U, V)
                NewUVs.Add(ThisUV)
            Next
            UVs = NewUVs.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Each colour takes four bytes, stored in B, G, R, A order.
    ''' </summary>
    Public Class ColourListChunk : Inherits Chunk

        Public Colours() As System.Drawing.Color

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Colours() As System.Drawing.Color)
            MyBase.New(ParentChunk, Chunk._Identifier.ColourList)
            Me.Colours = Colours
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Colours.Length)

            For C As Integer = 0 To Colours.Length - 1
                Dim Colour As System.Drawing.Color = Colours(C)
                ' Written in the same B, G, R, A byte order that ReadHeader expects.
                BW.Write(Colour.B)
                BW.Write(Colour.G)
                BW.Write(Colour.R)
                BW.Write(Colour.A)
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Dim NumElements As UInt32 = BR.ReadUInt32()
            Dim NewColours As New List(Of System.Drawing.Color)
            For I As Integer = 0 To NumElements - 1
                Dim B As Byte = BR.ReadByte()
                Dim G As Byte = BR.ReadByte()
                Dim R As Byte = BR.ReadByte()
                Dim A As Byte = BR.ReadByte()
                ' FromArgb takes alpha first, so the bytes are reordered: bytes 10, 20, 30, 255
                ' become R 30, G 20, B 10, A 255.
                Dim ThisColour As System.Drawing.Color = System.Drawing.Color.FromArgb(A, R, G, B)
                NewColours.Add(ThisColour)
            Next
            Colours = NewColours.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Each entry is four bytes held in a Color, read and written in the same B, G, R, A order as
    ''' ColourListChunk. This code only carries the bytes; its presence sets the 128 bit in the
    ''' parent's VertexType.
    ''' </summary>
    Public Class MatrixListChunk : Inherits Chunk

        Public Matrices() As Drawing.Color

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Matrices.Length)

            For M As Integer = 0 To Matrices.Length - 1
                Dim Matrix As Drawing.Color = Matrices(M)
                BW.Write(Matrix.B)
                BW.Write(Matrix.G)
                BW.Write(Matrix.R)
                BW.Write(Matrix.A)
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Dim NumElements As UInt32 = BR.ReadUInt32()
            Dim NewMatrices As New List(Of Drawing.Color)
            For I As Integer = 0 To NumElements - 1
                Dim B As Byte = BR.ReadByte()
                Dim G As Byte = BR.ReadByte()
                Dim R As Byte = BR.ReadByte()
                Dim A As Byte = BR.ReadByte()
                Dim ThisColor As Drawing.Color = Drawing.Color.FromArgb(A, R, G, B)
                NewMatrices.Add(ThisColor)
            Next
            Matrices = NewMatrices.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Layout is a count followed by 32-bit indices; ConvertToOBJ treats them as zero-based
    ''' positions local to the parent group.
    ''' </summary>
    Public Class IndexListChunk : Inherits Chunk

        Public Indices() As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Indices() As UInt32)
            MyBase.New(ParentChunk, Chunk._Identifier.IndexList)
            Me.Indices = Indices
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Indices.Length)

            For I As Integer = 0 To Indices.Length - 1
                Dim Index As UInt32 = Indices(I)
                BW.Write(Index)
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Dim NumElements As UInt32 = BR.ReadUInt32()
            Dim NewIndices As New List(Of UInt32)
            For I As Integer = 0 To NumElements - 1
                NewIndices.Add(BR.ReadUInt32())
            Next
            Indices = NewIndices.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' A count followed by UInt32 entries; its presence alone sets the 128 bit in the parent's
    ''' VertexType.
    ''' </summary>
    Public Class MatrixPaletteChunk : Inherits Chunk

        Public Matrices() As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Matrices.Length)

            For M As Integer = 0 To Matrices.Length - 1
                Dim Matrix As UInt32 = Matrices(M)
                BW.Write(Matrix)
            Next
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Dim NumElements As UInt32 = BR.ReadUInt32()
            Dim NewMatrices As New List(Of UInt32)
            For I As Integer = 0 To NumElements - 1
                NewMatrices.Add(BR.ReadUInt32())
            Next
            Matrices = NewMatrices.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' A count followed by Vector3 values; its presence sets the 256 bit in the parent's
    ''' VertexType.
    ''' </summary>
    Public Class WeightListChunk : Inherits Chunk

        Public Weights() As Vector3

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Weights() As Vector3)
            MyBase.New(ParentChunk, Chunk._Identifier.WeightList)
            Me.Weights = Weights
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Weights.Length)
            For I As Integer = 0 To Weights.Length - 1
                Dim Weight As Vector3 = Weights(I)
                BW.Write(Weight)
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Dim NumElements As UInt32 = BR.ReadUInt32()
            Dim NewWeights As New List(Of Vector3)
            For I As Integer = 0 To NumElements - 1
                NewWeights.Add(BR.ReadVector3())
            Next
            Weights = NewWeights.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Holds three counted lists, written in the order indices, positions, normals and read back by
    ''' ReadHeader in that same order.
    ''' </summary>
    Public Class GroundCollisionChunk : Inherits Chunk

        Public Indices() As UInt32
        Public Positions() As Vector3
        Public Normals() As Vector3


        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Indices.Length)
            For I As Integer = 0 To Indices.Length - 1
                BW.Write(Indices(I))
            Next
            BW.Write(Positions.Length)
            For I As Integer = 0 To Positions.Length - 1
                BW.Write(Positions(I))
            Next
            BW.Write(Normals.Length)
            For I As Integer = 0 To Normals.Length - 1
                BW.Write(Normals(I))
            Next
        End Sub

        ''' <summary>
        ''' Positions and normals are appended as stored, without FlipX, and each triangle keeps its
        ''' stored order I, I+1, I+2, unlike the primitive group conversion. Each face uses one
        ''' normal for all three vertices, chosen by triangle number: the triangle at I = 6 is the
        ''' third, so it uses normal BaseNormalCount + 3.
        ''' </summary>
        Public Sub ConvertToOBJ(ByVal OBJ As Model, ByVal ParamArray Groups() As String)
            '!!!THIS IS AN UNGODLY HACK. DO NOT HOLD IT AGAINST ME!!!
            Dim BaseVertexCount As Integer = OBJ.VertexPositions.Count
            ' Captured before appending, as in the primitive group conversion, so local indices
            ' map onto this chunk's own entries.
            Dim BaseNormalCount As Integer = OBJ.VertexNormals.Count

            ' Positions - load all
            For Each Position As Vector3 In Positions
                OBJ.VertexPositions.Add(New Model.VertexPosition(Position))
            Next
            ' Normals - load all
            For Each Normal As Vector3 In Normals
                OBJ.VertexNormals.Add(Normal)
            Next

            Dim I As Integer
            ' Indices are taken three at a time, and the normal list is expected to hold one entry
            ' per triangle rather than one per position.
            For I = 0 To Indices.Length - 1 Step 3
                Dim NewFace As New Model.Face(OBJ, Groups, Nothing)
                Dim V As Integer
                For V = 0 To 2
                    NewFace.Vertices.Add(New Model.Vertex(NewFace, _
                                         BaseVertexCount + Indices(I + V) + 1, _
                                         Nothing, _
                                         BaseNormalCount + I / 3 + 1, _
                                         0))
                Next
                OBJ.Faces.Add(NewFace)
            Next

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)

            Dim NumIndices As UInt32 = BR.ReadUInt32()
            Dim NewIndices As New List(Of UInt32)
            ' A zero count leaves each array empty, because the loop bound evaluates to -1.
            For I As Integer = 0 To NumIndices - 1
                NewIndices.Add(BR.ReadUInt32)
            Next
            Indices = NewIndices.ToArray()

            Dim NumPositions As UInt32 = BR.ReadUInt32()
            Dim NewPositions As New List(Of Vector3)
            For I As Integer = 0 To NumPositions - 1
                NewPositions.Add(BR.ReadVector3)
            Next
            Positions = NewPositions.ToArray

            Dim NumNormals As UInt32 = BR.ReadUInt32()
            Dim NewNormals As New List(Of Vector3)
            For I As Integer = 0 To NumNormals - 1
                NewNormals.Add(BR.ReadVector3)
            Next
            Normals = NewNormals.ToArray

        End Sub

    End Class

    ''' <summary>
    ''' A container whose data lives in its child. The vector constructor creates that
    ''' WallCollisionChunk child itself, while the identifier constructor adds no child.
    ''' </summary>
    Public Class WallCollisionContainerChunk : Inherits Chunk

        Public Function GetWallCollision() As WallCollisionChunk
            Return GetChildOfType(Of WallCollisionChunk)(Chunk._Identifier.WallCollision)
        End Function

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Start As Vector3, ByVal [End] As Vector3, ByVal Normal As Vector3)
            MyBase.New(ParentChunk, Chunk._Identifier.WallCollisionContainer)
            Children.Add(New WallCollisionChunk(Me, Start, [End], Normal))
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

    End Class

    ''' <summary>
    ''' The header is three Vector3 values, start, end and normal, in that order for both reading
    ''' and writing.
    ''' </summary>
    Public Class WallCollisionChunk : Inherits Chunk

        Public Start As Vector3
        Public [End] As Vector3
        Public Normal As Vector3

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Start)
            BW.Write([End])
            BW.Write(Normal)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Start = BR.ReadVector3()
            [End] = BR.ReadVector3()
            Normal = BR.ReadVector3()
        End Sub
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Start As Vector3, ByVal [End] As Vector3, ByVal Normal As Vector3)
            MyBase.New(ParentChunk, Chunk._Identifier.WallCollision)

            Me.Start = Start
            Me.End = [End]
            Me.Normal = Normal

        End Sub
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

    End Class

    ''' <summary>
    ''' Keeps the header as raw bytes. ReadHeader takes Length bytes, or fewer if the stream ends
    ''' first, and WriteHeader writes the array back unchanged, so an uninterpreted payload survives
    ''' a read and write.
    ''' </summary>
    Public Class DataChunk : Inherits Chunk

        Public Data As Byte()

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New IO.BinaryWriter(Stream)
            BW.Write(Data)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New IO.BinaryReader(Stream)
            Data = BR.ReadBytes(Length)
        End Sub
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier, ByVal Data As Byte())
            MyBase.New(ParentChunk, Identifier)
            Me.Data = Data
        End Sub
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

    End Class

    ''' <summary>
    ''' Records an exception tied to a chunk; its constructor calls the base constructor that takes
    ''' no data, so it does not set Data.
    ''' </summary>
    Public Class ErrorChunk : Inherits DataChunk

        Public Exception As Exception

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier, ByVal Exception As Exception)
            MyBase.New(ParentChunk, Identifier)
            Me.Exception = Exception
        End Sub

    End Class

    ''' <summary>
    ''' Adds nothing to DataChunk, so its payload is read and written as raw bytes.
    ''' </summary>
    Public Class UnknownChunk : Inherits DataChunk

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

    End Class

    Partial Public Class Environment : Implements IChunk

        ''' <summary>Gets the root chunks belonging to the given group.</summary>
        Public Function GetRoots(ByVal Group As String) As Chunk()
            ' ToArray copies the group's root list into a new array, so changing the returned
            ' array does not change the loaded group.
            Return LoadedGroups(Group).ToArray()
        End Function
        ''' <summary>Gets the root chunks of all groups.</summary>
        Public Function GetRoots() As Chunk()
            ' Concatenates the roots of every loaded group, in the order LoadedGroups.Values lists
            ' them; with no groups loaded the result is empty.
            Dim Roots As New List(Of Chunk)
            Dim I As Integer
            For I = 0 To LoadedGroups.Count - 1
                Dim J As Integer
                For J = 0 To LoadedGroups.Values(I).Count - 1
                    Roots.Add(LoadedGroups.Values(I)(J))
                Next J
            Next I
            Return Roots.ToArray()
        End Function
        ''' <summary>Gets a view of the children belonging to the given group.</summary>
        Public Function GetChildren(ByVal Group As String) As Chunk()
            ' Collects only the direct children of each root, in root order, not deeper
            ' descendants; if the group's roots have no children, the result is empty.
            Dim Roots As Chunk() = GetRoots(Group)

            ' Join all children into one list.
            Dim Children As New List(Of Chunk)
            Dim I As Integer
            For I = 0 To Roots.Count - 1
                Children.AddRange(Roots(I).Children)
            Next I

            Return Children.ToArray()
        End Function

    End Class

End Class
