Namespace My

    Partial Friend Class MyApplication
        ' Startup runs before the main form is created, so every ImagePreview and 3D view gets the
        ' shared cursors.
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ImagePreview.Initialise()
        End Sub
    End Class
End Namespace
