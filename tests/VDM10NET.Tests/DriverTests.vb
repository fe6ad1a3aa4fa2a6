Imports System.ServiceModel
Imports System.Threading

''' <summary>
''' Starts what the program starts: frmDummy on its own UI thread and the service host from the
''' program's App.config.
''' </summary>
Friend Module TestProgram
    ''' <summary>
    ''' The UI thread is created once and kept for the whole run, so every test and every later
    ''' Start call shares the same frmDummy and message loop.
    ''' </summary>
    Private UI As Thread
    Private Host As ServiceHost

    ''' <summary>
    ''' Both steps are guarded by Nothing checks, so StartDriver can call Start before every test
    ''' and only the first call creates anything.
    ''' </summary>
    Sub Start()
        If UI Is Nothing Then
            ' The event is set from frmDummy's Shown handler, so Start returns only once the form
            ' is on screen and its message loop is running.
            Dim ready As New ManualResetEvent(False)
            UI = New Thread(Sub()
                                Dim frm As New frmDummy
                                AddHandler frm.Shown, Sub() ready.Set()
                                Application.Run(frm)
                            End Sub)
            ' WinForms forms and their message loop need a single-threaded apartment.
            UI.SetApartmentState(ApartmentState.STA)
            ' As a background thread it does not keep the test process alive if the program's UI
            ' never ends.
            UI.IsBackground = True
            UI.Start()
            ' The wait is bounded at 30 seconds, so a form that never shows fails the test instead
            ' of hanging it.
            Assert.True(ready.WaitOne(30000), "frmDummy did not start")
        End If
        If Host Is Nothing Then
            Host = New ServiceHost(GetType(clsDriver))
            Host.Open()
        End If
    End Sub

    ReadOnly Property UIRunning As Boolean
        Get
            ' Start must have run first, since UI is Nothing until then; the terminate test polls
            ' this to see the message loop end.
            Return UI.IsAlive
        End Get
    End Property

    ' The one controlling program: a client of the service with its callbacks recorded.
    Friend ReadOnly Recorder As New CallbackRecorder
    ''' <summary>
    ''' One channel is built on the first StartDriver and reused by later tests, and its callbacks
    ''' all go to Recorder.
    ''' </summary>
    Private Client As iDriver

    ' Runs Initialize as the controlling program does and waits for InitDone.
    Function StartDriver(Optional ByVal licenses As clsmyMIL.LicenseEnum = 0) As iDriver
        Start()
        ' The client takes the address of the host's first endpoint, so it follows whatever
        ' address the config gives; the binding here has security turned off.
        If Client Is Nothing Then Client = New DuplexChannelFactory(Of iDriver)(New InstanceContext(Recorder), New NetTcpBinding(SecurityMode.None), Host.Description.Endpoints(0).Address).CreateChannel()
        ' Callbacks can arrive on other threads while this runs, and Record locks the same list,
        ' so clearing takes the lock too.
        SyncLock Recorder.Calls
            Recorder.Calls.Clear()
        End SyncLock
        GetAppDataPath()
        Directory.CreateDirectory(AppDataPath)
        ' The shipped settings file is copied only when none exists, so settings saved by an
        ' earlier test carry over to the next.
        If Not File.Exists(Path.Combine(AppDataPath, "ISIVideo.xml")) Then File.Copy(Path.Combine(AppContext.BaseDirectory, "ISIVideo.xml"), Path.Combine(AppDataPath, "ISIVideo.xml"))
        ' The program makes one video window: the last test's one is closed first.
        If gVideoCTRL IsNot Nothing AndAlso gVideoCTRL.ParentForm IsNot Nothing Then OnUI(Sub()
                                                                                             gVideoCTRL.AllowClose = True
                                                                                             gVideoCTRL.ParentForm.Close()
                                                                                         End Sub)
        ' InitDone comes back later through the callback, which is why the next line waits for it.
        Client.Initialize("")
        Assert.True(Recorder.WaitFor("InitDone"), "no InitDone")
        ' The licences are set after InitDone, so the value the test asks for is the one in force
        ' for its calls.
        gMIL.VideoLicenses = licenses
        Return Client
    End Function

    ' The camera's frames: chN.bmp files in MIL_CAMERA_DIR.
    Function CameraDir() As String
        ' The "N" format gives a GUID with no hyphens, so each call gets a fresh folder; the
        ' environment variable is process-wide, so the newest folder wins.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "vdm-cam-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("MIL_CAMERA_DIR", dir)
        Return dir
    End Function

    Sub OnUI(ByVal work As Action)
        ' Send blocks until the work has run on the UI thread, so a value the lambda writes, such
        ' as menuOpen, is ready when OnUI returns.
        SyncContext.Send(Sub(state) work(), Nothing)
    End Sub
