' Defines the numeric chunk type codes and the chunk classes that carry images, each of which
' reads and writes its own binary header and converts between System.Drawing bitmaps and stored
' bytes. TextureChunk and SpriteChunk own ImageChunk children, each ImageChunk owns an
' ImageDataChunk holding encoded bytes, and GetBitmap walks down this chain while SetBitmap
' rebuilds it. SetBitmap always stores PNG data, whatever the old format was. Every ReadHeader
' must read its fields in exactly the order the matching WriteHeader writes them. Count fields are
' derived from the children when written, and on read they are only compared, with a warning on
' mismatch.
Imports System.IO

Partial Class P3D
    Partial MustInherit Class Chunk
        Implements ICloneable, IChunk

#Region "Enumerations"
        ''' <summary>
        ''' Chunk type codes, held as unsigned 32-bit values. Members defined as a base plus an
        ''' offset get their value at compile time and follow any change to the base: for example
        ''' CompositeDrawableSkinList is &amp;H4512 + &amp;H1 = &amp;H4513. Members named Unknown
        ''' use their own hex code as their name.
        ''' </summary>
        Enum _Identifier As UInt32
            Texture = &H19000
            TextureGlyphList = &H22001
            Image = &H19001
            ImageData = &H19002
            LightGroup = &H2380
            Shader = &H11000
            Scenegraph = &H120100
            Camera = &H2200
            Mesh = &H10000
            ExportInfo = &H7030
            Light = &H13000
            GameAttr = &H12000
            ParticleSystem = &H1580C
            OldParticleSystem = &H15800
            FrontendProject = &H18000
            Sprite = &H19005
            TextureFont = &H22000
            ExpressionGroup = &H21001
            ExpressionMixer = &H21002
            Animation = &H121000
            Skeleton = &H4500
            Skeleton2 = &H23000
            FrameController = &H121201
            OldFrameController = &H121200
            MultiController = &H48A0
            MultiController2 = &H121202
            CompositeDrawable = &H4512
            CompositeDrawableSkinList = CompositeDrawable + &H1
            CompositeDrawablePropList = CompositeDrawable + &H2
            CompositeDrawableEffectList = CompositeDrawable + &H5
            Skin = &H10001
            Locator = &H14000
            FrontendTextBible = &H1800D
            FrontendLanguage = &H1800E
            BillboardQuadGroup = &H17006
            OldBillboardQuadGroup = &H17002
            History = &H7000
            MeshStats = &H1001D

            PhysicsObject = &H7011000
            CollisionObject = &H7010000
            ''' <summary>
            ''' The collision group is built the same way from CollisionObject: CollisionVolumeOwner
            ''' is &amp;H7010000 + &amp;H21 = &amp;H7010021, and CollisionVolume below is
            ''' &amp;H7010001.
            ''' </summary>
            CollisionVolumeOwner = CollisionObject + &H21
            CollisionVolumeOwnerName = CollisionObject + &H22
            CollisionVolume = CollisionObject + &H1
            CollisionAABB = CollisionObject + &H6
            CollisionOBB = CollisionObject + &H4
            CollisionVector = CollisionObject + &H7
            CollisionSphere = CollisionObject + &H2
            CollisionObjectAttribute = CollisionObject + &H23

            OldPrimGroup = &H10002
            BBox = &H10003
            BSphere = &H10004
            RenderStatus = &H10017
            VertexShader = &H10011
            PositionList = &H10005
            PackedNormalList = &H10010
            NormalList = &H10006
            UVList = &H10007
            IndexList = &H1000A
            MatrixList = &H1000B
            WeightList = &H1000C
            MatrixPalette = &H1000D

            OldScenegraphRoot = &H120101
            OldScenegraphBranch = &H120102
            OldScenegraphTransform = &H120103
            OldScenegraphDrawable = &H120107
            OldScenegraphSortOrder = &H12010A
            ShaderTextureParam = &H11002
            ShaderIntParam = &H11003
            ShaderFloatParam = &H11004
            ShaderColourParam = &H11005
            'Skeleton
            SkeletonJoint = &H4501
            SkeletonJointMirrorMap = &H4503
            SkeletonJointBonePreserve = &H4504
            OldBillboardQuad = &H17001
            OldBillboardDisplayInfo = &H17003
            OldBillboardPerspectiveInfo = &H17004

            'Physics EXperiment
            PhysicsJoint = &H7011020
            PhysicsVector = &H7011002
            PhysicsInertiaMatrix = &H7011001

            CompositeDrawableProp = &H4516
            CompositeDrawableSortOrder = &H4519
            ExportInfoNamedString = &H7031
            ExportInfoNamedInt = &H7032
            PrimGroup = &H10020
            ColourList = &H10008
            GameAttrIntParam = &H12001
            SortOrder = &H122000

            AnimatedObject = &H20001
            StatePropDataV1 = &H8020000
            StatePropStateDataV1 = &H8020001
            StatePropVisibilitiesData = &H8020002
            StatePropFrameControllerData = &H8020003

            OldParticleInstancingInfo = &H1580B
            OldSpriteEmitter = &H15806
            OldBaseEmitter = &H15805
            OldParticleAnimation = &H15808
            OldEmitterAnimation = &H15809
            OldGeneratorAnimation = &H1580A

            'Animation Related chunks
            AnimationSize = &H121004
            AnimationGroupList = &H121002
            AnimationGroup = &H121001
            IntChannel = &H12110E
            Float1Channel = &H121100
            ColourChannel = &H121109
            Float2Channel = &H121101
            BoolChannel = &H121108
            ChannelInterpolationMode = &H121110
            CompositeDrawableEffect = &H4518
            StatePropEventData = &H8020004
            StatePropCallbackData = &H8020005

            MultiControllerTracks = &H48A1

            'Tristrip
            TristripAnimation = &H3001001

            FrontendPage = &H18002
            FrontendLayer = &H18003
            FrontendPolygon = &H18009
            FrontendImageResource = &H18100
            FrontendPure3DResource = &H18101
            FrontendScreen = &H18001
            FrontendTextBibleResource = &H18105
            FrontendTextStyleResource = &H18104
            FrontendPure3DObject = &H18008
            FrontendGroup = &H18004
            FrontendMultiText = &H18007
            FrontendMultiSprite = &H18006
            FrontendStringTextBible = &H1800B
            FrontendStringHardCoded = &H1800C

            CompositeDrawableSkin = &H4515

            OldVectorOffsetList = &H121301
            OldVertexAnimKeyFrame = &H121304
            Vector2DOFChannel = &H121103
            Vector3DOFChannel = &H121104
            QuaternionChannel = &H121105
            EntityChannel = &H121107
            ''' <summary>
            ''' Written as a literal sum rather than from CollisionObject, but its value
            ''' &amp;H7010003 lies in the same range, between CollisionSphere (+&amp;H2) and
            ''' CollisionOBB (+&amp;H4).
            ''' </summary>
            CollisionCylinder = &H7010000 + &H3

            LightPosition = &H13002
            LightDirection = &H13001
            LightShadow = &H13004

            TextureGroup = &H3000110

            'Radical Implementation
            StaticWorldMesh = &H3F00000
            CompositeDrawable2 = &H123000
            HitAndRunLocator = &H3000005
            Trigger = &H3000006
            Locator2Matrix = &H300000C
            GroundCollision = &H3F00003
            WallCollisionContainer = &H3F00007
            WallCollision = &H3000000

            UnknownObjectEffects = &H3001000
            WorldMesh = &H3F0000C
            StaticMeshCollision = &H3F00001
            BreakableWorldProp2 = &H3F0000E
            PathNode = &H300000B
            WorldEffect = &H15801
            DynamicMesh = &H3F00008
            StaticWorldProp = &H3F0000A
            BreakableWorldProp = &H3F00002
            ''' <summary>
            ''' The UI suffix is required: without it Visual Basic reads a hex literal above
            ''' &amp;H7FFFFFFF as a negative Integer, which cannot be converted to this UInt32 enum.
            ''' </summary>
            Pure3DFile = &HFF443350UI
            WorldSky = &H3F0000B
            CarCameraData = &H3000100
            IntersectionLocator = &H3000004
            RoadNode = &H3000003
            WorldInfo = &H3F00004


            UnknownPropInstanceList = &H3000008
            UnknownCollisionEffect = &H3000600
            Unknown3F00005 = &H3F00005
            Unknown3F00006 = &H3F00006
            Unknown300000E = &H300000E
            Unknown3F0000D = &H3F0000D
            Unknown3000009 = &H3000009
            Unknown3000002 = &H3000002
            Unknown121102 = &H121102
            Unknown121111 = &H121111
            Unknown20000 = &H20000
            Unknown20002 = &H20002
            Unknown3000007 = &H3000007
            Unknown300000A = &H300000A
            Unknown3F00010 = &H3F00010
            Unknown3F00009 = &H3F00009
            Unknown121006 = &H121006
            Unknown121203 = &H121203
            Unknown3F0000F = &H3F0000F
            Unknown13008 = &H13008
            Unknown120104 = &H120104
            Unknown120109 = &H120109
            Unknown10018 = &H10018
            Unknown1000E = &H1000E
            Unknown21000 = &H21000

            'Unsure
            Unknown3000602 = &H3000602

            Unknown10012 = &H10012
            Unknown10013 = &H10013
            UnknownC111 = &HC111
            UnknownC010 = &HC010
            UnknownC001 = &HC001
            UnknownC002 = &HC002
            UnknownC003 = &HC003
            UnknownC007 = &HC007
            UnknownC005 = &HC005
            Unknown4700 = &H4700
            Unknown4201 = &H4201
            Unknown4702 = &H4702
            Unknown4805 = &H4805
            Unknown4803 = &H4803
            Unknown4804 = &H4804
            Unknown4801 = &H4801
            Unknown4802 = &H4802
            Unknown1014 = &H1014
            Unknown1013 = &H1013
            Unknown3500 = &H3500
            Unknown3510 = &H3510
            Unknown3511 = &H3511
            Unknown4290 = &H4290
            Unknown4291 = &H4291
            Unknown4520 = &H4520
            Unknown15000 = &H15000
            Unknown15402 = &H15402
            Unknown15401 = &H15401
            Unknown15400 = &H15400
            Unknown15214 = &H15214
            Unknown15200 = &H15200
            Unknown15217 = &H15217
            Unknown15218 = &H15218
            Unknown4216 = &H4216
            Unknown15219 = &H15219
            Unknown1521A = &H1521A
            Unknown1521B = &H1521B
            Unknown1521C = &H1521C
            Unknown1521D = &H1521D
            Unknown15227 = &H15227
            Unknown15228 = &H15228
            Unknown15140 = &H15140
            Unknown15101 = &H15101
            Unknown15102 = &H15102
            Unknown15103 = &H15103
            Unknown15220 = &H15220
            Unknown15223 = &H15223
            Unknown15502 = &H15502
            Unknown15501 = &H15501
            Unknown15210 = &H15210
            Unknown15211 = &H15211
            Unknown15212 = &H15212
            Unknown15213 = &H15213
            Unknown15215 = &H15215
            Unknown15216 = &H15216
            Unknown15224 = &H15224
            Unknown15225 = &H15225
            Unknown15226 = &H15226
            Unknown15229 = &H15229
            Unknown1521E = &H1521E
            Unknown1521F = &H1521F
            Unknown15221 = &H15221
            Unknown15222 = &H15222
            Unknown15F00 = &H15F00
            Unknown4A01 = &H4A01
            Unknown4A82 = &H4A82
            Unknown4A20 = &H4A20
            Unknown4A10 = &H4A10
            Unknown4A11 = &H4A11
            Unknown9150 = &H9150
            Unknown4900 = &H4900
            Unknown4901 = &H4901
            Unknown4902 = &H4902
            Unknown4903 = &H4903
            Unknown4904 = &H4904
            Unknown4905 = &H4905
            Unknown4800 = &H4800
            UnknownC004 = &HC004
            Unknown3520 = &H3520
            Unknown3521 = &H3521
            Unknown42A0 = &H42A0
            Unknown18102 = &H18102
        End Enum

