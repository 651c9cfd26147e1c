''' <summary>
''' Edits one sprite chunk through form controls. LoadChunk copies the chunk's native size, shader,
''' image size and blit border into the boxes and refreshes the preview. Each ValueChanged handler
''' writes its box back into LoadedChunk, and only the blit border handler redraws the preview. The
''' buttons import a PNG into the chunk or export the chunk's bitmap to a PNG. Every handler reads
''' LoadedChunk, so LoadChunk must have run first.
''' </summary>
Friend Class UISprite

    Public LoadedChunk As P3D.SpriteChunk = Nothing


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Disposes the old preview image before clearing it so each refresh releases the previous
    ''' bitmap. The panel stays empty when there is no chunk or the chunk yields no bitmap.
    ''' </summary>
    Private Sub UpdatePreview()

        If (Me.FixedPanel1.Image IsNot Nothing) Then
            Me.FixedPanel1.Image.Dispose()
            Me.FixedPanel1.Image = Nothing
        End If

        If (Me.LoadedChunk IsNot Nothing) Then
            Dim bmp As System.Drawing.Bitmap = Me.LoadedChunk.GetBitmap()
            If (bmp IsNot Nothing) Then
                Me.FixedPanel1.Image = bmp
            End If
        End If

    End Sub

    Public Overrides Sub LoadChunk(ByVal Chunk As P3D.Chunk)

        MyBase.LoadChunk(Chunk)

        ' This is set before the boxes are filled, because any ValueChanged raised while filling
        ' them writes into LoadedChunk.
        Me.LoadedChunk = Chunk

        'Load Values into NumericTextBoxes
        Me.NumericTextBox1.Value = Me.LoadedChunk.NativeX
        Me.NumericTextBox2.Value = Me.LoadedChunk.NativeY
        'Load Shader Into Shader TextBox
        Me.TextBox1.Text = Me.LoadedChunk.Shader
        'Load ImageSizes
        Me.NumericTextBox3.Value = Me.LoadedChunk.ImageWidth
        Me.NumericTextBox4.Value = Me.LoadedChunk.ImageHeight
        'Blit Border
        Me.NumericTextBox5.Value = Me.LoadedChunk.BlitBorder

        'Update Preview
        Me.UpdatePreview()

        ' Export is only offered when the chunk can produce a bitmap. Button2_Click checks this
        ' again itself.
        Me.Button2.Enabled = Me.LoadedChunk.CanGetBitmap()

    End Sub

    Private Sub NumericTextBox1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox1.ValueChanged
        Me.LoadedChunk.NativeX = CType(Me.NumericTextBox1.Value, UInt32)
    End Sub


    Private Sub NumericTextBox2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox2.ValueChanged
        Me.LoadedChunk.NativeY = CType(Me.NumericTextBox2.Value, UInt32)
    End Sub

    Private Sub NumericTextBox3_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox3.ValueChanged
        Me.LoadedChunk.ImageWidth = CType(Me.NumericTextBox3.Value, UInt32)
    End Sub

    Private Sub NumericTextBox4_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox4.ValueChanged
        Me.LoadedChunk.ImageHeight = CType(Me.NumericTextBox4.Value, UInt32)
    End Sub

    Private Sub NumericTextBox5_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericTextBox5.ValueChanged
        Me.LoadedChunk.BlitBorder = CType(Me.NumericTextBox5.Value, UInt32)
        Me.UpdatePreview()
    End Sub

    ''' <summary>
    ''' The shader is committed only when the box loses focus, not on each keystroke.
    ''' </summary>
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        Me.LoadedChunk.Shader = Me.TextBox1.Text
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim ofd As New OpenFileDialog()
        ofd.Filter = "Portable Network Graphics (*.png)|*.png"
        ' The suggested file name comes from the chunk's name after FilterFileName.
        ofd.FileName = DalnoZo.Util.FilterFileName(Me.LoadedChunk.Name, True)
        ofd.DefaultExt = "png"

        If (ofd.ShowDialog() = Windows.Forms.DialogResult.OK) Then

            Dim bmp As System.Drawing.Bitmap = System.Drawing.Bitmap.FromFile(ofd.FileName)
            Me.LoadedChunk.SetBitmap(bmp)
            ' Bitmap.FromFile keeps the file locked until the image is disposed, so it is released
            ' right after SetBitmap.
            bmp.Dispose()

            ' After the bitmap is replaced, the editor's child nodes for this chunk are rebuilt.
            ' LoadChunk then refreshes every field and the preview from the updated chunk.
            Me.GetPure3DEditor().ReloadChildren(Me.LoadedChunk)
            Me.LoadChunk(Me.LoadedChunk)
        End If
        ofd.Dispose()

    End Sub

    Private Sub UISprite_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        If (Me.LoadedChunk.CanGetBitmap()) Then
            Dim sfd As New SaveFileDialog()
            sfd.FileName = DalnoZo.Util.FilterFileName(Me.LoadedChunk.Name, True)
            sfd.Filter = "Portable Network Graphics (*.png)|*.png"
            sfd.DefaultExt = "png"
            If (sfd.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                ' A fresh bitmap is taken from the chunk for saving and disposed afterwards, so
                ' the preview image is not touched.
                Dim bmp As System.Drawing.Bitmap = Me.LoadedChunk.GetBitmap()
                bmp.Save(sfd.FileName)
                bmp.Dispose()
            End If
            sfd.Dispose()
        End If

    End Sub
End Class
