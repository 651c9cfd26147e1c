Partial Class _3DView

    ' Erforderlich für den Windows Form-Designer.
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        '_3DView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "_3DView"
        Me.Size = New System.Drawing.Size(448, 365)
        Me.ResumeLayout(False)

    End Sub

End Class
