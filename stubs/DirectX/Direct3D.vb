' Stand-in for Managed DirectX 1.1 (Microsoft.DirectX.Direct3D). Direct3D does not run here: the
' device keeps the states and resources it is given and draws nothing.
Imports System.Drawing
Imports System.Runtime.InteropServices

Namespace Direct3D

    Public Class Device
        Public ReadOnly Property RenderState As New RenderStateManager
        Public ReadOnly Property SamplerState As New StateCollection(Of SamplerStateManager)
        Public ReadOnly Property Lights As New StateCollection(Of Light)
        Public ReadOnly Property Transform As New Transforms
        Public Property VertexFormat As VertexFormats

        Private ReadOnly TextureStages As New Dictionary(Of KeyValuePair(Of Integer, TextureStageStates), Integer)
        Private ReadOnly Textures As New Dictionary(Of Integer, BaseTexture)
        Private StreamSource As VertexBuffer

        Public Sub SetTextureStageState(ByVal stage As Integer, ByVal state As TextureStageStates, ByVal value As Integer)
            TextureStages(New KeyValuePair(Of Integer, TextureStageStates)(stage, state)) = value
        End Sub

        Public Sub SetTexture(ByVal stage As Integer, ByVal texture As BaseTexture)
            Textures(stage) = texture
        End Sub

        ''' <summary>
        ''' Keeps only the buffer and ignores streamNumber and offsetInBytes, which Direct3D uses to
        ''' bind the buffer to that stream at that offset.
        ''' </summary>
        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
            StreamSource = streamData
        End Sub

        ''' <summary>
        ''' Empty in this stub, as are Clear, BeginScene and EndScene below, whereas Direct3D draws
        ''' the primitives and clears the targets.
        ''' </summary>
        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
        End Sub

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub
    End Class

    Public Class RenderStateManager
        Public Lighting As Boolean
        Public TextureFactor As Integer
        Public AlphaBlendEnable As Boolean
        Public SourceBlend As Blend
        Public DestinationBlend As Blend
        Public FillMode As FillMode
        Public CullMode As Cull
    End Class

    Public Class SamplerStateManager
        Public MinFilter As TextureFilter
        Public MagFilter As TextureFilter
    End Class

    Public Class Light
        Public Property Type As LightType
        Public Property Diffuse As Color
        Public Property Ambient As Color
        Public Property Specular As Color
        Public Property Direction As Vector3
        Public Property Enabled As Boolean
    End Class

    ''' <summary>
    ''' Numbered states (sampler stages, lights); each is made on first use.
    ''' </summary>
    Public Class StateCollection(Of T As New)
        Private ReadOnly Items As New Dictionary(Of Integer, T)

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                If Not Items.ContainsKey(index) Then Items(index) = New T
                Return Items(index)
            End Get
        End Property
    End Class

    Public Class Transforms
        Public Projection As Matrix
        Public View As Matrix
        Public World As Matrix
    End Class

    Public MustInherit Class BaseTexture
    End Class

    Public Class Texture
        Inherits BaseTexture

        Private Image As Bitmap

        ''' <summary>
        ''' Keeps only the bitmap, whereas Direct3D creates a texture from its pixels in the given
        ''' pool.
        ''' </summary>
        Public Sub New(ByVal device As Device, ByVal image As Bitmap, ByVal usage As Usage, ByVal pool As Pool)
            Me.Image = image
        End Sub

        Public Sub Dispose()
            Image = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Holds numVerts vertices of the given structure type as bytes.
    ''' </summary>
    Public Class VertexBuffer
        Private Data As Byte()
        Private Locked As GraphicsStream

        Public Sub New(ByVal typeVertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
            ReDim Data(numVerts * Marshal.SizeOf(typeVertexType) - 1)
        End Sub

        ''' <summary>
        ''' Ignores flags. A sizeToLock of 0 gives an empty stream here, whereas Direct3D locks the
        ''' whole buffer for a size of 0.
        ''' </summary>
        Public Function Lock(ByVal offsetToLock As Integer, ByVal sizeToLock As Integer, ByVal flags As LockFlags) As GraphicsStream
            Locked = New GraphicsStream(Data, offsetToLock, sizeToLock)
            Return Locked
        End Function

        Public Sub Unlock()
            Locked.Dispose()
            Locked = Nothing
        End Sub

        Public Sub Dispose()
            Data = Nothing
        End Sub
    End Class

    Public NotInheritable Class Geometry
        Public Shared Function DegreeToRadian(ByVal degree As Single) As Single
            Return CSng(degree * Math.PI / 180)
        End Function
    End Class

    Public Enum Blend
        Zero
        One
        SourceAlpha
        InvSourceAlpha
    End Enum

    <Flags>
    Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum Cull
        None
    End Enum

    Public Enum FillMode
        WireFrame
        Solid
    End Enum

    Public Enum LightType
        Directional
    End Enum

    Public Enum LockFlags
        None
    End Enum

    Public Enum Pool
        Managed
    End Enum

    Public Enum PrimitiveType
        TriangleList
    End Enum

    Public Enum TextureArgument
        Current
        Diffuse
        TextureColor
        TFactor
    End Enum

    Public Enum TextureFilter
        Linear
    End Enum

    Public Enum TextureOperation
        Disable
        SelectArg1
        Modulate
    End Enum

    Public Enum TextureStageStates
        ColorOperation
        ColorArgument1
        ColorArgument2
        AlphaOperation
        AlphaArgument1
        AlphaArgument2
    End Enum

    Public Enum Usage
        None
    End Enum

    <Flags>
    Public Enum VertexFormats
        Position = 2
        Normal = &H10
        Diffuse = &H40
        Texture1 = &H100
    End Enum

End Namespace
