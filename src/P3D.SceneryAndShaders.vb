' Reads and writes the fixed header fields of several chunk kinds in a P3D tree: particle and
' billboard scenery, frame and multi controllers, light groups, history text, shaders with their
' typed parameters, and meshes. Each class overrides WriteHeader and ReadHeader as mirror images,
' so a field added to one must be added to the other at the same position, or every later field
' shifts. Named chunks call the base header at a fixed point that differs per class: after the
' version in the Old* chunks, before it in the multi controller and shader chunks. Shader
' parameters and mesh bounds live in the Children list, and string reads receive the chunk's
' Warnings collection. Vector3, used for mesh bounds, comes from the DirectX import.
Imports Microsoft.DirectX

Partial Friend NotInheritable Class P3D
#Region "Scenery"
#Region "OldBillboardPerspectiveInfoChunk"
    Partial Public Class OldBillboardPerspectiveInfoChunk
        Inherits Chunk

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        ''' <summary>
        ''' Writes Version then Perspective with no base header call, so this chunk carries no name.
        ''' ReadHeader must consume the same two values in the same order.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            With New IO.BinaryWriter(Stream)
                .Write(Version)
                .Write(Perspective)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            ' Length is not consulted. The two ReadUInt32 calls always consume exactly eight
            ' bytes, whatever the chunk length says.
            With New IO.BinaryReader(Stream)
                Version = .ReadUInt32
                Perspective = .ReadUInt32
            End With
        End Sub
    End Class
#End Region
#Region "OldParticleSystemChunk"
    ''' <summary>
    ''' Particle system header: a version, then whatever the NamedChunk base writes, then playback
    ''' settings and the emitter count. The flags are stored as 16-bit values, unlike the 32-bit
    ''' flags of OldBaseEmitterChunk.
    ''' </summary>
    Public Class OldParticleSystemChunk
        Inherits NamedChunk

#Region "Chunk Data"
        Public Version As UInt32
        <ComponentModel.Description("Frame Rate")> Public FrameRate As Single
        <ComponentModel.Description("Number of Anim Frames")> Public NumAnimFrames As UInt32
        <ComponentModel.Description("Number of OL Frames")> Public NumOLFrames As UInt32
        <ComponentModel.Description("Cycle Anim")> Public CycleAnim As UInt16 '0 or 1
        <ComponentModel.Description("Enable Sorting")> Public EnableSorting As UInt16 '0 or 1
        <ComponentModel.Description("Number of Emitters")> Public NumEmitters As UInt32
#End Region

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

