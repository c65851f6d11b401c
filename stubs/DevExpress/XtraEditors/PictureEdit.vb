' Stand-in for DevExpress WinForms (not served), built on Windows Forms: a scrollable Panel that paints its picture.
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    ''' <summary>
    ''' Shows Image fitted into the control (SizeMode Zoom) or at ZoomPercent of its real size with scroll bars
    ''' (SizeMode Clip); Ctrl+wheel zooms and dragging scrolls in Clip mode. Shows NullText while there is no image.
    ''' </summary>
    Public Class PictureEdit
        Inherits Panel

        Private _image As Image
        Private _dragStart As Point
        Private _dragScroll As Point

        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
            SetStyle(ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            AddHandler Properties.Changed, Sub(s, e) ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As New RepositoryItemPictureEdit()

        ''' <summary>Kept but not drawn: the stand-in has no SVG renderer.</summary>
        Public Property SvgImage As SvgImage

        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
                UpdateScrollArea()
                Invalidate()
            End Set
        End Property

        Private ReadOnly Property IsClip As Boolean
            Get
                Return Properties.SizeMode = PictureSizeMode.Clip
            End Get
        End Property

        Private Sub ApplyProperties()
            If Properties.Appearance.Options.UseBackColor Then BackColor = Properties.Appearance.BackColor
            MyBase.BorderStyle = If(Properties.BorderStyle = BorderStyles.NoBorder, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            UpdateScrollArea()
            Invalidate()
        End Sub

        Private Function ScaledImageSize() As Size
            Dim scale = Properties.ZoomPercent / 100.0
            Return New Size(CInt(_image.Width * scale), CInt(_image.Height * scale))
        End Function

        Private Sub UpdateScrollArea()
            Dim scroll = IsClip AndAlso _image IsNot Nothing
            AutoScroll = scroll
            AutoScrollMinSize = If(scroll, ScaledImageSize(), Size.Empty)
            If Not scroll Then AutoScrollPosition = Point.Empty
        End Sub

        ''' <summary>Places a picture of the given size in the client area following Properties.PictureAlignment.</summary>
        Private Function Place(size As Size) As Rectangle
            Dim client = ClientRectangle
            Dim align = Properties.PictureAlignment
            Dim x = client.Left, y = client.Top
            If size.Width < client.Width Then
                If align = ContentAlignment.TopCenter OrElse align = ContentAlignment.MiddleCenter OrElse align = ContentAlignment.BottomCenter Then x += (client.Width - size.Width) \ 2
                If align = ContentAlignment.TopRight OrElse align = ContentAlignment.MiddleRight OrElse align = ContentAlignment.BottomRight Then x += client.Width - size.Width
            End If
            If size.Height < client.Height Then
                If align = ContentAlignment.MiddleLeft OrElse align = ContentAlignment.MiddleCenter OrElse align = ContentAlignment.MiddleRight Then y += (client.Height - size.Height) \ 2
                If align = ContentAlignment.BottomLeft OrElse align = ContentAlignment.BottomCenter OrElse align = ContentAlignment.BottomRight Then y += client.Height - size.Height
            End If
            Return New Rectangle(x, y, size.Width, size.Height)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _image Is Nothing Then
                TextRenderer.DrawText(e.Graphics, Properties.NullText, Font, ClientRectangle, SystemColors.GrayText,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
                Return
            End If
            Dim target As Rectangle
            ' Every SizeMode other than Clip is drawn here as a fit that keeps the aspect ratio
            ' and enlarges small pictures too. DevExpress draws Stretch, StretchHorizontal,
            ' StretchVertical and Squeeze each in its own way.
            If IsClip Then
                target = Place(ScaledImageSize())
                target.Offset(AutoScrollPosition)
            Else
                Dim client = ClientSize
                Dim scale = Math.Min(client.Width / _image.Width, client.Height / _image.Height)
                target = Place(New Size(Math.Max(1, CInt(_image.Width * scale)), Math.Max(1, CInt(_image.Height * scale))))
            End If
            e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
            e.Graphics.DrawImage(_image, target)
        End Sub

        ''' <summary>
        ''' A right-click opens no menu here, even though Properties.ShowMenu defaults to True.
        ''' DevExpress's PictureEdit opens its built-in image menu in that case.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            _dragStart = e.Location
            _dragScroll = New Point(-AutoScrollPosition.X, -AutoScrollPosition.Y)
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            If e.Button = MouseButtons.Left AndAlso IsClip AndAlso Properties.AllowScrollViaMouseDrag Then
                AutoScrollPosition = New Point(_dragScroll.X - (e.X - _dragStart.X), _dragScroll.Y - (e.Y - _dragStart.Y))
                Invalidate()
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            If IsClip AndAlso _image IsNot Nothing AndAlso Properties.AllowZoomOnMouseWheel = DefaultBoolean.True AndAlso (ModifierKeys And Keys.Control) = Keys.Control Then
                Properties.ZoomPercent = Math.Min(1000, Math.Max(10, Properties.ZoomPercent * If(e.Delta > 0, 1.25, 0.8)))
                Return
            End If
            MyBase.OnMouseWheel(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnScroll(se As ScrollEventArgs)
            MyBase.OnScroll(se)
            Invalidate()
        End Sub
    End Class

End Namespace
