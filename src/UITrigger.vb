' An editor panel that shows a trigger chunk's position and size in six numeric boxes and writes
' edits straight back into that chunk. LoadChunk must run first, because it sets LoadedChunk and
' every handler reads or writes through that field. The position can also be replaced with the
' player's location from the running game or with the parent locator's position. Both of those
' paths update the boxes and the chunk together.
Imports DalnoZo.Radical.Simpsons.HitAndRun
Imports DalnoZo.Radical.Simpsons.HitAndRun.P3D
Imports Microsoft.DirectX

Friend Class UITrigger
    Inherits UI

    Public LoadedChunk As TriggerChunk = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub LoadChunk(ByVal Chunk As Chunk)
        MyBase.LoadChunk(Chunk)

        ' DirectCast throws if the chunk passed in is not a TriggerChunk, so this panel must only
        ' be given trigger chunks.
        LoadedChunk = DirectCast(Chunk, TriggerChunk)
        NumericTextBox1.Value = LoadedChunk.Position.X
        NumericTextBox2.Value = LoadedChunk.Position.Y
        NumericTextBox3.Value = LoadedChunk.Position.Z
        NumericTextBox4.Value = LoadedChunk.Size.X
        NumericTextBox5.Value = LoadedChunk.Size.Y
        NumericTextBox6.Value = LoadedChunk.Size.Z

        Dim Parent As Chunk = GetPure3DEditor.GetChunkParent(LoadedChunk)
        ' The type check is exact, so Button2 is enabled only when the direct parent is a
        ' HitAndRunLocatorChunk itself. Button2_Click relies on this for its cast.
        Button2.Enabled = (Parent IsNot Nothing AndAlso Parent.GetType Is GetType(HitAndRunLocatorChunk))
    End Sub

    ''' <summary>
    ''' One handler serves all six boxes, and any change copies all six values back. This keeps the
    ''' chunk matching the boxes whichever box was edited.
    ''' </summary>
    Private Sub NumericTextBox1_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles NumericTextBox1.ValueChanged, NumericTextBox2.ValueChanged, NumericTextBox3.ValueChanged, NumericTextBox4.ValueChanged, NumericTextBox5.ValueChanged, NumericTextBox6.ValueChanged
        LoadedChunk.Position.X = NumericTextBox1.Value
        LoadedChunk.Position.Y = NumericTextBox2.Value
        LoadedChunk.Position.Z = NumericTextBox3.Value
        LoadedChunk.Size.X = NumericTextBox4.Value
        LoadedChunk.Size.Y = NumericTextBox5.Value
        LoadedChunk.Size.Z = NumericTextBox6.Value
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Dim Pos As New Vector3
        Dim RotY As Single = 0

        ' GetLocationFromGame shows its own error message and returns False on any failure, and in
        ' that case the boxes and the chunk are left untouched.
        If GetLocationFromGame(Pos, RotY) Then
            NumericTextBox1.Value = Pos.X
            NumericTextBox2.Value = Pos.Y
            NumericTextBox3.Value = Pos.Z
            ' The chunk is filled from the boxes rather than from Pos, so it gets exactly the
            ' value each box accepted.
            LoadedChunk.Position.X = NumericTextBox1.Value
            LoadedChunk.Position.Y = NumericTextBox2.Value
            LoadedChunk.Position.Z = NumericTextBox3.Value
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        ' This cast is valid only because LoadChunk enables Button2 solely when the parent is a
        ' HitAndRunLocatorChunk.
        Dim Locator As HitAndRunLocatorChunk = DirectCast(GetPure3DEditor.GetChunkParent(LoadedChunk), HitAndRunLocatorChunk)

        NumericTextBox1.Value = Locator.Position.X
        NumericTextBox2.Value = Locator.Position.Y
        NumericTextBox3.Value = Locator.Position.Z
        LoadedChunk.Position.X = NumericTextBox1.Value
        LoadedChunk.Position.Y = NumericTextBox2.Value
        LoadedChunk.Position.Z = NumericTextBox3.Value
    End Sub

    Private Sub UITrigger_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
