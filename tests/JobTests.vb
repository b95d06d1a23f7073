Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports sigplusnet_vbnet_lcd43_web
Imports Xunit

''' <summary>The jobs of shared/JOBS.md, run through Form1 with the pad and demo web server stand-ins.</summary>
Public Class JobTests
    Implements IDisposable

    Private Shared ReadOnly serverPort As Integer = FreePort()
    Private ReadOnly form As New Form1
    Private ReadOnly frames As New List(Of String)
    Private recording As Boolean

    Shared Sub New()
        ' The server's Main loops forever, so it runs on a background thread that does not keep
        ' the test process alive. There is no readiness signal, so the one-second sleep gives the
        ' listener time to start before the first download.
        Dim server As New Thread(Sub() DemoServer.Program.Main({serverPort.ToString()})) With {.IsBackground = True}
        server.Start()
        Thread.Sleep(1000)
    End Sub

    Public Sub New()
        ' This is set on every instance because StartDemoWithNoServerThrowsAndDoesNotPoll points
        ' the shared proxy at a dead port. Requests reach the stub in proxy form.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", serverPort)
        form.Show()
        ' Every repaint of the pad is kept, so what was on view during Form1's Thread.Sleep can be checked.
        AddHandler form.SigPlusNET1.Paint,
            Sub()
                ' Lcd calls DrawToBitmap, which paints the control again. Without this flag, the
                ' handler would re-enter itself while recording its own snapshot.
                If recording Then Return
                recording = True
                frames.Add(Lcd())
                recording = False
            End Sub
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system choose an unused port. Stopping the probe frees that port for the
        ' server, or leaves it unanswered as a dead proxy.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Private Shared Sub Pump(ByVal milliseconds As Integer)
        ' DoEvents on this thread delivers Timer1 ticks and pending paints. Sleeping 10 ms between
        ' calls keeps the wait from spinning.
        Dim until = Now.AddMilliseconds(milliseconds)
        Do While Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>A pen stroke on the pad (one point is a tap), then Timer1 gets time to poll.</summary>
    Private Sub Pen(ByVal ParamArray points As Point())
        For i = 0 To points.Length - 1
            ' The first point is a mouse-down and the rest are moves. For example,
            ' Pen((20,100),(60,90)) gives a down at (20,100), then a move that the stub inks as a
            ' line from its last point.
            GetType(Control).GetMethod(If(i = 0, "OnMouseDown", "OnMouseMove"), BindingFlags.NonPublic Or BindingFlags.Instance) _
                .Invoke(form.SigPlusNET1, {New MouseEventArgs(MouseButtons.Left, 1, points(i).X, points(i).Y, 0)})
        Next
        Pump(400)
    End Sub

    Private Sub Tap(ByVal x As Integer, ByVal y As Integer)
        Pen(New Point(x, y))
    End Sub

    ''' <summary>What the pad shows: 128 rows of 240 characters, # dark and . light.</summary>
    Private Function Lcd() As String
        ' The 240 x 128 area matches the pad display, which the stub draws 1:1 at the control's
        ' top-left.
        Using shot As New Bitmap(240, 128)
            form.SigPlusNET1.DrawToBitmap(shot, New Rectangle(0, 0, 240, 128))
            Return String.Join(vbLf, Enumerable.Range(0, 128).Select(
                Function(y) New String(Enumerable.Range(0, 240).Select(Function(x) If(shot.GetPixel(x, y).GetBrightness() < 0.5, "#"c, "."c)).ToArray())))
        End Using
    End Function

    Private Shared Function Dark(ByVal screen As String, ByVal x As Integer, ByVal y As Integer) As Boolean
        ' Rows are 240 characters joined by line feeds, so each row takes 241 characters. For
        ' example, (10,64) is at index 64*241+10 = 15434.
        Return screen(y * 241 + x) = "#"c
    End Function

    Private Function StartDemo() As String
        ' PerformClick runs the handler synchronously, so the downloads and drawing are finished
        ' before the snapshot.
        form.cmdStart.PerformClick()
        Return Lcd()
    End Function

    <Fact>
    Public Sub MainWindowComesUpWithThePadAndStartDemo()
        Assert.Equal("SigPlusNET LCD4x3 Demo", form.Text)
        Assert.NotNull(form.Icon)
        Assert.Equal("Start Demo", form.cmdStart.Text)
        Assert.True(form.SigPlusNET1.Visible)
        Assert.False(form.Timer1.Enabled)
    End Sub

    <Fact>
    Public Sub StartDemoDrawsScreenOneFromTheDownloadsAndPolls()
        Dim screen = StartDemo()
        Assert.True(Dark(screen, 10, 0) AndAlso Dark(screen, 10, 11) AndAlso Dark(screen, 10, 64) AndAlso Dark(screen, 70, 110))
        Assert.False(Dark(screen, 5, 5))
        Assert.True(form.Timer1.Enabled)
    End Sub

    <Fact>
    Public Sub StartDemoWithNoServerThrowsAndDoesNotPoll()
        ' Nothing listens on a freshly probed port, so the download fails.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", FreePort())
        Assert.ThrowsAny(Of WebException)(Sub() form.cmdStart.PerformClick())
        Assert.False(form.Timer1.Enabled)
    End Sub

    <Fact>
    Public Sub TappingACheckboxDrawsItsCheckmark()
        StartDemo()
        Tap(18, 70)
        Dim screen = Lcd()
        Assert.True(Dark(screen, 14, 67) AndAlso Dark(screen, 21, 74))
        Assert.False(Dark(screen, 14, 90))
        Tap(18, 95)
        Assert.True(Dark(Lcd(), 14, 90))
    End Sub

    <Fact>
    Public Sub ClearRedrawsEmptyCheckboxes()
        Dim start = StartDemo()
        Tap(18, 70)
        Tap(18, 95)
        Tap(150, 115)
        Assert.Equal(start, Lcd())
        ' Dark pixels inside the Clear button must appear in some frame, while the final screen
        ' matches the start.
        Assert.Contains(frames, Function(f) Dark(f, 140, 115))
    End Sub

    <Fact>
    Public Sub NextShowsTheSigningScreenWithItsOwnHotspots()
        StartDemo()
        Tap(85, 115)
        Assert.Contains(frames, Function(f) Dark(f, 85, 115))
        Dim screen = Lcd()
        Assert.True(Dark(screen, 0, 0) AndAlso Dark(screen, 239, 127))
        Assert.False(Dark(screen, 10, 64) OrElse Dark(screen, 70, 110))
        Tap(12, 75)
        Assert.Equal(screen, Lcd())
    End Sub

    <Fact>
    Public Sub SigningKeepsAndInksOnlyTheSigningArea()
        StartDemo()
        Tap(85, 115)
        Pen(New Point(20, 100), New Point(60, 90), New Point(100, 110))
        Pen(New Point(10, 70), New Point(50, 70))
        Pen(New Point(100, 30), New Point(140, 30))
        Dim screen = Lcd()
        Assert.True(Dark(screen, 40, 95) AndAlso Dark(screen, 80, 100))
        Assert.False(Dark(screen, 30, 70) OrElse Dark(screen, 120, 30))
        ' Seven points are penned across the three strokes, and five must remain.
        Assert.Equal(5, form.SigPlusNET1.NumberOfTabletPoints)
    End Sub

    <Fact>
    Public Sub BackRedrawsScreenOneAsStartDemoDrewIt()
        Dim start = StartDemo()
        Tap(85, 115)
        Tap(40, 60)
        Assert.Equal(start, Lcd())
        Tap(18, 70)
        Assert.True(Dark(Lcd(), 14, 67))
    End Sub

    <Fact>
    Public Sub ClearDropsTheSignature()
        StartDemo()
        Tap(85, 115)
        Dim signing = Lcd()
        Pen(New Point(20, 100), New Point(60, 90))
        Tap(120, 58)
        Assert.Equal(signing, Lcd())
        Assert.Equal(0, form.SigPlusNET1.NumberOfTabletPoints)
    End Sub

    <Fact>
    Public Sub NextAfterSigningTakesTheSignatureAndExits()
        StartDemo()
        Tap(85, 115)
        Pen(New Point(20, 100), New Point(60, 90))
        Tap(200, 60)
        ' strSig is private, so it is read by reflection. Its value follows the stub's
        ' GetSigString format.
        Assert.Equal("20,100 60,90", GetType(Form1).GetField("strSig", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
        Assert.Contains(frames, Function(f) Dark(f, 200, 60))
        ' Substring(40*241, 20*241) covers rows 40 through 59.
        Assert.Contains(frames, Function(f) Dark(f, 58, 90) AndAlso f.Substring(40 * 241, 20 * 241).Contains("#"))
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub NextUnsignedAsksForASignatureAndGoesOn()
        StartDemo()
        Tap(85, 115)
        Dim signing = Lcd()
        Tap(200, 60)
        ' The frame checked covers rows 38 through 77, and pixel (0,0) must be light.
        Assert.Contains(frames, Function(f) f.Substring(38 * 241, 40 * 241).Contains("#") AndAlso Not Dark(f, 0, 0))
        Assert.Equal(signing, Lcd())
        Assert.True(form.Timer1.Enabled)
    End Sub

    <Fact>
    Public Sub ClosingResetsThePad()
        StartDemo()
        Tap(18, 70)
        form.Close()
        Assert.DoesNotContain("#", Lcd())
        Pen(New Point(20, 100), New Point(60, 90))
        Assert.Equal(0, form.SigPlusNET1.NumberOfTabletPoints)
        Assert.DoesNotContain("#", Lcd())
    End Sub
End Class
