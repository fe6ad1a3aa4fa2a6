' The form is a settings and test panel: its checkbox and text handlers write straight into
' gVSettings, and its buttons and menus pass test actions (reading strings, finding a model or
' blobs, loading and saving images, loading fonts and templates) to gMIL. The channel combo drives
' the LED, name and mirror controls for the selected channel. A non-empty Tag on the two combos
' makes their handlers return early, so filling them during Load neither writes settings back nor
' refreshes LED levels. The imageFile field links OpenImage to the image label, whose click
' reloads the last path. Option Strict Off allows late-bound calls such as eventSender.tag on a
' plain Object.
Option Strict Off
Option Explicit On

Public Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Prefix passed to ExceptionHandler along with the procedure name, so reported errors show
    ''' which form raised them.
    ''' </summary>
    Const ErrModID As String = "frmMain:"

    ''' <summary>
    ''' Path of the last image loaded through OpenImage; it stays empty until a load succeeds.
    ''' </summary>
    Dim imageFile As String = ""
    ''' <summary>
    ''' Filled in Load from the two image menu items.
    ''' </summary>
    Dim mnuFileImage() As System.Windows.Forms.ToolStripMenuItem

    Private Sub btnReadString_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnReadString.Click
        Try
            Dim strChars As String = CharInStr.Text
            Dim Score As Double
            ' Wrapping NumOfStrings.Text in parentheses makes VB pass a copy, so the call cannot
            ' write back into the textbox; LastOCRXPosition is read only after the call returns.
            gMIL.GlobalReadStrings(strChars, Score, (NumOfStrings.Text))
            lblOCRXPosition.Text = CStr(LastOCRXPosition)
        Catch ex As Exception
            ExceptionHandler("btnReadString_Click", ex, ErrModID)
        End Try
    End Sub

    Private Sub chkApplyFilter_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkApplyFilter.CheckedChanged
        ' CBool of a CheckState gives False for Unchecked (0) and True for both Checked (1) and
        ' Indeterminate (2).
        gVSettings.ApplyFilter = CBool(chkApplyFilter.CheckState)
    End Sub

    Private Sub ChkFastOCR_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkFastOCR.CheckedChanged
        gVSettings.FastOCR = CBool(ChkFastOCR.CheckState)
    End Sub

    Private Sub chkoverwriteLED_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkoverwriteLED.CheckedChanged
        gVSettings.OverrideLED = CBool(chkoverwriteLED.CheckState)
    End Sub
    Private Sub ChSelect_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChSelect.SelectedIndexChanged
        Try
            ' Load sets Tag to "localupdate" while it fills the controls, so this handler skips
            ' its work until Load clears the Tag.
            If eventSender.tag <> "" Then Exit Sub

            ' The LED combo index is the LED number minus 2, so LEDNum 5 selects index 3. Changing
            ' the index raises LEDSelect_SelectedIndexChanged, which writes the same number back
            ' and refreshes the LED level.
            LEDSelect.SelectedIndex = gVSettings.VChanSettings(ChSelect.SelectedIndex).LEDNum - 2
            VideoNameSelect.Text = gVSettings.VChanSettings(ChSelect.SelectedIndex).ChanName
            chkHorMirror.Checked = gVSettings.VChanSettings(ChSelect.SelectedIndex).MirrorX
            chkVertMirror.Checked = gVSettings.VChanSettings(ChSelect.SelectedIndex).MirrorY

            ' ptrTester wins when both are set. It is indexed by LED number (index + 2), while
            ' LedNames uses the zero-based combo index. If neither is set, the name box keeps its
            ' old text.
            If Not ptrTester Is Nothing Then
                txtLEDName.Text = ptrTester.LEDName(LEDSelect.SelectedIndex + 2)
            ElseIf Not gCallback Is Nothing Then
                txtLEDName.Text = gVSettings.LedNames(LEDSelect.SelectedIndex)
            End If

        Catch ex As Exception
            ExceptionHandler("chSelect", ex, ErrModID)
        End Try
    End Sub

    Private Sub cmdFindBlobs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFindBlobs.Click
        Dim score As Double, lineValue As Double

        ' The maximum blob area is passed as the raw textbox text.
        If gMIL.GlobalFindBlobLine(txtBlobMaxArea.Text, score, lineValue) Then

        End If
    End Sub

    Private Sub cmdFindModel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFindModel.Click
        Try
            Dim numModelInstance As Short = 1
            Dim x As Double, y As Double
            If gMIL.GlobalFindModel(numModelInstance, x, y, -1) Then
                ' Coordinates are rounded to whole pixels, e.g. (12.6, 40.2) shows as "Found @
                ' (13,40)". Math.Round rounds halves to even, so 12.5 becomes 12.
                lblModel.Text = "Found @ (" & Math.Round(x, 0) & "," & Math.Round(y, 0) & ")"
            Else
                lblModel.Text = "Not Found"
            End If
        Catch ex As Exception
            ExceptionHandler("btnFindModel_Click", ex, ErrModID)
        End Try

    End Sub

    Private Sub cmdResetSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResetSettings.Click

        ' Defaults are reset and saved first, and only then pushed to the video form, so the
        ' stored and displayed settings agree.
        gVSettings.ResetVideoSettings()
        gVSettings.SaveVideoSettings()

        gVideoCTRL.ApplySettingsToFormVideo(False)

    End Sub

    Private Sub cmdVideo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdVideo.Click
        gVideoCTRL.VideoScreen = Not gVideoCTRL.VideoScreen
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmMain_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Try

        Catch ex As Exception
            ExceptionHandler("Form_Activate", ex, ErrModID)
        End Try
    End Sub
    Private Sub frmMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Key releases on the form go to the shared accelerator routine.
        ProcessAccelerator(Me, e)
    End Sub
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try

            ' The menu array is built before the gVideoCTRL check, so it exists even when Load
            ' returns early.
            mnuFileImage = New ToolStripMenuItem() {_mnuFileImage_1, _mnuFileImage_2}

            ' Without gVideoCTRL no control is filled from settings, and the controls keep their
            ' designer defaults.
            If gVideoCTRL Is Nothing Then Exit Sub

            ' VideoLicenses is a bit mask; And leaves a nonzero value only if the IMAGE_ANALYSIS
            ' bit is set.
            If CBool(gMIL.VideoLicenses And clsmyMIL.LicenseEnum.IMAGE_ANALYSIS) Then
                chkApplyFilter.Enabled = True
            Else
                chkApplyFilter.Enabled = False
            End If

            lblImage.Text = imageFile

            ' Setting Checked raises each box's CheckedChanged handler, which writes the same
            ' value back to gVSettings.
            ChkFastOCR.Checked = gVSettings.FastOCR

            chkApplyFilter.Checked = gVSettings.ApplyFilter
            chkoverwriteLED.Checked = gVSettings.OverrideLED

            ' The Tags guard the two combo handlers while channel 0 is loaded. ChSelect moves to 0
            ' first, so the unguarded mirror handlers, which fire as their boxes are set, write to
            ' channel 0.
            ChSelect.Tag = "localupdate"
            LEDSelect.Tag = "localupdate"

            ChSelect.SelectedIndex = 0
            VideoNameSelect.Text = gVSettings.VChanSettings(0).ChanName
            LEDSelect.SelectedIndex = gVSettings.VChanSettings(0).LEDNum - 2
            chkHorMirror.Checked = gVSettings.VChanSettings(0).MirrorX
            chkVertMirror.Checked = gVSettings.VChanSettings(0).MirrorY

            ' Clearing the Tags lets later user selections reach the handlers.
            ChSelect.Tag = ""
            LEDSelect.Tag = ""

        Catch ex As Exception
            ExceptionHandler("Form_Load", ex, ErrModID)
        End Try
    End Sub

    Private Sub lblImage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblImage.Click
        gMIL.LoadImage(imageFile)
    End Sub

    Private Sub LEDSelect_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LEDSelect.SelectedIndexChanged
        If eventSender.tag <> "" Then Exit Sub

        ' Reverse of the offset used when showing a channel: index 3 stores LEDNum 5.
        gVSettings.VChanSettings(ChSelect.SelectedIndex).LEDNum = CShort(LEDSelect.SelectedIndex + 2)

        If Not ptrTester Is Nothing Then
            txtLEDName.Text = ptrTester.LEDName(LEDSelect.SelectedIndex + 2)
        ElseIf Not gCallback Is Nothing Then
            txtLEDName.Text = gVSettings.LedNames(LEDSelect.SelectedIndex)
        End If

        ' Runs after LEDNum is updated, so the refresh uses the new LED.
        gVideoCTRL.RefreshLEDLevel()
    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Public Sub OpenImage()
        Try
            Dim MyOpenFile As OpenFileDialog
            Dim sFile As String

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            MyOpenFile = New OpenFileDialog
            ' The dialog opens with the first filter entry (bmp) selected.
            MyOpenFile.Filter = "Image File  (*.bmp)|*.bmp|(*.tiff)|*.tif|All Files (*.*)|*.*"
            MyOpenFile.ShowReadOnly = False
            MyOpenFile.InitialDirectory = gVSettings.GetImageFileInitDir()
            ' The dialog result is not checked; an empty FileName below is what marks a cancel.
            MyOpenFile.ShowDialog()


            ' Exit Sub inside Try still runs Finally, so the cursor is restored.
            If Len(MyOpenFile.FileName) = 0 Then
                Exit Sub
            End If
            sFile = MyOpenFile.FileName

            ' CurDir() returns the process's current folder, which the dialog can change to the
            ' chosen file's folder, and the next OpenImage starts there.
            gVSettings.WriteImageFileInitDir(CurDir())

            MyOpenFile = Nothing

            gMIL.LoadImage(sFile)

            ' imageFile changes only after LoadImage returns, so a failed load keeps the previous
            ' path and label.
            imageFile = sFile
            lblImage.Text = imageFile

        Catch ex As Exception
            ' The cursor is reset before ExceptionHandler runs, so its handling is shown with the
            ' normal cursor.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ExceptionHandler("MenuFileOpen", ex, ErrModID)
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Public Sub OpenFont()
        ' The license test comes before Try, so without the ID_OCR bit no dialog appears and the
        ' cursor is left alone.
        If Not CBool(gMIL.VideoLicenses And clsmyMIL.LicenseEnum.ID_OCR) Then Exit Sub

        Try
            Dim MyOpenFile As OpenFileDialog
            Dim sFile As String

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            MyOpenFile = New OpenFileDialog
            MyOpenFile.Filter = "Font File  (*.mfo)|*.mfo|All Files (*.*)|*.*"

            MyOpenFile.ShowReadOnly = False
            ' Starts in the process's current folder rather than the stored image folder that
            ' OpenImage uses.
            MyOpenFile.InitialDirectory = CurDir()
            MyOpenFile.ShowDialog()

            If Len(MyOpenFile.FileName) = 0 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If
            sFile = MyOpenFile.FileName

            MyOpenFile = Nothing

            gMIL.LoadFont(sFile)

        Catch ex As Exception
            ExceptionHandler("MenuFileOpen", ex, ErrModID)

        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
    Public Sub mnuFileFont_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuFileFont_1.Click
        OpenFont()
    End Sub
    Public Sub mnuFileImage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuFileImage_1.Click, _mnuFileImage_2.Click
        Dim dummy As Matrox.MatroxImagingLibrary.MIL_ID
        ' Which menu item raised the click picks the action: item 1 opens an image, item 2 saves
        ' one through gMIL.
        If eventSender Is _mnuFileImage_1 Then
            OpenImage()
        Else
            gMIL.SaveImage("", dummy)
        End If
    End Sub

    Public Sub OpenModel()
        ' Same bit-mask gate as OpenFont, but on the ModelFinder license.
        If Not CBool(gMIL.VideoLicenses And clsmyMIL.LicenseEnum.ModelFinder) Then Exit Sub

        Try
            Dim MyOpenFile As OpenFileDialog
            Dim sFile As String

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            MyOpenFile = New OpenFileDialog
            MyOpenFile.Filter = "Model Finder Template (*.mmf)|*.mmf| All Files (*.*)|*.*"

            MyOpenFile.ShowReadOnly = False
            MyOpenFile.InitialDirectory = CurDir()
            MyOpenFile.ShowDialog()

            If Len(MyOpenFile.FileName) = 0 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If
            sFile = MyOpenFile.FileName

            MyOpenFile = Nothing

            gMIL.LoadFont(sFile)

        Catch ex As Exception
            ExceptionHandler("MenuModelOpen", ex, ErrModID)

        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
    Public Sub mnuOpenModel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _mnuOpenModel_3.Click
        OpenModel()
    End Sub

    Private Sub VideoNameSelect_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VideoNameSelect.Leave
        ' The name is saved only when focus leaves the box, and goes to the channel selected at
        ' that moment.
        gVSettings.VChanSettings(ChSelect.SelectedIndex).ChanName = VideoNameSelect.Text
    End Sub

    Private Sub chkHorMirror_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHorMirror.CheckedChanged
        Try
            ' Also raised when selecting a channel loads its mirror flag, which then writes the
            ' same value back.
            gVSettings.VChanSettings(ChSelect.SelectedIndex).MirrorX = chkHorMirror.Checked

        Catch ex As Exception
            ExceptionHandler("GrabDirectionX", ex, ErrModID)
        End Try
    End Sub

    Private Sub chkVertMirror_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVertMirror.CheckedChanged
        Try
            gVSettings.VChanSettings(ChSelect.SelectedIndex).MirrorY = chkVertMirror.Checked

        Catch ex As Exception
            ExceptionHandler("GrabDirectionY", ex, ErrModID)
        End Try
    End Sub

    Private Sub txtLEDName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLEDName.TextChanged

    End Sub
End Class
