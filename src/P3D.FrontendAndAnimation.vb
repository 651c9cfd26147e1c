' Defines the chunk types for frontend screen data and for animation and old billboard data in the
' P3D chunk tree. The frontend types cover text bibles with per-language string tables, resource
' references, layers, groups, bounded drawables and polygons. Each class has a WriteHeader and a
' ReadHeader that mirror each other, so fields go out and come back in the same order. Several
' counts, such as NumStrings, NumPoints and NumGroups, are derived from list sizes or child chunks
' at write time, while others, such as NumQuads and NumChannels, are plain stored fields.
' FrontendLanguageChunk also resolves strings: it hashes a name, finds that hash in its table, and
' slices its UTF-16 buffer at the matching byte offset.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports DalnoZo

Partial Friend NotInheritable Class P3D
#Region "Frontend (Platos language?)"

#Region "Text"
    ''' <summary>
    ''' Text bible container whose header lists the languages of its FrontendLanguage children, one
    ''' letter per child.
    ''' </summary>
    Public Class FrontendTextBibleChunk
        Inherits P3D.NamedChunk
        ''' <summary>
        ''' Builds the letter string by walking Children in order and appending one letter per
        ''' FrontendLanguageChunk found; other child types are skipped. For example, an English
        ''' child followed by a German child yields "EG". Any language byte outside the four named
        ''' cases, Spanish and unrecognised values alike, maps to "S".
        ''' </summary>
        Public ReadOnly Property Languages() As String
            Get
                Dim str As String = ""

                For Each child As P3D.Chunk In Children
                    If child.IsType(Chunk._Identifier.FrontendLanguage, GetType(FrontendLanguageChunk)) Then
                        Dim LanguageChunk As FrontendLanguageChunk = DirectCast(child, FrontendLanguageChunk)
                        Select Case LanguageChunk.Language
                            Case FrontendLanguageChunk._Language.English
                                str &= "E"
                            Case FrontendLanguageChunk._Language.French
                                str &= "F"
                            Case FrontendLanguageChunk._Language.German
                                str &= "G"
                            Case FrontendLanguageChunk._Language.Italian
                                str &= "I"
                            Case Else
                                str &= "S"
                        End Select
                    End If
                Next child

                Return str
            End Get
        End Property
        ''' <summary>
        ''' The count is the length of Languages, so it always agrees with the letters written after
        ''' it; with no language children it is 0 and the string is empty.
        ''' </summary>
        <System.ComponentModel.Description("Number of Languages")> _
        Public ReadOnly Property NumLanguages() As UInt32
            Get
                Return CType(Languages.Length, UInt32)
            End Get
        End Property
        ''' <summary>
        ''' Passes parent and identifier to the base; header values come from ReadHeader or from the
        ''' children, not from the constructor.
        ''' </summary>
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        ''' <summary>
        ''' Writes the named base header, then the count, then the letter string, all computed from
        ''' the current children rather than from stored fields.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(NumLanguages)
            WriteString(Writer, Languages)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            MyBase.ReadHeader(Stream, Length)

            ' The count and letter string are read only to move the stream past them and are not
            ' stored; Languages and NumLanguages are always recomputed from the children.
            Dim numLangs As UInt32 = Reader.ReadUInt32()
            Dim chars As String = P3D.ReadString(Reader, Warnings)
        End Sub
    End Class
    ''' <summary>
    ''' One language's string table: a list of name hashes, a parallel list of byte offsets, and a
    ''' UTF-16 buffer of null-terminated strings that those offsets point into.
    ''' </summary>
    Public Class FrontendLanguageChunk
        Inherits NamedChunk
        ''' <summary>
        ''' Each value is the ASCII code of the letter FrontendTextBibleChunk.Languages uses for
        ''' that language, so the byte stored in the file is the letter itself.
        ''' </summary>
        Enum _Language As Byte
            English = Asc("E"c)
            French = Asc("F"c)
            German = Asc("G"c)
            Italian = Asc("I"c)
            Spanish = Asc("S"c)
        End Enum
        Public Language As _Language
        ''' <summary>
        ''' The count comes from Hashes only; Offsets must hold the same number of entries, because
        ''' the reader reads that many of each.
        ''' </summary>
        <System.ComponentModel.Description("Number of Strings")> _
        Public ReadOnly Property NumStrings() As UInt32
            Get
                Return CType(Hashes.Count, UInt32)
            End Get
        End Property
        ''' <summary>
        ''' Byte length of the buffer in UTF-16 little-endian, two bytes per char and no byte order
        ''' mark; for example, a 10-char buffer gives 20.
        ''' </summary>
        <System.ComponentModel.Description("Size of Buffer")> _
        Public ReadOnly Property SizeOfBuffer() As UInt32
            Get
                Return CType(Text.Encoding.Unicode.GetByteCount(Buffer), UInt32)
            End Get
        End Property
        ''' <summary>
        ''' Divisor used by GetNameHash; it is written to and read from the header, so lookups hash
        ''' with the table's own value.
        ''' </summary>
        Public Modulo As UInt32
        ''' <summary>
        ''' Hashes(i) and Offsets(i) describe the same string, so both lists must be kept in the
        ''' same order.
        ''' </summary>
        Public Hashes As New List(Of UInt32)
        Public Offsets As New List(Of UInt32)
        ''' <summary>
        ''' Holds every string back to back, each ended by a null char; Offsets are byte positions
        ''' into this text, not char positions.
        ''' </summary>
        Public Buffer As String = ""

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            ' Field order is language byte, count, modulus, buffer size, all hashes, all offsets,
            ' then the raw buffer bytes; ReadHeader expects exactly this order.
            Writer.Write(CByte(Language))
            Writer.Write(NumStrings)
            Writer.Write(Modulo)
            Writer.Write(SizeOfBuffer)
            For Each Hash As UInt32 In Hashes
                Writer.Write(Hash)
            Next Hash
            For Each Offset As UInt32 In Offsets
                Writer.Write(Offset)
            Next Offset
            ' SizeOfBuffer above counts exactly these bytes, so the reader knows where the buffer
            ' ends.
            Writer.Write(Text.Encoding.Unicode.GetBytes(Buffer))
        End Sub
        ''' <summary>
        ''' Rolling hash: for each char, the running value is shifted left 6 bits, the char code is
        ''' added, and the sum is reduced mod Modulo. With Modulo 1000, "AB" gives 65 after 'A',
        ''' then 66 + (65 &lt;&lt; 6) = 66 + 4160 = 4226, and 4226 mod 1000 = 226. An empty name
        ''' hashes to 0.
        ''' </summary>
        Public Function GetNameHash(ByVal Name As String) As UInt32
            Dim Hash As UInt32 = 0
            Dim I As Integer
            For Each C As Char In Name
                I = AscW(C)
                ' Integer plus UInt32 widens to Long, so the addition itself cannot overflow, but
                ' bits shifted past the top of the 32-bit Hash are dropped. A Modulo of 0 makes
                ' the Mod throw DivideByZeroException.
                Hash = CType(((I + (Hash << 6)) Mod Modulo), UInt32)
            Next
            Return Hash
        End Function
        ''' <summary>
        ''' Linear search that returns the first matching position, or -1 when the hash is absent;
        ''' when two names collide on one hash, only the earlier entry is reachable.
        ''' </summary>
        Public Function GetStringIndex(ByVal Hash As UInt32) As Integer
            Return Hashes.IndexOf(Hash)
        End Function
        Public Function GetStringIndex(ByVal Name As String) As Integer
            Return GetStringIndex(GetNameHash(Name))
        End Function
        ''' <summary>
        ''' Name lookup runs hash, then index, then offset, then buffer slice; it returns Nothing
        ''' when the hash is not in the table.
        ''' </summary>
        Public Function GetString(ByVal Name As String) As String
            Dim Index As Integer = GetStringIndex(Name)
            If (Index = -1) Then Return Nothing
            Return GetStringFromIndex(Index)
        End Function
        Public Function GetString(ByVal Hash As UInt32) As String
            Dim Index As Integer = GetStringIndex(Hash)
            If (Index = -1) Then Return Nothing
            Return GetStringFromIndex(Index)
        End Function
        ''' <summary>
        ''' Rejects indexes outside Offsets and offsets above Integer.MaxValue, which could not be
        ''' converted to the Integer that GetStringFromOffset takes.
        ''' </summary>
        Public Function GetStringFromIndex(ByVal Index As Integer) As String
            If (Index < 0 OrElse Index >= Offsets.Count) Then Return Nothing
            If (Offsets(Index) > CType(Integer.MaxValue, UInt32)) Then Return Nothing
            Return GetStringFromOffset(CType(Offsets(Index), Integer))
        End Function
        ''' <summary>
        ''' Halves the byte offset to get a char index (offset 10 gives char 5; an odd offset rounds
        ''' down). It then returns the text up to the next null char, or to the end of the buffer if
        ''' none follows.
        ''' </summary>
        Public Function GetStringFromOffset(ByVal Offset As Integer) As String
            If (Buffer Is Nothing) Then Return Nothing
            Dim Start As Integer = Offset \ 2
            ' A start equal to Buffer.Length is allowed and gives an empty string; negative or
            ' larger starts give Nothing.
            If (Start < 0 OrElse Start > Buffer.Length) Then Return Nothing
            Dim I As Integer = Buffer.IndexOf(ControlChars.NullChar, Start)
            If (I = -1) Then I = Buffer.Length
            Dim C As Integer = I - Start
            Return Buffer.Substring(Start, C)
        End Function
        ''' <summary>
        ''' Reads fields in the order WriteHeader writes them. Hashes and Offsets are appended to,
        ''' not replaced, so reading into a chunk that already holds entries keeps the old ones in
        ''' front.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            MyBase.ReadHeader(Stream, Length)

            Language = CType(Reader.ReadByte(), _Language)
            Dim TmpNumStrings As UInt32 = Reader.ReadUInt32()
            Modulo = Reader.ReadUInt32()
            Dim TmpSizeOfBuffer As UInt32 = Reader.ReadUInt32()
            ' The loops run zero times for a count of 0; CInt throws OverflowException for a count
            ' above Integer.MaxValue.
            For I As Integer = 0 To CInt(TmpNumStrings) - 1
                Dim Hash As UInt32 = Reader.ReadUInt32()
                Hashes.Add(Hash)
            Next I
            For I As Integer = 0 To CInt(TmpNumStrings) - 1
                Dim Offset As UInt32 = Reader.ReadUInt32()
                Offsets.Add(Offset)
            Next I
            ' On a seekable stream, the stated buffer size is clamped to the bytes left, so a
            ' truncated stream yields a shorter buffer; for example, a size of 100 with 60 bytes
            ' remaining reads 60.
            Dim BufferByteCount As Long = TmpSizeOfBuffer
            If Stream.CanSeek Then
                BufferByteCount = Math.Max(0L, Math.Min(BufferByteCount, Stream.Length - Stream.Position))
            End If
            ' With an odd byte count, the trailing single byte cannot form a UTF-16 char and is
            ' decoded as a replacement char.
            Buffer = Text.Encoding.Unicode.GetString(Reader.ReadBytes(CInt(BufferByteCount)))
        End Sub
    End Class
    ''' <summary>
    ''' Reference to an image resource: a version number, then a file name after the base name.
    ''' </summary>
    Public Class FrontendImageResourceChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        Public Filename As String
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        ''' <summary>
        ''' Version and file name follow the named base header; ReadHeader reads them back in the
        ''' same order.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            WriteString(Writer, Filename)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            Filename = P3D.ReadString(Reader, Warnings)
        End Sub
    End Class
    ''' <summary>
    ''' Text style resource reference: version, file name and inventory name, in that order after
    ''' the base header.
    ''' </summary>
    Public Class FrontendTextStyleResourceChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        Public Filename As String
        <System.ComponentModel.Description("Inventory Name")> _
        Public InventoryName As String
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            WriteString(Writer, Filename)
            WriteString(Writer, InventoryName)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            Filename = P3D.ReadString(Reader, Warnings)
            InventoryName = P3D.ReadString(Reader, Warnings)
        End Sub
    End Class
    ''' <summary>
    ''' Same layout as the text style resource: version, file name, then inventory name after the
    ''' base name.
    ''' </summary>
    Public Class FrontendTextBibleResourceChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        Public Filename As String
        <System.ComponentModel.Description("Inventory Name")> _
        Public InventoryName As String
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            WriteString(Writer, Filename)
            WriteString(Writer, InventoryName)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            Filename = P3D.ReadString(Reader, Warnings)
            InventoryName = P3D.ReadString(Reader, Warnings)
        End Sub
    End Class
