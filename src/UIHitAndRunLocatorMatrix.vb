' Edits the position and rotation stored in a locator matrix chunk through six numeric boxes:
' boxes 1–3 hold position X/Y/Z and boxes 4–6 hold rotation X/Y/Z. LoadChunk must run first,
' because it sets the chunk and fills the boxes from its matrix. Any box change rebuilds the
' chunk's matrix from all six boxes. The two buttons overwrite boxes, from the game's location or
' from the parent chunk's position, and then rebuild the matrix.
Imports Microsoft.DirectX

Class UIHitAndRunLocatorMatrix
    Inherits UI

    Public LoadedChunk As P3D.Locator2MatrixChunk = Nothing

    Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        ' Set before the boxes are filled, since filling them raises ValueChanged and that handler
        ' writes into LoadedChunk.Matrix.
        LoadedChunk = Chunk

        Dim p As Vector3 = LoadedChunk.Matrix.GetPosition
        Dim r As Vector3 = LoadedChunk.Matrix.GetRotation

        NumericTextBox1.Value = p.X
        NumericTextBox2.Value = p.Y
        NumericTextBox3.Value = p.Z

        NumericTextBox4.Value = r.X
        NumericTextBox5.Value = r.Y
        NumericTextBox6.Value = r.Z

    End Sub


    Private Sub NumericTextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox1.ValueChanged, NumericTextBox4.ValueChanged, NumericTextBox3.ValueChanged, NumericTextBox2.ValueChanged, NumericTextBox6.ValueChanged, NumericTextBox5.ValueChanged
        LoadedChunk.Matrix = DalnoZo.Util.CreateMatrix(New Vector3(NumericTextBox1.Value, NumericTextBox2.Value, NumericTextBox3.Value), New Vector3(NumericTextBox4.Value, NumericTextBox5.Value, NumericTextBox6.Value))
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim p, u As Vector3
        ' Both vectors are filled by reference; on False nothing changes, and the second vector
        ' goes into the rotation boxes.
        If GetLocationFromGame(p, u) Then
            NumericTextBox1.Value = p.X
            NumericTextBox2.Value = p.Y
            NumericTextBox3.Value = p.Z

            NumericTextBox4.Value = u.X
            NumericTextBox5.Value = u.Y
            NumericTextBox6.Value = u.Z

            LoadedChunk.Matrix = DalnoZo.Util.CreateMatrix(New Vector3(NumericTextBox1.Value, NumericTextBox2.Value, NumericTextBox3.Value), New Vector3(NumericTextBox4.Value, NumericTextBox5.Value, NumericTextBox6.Value))
        End If
    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Editor = GetPure3DEditor()
        ' Only the parent's position is copied, so the rotation boxes keep their current values.
        Dim h As P3D.HitAndRunLocatorChunk = Editor.GetChunkParent(LoadedChunk)

        NumericTextBox1.Value = h.Position.X
        NumericTextBox2.Value = h.Position.Y
        NumericTextBox3.Value = h.Position.Z

        LoadedChunk.Matrix = DalnoZo.Util.CreateMatrix(New Vector3(NumericTextBox1.Value, NumericTextBox2.Value, NumericTextBox3.Value), New Vector3(NumericTextBox4.Value, NumericTextBox5.Value, NumericTextBox6.Value))
    End Sub


    Private Sub UILocator2Matrix_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
