<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditCard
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
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnPreview = New System.Windows.Forms.Button()
        Me.lblFront = New System.Windows.Forms.Label()
        Me.lblBack = New System.Windows.Forms.Label()
        Me.rdoChallenge = New System.Windows.Forms.RadioButton()
        Me.rdoImpulse = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblType = New System.Windows.Forms.Label()
        Me.cboCardType = New System.Windows.Forms.ComboBox()
        Me.pnlTextAndImage = New System.Windows.Forms.Panel()
        Me.txtPrompt = New System.Windows.Forms.TextBox()
        Me.btnIconSelect = New System.Windows.Forms.Button()
        Me.picImageSmall = New System.Windows.Forms.PictureBox()
        Me.lblPromptTextAndImage = New System.Windows.Forms.Label()
        Me.pnlImage = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtImagePrompt = New System.Windows.Forms.TextBox()
        Me.btnSelectFile = New System.Windows.Forms.Button()
        Me.picImageBig = New System.Windows.Forms.PictureBox()
        Me.pnlText = New System.Windows.Forms.Panel()
        Me.txtFocusWord = New System.Windows.Forms.TextBox()
        Me.lblFocusWord = New System.Windows.Forms.Label()
        Me.txtFocusWordPrompt = New System.Windows.Forms.TextBox()
        Me.lblPromptText = New System.Windows.Forms.Label()
        Me.pnlBack = New System.Windows.Forms.Panel()
        Me.txtDetails = New System.Windows.Forms.TextBox()
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.fdlgOpenImage = New System.Windows.Forms.OpenFileDialog()
        Me.ttipEditCard = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlTextAndImage.SuspendLayout()
        CType(Me.picImageSmall, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlImage.SuspendLayout()
        CType(Me.picImageBig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlText.SuspendLayout()
        Me.pnlBack.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(320, 332)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(167, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(4, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(74, 23)
        Me.OK_Button.TabIndex = 3
        Me.OK_Button.Text = "Save"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(86, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(77, 23)
        Me.Cancel_Button.TabIndex = 4
        Me.Cancel_Button.Text = "Cancel"
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Location = New System.Drawing.Point(16, 335)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(53, 22)
        Me.btnDelete.TabIndex = 0
        Me.btnDelete.TabStop = False
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        Me.btnDelete.Visible = False
        '
        'btnPreview
        '
        Me.btnPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPreview.Location = New System.Drawing.Point(75, 335)
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.Size = New System.Drawing.Size(66, 22)
        Me.btnPreview.TabIndex = 2
        Me.btnPreview.TabStop = False
        Me.btnPreview.Text = "Preview..."
        Me.btnPreview.UseVisualStyleBackColor = True
        Me.btnPreview.Visible = False
        '
        'lblFront
        '
        Me.lblFront.AutoSize = True
        Me.lblFront.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFront.Location = New System.Drawing.Point(13, 8)
        Me.lblFront.Name = "lblFront"
        Me.lblFront.Size = New System.Drawing.Size(37, 13)
        Me.lblFront.TabIndex = 5
        Me.lblFront.Text = "Front"
        '
        'lblBack
        '
        Me.lblBack.AutoSize = True
        Me.lblBack.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBack.Location = New System.Drawing.Point(281, 8)
        Me.lblBack.Name = "lblBack"
        Me.lblBack.Size = New System.Drawing.Size(34, 13)
        Me.lblBack.TabIndex = 6
        Me.lblBack.Text = "Back"
        '
        'rdoChallenge
        '
        Me.rdoChallenge.AutoSize = True
        Me.rdoChallenge.Location = New System.Drawing.Point(16, 282)
        Me.rdoChallenge.Name = "rdoChallenge"
        Me.rdoChallenge.Size = New System.Drawing.Size(97, 17)
        Me.rdoChallenge.TabIndex = 14
        Me.rdoChallenge.Text = "Challenge Card"
        Me.rdoChallenge.UseVisualStyleBackColor = True
        '
        'rdoImpulse
        '
        Me.rdoImpulse.AutoSize = True
        Me.rdoImpulse.Location = New System.Drawing.Point(16, 305)
        Me.rdoImpulse.Name = "rdoImpulse"
        Me.rdoImpulse.Size = New System.Drawing.Size(86, 17)
        Me.rdoImpulse.TabIndex = 15
        Me.rdoImpulse.Text = "Impulse Card"
        Me.rdoImpulse.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.lblType)
        Me.Panel1.Controls.Add(Me.cboCardType)
        Me.Panel1.Controls.Add(Me.pnlTextAndImage)
        Me.Panel1.Controls.Add(Me.pnlImage)
        Me.Panel1.Controls.Add(Me.pnlText)
        Me.Panel1.Location = New System.Drawing.Point(16, 32)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(204, 244)
        Me.Panel1.TabIndex = 13
        '
        'lblType
        '
        Me.lblType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblType.AutoSize = True
        Me.lblType.BackColor = System.Drawing.Color.White
        Me.lblType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblType.Location = New System.Drawing.Point(11, 11)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(35, 13)
        Me.lblType.TabIndex = 5
        Me.lblType.Text = "Type:"
        '
        'cboCardType
        '
        Me.cboCardType.FormattingEnabled = True
        Me.cboCardType.Items.AddRange(New Object() {"Text & Image", "Image", "Text"})
        Me.cboCardType.Location = New System.Drawing.Point(52, 11)
        Me.cboCardType.Name = "cboCardType"
        Me.cboCardType.Size = New System.Drawing.Size(138, 21)
        Me.cboCardType.TabIndex = 0
        '
        'pnlTextAndImage
        '
        Me.pnlTextAndImage.BackColor = System.Drawing.Color.White
        Me.pnlTextAndImage.Controls.Add(Me.txtPrompt)
        Me.pnlTextAndImage.Controls.Add(Me.btnIconSelect)
        Me.pnlTextAndImage.Controls.Add(Me.picImageSmall)
        Me.pnlTextAndImage.Controls.Add(Me.lblPromptTextAndImage)
        Me.pnlTextAndImage.Location = New System.Drawing.Point(6, 33)
        Me.pnlTextAndImage.Name = "pnlTextAndImage"
        Me.pnlTextAndImage.Size = New System.Drawing.Size(187, 192)
        Me.pnlTextAndImage.TabIndex = 1
        '
        'txtPrompt
        '
        Me.txtPrompt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPrompt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPrompt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrompt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.txtPrompt.Location = New System.Drawing.Point(8, 24)
        Me.txtPrompt.MaxLength = 200
        Me.txtPrompt.Multiline = True
        Me.txtPrompt.Name = "txtPrompt"
        Me.txtPrompt.Size = New System.Drawing.Size(168, 91)
        Me.txtPrompt.TabIndex = 0
        Me.txtPrompt.TabStop = False
        '
        'btnIconSelect
        '
        Me.btnIconSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnIconSelect.BackColor = System.Drawing.Color.White
        Me.btnIconSelect.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.btnIconSelect.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.btnIconSelect.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.btnIconSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnIconSelect.Location = New System.Drawing.Point(148, 160)
        Me.btnIconSelect.Name = "btnIconSelect"
        Me.btnIconSelect.Size = New System.Drawing.Size(18, 18)
        Me.btnIconSelect.TabIndex = 1
        Me.btnIconSelect.TabStop = False
        Me.btnIconSelect.UseVisualStyleBackColor = False
        '
        'picImageSmall
        '
        Me.picImageSmall.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picImageSmall.BackColor = System.Drawing.Color.White
        Me.picImageSmall.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picImageSmall.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picImageSmall.ImageLocation = ""
        Me.picImageSmall.Location = New System.Drawing.Point(68, 128)
        Me.picImageSmall.Name = "picImageSmall"
        Me.picImageSmall.Size = New System.Drawing.Size(50, 50)
        Me.picImageSmall.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picImageSmall.TabIndex = 7
        Me.picImageSmall.TabStop = False
        '
        'lblPromptTextAndImage
        '
        Me.lblPromptTextAndImage.AutoSize = True
        Me.lblPromptTextAndImage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPromptTextAndImage.Location = New System.Drawing.Point(3, 4)
        Me.lblPromptTextAndImage.Name = "lblPromptTextAndImage"
        Me.lblPromptTextAndImage.Size = New System.Drawing.Size(41, 13)
        Me.lblPromptTextAndImage.TabIndex = 5
        Me.lblPromptTextAndImage.Text = "Prompt"
        '
        'pnlImage
        '
        Me.pnlImage.BackColor = System.Drawing.Color.White
        Me.pnlImage.Controls.Add(Me.Label1)
        Me.pnlImage.Controls.Add(Me.txtImagePrompt)
        Me.pnlImage.Controls.Add(Me.btnSelectFile)
        Me.pnlImage.Controls.Add(Me.picImageBig)
        Me.pnlImage.Location = New System.Drawing.Point(6, 33)
        Me.pnlImage.Name = "pnlImage"
        Me.pnlImage.Size = New System.Drawing.Size(187, 203)
        Me.pnlImage.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Prompt"
        '
        'txtImagePrompt
        '
        Me.txtImagePrompt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtImagePrompt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtImagePrompt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtImagePrompt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.txtImagePrompt.Location = New System.Drawing.Point(2, 17)
        Me.txtImagePrompt.MaxLength = 125
        Me.txtImagePrompt.Multiline = True
        Me.txtImagePrompt.Name = "txtImagePrompt"
        Me.txtImagePrompt.Size = New System.Drawing.Size(181, 55)
        Me.txtImagePrompt.TabIndex = 7
        Me.txtImagePrompt.TabStop = False
        '
        'btnSelectFile
        '
        Me.btnSelectFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSelectFile.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnSelectFile.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.btnSelectFile.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.btnSelectFile.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.btnSelectFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectFile.Location = New System.Drawing.Point(160, 172)
        Me.btnSelectFile.Name = "btnSelectFile"
        Me.btnSelectFile.Size = New System.Drawing.Size(18, 18)
        Me.btnSelectFile.TabIndex = 1
        Me.btnSelectFile.TabStop = False
        Me.btnSelectFile.UseVisualStyleBackColor = True
        '
        'picImageBig
        '
        Me.picImageBig.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picImageBig.BackColor = System.Drawing.Color.White
        Me.picImageBig.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picImageBig.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picImageBig.Location = New System.Drawing.Point(32, 76)
        Me.picImageBig.Name = "picImageBig"
        Me.picImageBig.Size = New System.Drawing.Size(120, 120)
        Me.picImageBig.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picImageBig.TabIndex = 0
        Me.picImageBig.TabStop = False
        '
        'pnlText
        '
        Me.pnlText.BackColor = System.Drawing.Color.White
        Me.pnlText.Controls.Add(Me.txtFocusWord)
        Me.pnlText.Controls.Add(Me.lblFocusWord)
        Me.pnlText.Controls.Add(Me.txtFocusWordPrompt)
        Me.pnlText.Controls.Add(Me.lblPromptText)
        Me.pnlText.Location = New System.Drawing.Point(8, 33)
        Me.pnlText.Name = "pnlText"
        Me.pnlText.Size = New System.Drawing.Size(185, 203)
        Me.pnlText.TabIndex = 9
        '
        'txtFocusWord
        '
        Me.txtFocusWord.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFocusWord.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFocusWord.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFocusWord.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.txtFocusWord.Location = New System.Drawing.Point(1, 136)
        Me.txtFocusWord.MaxLength = 30
        Me.txtFocusWord.Multiline = True
        Me.txtFocusWord.Name = "txtFocusWord"
        Me.txtFocusWord.Size = New System.Drawing.Size(181, 47)
        Me.txtFocusWord.TabIndex = 8
        Me.txtFocusWord.TabStop = False
        '
        'lblFocusWord
        '
        Me.lblFocusWord.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFocusWord.Location = New System.Drawing.Point(5, 104)
        Me.lblFocusWord.Name = "lblFocusWord"
        Me.lblFocusWord.Size = New System.Drawing.Size(174, 30)
        Me.lblFocusWord.TabIndex = 7
        Me.lblFocusWord.Text = "Focus word (one or 2 words)"
        '
        'txtFocusWordPrompt
        '
        Me.txtFocusWordPrompt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFocusWordPrompt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFocusWordPrompt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFocusWordPrompt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.txtFocusWordPrompt.Location = New System.Drawing.Point(1, 17)
        Me.txtFocusWordPrompt.MaxLength = 100
        Me.txtFocusWordPrompt.Multiline = True
        Me.txtFocusWordPrompt.Name = "txtFocusWordPrompt"
        Me.txtFocusWordPrompt.Size = New System.Drawing.Size(181, 77)
        Me.txtFocusWordPrompt.TabIndex = 6
        Me.txtFocusWordPrompt.TabStop = False
        '
        'lblPromptText
        '
        Me.lblPromptText.AutoSize = True
        Me.lblPromptText.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPromptText.Location = New System.Drawing.Point(3, 0)
        Me.lblPromptText.Name = "lblPromptText"
        Me.lblPromptText.Size = New System.Drawing.Size(41, 13)
        Me.lblPromptText.TabIndex = 5
        Me.lblPromptText.Text = "Prompt"
        '
        'pnlBack
        '
        Me.pnlBack.BackColor = System.Drawing.Color.White
        Me.pnlBack.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlBack.Controls.Add(Me.txtDetails)
        Me.pnlBack.Controls.Add(Me.lblDetails)
        Me.pnlBack.Location = New System.Drawing.Point(284, 32)
        Me.pnlBack.Name = "pnlBack"
        Me.pnlBack.Size = New System.Drawing.Size(200, 244)
        Me.pnlBack.TabIndex = 12
        '
        'txtDetails
        '
        Me.txtDetails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDetails.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDetails.Location = New System.Drawing.Point(8, 36)
        Me.txtDetails.Multiline = True
        Me.txtDetails.Name = "txtDetails"
        Me.txtDetails.Size = New System.Drawing.Size(184, 195)
        Me.txtDetails.TabIndex = 2
        '
        'lblDetails
        '
        Me.lblDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDetails.AutoSize = True
        Me.lblDetails.BackColor = System.Drawing.Color.White
        Me.lblDetails.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetails.Location = New System.Drawing.Point(12, 12)
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.Size = New System.Drawing.Size(39, 13)
        Me.lblDetails.TabIndex = 5
        Me.lblDetails.Text = "Details"
        '
        'fdlgOpenImage
        '
        Me.fdlgOpenImage.DefaultExt = "jpg"
        Me.fdlgOpenImage.Title = "Brainstorm Open Image"
        '
        'frmEditCard
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(499, 363)
        Me.Controls.Add(Me.rdoImpulse)
        Me.Controls.Add(Me.rdoChallenge)
        Me.Controls.Add(Me.pnlBack)
        Me.Controls.Add(Me.lblBack)
        Me.Controls.Add(Me.lblFront)
        Me.Controls.Add(Me.btnPreview)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(505, 370)
        Me.Name = "frmEditCard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Card"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlTextAndImage.ResumeLayout(False)
        Me.pnlTextAndImage.PerformLayout()
        CType(Me.picImageSmall, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlImage.ResumeLayout(False)
        Me.pnlImage.PerformLayout()
        CType(Me.picImageBig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlText.ResumeLayout(False)
        Me.pnlText.PerformLayout()
        Me.pnlBack.ResumeLayout(False)
        Me.pnlBack.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

        ldr.resources.load_resources(Me)
    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnPreview As System.Windows.Forms.Button
    Friend WithEvents lblFront As System.Windows.Forms.Label
    Friend WithEvents lblBack As System.Windows.Forms.Label
    Friend WithEvents cboCardType As System.Windows.Forms.ComboBox
    Friend WithEvents pnlText As System.Windows.Forms.Panel
    Friend WithEvents lblPromptText As System.Windows.Forms.Label
    Friend WithEvents txtFocusWord As System.Windows.Forms.TextBox
    Friend WithEvents lblFocusWord As System.Windows.Forms.Label
    Friend WithEvents txtFocusWordPrompt As System.Windows.Forms.TextBox
    Friend WithEvents pnlImage As System.Windows.Forms.Panel
    Friend WithEvents btnSelectFile As System.Windows.Forms.Button
    Friend WithEvents picImageBig As System.Windows.Forms.PictureBox
    Friend WithEvents pnlTextAndImage As System.Windows.Forms.Panel
    Friend WithEvents btnIconSelect As System.Windows.Forms.Button
    Friend WithEvents picImageSmall As System.Windows.Forms.PictureBox
    Friend WithEvents txtPrompt As System.Windows.Forms.TextBox
    Friend WithEvents lblPromptTextAndImage As System.Windows.Forms.Label
    Friend WithEvents pnlBack As System.Windows.Forms.Panel
    Friend WithEvents txtDetails As System.Windows.Forms.TextBox
    Friend WithEvents lblDetails As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents txtImagePrompt As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rdoChallenge As System.Windows.Forms.RadioButton
    Friend WithEvents rdoImpulse As System.Windows.Forms.RadioButton
    Friend WithEvents fdlgOpenImage As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ttipEditCard As System.Windows.Forms.ToolTip
End Class
