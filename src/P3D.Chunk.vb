' Keeps one registry of chunk classes and one of display names, both keyed by chunk identifier,
' and reads and writes the nested, length-prefixed chunk tree of P3D streams. LoadFile checks the
' stream signature and hands the root to LoadSubChunk. LoadSubChunk reads an identifier, uses
' CreateChunk to build the registered class through reflection, and lets Chunk.Read parse the
' header and recurse through ReadChildren back into LoadSubChunk. A chunk that throws while
' reading is replaced by an ErrorChunk, so its parent keeps loading. Write produces the same
' layout, and Clone round-trips a chunk through memory.
Partial Friend NotInheritable Class P3D

#Region "Registered types"

    ''' <summary>
    ''' Maps each identifier to the Chunk subclass that CreateChunk instantiates. Entries go in
    ''' through SetChunkType, so each identifier has at most one class, and GetChunkType falls back
    ''' to UnknownChunk for identifiers with no entry.
    ''' </summary>
    Private Shared ChunkTypes As New Dictionary(Of Chunk._Identifier, Type)
    ''' <summary>
    ''' Holds human-readable names for identifiers, separate from the class registry. An identifier
    ''' can have a name without a registered class, or the reverse.
    ''' </summary>
    Private Shared ChunkTypeNames As New Dictionary(Of Chunk._Identifier, String)

    ''' <summary>
    ''' Because SetTypeName replaces an existing entry, listing an identifier twice here keeps only
    ''' the last name given.
    ''' </summary>
    Private Shared Sub SetDefaultChunkTypeNames()
        SetTypeName(Chunk._Identifier.Texture, "Texture")
        SetTypeName(Chunk._Identifier.TextureGlyphList, "Texture Glyph List")
        SetTypeName(Chunk._Identifier.Image, "Image")
        SetTypeName(Chunk._Identifier.ImageData, "Image Data")
        SetTypeName(Chunk._Identifier.TextureGroup, "Texture Group")
        SetTypeName(Chunk._Identifier.LightGroup, "Light Group")
        SetTypeName(Chunk._Identifier.Shader, "Shader")
        SetTypeName(Chunk._Identifier.Scenegraph, "Scenegraph")
        SetTypeName(Chunk._Identifier.Camera, "Camera")
        SetTypeName(Chunk._Identifier.Mesh, "Mesh")
        SetTypeName(Chunk._Identifier.StaticWorldMesh, "Static World Mesh")
        SetTypeName(Chunk._Identifier.ExportInfo, "Export Info")
        SetTypeName(Chunk._Identifier.Light, "Light")
        SetTypeName(Chunk._Identifier.GameAttr, "Game Attr")
        SetTypeName(Chunk._Identifier.ParticleSystem, "Particle System")
        SetTypeName(Chunk._Identifier.OldParticleSystem, "Old Particle System")
        SetTypeName(Chunk._Identifier.FrontendProject, "Frontend Project")
        SetTypeName(Chunk._Identifier.Sprite, "Sprite")
        SetTypeName(Chunk._Identifier.TextureFont, "Texture Font")
        SetTypeName(Chunk._Identifier.ExpressionGroup, "Expression Group")
        SetTypeName(Chunk._Identifier.ExpressionMixer, "Expression Mixer")
        SetTypeName(Chunk._Identifier.Animation, "Animation")
        SetTypeName(Chunk._Identifier.Skeleton, "Skeleton")
        SetTypeName(Chunk._Identifier.Skeleton2, "Skeleton 2")
        SetTypeName(Chunk._Identifier.FrameController, "Frame Controller")
        SetTypeName(Chunk._Identifier.OldFrameController, "Old Frame Controller")
        SetTypeName(Chunk._Identifier.MultiController, "Multi Controller")
        SetTypeName(Chunk._Identifier.MultiController2, "Multi Controller 2")
        SetTypeName(Chunk._Identifier.CompositeDrawable, "Composite Drawable")
        SetTypeName(Chunk._Identifier.CompositeDrawable2, "Composite Drawable 2")
        SetTypeName(Chunk._Identifier.CompositeDrawableSkinList, "Composite Drawable Skin List")
        SetTypeName(Chunk._Identifier.CompositeDrawablePropList, "Composite Drawable Prop List")
        SetTypeName(Chunk._Identifier.CompositeDrawableEffectList, "Composite Drawable Effect List")
        SetTypeName(Chunk._Identifier.Skin, "Skin")
        SetTypeName(Chunk._Identifier.Locator, "Locator")
        SetTypeName(Chunk._Identifier.HitAndRunLocator, "Hit & Run Locator")
        SetTypeName(Chunk._Identifier.FrontendTextBible, "Frontend Text Bible")
        SetTypeName(Chunk._Identifier.FrontendLanguage, "Frontend Language")
        SetTypeName(Chunk._Identifier.BillboardQuadGroup, "Billboard Quad Group")
        SetTypeName(Chunk._Identifier.OldBillboardQuadGroup, "Old Billboard Quad Group")
        SetTypeName(Chunk._Identifier.History, "History")
        SetTypeName(Chunk._Identifier.MeshStats, "Mesh Stats")
        SetTypeName(Chunk._Identifier.GroundCollision, "Ground Collision")
        SetTypeName(Chunk._Identifier.WallCollisionContainer, "Wall Collision Container")
        SetTypeName(Chunk._Identifier.WallCollision, "Wall Collision")
        SetTypeName(Chunk._Identifier.UnknownObjectEffects, "Unknown Object Effects")
        SetTypeName(Chunk._Identifier.WorldMesh, "World Mesh")
        SetTypeName(Chunk._Identifier.StaticMeshCollision, "Static Mesh Collision")
        SetTypeName(Chunk._Identifier.PhysicsObject, "Physics Object")
        SetTypeName(Chunk._Identifier.CollisionObject, "Collision Object")
        SetTypeName(Chunk._Identifier.CollisionVolumeOwner, "Collision Volume Owner")
        SetTypeName(Chunk._Identifier.CollisionVolumeOwnerName, "Collision Volume Owner Name")
        SetTypeName(Chunk._Identifier.CollisionVolume, "Collision Volume")
        SetTypeName(Chunk._Identifier.CollisionAABB, "Collision AABB")
        SetTypeName(Chunk._Identifier.CollisionOBB, "Collision OBB")
        SetTypeName(Chunk._Identifier.CollisionVector, "Collision Vector")
        SetTypeName(Chunk._Identifier.CollisionSphere, "Collision Sphere")
        SetTypeName(Chunk._Identifier.CollisionObjectAttribute, "Collision Object Attribute")
        SetTypeName(Chunk._Identifier.IntersectionLocator, "Intersection Locator")
        SetTypeName(Chunk._Identifier.BreakableWorldProp2, "Breakable World Prop 2")
        SetTypeName(Chunk._Identifier.PathNode, "Path Node")
        SetTypeName(Chunk._Identifier.WorldEffect, "World Effect")
        SetTypeName(Chunk._Identifier.DynamicMesh, "Dynamic World Mesh")
        SetTypeName(Chunk._Identifier.StaticWorldProp, "Static World Prop")
        SetTypeName(Chunk._Identifier.Trigger, "Trigger")
        SetTypeName(Chunk._Identifier.BreakableWorldProp, "Breakable World Prop")
        SetTypeName(Chunk._Identifier.OldPrimGroup, "Old Primitive Group")
        SetTypeName(Chunk._Identifier.BBox, "Bounding Box")
        SetTypeName(Chunk._Identifier.BSphere, "Bounding Sphere")
        SetTypeName(Chunk._Identifier.RenderStatus, "Render Status")
        SetTypeName(Chunk._Identifier.VertexShader, "Vertex Shader")
        SetTypeName(Chunk._Identifier.PositionList, "Position List")
        SetTypeName(Chunk._Identifier.PackedNormalList, "Packed Normal List")
        SetTypeName(Chunk._Identifier.NormalList, "Normal List")
        SetTypeName(Chunk._Identifier.UVList, "UV List")
        SetTypeName(Chunk._Identifier.IndexList, "Index List")
        SetTypeName(Chunk._Identifier.MatrixList, "Matrix List")
        SetTypeName(Chunk._Identifier.MatrixPalette, "Matrix Palette")
        SetTypeName(Chunk._Identifier.WeightList, "Weight List")
        SetTypeName(Chunk._Identifier.OldScenegraphRoot, "Old Scenegraph Root")
        SetTypeName(Chunk._Identifier.OldScenegraphBranch, "Old Scenegraph Branch")
        SetTypeName(Chunk._Identifier.OldScenegraphTransform, "Old Scenegraph Transform")
        SetTypeName(Chunk._Identifier.OldScenegraphDrawable, "Old Scenegraph Drawable")
        SetTypeName(Chunk._Identifier.OldScenegraphSortOrder, "Old Scenegraph Sort Order")
        SetTypeName(Chunk._Identifier.ShaderTextureParam, "Shader Texture Parameter")
        SetTypeName(Chunk._Identifier.ShaderIntParam, "Shader Integer Parameter")
        SetTypeName(Chunk._Identifier.ShaderFloatParam, "Shader Float Parameter")
        SetTypeName(Chunk._Identifier.ShaderColourParam, "Shader Colour Parameter")
        SetTypeName(Chunk._Identifier.SkeletonJoint, "Skeleton Joint")
        SetTypeName(Chunk._Identifier.SkeletonJointMirrorMap, "Skeleton Joint Mirror Map")
        SetTypeName(Chunk._Identifier.SkeletonJointBonePreserve, "Skeleton Joint Bone Preserve")
        SetTypeName(Chunk._Identifier.OldBillboardQuad, "Old Billboard Quad")
        SetTypeName(Chunk._Identifier.OldBillboardDisplayInfo, "Old Billboard Display Info")
        SetTypeName(Chunk._Identifier.OldBillboardPerspectiveInfo, "Old Billboard Perspective Info")
        SetTypeName(Chunk._Identifier.PhysicsJoint, "Physics Joint")
        SetTypeName(Chunk._Identifier.PhysicsVector, "Physics Vector")
        SetTypeName(Chunk._Identifier.PhysicsInertiaMatrix, "Physics Inertia Matrix")
        SetTypeName(Chunk._Identifier.CompositeDrawableProp, "Composite Drawable Prop")
        SetTypeName(Chunk._Identifier.CompositeDrawableSortOrder, "Composite Drawable Sort Order")
        SetTypeName(Chunk._Identifier.ExportInfoNamedString, "Export Info Named String")
        SetTypeName(Chunk._Identifier.ExportInfoNamedInt, "Export Info Named Integer")
        SetTypeName(Chunk._Identifier.PrimGroup, "Primitive Group")
        SetTypeName(Chunk._Identifier.ColourList, "Colour List")
        SetTypeName(Chunk._Identifier.GameAttrIntParam, "Game Attribute Integer Parameter")
        SetTypeName(Chunk._Identifier.SortOrder, "Sort Order")
        SetTypeName(Chunk._Identifier.AnimatedObject, "Animated Object")
        SetTypeName(Chunk._Identifier.StatePropDataV1, "State Prop Data V1")
        SetTypeName(Chunk._Identifier.StatePropStateDataV1, "State Prop State Data V1")
        SetTypeName(Chunk._Identifier.StatePropVisibilitiesData, "State Prop Visibilities Data")
        SetTypeName(Chunk._Identifier.StatePropFrameControllerData, "State Prop Frame Controller Data")
        SetTypeName(Chunk._Identifier.OldParticleInstancingInfo, "Old Particle Instancing Info")
        SetTypeName(Chunk._Identifier.OldSpriteEmitter, "Old Sprite Emitter")
        SetTypeName(Chunk._Identifier.OldBaseEmitter, "Old Base Emitter")
        SetTypeName(Chunk._Identifier.OldParticleAnimation, "Old Particle Animation")
        SetTypeName(Chunk._Identifier.OldEmitterAnimation, "Old Emitter Animation")
        SetTypeName(Chunk._Identifier.OldGeneratorAnimation, "Old Generator Animation")
        SetTypeName(Chunk._Identifier.AnimationSize, "Animation Size")
        SetTypeName(Chunk._Identifier.AnimationGroupList, "Animation Group List")
        SetTypeName(Chunk._Identifier.AnimationGroup, "Animation Group")
        SetTypeName(Chunk._Identifier.IntChannel, "Integer Channel")
        SetTypeName(Chunk._Identifier.Float1Channel, "Float 1 Channel")
        SetTypeName(Chunk._Identifier.ColourChannel, "Colour Channel")
        SetTypeName(Chunk._Identifier.Float2Channel, "Float 2 Channel")
        SetTypeName(Chunk._Identifier.BoolChannel, "Bool Channel")
        SetTypeName(Chunk._Identifier.ChannelInterpolationMode, "Channel Interpolation Mode")
        SetTypeName(Chunk._Identifier.CompositeDrawableEffect, "Composite Drawable Effect")
        SetTypeName(Chunk._Identifier.StatePropEventData, "State Prop Event Data")
        SetTypeName(Chunk._Identifier.StatePropCallbackData, "State Prop Callback Data")
        SetTypeName(Chunk._Identifier.MultiControllerTracks, "Multi Controller Tracks")
        SetTypeName(Chunk._Identifier.Pure3DFile, "Pure3D File")
        SetTypeName(Chunk._Identifier.TristripAnimation, "Tristrip Animation")
        SetTypeName(Chunk._Identifier.FrontendPage, "Frontend Page")
        SetTypeName(Chunk._Identifier.FrontendLayer, "Frontend Layer")
        SetTypeName(Chunk._Identifier.FrontendPolygon, "Frontend Polygon")
        SetTypeName(Chunk._Identifier.FrontendImageResource, "Frontend Image Resource")
        SetTypeName(Chunk._Identifier.FrontendPure3DResource, "Frontend Pure3D Resource")
        SetTypeName(Chunk._Identifier.FrontendScreen, "Frontend Screen")
        SetTypeName(Chunk._Identifier.FrontendTextBibleResource, "Frontend Text Bible Resource")
        SetTypeName(Chunk._Identifier.FrontendTextStyleResource, "Frontend Text Style Resource")
        SetTypeName(Chunk._Identifier.FrontendPure3DObject, "Frontend Pure3D Object")
        SetTypeName(Chunk._Identifier.FrontendGroup, "Frontend Group")
        SetTypeName(Chunk._Identifier.FrontendMultiText, "Frontend Multi Text")
        SetTypeName(Chunk._Identifier.FrontendMultiSprite, "Frontend Multi Sprite")
        SetTypeName(Chunk._Identifier.FrontendStringTextBible, "Frontend String Text Bible")
        SetTypeName(Chunk._Identifier.FrontendStringHardCoded, "Frontend String Hard Coded")
        SetTypeName(Chunk._Identifier.CompositeDrawableSkin, "Composite Drawable Skin")
        SetTypeName(Chunk._Identifier.OldVertexAnimKeyFrame, "Old Vertex Anim Key Frame")
        SetTypeName(Chunk._Identifier.OldVectorOffsetList, "Old Vector Offset List")
        SetTypeName(Chunk._Identifier.Vector2DOFChannel, "Vector 2D OF Channel")
        SetTypeName(Chunk._Identifier.Vector3DOFChannel, "Vector 3D OF Channel")
        SetTypeName(Chunk._Identifier.QuaternionChannel, "Quaternion Channel")
        SetTypeName(Chunk._Identifier.CollisionCylinder, "Collision Cylinder")
        SetTypeName(Chunk._Identifier.WorldSky, "World Sky")
        SetTypeName(Chunk._Identifier.CarCameraData, "Car Camera Data")
        SetTypeName(Chunk._Identifier.RoadNode, "Road Node")
        SetTypeName(Chunk._Identifier.Locator2Matrix, "Locator 2 Matrix")
        SetTypeName(Chunk._Identifier.UnknownPropInstanceList, "Unknown Prop Instance List")
        SetTypeName(Chunk._Identifier.UnknownCollisionEffect, "Unknown Collision Effect")
        SetTypeName(Chunk._Identifier.WorldInfo, "World Info")
        SetTypeName(Chunk._Identifier.LightPosition, "Light Position")
        SetTypeName(Chunk._Identifier.LightDirection, "Light Direction")
        SetTypeName(Chunk._Identifier.LightShadow, "Light Shadow")
        SetTypeName(Chunk._Identifier.EntityChannel, "Entity Channel")
    End Sub

    ''' <summary>
    ''' Runs once, before any shared member of P3D is used, so every lookup and load sees both
    ''' registries already filled. Classes are registered before names, but neither step reads the
    ''' other's dictionary.
    ''' </summary>
    Shared Sub New()
        SetDefaultChunkTypes()
        SetDefaultChunkTypeNames()
    End Sub

    ''' <summary>
    ''' An identifier with no registered class resolves to UnknownChunk rather than failing, so
    ''' unfamiliar chunks still load as generic nodes with their children.
    ''' </summary>
    Public Shared Function GetChunkType(ByVal Identifier As Chunk._Identifier) As Type
        Dim Type As Type = Nothing
        If ChunkTypes.TryGetValue(Identifier, Type) Then Return Type Else Return GetType(UnknownChunk)
    End Function

    ''' <summary>
    ''' Dictionary.Add throws ArgumentException if the identifier is already present, so registering
    ''' the same identifier twice fails instead of overwriting.
    ''' </summary>
    Private Shared Sub SetChunkType(ByVal Identifier As Chunk._Identifier, ByVal Type As Type)
        ChunkTypes.Add(Identifier, Type)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an identifier with no name; TypeHasName lets callers check first.
    ''' </summary>
    Public Shared Function GetChunkTypeName(ByVal Identifier As Chunk._Identifier) As String
        Dim Name As String = Nothing
        If ChunkTypeNames.TryGetValue(Identifier, Name) Then Return Name Else Return Nothing
    End Function

    ''' <summary>
    ''' Tests only whether the value is a defined member of the _Identifier enum. This is
    ''' independent of both registries, so it can be True for an identifier that still loads as
    ''' UnknownChunk.
    ''' </summary>
    Public Shared Function IsTypeRecognised(ByVal Identifier As Chunk._Identifier) As Boolean
        Return [Enum].IsDefined(GetType(Chunk._Identifier), Identifier)
    End Function

    Public Shared Function TypeHasName(ByVal Identifier As Chunk._Identifier) As Boolean
        Return ChunkTypeNames.ContainsKey(Identifier)
    End Function

    ''' <summary>
    ''' Removing first makes this an overwrite, unlike SetChunkType. A later call for the same
    ''' identifier replaces the earlier name instead of throwing.
    ''' </summary>
    Private Shared Sub SetTypeName(ByVal Identifier As Chunk._Identifier, ByVal Name As String)
        If ChunkTypeNames.ContainsKey(Identifier) Then ChunkTypeNames.Remove(Identifier)
        ChunkTypeNames.Add(Identifier, Name)
    End Sub

