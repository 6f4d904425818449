Option Strict Off

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ListViewGroup1 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("ListViewGroup", System.Windows.Forms.HorizontalAlignment.Left)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.lstTopics = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.tabControl = New System.Windows.Forms.TabControl
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.btnTopicDelete = New System.Windows.Forms.Button
        Me.btnTopicAdd = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnConfigure = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnApplyMarkers = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnRemoveTopicFromMatrix = New System.Windows.Forms.Button
        Me.btnAddTopicToMatrix = New System.Windows.Forms.Button
        Me.lblUnsortedTopics = New System.Windows.Forms.Label
        Me.lblSeparator1 = New System.Windows.Forms.Label
        Me.txtDebug = New System.Windows.Forms.TextBox
        Me.btnManageTemplates = New System.Windows.Forms.Button
        Me.btnSaveAsTemplate = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblSeparator2 = New System.Windows.Forms.Label
        Me.chkShowMarkers = New System.Windows.Forms.CheckBox
        Me.grpbxMarkers = New System.Windows.Forms.GroupBox
        Me.lblMarkers = New System.Windows.Forms.Label
        Me.btnMarker4 = New System.Windows.Forms.Button
        Me.btnMarker1 = New System.Windows.Forms.Button
        Me.btnMarker3 = New System.Windows.Forms.Button
        Me.btnMarker2 = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.LblShowMarkerControls = New System.Windows.Forms.Label
        Me.btnShowMarkerControls = New System.Windows.Forms.Button
        Me.btnCopyClipboard = New System.Windows.Forms.Button
        Me.pnlSize = New System.Windows.Forms.Panel
        Me.Glg = New AxGlgoleLib.AxGlg
        Me.ttpMainForm = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.tabControl.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.grpbxMarkers.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlSize.SuspendLayout()
        CType(Me.Glg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lstTopics
        '
        Me.lstTopics.Alignment = System.Windows.Forms.ListViewAlignment.Left
        Me.lstTopics.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstTopics.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        ListViewGroup1.Header = "ListViewGroup"
        ListViewGroup1.Name = "ListViewGroup1"
        Me.lstTopics.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {ListViewGroup1})
        Me.lstTopics.HideSelection = False
        Me.lstTopics.LabelEdit = True
        Me.lstTopics.LabelWrap = False
        Me.lstTopics.Location = New System.Drawing.Point(4, 80)
        Me.lstTopics.Name = "lstTopics"
        Me.lstTopics.Size = New System.Drawing.Size(215, 447)
        Me.lstTopics.TabIndex = 4
        Me.lstTopics.UseCompatibleStateImageBehavior = False
        Me.lstTopics.View = System.Windows.Forms.View.List
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 180
        '
        'tabControl
        '
        Me.tabControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabControl.Controls.Add(Me.TabPage2)
        Me.tabControl.Location = New System.Drawing.Point(4, 4)
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.tabControl.Size = New System.Drawing.Size(750, 20)
        Me.tabControl.TabIndex = 5
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.DimGray
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(742, 0)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "+"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnTopicDelete
        '
        Me.btnTopicDelete.BackColor = System.Drawing.Color.White
        Me.btnTopicDelete.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnTopicDelete.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.btnTopicDelete.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnTopicDelete.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnTopicDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTopicDelete.Location = New System.Drawing.Point(201, 36)
        Me.btnTopicDelete.Name = "btnTopicDelete"
        Me.btnTopicDelete.Size = New System.Drawing.Size(18, 18)
        Me.btnTopicDelete.TabIndex = 8
        Me.btnTopicDelete.UseVisualStyleBackColor = False
        '
        'btnTopicAdd
        '
        Me.btnTopicAdd.BackColor = System.Drawing.Color.White
        Me.btnTopicAdd.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnTopicAdd.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.btnTopicAdd.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnTopicAdd.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnTopicAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTopicAdd.Location = New System.Drawing.Point(180, 36)
        Me.btnTopicAdd.Name = "btnTopicAdd"
        Me.btnTopicAdd.Size = New System.Drawing.Size(18, 18)
        Me.btnTopicAdd.TabIndex = 7
        Me.btnTopicAdd.UseVisualStyleBackColor = False
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelete.Location = New System.Drawing.Point(140, 4)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(80, 24)
        Me.btnDelete.TabIndex = 6
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'btnConfigure
        '
        Me.btnConfigure.BackColor = System.Drawing.Color.Transparent
        Me.btnConfigure.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnConfigure.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnConfigure.Location = New System.Drawing.Point(52, 4)
        Me.btnConfigure.Name = "btnConfigure"
        Me.btnConfigure.Size = New System.Drawing.Size(84, 24)
        Me.btnConfigure.TabIndex = 5
        Me.btnConfigure.Text = "Configure"
        Me.btnConfigure.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(468, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(24, 24)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Load"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(504, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(24, 24)
        Me.btnSave.TabIndex = 8
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnApplyMarkers
        '
        Me.btnApplyMarkers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApplyMarkers.Location = New System.Drawing.Point(494, 8)
        Me.btnApplyMarkers.Name = "btnApplyMarkers"
        Me.btnApplyMarkers.Size = New System.Drawing.Size(152, 24)
        Me.btnApplyMarkers.TabIndex = 9
        Me.btnApplyMarkers.Text = "ApplyMarkers"
        Me.btnApplyMarkers.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(648, 8)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(108, 24)
        Me.btnClose.TabIndex = 10
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnRemoveTopicFromMatrix
        '
        Me.btnRemoveTopicFromMatrix.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveTopicFromMatrix.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnRemoveTopicFromMatrix.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnRemoveTopicFromMatrix.FlatAppearance.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.btnRemoveTopicFromMatrix.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnRemoveTopicFromMatrix.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnRemoveTopicFromMatrix.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemoveTopicFromMatrix.Location = New System.Drawing.Point(200, 567)
        Me.btnRemoveTopicFromMatrix.Name = "btnRemoveTopicFromMatrix"
        Me.btnRemoveTopicFromMatrix.Size = New System.Drawing.Size(18, 18)
        Me.btnRemoveTopicFromMatrix.TabIndex = 12
        Me.btnRemoveTopicFromMatrix.UseVisualStyleBackColor = False
        '
        'btnAddTopicToMatrix
        '
        Me.btnAddTopicToMatrix.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddTopicToMatrix.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnAddTopicToMatrix.FlatAppearance.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.btnAddTopicToMatrix.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnAddTopicToMatrix.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnAddTopicToMatrix.Location = New System.Drawing.Point(4, 507)
        Me.btnAddTopicToMatrix.Name = "btnAddTopicToMatrix"
        Me.btnAddTopicToMatrix.Size = New System.Drawing.Size(215, 24)
        Me.btnAddTopicToMatrix.TabIndex = 13
        Me.btnAddTopicToMatrix.Text = "Move Topic into View >"
        Me.btnAddTopicToMatrix.UseVisualStyleBackColor = True
        '
        'lblUnsortedTopics
        '
        Me.lblUnsortedTopics.AutoSize = True
        Me.lblUnsortedTopics.BackColor = System.Drawing.Color.White
        Me.lblUnsortedTopics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnsortedTopics.Location = New System.Drawing.Point(4, 36)
        Me.lblUnsortedTopics.Name = "lblUnsortedTopics"
        Me.lblUnsortedTopics.Size = New System.Drawing.Size(100, 13)
        Me.lblUnsortedTopics.TabIndex = 14
        Me.lblUnsortedTopics.Text = "Unsorted Topics"
        '
        'lblSeparator1
        '
        Me.lblSeparator1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator1.Location = New System.Drawing.Point(4, 56)
        Me.lblSeparator1.Name = "lblSeparator1"
        Me.lblSeparator1.Size = New System.Drawing.Size(215, 2)
        Me.lblSeparator1.TabIndex = 15
        '
        'txtDebug
        '
        Me.txtDebug.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDebug.Location = New System.Drawing.Point(468, -9)
        Me.txtDebug.Multiline = True
        Me.txtDebug.Name = "txtDebug"
        Me.txtDebug.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDebug.Size = New System.Drawing.Size(102, 25)
        Me.txtDebug.TabIndex = 16
        Me.txtDebug.Text = "Debug"
        '
        'btnManageTemplates
        '
        Me.btnManageTemplates.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnManageTemplates.Location = New System.Drawing.Point(288, 8)
        Me.btnManageTemplates.Name = "btnManageTemplates"
        Me.btnManageTemplates.Size = New System.Drawing.Size(184, 24)
        Me.btnManageTemplates.TabIndex = 17
        Me.btnManageTemplates.Text = "Manage Templates ..."
        Me.btnManageTemplates.UseVisualStyleBackColor = True
        '
        'btnSaveAsTemplate
        '
        Me.btnSaveAsTemplate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSaveAsTemplate.Location = New System.Drawing.Point(4, 620)
        Me.btnSaveAsTemplate.Name = "btnSaveAsTemplate"
        Me.btnSaveAsTemplate.Size = New System.Drawing.Size(279, 24)
        Me.btnSaveAsTemplate.TabIndex = 18
        Me.btnSaveAsTemplate.Text = "Save as Analysis View Template..."
        Me.btnSaveAsTemplate.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.btnAddTopicToMatrix)
        Me.Panel1.Controls.Add(Me.lblSeparator2)
        Me.Panel1.Controls.Add(Me.chkShowMarkers)
        Me.Panel1.Controls.Add(Me.grpbxMarkers)
        Me.Panel1.Controls.Add(Me.lblUnsortedTopics)
        Me.Panel1.Controls.Add(Me.btnTopicAdd)
        Me.Panel1.Controls.Add(Me.btnRemoveTopicFromMatrix)
        Me.Panel1.Controls.Add(Me.btnConfigure)
        Me.Panel1.Controls.Add(Me.btnTopicDelete)
        Me.Panel1.Controls.Add(Me.btnDelete)
        Me.Panel1.Location = New System.Drawing.Point(0, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(768, 591)
        Me.Panel1.TabIndex = 19
        '
        'lblSeparator2
        '
        Me.lblSeparator2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSeparator2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator2.Location = New System.Drawing.Point(222, 0)
        Me.lblSeparator2.Name = "lblSeparator2"
        Me.lblSeparator2.Size = New System.Drawing.Size(2, 591)
        Me.lblSeparator2.TabIndex = 51
        '
        'chkShowMarkers
        '
        Me.chkShowMarkers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkShowMarkers.AutoSize = True
        Me.chkShowMarkers.BackColor = System.Drawing.Color.White
        Me.chkShowMarkers.Location = New System.Drawing.Point(8, 567)
        Me.chkShowMarkers.Name = "chkShowMarkers"
        Me.chkShowMarkers.Size = New System.Drawing.Size(124, 17)
        Me.chkShowMarkers.TabIndex = 26
        Me.chkShowMarkers.Text = "ShowMarkerControls"
        Me.chkShowMarkers.UseVisualStyleBackColor = False
        '
        'grpbxMarkers
        '
        Me.grpbxMarkers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpbxMarkers.Controls.Add(Me.lblMarkers)
        Me.grpbxMarkers.Controls.Add(Me.btnMarker4)
        Me.grpbxMarkers.Controls.Add(Me.btnMarker1)
        Me.grpbxMarkers.Controls.Add(Me.btnMarker3)
        Me.grpbxMarkers.Controls.Add(Me.btnMarker2)
        Me.grpbxMarkers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpbxMarkers.Location = New System.Drawing.Point(4, 527)
        Me.grpbxMarkers.Name = "grpbxMarkers"
        Me.grpbxMarkers.Size = New System.Drawing.Size(212, 36)
        Me.grpbxMarkers.TabIndex = 50
        Me.grpbxMarkers.TabStop = False
        '
        'lblMarkers
        '
        Me.lblMarkers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMarkers.AutoSize = True
        Me.lblMarkers.Location = New System.Drawing.Point(4, 12)
        Me.lblMarkers.Name = "lblMarkers"
        Me.lblMarkers.Size = New System.Drawing.Size(45, 13)
        Me.lblMarkers.TabIndex = 45
        Me.lblMarkers.Text = "Markers"
        '
        'btnMarker4
        '
        Me.btnMarker4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMarker4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnMarker4.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnMarker4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnMarker4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnMarker4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMarker4.Location = New System.Drawing.Point(178, 12)
        Me.btnMarker4.Name = "btnMarker4"
        Me.btnMarker4.Size = New System.Drawing.Size(18, 18)
        Me.btnMarker4.TabIndex = 49
        Me.btnMarker4.UseVisualStyleBackColor = True
        '
        'btnMarker1
        '
        Me.btnMarker1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMarker1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnMarker1.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnMarker1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnMarker1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnMarker1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMarker1.Location = New System.Drawing.Point(118, 12)
        Me.btnMarker1.Name = "btnMarker1"
        Me.btnMarker1.Size = New System.Drawing.Size(18, 18)
        Me.btnMarker1.TabIndex = 46
        Me.btnMarker1.UseVisualStyleBackColor = True
        '
        'btnMarker3
        '
        Me.btnMarker3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMarker3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnMarker3.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnMarker3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnMarker3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnMarker3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMarker3.Location = New System.Drawing.Point(158, 12)
        Me.btnMarker3.Name = "btnMarker3"
        Me.btnMarker3.Size = New System.Drawing.Size(18, 18)
        Me.btnMarker3.TabIndex = 48
        Me.btnMarker3.UseVisualStyleBackColor = True
        '
        'btnMarker2
        '
        Me.btnMarker2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMarker2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnMarker2.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnMarker2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnMarker2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnMarker2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMarker2.Location = New System.Drawing.Point(138, 12)
        Me.btnMarker2.Name = "btnMarker2"
        Me.btnMarker2.Size = New System.Drawing.Size(18, 18)
        Me.btnMarker2.TabIndex = 47
        Me.btnMarker2.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(210, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(213, Byte), Integer))
        Me.Panel2.Controls.Add(Me.txtDebug)
        Me.Panel2.Controls.Add(Me.LblShowMarkerControls)
        Me.Panel2.Controls.Add(Me.btnManageTemplates)
        Me.Panel2.Controls.Add(Me.btnApplyMarkers)
        Me.Panel2.Controls.Add(Me.btnClose)
        Me.Panel2.Controls.Add(Me.btnSave)
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.btnShowMarkerControls)
        Me.Panel2.Location = New System.Drawing.Point(0, 612)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(768, 40)
        Me.Panel2.TabIndex = 20
        '
        'LblShowMarkerControls
        '
        Me.LblShowMarkerControls.AutoSize = True
        Me.LblShowMarkerControls.Location = New System.Drawing.Point(448, 3)
        Me.LblShowMarkerControls.Name = "LblShowMarkerControls"
        Me.LblShowMarkerControls.Size = New System.Drawing.Size(111, 13)
        Me.LblShowMarkerControls.TabIndex = 25
        Me.LblShowMarkerControls.Text = "Show Marker Controls"
        '
        'btnShowMarkerControls
        '
        Me.btnShowMarkerControls.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnShowMarkerControls.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnShowMarkerControls.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnShowMarkerControls.FlatAppearance.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.btnShowMarkerControls.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnShowMarkerControls.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnShowMarkerControls.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnShowMarkerControls.Location = New System.Drawing.Point(428, 7)
        Me.btnShowMarkerControls.Name = "btnShowMarkerControls"
        Me.btnShowMarkerControls.Size = New System.Drawing.Size(18, 18)
        Me.btnShowMarkerControls.TabIndex = 24
        Me.btnShowMarkerControls.UseVisualStyleBackColor = False
        '
        'btnCopyClipboard
        '
        Me.btnCopyClipboard.BackColor = System.Drawing.Color.White
        Me.btnCopyClipboard.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnCopyClipboard.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.btnCopyClipboard.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnCopyClipboard.FlatAppearance.MouseOverBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnCopyClipboard.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCopyClipboard.Location = New System.Drawing.Point(12, 32)
        Me.btnCopyClipboard.Name = "btnCopyClipboard"
        Me.btnCopyClipboard.Size = New System.Drawing.Size(18, 18)
        Me.btnCopyClipboard.TabIndex = 22
        Me.btnCopyClipboard.UseVisualStyleBackColor = False
        '
        'pnlSize
        '
        Me.pnlSize.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlSize.BackColor = System.Drawing.Color.White
        Me.pnlSize.Controls.Add(Me.Glg)
        Me.pnlSize.Location = New System.Drawing.Point(224, 28)
        Me.pnlSize.Name = "pnlSize"
        Me.pnlSize.Size = New System.Drawing.Size(532, 583)
        Me.pnlSize.TabIndex = 23
        '
        'Glg
        '
        Me.Glg.Enabled = True
        Me.Glg.Location = New System.Drawing.Point(4, 4)
        Me.Glg.Name = "Glg"
        Me.Glg.OcxState = CType(resources.GetObject("Glg.OcxState"), System.Windows.Forms.AxHost.State)
        Me.Glg.Size = New System.Drawing.Size(524, 524)
        Me.Glg.TabIndex = 22
        '
        'ttpMainForm
        '
        Me.ttpMainForm.ShowAlways = True
        '
        'Panel3
        '
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(756, 24)
        Me.Panel3.TabIndex = 24
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(210, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(213, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(760, 651)
        Me.Controls.Add(Me.btnCopyClipboard)
        Me.Controls.Add(Me.btnSaveAsTemplate)
        Me.Controls.Add(Me.lblSeparator1)
        Me.Controls.Add(Me.lstTopics)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.pnlSize)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.tabControl)
        Me.Controls.Add(Me.Panel3)
        Me.MinimumSize = New System.Drawing.Size(737, 390)
        Me.Name = "MainForm"
        Me.Text = "MainForm"
        Me.tabControl.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.grpbxMarkers.ResumeLayout(False)
        Me.grpbxMarkers.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlSize.ResumeLayout(False)
        CType(Me.Glg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Call ldr.ResourceLoader.load_resources(Me)
    End Sub

    Friend WithEvents lstTopics As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents tabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnConfigure As System.Windows.Forms.Button
    Friend WithEvents btnTopicDelete As System.Windows.Forms.Button
    Friend WithEvents btnTopicAdd As System.Windows.Forms.Button
    Friend WithEvents btnApplyMarkers As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnRemoveTopicFromMatrix As System.Windows.Forms.Button
    Friend WithEvents btnAddTopicToMatrix As System.Windows.Forms.Button
    Friend WithEvents lblUnsortedTopics As System.Windows.Forms.Label
    Friend WithEvents lblSeparator1 As System.Windows.Forms.Label
    Friend WithEvents txtDebug As System.Windows.Forms.TextBox
    Friend WithEvents btnManageTemplates As System.Windows.Forms.Button
    Friend WithEvents btnSaveAsTemplate As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnCopyClipboard As System.Windows.Forms.Button
    Friend WithEvents pnlSize As System.Windows.Forms.Panel
    Friend WithEvents Glg As AxGlgoleLib.AxGlg
    Friend WithEvents btnShowMarkerControls As System.Windows.Forms.Button
    Friend WithEvents LblShowMarkerControls As System.Windows.Forms.Label
    Friend WithEvents chkShowMarkers As System.Windows.Forms.CheckBox
    Friend WithEvents btnMarker4 As System.Windows.Forms.Button
    Friend WithEvents btnMarker3 As System.Windows.Forms.Button
    Friend WithEvents btnMarker2 As System.Windows.Forms.Button
    Friend WithEvents btnMarker1 As System.Windows.Forms.Button
    Friend WithEvents lblMarkers As System.Windows.Forms.Label
    Friend WithEvents ttpMainForm As System.Windows.Forms.ToolTip
    Friend WithEvents grpbxMarkers As System.Windows.Forms.GroupBox
    Friend WithEvents lblSeparator2 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel

End Class
