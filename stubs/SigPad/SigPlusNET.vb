' Stand-in for the 240 x 128 one-bit LCD signature pad and its control library, which can't be had here.
' The control shows the pad's display 1:1 at its top-left, dark on light; the mouse on that area is the pen.
Namespace Topaz

    Public Class SigPlusNET
        Inherits Control

        Private ReadOnly lcd As New Rectangle(0, 0, 240, 128)
        Private ReadOnly display As New Bitmap(240, 128)
        Private ReadOnly background As New Bitmap(240, 128)
        Private ReadOnly points As New List(Of Point)
        Private ReadOnly hotSpots As New Dictionary(Of Integer, Rectangle)
        Private tabletState As Integer
        Private captureMode As Integer = 1
        Private lcdWindow As Rectangle = lcd
        Private sigWindow As Rectangle = lcd
        Private translateBitmap As Boolean = True
        Private justifyMode As Integer
        Private lastPoint As Point

        Public Sub New()
            DoubleBuffered = True
            For Each memory In {display, background}
                Using g = Graphics.FromImage(memory)
                    g.Clear(Color.White)
                End Using
            Next
        End Sub

        Public Sub SetTabletState(ByVal state As Integer)
            tabletState = state
        End Sub

        Public Sub ClearTablet()
            points.Clear()
        End Sub

        Public Sub SetLCDCaptureMode(ByVal mode As Integer)
            captureMode = mode
        End Sub

        Public Sub LCDSetWindow(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
            lcdWindow = New Rectangle(x, y, width, height)
        End Sub

        Public Sub SetSigWindow(ByVal coords As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
            sigWindow = New Rectangle(x, y, width, height)
        End Sub

        ''' <summary>1 drops the points outside the signature window, 0 those inside.</summary>
        Public Sub ClearSigWindow(ByVal where As Integer)
            points.RemoveAll(Function(p) sigWindow.Contains(p) = (where = 0))
        End Sub

        Public Sub KeyPadAddHotSpot(ByVal key As Integer, ByVal coords As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
            hotSpots(key) = New Rectangle(x, y, width, height)
        End Sub

        Public Sub KeyPadClearHotSpotList()
            hotSpots.Clear()
        End Sub

        ''' <summary>How many of the current points lie inside the hotspot; 0 for a key not in the list.</summary>
        Public Function KeyPadQueryHotSpot(ByVal key As Integer) As Integer
            Dim area As Rectangle
            If Not hotSpots.TryGetValue(key, area) Then Return 0
            Return points.FindAll(Function(p) area.Contains(p)).Count
        End Function

        ''' <summary>dest 0 the display, 1 the background memory; mode 2 opaque, 3 transparent (dark pixels only).</summary>
        Public Sub LCDSendGraphic(ByVal dest As Integer, ByVal mode As Integer, ByVal x As Integer, ByVal y As Integer, ByVal image As Bitmap)
            Dim target = If(dest = 1, background, display)
            For i = 0 To image.Width - 1
                For j = 0 To image.Height - 1
                    Dim dark = image.GetPixel(i, j).GetBrightness() < 0.5
                    If (dark OrElse mode = 2) AndAlso lcd.Contains(x + i, y + j) Then
                        target.SetPixel(x + i, y + j, If(dark, Color.Black, Color.White))
                    End If
                Next
            Next
            Repaint()
        End Sub

        Public Sub LCDWriteString(ByVal dest As Integer, ByVal mode As Integer, ByVal x As Integer, ByVal y As Integer, ByVal font As Font, ByVal text As String)
            Using image As New Bitmap(TextRenderer.MeasureText(text, font).Width, font.Height), g = Graphics.FromImage(image)
                g.Clear(Color.White)
                g.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
                g.DrawString(text, font, Brushes.Black, 0, 0)
                LCDSendGraphic(dest, mode, x, y, image)
            End Using
        End Sub

        ''' <summary>mode 0 clears the area of the display, 1 inverts it, 2 copies it from the background memory.</summary>
        Public Sub LCDRefresh(ByVal mode As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
            Dim area = Rectangle.Intersect(lcd, New Rectangle(x, y, width, height))
            For i = area.Left To area.Right - 1
                For j = area.Top To area.Bottom - 1
                    Dim dark = mode <> 0 AndAlso (If(mode = 2, background, display).GetPixel(i, j).GetBrightness() < 0.5 Xor mode = 1)
                    display.SetPixel(i, j, If(dark, Color.Black, Color.White))
                Next
            Next
            Repaint()
        End Sub

        Public Sub SetTranslateBitmapEnable(ByVal enable As Boolean)
            translateBitmap = enable
        End Sub

        Public Sub SetJustifyMode(ByVal mode As Integer)
            justifyMode = mode
        End Sub

        Public Function NumberOfTabletPoints() As Integer
            Return points.Count
        End Function

        ''' <summary>The kept points as "x,y" pairs separated by spaces.</summary>
        Public Function GetSigString() As String
            Return String.Join(" ", points.ConvertAll(Function(p) p.X & "," & p.Y))
        End Function

        ''' <summary>Repaints at once. The round trip to the X server sends the paint on before Form1 blocks in Thread.Sleep.</summary>
        Private Sub Repaint()
            Refresh()
            PointToScreen(Point.Empty)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawImageUnscaled(display, 0, 0)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left Then AddPoint(e.Location, e.Location)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If e.Button = MouseButtons.Left Then AddPoint(lastPoint, e.Location)
        End Sub

        ''' <summary>A pen point, taken only while the tablet is on, and inked from the last one in capture mode 2.</summary>
        Private Sub AddPoint(ByVal from As Point, ByVal point As Point)
            If tabletState <> 1 OrElse Not lcd.Contains(point) Then Return
            points.Add(point)
            If captureMode = 2 AndAlso from <> point Then
                Using g = Graphics.FromImage(display)
                    g.SetClip(lcdWindow)
                    g.DrawLine(Pens.Black, from, point)
                End Using
                Repaint()
            End If
            lastPoint = point
        End Sub
    End Class
End Namespace