#Region "Methods"
        ''' <summary>
        ''' The version must precede the base header here. ReadHeader relies on the same order,
        ''' reading Version before calling MyBase.ReadHeader.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            ' This writer and the base class write to the same stream in turn, so the bytes land
            ' in the order of the calls.
            With New IO.BinaryWriter(Stream)
                .Write(Version)
                MyBase.WriteHeader(Stream)
                .Write(FrameRate)
                .Write(NumAnimFrames)
                .Write(NumOLFrames)
                .Write(CycleAnim)
                .Write(EnableSorting)
                .Write(NumEmitters)
            End With
        End Sub

        ''' <summary>
        ''' After the base header the fields add up to 20 bytes: a Single, two UInt32 counts, two
        ''' UInt16 flags and a final UInt32 (4 + 4 + 4 + 2 + 2 + 4). The 4-byte Version before the
        ''' base header brings the total to 24 bytes.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            With New IO.BinaryReader(Stream)
                Version = .ReadUInt32
                MyBase.ReadHeader(Stream, Length)
                FrameRate = .ReadSingle
                NumAnimFrames = .ReadUInt32
                NumOLFrames = .ReadUInt32
                CycleAnim = .ReadUInt16
                EnableSorting = .ReadUInt16
                NumEmitters = .ReadUInt32
            End With
        End Sub
#End Region
    End Class
#End Region
#Region "OldSpriteEmitterChunk"
    ''' <summary>
    ''' Sprite emitter header: a version, the base header, a shader name string, two four-character
    ''' mode codes around an angle, and two texture-animation counts.
    ''' </summary>
    Public Class OldSpriteEmitterChunk
        Inherits NamedChunk

#Region "Chunk Data"
        Public Version As UInt32
        <ComponentModel.Description("Shader Name")> Public ShaderName As String
        <ComponentModel.Description("Angle Mode")> Public AngleMode As String 'FromRotation or RandomPerParticle
        Public Angle As Single
        <ComponentModel.Description("Texture Anim Mode")> Public TextureAnimMode As String 'PlayOnce, Cycle, PingPong or RandomPerParticle
        <ComponentModel.Description("Number of Texture Frames")> Public NumTextureFrames As UInt32
        <ComponentModel.Description("Texture Frame Rate")> Public TextureFrameRate As UInt32
#End Region

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

#Region "Methods"
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            With Writer
                .Write(Version)
                MyBase.WriteHeader(Stream)
                ' ShaderName goes through WriteString. The two mode fields use the four-character
                ' form that ReadFourCC reverses on reading.
                WriteString(Writer, ShaderName)
                .Write(AngleMode, 4, System.Text.Encoding.ASCII)
                .Write(Angle)
                .Write(TextureAnimMode, 4, System.Text.Encoding.ASCII)
                .Write(NumTextureFrames)
                .Write(TextureFrameRate)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                Version = .ReadUInt32
                MyBase.ReadHeader(Stream, Length)
                ' ReadString receives this chunk's Warnings collection, the same collection
                ' ShaderChunk.ReadHeader adds its own warnings to.
                ShaderName = ReadString(Reader, Warnings)
                AngleMode = ReadFourCC(Reader)
                Angle = .ReadSingle
                TextureAnimMode = ReadFourCC(Reader)
                NumTextureFrames = .ReadUInt32
                TextureFrameRate = .ReadUInt32
            End With
        End Sub
#End Region
    End Class
#End Region
#Region "OldBaseEmitterChunk"
    ''' <summary>
    ''' Base emitter header: two four-character codes for particle and generator type, then render
    ''' flags, limits and cohesion values, all after the version and the base header.
    ''' </summary>
    Public Class OldBaseEmitterChunk
        Inherits NamedChunk

#Region "Chunk Data"
        Public Version As UInt32
        <ComponentModel.Description("Particle Type")> Public ParticleType As String 'e.g. ViewAligned or CameraFacing
        <ComponentModel.Description("Generator Type")> Public GeneratorType As String
        <ComponentModel.Description("Z Test")> Public ZTest As UInt32 '0 or 1
        <ComponentModel.Description("Z Write")> Public ZWrite As UInt32 '0 or 1
        Public Fog As UInt32
        <ComponentModel.Description("Maximum Particles")> Public MaxParticles As UInt32
        <ComponentModel.Description("Infinite Life")> Public InfiniteLife As UInt32 '0 or 1
        <ComponentModel.Description("Rotational Cohesion")> Public RotationalCohesion As Single
        <ComponentModel.Description("Translational Cohesion")> Public TranslationalCohesion As Single
#End Region

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

#Region "Public Methods"
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            With New IO.BinaryWriter(Stream)
                .Write(Version)
                MyBase.WriteHeader(Stream)
                .Write(ParticleType, 4, System.Text.Encoding.ASCII)
                .Write(GeneratorType, 4, System.Text.Encoding.ASCII)
                ' After the two codes come five UInt32 values and two Singles, 28 bytes in all,
                ' read back in the same sequence by ReadHeader.
                .Write(ZTest)
                .Write(ZWrite)
                .Write(Fog)
                .Write(MaxParticles)
                .Write(InfiniteLife)
                .Write(RotationalCohesion)
                .Write(TranslationalCohesion)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                Version = .ReadUInt32
                MyBase.ReadHeader(Stream, Length)
                ParticleType = ReadFourCC(Reader)
                GeneratorType = ReadFourCC(Reader)
                ZTest = .ReadUInt32
                ZWrite = .ReadUInt32
                Fog = .ReadUInt32
                MaxParticles = .ReadUInt32
                InfiniteLife = .ReadUInt32
                RotationalCohesion = .ReadSingle
                TranslationalCohesion = .ReadSingle
            End With
        End Sub
#End Region
    End Class
#End Region
#Region "WorldEffectChunk"
    ''' <summary>
    ''' Carries a version and one string after the base header. The string is stored and written
    ''' back unchanged, with no interpretation here.
    ''' </summary>
    Public Class WorldEffectChunk
        Inherits NamedChunk

        Public Version As UInt32
        Public Unknown As String

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            With Writer
                .Write(Version)
                MyBase.WriteHeader(Stream)
                WriteString(Writer, Unknown)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                Version = .ReadUInt32
                MyBase.ReadHeader(Stream, Length)
                ' The string is read last, so any trailing bytes in the chunk beyond it are not
                ' consumed by this method.
                Unknown = ReadString(Reader, Warnings)
            End With
        End Sub
    End Class
#End Region
#Region "FrameControllerChunk"
    ''' <summary>
    ''' Frame controller header: a four-character play type, a frame offset, and two strings naming
    ''' the hierarchy and the animation it drives.
    ''' </summary>
    Public Class OldFrameControllerChunk
        Inherits NamedChunk

#Region "Chunk Data"
        Public Version As UInt32
        Public Type As String 'LOOP or ONCE
        <ComponentModel.Description("Frame Offset")> Public FrameOffset As Single
        <ComponentModel.Description("Hierarchy Name")> Public HierarchyName As String
        <ComponentModel.Description("Animation Name")> Public AnimationName As String
#End Region

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

#Region "Public Methods"
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            With Writer
                .Write(Version)
                MyBase.WriteHeader(Stream)
                .Write(Type, 4, System.Text.Encoding.ASCII)
                .Write(FrameOffset)
                ' Two strings follow each other directly. HierarchyName must come before
                ' AnimationName, as ReadHeader expects.
                WriteString(Writer, HierarchyName)
                WriteString(Writer, AnimationName)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                Version = .ReadUInt32
                MyBase.ReadHeader(Stream, Length)
                Type = ReadFourCC(Reader)
                FrameOffset = .ReadSingle
                HierarchyName = ReadString(Reader, Warnings)
                AnimationName = ReadString(Reader, Warnings)
            End With
        End Sub
#End Region
    End Class
#End Region
#Region "MultiControllerChunk"
    ''' <summary>
    ''' Unlike the Old* chunks, the base header comes first and the version follows it. The track
    ''' records themselves are held by MultiControllerTracksChunk.
    ''' </summary>
    Public Class MultiControllerChunk
        Inherits NamedChunk

#Region "Chunk Data"
        Public Version As UInt32
        Public Length As Single 'ms
        <ComponentModel.Description("Frame Rate")> Public Framerate As Single 'fps
        <ComponentModel.Description("Number of Tracks")> Public NumTracks As UInt32
#End Region

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

#Region "Overriden Methods"
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            With New IO.BinaryWriter(Stream)
                ' Base header first. Swapping this with the Version write would break files read
                ' by ReadHeader below.
                MyBase.WriteHeader(Stream)
                .Write(Version)
                .Write(Length)
                .Write(Framerate)
                .Write(NumTracks)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            With New IO.BinaryReader(Stream)
                MyBase.ReadHeader(Stream, Length)
                Version = .ReadUInt32
                ' Me. is required because the Length parameter, the byte length passed in, hides
                ' the Length field inside this method. Without it the Single would be assigned to
                ' the parameter and the field would stay unset.
                Me.Length = .ReadSingle
                Me.Framerate = .ReadSingle
                NumTracks = .ReadUInt32
            End With
        End Sub
#End Region
    End Class
#End Region
#Region "MultiControllerTracksChunk"
    ''' <summary>
    ''' Stores a count followed by that many Track records, with no base header, so it carries no
    ''' name of its own.
    ''' </summary>
    Public Class MultiControllerTracksChunk
        Inherits Chunk

#Region "Chunk Data"
        Public Tracks As New List(Of Track)
#End Region

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

#Region "Read-Only Properties"
        ''' <summary>
        ''' Derived from Tracks on every call, so the count written always matches the number of
        ''' records that follow it.
        ''' </summary>
        <ComponentModel.Description("Number of Tracks")> Public ReadOnly Property NumTracks() As UInt32
            Get
                Return Tracks.Count
            End Get
        End Property
#End Region
#Region "Overriden Methods"
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            With New IO.BinaryWriter(Stream)
                .Write(NumTracks)
                For Each Track As Track In Tracks
                    Track.Write(Stream)
                Next
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            With New IO.BinaryReader(Stream)
                ' This local hides the NumTracks property and holds the count read from the
                ' stream.
                Dim NumTracks As UInt32 = .ReadUInt32
                ' With a stored count of 0 the bound is 0 - 1. VB evaluates UInt32 minus an
                ' Integer literal as a Long, giving -1, so the body never runs.
                For Track As Integer = 0 To NumTracks - 1
                    Dim NewTrack As New Track
                    ' Each Track reads from the current stream position, so the records must be
                    ' contiguous. Me is passed so the track can hand this chunk's Warnings to
                    ' ReadString.
                    NewTrack.Read(Stream, Me)
                    ' Tracks are appended, so reading into a chunk that already has tracks keeps
                    ' the old ones ahead of the new.
                    Tracks.Add(NewTrack)
                Next
            End With
        End Sub
#End Region
#Region "Sub-Classes"
        ''' <summary>
        ''' One track record. Write and Read are mirror images: Name as a string, then StartTime,
        ''' EndTime and Scale as 32-bit floats.
        ''' </summary>
        Public Class Track
            Public Name As String
            <ComponentModel.Description("Start Time")> Public StartTime As Single
            <ComponentModel.Description("End Time")> Public EndTime As Single
            Public Scale As Single
#Region "Public Methods"
            Public Sub Write(ByVal Stream As System.IO.Stream)
                Dim Writer As New IO.BinaryWriter(Stream)
                With Writer
                    WriteString(Writer, Name)
                    .Write(StartTime)
                    .Write(EndTime)
                    .Write(Scale)
                End With
            End Sub

            Public Sub Read(ByVal Stream As System.IO.Stream, ByVal MultiControllerTracksChunk As MultiControllerTracksChunk)
                Dim Reader As New IO.BinaryReader(Stream)
                With Reader
                    Name = ReadString(Reader, MultiControllerTracksChunk.Warnings)
                    StartTime = .ReadSingle
                    EndTime = .ReadSingle
                    Scale = .ReadSingle
                End With
            End Sub
#End Region
        End Class
#End Region
    End Class
#End Region
#End Region
#Region "LightGroupChunk"
    ''' <summary>
    ''' Named list of light names: the base header, a 32-bit count, then one string per light.
    ''' </summary>
    Public Class LightGroupChunk
        Inherits NamedChunk

        ''' <summary>
        ''' Array fields start as Nothing, so Lights must be assigned before NumLights or
        ''' WriteHeader is used. ReadHeader assigns it.
        ''' </summary>
        Public Lights() As String

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        <ComponentModel.Description("Number of Lights")>
        Public ReadOnly Property NumLights() As UInt32
            Get
                ' Count is the LINQ extension over the array and equals its length.
                Return Lights.Count
            End Get
        End Property

