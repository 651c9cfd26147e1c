' Helpers shared by the editor for exporting, validating and fetching data. WriteMTLFile writes a
' Wavefront material library for a model, looking up each material's shader chunk beneath a root
' chunk. CheckDimensions decodes an image and, on request, rejects sizes that are not powers of
' two, showing an error dialog. The GetLocationFromGame overloads read the player's position and
' rotation from the running game process and turn every failure into a message box and a False
' result. BackupFile makes a single ".bak" copy next to a file.
Imports DalnoZo.Radical.Simpsons.HitAndRun
Imports System.Drawing
Imports System.Reflection
Imports Microsoft.Win32
Imports Microsoft.DirectX
Imports System.Runtime.InteropServices
Imports System.IO
Imports DalnoZo.Radical
Imports Microsoft.DirectX.Direct3D

Module Util
    ''' <summary>
    ''' Every material name gets a newmtl line. The Kd and map_Kd lines are written only when a
    ''' shader chunk with that name exists under Root.
    ''' </summary>
    Public Sub WriteMTLFile(ByVal Writer As TextWriter, ByVal Root As P3D.Chunk, ByVal OBJ As Model)
        For Each Material In OBJ.GetMaterials(False)
            Dim Shader As P3D.ShaderChunk = Root.GetChildOfType(Of P3D.ShaderChunk)(P3D.Chunk._Identifier.Shader, Material)

            Writer.WriteLine("newmtl " & Material)
            If Shader IsNot Nothing Then
                Dim Texture As String = Shader.GetTextureParam("TEX", Nothing)
                Dim Colour As Color = Shader.GetColourParam("DIFF", Color.White)

                ' Each channel is scaled from 0–255 to 0–1, so 128 becomes about 0.50196.
                ' Invariant culture keeps the decimal point as "." on any locale.
                Writer.WriteLine("Kd " & CDbl(Colour.R / 255).ToString(Globalization.CultureInfo.InvariantCulture) & " " & CDbl(Colour.G / 255).ToString(Globalization.CultureInfo.InvariantCulture) & " " & CDbl(Colour.B / 255).ToString(Globalization.CultureInfo.InvariantCulture) & "")
                If Texture IsNot Nothing Then
                    ' map_Kd is written only when the shader has a TEX parameter. It points at a
                    ' PNG named after the filtered texture name.
                    Writer.WriteLine("map_Kd " & DalnoZo.Util.FilterFileName(Texture, True) & ".png")
                End If
            End If
        Next
    End Sub

    Public Sub WriteMTLFile(ByVal Path As String, ByVal Root As P3D.Chunk, ByVal OBJ As Model)
        ' Constructing a StreamWriter from a path creates the file, or overwrites it if it already
        ' exists.
        Dim Writer As New StreamWriter(Path)

        WriteMTLFile(Writer, Root, OBJ)
        Writer.Close()
        Writer.Dispose()
    End Sub

    Public Function CheckDimensions(ByVal Image As Image, ByVal RequirePowersOfTwo As Boolean) As Boolean
        ' When RequirePowersOfTwo is False, any size passes and no dialog is shown.
        If RequirePowersOfTwo Then
            If DalnoZo.Util.IsPowerOfTwo(Image.Width) = False OrElse DalnoZo.Util.IsPowerOfTwo(Image.Height) = False Then
                TaskMessage.Show(P3DEditor, TaskMessage.TaskMessageIcon.Error, TaskMessage.TaskMessageButtons.OK, "Only images with widths and heights of powers of two are supported.", Nothing, False, False)
                Return False
            End If
        End If
        Return True
    End Function

    Public Function CheckDimensions(ByVal Bytes() As Byte, ByVal RequirePowersOfTwo As Boolean) As Boolean
        ' The bytes are decoded only to read the width and height, and the decoded image is
        ' disposed once the check has run.
        Dim Stream As New MemoryStream(Bytes)
        Dim Image As Image = Image.FromStream(Stream)

        Stream.Close()
        Stream.Dispose()

        CheckDimensions = CheckDimensions(Image, RequirePowersOfTwo)
        Image.Dispose()
    End Function

#Region "Game Memory"

    Public Function GetLocationFromGame(ByRef Pos As Vector3, ByRef RotY As Single) As Boolean
        Try
            ' Any exception from the game lookup is reported to the user here, so callers only
            ' need to test the Boolean result.
            Simpsons.HitAndRun.Util.GetLocationFromGame(Pos, RotY)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try

        Return True
    End Function

    Public Function GetLocationFromGame(ByRef Pos As Vector3, ByRef Rot As Vector3) As Boolean
        Try
            Dim ProcessHandle As IntPtr
            Dim Process As Process = Simpsons.HitAndRun.Util.GetGameProcess(ProcessHandle)
            Dim Memory As Memory
            Dim Matrix As Matrix
            Dim CharacterPtr As UInteger
            Dim CarPtr As UInteger

            If Process IsNot Nothing Then
                Memory = New Memory(Process)
                CharacterPtr = Memory.Player(Memory.CharacterManager)
                ' A zero pointer converts to False, which means the character manager has no
                ' player yet.
                If CharacterPtr Then
                    If Memory.CharacterInCar(CharacterPtr) Then
                        CarPtr = Memory.CharacterCar(CharacterPtr)
                        ' While the player is driving, both position and rotation come from the
                        ' car's transform matrix.
                        Matrix = Memory.CarMatrix(CarPtr)
                        Pos = Matrix.GetPosition
                        Rot = Matrix.GetRotation
                    Else
                        Pos = Memory.CharacterPosition(CharacterPtr)
                        ' On foot, only a yaw angle is available, so it goes into Y and X and Z
                        ' stay zero.
                        Rot = New Vector3(0, Memory.CharacterRotation(CharacterPtr), 0)
                    End If
                Else
                    Throw New Exception("Could not find a player character in your running instance of The Simpsons: Hit & Run.")
                End If
            Else
                Throw New Exception("Could not find a running instance of The Simpsons: Hit & Run.")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try

        Return True
    End Function

#End Region


    Public Function BackupFile(ByVal Path As String, Optional ByVal Move As Boolean = False) As Boolean
        ' For example, "level.p3d" is backed up as "level.p3d.bak".
        Dim BackupPath As String = Path & ".bak"

        ' An existing backup is never overwritten, so the first backup is kept and the function
        ' returns False. With Move set, the original file is renamed and no longer exists at Path.
        If File.Exists(BackupPath) = False Then
            If Move Then
                File.Move(Path, BackupPath)
            Else
                File.Copy(Path, BackupPath)
            End If
            Return True
        Else
            Return False
        End If
    End Function

    Enum RoundModes
        Nearest
        Up
        Down
    End Enum
End Module
