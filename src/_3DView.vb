' Renders Pure3D geometry chunks in a Direct3D control and lets the user orbit and zoom with the
' mouse. Each LoadModel overload first releases earlier models and textures, then turns chunks
' into Model objects that each own a vertex buffer, recomputes the combined bounds, resets the
' zoom and draws. Shaders and textures are built on first request from LoadedFile and cached by
' name, so LoadedFile must be set before loading prim groups that name shaders. Process builds the
' camera from Radius, Centre and the shared RotX, RotY and Zoom, and the mouse handlers change
' those values and call Process again.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Class _3DView
    Inherits Direct3DControl

    ''' <summary>
    ''' Combined bounds filled by UpdateModelBounds. Radius also sets the default zoom, the near and
    ''' far planes and the mouse-wheel step.
    ''' </summary>
    Public Models As New List(Of Model)
    Public Radius As Single
    Public Centre As Vector3
    Public Min As Vector3
    Public Max As Vector3
    ''' <summary>
    ''' Rotation angles in radians. They and Zoom are Shared, so every instance of this view draws
    ''' with the same camera values.
    ''' </summary>
    Public Shared RotX As Single = 0
    Public Shared RotY As Single = 0
    Public Shared Zoom As Single
    Public LoadedFile As P3D.Chunk
    Public Shaders As New Dictionary(Of String, Shader)
    Public Textures As New Dictionary(Of String, Texture)

    ''' <summary>
    ''' Returns the cached shader for the name, or else finds a shader chunk of that name in
    ''' LoadedFile, builds it and caches it. A name with no matching chunk returns Nothing and is
    ''' not cached, so every later request searches again.
    ''' </summary>
    Public Function GetShader(ByVal Name As String) As Shader
        If Shaders.ContainsKey(Name) Then
            Return Shaders.Item(Name)
        End If
        Dim ShaderChunk As P3D.ShaderChunk = LoadedFile.GetChildOfType(Of P3D.ShaderChunk)(P3D.Chunk._Identifier.Shader, Name)
        If ShaderChunk IsNot Nothing Then
            Dim _Shader As New Shader(Me, ShaderChunk)
            Shaders.Add(Name, _Shader)
            Return _Shader
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same caching as GetShader. Each Texture holds a device texture, so the cache gives one
    ''' device texture per name no matter how many shaders use it.
    ''' </summary>
    Public Function GetTexture(ByVal Name As String) As Texture
        If Textures.ContainsKey(Name) Then
            Return Textures.Item(Name)
        End If
        Dim TextureChunk As P3D.TextureChunk = LoadedFile.GetChildOfType(Of P3D.TextureChunk)(P3D.Chunk._Identifier.Texture, Name)
        If TextureChunk IsNot Nothing Then
            Dim _Texture As New Texture(Me, TextureChunk)
            Textures.Add(Name, _Texture)
            Return _Texture
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' i = 0 seeds Min and Max from the first model, so values from an earlier load never leak in.
    ''' With no models both loops are skipped, Min and Max keep their previous values and Radius
    ''' ends at 0.
    ''' </summary>
    Public Sub UpdateModelBounds()
        Dim i As Integer = 0
        While i < Me.Models.Count
            If i = 0 OrElse Me.Models.Item(i).Min.X < Min.X Then Min.X = Me.Models.Item(i).Min.X
            If i = 0 OrElse Me.Models.Item(i).Min.Y < Min.Y Then Min.Y = Me.Models.Item(i).Min.Y
            If i = 0 OrElse Me.Models.Item(i).Min.Z < Min.Z Then Min.Z = Me.Models.Item(i).Min.Z
            If i = 0 OrElse Me.Models.Item(i).Max.X > Max.X Then Max.X = Me.Models.Item(i).Max.X
            If i = 0 OrElse Me.Models.Item(i).Max.Y > Max.Y Then Max.Y = Me.Models.Item(i).Max.Y
            If i = 0 OrElse Me.Models.Item(i).Max.Z > Max.Z Then Max.Z = Me.Models.Item(i).Max.Z
            i += 1
        End While

        ' Centre is the middle of the combined box. For example, Min (-2,0,0) and Max (4,2,0) give
        ' (1,1,0).
        Centre.X = (Min.X + Max.X) / 2
        Centre.Y = (Min.Y + Max.Y) / 2
        Centre.Z = (Min.Z + Max.Z) / 2

        ' The result is a sphere around the combined centre that holds every model's own bounding
        ' sphere.
        Radius = 0
        i = 0
        While i < Models.Count
            ' The farthest reach of each model from the combined centre is the distance to the
            ' model centre plus the model's radius. Example: model centre (3,0,0), radius 1,
            ' combined centre at the origin: d = 4.
            Dim d As Single = (Models(i).Centre - Centre).Length + Models(i).Radius
            If d > Radius Then Radius = d
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' The camera sits three radii from the centre. Radius 10 puts the eye at z = -30 in Process.
    ''' </summary>
    Public Sub SetDefaultZoom()
        Zoom = Radius * 3.0F
    End Sub

    ''' <summary>
    ''' Models and textures own device resources, so they are disposed before their collections are
    ''' cleared. Shaders hold only settings and texture references, so clearing them is enough.
    ''' </summary>
    Public Sub UnloadModels()
        For Each Model As Model In Models
            Model.Dispose()
        Next
        Models.Clear()
        Shaders.Clear()
        For Each Texture In Textures
            Texture.Value.Dispose()
        Next
        Textures.Clear()
    End Sub

    ''' <summary>
    ''' Each overload keeps this order. UpdateModelBounds must run before SetDefaultZoom, because
    ''' SetDefaultZoom reads Radius.
    ''' </summary>
    Public Sub LoadModel(ByVal GroundCollision As P3D.GroundCollisionChunk)
        Me.UnloadModels()
        Me.Models.Add(New Model(Me, GroundCollision))
        Me.UpdateModelBounds()
        Me.SetDefaultZoom()
        Me.Process()
    End Sub

    Public Sub LoadModel(ByVal OldPrimGroup As P3D.OldPrimGroupChunk)
        Me.UnloadModels()
        Me.Models.Add(New Model(Me, OldPrimGroup))
        Me.UpdateModelBounds()
        Me.SetDefaultZoom()
        Me.Process()
    End Sub

    ''' <summary>
    ''' A prim group whose Model constructor throws is skipped, and the remaining groups still load.
    ''' </summary>
    Public Sub LoadModel(ByVal Mesh As P3D.MeshChunk)
        Me.UnloadModels()
        For Each OldPrimGroup In Mesh.GetOldPrimGroups()
            Try
                Me.Models.Add(New Model(Me, OldPrimGroup))
            Catch ex As Exception
            End Try
        Next
        Me.UpdateModelBounds()
        Me.SetDefaultZoom()
        Me.Process()
    End Sub

    ''' <summary>
    ''' Gathers the prim groups of the mesh inside every static world mesh chunk into one scene.
    ''' Nothing is caught here, so a failing group ends the load after the earlier models have
    ''' already been unloaded.
    ''' </summary>
    Public Sub LoadModel(ByVal Pure3DFile As P3D.Pure3DFileChunk)
        Me.UnloadModels()
        For Each _StaticWorldMesh In Pure3DFile.GetChildrenOfType(Of P3D.StaticWorldMeshChunk)(P3D.Chunk._Identifier.StaticWorldMesh)
            For Each OldPrimGroup In _StaticWorldMesh.GetChildOfType(Of P3D.MeshChunk)(P3D.Chunk._Identifier.Mesh).GetOldPrimGroups()
                Me.Models.Add(New Model(Me, OldPrimGroup))
            Next
        Next
        Me.UpdateModelBounds()
        Me.SetDefaultZoom()
        Me.Process()
    End Sub

    ''' <summary>
    ''' Render settings read from a shader chunk's named parameters. A missing parameter falls back
    ''' to zero, or to an empty texture name.
    ''' </summary>
    Public Class Shader
        Private _3DView As _3DView
        Public Texture As Texture
        Public AlphaTest As Boolean
        Public BlendMode As UInt32
        Public Lit As Boolean
        Public Shininess As Single
        Public _2Sided As Boolean

        Public Sub New(ByVal _3DView As _3DView, ByVal ShaderChunk As P3D.ShaderChunk)
            Me._3DView = _3DView
            ' The texture comes through the view's cache, so shaders that name the same texture
            ' share one instance. It is Nothing when no texture chunk matches.
            Texture = _3DView.GetTexture(ShaderChunk.GetTextureParam("TEX", ""))
            ' Any nonzero ATST turns on alpha test, while LIT and 2SID count as true only when
            ' they are exactly 1.
            AlphaTest = If(ShaderChunk.GetIntParam("ATST", 0) = 0, False, True)
            BlendMode = ShaderChunk.GetIntParam("BLMD", 0)
            Lit = ShaderChunk.GetIntParam("LIT", 0) = 1
            Shininess = ShaderChunk.GetFloatParam("SHIN", 0)
            _2Sided = ShaderChunk.GetIntParam("2SID", 0) = 1

        End Sub

    End Class

    ''' <summary>
    ''' Wraps one device texture made from a texture chunk's bitmap. The view disposes it in
    ''' UnloadModels.
    ''' </summary>
    Public Class Texture
        Implements IDisposable

        Private _3DView As _3DView
        Public g As Direct3D.Texture

        Public Sub New(ByVal _3DView As _3DView, ByVal TextureChunk As P3D.TextureChunk)
            Me._3DView = _3DView
            ' The managed pool keeps a system copy, so Direct3D can restore the contents after a
            ' device reset.
            g = New Direct3D.Texture(_3DView.D3DDevice, TextureChunk.GetBitmap(), Usage.None, Pool.Managed)
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    g.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class

    Public Class Model
        Implements IDisposable

        Private _3DView As _3DView

        ''' <summary>
        ''' Vertex layout for the fixed-function pipeline. The field order of position, normal,
        ''' colour and UV matches the order Direct3D expects for these Format flags, and reordering
        ''' the fields would make the device misread the buffer.
        ''' </summary>
        Public Structure PositionNormalTexturedColored
            Dim Position As Vector3
            Dim Normal As Vector3
            Dim Color As Integer
            Dim UV As Vector2
            Public Shared ReadOnly Format As VertexFormats = VertexFormats.Texture1 Or VertexFormats.Diffuse Or VertexFormats.Normal Or VertexFormats.Position
        End Structure

        ''' <summary>
        ''' Triangle count. The buffer holds three vertices for each triangle.
        ''' </summary>
        Public PrimitiveCount As Integer
        Public VertexBuffer As VertexBuffer
        Public Centre As Vector3
        Public Radius As Single
        Public Min As Vector3
        Public Max As Vector3
        ''' <summary>
        ''' The source vertices before per-face expansion. They are used only for bounds, and the
        ''' buffer holds the expanded copies.
        ''' </summary>
        Public Vertices() As PositionNormalTexturedColored
        Public PrimitiveType As PrimitiveType

        ''' <summary>
        ''' All three start False, so Render draws nothing until a caller sets Solid or Wireframe.
        ''' </summary>
        Public Lighting As Boolean
        Public Solid As Boolean
        Public Wireframe As Boolean

        Public [Shader] As Shader

        ''' <summary>
        ''' Bounds start at zero, so an empty vertex array gives a zero box centred on the origin
        ''' with radius 0. The First flag then seeds the box from the first vertex.
        ''' </summary>
        Public Sub UpdateBounds()
            Min.X = 0
            Min.Y = 0
            Min.Z = 0
            Max.X = 0
            Max.Y = 0
            Max.Z = 0
            Dim First As Boolean = True
            For Each Vertex As PositionNormalTexturedColored In Vertices
                If First OrElse Vertex.Position.X < Min.X Then Min.X = Vertex.Position.X
                If First OrElse Vertex.Position.Y < Min.Y Then Min.Y = Vertex.Position.Y
                If First OrElse Vertex.Position.Z < Min.Z Then Min.Z = Vertex.Position.Z
                If First OrElse Vertex.Position.X > Max.X Then Max.X = Vertex.Position.X
                If First OrElse Vertex.Position.Y > Max.Y Then Max.Y = Vertex.Position.Y
                If First OrElse Vertex.Position.Z > Max.Z Then Max.Z = Vertex.Position.Z
                First = False
            Next

            Centre.X = (Min.X + Max.X) / 2
            Centre.Y = (Min.Y + Max.Y) / 2
            Centre.Z = (Min.Z + Max.Z) / 2

            ' Radius is the distance from the box centre to the farthest vertex. For example,
            ' vertices (0,0,0) and (2,0,0) give centre (1,0,0) and radius 1.
            Radius = 0
            Dim d As Single
            For Each Vertex As PositionNormalTexturedColored In Vertices
                d = (Vertex.Position - Centre).Length
                If d > Radius Then Radius = d
            Next
        End Sub

        ''' <summary>
        ''' Stage 0 multiplies the texture's colour and alpha by Colour, which is passed as the
        ''' texture factor, and stage 1 multiplies that result by the vertex diffuse colour. White
        ''' leaves the texture unchanged. Blending then mixes by the resulting alpha.
        ''' </summary>
        Public Sub RenderSolid(ByVal Colour As Color, ByVal Lighting As Boolean, ByVal Texture As Direct3D.Texture)
            _3DView.D3DDevice.RenderState.Lighting = Lighting
            _3DView.D3DDevice.RenderState.TextureFactor = Colour.ToArgb()

            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument1, CInt(TextureArgument.TextureColor))
            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument2, CInt(TextureArgument.TFactor))
            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.ColorOperation, CInt(TextureOperation.Modulate))

            _3DView.D3DDevice.SetTextureStageState(1, TextureStageStates.ColorArgument1, CInt(TextureArgument.Current))
            _3DView.D3DDevice.SetTextureStageState(1, TextureStageStates.ColorArgument2, CInt(TextureArgument.Diffuse))
            _3DView.D3DDevice.SetTextureStageState(1, TextureStageStates.ColorOperation, CInt(TextureOperation.Modulate))

            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaArgument1, CInt(TextureArgument.TextureColor))
            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaArgument2, CInt(TextureArgument.TFactor))
            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaOperation, CInt(TextureOperation.Modulate))

            _3DView.D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaArgument1, CInt(TextureArgument.Current))
            _3DView.D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaArgument2, CInt(TextureArgument.Diffuse))
            _3DView.D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaOperation, CInt(TextureOperation.Modulate))

            _3DView.D3DDevice.RenderState.AlphaBlendEnable = True
            _3DView.D3DDevice.RenderState.SourceBlend = Blend.SourceAlpha
            _3DView.D3DDevice.RenderState.DestinationBlend = Blend.InvSourceAlpha
            _3DView.D3DDevice.RenderState.FillMode = FillMode.Solid

            _3DView.D3DDevice.SetTexture(0, Texture)
            _3DView.D3DDevice.VertexFormat = PositionNormalTexturedColored.Format

            _3DView.D3DDevice.SetStreamSource(0, VertexBuffer, 0)
            _3DView.D3DDevice.DrawPrimitives(PrimitiveType, 0, PrimitiveCount)

            ' Stage 1 is switched off after drawing, so a later pass such as the wireframe runs
            ' with stage 0 alone.
            _3DView.D3DDevice.SetTextureStageState(1, TextureStageStates.ColorOperation, CInt(TextureOperation.Disable))
            _3DView.D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
        End Sub

        ''' <summary>
        ''' Colour and alpha come only from Colour through SelectArg1, so texture and vertex colours
        ''' are ignored, and blending is off. Lighting comes from the model's own Lighting field,
        ''' not from a parameter.
        ''' </summary>
        Public Sub RenderWireframe(ByVal Colour As Color)
            _3DView.D3DDevice.RenderState.Lighting = Lighting
            _3DView.D3DDevice.RenderState.TextureFactor = Colour.ToArgb()

            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument1, CInt(TextureArgument.TFactor))
            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.ColorOperation, CInt(TextureOperation.SelectArg1))
            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaArgument1, CInt(TextureArgument.TFactor))
            _3DView.D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaOperation, CInt(TextureOperation.SelectArg1))

            _3DView.D3DDevice.RenderState.AlphaBlendEnable = False
            _3DView.D3DDevice.RenderState.SourceBlend = Blend.One
            _3DView.D3DDevice.RenderState.DestinationBlend = Blend.Zero
            _3DView.D3DDevice.RenderState.FillMode = FillMode.WireFrame

            _3DView.D3DDevice.VertexFormat = PositionNormalTexturedColored.Format
            _3DView.D3DDevice.SetStreamSource(0, VertexBuffer, 0)
            _3DView.D3DDevice.DrawPrimitives(PrimitiveType, 0, PrimitiveCount)
        End Sub

        ''' <summary>
        ''' The solid pass draws first and the black wireframe goes on top of it. Without a shader,
        ''' the solid pass uses RGB 255,128,255 unlit with no texture.
        ''' </summary>
        Public Sub Render()
            If Solid Then
                If [Shader] IsNot Nothing Then
                    RenderSolid(Color.White, [Shader].Lit, If([Shader].Texture IsNot Nothing, [Shader].Texture.g, Nothing))
                Else
                    RenderSolid(Color.FromArgb(&HFF, &H80, &HFF), False, Nothing)
                End If
            End If
            If Wireframe Then
                RenderWireframe(Color.Black)
            End If
        End Sub

        ''' <summary>
        ''' Each face expands into three vertices of a non-indexed triangle list. For example, 2
        ''' faces give a 6-vertex buffer and PrimitiveCount 2. UVs are zero and no shader is set, so
        ''' a solid render uses the fallback colour.
        ''' </summary>
        Public Sub New(ByVal _3DView As _3DView, ByVal GroundCollision As P3D.GroundCollisionChunk)
            Me._3DView = _3DView

            ' The chunk computes Vertices and Faces from its lists on each access, so they are taken once.
            Dim SourceVertices() As P3D.Vertex = GroundCollision.Vertices, Faces() As uint16array3 = GroundCollision.PrimGroup.Faces
            Dim BufferSize As Integer = SourceVertices.Length
            Dim Vertices(BufferSize - 1) As PositionNormalTexturedColored
            Dim i As Integer
            For i = 0 To SourceVertices.Length - 1
                Dim _Vertex As P3D.Vertex = SourceVertices(i)
                Vertices(i).Position = New Vector3(_Vertex.Position.X, _Vertex.Position.Y, _Vertex.Position.Z)
                Vertices(i).Normal = New Vector3(_Vertex.Normal.X, _Vertex.Normal.Y, _Vertex.Normal.Z)
                ' Bytes in order B, G, R, A, read as an Int32 on a little-endian machine, give the
                ' packed 0xAARRGGBB colour that the Diffuse format uses.
                Vertices(i).Color = BitConverter.ToInt32(New Byte() {_Vertex.Colour.Blue, _Vertex.Colour.Green, _Vertex.Colour.Red, _Vertex.Colour.Alpha}, 0)
                Vertices(i).UV = New Vector2(0, 0)
            Next

            VertexBuffer = New VertexBuffer(GetType(PositionNormalTexturedColored), Faces.Length * 3, _3DView.D3DDevice, 0, PositionNormalTexturedColored.Format, Pool.Managed)
            Me.Vertices = Vertices
            PrimitiveCount = Faces.Length
            PrimitiveType = Direct3D.PrimitiveType.TriangleList

            ' Bounds come from the unexpanded source vertices, which hold the same positions as
            ' the buffer.
            Me.UpdateBounds()

            ' The lock covers faces × 3 × vertex size bytes. Face indices A, B and C pick source
            ' vertices, so an index past the vertex array throws.
            Dim VBPtr As GraphicsStream = VertexBuffer.Lock(0, Faces.Length * 3 * Marshal.SizeOf(GetType(PositionNormalTexturedColored)), LockFlags.None)
            Dim Face As uint16array3
            i = 0
            While (i < Faces.Length)
                Face = Faces(i)
                VBPtr.Write(Vertices(Face.A))
                VBPtr.Write(Vertices(Face.B))
                VBPtr.Write(Vertices(Face.C))
                i += 1
            End While
            VertexBuffer.Unlock()

        End Sub

        Public Sub New(ByVal _3DView As _3DView, ByVal OldPrimGroup As P3D.OldPrimGroupChunk)
            Me._3DView = _3DView

            ' The chunk computes Vertices and Faces from its lists on each access, so they are taken once.
            Dim SourceVertices() As P3D.Vertex = OldPrimGroup.Vertices, Faces() As uint16array3 = OldPrimGroup.TriangleList.Faces
            Dim BufferSize As Integer = SourceVertices.Length
            Dim Vertices(BufferSize - 1) As PositionNormalTexturedColored
            Dim i As Integer
            For i = 0 To SourceVertices.Length - 1
                Dim _Vertex As P3D.Vertex = SourceVertices(i)
                Vertices(i).Position = New Vector3(_Vertex.Position.X, _Vertex.Position.Y, _Vertex.Position.Z)
                Vertices(i).Normal = New Vector3(_Vertex.Normal.X, _Vertex.Normal.Y, _Vertex.Normal.Z)
                Vertices(i).Color = BitConverter.ToInt32(New Byte() {_Vertex.Colour.Blue, _Vertex.Colour.Green, _Vertex.Colour.Red, _Vertex.Colour.Alpha}, 0)
                ' Only the first UV set of each vertex is used.
                Vertices(i).UV = New Vector2(_Vertex.UV(0).U, _Vertex.UV(0).V)

            Next
            VertexBuffer = New VertexBuffer(GetType(PositionNormalTexturedColored), Faces.Length * 3, _3DView.D3DDevice, 0, PositionNormalTexturedColored.Format, Pool.Managed)
            Me.Vertices = Vertices
            PrimitiveCount = Faces.Length
            PrimitiveType = Direct3D.PrimitiveType.TriangleList

            Me.UpdateBounds()

            Dim VBPtr As GraphicsStream = VertexBuffer.Lock(0, Faces.Length * 3 * Marshal.SizeOf(GetType(PositionNormalTexturedColored)), LockFlags.None)
            Dim Face As uint16array3
            i = 0
            While (i < Faces.Length)
                Face = Faces(i)
                VBPtr.Write(Vertices(Face.A))
                VBPtr.Write(Vertices(Face.B))
                VBPtr.Write(Vertices(Face.C))
                i += 1
            End While
            VertexBuffer.Unlock()

            ' Set last, from the triangle list's shader name. If no chunk matches it stays
            ' Nothing, and Render uses the fallback colour.
            [Shader] = _3DView.GetShader(OldPrimGroup.TriangleList.Shader)
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The vertex buffer is released only on the first Dispose, and repeated calls do
            ' nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    VertexBuffer.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Reapplied on every reset. With culling off, both faces of each triangle draw, and the two
    ''' directional lights along +Z and -Z light the faces on either side. The base handler runs
    ''' after these states are set.
    ''' </summary>
    Protected Overrides Sub OnDeviceReset(ByVal Initialise As Boolean)
        D3DDevice.RenderState.CullMode = Cull.None
        D3DDevice.SamplerState(0).MinFilter = TextureFilter.Linear
        D3DDevice.SamplerState(0).MagFilter = TextureFilter.Linear

        D3DDevice.Lights(0).Type = LightType.Directional
        D3DDevice.Lights(0).Diffuse() = Color.White
        D3DDevice.Lights(0).Ambient() = Color.White
        D3DDevice.Lights(0).Specular() = Color.White
        D3DDevice.Lights(0).Direction() = New Vector3(0.0F, 0.0F, 1.0F)
        D3DDevice.Lights(0).Enabled = True

        D3DDevice.Lights(1).Type = LightType.Directional
        D3DDevice.Lights(1).Diffuse() = Color.White
        D3DDevice.Lights(1).Ambient() = Color.White
        D3DDevice.Lights(1).Specular() = Color.White
        D3DDevice.Lights(1).Direction() = New Vector3(0.0F, 0.0F, -1.0F)
        D3DDevice.Lights(1).Enabled = True


        MyBase.OnDeviceReset(Initialise)
    End Sub

    ''' <summary>
    ''' Models and textures are unloaded only when the device is being uninitialised. On an ordinary
    ''' loss they stay, backed by the managed pool.
    ''' </summary>
    Protected Overrides Sub OnDeviceLost(ByVal Uninitialise As Boolean)
        If Uninitialise Then Me.UnloadModels()
        MyBase.OnDeviceLost(Uninitialise)
    End Sub

    ''' <summary>
    ''' Nothing is drawn when the base Process returns False.
    ''' </summary>
    Public Sub Process()
        If Not MyBase.Process() Then Exit Sub

        ' The near and far planes scale with the scene. For example, radius 10 gives near 2 and
        ' far 800, and the aspect ratio follows the control's size.
        D3DDevice.Transform.Projection = Matrix.PerspectiveFovLH(Geometry.DegreeToRadian(45), CSng(Width / Height), Radius * 0.2F, Radius * 80)
        D3DDevice.Transform.View = Matrix.LookAtLH(New Vector3(0.0F, 0.0F, -Zoom), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 1.0F, 0.0F))
        ' With Direct3D's row-vector order, the scene centre moves to the origin first, then turns
        ' about Y by RotX and about X by RotY, so it spins about its own centre.
        D3DDevice.Transform.World = Matrix.Translation(-Centre) * Matrix.RotationY(RotX) * Matrix.RotationX(RotY)

        D3DDevice.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, Color.SkyBlue, 1.0F, 0)
        D3DDevice.BeginScene()
        For Each Model As Model In Models
            Model.Render()
        Next
        D3DDevice.EndScene()

        Present()
    End Sub

    ''' <summary>
    ''' Set only by a left-button press and cleared on left-button release.
    ''' </summary>
    Dim Dragging As Boolean
    Dim OldCursorPos As Point
    Private Sub _3DView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        OldCursorPos = Cursor.Position
        Dragging = True
        Me.Cursor = ImagePreview.DragCursor
    End Sub

    Private Sub _3DView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        Dragging = False
        Me.Cursor = ImagePreview.HoverCursor
    End Sub

    Private Sub _3DView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not Dragging Then Exit Sub
        ' Screen-space movement since the last event, where 100 pixels turn the view by 1 radian.
        ' OldCursorPos then moves forward, so each event applies only the new movement.
        Dim Diff As Point = Cursor.Position - New Size(OldCursorPos)
        _3DView.RotX -= CSng(Diff.X / 100.0F)
        _3DView.RotY -= CSng(Diff.Y / 100.0F)
        OldCursorPos = Cursor.Position
        Process()
    End Sub

    Private Sub _3DView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Process()
    End Sub

    Private Sub _3DView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Process()
        Me.Cursor = ImagePreview.HoverCursor
    End Sub

    Private Sub _3DView_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' One wheel notch (delta 120) moves the camera 10% of the radius. For example, radius 10
        ' and zoom 30 become zoom 29 after one forward notch.
        Zoom -= CSng(e.Delta / 120.0F) * (Radius * 0.1F)
        Process()
    End Sub


End Class