#Region "Overriden Methods"
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            With Writer
                MyBase.WriteHeader(Stream)
                .Write(NumLights)
                ' With no lights, NumLights - 1 is a Long -1, so only the zero count is written.
                For Light As Integer = 0 To NumLights - 1
                    WriteString(Writer, Lights(Light))
                Next
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                MyBase.ReadHeader(Stream, Length)
                Dim ReadLights As New List(Of String)
                ' The count is read once. A For loop evaluates its upper bound before the first
                ' pass, so the stream moves past the count before any name is read. A count of 0
                ' yields -1 and no names are read.
                For Light As Integer = 0 To .ReadUInt32 - 1
                    ReadLights.Add(ReadString(Reader, Warnings))
                Next
                ' A new array replaces Lights, discarding anything it held before the read.
                Lights = ReadLights.ToArray
            End With
        End Sub
#End Region
    End Class
#End Region
#Region "HistoryChunk"
    ''' <summary>
    ''' Lines of text stored under a 16-bit count with no base header, unlike the 32-bit counts used
    ''' by the other list chunks here.
    ''' </summary>
    Public Class HistoryChunk
        Inherits Chunk

#Region "Chunk Data"
        Public History() As String
#End Region

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

#Region "Read-Only Properties"
        ''' <summary>
        ''' Count is narrowed to UInt16 to match the two-byte count written to the stream.
        ''' </summary>
        <ComponentModel.Description("Number of Lines")> Public ReadOnly Property NumLines() As UInt16
            Get
                Return History.Count
            End Get
        End Property
#End Region
#Region "Overriden Methods"
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            With Writer
                .Write(NumLines)
                For Line As Integer = 0 To NumLines - 1
                    WriteString(Writer, History(Line))
                Next
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                ' The locals History and NumLines hide the field and the property, which is why
                ' the field is assigned through Me.History at the end.
                Dim History As New List(Of String)
                Dim NumLines As UInt16 = .ReadUInt16
                ' For a stored count of 0, UInt16 minus an Integer literal gives Integer -1, so no
                ' lines are read and History becomes an empty array.
                For Line As Integer = 0 To NumLines - 1
                    History.Add(ReadString(Reader, Warnings))
                Next
                Me.History = History.ToArray
            End With
        End Sub
#End Region
    End Class
#End Region
#Region "ShaderChunk"
    ''' <summary>
    ''' Shader header plus its parameters. The parameters are child chunks of four typed kinds,
    ''' found and edited through the Get and Set helpers below.
    ''' </summary>
    Public Class ShaderChunk
        Inherits NamedChunk

#Region "Chunk Data"
        Public Version As UInt32 'Documented: 1; Maya: 1
        <ComponentModel.Description("Pure3D Device Driver Interface Shader Name")> Public PddiShaderName As String
        <ComponentModel.Description("Has Translucency")> Public HasTranslucency As UInt32
        <ComponentModel.Description("Vertex Needs")> Public VertexNeeds As UInt32
        <ComponentModel.Description("Vertex Mask")> Public VertexMask As UInt32
#End Region

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

#Region "Read-Only Properties"
        ''' <summary>
        ''' Counts every child, not only parameter chunks, so any child of another type also raises
        ''' the count that is written.
        ''' </summary>
        <ComponentModel.Description("Number of Parameters")> Public ReadOnly Property NumParams() As UInt32
            Get
                Return Children.Count
            End Get
        End Property
#End Region
#Region "Public Methods"
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            With Writer
                ' Base header first, then Version: the reverse of the Old* chunks, and ReadHeader
                ' follows the same order.
                MyBase.WriteHeader(Stream)
                .Write(Version)
                WriteString(Writer, PddiShaderName)
                .Write(HasTranslucency)
                .Write(VertexNeeds)
                .Write(VertexMask)
                ' The parameter count is written last and is computed from Children at the moment
                ' of writing.
                .Write(NumParams)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                MyBase.ReadHeader(Stream, Length)
                Version = .ReadUInt32
                PddiShaderName = ReadString(Reader, Warnings)
                HasTranslucency = .ReadUInt32
                VertexNeeds = .ReadUInt32
                VertexMask = .ReadUInt32
                ' The local hides the NumParams property, so Me.NumParams on the next line is the
                ' current child count.
                Dim NumParams As UInt32 = .ReadUInt32 'Reading complete, Children can accumulate
                ' A mismatch only adds a warning. The header still loads and reading continues.
                If NumParams <> Me.NumParams Then Warnings.Add("Number of parameters differs from expected when reading shader chunk header.")
            End With
        End Sub
#End Region
#Region "Texture"
        ''' <summary>
        ''' Filters by exact type, so a subclass of ShaderTextureParamChunk would be skipped. The
        ''' first child whose Param equals the argument wins, and Default is returned when none
        ''' matches or when there are no children.
        ''' </summary>
        Public Function GetTextureParam(ByVal Param As String, ByVal [Default] As String) As String
            Dim Textures = From child In Children
                           Where child.GetType Is GetType(ShaderTextureParamChunk)
                           Select DirectCast(child, ShaderTextureParamChunk)
            For Each Texture As ShaderTextureParamChunk In Textures
                If Texture.Param = Param Then Return Texture.Value
            Next
            Return [Default]
        End Function

        ''' <summary>
        ''' Updates the first matching child in place. Duplicates after it are left untouched.
        ''' </summary>
        Public Sub SetTextureParam(ByVal Param As String, ByVal Value As String)
            Dim Textures = From child In Children
                           Where child.GetType Is GetType(ShaderTextureParamChunk)
                           Select DirectCast(child, ShaderTextureParamChunk)
            For Each Texture As ShaderTextureParamChunk In Textures
                If Texture.Param = Param Then
                    Texture.Value = Value
                    Return
                End If
            Next
            ' Reached only when no child matched, because a match returns early. The new child is
            ' created with the texture identifier and raises NumParams by one.
            Children.Add(New ShaderTextureParamChunk(Me, Param, Value))
        End Sub
#End Region
#Region "Int"
        ''' <summary>
        ''' Same lookup rules as the texture getter: exact-type filter, first child with an equal
        ''' Param, Default otherwise.
        ''' </summary>
        Public Function GetIntParam(ByVal Param As String, ByVal [Default] As UInt32) As UInt32
            Dim Ints = From child In Children
                       Where child.GetType Is GetType(ShaderIntParamChunk)
                       Select DirectCast(child, ShaderIntParamChunk)
            For Each Int As ShaderIntParamChunk In Ints
                If Int.Param = Param Then Return Int.Value
            Next
            Return [Default]
        End Function

        ''' <summary>
        ''' Same update-or-append rule as SetTextureParam. A new ShaderIntParamChunk is appended
        ''' only when no int parameter has this Param.
        ''' </summary>
        Public Sub SetIntParam(ByVal Param As String, ByVal Value As UInt32)
            Dim Ints = From child In Children
                       Where child.GetType Is GetType(ShaderIntParamChunk)
                       Select DirectCast(child, ShaderIntParamChunk)
            For Each i As ShaderIntParamChunk In Ints
                If i.Param = Param Then
                    i.Value = Value
                    Return
                End If
            Next
            Children.Add(New ShaderIntParamChunk(Me, Param, Value))
        End Sub
#End Region
#Region "Float"
        ''' <summary>
        ''' Only ShaderFloatParamChunk children are searched, so an int parameter with the same
        ''' Param is ignored here.
        ''' </summary>
        Public Function GetFloatParam(ByVal Param As String, ByVal [Default] As Single) As Single
            Dim Floats = From child In Children
                         Where child.GetType Is GetType(ShaderFloatParamChunk)
                         Select DirectCast(child, ShaderFloatParamChunk)
            For Each Float As ShaderFloatParamChunk In Floats
                If Float.Param = Param Then Return Float.Value
            Next
            Return [Default]
        End Function

        ''' <summary>
        ''' Updates the first float parameter with this Param, or else appends a new one at the end
        ''' of Children.
        ''' </summary>
        Public Sub SetFloatParam(ByVal Param As String, ByVal Value As Single)
            Dim Floats = From child In Children
                         Where child.GetType Is GetType(ShaderFloatParamChunk)
                         Select DirectCast(child, ShaderFloatParamChunk)
            For Each Float As ShaderFloatParamChunk In Floats
                If Float.Param = Param Then
                    Float.Value = Value
                    Return
                End If
            Next
            Children.Add(New ShaderFloatParamChunk(Me, Param, Value))
        End Sub
#End Region
#Region "Colour"
        ''' <summary>
        ''' Returns the stored Color of the first colour parameter whose Param matches, otherwise
        ''' Default unchanged.
        ''' </summary>
        Public Function GetColourParam(ByVal Param As String, ByVal [Default] As System.Drawing.Color) As System.Drawing.Color
            Dim Colours = From child In Children
                          Where child.GetType Is GetType(ShaderColourParamChunk)
                          Select DirectCast(child, ShaderColourParamChunk)
            For Each Colour As ShaderColourParamChunk In Colours
                If Colour.Param = Param Then Return Colour.Value
            Next
            Return [Default]
        End Function

        ''' <summary>
        ''' Same update-or-append rule as the other setters. Appending places the new parameter
        ''' after all existing children.
        ''' </summary>
        Public Sub SetColourParam(ByVal Param As String, ByVal Value As Color)
            Dim Colours = From child In Children
                          Where child.GetType Is GetType(ShaderColourParamChunk)
                          Select DirectCast(child, ShaderColourParamChunk)
            For Each Colour As ShaderColourParamChunk In Colours
                If Colour.Param = Param Then
                    Colour.Value = Value
                    Return
                End If
            Next
            Children.Add(New ShaderColourParamChunk(Me, Param, Value))
        End Sub
#End Region
        ''' <summary>
        ''' Uses BaseType, so only classes that derive directly from ShaderParamChunk are returned.
        ''' The four parameter classes below all do. The result keeps the order of Children.
        ''' </summary>
        Public Function GetParams() As ShaderParamChunk()
            Dim Parameters = From child In Children
                             Where child.GetType.BaseType Is GetType(ShaderParamChunk)
                             Select DirectCast(child, ShaderParamChunk)
            Return Parameters.ToArray
        End Function
    End Class
    ''' <summary>
    ''' Common base for shader parameters. It holds the Param code and writes it as the first field
    ''' of every parameter header.
    ''' </summary>
    Public MustInherit Class ShaderParamChunk
        Inherits Chunk

        ''' <summary>
        ''' Used by the Set helpers to create a parameter in code with its identifier and code
        ''' already set.
        ''' </summary>
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier, ByVal Param As String)
            MyBase.New(ParentChunk, Identifier)
            Me.Param = Param
        End Sub
        ''' <summary>
        ''' Leaves Param unset, for ReadHeader to fill when a parameter is loaded from a stream.
        ''' </summary>
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        <ComponentModel.Description("Parameter")> Public Param As String

        ''' <summary>
        ''' The subclasses override this entirely and repeat the Param write rather than calling it,
        ''' so each one writes Param before its value.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            With New IO.BinaryWriter(Stream)
                .Write(Param, 4, System.Text.Encoding.ASCII)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                Param = ReadFourCC(Reader)
            End With
        End Sub
    End Class
#Region "ShaderTextureParamChunk"
    ''' <summary>
    ''' Texture parameter whose value is a string, written with WriteString after the Param code.
    ''' </summary>
    Public Class ShaderTextureParamChunk
        Inherits ShaderParamChunk

        Sub New(ByVal ParentChunk As Chunk, ByVal Param As String, ByVal Value As String)
            MyBase.New(ParentChunk, _Identifier.ShaderTextureParam, Param)
            Me.Value = Value
        End Sub
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Value As String

        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            With Writer
                .Write(Param, 4, System.Text.Encoding.ASCII)
                WriteString(Writer, Value)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                Param = ReadFourCC(Reader)
                Value = ReadString(Reader, Warnings)
            End With
        End Sub
    End Class
