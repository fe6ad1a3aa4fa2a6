Imports System.Reflection

''' <summary>
''' The video window and the settings dialog, opened by the service's ops and used on the UI thread
''' as the operator does: clicks, typed values, keys and mouse drags.
''' </summary>
Public Class WindowTests

    ' Raises a control's own mouse or key event, as a real one would.
    Private Shared Sub Raise(ByVal c As Control, ByVal name As String, ByVal e As EventArgs)
        ' Tests drive the video window and the settings form the way an operator would: driver ops
        ' from StartDriver set things up, then the work inside OnUI clicks buttons, types values
        ' and raises key and mouse events on the controls. Results are read back from the shared
        ' globals gVSettings and gMIL, from the window's status list, and from Recorder's logged
        ' driver calls once OnUI has returned. Each test calls SetScreen(True) before it touches
        ' gVideoCTRL. Settings such as OverrideLED are global, so the tests that change it set it
        ' back afterwards.
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>
    ''' Sends one down, one move and one up, so the handlers see a single jump from the start point
    ''' to the end point with the given button held. Only the down and up events carry a click count
    ''' of 1.
    ''' </summary>
    Private Shared Sub Drag(ByVal v As ctrlVideo, ByVal button As MouseButtons, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Raise(v.pnlMain, "OnMouseDown", New MouseEventArgs(button, 1, x1, y1, 0))
        Raise(v.pnlMain, "OnMouseMove", New MouseEventArgs(button, 0, x2, y2, 0))
        Raise(v.pnlMain, "OnMouseUp", New MouseEventArgs(button, 1, x2, y2, 0))
    End Sub

    <Fact>
    Public Sub VideoWindowToolbar()
        Dim drv As iDriver = StartDriver()
        Dim cam As String = CameraDir()
        Dim frame As Byte(,) = Canvas(40)
        Fill(frame, 320, 0, 320, 480, 220)
        SaveBmp(Path.Combine(cam, "ch0.bmp"), frame)
        drv.SetScreen(True)
        Dim v As ctrlVideo = gVideoCTRL
        Dim still As String = Path.Combine(cam, "still.bmp")
        OnUI(Sub()
                 ' Pin on top
                 Dim pinned As Boolean = v.tbPushPin.Checked
                 v.tbPushPin.PerformClick()
                 Assert.Equal(Not pinned, v.ParentForm.TopMost)
                 ' AlwaysOnTop is stored as a Short, 1 or 0, and it follows the pin button.
                 Assert.Equal(CShort(If(pinned, 0, 1)), gVSettings.AlwaysOnTop)

                 ' Channel menu: no camera on channel 5; channel 0 mirrored left to right.
                 gVSettings.OverrideLED = True
                 v.mnCH5.PerformClick()
                 ' The newest status notice sits at index 0 of lstStatus.
                 Assert.Equal("No camera on channel " & gVSettings.VChanSettings(5).ChanName & "!", v.lstStatus.Items(0))
                 gVSettings.VChanSettings(0).MirrorX = True
                 v.mnCh0.PerformClick()
                 Assert.Equal(0S, gMIL.VideoChannel)
                 Assert.True(v.mnCh0.Checked)
                 Assert.False(v.mnCH5.Checked)
                 Assert.Equal("Channel: " & gVSettings.VChanSettings(0).ChanName, v.tbChannel.Text)

                 ' Grab on, then off: the last frame is kept, mirrored.
                 If v.tbGrab.Checked Then v.tbGrab.PerformClick()
                 v.tbGrab.PerformClick()
                 Assert.True(gMIL.Grabbing)
                 v.tbGrab.PerformClick()
                 Assert.False(gMIL.Grabbing)
                 gMIL.SaveImage(still, gMIL.ImgBufStill)

                 ' LED level: typed, -, + and arrow keys, clamped to 0..100 when sent.
                 v.txtLED.Text = "99"
                 ' The + button stops at 100: 99, then two clicks, gives "100", and - brings it
                 ' back to "99".
                 v.tbLEDMore.PerformClick()
                 v.tbLEDMore.PerformClick()
                 Assert.Equal("100", v.txtLED.Text)
                 v.tbLEDless.PerformClick()
                 Assert.Equal("99", v.txtLED.Text)
                 ' PageUp adds 10 in the box itself, so 99 becomes 109. Any limit is applied only
                 ' when the level is sent.
                 Raise(v.txtLED.Control, "OnKeyUp", New KeyEventArgs(Keys.PageUp))
                 Assert.Equal("109", v.txtLED.Text)

                 ' Zoom in and out by 1, pan centre back to 1.
                 v.cmdPanCenter.PerformClick()
                 ' Pan centre first resets zoom to 1, so a single zoom-in is known to give 2.0.
                 v.cmdZoomIn.PerformClick()
                 Assert.Equal(2.0, v.DispXZoom)
                 v.cmdZoomOut.PerformClick()
                 v.cmdZoomIn.PerformClick()
                 v.cmdPanCenter.PerformClick()
                 Assert.Equal({1.0, 1.0}, {v.DispXZoom, v.DispYZoom})

                 ' Closing only hides the window.
                 v.ParentForm.Close()
                 Assert.False(v.IsDisposed)
                 Assert.False(v.VideoScreen)
             End Sub)
        ' These checks run after OnUI has returned and wait on the recorded driver calls made by
        ' the clicks above.
        Assert.True(Recorder.WaitFor("TurnLEDON " & gVSettings.VChanSettings(gVSettings.UserVideoChan).LEDNum))
        Dim led As Short = gVSettings.VChanSettings(0).LEDNum
        Assert.True(Recorder.WaitFor("LEDDimmer " & led & " 100"))
        Assert.Contains("LEDDimmer " & led & " 99", Recorder.Calls)
        Assert.Equal(220, GreyAt(still, 10, 10))
        Assert.Equal(40, GreyAt(still, 630, 10))
        gVSettings.OverrideLED = False
    End Sub

    <Fact>
    Public Sub VideoWindowTrackingAndAnnotations()
        Dim drv As iDriver = StartDriver()
        drv.SetScreen(True)
        Dim v As ctrlVideo = gVideoCTRL
        OnUI(Sub()
                 v.cmdPanCenter.PerformClick()
                 v.cmbTrack.SelectedIndex = 0
                 ' Mode 0 sets the ROI. Dragging from (300,200) back to (100,80) still gives
                 ' X=100, Y=80, X2=300, Y2=200, so the corners are sorted with the smaller
                 ' coordinates first.
                 Drag(v, MouseButtons.Left, 300, 200, 100, 80)
                 Assert.Equal({100, 80, 300, 200}, {gMIL.CurROI.X, gMIL.CurROI.Y, gMIL.CurROI.X2, gMIL.CurROI.Y2})
                 Assert.Equal("ROI Set to 100, 80, 300, 200", v.lstStatus.Items(0))
                 Assert.True(v.chkShowRegion.Checked)

                 v.cmbTrack.SelectedIndex = 2
                 Drag(v, MouseButtons.Left, 10, 10, 330, 250)
                 ' In target mode the target lands where the drag ends, not where it starts.
                 Assert.Equal({330, 250}, {gVSettings.TargetX, gVSettings.Targety})
                 Assert.Equal("Target @: 330, 250", v.lstStatus.Items(0))
                 Assert.True(v.chkShowTarg.Checked)

                 v.cmbTrack.SelectedIndex = 3
                 Drag(v, MouseButtons.Left, 10, 10, 40, 50)
                 ' In the size modes the size is the length of the drag. From (10,10) to (40,50)
                 ' the sides are 30 and 40, which gives 50.
                 Assert.Equal("Target 1 size = 50", v.lstStatus.Items(0))
                 v.cmbTrack.SelectedIndex = 4
                 Drag(v, MouseButtons.Left, 10, 10, 15, 22)
                 ' From (10,10) to (15,22) the sides are 5 and 12, which gives 13.
                 Assert.Equal("Target 2 size = 13", v.lstStatus.Items(0))

                 ' A right drag pans, in screen pixels.
                 Drag(v, MouseButtons.Right, 100, 100, 130, 90)
                 ' The pan offset is the end point minus the start point: 130-100 and 90-100.
                 Assert.Equal("Pan: 30, -10", v.lstStatus.Items(0))
                 Assert.Equal(New Point(30, -10), v.PanOffs)
                 ' So does a left drag with Pan chosen, at any zoom.
                 v.cmdPanCenter.PerformClick()
                 v.cmdZoomIn.PerformClick()
                 v.cmbTrack.SelectedIndex = 1
                 Drag(v, MouseButtons.Left, 100, 100, 130, 90)
                 ' At zoom 2 the same drag gives the same offset, so panning is counted in screen
                 ' pixels and is not scaled by zoom.
                 Assert.Equal(New Point(30, -10), v.PanOffs)
                 v.cmdPanCenter.PerformClick()

                 v.CenterTargetToolStripMenuItem.PerformClick()
                 ' Centre target puts the target at 320, 240.
                 Assert.Equal({320, 240}, {gVSettings.TargetX, gVSettings.Targety})
             End Sub)

        drv.ShowTarget(10, 20)
        drv.ShowCrossHair(True)
        OnUI(Sub()
                 ' Driver ops made off the UI thread show up here as the checked annotation boxes.
                 Assert.True(v.chkShowResPos.Checked)
                 Assert.True(gVSettings.ShowCenter)
                 v.ClearAnnotaionsToolStripMenuItem.PerformClick()
                 Assert.False(v.chkShowRegion.Checked Or v.chkShowTarg.Checked Or v.chkShowResPos.Checked)
                 Assert.False(gVSettings.ShowCenter)

                 ' The OCR font is shown only with the OCR licence.
                 v.cmdShowOCRFont.PerformClick()
                 ' Without the OCR licence the button reports something other than the empty-font
                 ' message.
                 Assert.NotEqual("OCR Font is empty or not loaded", v.lstStatus.Items(0))
                 gMIL.VideoLicenses = clsmyMIL.LicenseEnum.ID_OCR
                 gMIL.LoadFont(FontFile(NewDir()))
                 v.cmdShowOCRFont.PerformClick()
                 Assert.Equal("OCR Font Shown: 1ABC", v.lstStatus.Items(0))

                 ' The status list keeps the newest 26.
                 For i As Integer = 1 To 40
                     v.AddNotice("n" & i)
                 Next
                 ' After 40 notices only 26 remain, and the newest is first.
                 Assert.Equal(26, v.lstStatus.Items.Count)
                 Assert.Equal("n40", v.lstStatus.Items(0))
             End Sub)
    End Sub

    <Fact>
    Public Sub SettingsDialog()
        ' All three licences are granted so that the OCR, model and blob buttons can be tested.
        Dim drv As iDriver = StartDriver(clsmyMIL.LicenseEnum.ID_OCR Or clsmyMIL.LicenseEnum.ModelFinder Or clsmyMIL.LicenseEnum.IMAGE_ANALYSIS)
        Dim work As String = NewDir()
        Dim img As Byte(,) = LineImage(), m As Byte(,) = Model()
        Write(img, "AB1C", 100, 60)
        Paste(img, m, 300, 350)
        SaveBmp(Path.Combine(work, "img.bmp"), img)
        SaveBmp(Path.Combine(work, "part.mmf"), m)
        drv.SetScreen(True)
        drv.SetupOpenClose(False)
        drv.ShowUserMenu()
        OnUI(Sub()
                 ' Takes the settings form that the user-menu op opened.
                 Dim f As frmMain = Application.OpenForms.OfType(Of frmMain)().First()
                 Assert.True(f.chkApplyFilter.Enabled)

                 ' Read OCR, Find Model and Find Blobs on the still image.
                 gMIL.LoadImage(Path.Combine(work, "img.bmp"))
                 gMIL.LoadFont(FontFile(work))
                 gMIL.CurROI = New ROI With {.X = 80, .Y = 40, .X2 = 400, .Y2 = 120}
                 f.CharInStr.Text = "4"
                 f.btnReadString.PerformClick()
                 Assert.InRange(CDbl(f.lblOCRXPosition.Text), 108.5, 110.5)
                 gMIL.LoadFont(Path.Combine(work, "part.mmf"))
                 gMIL.CurROI = New ROI With {.X = 250, .Y = 300, .X2 = 400, .Y2 = 450}
                 f.cmdFindModel.PerformClick()
                 ' The reported position is 20 pixels right of and below the point where the model
                 ' was pasted (300, 350).
                 Assert.Equal("Found @ (320,370)", f.lblModel.Text)
                 gMIL.CurROI = New ROI With {.X = 50, .Y = 150, .X2 = 589, .Y2 = 300}
                 f.txtBlobMaxArea.Text = "10"
                 f.cmdFindBlobs.PerformClick()
                 Assert.StartsWith("Blobs found: ", CStr(gVideoCTRL.lstStatus.Items(0)))

                 ' Channel name, LED and mirror flags per channel.
                 f.ChSelect.SelectedIndex = 3
                 f.VideoNameSelect.Text = "Top"
                 ' The name is saved only when the field raises its Leave event.
                 Raise(f.VideoNameSelect, "OnLeave", EventArgs.Empty)
                 f.LEDSelect.SelectedIndex = 5
                 f.chkHorMirror.Checked = True
                 f.chkVertMirror.Checked = True
                 Dim ch3 As clsVideoSettings.VChanSetting = gVSettings.VChanSettings(3)
                 Assert.Equal("Top", ch3.ChanName)
                 Assert.Equal(7S, ch3.LEDNum)
                 Assert.True(ch3.MirrorX And ch3.MirrorY)
                 Assert.Equal(gVSettings.LedNames(5), f.txtLEDName.Text)

                 ' Each check box writes its setting as soon as it changes.
                 f.ChkFastOCR.Checked = Not gVSettings.FastOCR
                 Assert.Equal(f.ChkFastOCR.Checked, gVSettings.FastOCR)
                 f.chkApplyFilter.Checked = Not gVSettings.ApplyFilter
                 Assert.Equal(f.chkApplyFilter.Checked, gVSettings.ApplyFilter)
                 f.chkoverwriteLED.Checked = Not gVSettings.OverrideLED
                 Assert.Equal(f.chkoverwriteLED.Checked, gVSettings.OverrideLED)
                 gVSettings.OverrideLED = False

                 ' Reset Settings writes the defaults.
                 f.cmdResetSettings.PerformClick()
                 Assert.Equal("Nozzle", gVSettings.VChanSettings(3).ChanName)
                 ' The reset is written to ISIVideo.xml in AppDataPath, which puts channel 3's
                 ' default name back.
                 Assert.Contains("Nozzle", File.ReadAllText(Path.Combine(AppDataPath, "ISIVideo.xml")))

                 ' Show/Hide Video, then Close.
                 Dim shown As Boolean = gVideoCTRL.VideoScreen
                 f.cmdVideo.PerformClick()
                 Assert.Equal(Not shown, gVideoCTRL.VideoScreen)
                 f.cmdClose.PerformClick()
                 Assert.True(f.IsDisposed)
             End Sub)
    End Sub

End Class