#End Region

#Region "Layers & Groups"
    ''' <summary>
    ''' Layer settings stored as four 32-bit unsigned values after the name; Visible and Editable
    ''' are kept as raw integers, not booleans.
    ''' </summary>
    Public Class FrontendLayerChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        Public Visible As UInt32
        Public Editable As UInt32
        Public Alpha As UInt32
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        ''' <summary>
        ''' Writes Version, Visible, Editable and Alpha in that order; ReadHeader must read the same
        ''' order.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            Writer.Write(Visible)
            Writer.Write(Editable)
            Writer.Write(Alpha)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            Visible = Reader.ReadUInt32()
            Editable = Reader.ReadUInt32()
            Alpha = Reader.ReadUInt32()
        End Sub
    End Class
    ''' <summary>
    ''' Group header: version and alpha after the name.
    ''' </summary>
    Public Class FrontendGroupChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        Public Alpha As UInt32
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            Writer.Write(Alpha)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            Alpha = Reader.ReadUInt32()
        End Sub
    End Class
#End Region

#Region "Multi Sprites & Text"
    ''' <summary>
    ''' Shared header for frontend drawables: position, size, justification, colour, translucency
    ''' and rotation after the name. FrontendMultiTextChunk and FrontendMultiSpriteChunk extend it
    ''' and append their own fields after these.
    ''' </summary>
    Public Class FrontendBoundedDrawableChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        <System.ComponentModel.Description("Position X")> _
        Public PositionX As Int32
        <System.ComponentModel.Description("Position Y")> _
        Public PositionY As Int32
        <System.ComponentModel.Description("Dimension X")> _
        Public DimensionX As UInt32
        <System.ComponentModel.Description("Dimension Y")> _
        Public DimensionY As UInt32
        <System.ComponentModel.Description("Justification X")> _
        Public JustificationX As UInt32
        <System.ComponentModel.Description("Justification Y")> _
        Public JustificationY As UInt32
        ''' <summary>
        ''' Stored on disk as one 32-bit ARGB integer, so alpha survives the round trip.
        ''' </summary>
        Public Colour As System.Drawing.Color
        Public Translucency As UInt32
        <System.ComponentModel.Description("Rotation Value")> _
        Public RotationValue As Single

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            Writer.Write(PositionX)
            Writer.Write(PositionY)
            Writer.Write(DimensionX)
            Writer.Write(DimensionY)
            Writer.Write(JustificationX)
            Writer.Write(JustificationY)
            ' ToArgb packs alpha, red, green and blue into one Int32; FromArgb in ReadHeader
            ' unpacks the same value.
            Writer.Write(Colour.ToArgb())
            Writer.Write(Translucency)
            Writer.Write(RotationValue)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            PositionX = Reader.ReadInt32()
            PositionY = Reader.ReadInt32()
            DimensionX = Reader.ReadUInt32()
            DimensionY = Reader.ReadUInt32()
            JustificationX = Reader.ReadUInt32()
            JustificationY = Reader.ReadUInt32()
            ' Must follow the four unsigned fields above, matching the order WriteHeader uses.
            Colour = Drawing.Color.FromArgb(Reader.ReadInt32())
            Translucency = Reader.ReadUInt32()
            RotationValue = Reader.ReadSingle()
        End Sub
    End Class
    ''' <summary>
    ''' Text drawable: the bounded-drawable header, followed by a text style name, shadow settings
    ''' and the index of the current text.
    ''' </summary>
    Public Class FrontendMultiTextChunk
        Inherits P3D.FrontendBoundedDrawableChunk
        <System.ComponentModel.Description("Text Style Name")> _
        Public TextStyleName As String
        <System.ComponentModel.Description("Shadow Enabled")> _
        Public ShadowEnabled As Byte
        <System.ComponentModel.Description("Shadow Colour")> _
        Public ShadowColour As System.Drawing.Color
        <System.ComponentModel.Description("Shadow Offset X")> _
        Public ShadowOffsetX As Int32
        <System.ComponentModel.Description("Shadow Offset Y")> _
        Public ShadowOffsetY As Int32
        <System.ComponentModel.Description("Current Text")> _
        Public CurrentText As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        ''' <summary>
        ''' The base header is written first, so these fields land after the rotation value;
        ''' ReadHeader calls the base first for the same reason.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            MyBase.WriteHeader(Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            P3D.WriteString(Writer, TextStyleName)
            ' ShadowEnabled is a single byte, unlike the 32-bit flags elsewhere in these chunks.
            Writer.Write(ShadowEnabled)
            Writer.Write(ShadowColour.ToArgb())
            Writer.Write(ShadowOffsetX)
            Writer.Write(ShadowOffsetY)
            Writer.Write(CurrentText)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            MyBase.ReadHeader(Stream, Length)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            TextStyleName = P3D.ReadString(Reader, Warnings)
            ShadowEnabled = Reader.ReadByte()
            ShadowColour = Drawing.Color.FromArgb(Reader.ReadInt32())
            ShadowOffsetX = Reader.ReadInt32()
            ShadowOffsetY = Reader.ReadInt32()
            CurrentText = Reader.ReadUInt32()

        End Sub
    End Class
    ''' <summary>
    ''' Sprite drawable: the bounded-drawable header, followed by a count and a list of image names.
    ''' </summary>
    Public Class FrontendMultiSpriteChunk
        Inherits P3D.FrontendBoundedDrawableChunk
        <System.ComponentModel.Description("Image Names")> _
        Public ImageNames As New List(Of String)
        ''' <summary>
        ''' Derived from ImageNames, so the written count always matches the names that follow it.
        ''' </summary>
        <System.ComponentModel.Description("Number of Images")> _
        Public ReadOnly Property NumberOfImages() As UInt32
            Get
                Return CType(ImageNames.Count, UInt32)
            End Get
        End Property

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            MyBase.WriteHeader(Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            Writer.Write(NumberOfImages)
            For Each image As String In ImageNames
                P3D.WriteString(Writer, image)
            Next image
        End Sub
        ''' <summary>
        ''' Names are read after the base fields and appended to ImageNames; a count of 0 reads
        ''' none.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            MyBase.ReadHeader(Stream, Length)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            Dim numImages As UInt32 = Reader.ReadUInt32()
            For i As Integer = 0 To CInt(numImages) - 1
                ImageNames.Add(P3D.ReadString(Reader, Warnings))
            Next i
        End Sub
    End Class