#End Region
#Region "ShaderIntParamChunk"
    ''' <summary>
    ''' Integer parameter: the Param code followed by one UInt32.
    ''' </summary>
    Public Class ShaderIntParamChunk
        Inherits ShaderParamChunk

        Sub New(ByVal ParentChunk As Chunk, ByVal Param As String, ByVal Value As UInt32)
            MyBase.New(ParentChunk, _Identifier.ShaderIntParam, Param)
            Me.Value = Value
        End Sub
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Value As UInt32

        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            With New IO.BinaryWriter(Stream)
                .Write(Param, 4, System.Text.Encoding.ASCII)
                .Write(Value)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                Param = ReadFourCC(Reader)
                Value = .ReadUInt32
            End With
        End Sub
    End Class
#End Region
#Region "ShaderFloatParamChunk"
    ''' <summary>
    ''' Float parameter: the Param code followed by one Single.
    ''' </summary>
    Public Class ShaderFloatParamChunk
        Inherits ShaderParamChunk

        Sub New(ByVal ParentChunk As Chunk, ByVal Param As String, ByVal Value As Single)
            MyBase.New(ParentChunk, _Identifier.ShaderFloatParam, Param)
            Me.Value = Value
        End Sub
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Value As Single

        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            With New IO.BinaryWriter(Stream)
                .Write(Param, 4, System.Text.Encoding.ASCII)
                .Write(Value)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                Param = ReadFourCC(Reader)
                Value = .ReadSingle
            End With
        End Sub
    End Class
