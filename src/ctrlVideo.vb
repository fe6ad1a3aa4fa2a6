' Hosts the live video display and its toolbar, and turns mouse drags on the picture into a region
' of interest, a target point, crosshair sizes or a display pan. Every call into it converts panel
' pixels to image pixels through DispXZoom, DispYZoom and PanOffs, so those fields have to match
' what was last sent to MdispZoom and MdispPan. Imaging-library events (results, cross positions,
' channel and grab changes) may arrive on other threads and are passed to the UI thread through
' Invoke before any control is touched. After each change, AnnotateDisplay redraws the overlays
' from the settings object, the ROI and the last cross position.
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Forms.Form
Imports System.Windows.Forms.ToolBar
Imports System.Windows.Forms.ToolTip
Imports Matrox.MatroxImagingLibrary
Imports Matrox.MatroxImagingLibrary.MIL
Imports System.Drawing.Point


Public Class ctrlVideo

    Private Const ErrModID As String = "ctrlVideo"


    ''' <summary>
    ''' Channel menu items in channel order: an item's index in this array is the channel number for
    ''' mnChannel_Click, PostVideoChannelSelect and MILChangedHandler, so the order set in New must
    ''' not change.
    ''' </summary>
    Private mnChannels As ToolStripMenuItem()

    ''' <summary>
    ''' Start and end of the current drag in image pixels; for a pan the start is kept in panel
    ''' pixels, offset by PanOffs.
    ''' </summary>
    Private TrackSPoint As Point
    Private TrackEPoint As Point
    ''' <summary>
    ''' Filled from the display in New and set as the first drawing colour each time AnnotateDisplay
    ''' runs.
    ''' </summary>
    Private OvKeyCol As Long
    Private DispSizeX As Double
    Private DispSizeY As Double
    ''' <summary>
    ''' Set on mouse-down, read by every MouseMove and reset to off on mouse-up; while it is off,
    ''' moves are ignored.
    ''' </summary>
    Private MouseTrackinProgress As eTrackWhat

    ''' <summary>
    ''' Apart from off, members follow the order of cmbTrack's items, since MouseDown maps
    ''' SelectedIndex + 1 onto this enum.
    ''' </summary>
    Enum eTrackWhat As Byte
        off = 0
        roi
        disppan
        target
        targSize1
        targSize2
    End Enum
    ''' <summary>
    ''' When non-zero, MouseMove holds the drag's Y at its start value; when it is 1, a right-button
    ''' press also leaves the start Y as it was.
    ''' </summary>
    Private RestrictMovement As Short

    ''' <summary>
    ''' Last position passed to ShowCrossAtPos; a negative X or Y turns the marker into a full-width
    ''' or full-height line.
    ''' </summary>
    Private CrossPosX As Double
    Private CrossPosY As Double
    Private CrossColKey As Integer

    Public AllowClose As Boolean = False
    ''' <summary>
    ''' Pan offset in panel pixels, added back by the mouse handlers whenever they convert between
    ''' panel and image coordinates.
    ''' </summary>
    Public PanOffs As Point
    Public DispXZoom As Double = 1
    Public DispYZoom As Double = 1

    ''' <summary>
    ''' These delegate types and instances let the event handlers below re-invoke themselves on the
    ''' UI thread through Control.Invoke.
    ''' </summary>
    Delegate Sub dapplySettingstoformVideo(ByRef nocontrols As Boolean)
    Private delApplySettings As New dapplySettingstoformVideo(AddressOf ApplySettingsToFormVideo)
    Delegate Sub delAddNotice(ByVal nts As String)
    Private instDelAddNotice As New delAddNotice(AddressOf AddNotice)

    Delegate Sub DelShowCrossAtPos(ByVal PosXPXL As Integer, ByVal PosYPXL As Integer, ByVal DoShow As Boolean, ByVal Colkey As Integer)
    Private iDelShowCross As New DelShowCrossAtPos(AddressOf ShowCrossAtPos)

    Delegate Sub delmilchanged(chNum As Short, grabbing As Boolean)
    Private delMilChangedHandler As New delmilchanged(AddressOf MILChangedHandler)


    ''' <summary>
    ''' Brings the toolbar up to date with the settings each time the parent form is activated; it
    ''' does nothing until the settings object exists.
    ''' </summary>
    Public Sub ParentFormActivate()
        Try
            If gVSettings Is Nothing Then Exit Sub
            tbPushPin.Checked = (TopMost <> 0)
            ' The LED controls work only when a tester or a callback object is present, because
            ' RefreshLEDLevel and txtLED_TextChanged send the value through one of them.
            txtLED.Enabled = Not ptrTester Is Nothing Or Not gCallback Is Nothing
            tbLEDless.Enabled = txtLED.Enabled
            tbLEDMore.Enabled = txtLED.Enabled

            For itm As Short = 0 To tbChannel.DropDownItems.Count - 1
                tbChannel.DropDownItems(itm).Text = gVSettings.VChanSettings(itm).ChanName
            Next

            Exit Sub
        Catch ex As Exception
            ExceptionHandler("Activate", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the parent form's size and position in the settings while it is not minimized; the
    ''' check on Tag skips saving while ApplySettingsToFormVideo restores the window, so the partly
    ''' restored bounds are not written back.
    ''' </summary>
    Public Sub ParentForm_Move(sender As System.Object, e As System.EventArgs)

        If (Not ParentForm Is Nothing) AndAlso (Not ParentForm.WindowState = System.Windows.Forms.FormWindowState.Minimized) And Me.Tag Is Nothing Then
            gVSettings.WindowHeight = ParentForm.Height
            gVSettings.WindowWidth = ParentForm.Width
            gVSettings.WindowHPos = ParentForm.Left
            gVSettings.WindowVPos = ParentForm.Top
        End If
    End Sub

    ''' <summary>
    ''' Unless AllowClose is set, closing only hides the form and cancels the close, so the control
    ''' and its display stay alive; the grab state is saved either way.
    ''' </summary>
    Public Sub ParentFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs)
        Try
            gVSettings.AlwaysAcquire = tbGrab.Checked
            If AllowClose = False Then
                VideoScreen = False
                e.Cancel = True

            Else
                e.Cancel = False
            End If
        Catch ex As Exception
            ExceptionHandler("QueryUnload", ex, ErrModID)
        End Try

    End Sub
    ''' <summary>
    ''' Undoes the three AddHandler calls made in Load and clears the display buffer ID, so later
    ''' events from gMIL do not reach a disposed control.
    ''' </summary>
    Private Sub ctrlVideo_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Try
            RemoveHandler gMIL.ImgProcResult, AddressOf AddNotice
            RemoveHandler gMIL.ImgProcAtSimple, AddressOf ShowCrossAtPos
            RemoveHandler gMIL.MilChanged, AddressOf MILChangedHandler

            gMIL.DispIB = M_NULL
        Catch ex As Exception
            ExceptionHandler("Disposed", ex, ErrModID)
        End Try


    End Sub
    ''' <summary>
    ''' Reads the display's buffer ID into gMIL.DispIB, which the drawing calls draw into, and then
    ''' subscribes to the imaging events that Disposed unsubscribes from.
    ''' </summary>
    Private Sub ctrlVideo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Try

            chkShowTarg.Checked = gVSettings.ShowCenter

            MdispInquire(gMIL.Disp, 1106L, gMIL.DispIB)
            AddHandler gMIL.ImgProcResult, AddressOf AddNotice
            AddHandler gMIL.ImgProcAtSimple, AddressOf ShowCrossAtPos
            AddHandler gMIL.MilChanged, AddressOf MILChangedHandler

        Catch ex As Exception
            ExceptionHandler("Load", ex, ErrModID)
        End Try


    End Sub
    ''' <summary>
    ''' Updates the channel caption, moves the single check mark to the chosen menu item and shows
    ''' that channel's LED level; CurSelection must be a valid index into mnChannels.
    ''' </summary>
    Private Sub PostVideoChannelSelect(CurSelection As Short)
        Try
            tbChannel.Text = "Channel: " & gVSettings.VChanSettings(CurSelection).ChanName

            For Each it As ToolStripMenuItem In mnChannels
                it.Checked = False
            Next

            mnChannels(CurSelection).Checked = True
            RefreshLEDLevel()
        Catch ex As Exception
            ExceptionHandler("SelectVideoChannel", ex, ErrModID)
        End Try

    End Sub
    ''' <summary>
    ''' Restores the whole form from gVSettings, re-invoking itself on the UI thread when called
    ''' from another thread.
    ''' </summary>
    Public Sub ApplySettingsToFormVideo(Optional ByRef NoControls As Boolean = True)

        Try
            If Me.InvokeRequired Then
                Dim args(0) As Object
                args(0) = NoControls
                Me.Invoke(delApplySettings, args)
            Else

                For itm As Integer = 0 To tbChannel.DropDownItems.Count - 1
                    tbChannel.DropDownItems(itm).Text = gVSettings.VChanSettings(itm).ChanName
                Next

                RefreshLEDLevel()


                ' Window bounds are applied only in the normal state; Tag marks the restore so
                ' ParentForm_Move does not save the partial values, and the resize handler is then
                ' called directly to work out the zoom for the new panel size.
                If (ParentForm.WindowState <> System.Windows.Forms.FormWindowState.Minimized) And (Me.ParentForm.WindowState <> System.Windows.Forms.FormWindowState.Maximized) Then
                    Tag = "applyingsettings"
                    pnlMain.SuspendLayout()

                    ParentForm.Left = gVSettings.WindowHPos
                    ParentForm.Top = gVSettings.WindowVPos
                    ParentForm.Height = gVSettings.WindowHeight
                    ParentForm.Width = gVSettings.WindowWidth

                    pnlMain.ResumeLayout()
                    Tag = Nothing
                    pnlMain_Resize(pnlMain, New System.EventArgs())
                End If

                gMIL.VideoChannel = gVSettings.UserVideoChan
                PostVideoChannelSelect(gVSettings.UserVideoChan)
                ' Setting Checked fires tbGrab_CheckedChanged, which starts grabbing if it is not
                ' already running.
                If gVSettings.AlwaysAcquire = True Then
                    tbGrab.Checked = gVSettings.AlwaysAcquire
                End If

                ' Clearing the pin and then running its click handler always ends with the pin
                ' checked, so an "always on top" setting is applied to the form here.
                If gVSettings.AlwaysOnTop <> 0 Then
                    tbPushPin.Checked = False
                    tbPushPin_Click(tbPushPin, New System.EventArgs())
                End If

                If gVSettings.ShowCenter = True Then chkShowTarg.Checked = True
            End If
        Catch ex As Exception
            ExceptionHandler("Apply Settings To Form Video", ex, ErrModID)
        End Try

    End Sub


    ''' <summary>
    ''' Shows the LED value for the current channel: read from the tester by LED number, or the
    ''' stored LEDPower when only a callback exists; with neither, the text is left unchanged.
    ''' </summary>
    Public Sub RefreshLEDLevel()
        If Not ptrTester Is Nothing Then
            Dim lNum As Short = gVSettings.VChanSettings(gVSettings.UserVideoChan).LEDNum
            txtLED.Text = CStr(ptrTester.LEDIntensity(lNum))

        ElseIf Not gCallback Is Nothing Then
            txtLED.Text = CStr(gVSettings.VChanSettings(gVSettings.UserVideoChan).LEDPower)
        End If
    End Sub


    ''' <summary>
    ''' Switches on the current channel's LED through the tester or the callback, but only when
    ''' OverrideLED is set.
    ''' </summary>
    Public Sub PowerOnNeededLED()
        Try
            If gVSettings.OverrideLED = False Then Exit Sub
            If Not ptrTester Is Nothing Then
                Dim LedNumToUse As Short = gVSettings.VChanSettings(gVSettings.UserVideoChan).LEDNum
                ptrTester.powerLEDs(LedNumToUse, ptrTester.LED2)
            ElseIf Not gCallback Is Nothing Then
                Dim LedNumToUse As Short = gVSettings.VChanSettings(gVSettings.UserVideoChan).LEDNum
                gCallback.TurnLEDON(CByte(LedNumToUse))
            End If
        Catch ex As Exception
            ExceptionHandler("UpdateLEDsON", ex, ErrModID)
        End Try
    End Sub
    ''' <summary>
    ''' Steps the LED value by one and clamps it to 0..100; writing the text fires
    ''' txtLED_TextChanged, which sends the value to the hardware. Text that is not a number makes
    ''' CInt throw, and the handler reports it.
    ''' </summary>
    Private Sub tbLED_Click(sender As System.Object, e As System.EventArgs) Handles tbLEDMore.Click, tbLEDless.Click
        Try
            Dim CurLED As Integer = CInt(txtLED.Text)
            If sender Is tbLEDless Then
                CurLED -= 1
            ElseIf sender Is tbLEDMore Then
                CurLED += 1
            End If

            If CurLED > 100 Then CurLED = 100
            If CurLED < 0 Then CurLED = 0
            txtLED.Text = CStr(CurLED)
        Catch ex As Exception
            ExceptionHandler("LEDLess", ex, ErrModID)
        End Try

    End Sub
    ''' <summary>
    ''' The sender's position in mnChannels is the new channel number; the menu's check marks are
    ''' updated later by PostVideoChannelSelect, from MILChangedHandler or ApplySettingsToFormVideo.
    ''' </summary>
    Private Sub mnChannel_Click(sender As System.Object, e As System.EventArgs) Handles mnCh0.Click, mnCH1.Click, mnCH2.Click, mnCH3.Click, mnCH4.Click, mnCH5.Click, mnCH6.Click, mnCH7.Click
        Dim NewVidChan As Integer = Array.IndexOf(mnChannels, sender)
        Try
            gVSettings.UserVideoChan = CShort(NewVidChan)
            gMIL.VideoChannel = CShort(NewVidChan)
            PowerOnNeededLED()
        Catch ex As Exception
            ExceptionHandler("VideoChannelSelect", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' While grabbing, the live buffer is saved; otherwise the still buffer is saved.
    ''' </summary>
    Private Sub tbSaveImage_Click(sender As System.Object, e As System.EventArgs) Handles tbSaveImage.Click
        If gMIL.Grabbing Then
            gMIL.SaveImage("", gMIL.ImgBufLive)
        Else
            gMIL.SaveImage("", gMIL.ImgBufStill)
        End If
    End Sub

    ''' <summary>
    ''' Zoom changes by whole steps between 1 and 16 on each axis; a fractional zoom set by
    ''' pnlMain_Resize keeps its fraction, so 0.5 zooms in to 1.5, and 1.5 zooms out to 0.5.
    ''' </summary>
    Private Sub cmdZoomIn_Click(sender As System.Object, e As System.EventArgs) Handles cmdZoomIn.Click, cmdZoomOut.Click
        Try
            If sender Is cmdZoomIn Then
                If DispYZoom < 16 Then DispYZoom += 1
                If DispXZoom < 16 Then DispXZoom += 1

            ElseIf sender Is cmdZoomOut Then
                If DispYZoom > 1 Then DispYZoom -= 1
                If DispXZoom > 1 Then DispXZoom -= 1
            End If
            MdispZoom(gMIL.Disp, DispXZoom, DispYZoom)
        Catch ex As Exception
            ExceptionHandler("ZoomClick", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Resets pan and zoom on the display and also resets the matching fields, which the mouse
    ''' handlers use to map panel pixels to image pixels.
    ''' </summary>
    Private Sub cmdPanCenter_Click(sender As System.Object, e As System.EventArgs) Handles cmdPanCenter.Click
        Try
            MdispPan(gMIL.Disp, 0.0, 0.0)
            MdispZoom(gMIL.Disp, 1.0, 1.0)
            DispXZoom = 1
            DispYZoom = 1
            PanOffs.X = 0
            PanOffs.Y = 0
        Catch ex As Exception
            ExceptionHandler("cmdCenter_Click", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Posts a line at the top of the status list, re-invoking itself on the UI thread when needed.
    ''' </summary>
    Public Sub AddNotice(nts As String)
        If Me.InvokeRequired Then
            Dim args(0) As Object
            args(0) = nts
            Me.Invoke(instDelAddNotice, args)
            Exit Sub
        End If


        lstStatus.SuspendLayout()
        ' Trims the list to 25 entries before inserting, so it holds at most 26; with 30 entries,
        ' five are removed from the end and one is added at the top.
        While lstStatus.Items.Count > 25
            lstStatus.Items.RemoveAt(25)
        End While
        lstStatus.Items.Insert(0, nts)
        lstStatus.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Starts a drag: the left button starts the mode chosen in cmbTrack, and the right button
    ''' always pans.
    ''' </summary>
    Private Sub pnlMain_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlMain.MouseDown

        Try
            Select Case e.Button
                Case System.Windows.Forms.MouseButtons.Left
                    Cursor = System.Windows.Forms.Cursors.SizeNWSE
                    ' SelectedIndex + 1 skips eTrackWhat.off, so combo index 0 gives roi and index
                    ' 2 gives target.
                    MouseTrackinProgress = CType(cmbTrack.SelectedIndex + 1, eTrackWhat)
                    Select Case MouseTrackinProgress
                        Case eTrackWhat.roi
                            chkShowRegion.Checked = True
                        Case eTrackWhat.target
                            chkShowTarg.Checked = True
                    End Select
                    ' Panel to image pixels: at zoom 0.5 with PanOffs.X = 10, a click at X = 200
                    ' becomes 200 / 0.5 - 10 = 390.
                    TrackSPoint.X = CInt(e.X / DispXZoom - PanOffs.X)
                    TrackSPoint.Y = CInt(e.Y / DispYZoom - PanOffs.Y)
                    ' A pan keeps its start in screen pixels, as a right drag does.
                    If MouseTrackinProgress = eTrackWhat.disppan Then TrackSPoint = New Point(e.X - PanOffs.X, e.Y - PanOffs.Y)
                    AnnotateDisplay()

                Case System.Windows.Forms.MouseButtons.Right
                    Cursor = System.Windows.Forms.Cursors.Hand
                    MouseTrackinProgress = eTrackWhat.disppan
                    TrackSPoint.X = e.X - PanOffs.X
                    If RestrictMovement <> 1 Then TrackSPoint.Y = e.Y - PanOffs.Y
            End Select
            ' This placeholder row at index 0 is overwritten by MouseMove with the live
            ' coordinates and removed by MouseUp, so it is added only when a drag is tracked.
            If MouseTrackinProgress <> eTrackWhat.off Then lstStatus.Items.Insert(0, "X= Y=")

        Catch ex As Exception
            ExceptionHandler("Panel1_MouseDown", ex, ErrModID)
        End Try

    End Sub
    ''' <summary>
    ''' Updates the live coordinate row and applies the drag's effect for the active mode on each
    ''' move.
    ''' </summary>
    Private Sub pnlMain_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlMain.MouseMove
        If MouseTrackinProgress = eTrackWhat.off Then Exit Sub

        Try

            Dim holderpt As New Point(e.X, e.Y)
            Dim dx As Double
            Dim dy As Double
            If RestrictMovement <> 0 Then holderpt.Y = TrackSPoint.Y
            ' The end point uses the same panel-to-image mapping as MouseDown and is then clamped
            ' to 0..639 by 0..479.
            TrackEPoint.X = CInt(holderpt.X / DispXZoom - PanOffs.X)
            TrackEPoint.Y = CInt(holderpt.Y / DispYZoom - PanOffs.Y)

            If TrackEPoint.X < 0 Then TrackEPoint.X = 0
            If TrackEPoint.Y < 0 Then TrackEPoint.Y = 0
            If TrackEPoint.X > 639 Then TrackEPoint.X = 639
            If TrackEPoint.Y > 479 Then TrackEPoint.Y = 479
            dx = TrackEPoint.X - TrackSPoint.X
            dy = TrackEPoint.Y - TrackSPoint.Y
            lstStatus.Items.Item(0) = "X=" & CStr(TrackEPoint.X) & " Y=" & CStr(TrackEPoint.Y)

            Select Case MouseTrackinProgress
                Case eTrackWhat.targSize1
                    ' A crosshair size is the straight-line distance of the drag: dx = 30 and dy =
                    ' 40 give 50.
                    gVSettings.CrosshairSize = CShort(Math.Sqrt(dx ^ 2 + dy ^ 2))
                    AnnotateDisplay()
                Case eTrackWhat.targSize2
                    gVSettings.CrossHairSize2 = CShort(Math.Sqrt(dx ^ 2 + dy ^ 2))
                    AnnotateDisplay()
                Case eTrackWhat.target
                    ' The target uses the unclamped mouse position rather than the clamped
                    ' TrackEPoint.
                    gVSettings.TargetX = CInt(holderpt.X / DispXZoom - PanOffs.X)
                    gVSettings.Targety = CInt(holderpt.Y / DispYZoom - PanOffs.Y)
                    AnnotateDisplay()
                Case eTrackWhat.roi
                    Try
                        ' Min and Max order the corners, so a drag from (300,200) back to (100,50)
                        ' still gives X=100, Y=50, X2=300, Y2=200.
                        gMIL.CurROI.X = Math.Min(TrackSPoint.X, TrackEPoint.X)
                        gMIL.CurROI.Y = Math.Min(TrackSPoint.Y, TrackEPoint.Y)
                        gMIL.CurROI.X2 = Math.Max(TrackSPoint.X, TrackEPoint.X)
                        gMIL.CurROI.Y2 = Math.Max(TrackSPoint.Y, TrackEPoint.Y)
                    Catch ex As Exception
                        ExceptionHandler("cmdSetRegion_Click", ex, ErrModID)
                    End Try
                    AnnotateDisplay()

                Case eTrackWhat.disppan
                    ' The pan is the negative of the mouse movement in panel pixels, measured from
                    ' a start that already includes PanOffs: with PanOffs at 0, dragging from
                    ' X=100 to X=130 pans to -30.
                    MdispPan(gMIL.Disp, -(holderpt.X - TrackSPoint.X), -(holderpt.Y - TrackSPoint.Y))
                    AnnotateDisplay()
            End Select
        Catch ex As Exception
            ExceptionHandler("MouseMove", ex, ErrModID)
        End Try

    End Sub
    ''' <summary>
    ''' Ends a drag: the coordinate row is removed, a summary notice is posted and the mode returns
    ''' to off.
    ''' </summary>
    Private Sub pnlMain_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlMain.MouseUp
        Dim holderpt As New Point(e.X, e.Y)
        Try
            ' The release point is clamped to the control's own width and height before it is used
            ' for the pan offset.
            If holderpt.X < 0 Then holderpt.X = 0
            If holderpt.Y < 0 Then holderpt.Y = 0
            If holderpt.X > Width Then holderpt.X = Width
            If holderpt.Y > Height Then holderpt.Y = Height


            Cursor = System.Windows.Forms.Cursors.Default

            If MouseTrackinProgress <> eTrackWhat.off Then lstStatus.Items.RemoveAt(0)

            Select Case MouseTrackinProgress
                Case eTrackWhat.targSize1
                    AddNotice("Target 1 size = " & CStr(gVSettings.CrosshairSize))
                Case eTrackWhat.targSize2
                    AddNotice("Target 2 size = " & CStr(gVSettings.CrossHairSize2))
                Case eTrackWhat.target
                    AddNotice("Target @: " & CStr(TrackEPoint.X) & ", " & CStr(TrackEPoint.Y))
                    AnnotateDisplay()

                Case eTrackWhat.roi
                    AddNotice("ROI Set to " & CStr(gMIL.CurROI.X) & ", " & CStr(gMIL.CurROI.Y) & ", " & CStr(gMIL.CurROI.X2) & ", " & CStr(gMIL.CurROI.Y2))
                    AnnotateDisplay()

                Case eTrackWhat.disppan
                    ' The stored offset is the release point minus the pan start, which is what
                    ' MouseDown and MouseMove add back on the next drag.
                    PanOffs.X = holderpt.X - TrackSPoint.X
                    PanOffs.Y = holderpt.Y - TrackSPoint.Y
                    AddNotice("Pan: " & CStr(PanOffs.X) & ", " & CStr(PanOffs.Y))


            End Select
            MouseTrackinProgress = eTrackWhat.off
        Catch ex As Exception
            ExceptionHandler("MouseUp", ex, ErrModID)
        End Try
    End Sub
    ''' <summary>
    ''' Redraws every overlay in turn (ROI rectangle, target crosshairs, result marker), each gated
    ''' by its checkbox or setting, and sets the colour before each shape.
    ''' </summary>
    Public Sub AnnotateDisplay()
        Dim CrosshairPixels As Integer = 240
        Try


            Dim Gr As MIL_ID = gMIL.Gra
            Dim Disp As MIL_ID = gMIL.Disp
            MgraControl(Gr, 12L, 16777305)
            MgraColor(Gr, OvKeyCol)


            MdispControl(Disp, 10006L, M_DEFAULT)

            If chkShowRegion.Checked Then
                Dim P1 As Point = gMIL.CurROI.P1
                Dim P2 As Point = gMIL.CurROI.P2
                Dim ColorGreen As Integer = 1073807104
                MgraColor(Gr, ColorGreen)
                MgraRect(Gr, gMIL.DispIB, P1.X, P1.Y, P2.X, P2.Y)
            End If

            If gVSettings.ShowCenter = True Then
                MgraColor(Gr, 1073742079)
                Dim MTarg As Point
                Dim sze As Double
                Dim StartX(1) As Double
                Dim EndX(1) As Double
                Dim StartY(1) As Double
                Dim EndY(1) As Double

                MTarg = New Point(gVSettings.TargetX, gVSettings.Targety)
                ' CrosshairSize is scaled against 240 pixels and halved into a radius: a size of
                ' 50 gives 0.5 * 50 * 240 / 100 = 60.
                sze = 0.5 * gVSettings.CrosshairSize * CrosshairPixels / 100
                ' The four arrays are scratch buffers that DrawTarget fills; their position in the
                ' call, not their names, decides which one holds which coordinate.
                DrawTarget(MTarg, sze, StartX, EndY, EndX, StartY)
                sze = 0.5 * gVSettings.CrossHairSize2 * CrosshairPixels / 100
                ' The second crosshair, with the same centre, is drawn only when its size is
                ' positive.
                If gVSettings.CrossHairSize2 > 0 Then
                    DrawTarget(MTarg, sze, StartX, EndY, EndX, StartY)
                End If
            End If

            If chkShowResPos.Checked = True Then
                MgraColor(Gr, CrossColKey)
                Dim tmpPoint As Point
                ' With both coordinates non-negative, two diagonals form an X with 10-pixel arms:
                ' at (100,50) they run from (90,40) to (110,60) and from (90,60) to (110,40).
                If CrossPosX >= 0 And CrossPosY >= 0 Then
                    tmpPoint = New Point(CInt(CrossPosX), CInt(CrossPosY))
                    Dim ArmSize As Double = 10
                    Dim a(1) As Double
                    Dim b(1) As Double
                    Dim c(1) As Double
                    Dim d(1) As Double
                    a(0) = tmpPoint.X - ArmSize
                    b(0) = tmpPoint.X + ArmSize
                    c(0) = tmpPoint.Y - ArmSize
                    d(0) = tmpPoint.Y + ArmSize
                    a(1) = tmpPoint.X - ArmSize
                    b(1) = tmpPoint.X + ArmSize
                    c(1) = tmpPoint.Y + ArmSize
                    d(1) = tmpPoint.Y - ArmSize
                    MgraLines(Gr, gMIL.DispIB, 2, a, c, b, d, M_DEFAULT)
                ElseIf CrossPosX < 0 Then
                    MgraLine(Gr, gMIL.DispIB, 0, CrossPosY, 639, CrossPosY)
                ElseIf CrossPosY < 0 Then
                    MgraLine(Gr, gMIL.DispIB, CrossPosX, 0, CrossPosX, 479)
                End If

            End If
        Catch ex As Exception
            ExceptionHandler("RefreshAnnotations", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Stores a marker position and colour from an imaging event and redraws, re-invoking itself on
    ''' the UI thread when needed.
    ''' </summary>
    Public Sub ShowCrossAtPos(PosXPXL As Integer, PosYPXL As Integer, Optional DoShow As Boolean = True, Optional Colkey As Integer = 1089522342)
        If Me.InvokeRequired Then
            Dim args(3) As Object
            args(0) = PosXPXL
            args(1) = PosYPXL
            args(2) = DoShow
            args(3) = Colkey
            Me.Invoke(iDelShowCross, args)
            Exit Sub
        End If

        ' CheckedChanged redraws only when the value actually changes, so the explicit
        ' AnnotateDisplay below makes sure a new position is drawn even when the box was already
        ' checked.
        chkShowResPos.Checked = DoShow
        CrossPosX = PosXPXL
        CrossPosY = PosYPXL
        CrossColKey = Colkey
        AnnotateDisplay()

    End Sub
    ''' <summary>
    ''' Passes key releases to ProcessAccelerator together with the parent form.
    ''' </summary>
    Private Sub ctrlVideo_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ProcessAccelerator(ParentForm, eventArgs)
    End Sub
    ''' <summary>
    ''' Grab is called only when the library's state differs from the button, so setting Checked
    ''' from MILChangedHandler just updates the icon and does not start or stop grabbing again.
    ''' </summary>
    Private Sub tbGrab_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles tbGrab.CheckedChanged
        Try
            toolBar1.SuspendLayout()
            If Not gMIL.Grabbing = tbGrab.Checked Then gMIL.Grab(tbGrab.Checked)
            If tbGrab.Checked Then
                tbGrab.Image = My.Resources.camON
            Else
                tbGrab.Image = My.Resources.CamOFF
            End If
            toolBar1.ResumeLayout()
        Catch ex As Exception
            ExceptionHandler("PushPin", ex, ErrModID)
        End Try
    End Sub
    ''' <summary>
    ''' Flips the pin and stores it through the TopMost property, which saves it in the settings,
    ''' and also applies it straight to the parent form.
    ''' </summary>
    Private Sub tbPushPin_Click(sender As System.Object, e As System.EventArgs) Handles tbPushPin.Click
        Try
            tbPushPin.Checked = Not tbPushPin.Checked
            TopMost = CShort(IIf(tbPushPin.Checked, 1, 0))
            ParentForm.TopMost = tbPushPin.Checked
        Catch ex As Exception
            ExceptionHandler("PushPin", ex, ErrModID)
        End Try
    End Sub
    ''' <summary>
    ''' Up and Down step the LED text by 1, PageUp and PageDown by 10; other keys are left
    ''' unhandled. Text that does not parse counts as 0, so "abc" plus Up gives "1".
    ''' </summary>
    Private Sub txtLED_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles txtLED.KeyUp
        Dim NewVal As Single
        Dim tmpNum As Single
        Single.TryParse(txtLED.Text, tmpNum)
        e.Handled = True

        Select Case e.KeyCode
            Case Keys.Up
                NewVal = 1
            Case Keys.Down
                NewVal = -1
            Case Keys.PageDown
                NewVal = -10
            Case Keys.PageUp
                NewVal = 10
            Case Else
                e.Handled = False
        End Select
        If e.Handled Then

            tmpNum = tmpNum + NewVal
            ' The text itself is not clamped: 100 plus PageUp shows "110", while TextChanged sends
            ' 100 to the hardware.
            txtLED.Text = CStr(tmpNum)
        End If


    End Sub
    ''' <summary>
    ''' Val reads the leading number of the text, which is clamped to 0..100 and sent for the LED of
    ''' gMIL.VideoChannel; the callback path also stores it as LEDPower, the value RefreshLEDLevel
    ''' shows later.
    ''' </summary>
    Private Sub txtLED_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtLED.TextChanged
        Try
            Dim tmpNum As Single = CSng(Val(txtLED.Text))
            If tmpNum > 100 Then tmpNum = 100
            If (tmpNum < 0) Then tmpNum = 0

            If Not ptrTester Is Nothing Then
                ptrTester.LEDIntensity(gVSettings.VChanSettings(gMIL.VideoChannel).LEDNum) = tmpNum
            ElseIf Not gCallback Is Nothing Then
                gCallback.LEDDimmer(CByte(gVSettings.VChanSettings(gMIL.VideoChannel).LEDNum), tmpNum)
                gVSettings.VChanSettings(gMIL.VideoChannel).LEDPower = tmpNum
            End If

        Catch ex As Exception
            ExceptionHandler("txtLED", ex, ErrModID)
        End Try


    End Sub

    ''' <summary>
    ''' Visibility of the parent form, false when there is none; showing it reapplies the saved
    ''' top-most setting.
    ''' </summary>
    Public Property VideoScreen() As Boolean
        Get
            If ParentForm Is Nothing Then Return False
            Return ParentForm.Visible
        End Get

        Set(Value As Boolean)
            Try
                If Value = False Then
                    ParentForm.Hide()
                ElseIf Value = True Then
                    ParentForm.Show()
                    TopMost = gVSettings.AlwaysOnTop
                End If
            Catch ex As Exception
                ExceptionHandler("VideoScreen", ex, ErrModID)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Always saved in the settings, but applied to the form only while it is visible; the
    ''' VideoScreen setter reapplies it on show.
    ''' </summary>
    Public Property TopMost() As Short
        Get
            Return gVSettings.AlwaysOnTop
        End Get

        Set(Value As Short)
            Try
                gVSettings.AlwaysOnTop = Value
                If VideoScreen = False Then Exit Property
                ParentForm.TopMost = (gVSettings.AlwaysOnTop <> 0)
            Catch ex As Exception
                ExceptionHandler("AlwaysOnTop", ex, ErrModID)
            End Try
        End Set
    End Property
    Private Sub chkShowRegion_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkShowRegion.CheckedChanged, chkShowResPos.CheckedChanged
        Try
            AnnotateDisplay()
        Catch ex As Exception
            ExceptionHandler("cmdShowRegion", ex, ErrModID)
        End Try

    End Sub

    ''' <summary>
    ''' Runs before Load: fixes the channel to 0 and the drag mode to the first item, and builds the
    ''' channel array.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        Try
            Dim Disp As MIL_ID = gMIL.Disp

            gMIL.VideoChannel = 0
            cmbTrack.SelectedIndex = 0
            mnChannels = New ToolStripMenuItem() {mnCh0, mnCH1, mnCH2, mnCH3, mnCH4, mnCH5, mnCH6, mnCH7}

            ' Reads a display value into OvKeyCol and sets two display controls; the numeric
            ' arguments are passed as they are.
            MdispInquire(Disp, 16777312L, OvKeyCol)
            MdispControl(Disp, 128L, -9997)

            MdispControl(Disp, 10006L, M_DEFAULT)

        Catch ex As Exception
            ExceptionHandler("UserControl_Init", ex, ErrModID)
        End Try

    End Sub


    Private Sub lstStatus_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstStatus.DoubleClick
        Const tst As String = "Do you wish to clear the list?"
        If MsgBox(tst, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            lstStatus.Items.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Fits the image to the panel by shrinking only: a panel half as wide as the default image
    ''' width gives zoom 0.5, and a larger panel stays at 1.
    ''' </summary>
    Private Sub pnlMain_Resize(sender As System.Object, e As System.EventArgs) Handles pnlMain.Resize
        Dim grabbing As Boolean = gMIL.Grabbing
        Try
            Dim zoomx As Double = pnlMain.ClientRectangle.Width / clsmyMIL.DEFAULT_IMAGE_SIZE_X

            Dim zoomy As Double = pnlMain.ClientRectangle.Height / clsmyMIL.DEFAULT_IMAGE_SIZE_Y


            If zoomx > 1 Then zoomx = 1
            If zoomy > 1 Then zoomy = 1

            ' The display is re-zoomed only when the ratio changed, and the zoom fields are
            ' updated with it so the mouse mapping stays correct.
            If zoomx <> DispXZoom Or zoomy <> DispYZoom Then
                MdispZoom(gMIL.Disp, zoomx, zoomy)
                DispXZoom = zoomx
                DispYZoom = zoomy
                DispSizeX = MdispInquire(gMIL.Disp, 3113L, M_NULL)
                DispSizeY = MdispInquire(gMIL.Disp, 3114L, M_NULL)
            End If

        Catch ex As Exception
            ExceptionHandler("pnlMainResize", ex, ErrModID)
        End Try

    End Sub
    ''' <summary>
    ''' Unchecking each box redraws through its handler; the final call also covers boxes that were
    ''' already unchecked.
    ''' </summary>
    Private Sub ClearAnnotaionsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ClearAnnotaionsToolStripMenuItem.Click
        Try
            chkShowRegion.Checked = False
            chkShowTarg.Checked = False
            chkShowResPos.Checked = False
            AnnotateDisplay()
        Catch ex As Exception
            ExceptionHandler("ClearAnnotations", ex, ErrModID)
        End Try
    End Sub
    ''' <summary>
    ''' Draws a cross with arms of length rad and a circle of radius rad around pt: at (320,240)
    ''' with rad 60, the horizontal arm runs from X=260 to 380 and the vertical one from Y=180 to
    ''' 300.
    ''' </summary>
    Private Sub DrawTarget(pt As Point, rad As Double, ByRef xs As Double(), ByRef ys As Double(), ByRef xe As Double(), ByRef ye As Double())

        Try
            xs(0) = pt.X - rad
            xe(0) = xs(0) + (2 * rad)
            ys(0) = pt.Y
            ye(0) = ys(0)

            xs(1) = pt.X
            xe(1) = xs(1)
            ys(1) = pt.Y - rad
            ye(1) = ys(1) + (2 * rad)

            MgraLines(gMIL.Gra, gMIL.DispIB, 2, xs, ys, xe, ye, M_DEFAULT)

            MgraArc(gMIL.Gra, gMIL.DispIB, pt.X, pt.Y, rad, rad, 0, 360)

        Catch ex As Exception

            ExceptionHandler("DrawTarget", ex, ErrModID)
        End Try

    End Sub
    ''' <summary>
    ''' Keeps ShowCenter in step with the box and sets a size of 50 (a radius of 60 pixels) when no
    ''' crosshair size has been set yet.
    ''' </summary>
    Private Sub chkShowTarg_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkShowTarg.CheckedChanged
        Try
            gVSettings.ShowCenter = chkShowTarg.Checked
            If gVSettings.CrosshairSize = 0 Then gVSettings.CrosshairSize = 50

            AnnotateDisplay()
        Catch ex As Exception
            ExceptionHandler("chkShowCenter_Click", ex, ErrModID)
        End Try

    End Sub


    ''' <summary>
    ''' Copies the chosen drag mode's text onto the tracking menu caption.
    ''' </summary>
    Private Sub cmbTrack_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbTrack.SelectedIndexChanged
        mnuTracking.Text = CStr(cmbTrack.Items(cmbTrack.SelectedIndex))
    End Sub


    ''' <summary>
    ''' When the OCR license bit is set, stops grabbing and draws the loaded font's characters into
    ''' the live buffer; if none are returned, a notice is posted instead.
    ''' </summary>
    Private Sub cmdShowOCRFont_click(sender As System.Object, e As System.EventArgs) Handles cmdShowOCRFont.Click
        Try
            If (gMIL.VideoLicenses And clsmyMIL.LicenseEnum.ID_OCR) <> 0 Then
                If gMIL.Grabbing = True Then tbGrab.Checked = False
                gMIL.Grab(False)
                Dim tmpOCRVal As String = gMIL.SortedCharList()
                If tmpOCRVal = "" Then
                    AddNotice("OCR Font is empty or not loaded")
                    Exit Sub
                Else
                    MocrDraw(gMIL.Gra, gMIL.OCR, gMIL.ImgBufLive, 907L, M_DEFAULT, tmpOCRVal, M_DEFAULT)
                    AddNotice("OCR Font Shown: " & tmpOCRVal)

                End If
            End If
        Catch ex As Exception
            ExceptionHandler("cmdShowFont", ex, ErrModID)

        End Try
    End Sub

    ''' <summary>
    ''' Syncs the channel menu and the grab button with the imaging object, re-invoking on the UI
    ''' thread when needed.
    ''' </summary>
    Private Sub MILChangedHandler(chNum As Short, grabbing As Boolean)
        If Me.InvokeRequired Then
            Dim args(1) As Object
            args(0) = chNum
            args(1) = grabbing
            Me.Invoke(delMilChangedHandler, args)
            Exit Sub
        End If
        ' FindIndex gives -1 when no item is checked; any mismatch re-selects the channel in the
        ' UI and clears the result marker from the previous channel.
        Dim chindex As Integer = Array.FindIndex(mnChannels, Function(x) x.Checked)
        If chNum <> chindex Then
            PostVideoChannelSelect(chNum)
            chkShowResPos.Checked = False
        End If
        tbGrab.Checked = grabbing
    End Sub

    Private Sub tbChannel_Click(sender As System.Object, e As System.EventArgs) Handles tbChannel.Click
    End Sub


    ''' <summary>
    ''' 320,240 is the middle of the 0..639 by 0..479 range that drag coordinates are clamped to.
    ''' </summary>
    Private Sub CenterTargetToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CenterTargetToolStripMenuItem.Click
        gVSettings.TargetX = 320
        gVSettings.Targety = 240
        AnnotateDisplay()
    End Sub

End Class
