' Reads and writes short strings and four-character codes from binary streams, and pairs each
' chunk identifier with the chunk class to use for it. WriteString hands the text to a
' length-prefixed, 4-byte-aligned writer extension. ReadString reads one length byte, decodes that
' many ASCII bytes, trims the zero padding and checks how much was trimmed against the 4-byte
' alignment. It reports a mismatch through a caller-supplied warnings list instead of failing.
' ReadFourCC consumes a fixed four bytes. SetDefaultChunkTypes passes each identifier-to-class
' pairing through SetChunkType, and many identifiers share a generic class.
Imports System.IO
Imports DalnoZo.BinaryReaderExtension
Imports DalnoZo.BinaryWriterExtension

Partial Friend NotInheritable Class P3D

#Region " Properties "
#End Region

    ''' <summary>
    ''' Delegates to the WriteLengthedAlignedString extension with an alignment of 4 and the flag
    ''' False; ReadString's padding check uses the same 4 and False, so a change to either value
    ''' here should be mirrored there.
    ''' </summary>
    Public Shared Sub WriteString(ByVal BinaryWriter As BinaryWriter, ByVal [String] As String)
        Call BinaryWriter.WriteLengthedAlignedString([String], 4, False)
    End Sub
    ''' <summary>
    ''' Returns the decoded text even when the padding check fails, because the mismatch is only
    ''' recorded in Warnings, which must not be Nothing whenever a mismatch can occur. The stream
    ''' advances by the length byte plus the bytes actually read, so the reader stays in step with
    ''' the next field however much padding there was.
    ''' </summary>
    Public Shared Function ReadString(ByVal BinaryReader As BinaryReader, ByVal Warnings As List(Of String)) As String

        ' StringLength first holds the stored byte count and is later reused for the decoded
        ' character count; StringLengthDiff is the number of characters cut off by the trimming
        ' step.
        Dim StringLength, ActualStringLength, StringLengthDiff As Integer

        ' read string length
        StringLength = BinaryReader.ReadByte()

        ' read bytes from stream
        Dim RawBytes As Byte() = BinaryReader.ReadBytes(StringLength)

        ' decode string from bytes
        Dim Str As String = System.Text.Encoding.ASCII.GetString(RawBytes)

        ' Compared directly with the Integer StringLengthDiff, which is widened to Long for the
        ' comparison.
        Dim ExpectedPadding As Long

        ' Re-measured from the decoded text rather than kept from the length byte, because
        ' ReadBytes returns fewer bytes than asked for when the stream ends early. ASCII decoding
        ' yields one character per byte, so this is the number of bytes really read. A length byte
        ' of 0 gives an empty string, and the check below then compares 0 with GetAlignSize(0, 4,
        ' False).
        StringLength = Str.Length
        ' trim off padding
        Str = Str.ZeroTerminate

        ' validate padding of 0x00-characters
        ActualStringLength = Str.Length
        ' Counts every character dropped from the end, whatever it held. For example, 8 bytes read
        ' that trim to 5 characters give a difference of 3.
        StringLengthDiff = StringLength - ActualStringLength

        ' Derived from the trimmed length with the same alignment of 4 that WriteString passes to
        ' the writer extension.
        ExpectedPadding = BytesUtil.GetAlignSize(ActualStringLength, 4, False)

        ' With the example above, a warning is added unless GetAlignSize(5, 4, False) returns 3.
        ' Either way the read goes on and the trimmed text is returned.
        If ExpectedPadding <> StringLengthDiff Then
            Warnings.Add("String padding differs from expected.")
        End If

        Return Str

    End Function
    ''' <summary>
    ''' Always requests exactly four bytes, fewer only at the end of the stream, so a code shorter
    ''' than four characters still leaves the reader at the next field. The result is trimmed by
    ''' ZeroTerminate as in ReadString, but no padding check or warning is made.
    ''' </summary>
    Public Shared Function ReadFourCC(ByVal BinaryReader As BinaryReader) As String
        ' some strings are padded with \0 chars, whereby the actual data lies before a \0 char (e.g. "son\0", "ression\0")
        Return System.Text.Encoding.ASCII.GetString(BinaryReader.ReadBytes(4)).ZeroTerminate
    End Function

    ''' <summary>
    ''' Builds the default table by passing each Chunk._Identifier value and its class to
    ''' SetChunkType, one call per identifier, in the order listed. Several identifiers map to the
    ''' same class, so a class alone does not tell which identifier a chunk was read under. A new
    ''' identifier only gets a class from this method once it has its own line here.
    ''' </summary>
    Private Shared Sub SetDefaultChunkTypes()
        SetChunkType(Chunk._Identifier.ImageData, GetType(ImageDataChunk))
        SetChunkType(Chunk._Identifier.Image, GetType(ImageChunk))
        SetChunkType(Chunk._Identifier.Texture, GetType(TextureChunk))
        SetChunkType(Chunk._Identifier.TextureGroup, GetType(TextureGroupChunk))
        SetChunkType(Chunk._Identifier.Sprite, GetType(SpriteChunk))
        SetChunkType(Chunk._Identifier.TextureFont, GetType(TextureFontChunk))
        SetChunkType(Chunk._Identifier.TextureGlyphList, GetType(TextureGlyphListChunk))
        SetChunkType(Chunk._Identifier.Shader, GetType(ShaderChunk))
        SetChunkType(Chunk._Identifier.ShaderTextureParam, GetType(ShaderTextureParamChunk))
        SetChunkType(Chunk._Identifier.ShaderIntParam, GetType(ShaderIntParamChunk))
        SetChunkType(Chunk._Identifier.ShaderFloatParam, GetType(ShaderFloatParamChunk))
        SetChunkType(Chunk._Identifier.ShaderColourParam, GetType(ShaderColourParamChunk))
        SetChunkType(Chunk._Identifier.StaticWorldMesh, GetType(StaticWorldMeshChunk))
        SetChunkType(Chunk._Identifier.Mesh, GetType(MeshChunk))
        SetChunkType(Chunk._Identifier.Skin, GetType(SkinChunk))
        SetChunkType(Chunk._Identifier.PrimGroup, GetType(PrimGroupChunk))
        SetChunkType(Chunk._Identifier.OldPrimGroup, GetType(OldPrimGroupChunk))
        SetChunkType(Chunk._Identifier.VertexShader, GetType(VertexShaderChunk))
        SetChunkType(Chunk._Identifier.PositionList, GetType(PositionListChunk))
        SetChunkType(Chunk._Identifier.UVList, GetType(UVListChunk))
        SetChunkType(Chunk._Identifier.ColourList, GetType(ColourListChunk))
        SetChunkType(Chunk._Identifier.IndexList, GetType(IndexListChunk))
        SetChunkType(Chunk._Identifier.NormalList, GetType(NormalListChunk))
        SetChunkType(Chunk._Identifier.MatrixList, GetType(MatrixListChunk))
        SetChunkType(Chunk._Identifier.MatrixPalette, GetType(MatrixPaletteChunk))
        SetChunkType(Chunk._Identifier.WeightList, GetType(WeightListChunk))
        SetChunkType(Chunk._Identifier.HitAndRunLocator, GetType(HitAndRunLocatorChunk))
        SetChunkType(Chunk._Identifier.Trigger, GetType(TriggerChunk))
        SetChunkType(Chunk._Identifier.Locator2Matrix, GetType(Locator2MatrixChunk))
        SetChunkType(Chunk._Identifier.GroundCollision, GetType(GroundCollisionChunk))
        SetChunkType(Chunk._Identifier.WallCollision, GetType(WallCollisionChunk))
        SetChunkType(Chunk._Identifier.WallCollisionContainer, GetType(WallCollisionContainerChunk))
        SetChunkType(Chunk._Identifier.CollisionObject, GetType(CollisionObjectChunk))
        SetChunkType(Chunk._Identifier.CollisionVolumeOwner, GetType(CollisionVolumeOwnerChunk))
        SetChunkType(Chunk._Identifier.CollisionVolumeOwnerName, GetType(CollisionVolumeOwnerNameChunk))
        SetChunkType(Chunk._Identifier.CollisionVolume, GetType(CollisionVolumeChunk))
        SetChunkType(Chunk._Identifier.CollisionOBB, GetType(CollisionOBBChunk))
        SetChunkType(Chunk._Identifier.CollisionCylinder, GetType(CollisionCylinderChunk))
        SetChunkType(Chunk._Identifier.CollisionVector, GetType(CollisionVectorChunk))
        SetChunkType(Chunk._Identifier.CollisionObjectAttribute, GetType(CollisionObjectAttributeChunk))
        ' IntersectionLocator and most of the identifiers down to UnknownPropInstanceList share
        ' the generic NamedDataChunk instead of a dedicated class.
        SetChunkType(Chunk._Identifier.IntersectionLocator, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.Unknown3000009, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.Unknown3000002, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.WorldSky, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.Light, GetType(NamedDataChunk))
        ' WorldMesh reuses StaticWorldMeshChunk, as do the three world prop identifiers further
        ' down.
        SetChunkType(Chunk._Identifier.WorldMesh, GetType(StaticWorldMeshChunk))
        SetChunkType(Chunk._Identifier.ExportInfo, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.DynamicMesh, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.StaticMeshCollision, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.UnknownPropInstanceList, GetType(NamedDataChunk))
        ' The frontend identifiers mostly have dedicated classes; only the Pure3D object and
        ' Pure3D resource identifiers fall back to NamedDataChunk.
        SetChunkType(Chunk._Identifier.FrontendImageResource, GetType(FrontendImageResourceChunk))
        SetChunkType(Chunk._Identifier.FrontendLayer, GetType(FrontendLayerChunk))
        SetChunkType(Chunk._Identifier.FrontendPage, GetType(FrontendPageChunk))
        SetChunkType(Chunk._Identifier.FrontendPolygon, GetType(FrontendPolygonChunk))
        SetChunkType(Chunk._Identifier.FrontendProject, GetType(FrontendProjectChunk))
        SetChunkType(Chunk._Identifier.FrontendPure3DObject, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.FrontendPure3DResource, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.FrontendScreen, GetType(FrontendScreenChunk))
        SetChunkType(Chunk._Identifier.FrontendTextBible, GetType(FrontendTextBibleChunk))
        SetChunkType(Chunk._Identifier.FrontendLanguage, GetType(FrontendLanguageChunk))
        SetChunkType(Chunk._Identifier.FrontendTextBibleResource, GetType(FrontendTextBibleResourceChunk))
        SetChunkType(Chunk._Identifier.FrontendTextStyleResource, GetType(FrontendTextStyleResourceChunk))
        SetChunkType(Chunk._Identifier.FrontendGroup, GetType(FrontendGroupChunk))
        SetChunkType(Chunk._Identifier.FrontendMultiText, GetType(FrontendMultiTextChunk))
        SetChunkType(Chunk._Identifier.FrontendMultiSprite, GetType(FrontendMultiSpriteChunk))
        SetChunkType(Chunk._Identifier.FrontendStringTextBible, GetType(FrontendStringTextBibleChunk))
        SetChunkType(Chunk._Identifier.FrontendStringHardCoded, GetType(FrontendStringHardCodedChunk))
        ' Scenegraph itself uses NamedDataChunk, while its old branch, transform, drawable and
        ' sort order identifiers each get their own class.
        SetChunkType(Chunk._Identifier.Scenegraph, GetType(NamedDataChunk))
        SetChunkType(Chunk._Identifier.OldScenegraphBranch, GetType(OldScenegraphBranchChunk))
        SetChunkType(Chunk._Identifier.OldScenegraphTransform, GetType(OldScenegraphTransformChunk))
        SetChunkType(Chunk._Identifier.OldScenegraphDrawable, GetType(OldScenegraphDrawableChunk))
        SetChunkType(Chunk._Identifier.OldScenegraphSortOrder, GetType(OldScenegraphSortOrderChunk))
        SetChunkType(Chunk._Identifier.CompositeDrawable, GetType(CompositeDrawableChunk))
        SetChunkType(Chunk._Identifier.CompositeDrawablePropList, GetType(CompositeDrawablePropListChunk))
        SetChunkType(Chunk._Identifier.CompositeDrawableProp, GetType(CompositeDrawablePropChunk))
        SetChunkType(Chunk._Identifier.CompositeDrawableEffect, GetType(CompositeDrawableEffectChunk))
        SetChunkType(Chunk._Identifier.CompositeDrawableSortOrder, GetType(CompositeDrawableSortOrderChunk))
        SetChunkType(Chunk._Identifier.CompositeDrawableSkinList, GetType(CompositeDrawableSkinListChunk))
        SetChunkType(Chunk._Identifier.CompositeDrawableEffectList, GetType(CompositeDrawableEffectListChunk))
        SetChunkType(Chunk._Identifier.CompositeDrawableSkin, GetType(CompositeDrawableSkinChunk))
        SetChunkType(Chunk._Identifier.BBox, GetType(BoundingBoxChunk))
        SetChunkType(Chunk._Identifier.BSphere, GetType(BoundingSphereChunk))
        SetChunkType(Chunk._Identifier.PhysicsObject, GetType(PhysicsObjectChunk))
        SetChunkType(Chunk._Identifier.PhysicsJoint, GetType(PhysicsJointChunk))
        SetChunkType(Chunk._Identifier.PhysicsVector, GetType(PhysicsVectorChunk))
        SetChunkType(Chunk._Identifier.PhysicsInertiaMatrix, GetType(PhysicsInertiaMatrixChunk))
        SetChunkType(Chunk._Identifier.Skeleton, GetType(SkeletonChunk))
        SetChunkType(Chunk._Identifier.SkeletonJoint, GetType(SkeletonJointChunk))
        SetChunkType(Chunk._Identifier.SkeletonJointMirrorMap, GetType(SkeletonJointMirrorMapChunk))
        SetChunkType(Chunk._Identifier.SkeletonJointBonePreserve, GetType(SkeletonJointBonePreserveChunk))
        ' These two Unknown identifiers are paired with classes named after the same codes, unlike
        ' Unknown3000009 and Unknown3000002 above, which use NamedDataChunk.
        SetChunkType(Chunk._Identifier.Unknown3F00005, GetType(Data3F00005Chunk))
        SetChunkType(Chunk._Identifier.Unknown3F00006, GetType(Data3F00006Chunk))
        ' With these three, StaticWorldMeshChunk serves four identifiers besides StaticWorldMesh,
        ' so a change to that class affects how all five are read.
        SetChunkType(Chunk._Identifier.BreakableWorldProp, GetType(StaticWorldMeshChunk))
        SetChunkType(Chunk._Identifier.StaticWorldProp, GetType(StaticWorldMeshChunk))
        SetChunkType(Chunk._Identifier.BreakableWorldProp2, GetType(StaticWorldMeshChunk))
        SetChunkType(Chunk._Identifier.Pure3DFile, GetType(Pure3DFileChunk))
        SetChunkType(Chunk._Identifier.Camera, GetType(CameraChunk))
        SetChunkType(Chunk._Identifier.GameAttr, GetType(GameAttrChunk))
        SetChunkType(Chunk._Identifier.GameAttrIntParam, GetType(GameAttrIntParamChunk))
        SetChunkType(Chunk._Identifier.CarCameraData, GetType(CarCameraDataChunk))
        SetChunkType(Chunk._Identifier.RoadNode, GetType(RoadNodeChunk))
        SetChunkType(Chunk._Identifier.RenderStatus, GetType(RenderStatusChunk))
        SetChunkType(Chunk._Identifier.LightGroup, GetType(LightGroupChunk))
        SetChunkType(Chunk._Identifier.History, GetType(HistoryChunk))
        ' From Animation down to ChannelInterpolationMode, each animation identifier has a
        ' dedicated class.
        SetChunkType(Chunk._Identifier.Animation, GetType(AnimationChunk))
        SetChunkType(Chunk._Identifier.AnimationGroup, GetType(AnimationGroupChunk))
        SetChunkType(Chunk._Identifier.AnimationSize, GetType(AnimationSizeChunk))
        SetChunkType(Chunk._Identifier.AnimationGroupList, GetType(AnimationGroupListChunk))
        SetChunkType(Chunk._Identifier.EntityChannel, GetType(EntityChannelChunk))
        SetChunkType(Chunk._Identifier.ChannelInterpolationMode, GetType(ChannelInterpolationModeChunk))
        ' The old billboard, particle and emitter identifiers each map to a class of the matching
        ' name, so none of them fall back to NamedDataChunk.
        SetChunkType(Chunk._Identifier.OldBillboardQuadGroup, GetType(OldBillboardQuadGroupChunk))
        SetChunkType(Chunk._Identifier.OldBillboardQuad, GetType(OldBillboardQuadChunk))
        SetChunkType(Chunk._Identifier.OldBillboardDisplayInfo, GetType(OldBillboardDisplayInfoChunk))
        SetChunkType(Chunk._Identifier.OldBillboardPerspectiveInfo, GetType(OldBillboardPerspectiveInfoChunk))
        SetChunkType(Chunk._Identifier.OldParticleSystem, GetType(OldParticleSystemChunk))
        SetChunkType(Chunk._Identifier.OldSpriteEmitter, GetType(OldSpriteEmitterChunk))
        SetChunkType(Chunk._Identifier.OldBaseEmitter, GetType(OldBaseEmitterChunk))
        SetChunkType(Chunk._Identifier.WorldEffect, GetType(WorldEffectChunk))
        SetChunkType(Chunk._Identifier.OldFrameController, GetType(OldFrameControllerChunk))
        SetChunkType(Chunk._Identifier.MultiController, GetType(MultiControllerChunk))
        SetChunkType(Chunk._Identifier.MultiControllerTracks, GetType(MultiControllerTracksChunk))
        ' WorldInfo is the last pairing. Because the calls run in sequence, an identifier listed
        ' twice would reach SetChunkType twice, and which class it keeps would depend on
        ' SetChunkType.
        SetChunkType(Chunk._Identifier.WorldInfo, GetType(WorldInfoChunk))

    End Sub

End Class
