' Shows an image in a scrollable control over a tiled grid and lets the user pan it by dragging
' with the left mouse button. The shared Initialise loads both cursors from resources and must run
' before any instance is built, because the constructor and mouse handlers assign them. Setting
' Image sizes the scrollable area, and OnPaintBackground does all drawing through an off-screen
' bitmap.
Imports System.IO



Partial Friend Class ImagePreview

    Public Shared HoverCursor As Cursor
    Public Shared DragCursor As Cursor

    Private StoredImage As Image

    Private Dragging As Boolean = False
    Private DragOffset As Point


    Public Shared Sub Initialise()
        Dim MS As MemoryStream = New MemoryStream(My.Resources.Cursor_1)
        Dim MS2 As MemoryStream = New MemoryStream(My.Resources.Cursor_5)

        HoverCursor = New Cursor(MS)
        DragCursor = New Cursor(MS2)


        MS.Close()
        MS2.Close()

        MS.Dispose()
        MS2.Dispose()
    End Sub

    Public Property Image() As Image
        Get
            Return StoredImage
        End Get
        Set(ByVal value As Image)
            StoredImage = value

            If value Is Nothing Then
                ' Nothing gives an empty size, so the scroll area shrinks to the control when no
                ' image is shown.
                AutoScrollMinSize = Nothing
            Else
                AutoScrollMinSize = value.Size
            End If

            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Not e.ClipRectangle.IsEmpty Then
            ' Only the clipped area is rendered into a bitmap of that size, which is then copied
            ' to the screen with one DrawImage call.
            Dim Buffer As Bitmap = New Bitmap(e.ClipRectangle.Width, e.ClipRectangle.Height)

            Dim BufferGraphics As Graphics = Graphics.FromImage(Buffer)
            ' This shift lets later drawing use control coordinates while the bitmap's origin
            ' is the clip's top-left. The brush is shifted with it, so it only follows the scroll.
            BufferGraphics.TranslateTransform(-e.ClipRectangle.X, -e.ClipRectangle.Y)

            Dim BackgroundBrush As TextureBrush = New TextureBrush(My.Resources.Grid)
            BackgroundBrush.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            BufferGraphics.FillRectangle(BackgroundBrush, e.ClipRectangle)
            BackgroundBrush.Dispose()

            If Image IsNot Nothing Then
                ' AutoScrollPosition is zero or negative once scrolled, so the image is shifted up
                ' and left by the scroll amount and drawn at its pixel size.
                BufferGraphics.DrawImage(Image, New RectangleF(New PointF(AutoScrollPosition.X, AutoScrollPosition.Y), Image.Size))
            End If

            Dim BufferPaint As PaintEventArgs = New PaintEventArgs(BufferGraphics, e.ClipRectangle)
            ' Any OnPaint drawing goes into the buffer above the image; OnPaint is overridden
            ' empty, so the normal paint pass adds nothing.
            OnPaint(BufferPaint)
            BufferPaint.Dispose()

            BufferGraphics.Dispose()
            e.Graphics.DrawImage(Buffer, e.ClipRectangle)

            Buffer.Dispose()
        End If

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    Private Sub ImagePreview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Stores the press in content coordinates: if the view is scrolled 50 pixels right,
            ' AutoScrollPosition.X is -50, so a press at x=100 stores 150.
            DragOffset = Point.Subtract(e.Location, AutoScrollPosition)

            Dragging = True
            Cursor = DragCursor
        End If
    End Sub

    Private Sub ImagePreview_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' Clears a drag whose button release happened outside the control and never reached
        ' MouseUp.
        Dragging = False

        Cursor = HoverCursor
    End Sub

    Private Sub ImagePreview_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
    End Sub

    Private Sub ImagePreview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Dragging Then
            ' The setter takes positive offsets, so moving to x=80 in the example above sets
            ' 150-80=70, scrolling 20 further right so the image follows the pointer.
            AutoScrollPosition = Point.Subtract(DragOffset, e.Location)
        End If
    End Sub

    Private Sub ImagePreview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dragging = False

            Cursor = HoverCursor
        End If
    End Sub

    Public Sub New()
        InitializeComponent()

        Cursor = HoverCursor
    End Sub

End Class
