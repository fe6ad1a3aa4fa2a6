<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlVideo
    Inherits System.Windows.Forms.UserControl

    'ctrlVideo overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlVideo))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.lstStatus = New System.Windows.Forms.ListBox()
        Me.toolBar1 = New System.Windows.Forms.ToolStrip()
        Me.tbPushPin = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbGrab = New System.Windows.Forms.ToolStripButton()
        Me.tbChannel = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnCh0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCH1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCH2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCH3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCH4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCH5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCH6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCH7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbSaveImage = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbLEDless = New System.Windows.Forms.ToolStripButton()
        Me.txtLED = New System.Windows.Forms.ToolStripTextBox()
        Me.tbLEDMore = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdPanCenter = New System.Windows.Forms.ToolStripButton()
        Me.cmdZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.cmdZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTracking = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmbTrack = New System.Windows.Forms.ToolStripComboBox()
        Me.ClearAnnotaionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdShowOCRFont = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.chkShowRegion = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkShowTarg = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkShowResPos = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.CenterTargetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.toolBar1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripContainer1
        '
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.SplitContainer1)
        Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(644, 459)
        Me.ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        Me.ToolStripContainer1.Size = New System.Drawing.Size(644, 484)
        Me.ToolStripContainer1.TabIndex = 18
        Me.ToolStripContainer1.Text = "ToolStripContainer1"
        '
        'ToolStripContainer1.TopToolStripPanel
        '
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.toolBar1)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlMain)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.lstStatus)
        Me.SplitContainer1.Size = New System.Drawing.Size(644, 459)
        Me.SplitContainer1.SplitterDistance = 412
        Me.SplitContainer1.TabIndex = 1
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(644, 412)
        Me.pnlMain.TabIndex = 1
        '
        'lstStatus
        '
        Me.lstStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstStatus.FormattingEnabled = True
        Me.lstStatus.Location = New System.Drawing.Point(0, 0)
        Me.lstStatus.Name = "lstStatus"
        Me.lstStatus.Size = New System.Drawing.Size(644, 43)
        Me.lstStatus.TabIndex = 0
        '
        'toolBar1
        '
        Me.toolBar1.Dock = System.Windows.Forms.DockStyle.None
        Me.toolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbPushPin, Me.ToolStripSeparator6, Me.tbGrab, Me.tbChannel, Me.tbSaveImage, Me.ToolStripSeparator2, Me.tbLEDless, Me.txtLED, Me.tbLEDMore, Me.ToolStripSeparator5, Me.cmdPanCenter, Me.cmdZoomOut, Me.cmdZoomIn, Me.ToolStripSeparator3, Me.mnuTracking, Me.ToolStripSeparator4})
        Me.toolBar1.Location = New System.Drawing.Point(3, 0)
        Me.toolBar1.Name = "toolBar1"
        Me.toolBar1.Size = New System.Drawing.Size(432, 25)
        Me.toolBar1.TabIndex = 16
        Me.toolBar1.Text = "ToolStrip1"
        '
        'tbPushPin
        '
        Me.tbPushPin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbPushPin.Image = My.Resources.Resources.pin_icon
        Me.tbPushPin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbPushPin.Name = "tbPushPin"
        Me.tbPushPin.Size = New System.Drawing.Size(23, 22)
        Me.tbPushPin.Text = "Pin On Top"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'tbGrab
        '
        Me.tbGrab.CheckOnClick = True
        Me.tbGrab.Image = My.Resources.Resources.CamOFF
        Me.tbGrab.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbGrab.Name = "tbGrab"
        Me.tbGrab.Size = New System.Drawing.Size(52, 22)
        Me.tbGrab.Text = "Grab"
        Me.tbGrab.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'tbChannel
        '
        Me.tbChannel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tbChannel.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnCh0, Me.mnCH1, Me.mnCH2, Me.mnCH3, Me.mnCH4, Me.mnCH5, Me.mnCH6, Me.mnCH7})
        Me.tbChannel.Image = CType(resources.GetObject("tbChannel.Image"), System.Drawing.Image)
        Me.tbChannel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbChannel.Name = "tbChannel"
        Me.tbChannel.Size = New System.Drawing.Size(64, 22)
        Me.tbChannel.Text = "Channel"
        '
        'mnCh0
        '
        Me.mnCh0.Checked = True
        Me.mnCh0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnCh0.Name = "mnCh0"
        Me.mnCh0.Size = New System.Drawing.Size(100, 22)
        Me.mnCh0.Text = "CH 0"
        '
        'mnCH1
        '
        Me.mnCH1.Name = "mnCH1"
        Me.mnCH1.Size = New System.Drawing.Size(100, 22)
        Me.mnCH1.Text = "CH 1"
        '
        'mnCH2
        '
        Me.mnCH2.Name = "mnCH2"
        Me.mnCH2.Size = New System.Drawing.Size(100, 22)
        Me.mnCH2.Text = "CH 2"
        '
        'mnCH3
        '
        Me.mnCH3.Name = "mnCH3"
        Me.mnCH3.Size = New System.Drawing.Size(100, 22)
        Me.mnCH3.Text = "CH 3"
        '
        'mnCH4
        '
        Me.mnCH4.Name = "mnCH4"
        Me.mnCH4.Size = New System.Drawing.Size(100, 22)
        Me.mnCH4.Text = "CH 4"
        '
        'mnCH5
        '
        Me.mnCH5.Name = "mnCH5"
        Me.mnCH5.Size = New System.Drawing.Size(100, 22)
        Me.mnCH5.Text = "CH 5"
        '
        'mnCH6
        '
        Me.mnCH6.Name = "mnCH6"
        Me.mnCH6.Size = New System.Drawing.Size(100, 22)
        Me.mnCH6.Text = "CH 6"
        '
        'mnCH7
        '
        Me.mnCH7.Name = "mnCH7"
        Me.mnCH7.Size = New System.Drawing.Size(100, 22)
        Me.mnCH7.Text = "CH 7"
        '
        'tbSaveImage
        '
        Me.tbSaveImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbSaveImage.Image = My.Resources.Resources.Actions_document_save_icon
        Me.tbSaveImage.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbSaveImage.Name = "tbSaveImage"
        Me.tbSaveImage.Size = New System.Drawing.Size(23, 22)
        Me.tbSaveImage.Text = "Save Image"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tbLEDless
        '
        Me.tbLEDless.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbLEDless.Image = My.Resources.Resources.bulboff1
        Me.tbLEDless.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbLEDless.Name = "tbLEDless"
        Me.tbLEDless.Size = New System.Drawing.Size(23, 22)
        Me.tbLEDless.Text = "LED -"
        '
        'txtLED
        '
        Me.txtLED.Name = "txtLED"
        Me.txtLED.Size = New System.Drawing.Size(25, 25)
        Me.txtLED.Text = "10"
        '
        'tbLEDMore
        '
        Me.tbLEDMore.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbLEDMore.Image = My.Resources.Resources.bulbon
        Me.tbLEDMore.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbLEDMore.Name = "tbLEDMore"
        Me.tbLEDMore.Size = New System.Drawing.Size(23, 22)
        Me.tbLEDMore.Text = "LED +"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'cmdPanCenter
        '
        Me.cmdPanCenter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPanCenter.Image = My.Resources.Resources._1398823426_pan
        Me.cmdPanCenter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPanCenter.Name = "cmdPanCenter"
        Me.cmdPanCenter.Size = New System.Drawing.Size(23, 22)
        Me.cmdPanCenter.Text = "Pan Center"
        '
        'cmdZoomOut
        '
        Me.cmdZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdZoomOut.Image = My.Resources.Resources.Zoom_Out_icon
        Me.cmdZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdZoomOut.Name = "cmdZoomOut"
        Me.cmdZoomOut.Size = New System.Drawing.Size(23, 22)
        Me.cmdZoomOut.Text = "Zoom Out"
        '
        'cmdZoomIn
        '
        Me.cmdZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdZoomIn.Image = My.Resources.Resources.Zoom_In_icon
        Me.cmdZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdZoomIn.Name = "cmdZoomIn"
        Me.cmdZoomIn.Size = New System.Drawing.Size(23, 22)
        Me.cmdZoomIn.Text = "Zoom In"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'mnuTracking
        '
        Me.mnuTracking.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmbTrack, Me.ClearAnnotaionsToolStripMenuItem, Me.cmdShowOCRFont, Me.ToolStripSeparator1, Me.chkShowRegion, Me.chkShowTarg, Me.chkShowResPos, Me.CenterTargetToolStripMenuItem})
        Me.mnuTracking.Image = My.Resources.Resources.layer_resize_icon
        Me.mnuTracking.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuTracking.Name = "mnuTracking"
        Me.mnuTracking.Size = New System.Drawing.Size(55, 22)
        Me.mnuTracking.Text = "ROI"
        '
        'cmbTrack
        '
        Me.cmbTrack.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTrack.Items.AddRange(New Object() {"ROI", "Pan", "Target", "Target 1 Size", "Target 2 Size"})
        Me.cmbTrack.Name = "cmbTrack"
        Me.cmbTrack.Size = New System.Drawing.Size(121, 23)
        '
        'ClearAnnotaionsToolStripMenuItem
        '
        Me.ClearAnnotaionsToolStripMenuItem.Name = "ClearAnnotaionsToolStripMenuItem"
        Me.ClearAnnotaionsToolStripMenuItem.Size = New System.Drawing.Size(181, 22)
        Me.ClearAnnotaionsToolStripMenuItem.Text = "Clear Annotations"
        '
        'cmdShowOCRFont
        '
        Me.cmdShowOCRFont.Name = "cmdShowOCRFont"
        Me.cmdShowOCRFont.Size = New System.Drawing.Size(181, 22)
        Me.cmdShowOCRFont.Text = "Show OCR Font"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(178, 6)
        '
        'chkShowRegion
        '
        Me.chkShowRegion.CheckOnClick = True
        Me.chkShowRegion.Name = "chkShowRegion"
        Me.chkShowRegion.Size = New System.Drawing.Size(181, 22)
        Me.chkShowRegion.Text = "Show ROI"
        '
        'chkShowTarg
        '
        Me.chkShowTarg.CheckOnClick = True
        Me.chkShowTarg.Name = "chkShowTarg"
        Me.chkShowTarg.Size = New System.Drawing.Size(181, 22)
        Me.chkShowTarg.Text = "Show Targets"
        '
        'chkShowResPos
        '
        Me.chkShowResPos.Name = "chkShowResPos"
        Me.chkShowResPos.Size = New System.Drawing.Size(181, 22)
        Me.chkShowResPos.Text = "Show Result Pos"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'CenterTargetToolStripMenuItem
        '
        Me.CenterTargetToolStripMenuItem.Name = "CenterTargetToolStripMenuItem"
        Me.CenterTargetToolStripMenuItem.Size = New System.Drawing.Size(181, 22)
        Me.CenterTargetToolStripMenuItem.Text = "Crosshair to Center"
        '
        'ctrlVideo
        '
        Me.Controls.Add(Me.ToolStripContainer1)
        Me.Name = "ctrlVideo"
        Me.Size = New System.Drawing.Size(644, 484)
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.toolBar1.ResumeLayout(False)
        Me.toolBar1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents toolBar1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tbPushPin As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbGrab As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbChannel As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnCh0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnCH1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnCH2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnCH3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnCH4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnCH5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnCH6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnCH7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbSaveImage As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbLEDless As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtLED As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tbLEDMore As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdPanCenter As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTracking As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents chkShowRegion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lstStatus As System.Windows.Forms.ListBox
    Friend WithEvents ClearAnnotaionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbTrack As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chkShowTarg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkShowResPos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdShowOCRFont As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CenterTargetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
