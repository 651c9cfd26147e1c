' Replaces the maker's DalnoZo library (not available): the general helpers the editor calls,
' written from its calls. Util's module members and the small extension methods of Extensions.
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Microsoft.DirectX

Public Module Util

    ''' <summary>
    ''' Characters that Windows does not allow in a file name (control characters are added below).
    ''' </summary>
    Private Const InvalidFileNameChars As String = "<>:""/\|?*"

    ''' <summary>
    ''' Every character a file name can't hold becomes "_" with Replace, or is left out without it.
    ''' </summary>
    Public Function FilterFileName(ByVal Name As String, ByVal Replace As Boolean) As String
        Dim Result As New Text.StringBuilder
        For Each C As Char In Name
            If AscW(C) >= 32 AndAlso InvalidFileNameChars.IndexOf(C) < 0 Then
                Result.Append(C)
            ElseIf Replace Then
                Result.Append("_"c)
            End If
        Next
        Return Result.ToString
    End Function

    Public Function IsPowerOfTwo(ByVal Value As Integer) As Boolean
        Return Value > 0 AndAlso (Value And (Value - 1)) = 0
    End Function

    ''' <summary>
    ''' Nothing equals only Nothing.
    ''' </summary>
    Public Function NullAwareCompare(ByVal A As String, ByVal B As String, ByVal CaseSensitive As Boolean) As Boolean
        If A Is Nothing OrElse B Is Nothing Then Return A Is B
        Return String.Compare(A, B, Not CaseSensitive) = 0
    End Function

    ''' <summary>
    ''' Shows a folder browser; the chosen folder comes back in FolderPath and the result says
    ''' whether the user chose one.
    ''' </summary>
    Public Function BrowseForFolder(ByVal Owner As IWin32Window, ByVal Description As String, ByVal SelectedPath As String, ByVal ShowNewFolderButton As Boolean, ByRef FolderPath As String, ByVal RootFolder As Environment.SpecialFolder) As Boolean
        Using Dialog As New FolderBrowserDialog With {.Description = Description, .SelectedPath = SelectedPath, .ShowNewFolderButton = ShowNewFolderButton, .RootFolder = RootFolder}
            If Dialog.ShowDialog(Owner) <> DialogResult.OK Then Return False
            FolderPath = Dialog.SelectedPath
            Return True
        End Using
    End Function

    ' Rotation in radians, applied about Z, then X, then Y (row vectors: Rz * Rx * Ry); X must lie within +-pi/2.
    Public Function CreateMatrix(ByVal Position As Vector3, ByVal Rotation As Vector3) As Matrix
        Dim SX As Double = Math.Sin(Rotation.X), CX As Double = Math.Cos(Rotation.X)
        Dim SY As Double = Math.Sin(Rotation.Y), CY As Double = Math.Cos(Rotation.Y)
        Dim SZ As Double = Math.Sin(Rotation.Z), CZ As Double = Math.Cos(Rotation.Z)
        Dim M As Matrix
        M.M11 = CSng(CY * CZ + SX * SY * SZ) : M.M12 = CSng(CX * SZ) : M.M13 = CSng(SX * CY * SZ - SY * CZ)
        M.M21 = CSng(SX * SY * CZ - CY * SZ) : M.M22 = CSng(CX * CZ) : M.M23 = CSng(SX * CY * CZ + SY * SZ)
        M.M31 = CSng(CX * SY) : M.M32 = CSng(-SX) : M.M33 = CSng(CX * CY)
        M.M41 = Position.X : M.M42 = Position.Y : M.M43 = Position.Z : M.M44 = 1
        Return M
    End Function

    <Extension()> _
    Public Function GetPosition(ByVal Matrix As Matrix) As Vector3
        Return New Vector3(Matrix.M41, Matrix.M42, Matrix.M43)
    End Function

    ''' <summary>
    ''' The angles CreateMatrix was given.
    ''' </summary>
    <Extension()> _
    Public Function GetRotation(ByVal Matrix As Matrix) As Vector3
        Return New Vector3(CSng(Math.Asin(-Matrix.M32)), CSng(Math.Atan2(Matrix.M31, Matrix.M33)), CSng(Math.Atan2(Matrix.M12, Matrix.M22)))
    End Function
End Module

Public Module Extensions

    ''' <summary>
    ''' The text before the first NUL character.
    ''' </summary>
    <Extension()> _
    Public Function ZeroTerminate(ByVal Value As String) As String
        Dim Index As Integer = Value.IndexOf(ChrW(0))
        If Index < 0 Then Return Value
        Return Value.Substring(0, Index)
    End Function

    ''' <summary>
    ''' Writes Count zero bytes.
    ''' </summary>
    <Extension()> _
    Public Sub Pad(ByVal Stream As IO.Stream, ByVal Count As Integer)
        Stream.Write(New Byte(Count - 1) {}, 0, Count)
    End Sub

    <Extension()> _
    Public Function GetBpp(ByVal Format As PixelFormat) As Integer
        Return Drawing.Image.GetPixelFormatSize(Format)
    End Function

    <Extension()> _
    Public Function HasAlpha(ByVal Format As PixelFormat) As Boolean
        Return Drawing.Image.IsAlphaPixelFormat(Format)
    End Function

    ''' <summary>
    ''' 1 for an indexed (palette) format, else 0.
    ''' </summary>
    <Extension()> _
    Public Function IsPalettised(ByVal Format As PixelFormat) As Integer
        Return If((Format And PixelFormat.Indexed) <> 0, 1, 0)
    End Function

    <Extension()> _
    Public Function GetAlphaDepth(ByVal Format As PixelFormat) As Integer
        Select Case Format
            Case PixelFormat.Format16bppArgb1555
                Return 1
            Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb
                Return 8
            Case PixelFormat.Format64bppArgb, PixelFormat.Format64bppPArgb
                Return 16
            Case Else
                Return 0
        End Select
    End Function

    <Extension()> _
    Public Function FlipX(ByVal Vector As Vector3) As Vector3
        Return New Vector3(-Vector.X, Vector.Y, Vector.Z)
    End Function

    ''' <summary>
    ''' Windows would give the tree the Explorer look; there is no such theme under Mono.
    ''' </summary>
    <Extension()> _
    Public Sub SetExplorerTheme(ByVal TreeView As TreeView)
    End Sub
End Module