#End Region

    End Class

#Region "Pure3D chunks"
    ''' <summary>
    ''' Adds no header fields of its own. The one-argument constructor tags the chunk with the
    ''' Pure3DFile code, while the two-argument form takes whatever code the caller passes.
    ''' </summary>
    Class Pure3DFileChunk
        Inherits Chunk
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk, _Identifier.Pure3DFile)
        End Sub
    End Class
#End Region

#Region "Image chunks"
    ''' <summary>
    ''' Holds one image's encoded bytes exactly as stored and decodes nothing until GetBitmap is
    ''' called. After SetBitmap the bytes are always PNG, but bytes read from a stream may be in any
    ''' form that the DDS loader or Image.FromStream accepts.
    ''' </summary>
    Class ImageDataChunk
        Inherits Chunk
        Implements IImageChunk
        <System.ComponentModel.Description("Image Data")> _
        Public ImageData() As Byte
        Public Function GetBitmap() As Bitmap Implements IImageChunk.GetBitmap

            Dim mem As New MemoryStream(ImageData)
            Dim br As New BinaryReader(mem)
            ' The first four bytes are read only to choose a decoder; the seek back by 4 then lets
            ' the chosen decoder start at the true beginning of the data.
            Dim i As UInt32 = br.ReadUInt32
            mem.Seek(-4, SeekOrigin.Current)
            ' The choice rests on the bytes themselves, not on the parent ImageChunk's Format
            ' field, so data that does not match this value goes to Image.FromStream even when
            ' Format names a DXT code.
            If i = &H20534444 Then
                ' It is a DDS image
                GetBitmap = DDS.LoadDDS(mem)
                ' Here the stream is closed after LoadDDS returns, so the returned bitmap must not
                ' depend on the stream.
                mem.Close()
            Else
                ' The image needs its stream for as long as it lives, so a copy that does not is
                ' returned before the stream is closed.
                Dim img As Image = Image.FromStream(mem)
                Dim bmp As Image = New Bitmap(img)
                img.Dispose()
                mem.Close()
                GetBitmap = bmp
            End If
        End Function
        ''' <summary>
        ''' Encodes the bitmap as PNG into a scratch stream, optimises that into a second stream,
        ''' and keeps the second stream's bytes. ToArray returns a new array, so ImageData keeps no
        ''' link to either stream or to the bitmap.
        ''' </summary>
        Public Sub SetBitmap(ByVal Bitmap As Bitmap) Implements IImageChunk.SetBitmap
            Dim ms As New MemoryStream

            Bitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            Dim ms2 As New MemoryStream

            ' Saving leaves the position at the end, so the stream is rewound for PNGUtil.Optimise
            ' to read from the first byte.
            ms.Seek(0, SeekOrigin.Begin)
            PNGUtil.Optimise(ms, ms2)
            ms.Close()
            ms.Dispose()
            ImageData = ms2.ToArray
            ms2.Close()
            ms2.Dispose()
        End Sub
        ''' <summary>
        ''' Returns True without looking at ImageData. The checks for missing data and for format
        ''' are made in ImageChunk.CanGetBitmap.
        ''' </summary>
        Public Function CanGetBitmap() As Boolean Implements IImageChunk.CanGetBitmap
            Return True
        End Function
        ''' <summary>
        ''' Writes a 4-byte length followed by the raw bytes. Length is an Integer, so it is written
        ''' as a signed value, and ReadHeader reads it back as unsigned; the two agree for any real
        ''' array size.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BW As New BinaryWriter(Stream)
            BW.Write(ImageData.Length)
            BW.Write(ImageData)
        End Sub
        ''' <summary>
        ''' Reads the byte count and then that many bytes. The Length argument is not used, so only
        ''' the stored count decides how far the stream advances. If the stream ends early,
        ''' ReadBytes returns a shorter array rather than failing.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BR As New BinaryReader(Stream)

            Dim imageDataLength As UInteger = BR.ReadUInt32

            ImageData = BR.ReadBytes(imageDataLength)
        End Sub
        ''' <summary>
        ''' The bitmap is encoded at once through SetBitmap, so the new chunk already holds PNG
        ''' bytes and the caller still owns the bitmap.
        ''' </summary>
        Sub New(ByVal ParentChunk As Chunk, ByVal Bitmap As Bitmap)
            MyBase.New(ParentChunk, _Identifier.ImageData)
            SetBitmap(Bitmap)
        End Sub
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
    End Class
    ''' <summary>
    ''' Describes one image by its size, bit depth, palette and alpha flags and storage format, and
    ''' owns the ImageDataChunk child that holds the bytes. These header fields are metadata:
    ''' nothing here checks them against the decoded bitmap.
    ''' </summary>
    Class ImageChunk
        Inherits NamedChunk
        Implements IImageChunk
        Public Version As UInt32
        Public Width As UInt32
        Public Height As UInt32
        <System.ComponentModel.Description("Bits Per Pixel")> _
        Public Bpp As UInt32
        <System.ComponentModel.Description("Palletised")> _
        Public Palettized As UInt32
        <System.ComponentModel.Description("Has Alpha")> _
        Public HasAlpha As UInt32
        ''' <summary>
        ''' Read as a raw UInt32, so a code outside _Format survives a round trip but makes
        ''' CanGetBitmap return False and GetBitmap return Nothing.
        ''' </summary>
        Public Format As _Format

        Public Enum _Format As UInt32
            PNG = 1
            DXT1 = 6
            DXT3 = 8
            DXT5 = 10
        End Enum


        ''' <summary>
        ''' True only when an ImageData child exists and Format is one of the four listed codes. For
        ''' example, Format 6 with data present gives True, while Format 2 gives False even with
        ''' data.
        ''' </summary>
        Public Function CanGetBitmap() As Boolean Implements IImageChunk.CanGetBitmap
            If GetImageData() Is Nothing Then Return False
            If Format = _Format.PNG Then Return True
            If Format = _Format.DXT1 Then Return True
            If Format = _Format.DXT3 Then Return True
            If Format = _Format.DXT5 Then Return True
            Return False
        End Function
        Public Sub SetBitmap(ByVal Bitmap As Bitmap) Implements IImageChunk.SetBitmap
            Dim i As Integer = 0

            ' Removes every ImageDataChunk child before the new one is added. The index advances
            ' only when nothing was removed, because Remove shifts the next child down into slot
            ' i. GetType Is matches the exact type, so a subclass of ImageDataChunk would stay.
            While i < Children.Count
                If Children(i).GetType Is GetType(ImageDataChunk) Then
                    Children.Remove(Children(i))
                Else
                    i += 1
                End If
            End While


            ' The new data chunk always holds PNG bytes, which is why Format is set to PNG below
            ' whatever it was before. Version is also reset to the fixed value 14000.
            Dim idc As New ImageDataChunk(Me, Bitmap)
            Children.Add(idc)
            Bpp = Bitmap.PixelFormat.GetBpp
            Format = P3D.ImageChunk._Format.PNG
            ' HasAlpha is stored as 1 or 0, not as the Boolean's numeric value.
            HasAlpha = If(Bitmap.PixelFormat.HasAlpha, 1, 0)
            Height = Bitmap.Height
            Palettized = Bitmap.PixelFormat.IsPalettised
            Version = 14000
            Width = Bitmap.Width
        End Sub
        Public Function GetBitmap() As System.Drawing.Bitmap Implements IImageChunk.GetBitmap
            ' Only the four known formats reach the data chunk, which then picks its decoder from
            ' the bytes. Any other Format, or a missing ImageData child, gives Nothing.
            If Format = _Format.PNG OrElse Format = _Format.DXT1 OrElse Format = _Format.DXT3 OrElse Format = _Format.DXT5 Then
                Dim idc As ImageDataChunk = GetImageData()
                If idc IsNot Nothing Then
                    Return idc.GetBitmap
                End If
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Sets the same fields as SetBitmap, but adds the data chunk without first removing older
        ''' ImageDataChunk children.
        ''' </summary>
        Sub New(ByVal ParentChunk As Chunk, ByVal Bitmap As Bitmap, ByVal Name As String)
            MyBase.New(ParentChunk, _Identifier.Image, Name)
            Children.Add(New ImageDataChunk(Me, Bitmap))
            Bpp = Bitmap.PixelFormat.GetBpp
            Format = P3D.ImageChunk._Format.PNG
            HasAlpha = If(Bitmap.PixelFormat.HasAlpha, 1, 0)
            Height = Bitmap.Height
            Palettized = Bitmap.PixelFormat.IsPalettised
            Version = 14000
            Width = Bitmap.Width
        End Sub
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        ''' <summary>
        ''' Looks the child up by the ImageData code. Callers treat a Nothing result as no image
        ''' data.
        ''' </summary>
        Function GetImageData() As ImageDataChunk
            Return GetChildOfType(Of ImageDataChunk)(_Identifier.ImageData)
        End Function
        ''' <summary>
        ''' Layout: the NamedChunk part first, then Version, Width, Height, Bpp, Palettized,
        ''' HasAlpha and Format as seven UInt32 values. ReadHeader must read them in this order, or
        ''' every later field shifts by four bytes.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BW As New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)
            BW.Write(Version)
            BW.Write(Width)
            BW.Write(Height)
            BW.Write(Bpp)
            BW.Write(Palettized)
            BW.Write(HasAlpha)
            BW.Write(CType(Format, UInt32))
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BR As New BinaryReader(Stream)

            ' The base part is read first, mirroring WriteHeader, so the stream is positioned at
            ' Version afterwards.
            MyBase.ReadHeader(Stream, Length)
            Version = BR.ReadUInt32
            Width = BR.ReadUInt32
            Height = BR.ReadUInt32
            Bpp = BR.ReadUInt32
            Palettized = BR.ReadUInt32
            HasAlpha = BR.ReadUInt32
            Format = BR.ReadUInt32
        End Sub
    End Class
    ''' <summary>
    ''' Wraps one or more ImageChunk children and reports their count as the mip map count. Bitmaps
    ''' come from the Image child that GetChildOfType returns.
    ''' </summary>
    Class TextureChunk
        Inherits NamedChunk
        Implements IImageChunk
        Public Version As UInt32
        Public Width As UInt32
        Public Height As UInt32
        <System.ComponentModel.Description("Bits Per Pixel")> _
        Public Bpp As UInt32
        <System.ComponentModel.Description("Alpha Depth")> _
        Public AlphaDepth As UInt32
        <System.ComponentModel.Description("Texture Type")> _
        Public TextureType As UInt32
        Public Usage As UInt32
        Public Priority As UInt32

        ''' <summary>
        ''' Delegates to the Image child: a texture without an ImageChunk, or with one whose format
        ''' is unsupported, reports False.
        ''' </summary>
        Public Function CanGetBitmap() As Boolean Implements IImageChunk.CanGetBitmap
            Dim ic As ImageChunk = GetChildOfType(Of ImageChunk)(_Identifier.Image)
            If ic Is Nothing OrElse ic.CanGetBitmap = False Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Removes every ImageChunk child, extra mip levels included. Once the new ImageChunk is
        ''' added, NumMipMaps is 1, provided no child of another class carries the Image code.
        ''' </summary>
        Public Sub SetBitmap(ByVal Bitmap As Bitmap) Implements IImageChunk.SetBitmap
            Dim i As Integer = 0

            While i < Children.Count
                If Children(i).GetType Is GetType(ImageChunk) Then
                    Children.Remove(Children(i))
                Else
                    i += 1
                End If
            End While


            ' The new ImageChunk takes this texture's Name. TextureType, Usage and Priority keep
            ' their old values.
            Children.Add(New ImageChunk(Me, Bitmap, Me.Name))
            Bpp = Bitmap.PixelFormat.GetBpp
            Height = Bitmap.Height
            Version = 14000
            Width = Bitmap.Width
            AlphaDepth = Bitmap.PixelFormat.GetAlphaDepth
            ' The bitmap is disposed once the new ImageChunk has encoded it to PNG bytes, so the
            ' caller must not use it after this call. The bitmap constructor below does not
            ' dispose it.
            Bitmap.Dispose()
        End Sub
        Public Function GetBitmap() As Bitmap Implements IImageChunk.GetBitmap
            Dim ic As ImageChunk = GetChildOfType(Of ImageChunk)(_Identifier.Image)
            If ic IsNot Nothing Then Return ic.GetBitmap
            Return Nothing
        End Function


        Sub New(ByVal ParentChunk As Chunk, ByVal Bitmap As Bitmap, ByVal Name As String)
            MyBase.New(ParentChunk, _Identifier.Texture, Name)
            Children.Add(New ImageChunk(Me, Bitmap, Name))
            Bpp = Bitmap.PixelFormat.GetBpp
            Height = Bitmap.Height
            Version = 14000
            Width = Bitmap.Width
            AlphaDepth = Bitmap.PixelFormat.GetAlphaDepth
        End Sub
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        <System.ComponentModel.Description("Number of Mip Maps")> _
        Public ReadOnly Property NumMipMaps() As UInt32
            Get
                ' Counts the children that carry the Image code, whatever their class. The value
                ' is computed on each call and never stored.
                Return GetChildrenOfType(Of Chunk)(_Identifier.Image).Count
            End Get
        End Property
        ''' <summary>
        ''' Layout after the NamedChunk part: Version, Width, Height, Bpp, AlphaDepth, the live
        ''' NumMipMaps, TextureType, Usage and Priority, each a UInt32. The mip count therefore
        ''' always matches the children at write time.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BW As New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)
            BW.Write(Version)
            BW.Write(Width)
            BW.Write(Height)
            BW.Write(Bpp)
            BW.Write(AlphaDepth)
            BW.Write(NumMipMaps)
            BW.Write(TextureType)
            BW.Write(Usage)
            BW.Write(Priority)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BR As New BinaryReader(Stream)
            Dim x As UInteger

            MyBase.ReadHeader(Stream, Length)
            Version = BR.ReadUInt32
            Width = BR.ReadUInt32
            Height = BR.ReadUInt32
            Bpp = BR.ReadUInt32
            AlphaDepth = BR.ReadUInt32
            ' The stored mip count is kept only in this local for the check at the end. It is
            ' never assigned to any field.
            x = BR.ReadUInt32
            TextureType = BR.ReadUInt32
            Usage = BR.ReadUInt32
            Priority = BR.ReadUInt32

            ' A mismatch with the Image children present at this point adds a warning, and the
            ' read continues.
            If x <> NumMipMaps Then Warnings.Add("Number of mip maps differs from expected when reading texture chunk header.")
        End Sub
    End Class
    ''' <summary>
    ''' Holds a picture built from one or more ImageChunk tiles. GetBitmap lays the tiles out in
    ''' child order onto an ImageWidth by ImageHeight canvas, and BlitBorder sets how far
    ''' neighbouring tiles overlap.
    ''' </summary>
    Class SpriteChunk
        Inherits NamedChunk
        Implements IImageChunk
        <System.ComponentModel.Description("Native X")> _
        Public NativeX As UInt32
        <System.ComponentModel.Description("Native Y")> _
        Public NativeY As UInt32
        Public Shader As String
        <System.ComponentModel.Description("Image Width")> _
        Public ImageWidth As UInt32
        <System.ComponentModel.Description("Image Height")> _
        Public ImageHeight As UInt32
        <System.ComponentModel.Description("Blit Border")> _
        Public BlitBorder As UInt32

        Public Function CanGetBitmap() As Boolean Implements IImageChunk.CanGetBitmap
            Dim ic As ImageChunk = GetChildOfType(Of ImageChunk)(_Identifier.Image)
            If ic Is Nothing OrElse ic.CanGetBitmap = False Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Replaces every tile with a single ImageChunk holding the whole bitmap, and sets the
        ''' canvas to the bitmap's size with BlitBorder 0, so GetBitmap draws that one tile at (0,
        ''' 0). Unlike TextureChunk.SetBitmap, this does not dispose the bitmap.
        ''' </summary>
        Public Sub SetBitmap(ByVal Bitmap As Bitmap) Implements IImageChunk.SetBitmap
            Dim i As Integer = 0

            While i < Children.Count
                If Children(i).GetType Is GetType(ImageChunk) Then
                    Children.Remove(Children(i))
                Else
                    i += 1
                End If
            End While


            Children.Add(New ImageChunk(Me, Bitmap, Me.Name))
            ImageHeight = Bitmap.Height
            ImageWidth = Bitmap.Width
            BlitBorder = 0
        End Sub
        Public Function GetBitmap() As Bitmap Implements IImageChunk.GetBitmap
            ' With a positive canvas size the tiles are composited. If either size is 0, the Image
            ' child's bitmap is returned unchanged.
            If ImageWidth > 0 And ImageHeight > 0 Then
                Dim b As Bitmap = New Bitmap(CInt(ImageWidth), CInt(ImageHeight))
                Dim x As Integer = 0
                Dim y As Integer = 0
                Dim g As Graphics = Graphics.FromImage(b)
                ' SourceCopy makes each tile replace the pixels under it, alpha included, so
                ' overlapping borders are not blended. The clip keeps each draw to its tile, as
                ' libgdiplus would otherwise clear the rest of the bitmap.
                g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                For i As Integer = 0 To Children.Count - 1
                    If Children(i).GetType Is GetType(ImageChunk) Then
                        Dim b2 As Bitmap = (CType(Children(i), ImageChunk)).GetBitmap
                        ' A tile whose ImageChunk cannot decode is skipped without advancing x, so
                        ' the next tile takes its place.
                        If b2 IsNot Nothing Then
                            g.SetClip(New Rectangle(x, y, b2.Width, b2.Height))
                            g.DrawImage(b2, New Rectangle(x, y, b2.Width, b2.Height))
                            ' Each step moves back by twice the border, so neighbouring borders
                            ' overlap. With ImageWidth 256, 128-pixel tiles and BlitBorder 2,
                            ' tiles start at x 0, 124 and 248; after the third, x is 372, which is
                            ' at least 256, so x returns to 0 and y moves down by 124.
                            x += b2.Width - (BlitBorder * 2)
                            ' The row wraps only after a tile has started at or run past the right
                            ' edge. The row height comes from the tile just drawn, so tiles in one
                            ' row are expected to share a height.
                            If x >= b.Width Then
                                x = 0
                                y += b2.Height - (BlitBorder * 2)
                            End If
                            ' Each decoded tile is disposed after drawing. The canvas returned
                            ' below is a separate bitmap that the caller owns.
                            b2.Dispose()
                        End If
                    End If
                Next
                g.Dispose()
                Return b
            Else
                Dim ic As ImageChunk = GetChildOfType(Of ImageChunk)(_Identifier.Image)
                If ic IsNot Nothing Then Return ic.GetBitmap
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Defaults are NativeX 640, NativeY 480 and an empty shader name. The canvas matches the
        ''' bitmap and has no border, so GetBitmap returns the single tile at its full size.
        ''' </summary>
        Sub New(ByVal ParentChunk As Chunk, ByVal Bitmap As Bitmap, ByVal Name As String)
            MyBase.New(ParentChunk, _Identifier.Sprite, Name)
            Children.Add(New ImageChunk(Me, Bitmap, Name))
            NativeX = 640
            NativeY = 480
            Shader = ""
            ImageWidth = Bitmap.Width
            ImageHeight = Bitmap.Height
            BlitBorder = 0
        End Sub
        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        <System.ComponentModel.Description("Image Count")> _
        Public ReadOnly Property ImageCount() As UInt32
            Get
                ' Computed from the Image children on each call, like TextureChunk.NumMipMaps.
                Return GetChildrenOfType(Of Chunk)(_Identifier.Image).Count
            End Get
        End Property
        ''' <summary>
        ''' Layout after the NamedChunk part: NativeX, NativeY, the shader string through
        ''' WriteString, ImageWidth, ImageHeight, the live ImageCount and BlitBorder. The string
        ''' makes the header variable in length, so ReadHeader must use the matching ReadString
        ''' before the fields that follow it.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BW As New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)
            BW.Write(NativeX)
            BW.Write(NativeY)
            WriteString(BW, Shader)
            BW.Write(ImageWidth)
            BW.Write(ImageHeight)
            BW.Write(ImageCount)
            BW.Write(BlitBorder)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BR As New BinaryReader(Stream)
            Dim x As UInteger

            MyBase.ReadHeader(Stream, Length)
            NativeX = BR.ReadUInt32
            NativeY = BR.ReadUInt32
            Shader = ReadString(BR, Warnings)
            ImageWidth = BR.ReadUInt32
            ImageHeight = BR.ReadUInt32
            x = BR.ReadUInt32
            BlitBorder = BR.ReadUInt32


            ' As with textures, the stored count is only compared with the Image children present;
            ' a mismatch adds a warning and does not stop the read.
            If x <> ImageCount Then Warnings.Add("Image count differs from expected when reading sprite chunk header.")
        End Sub
    End Class
    ''' <summary>
    ''' Stores font metrics and a shader name. NumTextures is derived from the children that carry
    ''' the Texture code rather than stored.
    ''' </summary>
    Class TextureFontChunk
        Inherits NamedChunk
        Public Version As UInt32
        Public Shader As String
        <System.ComponentModel.Description("Font Size")> _
        Public FontSize As Single
        <System.ComponentModel.Description("Font Width")> _
        Public FontWidth As Single
        <System.ComponentModel.Description("Font Height")> _
        Public FontHeight As Single
        <System.ComponentModel.Description("Font Base Line")> _
        Public FontBaseLine As Single

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        <System.ComponentModel.Description("Number of Textures")> _
        Public ReadOnly Property NumTextures() As UInt32
            Get
                Return GetChildrenOfType(Of Chunk)(_Identifier.Texture).Count
            End Get
        End Property
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BW As New BinaryWriter(Stream)

            ' Unlike the other chunks in this file, Version comes before the NamedChunk part.
            ' ReadHeader reads it first as well, and moving either call alone would misread the
            ' name and every field after it.
            BW.Write(Version)
            MyBase.WriteHeader(Stream)
            WriteString(BW, Shader)
            BW.Write(FontSize)
            BW.Write(FontWidth)
            BW.Write(FontHeight)
            BW.Write(FontBaseLine)
            BW.Write(NumTextures)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BR As New BinaryReader(Stream)
            Dim x As UInteger

            Version = BR.ReadUInt32
            MyBase.ReadHeader(Stream, Length)
            Shader = ReadString(BR, Warnings)
            FontSize = BR.ReadSingle
            FontWidth = BR.ReadSingle
            FontHeight = BR.ReadSingle
            FontBaseLine = BR.ReadSingle
            x = BR.ReadUInt32


            ' A count mismatch adds a warning and does not stop the read.
            If x <> NumTextures Then Warnings.Add("Number of textures differs from expected when reading texture font chunk header.")
        End Sub
    End Class
    Partial Class TextureGlyphListChunk
        Inherits Chunk

        ''' <summary>
        ''' Keyed by each glyph's Code, so one code can hold only one glyph. Dictionary.Add in
        ''' ReadHeader throws when a code repeats.
        ''' </summary>
        Public Glyphs As New Dictionary(Of Integer, Glyph)

        Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk, _Identifier.TextureGlyphList)
        End Sub

        <System.ComponentModel.Description("Number of Glyphs")> _
        Public ReadOnly Property NumGlyphs As UInteger
            Get
                Return Glyphs.Count
            End Get
        End Property
        ''' <summary>
        ''' Writes the glyph count and then each glyph's fields in the order ReadHeader reads them.
        ''' ReadHeader takes 40 bytes per glyph (a UInt32, eight Singles and an Int32), so the Glyph
        ''' fields must be written as 4-byte values to keep the layout.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim BW As New BinaryWriter(Stream)

            BW.Write(NumGlyphs)

            For Each kvp As KeyValuePair(Of Integer, Glyph) In Glyphs
                BW.Write(kvp.Value.TextureNum)
                BW.Write(kvp.Value.BottomLeft.X)
                BW.Write(kvp.Value.BottomLeft.Y)
                BW.Write(kvp.Value.TopRight.X)
                BW.Write(kvp.Value.TopRight.Y)
                BW.Write(kvp.Value.LeftBearing)
                BW.Write(kvp.Value.RightBearing)
                BW.Write(kvp.Value.Width)
                BW.Write(kvp.Value.Advance)
                BW.Write(kvp.Value.Code)
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim BR As New BinaryReader(Stream)

            Dim n As UInteger = BR.ReadUInt32
            For i As Integer = 0 To n - 1
                Dim g As New Glyph

                g.TextureNum = BR.ReadUInt32

                ' BottomLeft and TopRight are set field by field on the new Glyph, so these fields
                ' have to be writable members of g.
                g.BottomLeft.X = BR.ReadSingle
                g.BottomLeft.Y = BR.ReadSingle
                g.TopRight.X = BR.ReadSingle
                g.TopRight.Y = BR.ReadSingle

                g.LeftBearing = BR.ReadSingle
                g.RightBearing = BR.ReadSingle
                g.Width = BR.ReadSingle
                g.Advance = BR.ReadSingle

                g.Code = BR.ReadInt32
                ' The code read from the stream becomes the dictionary key as well as the glyph's
                ' Code field.
                Glyphs.Add(g.Code, g)
            Next

            ' Each pass adds exactly one entry, so the counts differ only when Glyphs already held
            ' entries before this read.
            If n <> NumGlyphs Then Warnings.Add("Number of glyphs differs from expected when reading texture glyph list chunk header.")
        End Sub
    End Class
#End Region

End Class
