<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgConfigure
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
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.txtViewname = New System.Windows.Forms.TextBox()
        Me.lblViewName = New System.Windows.Forms.Label()
        Me.cboTemplate = New System.Windows.Forms.ComboBox()
        Me.lblViewTemplate = New System.Windows.Forms.Label()
        Me.lblViewType = New System.Windows.Forms.Label()
        Me.rdo2Axis = New System.Windows.Forms.RadioButton()
        Me.rdoSegmented = New System.Windows.Forms.RadioButton()
        Me.rdoQuadrants = New System.Windows.Forms.RadioButton()
        Me.lblSeparator2 = New System.Windows.Forms.Label()
        Me.pnl2Axis = New System.Windows.Forms.Panel()
        Me.btn2AxisMarker4 = New System.Windows.Forms.Button()
        Me.btn2AxisMarker3 = New System.Windows.Forms.Button()
        Me.btn2AxisMarker2 = New System.Windows.Forms.Button()
        Me.btn2AxisMarker1 = New System.Windows.Forms.Button()
        Me.lbl2AxisHorizontalAxisLabels = New System.Windows.Forms.GroupBox()
        Me.lblArrowHoriz = New System.Windows.Forms.Label()
        Me.rdo2AxisHorizontalHighIsGood = New System.Windows.Forms.RadioButton()
        Me.rdo2AxisHorizontalHighIsNotGood = New System.Windows.Forms.RadioButton()
        Me.txt2AxisHorizontalRight = New System.Windows.Forms.TextBox()
        Me.txt2AxisHorizontalLeft = New System.Windows.Forms.TextBox()
        Me.lbl2AxisHorizontalSecondary = New System.Windows.Forms.Label()
        Me.lbl2AxisHorizontalPrimary = New System.Windows.Forms.Label()
        Me.txt2AxisHorizontal = New System.Windows.Forms.TextBox()
        Me.lbl2AxisVerticalAxisLabels = New System.Windows.Forms.GroupBox()
        Me.lblArrowVert = New System.Windows.Forms.Label()
        Me.rdo2AxisVerticalHighIsNotGood = New System.Windows.Forms.RadioButton()
        Me.rdo2AxisVerticalHighIsGood = New System.Windows.Forms.RadioButton()
        Me.txt2AxisVerticalBottom = New System.Windows.Forms.TextBox()
        Me.txt2AxisVerticalTop = New System.Windows.Forms.TextBox()
        Me.lbl2AxisVerticalSecondary = New System.Windows.Forms.Label()
        Me.txt2AxisVertical = New System.Windows.Forms.TextBox()
        Me.lbl2AxisVerticalPrimary = New System.Windows.Forms.Label()
        Me.lbl2AxisMarkers = New System.Windows.Forms.Label()
        Me.pnlSegmented = New System.Windows.Forms.Panel()
        Me.btnsegmentedMarker3_2 = New System.Windows.Forms.Button()
        Me.rdoMarkerQuadrants = New System.Windows.Forms.RadioButton()
        Me.rdoMarkerBands = New System.Windows.Forms.RadioButton()
        Me.btnSegmentedMarker4 = New System.Windows.Forms.Button()
        Me.btnsegmentedMarker3 = New System.Windows.Forms.Button()
        Me.btnSegmentedMarker2 = New System.Windows.Forms.Button()
        Me.btnSegmentedMarker1 = New System.Windows.Forms.Button()
        Me.lblSegmentedHorizontalAxislabels = New System.Windows.Forms.GroupBox()
        Me.rdoSegmentedHorizontalHighIsGood = New System.Windows.Forms.RadioButton()
        Me.rdoSegmentedHorizontalhighIsNotGood = New System.Windows.Forms.RadioButton()
        Me.txtSegmentedHorizontalRight = New System.Windows.Forms.TextBox()
        Me.txtSegmentedHorizontalLeft = New System.Windows.Forms.TextBox()
        Me.lblSegmentedHorizontalSecondary = New System.Windows.Forms.Label()
        Me.lblSegmentedHorizontalPrimary = New System.Windows.Forms.Label()
        Me.txtSegmentedHorizontal = New System.Windows.Forms.TextBox()
        Me.lblSegmentedMarkers = New System.Windows.Forms.Label()
        Me.lblSegmentedVerticalAxisLabels = New System.Windows.Forms.GroupBox()
        Me.rdoSegmentedVerticalHighIsNotGood = New System.Windows.Forms.RadioButton()
        Me.rdoSegmentedVerticalHighIsGood = New System.Windows.Forms.RadioButton()
        Me.txtSegmentedVerticalBottom = New System.Windows.Forms.TextBox()
        Me.txtSegmentedVerticalTop = New System.Windows.Forms.TextBox()
        Me.lblSegmentedVerticalSecondary = New System.Windows.Forms.Label()
        Me.txtSegmentedVertical = New System.Windows.Forms.TextBox()
        Me.lblSegmentedVerticalPrimary = New System.Windows.Forms.Label()
        Me.pnlQuadrants = New System.Windows.Forms.Panel()
        Me.lblMarkerQuadrants = New System.Windows.Forms.Label()
        Me.btnQuadrantMarker4 = New System.Windows.Forms.Button()
        Me.btnQuadrantMarker3 = New System.Windows.Forms.Button()
        Me.btnQuadrantMarker2 = New System.Windows.Forms.Button()
        Me.btnQuadrantMarker1 = New System.Windows.Forms.Button()
        Me.lblQuadrantMarkers = New System.Windows.Forms.Label()
        Me.txtQuadrant4 = New System.Windows.Forms.TextBox()
        Me.txtQuadrant3 = New System.Windows.Forms.TextBox()
        Me.lblQuadrant4 = New System.Windows.Forms.Label()
        Me.lblQuadrant3 = New System.Windows.Forms.Label()
        Me.txtQuadrant2 = New System.Windows.Forms.TextBox()
        Me.txtQuadrant1 = New System.Windows.Forms.TextBox()
        Me.lblQuadrant2 = New System.Windows.Forms.Label()
        Me.lblQuadrant1 = New System.Windows.Forms.Label()
        Me.lblQuadrants = New System.Windows.Forms.Label()
        Me.mnuIcons = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.lbl2AxisTop = New System.Windows.Forms.Label()
        Me.lblSegmentedTop = New System.Windows.Forms.Label()
        Me.lblQuadrantsTop = New System.Windows.Forms.Label()
        Me.ttpConfigure = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnl2Axis.SuspendLayout()
        Me.lbl2AxisHorizontalAxisLabels.SuspendLayout()
        Me.lbl2AxisVerticalAxisLabels.SuspendLayout()
        Me.pnlSegmented.SuspendLayout()
        Me.lblSegmentedHorizontalAxislabels.SuspendLayout()
        Me.lblSegmentedVerticalAxisLabels.SuspendLayout()
        Me.pnlQuadrants.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(337, 434)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Done"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'txtViewname
        '
        Me.txtViewname.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtViewname.Location = New System.Drawing.Point(120, 16)
        Me.txtViewname.Name = "txtViewname"
        Me.txtViewname.Size = New System.Drawing.Size(363, 20)
        Me.txtViewname.TabIndex = 0
        '
        'lblViewName
        '
        Me.lblViewName.AutoSize = True
        Me.lblViewName.Location = New System.Drawing.Point(14, 19)
        Me.lblViewName.Name = "lblViewName"
        Me.lblViewName.Size = New System.Drawing.Size(61, 13)
        Me.lblViewName.TabIndex = 2
        Me.lblViewName.Text = "View Name"
        '
        'cboTemplate
        '
        Me.cboTemplate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTemplate.FormattingEnabled = True
        Me.cboTemplate.Location = New System.Drawing.Point(120, 48)
        Me.cboTemplate.Name = "cboTemplate"
        Me.cboTemplate.Size = New System.Drawing.Size(363, 21)
        Me.cboTemplate.TabIndex = 1
        '
        'lblViewTemplate
        '
        Me.lblViewTemplate.AutoSize = True
        Me.lblViewTemplate.Location = New System.Drawing.Point(14, 51)
        Me.lblViewTemplate.Name = "lblViewTemplate"
        Me.lblViewTemplate.Size = New System.Drawing.Size(77, 13)
        Me.lblViewTemplate.TabIndex = 4
        Me.lblViewTemplate.Text = "View Template"
        '
        'lblViewType
        '
        Me.lblViewType.AutoSize = True
        Me.lblViewType.Location = New System.Drawing.Point(14, 88)
        Me.lblViewType.Name = "lblViewType"
        Me.lblViewType.Size = New System.Drawing.Size(57, 13)
        Me.lblViewType.TabIndex = 5
        Me.lblViewType.Text = "View Type"
        '
        'rdo2Axis
        '
        Me.rdo2Axis.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rdo2Axis.Location = New System.Drawing.Point(120, 80)
        Me.rdo2Axis.Name = "rdo2Axis"
        Me.rdo2Axis.Size = New System.Drawing.Size(42, 28)
        Me.rdo2Axis.TabIndex = 6
        Me.rdo2Axis.TabStop = True
        Me.rdo2Axis.UseVisualStyleBackColor = True
        '
        'rdoSegmented
        '
        Me.rdoSegmented.Location = New System.Drawing.Point(223, 81)
        Me.rdoSegmented.Name = "rdoSegmented"
        Me.rdoSegmented.Size = New System.Drawing.Size(42, 28)
        Me.rdoSegmented.TabIndex = 7
        Me.rdoSegmented.TabStop = True
        Me.rdoSegmented.UseVisualStyleBackColor = True
        '
        'rdoQuadrants
        '
        Me.rdoQuadrants.Location = New System.Drawing.Point(367, 81)
        Me.rdoQuadrants.Name = "rdoQuadrants"
        Me.rdoQuadrants.Size = New System.Drawing.Size(42, 28)
        Me.rdoQuadrants.TabIndex = 8
        Me.rdoQuadrants.TabStop = True
        Me.rdoQuadrants.Text = "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.rdoQuadrants.UseVisualStyleBackColor = True
        '
        'lblSeparator2
        '
        Me.lblSeparator2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSeparator2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator2.Location = New System.Drawing.Point(4, 112)
        Me.lblSeparator2.Name = "lblSeparator2"
        Me.lblSeparator2.Size = New System.Drawing.Size(479, 2)
        Me.lblSeparator2.TabIndex = 9
        '
        'pnl2Axis
        '
        Me.pnl2Axis.Controls.Add(Me.btn2AxisMarker4)
        Me.pnl2Axis.Controls.Add(Me.btn2AxisMarker3)
        Me.pnl2Axis.Controls.Add(Me.btn2AxisMarker2)
        Me.pnl2Axis.Controls.Add(Me.btn2AxisMarker1)
        Me.pnl2Axis.Controls.Add(Me.lbl2AxisHorizontalAxisLabels)
        Me.pnl2Axis.Controls.Add(Me.lbl2AxisVerticalAxisLabels)
        Me.pnl2Axis.Controls.Add(Me.lbl2AxisMarkers)
        Me.pnl2Axis.Location = New System.Drawing.Point(12, 128)
        Me.pnl2Axis.Name = "pnl2Axis"
        Me.pnl2Axis.Size = New System.Drawing.Size(420, 300)
        Me.pnl2Axis.TabIndex = 10
        '
        'btn2AxisMarker4
        '
        Me.btn2AxisMarker4.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btn2AxisMarker4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btn2AxisMarker4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btn2AxisMarker4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn2AxisMarker4.Location = New System.Drawing.Point(180, 252)
        Me.btn2AxisMarker4.Name = "btn2AxisMarker4"
        Me.btn2AxisMarker4.Size = New System.Drawing.Size(18, 18)
        Me.btn2AxisMarker4.TabIndex = 44
        Me.btn2AxisMarker4.UseVisualStyleBackColor = True
        '
        'btn2AxisMarker3
        '
        Me.btn2AxisMarker3.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btn2AxisMarker3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btn2AxisMarker3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btn2AxisMarker3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn2AxisMarker3.Location = New System.Drawing.Point(156, 252)
        Me.btn2AxisMarker3.Name = "btn2AxisMarker3"
        Me.btn2AxisMarker3.Size = New System.Drawing.Size(18, 18)
        Me.btn2AxisMarker3.TabIndex = 43
        Me.btn2AxisMarker3.UseVisualStyleBackColor = True
        '
        'btn2AxisMarker2
        '
        Me.btn2AxisMarker2.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btn2AxisMarker2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btn2AxisMarker2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btn2AxisMarker2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn2AxisMarker2.Location = New System.Drawing.Point(132, 252)
        Me.btn2AxisMarker2.Name = "btn2AxisMarker2"
        Me.btn2AxisMarker2.Size = New System.Drawing.Size(18, 18)
        Me.btn2AxisMarker2.TabIndex = 42
        Me.btn2AxisMarker2.UseVisualStyleBackColor = True
        '
        'btn2AxisMarker1
        '
        Me.btn2AxisMarker1.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btn2AxisMarker1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btn2AxisMarker1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btn2AxisMarker1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn2AxisMarker1.Location = New System.Drawing.Point(108, 252)
        Me.btn2AxisMarker1.Name = "btn2AxisMarker1"
        Me.btn2AxisMarker1.Size = New System.Drawing.Size(18, 18)
        Me.btn2AxisMarker1.TabIndex = 41
        Me.btn2AxisMarker1.UseVisualStyleBackColor = True
        '
        'lbl2AxisHorizontalAxisLabels
        '
        Me.lbl2AxisHorizontalAxisLabels.Controls.Add(Me.lblArrowHoriz)
        Me.lbl2AxisHorizontalAxisLabels.Controls.Add(Me.rdo2AxisHorizontalHighIsGood)
        Me.lbl2AxisHorizontalAxisLabels.Controls.Add(Me.rdo2AxisHorizontalHighIsNotGood)
        Me.lbl2AxisHorizontalAxisLabels.Controls.Add(Me.txt2AxisHorizontalRight)
        Me.lbl2AxisHorizontalAxisLabels.Controls.Add(Me.txt2AxisHorizontalLeft)
        Me.lbl2AxisHorizontalAxisLabels.Controls.Add(Me.lbl2AxisHorizontalSecondary)
        Me.lbl2AxisHorizontalAxisLabels.Controls.Add(Me.lbl2AxisHorizontalPrimary)
        Me.lbl2AxisHorizontalAxisLabels.Controls.Add(Me.txt2AxisHorizontal)
        Me.lbl2AxisHorizontalAxisLabels.Location = New System.Drawing.Point(8, 136)
        Me.lbl2AxisHorizontalAxisLabels.Name = "lbl2AxisHorizontalAxisLabels"
        Me.lbl2AxisHorizontalAxisLabels.Size = New System.Drawing.Size(408, 108)
        Me.lbl2AxisHorizontalAxisLabels.TabIndex = 1
        Me.lbl2AxisHorizontalAxisLabels.TabStop = False
        Me.lbl2AxisHorizontalAxisLabels.Text = "Horizontal Axis Labels"
        '
        'lblArrowHoriz
        '
        Me.lblArrowHoriz.AutoSize = True
        Me.lblArrowHoriz.Location = New System.Drawing.Point(97, 84)
        Me.lblArrowHoriz.Name = "lblArrowHoriz"
        Me.lblArrowHoriz.Size = New System.Drawing.Size(37, 13)
        Me.lblArrowHoriz.TabIndex = 19
        Me.lblArrowHoriz.Text = "Arrow:"
        '
        'rdo2AxisHorizontalHighIsGood
        '
        Me.rdo2AxisHorizontalHighIsGood.Location = New System.Drawing.Point(220, 83)
        Me.rdo2AxisHorizontalHighIsGood.Name = "rdo2AxisHorizontalHighIsGood"
        Me.rdo2AxisHorizontalHighIsGood.Size = New System.Drawing.Size(31, 14)
        Me.rdo2AxisHorizontalHighIsGood.TabIndex = 18
        Me.rdo2AxisHorizontalHighIsGood.TabStop = True
        Me.rdo2AxisHorizontalHighIsGood.UseVisualStyleBackColor = True
        '
        'rdo2AxisHorizontalHighIsNotGood
        '
        Me.rdo2AxisHorizontalHighIsNotGood.Location = New System.Drawing.Point(177, 83)
        Me.rdo2AxisHorizontalHighIsNotGood.Name = "rdo2AxisHorizontalHighIsNotGood"
        Me.rdo2AxisHorizontalHighIsNotGood.Size = New System.Drawing.Size(31, 14)
        Me.rdo2AxisHorizontalHighIsNotGood.TabIndex = 17
        Me.rdo2AxisHorizontalHighIsNotGood.TabStop = True
        Me.rdo2AxisHorizontalHighIsNotGood.UseVisualStyleBackColor = True
        '
        'txt2AxisHorizontalRight
        '
        Me.txt2AxisHorizontalRight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt2AxisHorizontalRight.Location = New System.Drawing.Point(220, 52)
        Me.txt2AxisHorizontalRight.Name = "txt2AxisHorizontalRight"
        Me.txt2AxisHorizontalRight.Size = New System.Drawing.Size(108, 20)
        Me.txt2AxisHorizontalRight.TabIndex = 2
        '
        'txt2AxisHorizontalLeft
        '
        Me.txt2AxisHorizontalLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt2AxisHorizontalLeft.Location = New System.Drawing.Point(100, 52)
        Me.txt2AxisHorizontalLeft.Name = "txt2AxisHorizontalLeft"
        Me.txt2AxisHorizontalLeft.Size = New System.Drawing.Size(108, 20)
        Me.txt2AxisHorizontalLeft.TabIndex = 1
        '
        'lbl2AxisHorizontalSecondary
        '
        Me.lbl2AxisHorizontalSecondary.AutoSize = True
        Me.lbl2AxisHorizontalSecondary.Location = New System.Drawing.Point(16, 58)
        Me.lbl2AxisHorizontalSecondary.Name = "lbl2AxisHorizontalSecondary"
        Me.lbl2AxisHorizontalSecondary.Size = New System.Drawing.Size(61, 13)
        Me.lbl2AxisHorizontalSecondary.TabIndex = 11
        Me.lbl2AxisHorizontalSecondary.Text = "Secondary:"
        '
        'lbl2AxisHorizontalPrimary
        '
        Me.lbl2AxisHorizontalPrimary.AutoSize = True
        Me.lbl2AxisHorizontalPrimary.Location = New System.Drawing.Point(16, 27)
        Me.lbl2AxisHorizontalPrimary.Name = "lbl2AxisHorizontalPrimary"
        Me.lbl2AxisHorizontalPrimary.Size = New System.Drawing.Size(44, 13)
        Me.lbl2AxisHorizontalPrimary.TabIndex = 10
        Me.lbl2AxisHorizontalPrimary.Text = "Primary:"
        '
        'txt2AxisHorizontal
        '
        Me.txt2AxisHorizontal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt2AxisHorizontal.Location = New System.Drawing.Point(100, 24)
        Me.txt2AxisHorizontal.Name = "txt2AxisHorizontal"
        Me.txt2AxisHorizontal.Size = New System.Drawing.Size(228, 20)
        Me.txt2AxisHorizontal.TabIndex = 0
        '
        'lbl2AxisVerticalAxisLabels
        '
        Me.lbl2AxisVerticalAxisLabels.Controls.Add(Me.lblArrowVert)
        Me.lbl2AxisVerticalAxisLabels.Controls.Add(Me.rdo2AxisVerticalHighIsNotGood)
        Me.lbl2AxisVerticalAxisLabels.Controls.Add(Me.rdo2AxisVerticalHighIsGood)
        Me.lbl2AxisVerticalAxisLabels.Controls.Add(Me.txt2AxisVerticalBottom)
        Me.lbl2AxisVerticalAxisLabels.Controls.Add(Me.txt2AxisVerticalTop)
        Me.lbl2AxisVerticalAxisLabels.Controls.Add(Me.lbl2AxisVerticalSecondary)
        Me.lbl2AxisVerticalAxisLabels.Controls.Add(Me.txt2AxisVertical)
        Me.lbl2AxisVerticalAxisLabels.Controls.Add(Me.lbl2AxisVerticalPrimary)
        Me.lbl2AxisVerticalAxisLabels.Location = New System.Drawing.Point(8, 8)
        Me.lbl2AxisVerticalAxisLabels.Name = "lbl2AxisVerticalAxisLabels"
        Me.lbl2AxisVerticalAxisLabels.Size = New System.Drawing.Size(408, 116)
        Me.lbl2AxisVerticalAxisLabels.TabIndex = 19
        Me.lbl2AxisVerticalAxisLabels.TabStop = False
        Me.lbl2AxisVerticalAxisLabels.Text = "Vertical Axis Labels"
        '
        'lblArrowVert
        '
        Me.lblArrowVert.AutoSize = True
        Me.lblArrowVert.Location = New System.Drawing.Point(266, 74)
        Me.lblArrowVert.Name = "lblArrowVert"
        Me.lblArrowVert.Size = New System.Drawing.Size(37, 13)
        Me.lblArrowVert.TabIndex = 17
        Me.lblArrowVert.Text = "Arrow:"
        '
        'rdo2AxisVerticalHighIsNotGood
        '
        Me.rdo2AxisVerticalHighIsNotGood.Location = New System.Drawing.Point(356, 71)
        Me.rdo2AxisVerticalHighIsNotGood.Name = "rdo2AxisVerticalHighIsNotGood"
        Me.rdo2AxisVerticalHighIsNotGood.Size = New System.Drawing.Size(22, 17)
        Me.rdo2AxisVerticalHighIsNotGood.TabIndex = 16
        Me.rdo2AxisVerticalHighIsNotGood.TabStop = True
        Me.rdo2AxisVerticalHighIsNotGood.UseVisualStyleBackColor = True
        '
        'rdo2AxisVerticalHighIsGood
        '
        Me.rdo2AxisVerticalHighIsGood.Location = New System.Drawing.Point(323, 71)
        Me.rdo2AxisVerticalHighIsGood.Name = "rdo2AxisVerticalHighIsGood"
        Me.rdo2AxisVerticalHighIsGood.Size = New System.Drawing.Size(22, 17)
        Me.rdo2AxisVerticalHighIsGood.TabIndex = 15
        Me.rdo2AxisVerticalHighIsGood.TabStop = True
        Me.rdo2AxisVerticalHighIsGood.UseVisualStyleBackColor = True
        '
        'txt2AxisVerticalBottom
        '
        Me.txt2AxisVerticalBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt2AxisVerticalBottom.Location = New System.Drawing.Point(100, 88)
        Me.txt2AxisVerticalBottom.Name = "txt2AxisVerticalBottom"
        Me.txt2AxisVerticalBottom.Size = New System.Drawing.Size(108, 20)
        Me.txt2AxisVerticalBottom.TabIndex = 2
        '
        'txt2AxisVerticalTop
        '
        Me.txt2AxisVerticalTop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt2AxisVerticalTop.Location = New System.Drawing.Point(100, 60)
        Me.txt2AxisVerticalTop.Name = "txt2AxisVerticalTop"
        Me.txt2AxisVerticalTop.Size = New System.Drawing.Size(108, 20)
        Me.txt2AxisVerticalTop.TabIndex = 1
        '
        'lbl2AxisVerticalSecondary
        '
        Me.lbl2AxisVerticalSecondary.AutoSize = True
        Me.lbl2AxisVerticalSecondary.Location = New System.Drawing.Point(16, 64)
        Me.lbl2AxisVerticalSecondary.Name = "lbl2AxisVerticalSecondary"
        Me.lbl2AxisVerticalSecondary.Size = New System.Drawing.Size(61, 13)
        Me.lbl2AxisVerticalSecondary.TabIndex = 5
        Me.lbl2AxisVerticalSecondary.Text = "Secondary:"
        '
        'txt2AxisVertical
        '
        Me.txt2AxisVertical.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txt2AxisVertical.Location = New System.Drawing.Point(100, 28)
        Me.txt2AxisVertical.Name = "txt2AxisVertical"
        Me.txt2AxisVertical.Size = New System.Drawing.Size(228, 20)
        Me.txt2AxisVertical.TabIndex = 0
        '
        'lbl2AxisVerticalPrimary
        '
        Me.lbl2AxisVerticalPrimary.AutoSize = True
        Me.lbl2AxisVerticalPrimary.Location = New System.Drawing.Point(16, 32)
        Me.lbl2AxisVerticalPrimary.Name = "lbl2AxisVerticalPrimary"
        Me.lbl2AxisVerticalPrimary.Size = New System.Drawing.Size(44, 13)
        Me.lbl2AxisVerticalPrimary.TabIndex = 3
        Me.lbl2AxisVerticalPrimary.Text = "Primary:"
        '
        'lbl2AxisMarkers
        '
        Me.lbl2AxisMarkers.AutoSize = True
        Me.lbl2AxisMarkers.Location = New System.Drawing.Point(24, 257)
        Me.lbl2AxisMarkers.Name = "lbl2AxisMarkers"
        Me.lbl2AxisMarkers.Size = New System.Drawing.Size(45, 13)
        Me.lbl2AxisMarkers.TabIndex = 14
        Me.lbl2AxisMarkers.Text = "Markers"
        '
        'pnlSegmented
        '
        Me.pnlSegmented.Controls.Add(Me.btnsegmentedMarker3_2)
        Me.pnlSegmented.Controls.Add(Me.rdoMarkerQuadrants)
        Me.pnlSegmented.Controls.Add(Me.rdoMarkerBands)
        Me.pnlSegmented.Controls.Add(Me.btnSegmentedMarker4)
        Me.pnlSegmented.Controls.Add(Me.btnsegmentedMarker3)
        Me.pnlSegmented.Controls.Add(Me.btnSegmentedMarker2)
        Me.pnlSegmented.Controls.Add(Me.btnSegmentedMarker1)
        Me.pnlSegmented.Controls.Add(Me.lblSegmentedHorizontalAxislabels)
        Me.pnlSegmented.Controls.Add(Me.lblSegmentedMarkers)
        Me.pnlSegmented.Controls.Add(Me.lblSegmentedVerticalAxisLabels)
        Me.pnlSegmented.Location = New System.Drawing.Point(12, 124)
        Me.pnlSegmented.Name = "pnlSegmented"
        Me.pnlSegmented.Size = New System.Drawing.Size(468, 304)
        Me.pnlSegmented.TabIndex = 11
        '
        'btnsegmentedMarker3_2
        '
        Me.btnsegmentedMarker3_2.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnsegmentedMarker3_2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnsegmentedMarker3_2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnsegmentedMarker3_2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnsegmentedMarker3_2.Location = New System.Drawing.Point(211, 268)
        Me.btnsegmentedMarker3_2.Name = "btnsegmentedMarker3_2"
        Me.btnsegmentedMarker3_2.Size = New System.Drawing.Size(18, 18)
        Me.btnsegmentedMarker3_2.TabIndex = 44
        Me.btnsegmentedMarker3_2.UseVisualStyleBackColor = True
        '
        'rdoMarkerQuadrants
        '
        Me.rdoMarkerQuadrants.AutoSize = True
        Me.rdoMarkerQuadrants.Location = New System.Drawing.Point(99, 269)
        Me.rdoMarkerQuadrants.Name = "rdoMarkerQuadrants"
        Me.rdoMarkerQuadrants.Size = New System.Drawing.Size(74, 17)
        Me.rdoMarkerQuadrants.TabIndex = 43
        Me.rdoMarkerQuadrants.TabStop = True
        Me.rdoMarkerQuadrants.Text = "Quadrants"
        Me.rdoMarkerQuadrants.UseVisualStyleBackColor = True
        '
        'rdoMarkerBands
        '
        Me.rdoMarkerBands.AutoSize = True
        Me.rdoMarkerBands.Checked = True
        Me.rdoMarkerBands.Location = New System.Drawing.Point(99, 242)
        Me.rdoMarkerBands.Name = "rdoMarkerBands"
        Me.rdoMarkerBands.Size = New System.Drawing.Size(55, 17)
        Me.rdoMarkerBands.TabIndex = 42
        Me.rdoMarkerBands.TabStop = True
        Me.rdoMarkerBands.Text = "Bands"
        Me.rdoMarkerBands.UseVisualStyleBackColor = True
        '
        'btnSegmentedMarker4
        '
        Me.btnSegmentedMarker4.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnSegmentedMarker4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnSegmentedMarker4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnSegmentedMarker4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSegmentedMarker4.Location = New System.Drawing.Point(235, 268)
        Me.btnSegmentedMarker4.Name = "btnSegmentedMarker4"
        Me.btnSegmentedMarker4.Size = New System.Drawing.Size(18, 18)
        Me.btnSegmentedMarker4.TabIndex = 41
        Me.btnSegmentedMarker4.UseVisualStyleBackColor = True
        '
        'btnsegmentedMarker3
        '
        Me.btnsegmentedMarker3.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnsegmentedMarker3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnsegmentedMarker3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnsegmentedMarker3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnsegmentedMarker3.Location = New System.Drawing.Point(259, 241)
        Me.btnsegmentedMarker3.Name = "btnsegmentedMarker3"
        Me.btnsegmentedMarker3.Size = New System.Drawing.Size(18, 18)
        Me.btnsegmentedMarker3.TabIndex = 40
        Me.btnsegmentedMarker3.UseVisualStyleBackColor = True
        '
        'btnSegmentedMarker2
        '
        Me.btnSegmentedMarker2.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnSegmentedMarker2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnSegmentedMarker2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnSegmentedMarker2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSegmentedMarker2.Location = New System.Drawing.Point(235, 241)
        Me.btnSegmentedMarker2.Name = "btnSegmentedMarker2"
        Me.btnSegmentedMarker2.Size = New System.Drawing.Size(18, 18)
        Me.btnSegmentedMarker2.TabIndex = 39
        Me.btnSegmentedMarker2.UseVisualStyleBackColor = True
        '
        'btnSegmentedMarker1
        '
        Me.btnSegmentedMarker1.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnSegmentedMarker1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnSegmentedMarker1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnSegmentedMarker1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSegmentedMarker1.Location = New System.Drawing.Point(211, 241)
        Me.btnSegmentedMarker1.Name = "btnSegmentedMarker1"
        Me.btnSegmentedMarker1.Size = New System.Drawing.Size(18, 18)
        Me.btnSegmentedMarker1.TabIndex = 38
        Me.btnSegmentedMarker1.UseVisualStyleBackColor = True
        '
        'lblSegmentedHorizontalAxislabels
        '
        Me.lblSegmentedHorizontalAxislabels.Controls.Add(Me.rdoSegmentedHorizontalHighIsGood)
        Me.lblSegmentedHorizontalAxislabels.Controls.Add(Me.rdoSegmentedHorizontalhighIsNotGood)
        Me.lblSegmentedHorizontalAxislabels.Controls.Add(Me.txtSegmentedHorizontalRight)
        Me.lblSegmentedHorizontalAxislabels.Controls.Add(Me.txtSegmentedHorizontalLeft)
        Me.lblSegmentedHorizontalAxislabels.Controls.Add(Me.lblSegmentedHorizontalSecondary)
        Me.lblSegmentedHorizontalAxislabels.Controls.Add(Me.lblSegmentedHorizontalPrimary)
        Me.lblSegmentedHorizontalAxislabels.Controls.Add(Me.txtSegmentedHorizontal)
        Me.lblSegmentedHorizontalAxislabels.Location = New System.Drawing.Point(7, 140)
        Me.lblSegmentedHorizontalAxislabels.Name = "lblSegmentedHorizontalAxislabels"
        Me.lblSegmentedHorizontalAxislabels.Size = New System.Drawing.Size(452, 88)
        Me.lblSegmentedHorizontalAxislabels.TabIndex = 37
        Me.lblSegmentedHorizontalAxislabels.TabStop = False
        Me.lblSegmentedHorizontalAxislabels.Text = "Horizontal Axis Labels"
        '
        'rdoSegmentedHorizontalHighIsGood
        '
        Me.rdoSegmentedHorizontalHighIsGood.AutoSize = True
        Me.rdoSegmentedHorizontalHighIsGood.Location = New System.Drawing.Point(221, 12)
        Me.rdoSegmentedHorizontalHighIsGood.Name = "rdoSegmentedHorizontalHighIsGood"
        Me.rdoSegmentedHorizontalHighIsGood.Size = New System.Drawing.Size(102, 17)
        Me.rdoSegmentedHorizontalHighIsGood.TabIndex = 35
        Me.rdoSegmentedHorizontalHighIsGood.TabStop = True
        Me.rdoSegmentedHorizontalHighIsGood.Text = "Sets high priority"
        Me.rdoSegmentedHorizontalHighIsGood.UseVisualStyleBackColor = True
        '
        'rdoSegmentedHorizontalhighIsNotGood
        '
        Me.rdoSegmentedHorizontalhighIsNotGood.AutoSize = True
        Me.rdoSegmentedHorizontalhighIsNotGood.Location = New System.Drawing.Point(92, 12)
        Me.rdoSegmentedHorizontalhighIsNotGood.Name = "rdoSegmentedHorizontalhighIsNotGood"
        Me.rdoSegmentedHorizontalhighIsNotGood.Size = New System.Drawing.Size(102, 17)
        Me.rdoSegmentedHorizontalhighIsNotGood.TabIndex = 34
        Me.rdoSegmentedHorizontalhighIsNotGood.TabStop = True
        Me.rdoSegmentedHorizontalhighIsNotGood.Text = "Sets high priority"
        Me.rdoSegmentedHorizontalhighIsNotGood.UseVisualStyleBackColor = True
        '
        'txtSegmentedHorizontalRight
        '
        Me.txtSegmentedHorizontalRight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSegmentedHorizontalRight.Location = New System.Drawing.Point(231, 58)
        Me.txtSegmentedHorizontalRight.Name = "txtSegmentedHorizontalRight"
        Me.txtSegmentedHorizontalRight.Size = New System.Drawing.Size(147, 20)
        Me.txtSegmentedHorizontalRight.TabIndex = 30
        '
        'txtSegmentedHorizontalLeft
        '
        Me.txtSegmentedHorizontalLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSegmentedHorizontalLeft.Location = New System.Drawing.Point(101, 58)
        Me.txtSegmentedHorizontalLeft.Name = "txtSegmentedHorizontalLeft"
        Me.txtSegmentedHorizontalLeft.Size = New System.Drawing.Size(147, 20)
        Me.txtSegmentedHorizontalLeft.TabIndex = 29
        '
        'lblSegmentedHorizontalSecondary
        '
        Me.lblSegmentedHorizontalSecondary.AutoSize = True
        Me.lblSegmentedHorizontalSecondary.Location = New System.Drawing.Point(4, 61)
        Me.lblSegmentedHorizontalSecondary.Name = "lblSegmentedHorizontalSecondary"
        Me.lblSegmentedHorizontalSecondary.Size = New System.Drawing.Size(61, 13)
        Me.lblSegmentedHorizontalSecondary.TabIndex = 28
        Me.lblSegmentedHorizontalSecondary.Text = "Secondary:"
        '
        'lblSegmentedHorizontalPrimary
        '
        Me.lblSegmentedHorizontalPrimary.AutoSize = True
        Me.lblSegmentedHorizontalPrimary.Location = New System.Drawing.Point(4, 33)
        Me.lblSegmentedHorizontalPrimary.Name = "lblSegmentedHorizontalPrimary"
        Me.lblSegmentedHorizontalPrimary.Size = New System.Drawing.Size(44, 13)
        Me.lblSegmentedHorizontalPrimary.TabIndex = 27
        Me.lblSegmentedHorizontalPrimary.Text = "Primary:"
        '
        'txtSegmentedHorizontal
        '
        Me.txtSegmentedHorizontal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSegmentedHorizontal.Location = New System.Drawing.Point(101, 30)
        Me.txtSegmentedHorizontal.Name = "txtSegmentedHorizontal"
        Me.txtSegmentedHorizontal.Size = New System.Drawing.Size(277, 20)
        Me.txtSegmentedHorizontal.TabIndex = 26
        '
        'lblSegmentedMarkers
        '
        Me.lblSegmentedMarkers.AutoSize = True
        Me.lblSegmentedMarkers.Location = New System.Drawing.Point(11, 244)
        Me.lblSegmentedMarkers.Name = "lblSegmentedMarkers"
        Me.lblSegmentedMarkers.Size = New System.Drawing.Size(45, 13)
        Me.lblSegmentedMarkers.TabIndex = 31
        Me.lblSegmentedMarkers.Text = "Markers"
        '
        'lblSegmentedVerticalAxisLabels
        '
        Me.lblSegmentedVerticalAxisLabels.Controls.Add(Me.rdoSegmentedVerticalHighIsNotGood)
        Me.lblSegmentedVerticalAxisLabels.Controls.Add(Me.rdoSegmentedVerticalHighIsGood)
        Me.lblSegmentedVerticalAxisLabels.Controls.Add(Me.txtSegmentedVerticalBottom)
        Me.lblSegmentedVerticalAxisLabels.Controls.Add(Me.txtSegmentedVerticalTop)
        Me.lblSegmentedVerticalAxisLabels.Controls.Add(Me.lblSegmentedVerticalSecondary)
        Me.lblSegmentedVerticalAxisLabels.Controls.Add(Me.txtSegmentedVertical)
        Me.lblSegmentedVerticalAxisLabels.Controls.Add(Me.lblSegmentedVerticalPrimary)
        Me.lblSegmentedVerticalAxisLabels.Location = New System.Drawing.Point(8, 7)
        Me.lblSegmentedVerticalAxisLabels.Name = "lblSegmentedVerticalAxisLabels"
        Me.lblSegmentedVerticalAxisLabels.Size = New System.Drawing.Size(451, 124)
        Me.lblSegmentedVerticalAxisLabels.TabIndex = 36
        Me.lblSegmentedVerticalAxisLabels.TabStop = False
        Me.lblSegmentedVerticalAxisLabels.Text = "Vertical Axis Labels"
        '
        'rdoSegmentedVerticalHighIsNotGood
        '
        Me.rdoSegmentedVerticalHighIsNotGood.AutoSize = True
        Me.rdoSegmentedVerticalHighIsNotGood.Location = New System.Drawing.Point(269, 98)
        Me.rdoSegmentedVerticalHighIsNotGood.Name = "rdoSegmentedVerticalHighIsNotGood"
        Me.rdoSegmentedVerticalHighIsNotGood.Size = New System.Drawing.Size(102, 17)
        Me.rdoSegmentedVerticalHighIsNotGood.TabIndex = 33
        Me.rdoSegmentedVerticalHighIsNotGood.TabStop = True
        Me.rdoSegmentedVerticalHighIsNotGood.Text = "Sets high priority"
        Me.rdoSegmentedVerticalHighIsNotGood.UseVisualStyleBackColor = True
        '
        'rdoSegmentedVerticalHighIsGood
        '
        Me.rdoSegmentedVerticalHighIsGood.AutoSize = True
        Me.rdoSegmentedVerticalHighIsGood.Location = New System.Drawing.Point(269, 70)
        Me.rdoSegmentedVerticalHighIsGood.Name = "rdoSegmentedVerticalHighIsGood"
        Me.rdoSegmentedVerticalHighIsGood.Size = New System.Drawing.Size(102, 17)
        Me.rdoSegmentedVerticalHighIsGood.TabIndex = 32
        Me.rdoSegmentedVerticalHighIsGood.TabStop = True
        Me.rdoSegmentedVerticalHighIsGood.Text = "Sets high priority"
        Me.rdoSegmentedVerticalHighIsGood.UseVisualStyleBackColor = True
        '
        'txtSegmentedVerticalBottom
        '
        Me.txtSegmentedVerticalBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSegmentedVerticalBottom.Location = New System.Drawing.Point(100, 96)
        Me.txtSegmentedVerticalBottom.Name = "txtSegmentedVerticalBottom"
        Me.txtSegmentedVerticalBottom.Size = New System.Drawing.Size(147, 20)
        Me.txtSegmentedVerticalBottom.TabIndex = 24
        '
        'txtSegmentedVerticalTop
        '
        Me.txtSegmentedVerticalTop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSegmentedVerticalTop.Location = New System.Drawing.Point(100, 68)
        Me.txtSegmentedVerticalTop.Name = "txtSegmentedVerticalTop"
        Me.txtSegmentedVerticalTop.Size = New System.Drawing.Size(147, 20)
        Me.txtSegmentedVerticalTop.TabIndex = 23
        '
        'lblSegmentedVerticalSecondary
        '
        Me.lblSegmentedVerticalSecondary.AutoSize = True
        Me.lblSegmentedVerticalSecondary.Location = New System.Drawing.Point(8, 72)
        Me.lblSegmentedVerticalSecondary.Name = "lblSegmentedVerticalSecondary"
        Me.lblSegmentedVerticalSecondary.Size = New System.Drawing.Size(61, 13)
        Me.lblSegmentedVerticalSecondary.TabIndex = 22
        Me.lblSegmentedVerticalSecondary.Text = "Secondary:"
        '
        'txtSegmentedVertical
        '
        Me.txtSegmentedVertical.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSegmentedVertical.Location = New System.Drawing.Point(100, 36)
        Me.txtSegmentedVertical.Name = "txtSegmentedVertical"
        Me.txtSegmentedVertical.Size = New System.Drawing.Size(277, 20)
        Me.txtSegmentedVertical.TabIndex = 21
        '
        'lblSegmentedVerticalPrimary
        '
        Me.lblSegmentedVerticalPrimary.AutoSize = True
        Me.lblSegmentedVerticalPrimary.Location = New System.Drawing.Point(8, 39)
        Me.lblSegmentedVerticalPrimary.Name = "lblSegmentedVerticalPrimary"
        Me.lblSegmentedVerticalPrimary.Size = New System.Drawing.Size(44, 13)
        Me.lblSegmentedVerticalPrimary.TabIndex = 20
        Me.lblSegmentedVerticalPrimary.Text = "Primary:"
        '
        'pnlQuadrants
        '
        Me.pnlQuadrants.Controls.Add(Me.lblMarkerQuadrants)
        Me.pnlQuadrants.Controls.Add(Me.btnQuadrantMarker4)
        Me.pnlQuadrants.Controls.Add(Me.btnQuadrantMarker3)
        Me.pnlQuadrants.Controls.Add(Me.btnQuadrantMarker2)
        Me.pnlQuadrants.Controls.Add(Me.btnQuadrantMarker1)
        Me.pnlQuadrants.Controls.Add(Me.lblQuadrantMarkers)
        Me.pnlQuadrants.Controls.Add(Me.txtQuadrant4)
        Me.pnlQuadrants.Controls.Add(Me.txtQuadrant3)
        Me.pnlQuadrants.Controls.Add(Me.lblQuadrant4)
        Me.pnlQuadrants.Controls.Add(Me.lblQuadrant3)
        Me.pnlQuadrants.Controls.Add(Me.txtQuadrant2)
        Me.pnlQuadrants.Controls.Add(Me.txtQuadrant1)
        Me.pnlQuadrants.Controls.Add(Me.lblQuadrant2)
        Me.pnlQuadrants.Controls.Add(Me.lblQuadrant1)
        Me.pnlQuadrants.Controls.Add(Me.lblQuadrants)
        Me.pnlQuadrants.Location = New System.Drawing.Point(12, 123)
        Me.pnlQuadrants.Name = "pnlQuadrants"
        Me.pnlQuadrants.Size = New System.Drawing.Size(468, 308)
        Me.pnlQuadrants.TabIndex = 12
        '
        'lblMarkerQuadrants
        '
        Me.lblMarkerQuadrants.Location = New System.Drawing.Point(16, 60)
        Me.lblMarkerQuadrants.Name = "lblMarkerQuadrants"
        Me.lblMarkerQuadrants.Size = New System.Drawing.Size(43, 43)
        Me.lblMarkerQuadrants.TabIndex = 36
        '
        'btnQuadrantMarker4
        '
        Me.btnQuadrantMarker4.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnQuadrantMarker4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnQuadrantMarker4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnQuadrantMarker4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnQuadrantMarker4.Location = New System.Drawing.Point(340, 140)
        Me.btnQuadrantMarker4.Name = "btnQuadrantMarker4"
        Me.btnQuadrantMarker4.Size = New System.Drawing.Size(18, 18)
        Me.btnQuadrantMarker4.TabIndex = 35
        Me.btnQuadrantMarker4.UseVisualStyleBackColor = True
        '
        'btnQuadrantMarker3
        '
        Me.btnQuadrantMarker3.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnQuadrantMarker3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnQuadrantMarker3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnQuadrantMarker3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnQuadrantMarker3.Location = New System.Drawing.Point(340, 112)
        Me.btnQuadrantMarker3.Name = "btnQuadrantMarker3"
        Me.btnQuadrantMarker3.Size = New System.Drawing.Size(18, 18)
        Me.btnQuadrantMarker3.TabIndex = 34
        Me.btnQuadrantMarker3.UseVisualStyleBackColor = True
        '
        'btnQuadrantMarker2
        '
        Me.btnQuadrantMarker2.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnQuadrantMarker2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnQuadrantMarker2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnQuadrantMarker2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnQuadrantMarker2.Location = New System.Drawing.Point(340, 84)
        Me.btnQuadrantMarker2.Name = "btnQuadrantMarker2"
        Me.btnQuadrantMarker2.Size = New System.Drawing.Size(18, 18)
        Me.btnQuadrantMarker2.TabIndex = 33
        Me.btnQuadrantMarker2.UseVisualStyleBackColor = True
        '
        'btnQuadrantMarker1
        '
        Me.btnQuadrantMarker1.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnQuadrantMarker1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.WhiteSmoke
        Me.btnQuadrantMarker1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnQuadrantMarker1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnQuadrantMarker1.Location = New System.Drawing.Point(340, 56)
        Me.btnQuadrantMarker1.Name = "btnQuadrantMarker1"
        Me.btnQuadrantMarker1.Size = New System.Drawing.Size(18, 18)
        Me.btnQuadrantMarker1.TabIndex = 32
        Me.btnQuadrantMarker1.UseVisualStyleBackColor = True
        '
        'lblQuadrantMarkers
        '
        Me.lblQuadrantMarkers.AutoSize = True
        Me.lblQuadrantMarkers.Location = New System.Drawing.Point(328, 36)
        Me.lblQuadrantMarkers.Name = "lblQuadrantMarkers"
        Me.lblQuadrantMarkers.Size = New System.Drawing.Size(45, 13)
        Me.lblQuadrantMarkers.TabIndex = 31
        Me.lblQuadrantMarkers.Text = "Markers"
        '
        'txtQuadrant4
        '
        Me.txtQuadrant4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQuadrant4.Location = New System.Drawing.Point(108, 140)
        Me.txtQuadrant4.Name = "txtQuadrant4"
        Me.txtQuadrant4.Size = New System.Drawing.Size(212, 20)
        Me.txtQuadrant4.TabIndex = 30
        '
        'txtQuadrant3
        '
        Me.txtQuadrant3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQuadrant3.Location = New System.Drawing.Point(108, 112)
        Me.txtQuadrant3.Name = "txtQuadrant3"
        Me.txtQuadrant3.Size = New System.Drawing.Size(212, 20)
        Me.txtQuadrant3.TabIndex = 29
        '
        'lblQuadrant4
        '
        Me.lblQuadrant4.AutoSize = True
        Me.lblQuadrant4.Location = New System.Drawing.Point(80, 144)
        Me.lblQuadrant4.Name = "lblQuadrant4"
        Me.lblQuadrant4.Size = New System.Drawing.Size(16, 13)
        Me.lblQuadrant4.TabIndex = 28
        Me.lblQuadrant4.Text = "4:"
        '
        'lblQuadrant3
        '
        Me.lblQuadrant3.AutoSize = True
        Me.lblQuadrant3.Location = New System.Drawing.Point(80, 116)
        Me.lblQuadrant3.Name = "lblQuadrant3"
        Me.lblQuadrant3.Size = New System.Drawing.Size(16, 13)
        Me.lblQuadrant3.TabIndex = 27
        Me.lblQuadrant3.Text = "3:"
        '
        'txtQuadrant2
        '
        Me.txtQuadrant2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQuadrant2.Location = New System.Drawing.Point(108, 84)
        Me.txtQuadrant2.Name = "txtQuadrant2"
        Me.txtQuadrant2.Size = New System.Drawing.Size(212, 20)
        Me.txtQuadrant2.TabIndex = 24
        '
        'txtQuadrant1
        '
        Me.txtQuadrant1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQuadrant1.Location = New System.Drawing.Point(108, 56)
        Me.txtQuadrant1.Name = "txtQuadrant1"
        Me.txtQuadrant1.Size = New System.Drawing.Size(212, 20)
        Me.txtQuadrant1.TabIndex = 23
        '
        'lblQuadrant2
        '
        Me.lblQuadrant2.AutoSize = True
        Me.lblQuadrant2.Location = New System.Drawing.Point(80, 88)
        Me.lblQuadrant2.Name = "lblQuadrant2"
        Me.lblQuadrant2.Size = New System.Drawing.Size(16, 13)
        Me.lblQuadrant2.TabIndex = 22
        Me.lblQuadrant2.Text = "2:"
        '
        'lblQuadrant1
        '
        Me.lblQuadrant1.AutoSize = True
        Me.lblQuadrant1.Location = New System.Drawing.Point(80, 60)
        Me.lblQuadrant1.Name = "lblQuadrant1"
        Me.lblQuadrant1.Size = New System.Drawing.Size(16, 13)
        Me.lblQuadrant1.TabIndex = 20
        Me.lblQuadrant1.Text = "1:"
        '
        'lblQuadrants
        '
        Me.lblQuadrants.AutoSize = True
        Me.lblQuadrants.Location = New System.Drawing.Point(8, 24)
        Me.lblQuadrants.Name = "lblQuadrants"
        Me.lblQuadrants.Size = New System.Drawing.Size(85, 13)
        Me.lblQuadrants.TabIndex = 19
        Me.lblQuadrants.Text = "Quadrant Labels"
        '
        'mnuIcons
        '
        Me.mnuIcons.BackColor = System.Drawing.Color.White
        Me.mnuIcons.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.mnuIcons.Name = "ContextMenuIcons"
        Me.mnuIcons.Size = New System.Drawing.Size(61, 4)
        '
        'lbl2AxisTop
        '
        Me.lbl2AxisTop.AutoSize = True
        Me.lbl2AxisTop.Location = New System.Drawing.Point(168, 88)
        Me.lbl2AxisTop.Name = "lbl2AxisTop"
        Me.lbl2AxisTop.Size = New System.Drawing.Size(35, 13)
        Me.lbl2AxisTop.TabIndex = 14
        Me.lbl2AxisTop.Text = "2 Axis"
        '
        'lblSegmentedTop
        '
        Me.lblSegmentedTop.AutoSize = True
        Me.lblSegmentedTop.Location = New System.Drawing.Point(271, 88)
        Me.lblSegmentedTop.Name = "lblSegmentedTop"
        Me.lblSegmentedTop.Size = New System.Drawing.Size(61, 13)
        Me.lblSegmentedTop.TabIndex = 15
        Me.lblSegmentedTop.Text = "Segmented"
        '
        'lblQuadrantsTop
        '
        Me.lblQuadrantsTop.AutoSize = True
        Me.lblQuadrantsTop.Location = New System.Drawing.Point(415, 88)
        Me.lblQuadrantsTop.Name = "lblQuadrantsTop"
        Me.lblQuadrantsTop.Size = New System.Drawing.Size(56, 13)
        Me.lblQuadrantsTop.TabIndex = 16
        Me.lblQuadrantsTop.Text = "Quadrants"
        '
        'dlgConfigure
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(495, 475)
        Me.Controls.Add(Me.lblSeparator2)
        Me.Controls.Add(Me.lblSegmentedTop)
        Me.Controls.Add(Me.lblQuadrantsTop)
        Me.Controls.Add(Me.rdoQuadrants)
        Me.Controls.Add(Me.cboTemplate)
        Me.Controls.Add(Me.lbl2AxisTop)
        Me.Controls.Add(Me.rdoSegmented)
        Me.Controls.Add(Me.pnlQuadrants)
        Me.Controls.Add(Me.txtViewname)
        Me.Controls.Add(Me.lblViewTemplate)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.rdo2Axis)
        Me.Controls.Add(Me.pnlSegmented)
        Me.Controls.Add(Me.lblViewName)
        Me.Controls.Add(Me.pnl2Axis)
        Me.Controls.Add(Me.lblViewType)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgConfigure"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure View"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pnl2Axis.ResumeLayout(False)
        Me.pnl2Axis.PerformLayout()
        Me.lbl2AxisHorizontalAxisLabels.ResumeLayout(False)
        Me.lbl2AxisHorizontalAxisLabels.PerformLayout()
        Me.lbl2AxisVerticalAxisLabels.ResumeLayout(False)
        Me.lbl2AxisVerticalAxisLabels.PerformLayout()
        Me.pnlSegmented.ResumeLayout(False)
        Me.pnlSegmented.PerformLayout()
        Me.lblSegmentedHorizontalAxislabels.ResumeLayout(False)
        Me.lblSegmentedHorizontalAxislabels.PerformLayout()
        Me.lblSegmentedVerticalAxisLabels.ResumeLayout(False)
        Me.lblSegmentedVerticalAxisLabels.PerformLayout()
        Me.pnlQuadrants.ResumeLayout(False)
        Me.pnlQuadrants.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
        ldr.ResourceLoader.load_resources(Me)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents txtViewname As System.Windows.Forms.TextBox
    Friend WithEvents lblViewName As System.Windows.Forms.Label
    Friend WithEvents cboTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents lblViewTemplate As System.Windows.Forms.Label
    Friend WithEvents lblViewType As System.Windows.Forms.Label
    Friend WithEvents rdo2Axis As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSegmented As System.Windows.Forms.RadioButton
    Friend WithEvents rdoQuadrants As System.Windows.Forms.RadioButton
    Friend WithEvents lblSeparator2 As System.Windows.Forms.Label
    Friend WithEvents pnl2Axis As System.Windows.Forms.Panel
    Friend WithEvents txt2AxisVerticalBottom As System.Windows.Forms.TextBox
    Friend WithEvents txt2AxisVerticalTop As System.Windows.Forms.TextBox
    Friend WithEvents lbl2AxisVerticalSecondary As System.Windows.Forms.Label
    Friend WithEvents txt2AxisVertical As System.Windows.Forms.TextBox
    Friend WithEvents lbl2AxisVerticalPrimary As System.Windows.Forms.Label
    Friend WithEvents pnlSegmented As System.Windows.Forms.Panel
    Friend WithEvents pnlQuadrants As System.Windows.Forms.Panel
    Friend WithEvents lbl2AxisHorizontalSecondary As System.Windows.Forms.Label
    Friend WithEvents lbl2AxisHorizontalPrimary As System.Windows.Forms.Label
    Friend WithEvents txt2AxisHorizontal As System.Windows.Forms.TextBox
    Friend WithEvents txt2AxisHorizontalRight As System.Windows.Forms.TextBox
    Friend WithEvents txt2AxisHorizontalLeft As System.Windows.Forms.TextBox
    Friend WithEvents lbl2AxisMarkers As System.Windows.Forms.Label
    Friend WithEvents rdo2AxisVerticalHighIsNotGood As System.Windows.Forms.RadioButton
    Friend WithEvents rdo2AxisVerticalHighIsGood As System.Windows.Forms.RadioButton
    Friend WithEvents rdo2AxisHorizontalHighIsGood As System.Windows.Forms.RadioButton
    Friend WithEvents rdo2AxisHorizontalHighIsNotGood As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSegmentedHorizontalHighIsGood As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSegmentedHorizontalhighIsNotGood As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSegmentedVerticalHighIsNotGood As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSegmentedVerticalHighIsGood As System.Windows.Forms.RadioButton
    Friend WithEvents lblSegmentedMarkers As System.Windows.Forms.Label
    Friend WithEvents txtSegmentedHorizontalRight As System.Windows.Forms.TextBox
    Friend WithEvents txtSegmentedHorizontalLeft As System.Windows.Forms.TextBox
    Friend WithEvents lblSegmentedHorizontalSecondary As System.Windows.Forms.Label
    Friend WithEvents lblSegmentedHorizontalPrimary As System.Windows.Forms.Label
    Friend WithEvents txtSegmentedHorizontal As System.Windows.Forms.TextBox
    Friend WithEvents txtSegmentedVerticalBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtSegmentedVerticalTop As System.Windows.Forms.TextBox
    Friend WithEvents lblSegmentedVerticalSecondary As System.Windows.Forms.Label
    Friend WithEvents txtSegmentedVertical As System.Windows.Forms.TextBox
    Friend WithEvents lblSegmentedVerticalPrimary As System.Windows.Forms.Label
    Friend WithEvents lblQuadrantMarkers As System.Windows.Forms.Label
    Friend WithEvents txtQuadrant4 As System.Windows.Forms.TextBox
    Friend WithEvents txtQuadrant3 As System.Windows.Forms.TextBox
    Friend WithEvents lblQuadrant4 As System.Windows.Forms.Label
    Friend WithEvents lblQuadrant3 As System.Windows.Forms.Label
    Friend WithEvents txtQuadrant2 As System.Windows.Forms.TextBox
    Friend WithEvents txtQuadrant1 As System.Windows.Forms.TextBox
    Friend WithEvents lblQuadrant2 As System.Windows.Forms.Label
    Friend WithEvents lblQuadrant1 As System.Windows.Forms.Label
    Friend WithEvents lblQuadrants As System.Windows.Forms.Label
    Friend WithEvents lblSegmentedHorizontalAxislabels As System.Windows.Forms.GroupBox
    Friend WithEvents lblSegmentedVerticalAxisLabels As System.Windows.Forms.GroupBox
    Friend WithEvents lbl2AxisHorizontalAxisLabels As System.Windows.Forms.GroupBox
    Friend WithEvents lbl2AxisVerticalAxisLabels As System.Windows.Forms.GroupBox
    Friend WithEvents btnQuadrantMarker4 As System.Windows.Forms.Button
    Friend WithEvents btnQuadrantMarker3 As System.Windows.Forms.Button
    Friend WithEvents btnQuadrantMarker2 As System.Windows.Forms.Button
    Friend WithEvents btnQuadrantMarker1 As System.Windows.Forms.Button
    Friend WithEvents mnuIcons As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnSegmentedMarker1 As System.Windows.Forms.Button
    Friend WithEvents btnsegmentedMarker3 As System.Windows.Forms.Button
    Friend WithEvents btnSegmentedMarker2 As System.Windows.Forms.Button
    Friend WithEvents btn2AxisMarker4 As System.Windows.Forms.Button
    Friend WithEvents btn2AxisMarker3 As System.Windows.Forms.Button
    Friend WithEvents btn2AxisMarker2 As System.Windows.Forms.Button
    Friend WithEvents btn2AxisMarker1 As System.Windows.Forms.Button
    Friend WithEvents btnSegmentedMarker4 As System.Windows.Forms.Button
    Friend WithEvents lbl2AxisTop As System.Windows.Forms.Label
    Friend WithEvents lblSegmentedTop As System.Windows.Forms.Label
    Friend WithEvents lblQuadrantsTop As System.Windows.Forms.Label
    Friend WithEvents lblArrowVert As System.Windows.Forms.Label
    Friend WithEvents lblArrowHoriz As System.Windows.Forms.Label
    Friend WithEvents rdoMarkerQuadrants As System.Windows.Forms.RadioButton
    Friend WithEvents rdoMarkerBands As System.Windows.Forms.RadioButton
    Friend WithEvents btnsegmentedMarker3_2 As System.Windows.Forms.Button
    Friend WithEvents lblMarkerQuadrants As System.Windows.Forms.Label
    Friend WithEvents ttpConfigure As System.Windows.Forms.ToolTip

End Class
