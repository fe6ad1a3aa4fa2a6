Imports Matrox.MatroxImagingLibrary

''' <summary>
''' The driver service that the controlling program calls. WCF creates one per client session and
''' runs its operations on pool threads, so whatever touches a form goes through SyncContext.
''' </summary>
Public Class clsDriver
    Implements iDriver

    ''' <summary>
    ''' Passed to ExceptionHandler together with the operation name, in Initialize and in Terminate.
    ''' </summary>
    Private Const ErrModID As String = "clsDriver"

    ' Runs on the UI thread that frmDummy captured, and waits for it.
    Private Sub OnUI(ByVal work As Action)
        ' Send, unlike Post, blocks this pool thread until work has run on the UI thread. A caller
        ' can therefore read a value the lambda assigned, as GetScreen does, as soon as OnUI
        ' returns. The state argument is not used, so Nothing is passed.
        SyncContext.Send(Sub(state) work(), Nothing)
    End Sub

    ''' <summary>
    ''' The steps run in dependency order: settings first, then MIL started with InstanceName, then
    ''' the window whose display needs gMIL.Disp and gMIL.ImgBufLive. Each step reports 10, 40, 70
    ''' and then 100 percent through the callback. An exception stops the sequence where it happens
    ''' and goes to ExceptionHandler, so InitDone is then never sent.
    ''' </summary>
    Public Sub Initialize(ByVal InstanceName As String) Implements iDriver.Initialize
        Try
            GetAppDataPath()
            gCallback.UpdateStatus("Restoring settings", 10)
            gVSettings.RestoreVideoSettings()

            gCallback.UpdateStatus("Starting MIL", 40)
            gMIL = New clsmyMIL
            gMIL.InitLiteControls(InstanceName)

            gCallback.UpdateStatus("Opening video window", 70)
            ' The form and its control are built inside OnUI because WinForms controls belong to
            ' the thread that creates them. That must be the UI thread running the message loop,
            ' not a WCF pool thread.
            OnUI(Sub()
                     Dim frm As New Form
                     frm.Text = "Video"
                     gVideoCTRL = New ctrlVideo
                     ' The display shows ImgBufLive in pnlMain; the control reads its overlay on Load.
                     MIL.MdispSelectWindow(gMIL.Disp, gMIL.ImgBufLive, gVideoCTRL.pnlMain.Handle)
                     gVideoCTRL.Dock = DockStyle.Fill
                     frm.Controls.Add(gVideoCTRL)
                     ' The parent form's move, closing and activation are forwarded to the
                     ' control. Activated goes through a lambda because ParentFormActivate is
                     ' called without the sender and event arguments.
                     AddHandler frm.Move, AddressOf gVideoCTRL.ParentForm_Move
                     AddHandler frm.FormClosing, AddressOf gVideoCTRL.ParentFormClosing
                     AddHandler frm.Activated, Sub(sender, e) gVideoCTRL.ParentFormActivate()
                     gVideoCTRL.ApplySettingsToFormVideo()
                 End Sub)

            ' Reached only when every step above succeeded, so InitDone is sent only after the
            ' video window exists.
            gCallback.UpdateStatus("Ready", 100)
            gCallback.InitDone()
        Catch ex As Exception
            ExceptionHandler("Initialize", ex, ErrModID)
        End Try
    End Sub

    Public Sub Terminate() Implements iDriver.Terminate
        Try
            ' AllowClose is set in the same UI call, right before Close, so the form's closing
            ' handler runs with it already set.
            OnUI(Sub()
                     gVideoCTRL.AllowClose = True
                     gVideoCTRL.ParentForm.Close()
                 End Sub)
            ' The window is closed before gMIL.Dispose, so no control is still bound to the
            ' display and buffers that MIL frees. Settings are saved between the two steps.
            gVSettings.SaveVideoSettings()
            gMIL.Dispose()
            ' Post queues Application.Exit and returns at once, so Terminate can finish and reply
            ' to its caller before the UI message loop ends. Send would make this thread wait for
            ' the exit.
            SyncContext.Post(Sub(state) Application.Exit(), Nothing)
        Catch ex As Exception
            ExceptionHandler("Terminate", ex, ErrModID)
        End Try
    End Sub

    Public Sub SetCallback() Implements iDriver.SetCallback
        Dim cb As IDriverDuplexCallBack = gCallback
    End Sub

    Public Function GetLicenses() As Short Implements iDriver.GetLicenses
        Return CShort(gMIL.VideoLicenses)
    End Function

    Public Function GetStatus() As Boolean Implements iDriver.GetStatus
        ' The Nothing test lets GetStatus, and CheckHealth through it, answer False instead of
        ' throwing before Initialize has created gMIL, or when Initialize failed before that step.
        Return gMIL IsNot Nothing AndAlso gMIL.Present
    End Function

    ' ID reads as the driver's own name, the one identity the project holds.
    Public Function ID() As String Implements iDriver.ID
        ' Returns the assembly's simple name, without version or culture.
        Return GetType(clsDriver).Assembly.GetName().Name
    End Function

    ' CheckHealth reads as the MIL status, "OK" or "N/A" in usrDescr and 1 or 0 returned.
    Public Function CheckHealth(ByRef usrDescr As String, ByVal PartLoadedState As Byte) As Short Implements iDriver.CheckHealth
        ' With MIL present ok is 1 and usrDescr gets DetectedUserString(1). Before Initialize, ok
        ' is 0 and usrDescr gets DetectedUserString(0).
        Dim ok As Short = CShort(If(GetStatus(), 1, 0))
        usrDescr = DetectedUserString(ok)
        Return ok
    End Function

    ' Recover reads as going back to the user's view, then reporting as CheckHealth does.
    Public Function Recover(ByRef usrDescr As String) As Short Implements iDriver.Recover
        ' The view is restored first, so the health reported afterwards reflects the channel and
        ' grab after recovery. 0 is passed as the part state.
        RestoreOriginalView()
        Return CheckHealth(usrDescr, 0)
    End Function

    ' DetectAllNew reads as the names of the 8 channels, at indexes 1 to 8.
    Public Sub DetectAllNew(ByRef Devs1Based() As String) Implements iDriver.DetectAllNew
        ' ReDim Devs1Based(8) gives nine elements, 0 to 8. Element 0 is left Nothing and channel i
        ' goes to i + 1, so channel 0's name is at index 1 and channel 7's at index 8.
        ReDim Devs1Based(8)
        For i As Integer = 0 To 7
            Devs1Based(i + 1) = gVSettings.VChanSettings(i).ChanName
        Next
    End Sub

    Public Function EdgeDetect2(ByRef hornotVert As Boolean, ByRef roi() As Integer, Optional ByRef posScan As Boolean = True, Optional ByRef threshPercent As Single = 50, Optional ByRef score As Single = 0) As Integer Implements iDriver.EdgeDetect2
        ' Every argument is passed ByRef, so whatever GEdgeDetect2 writes back into roi, score and
        ' the other values reaches the caller.
        Return gMIL.GEdgeDetect2(hornotVert, roi, posScan, threshPercent, score)
    End Function

    ' EdgeDetect reads as EdgeDetect2 across the rows of the current ROI.
    Public Function EdgeDetect(ByRef score As Double) As Integer Implements iDriver.EdgeDetect
        Dim r As ROI = gMIL.CurROI
        Dim sc As Single
        ' ROI corners are inclusive, so width and height are 1 + far - near; for example X = 10
        ' and X2 = 19 give a width of 10. The array is {left, top, width, height}. True is passed
        ' for hornotVert and posScan, and 50 for threshPercent, the same values EdgeDetect2
        ' defaults to for the last two.
        EdgeDetect = gMIL.GEdgeDetect2(True, New Integer() {r.X, r.Y, 1 + r.X2 - r.X, 1 + r.Y2 - r.Y}, True, 50, sc)
        ' The score comes back in a Single local, the type the edge call takes, and is then
        ' widened into the Double parameter.
        score = sc
    End Function

    ' InitializeED reads as loading the marker image into the still buffer.
    Public Sub InitializeED(ByRef MarkerFile As String) Implements iDriver.InitializeED
        gMIL.LoadImage(MarkerFile)
    End Sub

    Public Function GrabDirection(ByVal ch As Byte, ByVal YnotX As Boolean) As Byte Implements iDriver.GrabDirection
        ' ch indexes VChanSettings directly, so channels are 0-based here. The result is 1 when
        ' that channel is mirrored on the asked axis (MirrorY when YnotX, otherwise MirrorX), and
        ' 0 otherwise.
        Dim chs As clsVideoSettings.VChanSetting = gVSettings.VChanSettings(ch)
        Return CByte(If(If(YnotX, chs.MirrorY, chs.MirrorX), 1, 0))
    End Function

    Public Function LEDNumbyVidChan(ByVal vidchannum As Byte) As Byte Implements iDriver.LEDNumbyVidChan
        ' vidchannum is also a direct 0-based index. CByte throws OverflowException when LEDNum
        ' lies outside 0 to 255.
        Return CByte(gVSettings.VChanSettings(vidchannum).LEDNum)
    End Function

    Public Sub LEDNamesChanged(ByVal nm() As String) Implements iDriver.LEDNamesChanged
        ' The array is kept as given; LEDPowerChanged relies on pwr arriving in this same order.
        gVSettings.LedNames = nm
    End Sub

    Public Sub LEDPowerChanged(ByVal pwr() As Single) Implements iDriver.LEDPowerChanged
        ' pwr is indexed like LedNames, so LEDNum 2 is entry 0.
        For Each chs As clsVideoSettings.VChanSetting In gVSettings.VChanSettings
            ' Example: a channel with LEDNum 5 takes pwr(3). Each channel's LEDNum must be at
            ' least 2 and at most pwr.Length + 1, or the index is out of range. There is no Try
            ' here, so that exception reaches the caller.
            chs.LEDPower = pwr(chs.LEDNum - 2)
        Next
        ' All channel powers are updated first, then the control is refreshed once on the UI
        ' thread.
        OnUI(Sub() gVideoCTRL.RefreshLEDLevel())
    End Sub

    Public Sub ReadString(ByRef ResultString As String, ByRef score As Double) Implements iDriver.ReadString
        gMIL.GlobalReadString(ResultString, score)
    End Sub

    Public Sub ReadStrings(ByRef ResultString As String, ByRef score As Double, ByRef NumOfStrings As String) Implements iDriver.ReadStrings
        gMIL.GlobalReadStrings(ResultString, score, NumOfStrings)
    End Sub

    Public Sub GetPerCharScore(ByRef ScoreAr() As Double) Implements iDriver.GetPerCharScore
        ' Hands back whatever the last OCR read left in LastOCRScore.
        ScoreAr = LastOCRScore
    End Sub

    Public Function OCRFirstCharXPos() As Single Implements iDriver.OCRFirstCharXPos
        Return CSng(LastOCRXPosition)
    End Function

    Public Function LastOPAScore() As Double Implements iDriver.LastOPAScore
        Return SavedPMScore
    End Function

    Public Sub SetOCRRegion(ByRef X1 As Integer, ByRef Y1 As Integer, ByRef x2 As Integer, ByRef y2 As Integer) Implements iDriver.SetOCRRegion
        ' Sets the shared CurROI that EdgeDetect and GetOCRRegion read. X2 and Y2 are the
        ' inclusive far corner.
        gMIL.CurROI.X = X1
        gMIL.CurROI.Y = Y1
        gMIL.CurROI.X2 = x2
        gMIL.CurROI.Y2 = y2
    End Sub

    Public Sub GetOCRRegion(ByRef X1 As Integer, ByRef Y1 As Integer, ByRef X2 As Integer, ByRef Y2 As Integer) Implements iDriver.GetOCRRegion
        X1 = gMIL.CurROI.X
        Y1 = gMIL.CurROI.Y
        X2 = gMIL.CurROI.X2
        Y2 = gMIL.CurROI.Y2
    End Sub

    Public Sub FindShiftSearchRegion(ByRef X1 As Short, ByRef Y1 As Short, ByRef X2 As Short, ByRef Y2 As Short, Optional ByRef TargetX As Single = 0, Optional ByRef TargetY As Single = 0, Optional ByRef MaxShift As Single = 640) Implements iDriver.FindShiftSearchRegion
        ' The Short corners reach SetOCRRegion's Integer ByRef parameters through temporaries that
        ' VB copies back afterwards. SetOCRRegion does not assign them, so the caller's values
        ' return unchanged. The target and the maximum shift (640 by default) are then kept in
        ' shared fields; FindShift takes no such arguments.
        SetOCRRegion(X1, Y1, X2, Y2)
        TargetXPXL = TargetX
        TargetYPXL = TargetY
        MaxShiftPXL = MaxShift
    End Sub

    Public Function FindShift(ByRef ModelNum As Short, ByRef CrudeXPxl As Double, ByRef CrudeYPxl As Double, Optional ByRef SearchVector As Short = -1) As Boolean Implements iDriver.FindShift
        Return gMIL.GlobalFindShiftModel(ModelNum, CrudeXPxl, CrudeYPxl, SearchVector)
    End Function

    Public Function FindBlobs(ByVal MaxDistance As Double, ByRef xPos As Double, ByRef YPos As Double) As Boolean Implements iDriver.FindBlobs
        Return gMIL.GlobalFindBlobLine(MaxDistance, xPos, YPos)
    End Function

    Public Function FindBlobs2(ByRef method As Short, ByVal signedMaxOffset As Double, ByRef xPos As Double, ByRef YPos As Double) As Boolean Implements iDriver.FindBlobs2
        ' method 1 stores the reference frame and 2 finds the line against it; any other finds it alone.
        Select Case method
            ' Method 1 only stores the reference and returns True, leaving xPos and YPos as they
            ' were. It has to come before any method 2 call, which compares against that stored
            ' frame.
            Case 1
                gMIL.GlobalBlobSetRefImage()
                Return True
            Case 2
                Return gMIL.GlobalFindBlobLine3(signedMaxOffset, xPos, YPos)
            Case Else
                Return gMIL.GlobalFindBlobLine2(signedMaxOffset, xPos, YPos)
        End Select
    End Function

    Public Function FindFocus(ByRef Amplitude As Short) As Integer Implements iDriver.FindFocus
        Return gMIL.FindFocus(Amplitude)
    End Function

    Public Function SortedCharList() As String Implements iDriver.SortedCharList
        Return gMIL.SortedCharList()
    End Function

    Public Sub SetOCRFont(ByVal FontFileName As String) Implements iDriver.SetOCRFont
        gMIL.LoadFont(FontFileName)
    End Sub

    Public Sub LoadModel(ByVal data As String) Implements iDriver.LoadModel
        ' Goes through the same LoadFont call as SetOCRFont. ReadModel reloads LastOCRFont through
        ' that call too.
        gMIL.LoadFont(data)
    End Sub

    Public Function GetOCRFontFile() As String Implements iDriver.GetOCRFontFile
        Return gVSettings.LastOCRFont
    End Function

    ' ReadModel reads as loading the last font or model file again.
    Public Function ReadModel() As Boolean Implements iDriver.ReadModel
        gMIL.LoadFont(gVSettings.LastOCRFont)
        ' True when the reload left gMIL.MMF allocated, that is, not M_NULL.
        Return gMIL.MMF <> MIL.M_NULL
    End Function

    ' TotalModels reads as the number of models loaded, 1 or 0.
    Public Function TotalModels() As Short Implements iDriver.TotalModels
        ' Tests the same handle as ReadModel but without reloading.
        Return CShort(If(gMIL.MMF <> MIL.M_NULL, 1, 0))
    End Function

    ' CopyImage reads as copying the live frame into the still buffer.
    Public Sub CopyImage(ByVal ImageID As Short, Optional ByVal ModelID As Short = 1) Implements iDriver.CopyImage
        MIL.MbufCopy(gMIL.ImgBufLive, gMIL.ImgBufStill)
    End Sub

    Public Function MaxOCRStringSize() As Short Implements iDriver.MaxOCRStringSize
        Dim size As Short
        MIL.MocrInquire(gMIL.OCR, 62, size)
        Return size
    End Function

    Public Function OCRStringSize() As Short Implements iDriver.OCRStringSize
        Dim size As Short
        MIL.MocrInquire(gMIL.OCR, 5634997092352, size)
        Return size
    End Function

    Public Sub SetOCRStringSize(ByVal data As Short) Implements iDriver.SetOCRStringSize
        MIL.MocrControl(gMIL.OCR, 5497558138880, data)
    End Sub

    Public Function SetConstraint(ByVal Index As Short, ByVal value As String) As Short Implements iDriver.SetConstraint
        MIL.MocrSetConstraint(gMIL.OCR, Index, 285212672, value)
        ' Returns Index as given, not a value read back from MIL.
        Return Index
    End Function

    Public Sub SaveScreen(ByRef filename As String, Optional ByRef barnum As String = "") Implements iDriver.SaveScreen
        gMIL.SaveImage(filename)
    End Sub

    Public Sub SetScreen(ByVal doShow As Boolean) Implements iDriver.SetScreen
        OnUI(Sub() gVideoCTRL.VideoScreen = doShow)
    End Sub

    Public Function GetScreen() As Boolean Implements iDriver.GetScreen
        Dim shown As Boolean
        ' The lambda assigns the local shown, and it is set by the time OnUI returns because Send
        ' waits for the UI thread.
        OnUI(Sub() shown = gVideoCTRL.VideoScreen)
        Return shown
    End Function

    Public Sub SetTopMost(ByVal doShow As Boolean) Implements iDriver.SetTopMost
        ' TopMost holds a Short 1 or 0, and GetTopMost treats any non-zero value as True.
        OnUI(Sub() gVideoCTRL.TopMost = CShort(If(doShow, 1, 0)))
    End Sub

    Public Function GetTopMost() As Boolean Implements iDriver.GetTopMost
        Return gVideoCTRL.TopMost <> 0
    End Function

    Public Sub ShowCrossHair(ByVal doShow As Boolean) Implements iDriver.ShowCrossHair
        ' Works through the check box's Checked state rather than drawing directly, so the
        ' control's own response to the box decides what appears.
        OnUI(Sub() gVideoCTRL.chkShowTarg.Checked = doShow)
    End Sub

    Public Sub ShowTarget(ByVal HorPos As Short, ByVal vertPos As Short) Implements iDriver.ShowTarget
        OnUI(Sub() gVideoCTRL.ShowCrossAtPos(HorPos, vertPos))
    End Sub

    ' ScreenSetFocus reads as bringing the video window to the front.
    Public Sub ScreenSetFocus() Implements iDriver.ScreenSetFocus
        OnUI(Sub() gVideoCTRL.ParentForm.Activate())
    End Sub

    ' ShowAlign reads as the video window with its targets shown.
    Public Sub ShowAlign() Implements iDriver.ShowAlign
        OnUI(Sub()
                 gVideoCTRL.VideoScreen = True
                 gVideoCTRL.chkShowTarg.Checked = True
             End Sub)
    End Sub

    ' ShowOCR reads as the video window on VideoChan with its ROI shown.
    Public Sub ShowOCR(Optional ByRef VideoChan As Short = 1) Implements iDriver.ShowOCR
        gMIL.VideoChannel = VideoChan
        OnUI(Sub()
                 gVideoCTRL.VideoScreen = True
                 gVideoCTRL.chkShowRegion.Checked = True
             End Sub)
    End Sub

    ' ShowUserWindow reads as the video window on Channel0Based, with its mirror flags, as the user's channel.
    Public Sub ShowUserWindow(ByRef hMirror As Short, ByRef vMirror As Short, Optional ByRef Channel0Based As Short = 1) Implements iDriver.ShowUserWindow
        ' Any non-zero Short counts as mirrored, for example both 1 and -1. The flags go into the
        ' channel's stored settings. UserVideoChan is the channel RestoreOriginalView returns to
        ' later; Channel0Based defaults to 1.
        gVSettings.VChanSettings(Channel0Based).MirrorX = (hMirror <> 0)
        gVSettings.VChanSettings(Channel0Based).MirrorY = (vMirror <> 0)
        gVSettings.UserVideoChan = Channel0Based
        gMIL.VideoChannel = Channel0Based
        OnUI(Sub() gVideoCTRL.VideoScreen = True)
    End Sub

    ' ShowDiagnostics reads as the settings dialog, whose buttons run the analysis routines.
    Public Sub ShowDiagnostics() Implements iDriver.ShowDiagnostics
        ShowUserMenu()
    End Sub

    Public Sub ShowUserMenu() Implements iDriver.ShowUserMenu
        ' My.Forms.frmMain is the default instance, so repeated calls show the same form.
        OnUI(Sub() My.Forms.frmMain.Show())
    End Sub

    Public Sub SetupOpenClose(ByVal DoOpen As Boolean) Implements iDriver.SetupOpenClose
        OnUI(Sub()
                 If DoOpen Then My.Forms.frmMain.Show() Else My.Forms.frmMain.Close()
             End Sub)
    End Sub

    Public Sub PrepareForOCR(ByVal hMirror As Short, ByVal vMirror As Short, Optional ByVal OCRChannel0Based As Short = 1) Implements iDriver.PrepareForOCR
        ' Mirror flags, channel and LED are all set before Snap, so the frame is taken with them
        ' in effect. The smooth filter then runs on that snapped image, and only when ApplyFilter
        ' is set.
        gVSettings.VChanSettings(OCRChannel0Based).MirrorX = (hMirror <> 0)
        gVSettings.VChanSettings(OCRChannel0Based).MirrorY = (vMirror <> 0)
        gMIL.VideoChannel = OCRChannel0Based
        gVideoCTRL.PowerOnNeededLED()
        gMIL.Snap()
        If gVSettings.ApplyFilter Then gMIL.ApplyFilter(clsmyMIL.FiltTypeE.m_smooth)
    End Sub

    Public Sub PrepareForModel(ByRef ModelChannel As Short) Implements iDriver.PrepareForModel
        gMIL.VideoChannel = ModelChannel
        gMIL.Snap()
    End Sub

    Public Sub PrepareForED(ByRef EdgeChannel As Short, Optional ByRef hMirror As Short = 1) Implements iDriver.PrepareForED
        ' Only MirrorX is updated here; the channel's MirrorY stays as last stored. hMirror
        ' defaults to 1, which counts as mirrored.
        gVSettings.VChanSettings(EdgeChannel).MirrorX = (hMirror <> 0)
        gMIL.VideoChannel = EdgeChannel
        gMIL.Snap()
    End Sub

    Public Sub RestoreOriginalView() Implements iDriver.RestoreOriginalView
        ' Returns to the channel ShowUserWindow last recorded and grabs with the AlwaysAcquire
        ' setting. This undoes the channel switch that PrepareForOCR, PrepareForModel and
        ' PrepareForED make.
        gMIL.VideoChannel = gVSettings.UserVideoChan
        gMIL.Grab(gVSettings.AlwaysAcquire)
    End Sub

End Class
