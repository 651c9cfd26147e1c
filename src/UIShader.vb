''' <summary>
''' Edits a shader chunk's header values and the values of its parameters.
''' </summary>
Friend Class UIShader
    Inherits UI

    Public LoadedChunk As P3D.ShaderChunk = Nothing

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)
        MyBase.LoadChunk(Chunk)

        ' Assigned before the boxes are filled, because the ValueChanged handlers write into
        ' LoadedChunk.
        LoadedChunk = Chunk
        TextBox1.Text = LoadedChunk.PddiShaderName
        NumericTextBox1.Value = LoadedChunk.HasTranslucency
        NumericTextBox2.Value = LoadedChunk.VertexNeeds
        NumericTextBox3.Value = LoadedChunk.VertexMask

        ' Each row keeps its parameter chunk in Tag. Its Value cell takes the type of the
        ' parameter's Value, so the grid parses typed text into that type. The cells get their
        ' values before the row joins the grid, so filling raises no CellValueChanged.
        DataGridView1.Rows.Clear()
        For Each Param As Object In LoadedChunk.GetParams
            Dim Row As New DataGridViewRow
            Row.CreateCells(DataGridView1, Param.Param, Param.Value)
            Row.Cells(1).ValueType = Param.GetType.GetField("Value").FieldType
            Row.Tag = Param
            DataGridView1.Rows.Add(Row)
        Next
    End Sub

    ''' <summary>
    ''' A value still being typed in the grid is committed before a save, copy or switch.
    ''' </summary>
    Public Overrides Sub ApplyChunk()
        MyBase.ApplyChunk()
        DataGridView1.EndEdit()
    End Sub

    ''' <summary>
    ''' Committed only on LostFocus, not per keystroke.
    ''' </summary>
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        LoadedChunk.PddiShaderName = TextBox1.Text
    End Sub

    Private Sub NumericTextBox1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox1.ValueChanged
        LoadedChunk.HasTranslucency = NumericTextBox1.Value
    End Sub

    Private Sub NumericTextBox2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox2.ValueChanged
        LoadedChunk.VertexNeeds = NumericTextBox2.Value
    End Sub

    Private Sub NumericTextBox3_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox3.ValueChanged
        LoadedChunk.VertexMask = NumericTextBox3.Value
    End Sub

    ''' <summary>
    ''' A changed value goes through the shader's Set...Param of the parameter's kind.
    ''' </summary>
    Private Sub DataGridView1_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged
        Dim Param As P3D.ShaderParamChunk = DataGridView1.Rows(e.RowIndex).Tag
        Dim Value As Object = DataGridView1.Rows(e.RowIndex).Cells(1).Value

        If TypeOf Param Is P3D.ShaderTextureParamChunk Then
            LoadedChunk.SetTextureParam(Param.Param, Value)
        ElseIf TypeOf Param Is P3D.ShaderIntParamChunk Then
            LoadedChunk.SetIntParam(Param.Param, Value)
        ElseIf TypeOf Param Is P3D.ShaderFloatParamChunk Then
            LoadedChunk.SetFloatParam(Param.Param, Value)
        ElseIf TypeOf Param Is P3D.ShaderColourParamChunk Then
            LoadedChunk.SetColourParam(Param.Param, Value)
        End If
    End Sub
End Class
