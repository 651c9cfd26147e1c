' Defines how the headers of mesh, skin, game-attribute, bounding-volume, render-status, camera,
' collision, road-node and static-world-mesh chunks are laid out in binary, and converts
' prim-group geometry to and from an OBJ-style Model. Each class pairs a WriteHeader with a
' ReadHeader, and the two must emit and consume the same fields in the same order on the shared
' stream. The named-chunk subclasses other than SkinChunk let NamedChunk handle its part of the
' header first. Several counts are not stored but derived from Children when written. On read, the
' stored count is only compared with the current children, and a mismatch adds a warning instead
' of failing. LoadFromOBJ rebuilds a prim group's geometry lists from a Model, and
' MeshChunk.ConvertToOBJ feeds each of its old prim groups back into one.
Imports System.IO
Imports DalnoZo.Radical.P3DEditor.P3D
Imports System.ComponentModel
Imports Microsoft.DirectX

Partial NotInheritable Class P3D

    Partial Public Class MeshChunk
        Inherits NamedChunk

        ''' <summary>
        ''' Appends the geometry of every old prim group into the same Model, in the order
        ''' GetOldPrimGroups returns them, passing this mesh's Name to each one.
        ''' </summary>
        Public Sub ConvertToOBJ(ByVal OBJ As Model)
            For Each PrimGroup In GetOldPrimGroups()
                PrimGroup.ConvertToOBJ(OBJ, Name)
            Next
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            ' Disposing a BinaryWriter also closes its underlying stream, so this writer is simply
            ' dropped once the header is written. The same holds for every reader and writer in
            ' this file.
            Dim writer = New BinaryWriter(Stream)

            ' The base header goes first, then Version and the prim-group count. ReadHeader must
            ' consume them in this same order.
            MyBase.WriteHeader(Stream)

            writer.Write(Version)
            writer.Write(NumPrimGroups)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Version = reader.ReadUInt32
            ' The stored count is not kept, because WriteHeader always writes NumPrimGroups. A
            ' disagreement is only reported as a warning.
            Dim lNumPrimGroups = reader.ReadUInt32
            If lNumPrimGroups <> NumPrimGroups Then
                Warnings.Add("Number of primitive groups differs from expected when reading mesh chunk header.")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A mesh whose header also names a skeleton. SkeletonName sits between Version and the
    ''' prim-group count, so both header methods are written out in full rather than built on
    ''' MeshChunk's.
    ''' </summary>
    Public Class SkinChunk
        Inherits MeshChunk

        <Description("Skeleton Name")> Public SkeletonName As String

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            ' Writes Name itself instead of calling MyBase.WriteHeader. MeshChunk's version would
            ' emit Version and the count back to back, leaving no place for SkeletonName.
            P3D.WriteString(writer, Name)
            writer.Write(Version)
            P3D.WriteString(writer, SkeletonName)
            writer.Write(NumPrimGroups)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            Name = ReadString(reader, Warnings)
            Version = reader.ReadUInt32
            SkeletonName = P3D.ReadString(reader, Warnings)
            ' The count is read only to move the stream past its four bytes. No comparison with
            ' NumPrimGroups is made here.
            Dim lNumPrimGroups = reader.ReadUInt32
        End Sub
    End Class

    ''' <summary>
    ''' Holds named integer parameters as child chunks. The header itself carries only Version and
    ''' the child count.
    ''' </summary>
    Public Class GameAttrChunk
        Inherits NamedChunk

        Public Version As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        'Helper functions

        Public Function GetIntParam(ByVal ParamName As String) As UInt32
            ' Linear search over Children. The type test is exact, so only GameAttrIntParamChunk
            ' instances themselves match, and with duplicate names the first one wins.
            For Each ChildChunk In Children
                If ChildChunk.GetType Is GetType(GameAttrIntParamChunk) Then
                    If DirectCast(ChildChunk, GameAttrIntParamChunk).ParamName = ParamName Then
                        Return DirectCast(ChildChunk, GameAttrIntParamChunk).Value
                    End If
                End If
            Next
            ' Nothing converts to 0 for UInt32. A missing parameter and a parameter whose value is
            ' 0 therefore return the same result: GetIntParam("x") with no such child gives 0.
            Return Nothing
        End Function

        ''' <summary>
        ''' Updates the first child with a matching name in place, so the parameter's position among
        ''' the children is kept. A new child is appended only when no match exists.
        ''' </summary>
        Public Sub SetIntParam(ByVal ParamName As String, ByVal Value As UInt32)
            For Each ChildChunk In Children
                If ChildChunk.GetType Is GetType(GameAttrIntParamChunk) Then
                    If DirectCast(ChildChunk, GameAttrIntParamChunk).ParamName = ParamName Then
                        DirectCast(ChildChunk, GameAttrIntParamChunk).Value = Value
                        Return
                    End If
                End If
            Next

            ' Appending here raises NumParams by one, and the next WriteHeader reports that count.
            Children.Add(New GameAttrIntParamChunk(Me, ParamName, Value))
        End Sub

        <Description("Number of Parameters")>
        Public ReadOnly Property NumParams As UInt32
            Get
                ' Counts every child, whatever its type, so any non-parameter child placed under
                ' this chunk also enters the written count.
                Return CUInt(Children.Count)
            End Get
        End Property

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            writer.Write(Version)
            writer.Write(NumParams)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Version = reader.ReadUInt32
            ' Compared against the children present when the header is read. A mismatch only adds
            ' a warning, and the read value is discarded.
            Dim lNumParams = reader.ReadUInt32
            If lNumParams <> NumParams Then
                Warnings.Add("Number of parameters differs from expected when reading game attr chunk header.")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One name/value pair: the name string followed by a 32-bit unsigned value, with no version
    ''' field.
    ''' </summary>
    Public Class GameAttrIntParamChunk
        Inherits Chunk

        <Description("Parameter Name")> Public ParamName As String
        Public Value As UInt32

        ''' <summary>
        ''' Builds a parameter directly with the GameAttrIntParam identifier. SetIntParam uses this
        ''' constructor when it appends.
        ''' </summary>
        Public Sub New(ByVal ParentChunk As Chunk, ByVal ParamName As String, ByVal Value As UInt32)
            MyBase.New(ParentChunk, _Identifier.GameAttrIntParam)

            Me.ParamName = ParamName
            Me.Value = Value
        End Sub

        ''' <summary>
        ''' Leaves ParamName and Value at their defaults; ReadHeader or direct assignment sets them.
        ''' </summary>
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            P3D.WriteString(writer, ParamName)
            writer.Write(Value)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            ParamName = P3D.ReadString(reader, Warnings)
            Value = reader.ReadUInt32
        End Sub
    End Class

    ''' <summary>
    ''' A box stored as two corner vectors. Low is written before High and must be read back in that
    ''' order.
    ''' </summary>
    Public Class BoundingBoxChunk
        Inherits Chunk

        Public Low As Vector3
        Public High As Vector3

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Low As Vector3, ByVal High As Vector3)
            MyBase.New(ParentChunk, _Identifier.BBox)

            Me.Low = Low
            Me.High = High
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            writer.Write(Low)
            writer.Write(High)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            Low = reader.ReadVector3
            High = reader.ReadVector3
        End Sub
    End Class

    ''' <summary>
    ''' A centre vector followed by the radius, which BinaryWriter writes as a 4-byte Single.
    ''' </summary>
    Public Class BoundingSphereChunk
        Inherits Chunk

        Public Centre As Vector3
        Public Radius As Single

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Centre As Vector3, ByVal Radius As Single)
            MyBase.New(ParentChunk, _Identifier.BSphere)

            Me.Centre = Centre
            Me.Radius = Radius
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            writer.Write(Centre)
            writer.Write(Radius)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            Centre = reader.ReadVector3
            Radius = reader.ReadSingle
        End Sub
    End Class

    ''' <summary>
    ''' Carries only CastShadow, written as a full 32-bit unsigned integer even though it is named
    ''' like a flag.
    ''' </summary>
    Public Class RenderStatusChunk
        Inherits Chunk

        <Description("Cast Shadow")> Public CastShadow As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal CastShadow As UInt32)
            MyBase.New(ParentChunk, _Identifier.RenderStatus)

            Me.CastShadow = CastShadow
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            writer.Write(CastShadow)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            CastShadow = reader.ReadUInt32
        End Sub
    End Class

    ''' <summary>
    ''' NumSubObject is a plain field set by the constructor or ReadHeader. NumOwner, by contrast,
    ''' is derived from the owner children each time it is read.
    ''' </summary>
    Public Class CollisionObjectChunk
        Inherits NamedChunk

        Public Version As UInt32
        <Description("Material Name")> Public MaterialName As String
        <Description("Number of Sub Objects")> Public NumSubObject As UInt32
        <Description("Number of Owners")> Public ReadOnly Property NumOwner As UInt32
            Get
                ' Reflects the children at the moment of the call, so adding or removing owner
                ' chunks changes the value the next WriteHeader emits.
                Return CUInt(GetOwners.Count)
            End Get
        End Property

        Public Function GetOwners() As Chunk()
            ' Filters on the CollisionVolumeOwner identifier and asks for plain Chunk results.
            ' Callers that need CollisionVolumeOwnerChunk members must cast.
            Return GetChildrenOfType(Of Chunk)(_Identifier.CollisionVolumeOwner)
        End Function

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Name As String, ByVal Version As UInt32, ByVal MaterialName As String, ByVal NumSubObject As UInt32)
            MyBase.New(ParentChunk, _Identifier.CollisionObject, Name)

            Me.Version = Version
            Me.MaterialName = MaterialName
            Me.NumSubObject = NumSubObject
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            writer.Write(Version)
            P3D.WriteString(writer, MaterialName)
            ' The layout after the name is Version, MaterialName, NumSubObject, then the owner
            ' count. ReadHeader mirrors it field by field.
            writer.Write(NumSubObject)
            writer.Write(NumOwner)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Version = reader.ReadUInt32
            MaterialName = P3D.ReadString(reader, Warnings)

            ' NumSubObject keeps the value as read. The owner count can only be checked against
            ' the current owner children, because NumOwner has no setter.
            NumSubObject = reader.ReadUInt32
            Dim lNumOwner = reader.ReadUInt32
            If lNumOwner <> NumOwner Then
                Warnings.Add("Number of owners differs from expected when reading collision object chunk header.")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Camera settings after the name: Version, four Singles, then three vectors.
    ''' </summary>
    Public Class CameraChunk
        Inherits NamedChunk

        Public Version As UInt32
        <System.ComponentModel.Description("Field of View")> Public FieldOfView As Single
        <System.ComponentModel.Description("Aspect Ratio")> Public AspectRatio As Single
        <System.ComponentModel.Description("Near Clip")> Public NearClip As Single
        <System.ComponentModel.Description("Far Clip")> Public FarClip As Single
        Public Position As Vector3
        Public Look As Vector3
        Public Up As Vector3

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Name As String, ByVal Version As UInt32, ByVal FieldOfView As Single, ByVal AspectRatio As Single, ByVal NearClip As Single, ByVal FarClip As Single, ByVal Position As Vector3, ByVal Look As Vector3, ByVal Up As Vector3)
            MyBase.New(ParentChunk, _Identifier.Camera, Name)

            Me.Version = Version
            Me.FieldOfView = FieldOfView
            Me.AspectRatio = AspectRatio
            Me.NearClip = NearClip
            Me.FarClip = FarClip
            Me.Position = Position
            Me.Look = Look
            Me.Up = Up
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            ' This order is the file layout. Moving any write without moving the matching read in
            ' ReadHeader would shift every later field.
            MyBase.WriteHeader(Stream)

            writer.Write(Version)
            writer.Write(FieldOfView)
            writer.Write(AspectRatio)
            writer.Write(NearClip)
            writer.Write(FarClip)
            writer.Write(Position)
            writer.Write(Look)
            writer.Write(Up)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Version = reader.ReadUInt32
            FieldOfView = reader.ReadSingle
            AspectRatio = reader.ReadSingle
            NearClip = reader.ReadSingle
            FarClip = reader.ReadSingle
            Position = reader.ReadVector3
            Look = reader.ReadVector3
            Up = reader.ReadVector3
        End Sub
    End Class

    ''' <summary>
    ''' Groups CollisionVolumeOwnerName children. Its header holds nothing but their count.
    ''' </summary>
    Public Class CollisionVolumeOwnerChunk
        Inherits Chunk

        <Description("Number of Names")> Public ReadOnly Property NumNames As UInt32
            Get
                ' Counts with Chunk as the element type, while GetNames requests
                ' CollisionVolumeOwnerNameChunk. Both filter on the same identifier, so the count
                ' and the array describe the same children.
                Return CUInt(GetChildrenOfType(Of Chunk)(_Identifier.CollisionVolumeOwnerName).Count)
            End Get
        End Property

        Public Function GetNames() As CollisionVolumeOwnerNameChunk()
            Return GetChildrenOfType(Of CollisionVolumeOwnerNameChunk)(_Identifier.CollisionVolumeOwnerName)
        End Function

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        ''' <summary>
        ''' Convenience constructor that supplies the CollisionVolumeOwner identifier itself.
        ''' </summary>
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk, _Identifier.CollisionVolumeOwner)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            writer.Write(NumNames)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            ' The count is the whole header, so after this check there is nothing more to read
            ' here.
            Dim lNumNames = reader.ReadUInt32
            If lNumNames <> NumNames Then
                Warnings.Add("Number of names differs from expected when reading collision volume owner chunk header.")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Carries only its name, so both header methods defer entirely to NamedChunk and add no bytes
    ''' of their own.
    ''' </summary>
    Public Class CollisionVolumeOwnerNameChunk
        Inherits NamedChunk

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Name As String)
            MyBase.New(ParentChunk, _Identifier.CollisionVolumeOwnerName, Name)
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)
        End Sub
    End Class

    ''' <summary>
    ''' A collision volume that can hold further volumes as children. Its header stores an object
    ''' reference index, a signed owner index and the count of child volumes.
    ''' </summary>
    Public Class CollisionVolumeChunk
        Inherits Chunk

        <Description("Object Reference Index")> Public ObjectReferenceIndex As UInt32
        <Description("Owner Index")> Public OwnerIndex As Int32

        <Description("Number of Sub Volumes")> Public ReadOnly Property NumSubVolume As UInt32
            Get
                ' Counts only children carrying the CollisionVolume identifier, that is, nested
                ' volumes rather than every child.
                Return CUInt(GetChildrenOfType(Of Chunk)(_Identifier.CollisionVolume).Length)
            End Get
        End Property

        Public Sub New(ByVal ParentChunk As Chunk, ByVal ObjectReferenceIndex As UInt32, ByVal OwnerIndex As Int32)
            MyBase.New(ParentChunk, _Identifier.CollisionVolume)

            Me.ObjectReferenceIndex = ObjectReferenceIndex
            Me.OwnerIndex = OwnerIndex
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            writer.Write(ObjectReferenceIndex)
            ' OwnerIndex is written as a signed 32-bit value, matching the ReadInt32 in
            ' ReadHeader.
            writer.Write(OwnerIndex)
            writer.Write(NumSubVolume)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            ObjectReferenceIndex = reader.ReadUInt32
            OwnerIndex = reader.ReadInt32
            Dim lNumSubVolume As UInt32 = reader.ReadUInt32
            If lNumSubVolume <> NumSubVolume Then
                Warnings.Add("Number of sub volumes differs from expected when reading collision volume chunk header.")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Three Single lengths and nothing else in the header, always in the order Length1, Length2,
    ''' Length3.
    ''' </summary>
    Public Class CollisionOBBChunk
        Inherits Chunk

        <Description("Length")> Public Length1 As Single
        <Description("Length 2")> Public Length2 As Single
        <Description("Length 3")> Public Length3 As Single

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Length1 As Single, ByVal Length2 As Single, ByVal Length3 As Single)
            MyBase.New(ParentChunk, _Identifier.CollisionOBB)

            Me.Length1 = Length1
            Me.Length2 = Length2
            Me.Length3 = Length3
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            writer.Write(Length1)
            writer.Write(Length2)
            writer.Write(Length3)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            Length1 = reader.ReadSingle
            Length2 = reader.ReadSingle
            Length3 = reader.ReadSingle
        End Sub
    End Class

    ''' <summary>
    ''' The header is 10 bytes: two 4-byte Singles, then a 2-byte FlatEnd.
    ''' </summary>
    Public Class CollisionCylinderChunk
        Inherits Chunk

        <Description("Cylinder Radius")> Public CylinderRadius As Single
        Public Length As Single
        <Description("Flat End")> Public FlatEnd As UShort

        Public Sub New(ByVal ParentChunk As Chunk, ByVal CylinderRadius As Single, ByVal Length As Single, ByVal FlatEnd As UShort)
            MyBase.New(ParentChunk, _Identifier.CollisionCylinder)

            Me.CylinderRadius = CylinderRadius
            Me.Length = Length
            Me.FlatEnd = FlatEnd
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            writer.Write(CylinderRadius)
            writer.Write(Length)
            writer.Write(FlatEnd)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            CylinderRadius = reader.ReadSingle
            ' Me is required here. The Length parameter of this method shadows the Length field,
            ' so a bare Length would assign to the parameter and leave the field unchanged.
            Me.Length = reader.ReadSingle
            FlatEnd = reader.ReadUInt16
        End Sub
    End Class

    ''' <summary>
    ''' A single vector with no other header fields.
    ''' </summary>
    Public Class CollisionVectorChunk
        Inherits Chunk

        Public Vector As Vector3

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Vector As Vector3)
            MyBase.New(ParentChunk, _Identifier.CollisionVector)

            Me.Vector = Vector
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            writer.Write(Vector)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            Vector = reader.ReadVector3
        End Sub
    End Class

    ''' <summary>
    ''' Mixes 16-bit and 32-bit fields, so field widths matter as much as order. The header totals
    ''' 26 bytes (2+4+2+2+2+2+4+4+4). Changing a field's declared type changes which BinaryWriter
    ''' overload is chosen and shifts everything after it.
    ''' </summary>
    Public Class CollisionObjectAttributeChunk
        Inherits Chunk

        <Description("Static Attribute")> Public StaticAttribute As UInt16
        <Description("Default Area")> Public DefaultArea As UInt32
        <Description("Can Roll")> Public CanRoll As UInt16
        <Description("Can Slide")> Public CanSlide As UInt16
        <Description("Can Spin")> Public CanSpin As UInt16
        <Description("Can Bounce")> Public CanBounce As UInt16
        <Description("Extra Attribute")> Public ExtraAttribute1 As UInt32
        <Description("Extra Attribute 2")> Public ExtraAttribute2 As UInt32
        <Description("Extra Attribute 3")> Public ExtraAttribute3 As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal StaticAttribute As UInt16, ByVal DefaultArea As UInt32, ByVal CanRoll As UInt16, ByVal CanSlide As UInt16, ByVal CanSpin As UInt16, ByVal CanBounce As UInt16, ByVal ExtraAttribute1 As UInt32, ByVal ExtraAttribute2 As UInt32, ByVal ExtraAttribute3 As UInt32)
            MyBase.New(ParentChunk, _Identifier.CollisionObjectAttribute)

            Me.StaticAttribute = StaticAttribute
            Me.DefaultArea = DefaultArea
            Me.CanRoll = CanRoll
            Me.CanSlide = CanSlide
            Me.CanSpin = CanSpin
            Me.CanBounce = CanBounce
            Me.ExtraAttribute1 = ExtraAttribute1
            Me.ExtraAttribute2 = ExtraAttribute2
            Me.ExtraAttribute3 = ExtraAttribute3
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            writer.Write(StaticAttribute)
            writer.Write(DefaultArea)
            writer.Write(CanRoll)
            writer.Write(CanSlide)
            writer.Write(CanSpin)
            writer.Write(CanBounce)
            writer.Write(ExtraAttribute1)
            writer.Write(ExtraAttribute2)
            writer.Write(ExtraAttribute3)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            ' Each Read call must match the width of the matching field's type in WriteHeader. For
            ' example, reading DefaultArea with ReadUInt16 would misalign CanRoll and every field
            ' after it.
            StaticAttribute = reader.ReadUInt16
            DefaultArea = reader.ReadUInt32
            CanRoll = reader.ReadUInt16
            CanSlide = reader.ReadUInt16
            CanSpin = reader.ReadUInt16
            CanBounce = reader.ReadUInt16
            ExtraAttribute1 = reader.ReadUInt32
            ExtraAttribute2 = reader.ReadUInt32
            ExtraAttribute3 = reader.ReadUInt32
        End Sub
    End Class

    ''' <summary>
    ''' After the name come a 32-bit value, two strings, then two more 32-bit values. The strings go
    ''' through P3D.WriteString and ReadString like the other strings in this file.
    ''' </summary>
    Public Class RoadNodeChunk
        Inherits NamedChunk

        Public Unknown As UInt32
        <Description("Unknown 2")> Public Unknown2 As String
        <Description("Unknown 3")> Public Unknown3 As String
        <Description("Unknown 4")> Public Unknown4 As UInt32
        <Description("Unknown 5")> Public Unknown5 As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            writer.Write(Unknown)

            P3D.WriteString(writer, Unknown2)
            P3D.WriteString(writer, Unknown3)

            writer.Write(Unknown4)
            writer.Write(Unknown5)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Unknown = reader.ReadUInt32
            Unknown2 = P3D.ReadString(reader, Warnings)
            Unknown3 = P3D.ReadString(reader, Warnings)
            Unknown4 = reader.ReadUInt32
            Unknown5 = reader.ReadUInt32
        End Sub
    End Class

    ''' <summary>
    ''' Adds two 32-bit values after the name, and RenderOrder is the second of them.
    ''' </summary>
    Public Class StaticWorldMeshChunk
        Inherits NamedChunk

        Public Unknown As UInt32
        <Description("Render Order")> Public RenderOrder As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim writer = New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            writer.Write(Unknown)
            writer.Write(RenderOrder)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim reader = New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Unknown = reader.ReadUInt32
            RenderOrder = reader.ReadUInt32
        End Sub
    End Class

    Partial Public Class OldPrimGroupChunk
        Inherits Chunk

        Public Version As UInt32
        <Description("Shader Name")> Public ShaderName As String
        ''' <summary>
        ''' LoadFromOBJ always sets this to TriangleList.
        ''' </summary>
        <Description("Primitive Type")> Public PrimitiveType As _PrimitiveType

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As _Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Version As UInt32, ByVal ShaderName As String, ByVal PrimitiveType As _PrimitiveType)
            MyBase.New(ParentChunk, _Identifier.OldPrimGroup)
            Me.Version = Version
            Me.ShaderName = ShaderName
            Me.PrimitiveType = PrimitiveType
        End Sub

        ''' <summary>
        ''' Replaces this group's geometry with OBJ's faces, or only those matching Material when
        ''' SingleMaterial is set. The result is an unindexed triangle list in which every face
        ''' corner gets its own position, UV and normal entry. For example, two triangles sharing an
        ''' edge yield six positions, not four. No IndexListChunk is added back, so NumIndices reads
        ''' 0 afterwards. ConvertFacesToTriangles runs on the caller's Model before any face is
        ''' read.
        ''' </summary>
        Public Sub LoadFromOBJ(ByVal OBJ As Model, ByVal SingleMaterial As Boolean, ByVal Material As String)
            'Convert faces to triangles
            OBJ.ConvertFacesToTriangles()

            'Old prim groups probably aren't compatible with skinning, so remove children
            Dim i As Int32
            ' i advances only when a child is kept. After RemoveAt, the next child slides into
            ' slot i, so advancing then would skip it.
            i = 0
            Do While i < Children.Count
                ' Children of the listed types fall through the empty cases to RemoveAt. Other
                ' children are removed only when their identifier is PackedNormalList or
                ' WeightList.
                Select Case Children(i).GetType
                    Case GetType(P3D.ColourListChunk)
                    Case GetType(P3D.IndexListChunk)
                    Case GetType(P3D.MatrixListChunk)
                    Case GetType(P3D.MatrixPaletteChunk)
                    Case GetType(P3D.NormalListChunk)
                    Case GetType(P3D.PositionListChunk)
                    Case GetType(P3D.UVListChunk)
                    Case Else
                        'Also remove chunks with some specific identifiers
                        Select Case Children(i).Identifier
                            Case _Identifier.PackedNormalList, _Identifier.WeightList
                            Case Else
                                i += 1
                                ' Continue Do skips the RemoveAt below, keeping this child.
                                Continue Do
                        End Select
                End Select
                Children.RemoveAt(i)
            Loop

            'Work out what we can from the object
            PrimitiveType = _PrimitiveType.TriangleList
            ' These flags are decided once for the whole group. Either every corner gets a UV or
            ' normal entry or none does, which keeps those lists the same length as positions.
            Dim HasNormals = OBJ.HasVertexNormals(False, False, SingleMaterial, Material)
            Dim HasUV = OBJ.HasTextureCoordinates(False, SingleMaterial, Material)

            'Create arrays for lists
            Dim positions As New List(Of Vector3)
            ' uvs and normals stay Nothing when they are not needed, and every later use is
            ' guarded by the same flag.
            Dim uvs As Generic.List(Of Vector2) = Nothing
            If HasUV Then uvs = New Generic.List(Of Vector2)
            Dim normals As List(Of Vector3) = Nothing
            If HasNormals Then normals = New List(Of Vector3)

            'Directly add faces, since indexes will automatically line up
            For Each FaceItem In OBJ.Faces
                ' With SingleMaterial False every face is taken. Otherwise only faces whose
                ' material compares equal to Material are taken.
                If SingleMaterial = False OrElse NullAwareCompare(FaceItem.Material, Material, True) Then
                    'Reverse vertex order, taking into account X cordinates get flipped
                    Dim reversedVertexList = FaceItem.Vertices.ToArray
                    ' Mirroring X reverses each triangle's winding, so the corners are emitted in
                    ' reverse to compensate. Corners a, b, c come out as c, b, a.
                    Array.Reverse(reversedVertexList)
                    For Each VertexItem In reversedVertexList
                        ' OBJ indices are 1-based, hence the subtraction: a PositionIndex of 3
                        ' reads VertexPositions(2).
                        positions.Add(OBJ.VertexPositions(CInt(VertexItem.PositionIndex - 1)).Position.FlipX)
                        If HasUV Then
                            ' An index of 0 marks a corner with no texture coordinate. It still
                            ' gets a (0,0) entry so that uvs stays aligned with positions.
                            If VertexItem.TextureCoordinateIndex <> 0 Then
                                uvs.Add(OBJ.VertexTextureCoordinates(CInt(VertexItem.TextureCoordinateIndex - 1)))
                            Else
                                uvs.Add(New Vector2(0, 0))
                            End If
                        End If
                        If HasNormals Then
                            ' Same rule as for UVs: a zero vector is used when there is no normal.
                            ' Present normals are mirrored with FlipX, as the positions are.
                            If VertexItem.NormalIndex <> 0 Then
                                normals.Add(OBJ.VertexNormals(CInt(VertexItem.NormalIndex - 1)).FlipX)
                            Else
                                normals.Add(New Vector3(0, 0, 0))
                            End If
                        End If
                    Next
                End If
            Next

            'Add chunks
            Children.Add(New PositionListChunk(Me, positions.ToArray))
            ' These lists are added after the removal pass, so each appears once. The UV and
            ' normal lists are added only when their flag was set.
            If HasUV Then Children.Add(New UVListChunk(Me, 0, uvs.ToArray))
            If HasNormals Then Children.Add(New NormalListChunk(Me, normals.ToArray))

        End Sub

        <Description("Number of Vertices")> Public ReadOnly Property NumVertices As UInt32
            Get
                Dim plc = GetPositionList()
                ' Nothing becomes 0 for UInt32, so a group without a position list reports zero
                ' vertices.
                If plc Is Nothing Then Return Nothing
                Return CUInt(plc.Positions.Length)
            End Get
        End Property

        <Description("Number of Indices")> Public ReadOnly Property NumIndices As UInt32
            Get
                Dim ilc = GetIndexList()
                ' Returns 0 when there is no index list, which is the state LoadFromOBJ leaves
                ' behind.
                If ilc Is Nothing Then Return Nothing
                Return CUInt(ilc.Indices.Length)
            End Get
        End Property

        <Description("Number of Matrices")> Public ReadOnly Property NumMatrices As UInt32
            Get
                Dim mpc = GetMatrixPalette()
                ' Returns 0 when there is no matrix palette child.
                If mpc Is Nothing Then Return Nothing
                Return CUInt(mpc.Matrices.Count)
            End Get
        End Property
    End Class

End Class
