<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileImage_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileImage_2 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuImageGroup As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileFont_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuOpenModel_3 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuOCRGroup As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	Public WithEvents txtBlobMaxArea As System.Windows.Forms.TextBox
	Public WithEvents cmdFindBlobs As System.Windows.Forms.Button
	Public WithEvents cmdFindModel As System.Windows.Forms.Button
	Public WithEvents CharInStr As System.Windows.Forms.TextBox
	Public WithEvents NumOfStrings As System.Windows.Forms.TextBox
	Public WithEvents cmdResetSettings As System.Windows.Forms.Button
	Public WithEvents chkoverwriteLED As System.Windows.Forms.CheckBox
	Public WithEvents txtLEDName As System.Windows.Forms.TextBox
	Public WithEvents ChSelect As System.Windows.Forms.ComboBox
	Public WithEvents VideoNameSelect As System.Windows.Forms.TextBox
	Public WithEvents LEDSelect As System.Windows.Forms.ComboBox
	Public WithEvents lblLEDName As System.Windows.Forms.Label
	Public WithEvents chkVertMirror As System.Windows.Forms.CheckBox
	Public WithEvents chkHorMirror As System.Windows.Forms.CheckBox
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents chkApplyFilter As System.Windows.Forms.CheckBox
	Public WithEvents ChkFastOCR As System.Windows.Forms.CheckBox
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdVideo As System.Windows.Forms.Button
	Public WithEvents btnReadString As System.Windows.Forms.Button
	Public WithEvents lblModel As System.Windows.Forms.Label
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents lblOCRXPosition As System.Windows.Forms.Label
	Public WithEvents Label16 As System.Windows.Forms.Label
	Public WithEvents Label18 As System.Windows.Forms.Label
	Public WithEvents lblImage As System.Windows.Forms.Label
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
	Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuImageGroup = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuFileImage_1 = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuFileImage_2 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOCRGroup = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuFileFont_1 = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuOpenModel_3 = New System.Windows.Forms.ToolStripMenuItem
        Me.txtBlobMaxArea = New System.Windows.Forms.TextBox
        Me.cmdFindBlobs = New System.Windows.Forms.Button
        Me.cmdFindModel = New System.Windows.Forms.Button
        Me.CharInStr = New System.Windows.Forms.TextBox
        Me.NumOfStrings = New System.Windows.Forms.TextBox
        Me.cmdResetSettings = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.chkoverwriteLED = New System.Windows.Forms.CheckBox
        Me.txtLEDName = New System.Windows.Forms.TextBox
        Me.ChSelect = New System.Windows.Forms.ComboBox
        Me.VideoNameSelect = New System.Windows.Forms.TextBox
        Me.LEDSelect = New System.Windows.Forms.ComboBox
        Me.lblLEDName = New System.Windows.Forms.Label
        Me.chkVertMirror = New System.Windows.Forms.CheckBox
        Me.chkHorMirror = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkApplyFilter = New System.Windows.Forms.CheckBox
        Me.ChkFastOCR = New System.Windows.Forms.CheckBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdVideo = New System.Windows.Forms.Button
        Me.btnReadString = New System.Windows.Forms.Button
        Me.lblModel = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblOCRXPosition = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.lblImage = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.MainMenu1.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuImageGroup, Me.mnuOCRGroup})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(505, 24)
        Me.MainMenu1.TabIndex = 54
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(92, 22)
        Me.mnuExit.Text = "E&xit"
        '
        'mnuImageGroup
        '
        Me.mnuImageGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuFileImage_1, Me._mnuFileImage_2})
        Me.mnuImageGroup.Name = "mnuImageGroup"
        Me.mnuImageGroup.Size = New System.Drawing.Size(52, 20)
        Me.mnuImageGroup.Text = "&Image"
        '
        '_mnuFileImage_1
        '
        Me._mnuFileImage_1.Name = "_mnuFileImage_1"
        Me._mnuFileImage_1.Size = New System.Drawing.Size(139, 22)
        Me._mnuFileImage_1.Text = "&Open Image"
        '
        '_mnuFileImage_2
        '
        Me._mnuFileImage_2.Name = "_mnuFileImage_2"
        Me._mnuFileImage_2.Size = New System.Drawing.Size(139, 22)
        Me._mnuFileImage_2.Text = "&Save Image"
        '
        'mnuOCRGroup
        '
        Me.mnuOCRGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuFileFont_1, Me._mnuOpenModel_3})
        Me.mnuOCRGroup.Name = "mnuOCRGroup"
        Me.mnuOCRGroup.Size = New System.Drawing.Size(43, 20)
        Me.mnuOCRGroup.Text = "&OCR"
        '
        '_mnuFileFont_1
        '
        Me._mnuFileFont_1.Name = "_mnuFileFont_1"
        Me._mnuFileFont_1.Size = New System.Drawing.Size(140, 22)
        Me._mnuFileFont_1.Text = "&Open Font"
        '
        '_mnuOpenModel_3
        '
        Me._mnuOpenModel_3.Name = "_mnuOpenModel_3"
        Me._mnuOpenModel_3.Size = New System.Drawing.Size(140, 22)
        Me._mnuOpenModel_3.Text = "&Open Model"
        '
        'txtBlobMaxArea
        '
        Me.txtBlobMaxArea.AcceptsReturn = True
        Me.txtBlobMaxArea.Location = New System.Drawing.Point(129, 24)
        Me.txtBlobMaxArea.MaxLength = 0
        Me.txtBlobMaxArea.Name = "txtBlobMaxArea"
        Me.txtBlobMaxArea.Size = New System.Drawing.Size(41, 20)
        Me.txtBlobMaxArea.TabIndex = 53
        Me.txtBlobMaxArea.Tag = "Max Area"
        Me.txtBlobMaxArea.Text = "1"
        '
        'cmdFindBlobs
        '
        Me.cmdFindBlobs.Location = New System.Drawing.Point(10, 18)
        Me.cmdFindBlobs.Name = "cmdFindBlobs"
        Me.cmdFindBlobs.Size = New System.Drawing.Size(101, 31)
        Me.cmdFindBlobs.TabIndex = 52
        Me.cmdFindBlobs.Text = "Find Blobs"
        Me.cmdFindBlobs.UseVisualStyleBackColor = True
        '
        'cmdFindModel
        '
        Me.cmdFindModel.Location = New System.Drawing.Point(10, 19)
        Me.cmdFindModel.Name = "cmdFindModel"
        Me.cmdFindModel.Size = New System.Drawing.Size(101, 32)
        Me.cmdFindModel.TabIndex = 50
        Me.cmdFindModel.Text = "Find Model"
        Me.cmdFindModel.UseVisualStyleBackColor = True
        '
        'CharInStr
        '
        Me.CharInStr.AcceptsReturn = True
        Me.CharInStr.Location = New System.Drawing.Point(280, 16)
        Me.CharInStr.MaxLength = 0
        Me.CharInStr.Name = "CharInStr"
        Me.CharInStr.Size = New System.Drawing.Size(41, 20)
        Me.CharInStr.TabIndex = 46
        Me.CharInStr.Text = "5"
        '
        'NumOfStrings
        '
        Me.NumOfStrings.AcceptsReturn = True
        Me.NumOfStrings.Location = New System.Drawing.Point(112, 16)
        Me.NumOfStrings.MaxLength = 0
        Me.NumOfStrings.Name = "NumOfStrings"
        Me.NumOfStrings.Size = New System.Drawing.Size(41, 20)
        Me.NumOfStrings.TabIndex = 44
        Me.NumOfStrings.Text = "1"
        '
        'cmdResetSettings
        '
        Me.cmdResetSettings.Location = New System.Drawing.Point(8, 47)
        Me.cmdResetSettings.Name = "cmdResetSettings"
        Me.cmdResetSettings.Size = New System.Drawing.Size(127, 31)
        Me.cmdResetSettings.TabIndex = 16
        Me.cmdResetSettings.Text = "Reset Settings"
        Me.cmdResetSettings.UseVisualStyleBackColor = True
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.chkoverwriteLED)
        Me.Frame1.Controls.Add(Me.txtLEDName)
        Me.Frame1.Controls.Add(Me.ChSelect)
        Me.Frame1.Controls.Add(Me.cmdResetSettings)
        Me.Frame1.Controls.Add(Me.VideoNameSelect)
        Me.Frame1.Controls.Add(Me.LEDSelect)
        Me.Frame1.Controls.Add(Me.lblLEDName)
        Me.Frame1.Controls.Add(Me.chkVertMirror)
        Me.Frame1.Controls.Add(Me.chkHorMirror)
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Location = New System.Drawing.Point(8, 69)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.Size = New System.Drawing.Size(489, 90)
        Me.Frame1.TabIndex = 9
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Video Control"
        '
        'chkoverwriteLED
        '
        Me.chkoverwriteLED.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkoverwriteLED.Location = New System.Drawing.Point(360, 59)
        Me.chkoverwriteLED.Name = "chkoverwriteLED"
        Me.chkoverwriteLED.Size = New System.Drawing.Size(121, 21)
        Me.chkoverwriteLED.TabIndex = 49
        Me.chkoverwriteLED.Text = "LED Auto Enable"
        '
        'txtLEDName
        '
        Me.txtLEDName.AcceptsReturn = True
        Me.txtLEDName.Enabled = False
        Me.txtLEDName.Location = New System.Drawing.Point(376, 37)
        Me.txtLEDName.MaxLength = 0
        Me.txtLEDName.Name = "txtLEDName"
        Me.txtLEDName.Size = New System.Drawing.Size(105, 20)
        Me.txtLEDName.TabIndex = 47
        '
        'ChSelect
        '
        Me.ChSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ChSelect.Items.AddRange(New Object() {"CH0", "CH1", "CH2", "CH3", "CH4", "CH5", "CH6", "CH7"})
        Me.ChSelect.Location = New System.Drawing.Point(64, 15)
        Me.ChSelect.Name = "ChSelect"
        Me.ChSelect.Size = New System.Drawing.Size(71, 21)
        Me.ChSelect.TabIndex = 12
        '
        'VideoNameSelect
        '
        Me.VideoNameSelect.AcceptsReturn = True
        Me.VideoNameSelect.Location = New System.Drawing.Point(200, 15)
        Me.VideoNameSelect.MaxLength = 0
        Me.VideoNameSelect.Name = "VideoNameSelect"
        Me.VideoNameSelect.Size = New System.Drawing.Size(89, 20)
        Me.VideoNameSelect.TabIndex = 11
        '
        'LEDSelect
        '
        Me.LEDSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LEDSelect.Items.AddRange(New Object() {"LED1", "LED2", "LED3", "LED4", "LED5", "LED6", "LED7", "LED8", "LED9", "LED10"})
        Me.LEDSelect.Location = New System.Drawing.Point(376, 15)
        Me.LEDSelect.Name = "LEDSelect"
        Me.LEDSelect.Size = New System.Drawing.Size(105, 21)
        Me.LEDSelect.TabIndex = 10
        '
        'lblLEDName
        '
        Me.lblLEDName.AutoSize = True
        Me.lblLEDName.Enabled = False
        Me.lblLEDName.Location = New System.Drawing.Point(313, 40)
        Me.lblLEDName.Name = "lblLEDName"
        Me.lblLEDName.Size = New System.Drawing.Size(62, 13)
        Me.lblLEDName.TabIndex = 48
        Me.lblLEDName.Text = "LED Name:"
        '
        'chkVertMirror
        '
        Me.chkVertMirror.AutoSize = True
        Me.chkVertMirror.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkVertMirror.Location = New System.Drawing.Point(192, 61)
        Me.chkVertMirror.Name = "chkVertMirror"
        Me.chkVertMirror.Size = New System.Drawing.Size(97, 17)
        Me.chkVertMirror.TabIndex = 40
        Me.chkVertMirror.Text = "Mirror Vertically"
        '
        'chkHorMirror
        '
        Me.chkHorMirror.AutoSize = True
        Me.chkHorMirror.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkHorMirror.Location = New System.Drawing.Point(180, 39)
        Me.chkHorMirror.Name = "chkHorMirror"
        Me.chkHorMirror.Size = New System.Drawing.Size(109, 17)
        Me.chkHorMirror.TabIndex = 39
        Me.chkHorMirror.Text = "Mirror Horizontally"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(344, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(31, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "LED:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(160, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Name:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Channel:"
        '
        'chkApplyFilter
        '
        Me.chkApplyFilter.AutoSize = True
        Me.chkApplyFilter.Enabled = False
        Me.chkApplyFilter.Location = New System.Drawing.Point(223, 69)
        Me.chkApplyFilter.Name = "chkApplyFilter"
        Me.chkApplyFilter.Size = New System.Drawing.Size(74, 17)
        Me.chkApplyFilter.TabIndex = 8
        Me.chkApplyFilter.Text = "ApplyFilter"
        '
        'ChkFastOCR
        '
        Me.ChkFastOCR.AutoSize = True
        Me.ChkFastOCR.Location = New System.Drawing.Point(223, 46)
        Me.ChkFastOCR.Name = "ChkFastOCR"
        Me.ChkFastOCR.Size = New System.Drawing.Size(98, 17)
        Me.ChkFastOCR.TabIndex = 7
        Me.ChkFastOCR.Text = "Optimized OCR"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(385, 333)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(81, 38)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdVideo
        '
        Me.cmdVideo.Location = New System.Drawing.Point(384, 211)
        Me.cmdVideo.Name = "cmdVideo"
        Me.cmdVideo.Size = New System.Drawing.Size(82, 80)
        Me.cmdVideo.TabIndex = 1
        Me.cmdVideo.Text = "Show/Hide Video"
        Me.cmdVideo.UseVisualStyleBackColor = True
        '
        'btnReadString
        '
        Me.btnReadString.Location = New System.Drawing.Point(10, 39)
        Me.btnReadString.Name = "btnReadString"
        Me.btnReadString.Size = New System.Drawing.Size(101, 29)
        Me.btnReadString.TabIndex = 0
        Me.btnReadString.Text = "Read OCR"
        Me.btnReadString.UseVisualStyleBackColor = True
        '
        'lblModel
        '
        Me.lblModel.Location = New System.Drawing.Point(123, 242)
        Me.lblModel.Name = "lblModel"
        Me.lblModel.Size = New System.Drawing.Size(184, 15)
        Me.lblModel.TabIndex = 51
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(177, 19)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(105, 16)
        Me.Label7.TabIndex = 45
        Me.Label7.Text = "Characters in string"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(17, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(89, 16)
        Me.Label6.TabIndex = 43
        Me.Label6.Text = "Number of strings"
        '
        'lblOCRXPosition
        '
        Me.lblOCRXPosition.Location = New System.Drawing.Point(152, 217)
        Me.lblOCRXPosition.Name = "lblOCRXPosition"
        Me.lblOCRXPosition.Size = New System.Drawing.Size(61, 14)
        Me.lblOCRXPosition.TabIndex = 6
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(115, 44)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(102, 22)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "X :"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(15, 34)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(36, 13)
        Me.Label18.TabIndex = 4
        Me.Label18.Text = "Image"
        '
        'lblImage
        '
        Me.lblImage.BackColor = System.Drawing.SystemColors.Window
        Me.lblImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblImage.Location = New System.Drawing.Point(57, 33)
        Me.lblImage.Name = "lblImage"
        Me.lblImage.Size = New System.Drawing.Size(440, 16)
        Me.lblImage.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.btnReadString)
        Me.GroupBox1.Controls.Add(Me.CharInStr)
        Me.GroupBox1.Controls.Add(Me.chkApplyFilter)
        Me.GroupBox1.Controls.Add(Me.NumOfStrings)
        Me.GroupBox1.Controls.Add(Me.ChkFastOCR)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 165)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(328, 92)
        Me.GroupBox1.TabIndex = 55
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "OCR"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdFindModel)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 260)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(328, 57)
        Me.GroupBox2.TabIndex = 55
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "MF"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtBlobMaxArea)
        Me.GroupBox3.Controls.Add(Me.cmdFindBlobs)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 319)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(328, 61)
        Me.GroupBox3.TabIndex = 55
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Blobs"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(505, 389)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdVideo)
        Me.Controls.Add(Me.lblModel)
        Me.Controls.Add(Me.lblOCRXPosition)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.lblImage)
        Me.Controls.Add(Me.MainMenu1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(170, 147)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "VDMatrox9NET Main Menu"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