#End Region

    ''' <summary>
    ''' The first four bytes decide the path: one value is rejected as a compressed file, any value
    ''' other than the expected signature is rejected, and only the expected one is parsed.
    ''' </summary>
    Public Shared Function LoadFile(ByVal Stream As IO.Stream) As Chunk
        Dim Reader As New IO.BinaryReader(Stream)
        Dim Signature As UInt32 = Reader.ReadUInt32
        If Signature = 1514419024UI Then
            Throw New NotSupportedException("Compressed P3D files are not supported.")
        ElseIf Signature <> &HFF443350UI Then
            Throw New Exception("Incorrect signature.")
        Else
            ' Rewinds over the signature so LoadSubChunk reads those same four bytes as the root
            ' chunk's identifier. The root's Read also relies on them lying just before its length
            ' fields.
            Stream.Seek(-4, IO.SeekOrigin.Current)
            Return LoadSubChunk(Nothing, Stream)
        End If
    End Function
    ''' <summary>
    ''' The registered class must expose a public constructor taking exactly (Chunk, _Identifier).
    ''' Otherwise GetConstructor yields Nothing and the Invoke call fails, so every class placed in
    ''' ChunkTypes has to follow that signature.
    ''' </summary>
    Public Shared Function CreateChunk(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier) As Chunk
        Dim Type As Type = GetChunkType(Identifier)
        Dim Constructor As Reflection.ConstructorInfo = Type.GetConstructor(New Type() {GetType(Chunk), GetType(Chunk._Identifier)})
        Return DirectCast(Constructor.Invoke(New Object() {ParentChunk, Identifier}), Chunk)
    End Function
    ''' <summary>
    ''' Reads one chunk starting at its identifier and leaves the stream at that chunk's end.
    ''' Nothing is added to ParentChunk.Children here; ReadChildren does that with the returned
    ''' chunk.
    ''' </summary>
    Public Shared Function LoadSubChunk(ByVal ParentChunk As Chunk, ByVal Stream As IO.Stream) As Chunk
        Dim Reader As New IO.BinaryReader(Stream)
        Dim Identifier As Chunk._Identifier = CType(Reader.ReadUInt32, Chunk._Identifier)
        Dim Chunk As Chunk = CreateChunk(ParentChunk, Identifier)
        ' This position is just after the identifier, which is where Chunk.Read expects to start,
        ' since it computes the chunk start as Position - 4.
        Dim InitialPosition As Long = Stream.Position
        Try
            Chunk.Read(Stream)
        Catch Ex As Exception
            ' On failure, the stream is rewound so the ErrorChunk parses the same bytes from the
            ' same starting point, and the exception is kept on it. Errors raised by CreateChunk,
            ' or by the ErrorChunk's own Read, are not caught here.
            Stream.Seek(InitialPosition, IO.SeekOrigin.Begin)
            Chunk = New ErrorChunk(ParentChunk, Identifier, Ex)
            Chunk.Read(Stream)
        End Try
        Return Chunk
    End Function

    Partial Public MustInherit Class Chunk
        Implements ICloneable, IChunk

        ''' <summary>
        ''' Back-reference set by the constructor. It is Nothing for the root chunk loaded by
        ''' LoadFile and for chunks produced by Clone.
        ''' </summary>
        Public ParentChunk As Chunk
        ''' <summary>
        ''' Free slot for callers. The base Read and Write neither fill nor serialise it.
        ''' </summary>
        Public Tag As Object
        ''' <summary>
        ''' Starts empty for each instance through the field initialiser. Nothing in this class adds
        ''' to it.
        ''' </summary>
        Public Warnings As New List(Of String)
        Public Identifier As _Identifier
        ''' <summary>
        ''' Kept in stream order: ReadChildren appends in the order chunks appear, and WriteChildren
        ''' writes them back in the same order.
        ''' </summary>
        Public Children As New List(Of Chunk)

        ''' <summary>
        ''' Both tests must pass. For example, a child with the right identifier that loaded as
        ''' UnknownChunk or ErrorChunk is rejected when Type is a specific subclass, because that
        ''' instance is not assignable to it.
        ''' </summary>
        Public Function IsType(ByVal Identifier As _Identifier, ByVal Type As Type) As Boolean
            If Me.Identifier <> Identifier Then Return False
            If Not Type.IsAssignableFrom(Me.GetType()) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Returns a snapshot array, so adding to or removing from the result does not change
        ''' Children.
        ''' </summary>
        Public Function GetChildren() As Chunk() Implements IChunk.GetChildren
            Return Children.ToArray()
        End Function

        ''' <summary>
        ''' Collects every child matching both identifier and class, in Children order. The result
        ''' is an empty array, not Nothing, when none match.
        ''' </summary>
        Public Function GetChildrenOfType(Of T As Chunk)(ByVal Type As _Identifier) As T() Implements IChunk.GetChildrenOfType
            Dim Index As Integer = 0
            Dim Result As New List(Of T)
            While Index < Children.Count
                Dim Child As Chunk = Children(Index)
                If Child.IsType(Type, GetType(T)) Then
                    Result.Add(DirectCast(Child, T))
                End If
                Index += 1
            End While
            Return Result.ToArray()
        End Function

        ''' <summary>
        ''' Returns the first match in Children order, or Nothing when none match, even if later
        ''' children would also qualify.
        ''' </summary>
        Public Function GetChildOfType(Of T As Chunk)(ByVal Type As _Identifier) As T Implements IChunk.GetChildOfType
            Dim Index As Integer = 0
            While Index < Children.Count
                Dim Child As Chunk = Children(Index)
                If Child.IsType(Type, GetType(T)) Then
                    Return DirectCast(Child, T)
                End If
                Index += 1
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' Same filter as the unnamed overload plus an equality test on Name. The cast is done only
        ''' after IsType has confirmed the child is assignable to T.
        ''' </summary>
        Public Function GetChildrenOfType(Of T As NamedChunk)(ByVal Type As _Identifier, ByVal Name As String) As T() Implements IChunk.GetChildrenOfType
            Dim Index As Integer = 0
            Dim Result As New List(Of T)
            While Index < Children.Count
                Dim Child As Chunk = Children(Index)
                If Child.IsType(Type, GetType(T)) Then
                    Dim NamedChild As T = DirectCast(Child, T)
                    If NamedChild.Name = Name Then
                        Result.Add(NamedChild)
                    End If
                End If
                Index += 1
            End While
            Return Result.ToArray()
        End Function

        ''' <summary>
        ''' First child matching identifier, class and Name, in Children order, or Nothing.
        ''' </summary>
        Public Function GetChildOfType(Of T As NamedChunk)(ByVal Type As _Identifier, ByVal Name As String) As T Implements IChunk.GetChildOfType
            Dim Index As Integer = 0
            While Index < Children.Count
                Dim Child As Chunk = Children(Index)
                If Child.IsType(Type, GetType(T)) Then
                    Dim NamedChild As T = DirectCast(Child, T)
                    If NamedChild.Name = Name Then
                        Return NamedChild
                    End If
                End If
                Index += 1
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' Each LoadSubChunk call consumes one whole child and advances the stream, so the loop
        ''' ends when the children reach ChunkEnd. A child that overruns leaves the position past
        ''' ChunkEnd, which Read then reports as an error.
        ''' </summary>
        Public Overridable Sub ReadChildren(ByVal Stream As IO.Stream, ByVal ChunkEnd As Long)
            While Stream.Position < ChunkEnd
                Dim Child As Chunk = LoadSubChunk(Me, Stream)
                Children.Add(Child)
            End While
        End Sub

        ''' <summary>
        ''' The layout is: identifier (already consumed by LoadSubChunk), header length, chunk
        ''' length, header payload, then children. Both lengths are counted from the chunk start and
        ''' include the 12-byte prefix. Example: at start S with HeaderLength 20 and ChunkLength 60,
        ''' the payload is S+12 to S+20 and the children fill S+20 to S+60.
        ''' </summary>
        Public Overridable Sub Read(ByVal Stream As IO.Stream)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim ChunkEnd As Long
            ' Assumes the four identifier bytes were just read, so this points back at the chunk's
            ' first byte.
            Dim ChunkStart As Long = Stream.Position - 4
            Dim ChunkLength As UInt32
            Dim HeaderLength As UInt32 = Reader.ReadUInt32
            ChunkLength = Reader.ReadUInt32
            ' ChunkLength is unsigned and converted to Long before adding, so lengths above
            ' Int32.MaxValue still give the correct end offset.
            ChunkEnd = ChunkStart + CLng(ChunkLength)
            Dim HeaderStart As Long = Stream.Position
            ' Equal lengths mean no bytes are reserved for children. ReadHeader is given
            ' HeaderLength - 12, for example 8 for a length of 20, and must leave the stream at
            ' the chunk end for the check below to pass.
            If HeaderLength = ChunkLength Then
                ReadHeader(Stream, CLng(HeaderLength) - 12)
                ReadChildren(Stream, ChunkEnd)
                If Stream.Position <> ChunkEnd Then
                    Throw New Exception("Stream position differs from expected after reading children.")
                End If
            Else
                ' With children present, the header is skipped and the children are read first. An
                ' overriding ReadHeader can therefore already see Children. A header shorter than the
                ' 12-byte prefix would seek back onto the chunk and read it again without end.
                If HeaderLength < 12 Then Throw New Exception("Header length is shorter than the chunk prefix.")
                ' Skips the header payload to reach the first child; the header is parsed
                ' afterwards from HeaderStart.
                Stream.Seek(CLng(HeaderLength) - 12, IO.SeekOrigin.Current)
                ReadChildren(Stream, ChunkEnd)
                If Stream.Position <> ChunkEnd Then
                    Throw New Exception("Stream position differs from expected after reading children.")
                End If
                ' Returns to the byte after the two length fields so ReadHeader sees the same
                ' payload it would in the childless case.
                Stream.Seek(HeaderStart, IO.SeekOrigin.Begin)
                ReadHeader(Stream, CLng(HeaderLength) - 12)
                ' An override must consume exactly Length bytes. Reading too few or too many is
                ' caught here rather than silently misaligning later chunks.
                If Stream.Position <> ChunkStart + CLng(HeaderLength) Then
                    Throw New Exception("Stream position differs from expected after reading header.")
                End If
                ' Restores the position past the children so the caller's ReadChildren loop
                ' continues at the next sibling.
                Stream.Seek(ChunkEnd, IO.SeekOrigin.Begin)
            End If
        End Sub

        ''' <summary>
        ''' Used by CreateChunk through reflection. Subclasses need a constructor with this exact
        ''' parameter list to be loadable.
        ''' </summary>
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            Me.ParentChunk = ParentChunk
            Tag = Nothing
            Me.Identifier = Identifier
        End Sub

        ''' <summary>
        ''' Each child's Write appends at the current position and returns the stream to its own
        ''' end, so children follow one another without gaps.
        ''' </summary>
        Public Sub WriteChildren(ByVal Stream As IO.Stream)
            Dim Index As Integer = 0
            While Index < Children.Count
                Children(Index).Write(Stream)
                Index += 1
            End While
        End Sub

        ''' <summary>
        ''' Base chunks write no header payload. Overrides write theirs at the current position, and
        ''' Write measures its size from the resulting position.
        ''' </summary>
        Public Overridable Sub WriteHeader(ByVal Stream As IO.Stream)
        End Sub

        ''' <summary>
        ''' Length is the payload size after the 12-byte prefix. The base version consumes nothing,
        ''' so any chunk with a non-empty header needs an override to satisfy Read's position
        ''' checks.
        ''' </summary>
        Public Overridable Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
        End Sub

        ''' <summary>
        ''' Writes the same layout Read expects. The two length fields cannot be known until the
        ''' header and children are written, so they are back-filled. Example: a chunk starting at S
        ''' whose header ends at S+20 and children at S+60 gets HeaderLength 20 and ChunkLength 60.
        ''' </summary>
        Public Overridable Sub Write(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Dim ChunkEnd, HeaderEnd As Long
            Dim ChunkLength, HeaderLength As UInt32
            Dim ChunkStart As Long = Stream.Position
            Writer.Write(CUInt(Identifier))
            ' Reserves the eight bytes after the identifier that are later overwritten with
            ' HeaderLength and ChunkLength.
            Writer.BaseStream.Pad(8)
            WriteHeader(Stream)
            HeaderEnd = Stream.Position
            WriteChildren(Stream)
            ChunkEnd = Stream.Position
            ' Jumps back to just after the identifier to overwrite the reserved bytes with the
            ' now-known lengths.
            Stream.Seek(ChunkStart + 4, IO.SeekOrigin.Begin)
            HeaderLength = CUInt(HeaderEnd - ChunkStart)
            ChunkLength = CUInt(ChunkEnd - ChunkStart)
            Writer.Write(HeaderLength)
            Writer.Write(ChunkLength)
            ' Leaves the stream at this chunk's end so a parent's WriteChildren continues after
            ' it.
            Stream.Seek(ChunkEnd, IO.SeekOrigin.Begin)
            If Stream.Position > Stream.Length Then
                Stream.SetLength(Stream.Position)
            End If
        End Sub

        ''' <summary>
        ''' Deep-copies by serialising to memory and parsing back. The copy has ParentChunk Nothing
        ''' and no Tag, and it gets freshly loaded children. If re-reading throws, the copy comes
        ''' back as an ErrorChunk rather than raising.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Using Buffer As New IO.MemoryStream()
                Write(Buffer)
                Buffer.Seek(0, IO.SeekOrigin.Begin)
                ' The copy is fully parsed before the Using block disposes the buffer, so nothing
                ' in it keeps a reference to that stream.
                Return LoadSubChunk(Nothing, Buffer)
            End Using
        End Function

    End Class

End Class
