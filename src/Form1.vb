Imports Topaz
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Net

Public Class Form1
    Dim strSig As String
    Dim prescription As Bitmap
    Dim checkboxes As Bitmap
    Dim next_clear As Bitmap
    Dim screen2 As Bitmap
    Dim check As Bitmap
    Dim topazlogo As Bitmap
    Dim prescnums As Bitmap

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        'Set intial tablet state Active
        SigPlusNET1.SetTabletState(1)

        'Clear tablet
        SigPlusNET1.ClearTablet()

        'Begin LCD Signature capture
        SigPlusNET1.SetLCDCaptureMode(2)

        ' A 1 x 1 window keeps ink on the data entry screen from being drawn or kept as signature,
        ' while taps still reach the hotspots.
        SigPlusNET1.LCDSetWindow(0, 0, 1, 1)
        SigPlusNET1.SetSigWindow(1, 0, 0, 1, 1)
        SigPlusNET1.LCDRefresh(0, 0, 0, 240, 128)

        'Disable scaling to LCD window
        SigPlusNET1.SetTranslateBitmapEnable(False)

        'Active Hotspot for Screen #1

        'Add hotspot for first checkbox
        SigPlusNET1.KeyPadAddHotSpot(0, 1, 11, 55, 15, 25)

        'Add hotspot for second checkbox
        SigPlusNET1.KeyPadAddHotSpot(1, 1, 11, 75, 15, 25)

        'Add hotspot for Next area
        SigPlusNET1.KeyPadAddHotSpot(2, 1, 70, 95, 30, 30)

        'Add hotspot for Clear area
        SigPlusNET1.KeyPadAddHotSpot(3, 1, 132, 95, 40, 30)

        ' If any download or bitmap load throws, the handler stops before Timer1 is enabled, so
        ' polling never starts.
        Dim screen2Loc As String = "http://www.sigpad-demo.example/lcd4x3demo/screen2.bmp"
        Dim presLoc As String = "http://www.sigpad-demo.example/lcd4x3demo/prescription.bmp"
        Dim checkboxesLoc As String = "http://www.sigpad-demo.example/lcd4x3demo/checkboxes.bmp"
        Dim next_clearLoc As String = "http://www.sigpad-demo.example/lcd4x3demo/next_clear.bmp"
        Dim checkLoc As String = "http://www.sigpad-demo.example/lcd4x3demo/check.bmp"
        Dim topazlogoLoc As String = "http://www.sigpad-demo.example/lcd4x3demo/topazlogo.bmp"
        Dim prescnumsLoc As String = "http://www.sigpad-demo.example/lcd4x3demo/prescnums.bmp"

        Dim client As New WebClient
        screen2 = New Bitmap(client.OpenRead(screen2Loc))
        prescription = New Bitmap(client.OpenRead(presLoc))
        checkboxes = New Bitmap(client.OpenRead(checkboxesLoc))
        next_clear = New Bitmap(client.OpenRead(next_clearLoc))
        check = New Bitmap(client.OpenRead(checkLoc))
        topazlogo = New Bitmap(client.OpenRead(topazlogoLoc))
        prescnums = New Bitmap(client.OpenRead(prescnumsLoc))
        client = Nothing

        'Load the signature screen into background memory
        SigPlusNET1.LCDSendGraphic(1, 2, 0, 0, screen2)

        'Initialize data entry screen

        SigPlusNET1.LCDSendGraphic(0, 2, 10, 0, prescription)
        SigPlusNET1.LCDSendGraphic(0, 2, 10, 11, prescnums)
        SigPlusNET1.LCDSendGraphic(0, 2, 10, 64, checkboxes)
        SigPlusNET1.LCDSendGraphic(0, 2, 70, 110, next_clear)

        'Start LCD Signature capture on LCD on signature window
        SigPlusNET1.SetLCDCaptureMode(2)

        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Puts the pad back to a full-screen window with no hotspots and turns it off. This runs even
    ''' if Start was never clicked.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Set the tablet state active
        SigPlusNET1.SetTabletState(1)

        'Refresh LCD before ending signature capture
        SigPlusNET1.LCDRefresh(0, 0, 0, 240, 128)

        'Reset signature window before ending signature capture
        SigPlusNET1.LCDSetWindow(0, 0, 240, 128)
        SigPlusNET1.SetSigWindow(1, 0, 0, 240, 128)

        'Clear hotspot list
        SigPlusNET1.KeyPadClearHotSpotList()

        'Finish LCD Signature Capture
        SigPlusNET1.SetLCDCaptureMode(1)

        'Disable tablet
        SigPlusNET1.SetTabletState(0)

    End Sub

    ''' <summary>
    ''' Polls every hotspot on each tick. Each branch turns Timer1 off while it redraws and back on
    ''' at the end, except a finished signature, which exits.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'Main Loop for capture. Check each hotspot and update the display.

        If SigPlusNET1.KeyPadQueryHotSpot(0) > 0 Then
            'First checkbox hotspot
            Timer1.Enabled = False
            ' Clearing the tablet drops the points of the tap just handled, so the next tick does
            ' not fire this hotspot again for the same touch.
            SigPlusNET1.ClearSigWindow(1)
            SigPlusNET1.ClearTablet()

            'Display checkmark in first checkbox
            SigPlusNET1.LCDSendGraphic(0, 3, 14, 67, check)
            SigPlusNET1.SetLCDCaptureMode(2)
            Timer1.Enabled = True

        End If

        If SigPlusNET1.KeyPadQueryHotSpot(1) > 0 Then
            'Second checkbox hotspot
            Timer1.Enabled = False
            SigPlusNET1.ClearSigWindow(1)
            SigPlusNET1.ClearTablet()

            'Display checkmark in second checkbox
            SigPlusNET1.LCDSendGraphic(0, 3, 14, 90, check)
            SigPlusNET1.SetLCDCaptureMode(2)

            Timer1.Enabled = True
        End If

        ' Replacing the hotspot list means hotspots 0 to 3 cannot fire on the signing screen until
        ' Back adds them again.
        If SigPlusNET1.KeyPadQueryHotSpot(2) > 0 Then
            Timer1.Enabled = False
            'display signature screen where user can sign
            SigPlusNET1.ClearSigWindow(1)
            SigPlusNET1.ClearTablet()

            'Reset hotspots for back/clear/next fields
            SigPlusNET1.KeyPadClearHotSpotList()

            'Add hotspot for Back area
            SigPlusNET1.KeyPadAddHotSpot(4, 1, 17, 53, 60, 15)

            'Add hotspot for Clear area
            SigPlusNET1.KeyPadAddHotSpot(5, 1, 106, 51, 36, 16)

            'Add hotspot for Next area
            SigPlusNET1.KeyPadAddHotSpot(6, 1, 187, 52, 30, 15)

            'Refresh the Next area selected on screen 1
            SigPlusNET1.LCDRefresh(1, 70, 110, 30, 15)

            'Refresh signature capture area
            SigPlusNET1.LCDRefresh(2, 0, 0, 240, 128)
            ' The signature window runs from row 68 for 60 rows, 68 + 60 = 128, which is the
            ' bottom edge of the 240 x 128 LCD. Hotspots 4 to 6 end at rows 67 or 68, so they sit
            ' above the signing area.
            SigPlusNET1.LCDSetWindow(2, 74, 236, 50)

            'Reset signature window from x=0,y=68, 240 x 60 window
            SigPlusNET1.SetSigWindow(1, 0, 68, 240, 60)

            'Enable capture on LCD on signature window
            SigPlusNET1.SetLCDCaptureMode(2)


            Timer1.Enabled = True
        End If


        ' Empty checkbox art is drawn at 10,64, over the checkmarks at 14,67 and 14,90.
        If SigPlusNET1.KeyPadQueryHotSpot(3) > 0 Then
            'Clicked on Clear area; checkboxes are redrawn empty
            Timer1.Enabled = False
            SigPlusNET1.ClearSigWindow(1)
            SigPlusNET1.ClearTablet()

            SigPlusNET1.LCDRefresh(1, 132, 110, 40, 15)
            SigPlusNET1.LCDSendGraphic(0, 2, 10, 64, checkboxes)
            SigPlusNET1.LCDRefresh(1, 132, 110, 40, 15)
            'Enable capture on LCD on entire LCD
            SigPlusNET1.SetLCDCaptureMode(2)

            Timer1.Enabled = True
        End If

        ' This must add the same hotspots as cmdStart_Click, or screen 1 will answer differently
        ' after Back.
        If SigPlusNET1.KeyPadQueryHotSpot(4) > 0 Then
            Timer1.Enabled = False
            SigPlusNET1.ClearSigWindow(1)
            SigPlusNET1.ClearTablet()

            'Reset hotspots for screen 1
            SigPlusNET1.KeyPadClearHotSpotList()

            'Add hotspot for first checkbox
            SigPlusNET1.KeyPadAddHotSpot(0, 1, 11, 55, 15, 25)

            'Add hotspot for second checkbox
            SigPlusNET1.KeyPadAddHotSpot(1, 1, 11, 75, 15, 25)

            'Add hotspot for Next area
            SigPlusNET1.KeyPadAddHotSpot(2, 1, 70, 95, 30, 30)

            'Add hotspot for Clear area
            SigPlusNET1.KeyPadAddHotSpot(3, 1, 132, 95, 40, 30)

            SigPlusNET1.LCDRefresh(1, 18, 53, 58, 15)
            'Refresh background screen 1
            SigPlusNET1.LCDRefresh(0, 0, 0, 240, 128)

            'Redraw screen 1
            SigPlusNET1.LCDSendGraphic(0, 2, 10, 0, prescription)
            SigPlusNET1.LCDSendGraphic(0, 2, 10, 11, prescnums)
            SigPlusNET1.LCDSendGraphic(0, 2, 10, 64, checkboxes)
            SigPlusNET1.LCDSendGraphic(0, 2, 70, 110, next_clear)

            'Reset signature data window
            SigPlusNET1.LCDSetWindow(0, 0, 1, 1)
            ' This shrinks the signature window back to 1 x 1, as at start, so screen 1 takes no
            ' ink.
            SigPlusNET1.SetSigWindow(1, 0, 0, 1, 1)
            SigPlusNET1.SetLCDCaptureMode(2)

            Timer1.Enabled = True
        End If

        ' ClearTablet also resets NumberOfTabletPoints, so a cleared pad counts as unsigned when
        ' Next is tapped.
        If SigPlusNET1.KeyPadQueryHotSpot(5) > 0 Then
            Timer1.Enabled = False
            SigPlusNET1.ClearSigWindow(1)
            SigPlusNET1.ClearTablet()

            'Clear signature screen
            SigPlusNET1.LCDRefresh(1, 106, 52, 40, 16)
            SigPlusNET1.LCDRefresh(2, 0, 0, 240, 128)

            Timer1.Enabled = True
        End If

        If SigPlusNET1.KeyPadQueryHotSpot(6) > 0 Then
            Timer1.Enabled = False
            'Clicked on Next area
            SigPlusNET1.ClearSigWindow(1)
            SigPlusNET1.LCDRefresh(1, 186, 53, 35, 15)
            ' Sleep blocks the UI thread, so the refreshed Next button stays on view for 500 ms
            ' before screen 0 is redrawn.
            Threading.Thread.Sleep(500)

            SigPlusNET1.LCDRefresh(0, 0, 0, 240, 128)

            ' Finishing needs at least one captured point; with none, the customer gets a prompt
            ' and stays on the signing screen.
            If SigPlusNET1.NumberOfTabletPoints > 0 Then

                strSig = SigPlusNET1.GetSigString
                Dim drawFont As New Font("Arial", 16, FontStyle.Regular)

                ' Write thank you message
                SigPlusNET1.LCDWriteString(0, 2, 4, 40, drawFont, "Thank You For Signing!")

                SigPlusNET1.LCDSendGraphic(0, 2, 58, 90, topazlogo)
                ' Turning the tablet off before the 2 second message keeps further pen input from
                ' being taken.
                SigPlusNET1.SetTabletState(0)
                SigPlusNET1.SetJustifyMode(5)

                Threading.Thread.Sleep(2000)
                SigPlusNET1.ClearTablet()

                'quit application
                'NOTE: Your application may handle signature data or show your next screen 
                'after the signature has been obtained
                Application.Exit()

            Else
                ' Write please sign message
                Dim drawFont As New Font("Arial", 16, FontStyle.Regular)

                SigPlusNET1.LCDWriteString(0, 2, 55, 38, drawFont, "Please Sign")
                SigPlusNET1.LCDWriteString(0, 2, 30, 63, drawFont, "Before Continuing...")

                ' This blocks the UI thread for 2.5 seconds while the prompt is shown.
                Threading.Thread.Sleep(2500)
                SigPlusNET1.ClearTablet()

                SigPlusNET1.LCDRefresh(2, 0, 0, 240, 128)
                SigPlusNET1.SetLCDCaptureMode(2)
                Timer1.Enabled = True
            End If

        End If
        SigPlusNET1.ClearSigWindow(1)

    End Sub
End Class