End Module

''' <summary>
''' Callbacks run on service threads and are not marshalled to a synchronization context, so one
''' sent while a test is blocked in a service call can still be recorded.
''' </summary>
<CallbackBehavior(ConcurrencyMode:=ConcurrencyMode.Multiple, UseSynchronizationContext:=False)>
Public Class CallbackRecorder
    Implements IDriverDuplexCallBack

    ''' <summary>
    ''' The list is also the lock and monitor object that Record and WaitFor share.
    ''' </summary>
    Public ReadOnly Calls As New List(Of String)

    Private Sub Record(ByVal text As String)
        SyncLock Calls
            Calls.Add(text)
            ' PulseAll wakes every thread blocked in WaitFor so each checks the new entry.
            Monitor.PulseAll(Calls)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The match is by prefix over every call recorded since the last clear, so an entry already
    ''' present returns True at once, and WaitFor("MoveLens 1") would also accept "MoveLens 10".
    ''' </summary>
    Public Function WaitFor(ByVal prefix As String) As Boolean
        Dim until As Date = Date.Now.AddSeconds(30)
        SyncLock Calls
            While Not Calls.Exists(Function(c) c.StartsWith(prefix))
                If Date.Now > until Then Return False
                ' Waiting releases the lock so Record can add entries; the 500 ms timeout makes
                ' the loop recheck the 30-second deadline even when nothing arrives.
                Monitor.Wait(Calls, 500)
            End While
        End SyncLock
        Return True
    End Function

    Public Sub UpdateStatus(ByVal stat As String, ByVal progress As Double) Implements IDriverDuplexCallBack.UpdateStatus
        Record("UpdateStatus " & stat)
    End Sub
    Public Sub MoveLens(ByVal eqn As Double) Implements IDriverDuplexCallBack.MoveLens
        ' The test compares against "MoveLens " & pos with an Integer pos, so the text must match
        ' how a whole-number Double concatenates.
        Record("MoveLens " & eqn)
    End Sub
    Public Sub LEDDimmer(ByVal lednum As Byte, ByVal pwr As Single) Implements IDriverDuplexCallBack.LEDDimmer
        Record("LEDDimmer " & lednum & " " & pwr)
    End Sub
    Public Sub TurnLEDON(ByVal LedNum As Byte) Implements IDriverDuplexCallBack.TurnLEDON
        Record("TurnLEDON " & LedNum)
    End Sub
    Public Sub InitDone() Implements IDriverDuplexCallBack.InitDone
        Record("InitDone")
    End Sub
End Class

Public Class DriverTests

    <Fact>
    Public Sub InitializeOpensTheWindows()
        Dim drv As iDriver = StartDriver()
        ' The "Ready" status is sent during Initialize, before InitDone.
        Assert.Contains("UpdateStatus Ready", Recorder.Calls)
        Assert.True(drv.GetStatus())
        ' The licence check stays as the program leaves it.
        Assert.Equal(0S, drv.GetLicenses())

        drv.SetScreen(True)
        Assert.True(drv.GetScreen())
        drv.SetTopMost(True)
        Assert.True(drv.GetTopMost())
        drv.ShowUserMenu()
        Dim menuOpen As Boolean
        ' Application.OpenForms is read on the UI thread that owns the forms.
        OnUI(Sub() menuOpen = Application.OpenForms.OfType(Of frmMain)().Any(Function(f) f.Visible))
        Assert.True(menuOpen)
        drv.SetScreen(False)
        Assert.False(drv.GetScreen())
    End Sub

    <Fact>
    Public Sub FailingOpGivesTheGenericFaultAndTheServiceGoesOn()
        Dim drv As iDriver = StartDriver()
        ' There are only 8 channels.
        Dim ex As FaultException = Assert.Throws(Of FaultException)(Sub() drv.GrabDirection(9, False))
        ' The client sees only the generic fault text, and the GetStatus call after it shows the
        ' same service still answers.
        Assert.Equal("Server error encountered.", ex.Message)
        Assert.True(drv.GetStatus())
    End Sub

    <Fact>
    Public Sub LedOpsAndCallbacks()
        Dim drv As iDriver = StartDriver()
        gVSettings.VChanSettings(2).MirrorY = True
        ' With MirrorY set on channel 2, the True query gives 1 and the False query gives 0.
        Assert.Equal(CByte(1), drv.GrabDirection(2, True))
        Assert.Equal(CByte(0), drv.GrabDirection(2, False))
        Assert.Equal(CByte(gVSettings.VChanSettings(3).LEDNum), drv.LEDNumbyVidChan(3))

        ' Ten names, Lamp1 to Lamp10, go in; index 1 holding Lamp2 shows they are stored
        ' zero-based in order.
        drv.LEDNamesChanged(Enumerable.Range(1, 10).Select(Function(i) "Lamp" & i).ToArray())
        Assert.Equal("Lamp2", gVSettings.LedNames(1))

        ' Each channel takes the power of its own LED, and the window sends the level out.
        Dim pwr(9) As Single
        For i As Integer = 0 To 9
            ' The powers are 5, 15, 25 up to 95.
            pwr(i) = 10 * i + 5
        Next
        drv.LEDPowerChanged(pwr)
        Dim userLed As Short = gVSettings.VChanSettings(gVSettings.UserVideoChan).LEDNum
        ' The expected power is indexed by LED number minus 2: if the user channel's LED is 4, it
        ' must be pwr(2) = 25.
        Assert.Equal(pwr(userLed - 2), gVSettings.VChanSettings(gVSettings.UserVideoChan).LEDPower)
        Assert.True(Recorder.WaitFor("LEDDimmer " & gVSettings.VChanSettings(gMIL.VideoChannel).LEDNum & " " & pwr(userLed - 2)))

        ' LED auto enable turns the user channel's LED on through the client.
        gVSettings.OverrideLED = True
        drv.PrepareForOCR(0, 0, 2)
        Assert.True(Recorder.WaitFor("TurnLEDON " & gVSettings.VChanSettings(gVSettings.UserVideoChan).LEDNum))
        gVSettings.OverrideLED = False
    End Sub

    <Fact>
    Public Sub FindFocusMovesTheLensThroughTheClient()
        Dim drv As iDriver = StartDriver()
        Dim cam As String = CameraDir()
        Dim frame As Byte(,) = Canvas(128)
        Fill(frame, 200, 150, 100, 100, 255)
        SaveBmp(Path.Combine(cam, "ch" & gMIL.VideoChannel & ".bmp"), frame)
        Dim pos As Integer = drv.FindFocus(10)
        Assert.InRange(pos, 0, 10)
        ' Seeing MoveLens 10 and then MoveLens with the returned position means the search and the
        ' final move both went out through the client.
        Assert.True(Recorder.WaitFor("MoveLens 10"))
        Assert.True(Recorder.WaitFor("MoveLens " & pos))
    End Sub

    <Fact>
    Public Sub ReadsOcrFromACameraFrame()
        Dim drv As iDriver = StartDriver(clsmyMIL.LicenseEnum.ID_OCR)
        Dim cam As String = CameraDir()
        Dim img As Byte(,) = Canvas(200)
        Write(img, "CA1B", 100, 60)
        ' The frame file is named for channel 2, the channel given to PrepareForOCR.
        SaveBmp(Path.Combine(cam, "ch2.bmp"), img)
        drv.PrepareForOCR(0, 0, 2)
        drv.SetOCRFont(FontFile(cam))
        ' FontFile writes the font as test.mfo in the given folder, and the driver reports that
        ' same path.
        Assert.Equal(Path.Combine(cam, "test.mfo"), drv.GetOCRFontFile())
        drv.SetOCRRegion(80, 40, 400, 120)
        Dim x1, y1, x2, y2 As Integer
        drv.GetOCRRegion(x1, y1, x2, y2)
        ' The region reads back exactly as it was set, as x1, y1, x2, y2.
        Assert.Equal({80, 40, 400, 120}, {x1, y1, x2, y2})
        Dim s As String = "", score As Double
        drv.ReadString(s, score)
        Assert.Equal("CA1B", s)
        Assert.InRange(score, 99.0, 100.0)
        Dim scores() As Double = Nothing
        drv.GetPerCharScore(scores)
        ' Four scores, one per character of "CA1B".
        Assert.Equal(4, scores.Length)
        Assert.InRange(drv.OCRFirstCharXPos(), 108.5F, 110.5F)
    End Sub

    <Fact>
    Public Sub FindShiftFindsTheModelInTheSearchRegion()
        Dim drv As iDriver = StartDriver(clsmyMIL.LicenseEnum.ModelFinder)
        Dim cam As String = CameraDir()
        Dim m As Byte(,) = Model(), img As Byte(,) = Canvas(60)
        ' The model is pasted at 300, 200, and the match below is reported about 20 pixels right
        ' of and below that point.
        Paste(img, m, 300, 200)
        SaveBmp(Path.Combine(cam, "ch3.bmp"), img)
        SaveBmp(Path.Combine(cam, "part.mmf"), m)
        drv.PrepareForModel(3)
        drv.LoadModel(Path.Combine(cam, "part.mmf"))
        drv.FindShiftSearchRegion(200, 100, 500, 400, 120, 120, 20)
        Dim x0, y0 As Double
        Assert.True(drv.FindShift(0, x0, y0, -1))
        Assert.InRange(x0, 319.0, 320.0)
        Assert.InRange(y0, 219.0, 220.0)
        Assert.InRange(drv.LastOPAScore(), 99.0, 100.0)
        ' Out of the allowed shift the first match is still reported, as the routine does.
        drv.FindShiftSearchRegion(200, 100, 500, 400, 0, 0, 20)
        Assert.True(drv.FindShift(0, x0, y0, -1))
    End Sub

    <Fact>
    Public Sub FindBlobsFindsTheLineRow()
        Dim drv As iDriver = StartDriver(clsmyMIL.LicenseEnum.IMAGE_ANALYSIS)
        Dim cam As String = CameraDir()
        Dim frame As String = Path.Combine(cam, "ch4.bmp")
        SaveBmp(frame, LineImage())
        drv.PrepareForED(4, 0)
        ' The region set through SetOCRRegion is also where FindBlobs looks.
        drv.SetOCRRegion(50, 150, 589, 349)
        Dim x, y As Double
        Assert.True(drv.FindBlobs(10, x, y))
        Assert.InRange(y, 239.5, 241.5)

        ' FindBlobs2: method 1 keeps the frame without the line, method 2 finds the line against it.
        SaveBmp(frame, Canvas(100))
        drv.PrepareForED(4, 0)
        Assert.True(drv.FindBlobs2(1, 10, x, y))
        SaveBmp(frame, LineImage())
        drv.PrepareForED(4, 0)
        ' y is reset to 0 so that the range check proves FindBlobs2 wrote it.
        y = 0
        Assert.True(drv.FindBlobs2(2, 10, x, y))
        Assert.InRange(y, 239.5, 241.5)
    End Sub

    <Fact>
    Public Sub ImageOps()
        Dim drv As iDriver = StartDriver(clsmyMIL.LicenseEnum.ID_OCR Or clsmyMIL.LicenseEnum.ModelFinder)
        Dim work As String = NewDir()
        Dim img As Byte(,) = Canvas(200)
        Fill(img, 0, 200, 640, 100, 20)
        Write(img, "AB1C", 100, 60)
        SaveBmp(Path.Combine(work, "marker.bmp"), img)
        drv.InitializeED(Path.Combine(work, "marker.bmp"))

        ' Edges: the dark band ends at row 300.
        Dim roi() As Integer = {100, 250, 200, 100}
        Dim score As Single
        Assert.Equal(300, drv.EdgeDetect2(True, roi, True, 50, score))
        Assert.InRange(score, 70.0F, 71.0F)
        ' Scanning back up, a negative percentage stops where the rows fall to dark.
        Assert.Equal(299, drv.EdgeDetect2(True, roi, False, -50, score))
        drv.SetOCRRegion(100, 250, 299, 349)
        Dim sc As Double
        ' EdgeDetect takes no rectangle and uses the OCR region, so it finds the same row 300.
        Assert.Equal(300, drv.EdgeDetect(sc))

        ' The OCR font's string size and constraints.
        drv.SetOCRFont(FontFile(work))
        ' The font holds exactly the characters 1, A, B and C, returned sorted.
        Assert.Equal("1ABC", drv.SortedCharList())
        Assert.Equal(4S, drv.MaxOCRStringSize())
        drv.SetOCRRegion(80, 40, 400, 120)
        drv.SetConstraint(0, "B")
        Dim s As String = "", n As String = "1"
        drv.ReadStrings(s, sc, n)
        ' With position 0 constrained to "B", the "A" written there is read as "B".
        Assert.Equal("BB1C", s)
        drv.SetOCRStringSize(3)
        Assert.Equal(3S, drv.OCRStringSize())
        s = ""
        drv.ReadString(s, sc)
        ' A string size of 3 against the four characters in the image gives an empty read.
        Assert.Equal("", s)

        drv.SaveScreen(Path.Combine(work, "screen.bmp"))
        Assert.True(File.Exists(Path.Combine(work, "screen.bmp")))
        drv.CopyImage(1)
        drv.SaveScreen(Path.Combine(work, "live.bmp"))
        ' After CopyImage(1), the live screen matches the saved screen at pixel 5, 5.
        Assert.Equal(GreyAt(Path.Combine(work, "screen.bmp"), 5, 5), GreyAt(Path.Combine(work, "live.bmp"), 5, 5))

        Assert.Equal(0S, drv.TotalModels())
        SaveBmp(Path.Combine(work, "part.mmf"), Model())
        drv.LoadModel(Path.Combine(work, "part.mmf"))
        ' Loading one model file takes the count from 0 to 1.
        Assert.Equal(1S, drv.TotalModels())
        Assert.True(drv.ReadModel())
    End Sub

    <Fact>
    Public Sub ViewOps()
        Dim drv As iDriver = StartDriver()
        drv.SetCallback()
        Assert.Equal("VDM10NET", drv.ID())
        Dim descr As String = ""
        Assert.Equal(1S, drv.CheckHealth(descr, 0))
        Assert.Equal("OK", descr)
        Dim devs() As String = Nothing
        drv.DetectAllNew(devs)
        ' The device list is one position ahead of the channel settings, so devs(8) holds channel
        ' 7's name.
        Assert.Equal(gVSettings.VChanSettings(7).ChanName, devs(8))

        drv.ShowUserWindow(1, 0, 2)
        ' ShowUserWindow makes channel 2 both the user channel and the current one, and sets its
        ' mirroring to X only.
        Assert.Equal({2S, 2S}, {gVSettings.UserVideoChan, gMIL.VideoChannel})
        Assert.True(gVSettings.VChanSettings(2).MirrorX And Not gVSettings.VChanSettings(2).MirrorY)
        drv.ShowOCR(3)
        Assert.Equal(3S, gMIL.VideoChannel)
        drv.RestoreOriginalView()
        ' RestoreOriginalView returns from the OCR channel 3 to the user channel 2.
        Assert.Equal(2S, gMIL.VideoChannel)
        drv.PrepareForModel(4)
        Assert.Equal(1S, drv.Recover(descr))
        ' Recover reports 1 and brings the view back to channel 2 after PrepareForModel(4).
        Assert.Equal(2S, gMIL.VideoChannel)
        drv.ShowAlign()
        drv.ScreenSetFocus()
        drv.SetupOpenClose(False)
        drv.ShowDiagnostics()
        ' The controls belong to the UI thread, so they are read there.
        OnUI(Sub()
                 Assert.True(gVideoCTRL.VideoScreen)
                 Assert.True(gVideoCTRL.chkShowRegion.Checked And gVideoCTRL.chkShowTarg.Checked)
                 Assert.True(Application.OpenForms.OfType(Of frmMain)().Any())
             End Sub)
        drv.SetupOpenClose(False)
        ' After the second SetupOpenClose(False), no frmMain is left open.
        OnUI(Sub() Assert.False(Application.OpenForms.OfType(Of frmMain)().Any()))
    End Sub

End Class

' Terminate ends the program's UI thread, and Mono's WinForms context serves that thread alone:
' the class that terminates runs last.
Public Class TerminateLast
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal testCollections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        ' The key is a Boolean and False sorts before True, so only the TerminateTests collection
        ' moves to the end, and OrderBy's stable sort keeps the others in their order.
        Return testCollections.OrderBy(Function(c) c.DisplayName.EndsWith(NameOf(TerminateTests)))
    End Function
End Class

''' <summary>
''' In its own class, this test falls into a separate collection, which the orderer puts last.
''' </summary>
Public Class TerminateTests

    <Fact>
    Public Sub TerminateSavesTheSettingsAndEndsTheProgram()
        Dim drv As iDriver = StartDriver()
        drv.SetScreen(True)
        ' The settings file is reset to the shipped copy just before Terminate, so what is read
        ' afterwards is what Terminate saved over it.
        File.Copy(Path.Combine(AppContext.BaseDirectory, "ISIVideo.xml"), Path.Combine(AppDataPath, "ISIVideo.xml"), True)
        drv.Terminate()
        Assert.Contains("AlwaysOnTop", File.ReadAllText(Path.Combine(AppDataPath, "ISIVideo.xml")))
        ' Terminate releases the MIL application, leaving its handle at M_NULL.
        Assert.Equal(MIL.M_NULL, gMIL.App)
        Dim until As Date = Date.Now.AddSeconds(10)
        ' The thread is polled every 100 ms for up to 10 seconds, and the check below fails if it
        ' is still alive.
        While UIRunning AndAlso Date.Now < until
            Thread.Sleep(100)
        End While
        Assert.False(UIRunning)
    End Sub

End Class