#End Region

#Region "Polygon"
    ''' <summary>
    ''' Polygon with a translucency value, a list of 3D points and one colour per point.
    ''' </summary>
    Public Class FrontendPolygonChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        Public Translucency As UInt32
        <System.ComponentModel.Description("Number of Points")> _
        Public ReadOnly Property NumPoints() As UInt32
            Get
                Return CType(Points.Count, UInt32)
            End Get
        End Property
        ''' <summary>
        ''' Points and Colours are parallel. The header stores one count taken from Points and the
        ''' reader reads that many of each, so Colours must be the same length as Points for the
        ''' data to read back correctly.
        ''' </summary>
        Public Points As New List(Of Vector3)
        Public Colours As New List(Of System.Drawing.Color)

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            Writer.Write(Translucency)
            Writer.Write(NumPoints)
            ' Each point is three singles, X, Y and Z; all points come before any colours.
            For Each Point As Vector3 In Points
                Writer.Write(Point.X)
                Writer.Write(Point.Y)
                Writer.Write(Point.Z)
            Next Point
            For Each Colour As System.Drawing.Color In Colours
                Writer.Write(Colour.ToArgb())
            Next Colour
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Dim StartPosition As Long = Stream.Position

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            Translucency = Reader.ReadUInt32()
            Dim TmpNumPoints As UInt32 = Reader.ReadUInt32()
            For I As Integer = 0 To CInt(TmpNumPoints) - 1
                Dim X As Single = Reader.ReadSingle()
                Dim Y As Single = Reader.ReadSingle()
                Dim Z As Single = Reader.ReadSingle()
                Me.Points.Add(New Vector3(X, Y, Z))
            Next I
            ' Colours are read after every point, one packed ARGB integer per point.
            For I As Integer = 0 To CInt(TmpNumPoints) - 1
                Colours.Add(Drawing.Color.FromArgb(Reader.ReadInt32()))
            Next I
        End Sub
    End Class
