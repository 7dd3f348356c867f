Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents cboProjects As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboControllers As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnGetData As System.Windows.Forms.Button
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents rdbAllTags As System.Windows.Forms.RadioButton
    Friend WithEvents rdbIOTags As System.Windows.Forms.RadioButton
    Friend WithEvents rdbAITags As System.Windows.Forms.RadioButton
    Friend WithEvents lblFilter As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents rdbSelectTags As System.Windows.Forms.RadioButton
    Friend WithEvents rdbCtrlTags As System.Windows.Forms.RadioButton
    Friend WithEvents cboTagMods As System.Windows.Forms.ComboBox
    Friend WithEvents rdbAOTags As System.Windows.Forms.RadioButton
    Friend WithEvents rdbDOTags As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboPACCtrl As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtNodeNumber As System.Windows.Forms.TextBox
    Friend WithEvents btnNewCtrl As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lvwQTags As System.Windows.Forms.ListView
    Friend WithEvents lvwRTags As System.Windows.Forms.ListView
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnEditCtrl As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnBuild As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtPCRStart As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtPCQStart As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnSaveAXE As System.Windows.Forms.Button
    Friend WithEvents txtPCQEnd As System.Windows.Forms.TextBox
    Friend WithEvents txtPCREnd As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents rdbDITags As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.cboProjects = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboControllers = New System.Windows.Forms.ComboBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.rdbDOTags = New System.Windows.Forms.RadioButton
        Me.rdbAOTags = New System.Windows.Forms.RadioButton
        Me.cboTagMods = New System.Windows.Forms.ComboBox
        Me.rdbCtrlTags = New System.Windows.Forms.RadioButton
        Me.rdbSelectTags = New System.Windows.Forms.RadioButton
        Me.rdbDITags = New System.Windows.Forms.RadioButton
        Me.rdbAITags = New System.Windows.Forms.RadioButton
        Me.rdbIOTags = New System.Windows.Forms.RadioButton
        Me.rdbAllTags = New System.Windows.Forms.RadioButton
        Me.btnGetData = New System.Windows.Forms.Button
        Me.txtFilter = New System.Windows.Forms.TextBox
        Me.lblFilter = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboPACCtrl = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtNodeNumber = New System.Windows.Forms.TextBox
        Me.btnNewCtrl = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.lvwQTags = New System.Windows.Forms.ListView
        Me.lvwRTags = New System.Windows.Forms.ListView
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnEditCtrl = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnBuild = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnSaveAXE = New System.Windows.Forms.Button
        Me.txtPCREnd = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtPCRStart = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtPCQEnd = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtPCQStart = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Location = New System.Drawing.Point(8, 168)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(328, 373)
        Me.ListView1.TabIndex = 0
        '
        'cboProjects
        '
        Me.cboProjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProjects.Location = New System.Drawing.Point(136, 8)
        Me.cboProjects.Name = "cboProjects"
        Me.cboProjects.Size = New System.Drawing.Size(200, 21)
        Me.cboProjects.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 21)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Projects"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 20)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "8000 Controllers"
        '
        'cboControllers
        '
        Me.cboControllers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboControllers.Location = New System.Drawing.Point(136, 40)
        Me.cboControllers.Name = "cboControllers"
        Me.cboControllers.Size = New System.Drawing.Size(200, 21)
        Me.cboControllers.TabIndex = 6
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.rdbDOTags)
        Me.GroupBox1.Controls.Add(Me.rdbAOTags)
        Me.GroupBox1.Controls.Add(Me.cboTagMods)
        Me.GroupBox1.Controls.Add(Me.rdbCtrlTags)
        Me.GroupBox1.Controls.Add(Me.rdbSelectTags)
        Me.GroupBox1.Controls.Add(Me.rdbDITags)
        Me.GroupBox1.Controls.Add(Me.rdbAITags)
        Me.GroupBox1.Controls.Add(Me.rdbIOTags)
        Me.GroupBox1.Controls.Add(Me.rdbAllTags)
        Me.GroupBox1.Controls.Add(Me.btnGetData)
        Me.GroupBox1.Controls.Add(Me.txtFilter)
        Me.GroupBox1.Controls.Add(Me.lblFilter)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 552)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(312, 133)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tag type selection"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(272, 64)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 37
        Me.PictureBox1.TabStop = False
        '
        'rdbDOTags
        '
        Me.rdbDOTags.Location = New System.Drawing.Point(88, 48)
        Me.rdbDOTags.Name = "rdbDOTags"
        Me.rdbDOTags.Size = New System.Drawing.Size(72, 16)
        Me.rdbDOTags.TabIndex = 20
        Me.rdbDOTags.Text = "DO Tags"
        '
        'rdbAOTags
        '
        Me.rdbAOTags.Location = New System.Drawing.Point(13, 48)
        Me.rdbAOTags.Name = "rdbAOTags"
        Me.rdbAOTags.Size = New System.Drawing.Size(67, 16)
        Me.rdbAOTags.TabIndex = 19
        Me.rdbAOTags.Text = "AO Tags"
        '
        'cboTagMods
        '
        Me.cboTagMods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTagMods.Location = New System.Drawing.Point(136, 72)
        Me.cboTagMods.Name = "cboTagMods"
        Me.cboTagMods.Size = New System.Drawing.Size(72, 21)
        Me.cboTagMods.TabIndex = 18
        '
        'rdbCtrlTags
        '
        Me.rdbCtrlTags.Location = New System.Drawing.Point(168, 48)
        Me.rdbCtrlTags.Name = "rdbCtrlTags"
        Me.rdbCtrlTags.Size = New System.Drawing.Size(104, 16)
        Me.rdbCtrlTags.TabIndex = 17
        Me.rdbCtrlTags.Text = "Controller Tags"
        '
        'rdbSelectTags
        '
        Me.rdbSelectTags.Location = New System.Drawing.Point(13, 72)
        Me.rdbSelectTags.Name = "rdbSelectTags"
        Me.rdbSelectTags.Size = New System.Drawing.Size(97, 16)
        Me.rdbSelectTags.TabIndex = 16
        Me.rdbSelectTags.Text = "SpecificTags"
        '
        'rdbDITags
        '
        Me.rdbDITags.Location = New System.Drawing.Point(248, 21)
        Me.rdbDITags.Name = "rdbDITags"
        Me.rdbDITags.Size = New System.Drawing.Size(60, 16)
        Me.rdbDITags.TabIndex = 14
        Me.rdbDITags.Text = "DITags"
        '
        'rdbAITags
        '
        Me.rdbAITags.Location = New System.Drawing.Point(168, 21)
        Me.rdbAITags.Name = "rdbAITags"
        Me.rdbAITags.Size = New System.Drawing.Size(64, 16)
        Me.rdbAITags.TabIndex = 13
        Me.rdbAITags.Text = "AI Tags"
        '
        'rdbIOTags
        '
        Me.rdbIOTags.Location = New System.Drawing.Point(88, 21)
        Me.rdbIOTags.Name = "rdbIOTags"
        Me.rdbIOTags.Size = New System.Drawing.Size(64, 16)
        Me.rdbIOTags.TabIndex = 12
        Me.rdbIOTags.Text = "IO Tags"
        '
        'rdbAllTags
        '
        Me.rdbAllTags.Location = New System.Drawing.Point(13, 21)
        Me.rdbAllTags.Name = "rdbAllTags"
        Me.rdbAllTags.Size = New System.Drawing.Size(67, 16)
        Me.rdbAllTags.TabIndex = 11
        Me.rdbAllTags.Text = "All Tags"
        '
        'btnGetData
        '
        Me.btnGetData.Location = New System.Drawing.Point(248, 104)
        Me.btnGetData.Name = "btnGetData"
        Me.btnGetData.Size = New System.Drawing.Size(60, 21)
        Me.btnGetData.TabIndex = 10
        Me.btnGetData.Text = "Get Data"
        '
        'txtFilter
        '
        Me.txtFilter.Location = New System.Drawing.Point(72, 104)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.Size = New System.Drawing.Size(144, 20)
        Me.txtFilter.TabIndex = 9
        Me.txtFilter.Text = "*"
        '
        'lblFilter
        '
        Me.lblFilter.Location = New System.Drawing.Point(13, 104)
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.Size = New System.Drawing.Size(46, 21)
        Me.lblFilter.TabIndex = 8
        Me.lblFilter.Text = "Filter"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2})
        Me.MenuItem1.Text = "&File"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "E&xit"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(344, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 21)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "PACSystems Controller"
        '
        'cboPACCtrl
        '
        Me.cboPACCtrl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPACCtrl.Location = New System.Drawing.Point(480, 8)
        Me.cboPACCtrl.Name = "cboPACCtrl"
        Me.cboPACCtrl.Size = New System.Drawing.Size(152, 21)
        Me.cboPACCtrl.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(344, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 21)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Node Number"
        '
        'txtNodeNumber
        '
        Me.txtNodeNumber.Location = New System.Drawing.Point(480, 40)
        Me.txtNodeNumber.Name = "txtNodeNumber"
        Me.txtNodeNumber.Size = New System.Drawing.Size(104, 20)
        Me.txtNodeNumber.TabIndex = 12
        Me.txtNodeNumber.Text = "TextBox1"
        '
        'btnNewCtrl
        '
        Me.btnNewCtrl.Location = New System.Drawing.Point(640, 8)
        Me.btnNewCtrl.Name = "btnNewCtrl"
        Me.btnNewCtrl.Size = New System.Drawing.Size(72, 24)
        Me.btnNewCtrl.TabIndex = 13
        Me.btnNewCtrl.Text = "New"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(344, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(368, 20)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "%Q (Discrete) Addresses Assigned"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lvwQTags
        '
        Me.lvwQTags.FullRowSelect = True
        Me.lvwQTags.Location = New System.Drawing.Point(344, 96)
        Me.lvwQTags.Name = "lvwQTags"
        Me.lvwQTags.Size = New System.Drawing.Size(368, 253)
        Me.lvwQTags.TabIndex = 15
        '
        'lvwRTags
        '
        Me.lvwRTags.FullRowSelect = True
        Me.lvwRTags.Location = New System.Drawing.Point(344, 392)
        Me.lvwRTags.Name = "lvwRTags"
        Me.lvwRTags.Size = New System.Drawing.Size(368, 245)
        Me.lvwRTags.TabIndex = 17
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(344, 368)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(368, 20)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "%R (Analog) Addresses Assigned"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnEditCtrl
        '
        Me.btnEditCtrl.Location = New System.Drawing.Point(640, 40)
        Me.btnEditCtrl.Name = "btnEditCtrl"
        Me.btnEditCtrl.Size = New System.Drawing.Size(72, 24)
        Me.btnEditCtrl.TabIndex = 18
        Me.btnEditCtrl.Text = "Edit"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(344, 648)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(104, 21)
        Me.btnSave.TabIndex = 27
        Me.btnSave.Text = "Save"
        '
        'btnBuild
        '
        Me.btnBuild.Location = New System.Drawing.Point(608, 648)
        Me.btnBuild.Name = "btnBuild"
        Me.btnBuild.Size = New System.Drawing.Size(104, 21)
        Me.btnBuild.TabIndex = 28
        Me.btnBuild.Text = "Build 8000 Table"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnSaveAXE)
        Me.GroupBox2.Controls.Add(Me.txtPCREnd)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.txtPCRStart)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.txtPCQEnd)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.txtPCQStart)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 72)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(328, 85)
        Me.GroupBox2.TabIndex = 29
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Reserved area for data in the PACSystems controller"
        '
        'btnSaveAXE
        '
        Me.btnSaveAXE.Location = New System.Drawing.Point(240, 64)
        Me.btnSaveAXE.Name = "btnSaveAXE"
        Me.btnSaveAXE.Size = New System.Drawing.Size(80, 16)
        Me.btnSaveAXE.TabIndex = 35
        Me.btnSaveAXE.Text = "Save"
        '
        'txtPCREnd
        '
        Me.txtPCREnd.Location = New System.Drawing.Point(264, 40)
        Me.txtPCREnd.MaxLength = 5
        Me.txtPCREnd.Name = "txtPCREnd"
        Me.txtPCREnd.Size = New System.Drawing.Size(56, 20)
        Me.txtPCREnd.TabIndex = 34
        Me.txtPCREnd.Text = ""
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(200, 40)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(56, 20)
        Me.Label9.TabIndex = 33
        Me.Label9.Text = "%R End"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPCRStart
        '
        Me.txtPCRStart.Location = New System.Drawing.Point(136, 40)
        Me.txtPCRStart.MaxLength = 5
        Me.txtPCRStart.Name = "txtPCRStart"
        Me.txtPCRStart.Size = New System.Drawing.Size(56, 20)
        Me.txtPCRStart.TabIndex = 32
        Me.txtPCRStart.Text = ""
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 40)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(112, 20)
        Me.Label10.TabIndex = 31
        Me.Label10.Text = "%R Starting Address"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPCQEnd
        '
        Me.txtPCQEnd.Location = New System.Drawing.Point(264, 16)
        Me.txtPCQEnd.MaxLength = 5
        Me.txtPCQEnd.Name = "txtPCQEnd"
        Me.txtPCQEnd.Size = New System.Drawing.Size(56, 20)
        Me.txtPCQEnd.TabIndex = 30
        Me.txtPCQEnd.Text = ""
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(200, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(56, 20)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "%Q End"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPCQStart
        '
        Me.txtPCQStart.Location = New System.Drawing.Point(136, 16)
        Me.txtPCQStart.MaxLength = 5
        Me.txtPCQStart.Name = "txtPCQStart"
        Me.txtPCQStart.Size = New System.Drawing.Size(56, 20)
        Me.txtPCQStart.TabIndex = 28
        Me.txtPCQStart.Text = ""
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 16)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(112, 20)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "%Q Starting Address"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(496, 648)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(80, 39)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 30
        Me.PictureBox2.TabStop = False
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(722, 691)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnBuild)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnEditCtrl)
        Me.Controls.Add(Me.lvwRTags)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lvwQTags)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnNewCtrl)
        Me.Controls.Add(Me.txtNodeNumber)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cboPACCtrl)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cboControllers)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboProjects)
        Me.Controls.Add(Me.ListView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.Text = "8000 to PACSystems"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