#End Region
#Region "ShaderColourParamChunk"
    ''' <summary>
    ''' Colour parameter: the Param code followed by the colour packed as one signed 32-bit ARGB
    ''' value.
    ''' </summary>
    Public Class ShaderColourParamChunk
        Inherits ShaderParamChunk

        Sub New(ByVal ParentChunk As Chunk, ByVal Param As String, ByVal Value As System.Drawing.Color)
            MyBase.New(ParentChunk, _Identifier.ShaderColourParam, Param)
            Me.Value = Value
        End Sub
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Value As System.Drawing.Color

        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            With New IO.BinaryWriter(Stream)
                .Write(Param, 4, System.Text.Encoding.ASCII)
                ' ToArgb packs alpha, red, green and blue into one Int32. Opaque red is
                ' &HFFFF0000, stored little-endian by BinaryWriter as the bytes 00 00 FF FF.
                .Write(Value.ToArgb)
            End With
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            With Reader
                Param = ReadFourCC(Reader)
                ' FromArgb rebuilds the colour from those four bytes. The result carries no
                ' known-colour name, so Equals against a named colour such as Color.Red returns
                ' False even when the ARGB values match.
                Value = Color.FromArgb(.ReadInt32)
            End With
        End Sub
    End Class
#End Region
#End Region
#Region "MeshChunk"
    Partial Public Class MeshChunk
        Inherits NamedChunk

        Public Version As UInt32

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        ''' <summary>
        ''' Recomputes an axis-aligned box and a sphere over every position in the mesh's old-style
        ''' prim groups, replacing any earlier bounding children.
        ''' </summary>
        Public Sub UpdateBounds()
            ' The index advances only when nothing is removed, because Remove shifts later
            ' children down into the current slot.
            Dim Chunk As Integer = 0
            While Chunk < Children.Count
                If Children(Chunk).GetType Is GetType(BoundingBoxChunk) Or Children(Chunk).GetType Is GetType(BoundingSphereChunk) Then
                    Children.Remove(Children(Chunk))
                Else
                    Chunk += 1
                End If
            End While

            ' The zero vectors are placeholders. IsFirstVertex makes the first position overwrite
            ' all six extents, so negative-only meshes still get correct minima.
            Dim BoundingBoxMin As New Vector3(0, 0, 0)
            Dim BoundingBoxMax As New Vector3(0, 0, 0)
            Dim BoundingBoxCenter As New Vector3(0, 0, 0)
            Dim MaxRadius As Single = 0
            Dim IsFirstVertex As Boolean = True
            ' Only groups returned by GetOldPrimGroups contribute to the bounds.
            Dim Groups() As OldPrimGroupChunk = GetOldPrimGroups()

            For Each Group As OldPrimGroupChunk In Groups
                Dim PosList As PositionListChunk = Group.GetPositionList()
                For Each Pos As Vector3 In PosList.Positions
                    If IsFirstVertex OrElse Pos.X < BoundingBoxMin.X Then BoundingBoxMin.X = Pos.X
                    If IsFirstVertex OrElse Pos.Y < BoundingBoxMin.Y Then BoundingBoxMin.Y = Pos.Y
                    If IsFirstVertex OrElse Pos.Z < BoundingBoxMin.Z Then BoundingBoxMin.Z = Pos.Z

                    If IsFirstVertex OrElse Pos.X > BoundingBoxMax.X Then BoundingBoxMax.X = Pos.X
                    If IsFirstVertex OrElse Pos.Y > BoundingBoxMax.Y Then BoundingBoxMax.Y = Pos.Y
                    If IsFirstVertex OrElse Pos.Z > BoundingBoxMax.Z Then BoundingBoxMax.Z = Pos.Z

                    IsFirstVertex = False
                Next
            Next

            ' The centre is the box midpoint. For positions (0,0,0), (2,0,0) and (0,4,0), min is
            ' (0,0,0), max is (2,4,0) and the centre is (1,2,0).
            BoundingBoxCenter.X = (BoundingBoxMin.X + BoundingBoxMax.X) / 2
            BoundingBoxCenter.Y = (BoundingBoxMin.Y + BoundingBoxMax.Y) / 2
            BoundingBoxCenter.Z = (BoundingBoxMin.Z + BoundingBoxMax.Z) / 2

            ' A second pass is needed because the radius is measured from the box centre, which is
            ' known only after all positions are seen. In the example each point lies √5 ≈ 2.236
            ' from (1,2,0), so that becomes the radius.
            For Each Group As OldPrimGroupChunk In Groups
                Dim PosList As PositionListChunk = Group.GetPositionList()
                For Each Pos As Vector3 In PosList.Positions
                    Dim NewRadius As Single = (Pos - BoundingBoxCenter).Length
                    If NewRadius > MaxRadius Then MaxRadius = NewRadius
                Next
            Next

            ' With no positions at all, neither bounding chunk is added, so an empty mesh ends
            ' with no bounds rather than a zero box.
            If IsFirstVertex = False Then
                Children.Add(New BoundingBoxChunk(Me, BoundingBoxMin, BoundingBoxMax))
                Children.Add(New BoundingSphereChunk(Me, BoundingBoxCenter, MaxRadius))
            End If
        End Sub

        ''' <summary>
        ''' Replaces every prim group, old and new style, with one old-style triangle-list group per
        ''' material of the model. It then recomputes the bounds so they match the new geometry.
        ''' </summary>
        Public Sub LoadFromOBJ(ByVal OBJ As Model)
            Dim Chunk As Integer = 0
            While Chunk < Children.Count
                If Children(Chunk).GetType Is GetType(OldPrimGroupChunk) Or Children(Chunk).GetType Is GetType(PrimGroupChunk) Then
                    Children.Remove(Children(Chunk))
                Else
                    Chunk += 1
                End If
            End While

            For Each Material As String In OBJ.GetMaterials(True)
                ' A Nothing material gets an empty-string name, while the group's own LoadFromOBJ
                ' still receives the original value.
                Dim NewPrimGroup As New OldPrimGroupChunk(Me, 0, If(Material Is Nothing, "", Material), OldPrimGroupChunk._PrimitiveType.TriangleList)
                NewPrimGroup.LoadFromOBJ(OBJ, True, Material)
                Children.Add(NewPrimGroup)
            Next

            ' Must run after the groups are added. It also removes the bounding chunks left from
            ' the previous geometry.
            UpdateBounds()
        End Sub

#Region "Old Prim Groups"
        ''' <summary>
        ''' The local Children hides the inherited list, so the source is read through Me.Children.
        ''' A child is kept when IsType accepts it for either the OldPrimGroup or the PrimGroup
        ''' identifier together with the OldPrimGroupChunk type.
        ''' </summary>
        Public Function GetOldPrimGroups() As OldPrimGroupChunk()
            Dim Offset As Integer = 0
            Dim Children As New List(Of OldPrimGroupChunk)
            While Offset < Me.Children.Count
                Dim Child As Chunk = Me.Children(Offset)
                If Child.IsType(_Identifier.OldPrimGroup, GetType(OldPrimGroupChunk)) OrElse Child.IsType(_Identifier.PrimGroup, GetType(OldPrimGroupChunk)) Then Children.Add(Child)
                Offset += 1
            End While
            Return Children.ToArray
        End Function

        ''' <summary>
        ''' Rebuilds the group array on each access, so it reflects Children at that moment.
        ''' </summary>
        <ComponentModel.Description("Number of Primitive Groups")> Public ReadOnly Property NumPrimGroups() As UInt32
            Get
                Return GetOldPrimGroups.Length
            End Get
        End Property
#End Region
    End Class
#End Region
End Class