#End Region
#End Region

#Region "Animation"
    ''' <summary>
    ''' Animation header: version, then the base name, then a four-character animation type, a frame
    ''' count, a frame rate and a cyclic flag.
    ''' </summary>
    Public Class AnimationChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        <System.ComponentModel.Description("Animation Type")> _
        Public AnimationType As String
        <System.ComponentModel.Description("Number of Frames")> _
        Public NumFrames As Single
        <System.ComponentModel.Description("Frame Rate")> _
        Public FrameRate As Single
        Public Cyclic As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        ''' <summary>
        ''' Version is written before the base header, the reverse of the frontend chunks, and
        ''' ReadHeader reads Version first to match; changing the order on only one side would shift
        ''' every later field.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)
            MyBase.WriteHeader(Stream)
            ' Written as a four-character ASCII code and read back with ReadFourCC.
            Writer.Write(AnimationType, 4, System.Text.Encoding.ASCII)
            Writer.Write(NumFrames)
            Writer.Write(FrameRate)
            Writer.Write(Cyclic)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Version = Reader.ReadUInt32()
            MyBase.ReadHeader(Stream, Length)
            AnimationType = P3D.ReadFourCC(Reader)
            NumFrames = Reader.ReadSingle()
            FrameRate = Reader.ReadSingle()
            Cyclic = Reader.ReadUInt32()
        End Sub
    End Class
    ''' <summary>
    ''' Animation group header: version before the name, then a group id and a channel count.
    ''' </summary>
    Public Class AnimationGroupChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        <System.ComponentModel.Description("Group Identifier")> _
        Public GroupId As UInt32
        <System.ComponentModel.Description("Number of Channels")> _
        Public NumChannels As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)
            MyBase.WriteHeader(Stream)
            Writer.Write(GroupId)
            ' NumChannels is written as stored; it is not counted from children.
            Writer.Write(NumChannels)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Version = Reader.ReadUInt32()
            MyBase.ReadHeader(Stream, Length)
            GroupId = Reader.ReadUInt32()
            NumChannels = Reader.ReadUInt32()
        End Sub
    End Class
    ''' <summary>
    ''' Per-platform values, one 32-bit unsigned field each for PC, PS2, Xbox and GameCube, after
    ''' the version; it derives from Chunk, so no name is written.
    ''' </summary>
    Public Class AnimationSizeChunk
        Inherits P3D.Chunk
        Public Version As UInt32
        Public PC As UInt32
        <System.ComponentModel.Description("PlayStation 2")> _
        Public PS2 As UInt32
        <System.ComponentModel.Description("Xbox")> _
        Public XBOX As UInt32
        <System.ComponentModel.Description("GameCube")> _
        Public GC As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        ''' <summary>
        ''' There is no base header call, so the header is just these five values in order.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)
            Writer.Write(PC)
            Writer.Write(PS2)
            Writer.Write(XBOX)
            Writer.Write(GC)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Version = Reader.ReadUInt32()
            PC = Reader.ReadUInt32()
            PS2 = Reader.ReadUInt32()
            XBOX = Reader.ReadUInt32()
            GC = Reader.ReadUInt32()
        End Sub
    End Class
    ''' <summary>
    ''' List of animation groups whose count comes from its AnimationGroup children rather than from
    ''' a stored field.
    ''' </summary>
    Public Class AnimationGroupListChunk
        Inherits P3D.Chunk
        Public Version As UInt32
        <System.ComponentModel.Description("Number of Groups")> _
        Public ReadOnly Property NumGroups() As UInt32
            Get
                ' Counts children with the AnimationGroup identifier, so the written value follows
                ' the tree as it is at write time.
                Return CType(GetChildrenOfType(Of P3D.Chunk)(Chunk._Identifier.AnimationGroup).Length, UInt32)
            End Get
        End Property

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)
            Writer.Write(NumGroups)
        End Sub
        ''' <summary>
        ''' The stored count is not kept; it is compared with the children present when the header
        ''' is read, and a mismatch only adds a warning.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Version = Reader.ReadUInt32()
            Dim TmpNumGroups As UInt32 = Reader.ReadUInt32()
            If TmpNumGroups <> NumGroups Then Warnings.Add("Number of groups differs from expected when reading animation group list chunk header.")
        End Sub
    End Class
    ''' <summary>
    ''' Channel of keyed string values: a four-character parameter code, a list of frame numbers,
    ''' and one string per frame.
    ''' </summary>
    Public Class EntityChannelChunk
        Inherits P3D.Chunk
        Public Version As UInt32
        Public Param As String
        <System.ComponentModel.Description("Number of Frames")> _
        Public ReadOnly Property NumFrames() As UInt32
            Get
                Return CType(Frames.Count, UInt32)
            End Get
        End Property
        ''' <summary>
        ''' Frames and Values are parallel; the written count comes from Frames and the reader reads
        ''' that many values, so both lists need the same length.
        ''' </summary>
        Public Frames As New List(Of UInt16)
        Public Values As New List(Of String)

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)
            Writer.Write(Param, 4, System.Text.Encoding.ASCII)
            Writer.Write(NumFrames)
            ' All frame numbers are written as 16-bit values before any string.
            For Each Frame As UInt16 In Frames
                Writer.Write(Frame)
            Next Frame
            For Each Value As String In Values
                P3D.WriteString(Writer, Value)
            Next Value
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Version = Reader.ReadUInt32()
            Param = P3D.ReadFourCC(Reader)
            Dim TmpNumFrames As UInt32 = Reader.ReadUInt32()
            For I As Integer = 0 To CInt(TmpNumFrames) - 1
                Frames.Add(Reader.ReadUInt16())
            Next I
            For I As Integer = 0 To CInt(TmpNumFrames) - 1
                Values.Add(P3D.ReadString(Reader, Warnings))
            Next I
            ' Frames is appended to, so the counts differ, and a warning is added, only when
            ' Frames already held entries before this read; on a fresh chunk they match.
            If TmpNumFrames <> NumFrames Then Warnings.Add("Number of frames differs from expected when reading entity channel chunk header.")
        End Sub
    End Class
    ''' <summary>
    ''' Holds a version and an interpolate setting as two 32-bit unsigned values, with no name.
    ''' </summary>
    Public Class ChannelInterpolationModeChunk
        Inherits P3D.Chunk
        Public Version As UInt32
        Public Interpolate As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)
            Writer.Write(Interpolate)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Version = Reader.ReadUInt32()
            Interpolate = Reader.ReadUInt32()
        End Sub
    End Class
#End Region

#Region "Old Billboard"
    ''' <summary>
    ''' Quad group header: version before the name, then shader name, z test, z write and fog
    ''' values, and a quad count.
    ''' </summary>
    Public Class OldBillboardQuadGroupChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        Public Shader As String
        <System.ComponentModel.Description("Z Test")> _
        Public ZTest As UInt32
        <System.ComponentModel.Description("Z Write")> _
        Public ZWrite As UInt32
        Public Fog As UInt32
        <System.ComponentModel.Description("Number of Quads")> _
        Public NumQuads As UInt32

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)

            MyBase.WriteHeader(Stream)
            P3D.WriteString(Writer, Shader)
            Writer.Write(ZTest)
            Writer.Write(ZWrite)
            Writer.Write(Fog)
            ' NumQuads is written as stored; it is not derived from children.
            Writer.Write(NumQuads)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Version = Reader.ReadUInt32()
            MyBase.ReadHeader(Stream, Length)
            Shader = P3D.ReadString(Reader, Warnings)
            ZTest = Reader.ReadUInt32()
            ZWrite = Reader.ReadUInt32()
            Fog = Reader.ReadUInt32()
            NumQuads = Reader.ReadUInt32()
        End Sub
    End Class
    ''' <summary>
    ''' Single billboard quad: a mode code, a position, a colour, four UV corners, width, height,
    ''' distance and a UV offset.
    ''' </summary>
    Public Class OldBillboardQuadChunk
        Inherits P3D.NamedChunk
        Public Version As UInt32
        <System.ComponentModel.Description("Billboard Mode")> _
        Public BillboardMode As String
        Public Translation As Vector3
        Public Colour As System.Drawing.Color
        <System.ComponentModel.Description("UV")> _
        Public Uv0 As Vector2
        <System.ComponentModel.Description("UV 2")> _
        Public Uv1 As Vector2
        <System.ComponentModel.Description("UV 3")> _
        Public Uv2 As Vector2
        <System.ComponentModel.Description("UV 4")> _
        Public Uv3 As Vector2
        Public Width As Single
        Public Height As Single
        Public Distance As Single
        <System.ComponentModel.Description("UV Offset")> _
        Public UVOffset As Vector2

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        ''' <summary>
        ''' Version comes before the base name, mirrored in ReadHeader; the Vector2 and Vector3
        ''' values go through matching Write and Read helpers in the same order on both sides.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)

            MyBase.WriteHeader(Stream)
            Writer.Write(BillboardMode, 4, System.Text.Encoding.ASCII)
            Writer.Write(Translation)
            Writer.Write(Colour.ToArgb())
            Writer.Write(Uv0)
            Writer.Write(Uv1)
            Writer.Write(Uv2)
            Writer.Write(Uv3)
            Writer.Write(Width)
            Writer.Write(Height)
            Writer.Write(Distance)
            Writer.Write(UVOffset)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Version = Reader.ReadUInt32()

            MyBase.ReadHeader(Stream, Length)
            BillboardMode = P3D.ReadFourCC(Reader)
            Translation = Reader.ReadVector3()
            Colour = System.Drawing.Color.FromArgb(Reader.ReadInt32())
            Uv0 = Reader.ReadVector2()
            Uv1 = Reader.ReadVector2()
            Uv2 = Reader.ReadVector2()
            Uv3 = Reader.ReadVector2()
            Width = Reader.ReadSingle()
            Height = Reader.ReadSingle()
            Distance = Reader.ReadSingle()
            UVOffset = Reader.ReadVector2()
        End Sub

    End Class
    ''' <summary>
    ''' Display settings for old billboards: a rotation, a cut-off mode code, a UV offset range, and
    ''' source and edge ranges; it derives from Chunk, so it has no name.
    ''' </summary>
    Public Class OldBillboardDisplayInfoChunk
        Inherits P3D.Chunk
        Public Version As UInt32
        Public Rotation As Quaternion
        <System.ComponentModel.Description("Cut Off Mode")> _
        Public CutOffMode As String
        <System.ComponentModel.Description("UV Offset Range")> _
        Public UVOffsetRange As Vector2
        <System.ComponentModel.Description("Source Range")> _
        Public SourceRange As Single
        <System.ComponentModel.Description("Edge Range")> _
        Public EdgeRange As Single

        Public Sub New(ByVal ParentChunk As Chunk, ByVal Identifier As Chunk._Identifier)
            MyBase.New(ParentChunk, Identifier)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)
            Writer.Write(Rotation)
            Writer.Write(CutOffMode, 4, System.Text.Encoding.ASCII)
            Writer.Write(UVOffsetRange)
            Writer.Write(SourceRange)
            Writer.Write(EdgeRange)
        End Sub
        ''' <summary>
        ''' Reads in the order WriteHeader writes: version, quaternion, four-character mode, vector,
        ''' then two singles.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)
            Dim Reader As New IO.BinaryReader(Stream)
            Version = Reader.ReadUInt32()

            Rotation = Reader.ReadQuaternion()
            CutOffMode = P3D.ReadFourCC(Reader)
            UVOffsetRange = Reader.ReadVector2()
            SourceRange = Reader.ReadSingle()
            EdgeRange = Reader.ReadSingle()
        End Sub
    End Class
    Partial Public Class OldBillboardPerspectiveInfoChunk
        Inherits P3D.Chunk
        ''' <summary>
        ''' Version and perspective value, both unsigned 32-bit; the class derives from Chunk, so it
        ''' carries no name.
        ''' </summary>
        Public Version As UInt32
        Public Perspective As UInt32
    End Class
#End Region

End Class
