''' <summary>
''' Provides a dialog for editing the fields of the shared card gcard: front prompt, focus word,
''' image, back details, mode (Challenge or Ideas) and type (Regular, Image, Word). The constructor
''' localizes and decorates the controls while the initializing flag blocks write-back. Load then
''' copies gcard into the controls through Card2Gui. From then on, almost every control event writes
''' the whole GUI back into gcard through Gui2Card and enables OK. setMode picks which of three
''' layout panels is visible from the card type, and the challenge radio button overrides the type.
''' The three prompt text boxes mirror one another, so the prompt has one value whichever panel is
''' visible.
''' </summary>
Public Class frmEditCard
    Private isnewcard As Boolean
    ''' <summary>
    ''' Path chosen through either file button. Gui2Card prefers it over the big picture box's
    ''' location, so an image picked in this session wins over the one loaded from the card.
    ''' </summary>
    Dim imagefile As String = ""
    ''' <summary>
    ''' True only while InitializeResources runs. Gui2Card returns at once while it is set, so
    ''' change events raised by filling in text and the combo box do not write placeholder values
    ''' into gcard.
    ''' </summary>
    Dim initializing As Boolean = False


    Public Sub New(ByVal isnew As Boolean)
        ' This call is required by the designer.
        InitializeComponent()

        ' isnewcard must be set before InitializeResources, which reads it to choose the title.
        isnewcard = isnew
        initializing = True
        InitializeResources()
        initializing = False
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub InitializeResources()
        OK_Button.Text = My.Resources.MmBrainstormAddIn.ecOK_Button
        Cancel_Button.Text = My.Resources.MmBrainstormAddIn.ecCancel_Button
        btnDelete.Text = My.Resources.MmBrainstormAddIn.btnDelete
        btnPreview.Text = My.Resources.MmBrainstormAddIn.btnPreview
        lblFront.Text = My.Resources.MmBrainstormAddIn.lblFront
        lblBack.Text = My.Resources.MmBrainstormAddIn.lblBack
        rdoChallenge.Text = My.Resources.MmBrainstormAddIn.rdoChallenge
        rdoImpulse.Text = My.Resources.MmBrainstormAddIn.rdoImpulse
        lblType.Text = My.Resources.MmBrainstormAddIn.lblType
        btnIconSelect.Text = My.Resources.MmBrainstormAddIn.btnDots
        ' Assigning the prompt text raises TextChanged, which mirrors the text and calls Gui2Card.
        ' The initializing flag makes that call a no-op here.
        txtPrompt.Text = My.Resources.MmBrainstormAddIn.lblPrompt
        lblPromptTextAndImage.Text = My.Resources.MmBrainstormAddIn.lblPrompt
        Label1.Text = My.Resources.MmBrainstormAddIn.lblPrompt
        txtImagePrompt.Text = My.Resources.MmBrainstormAddIn.lblPrompt
        btnSelectFile.Text = My.Resources.MmBrainstormAddIn.btnDots
        lblPromptText.Text = My.Resources.MmBrainstormAddIn.lblPrompt
        lblDetails.Text = My.Resources.MmBrainstormAddIn.lblDetails
        lblFocusWord.Text = My.Resources.MmBrainstormAddIn.lblFocusWord
        fdlgOpenImage.Title = My.Resources.MmBrainstormAddIn.fdlgOpenImage




        If (isnewcard) Then
            Me.Text = My.Resources.MmBrainstormAddIn.frmEditCardTitle
        Else
            Me.Text = My.Resources.MmBrainstormAddIn.frmEditCardTitle
        End If

        ' Background images
        Panel1.BackgroundImage = Image.FromFile(MAGetImagePath(My.Resources.MmBrainstormAddIn.imageCardLookS))
        pnlBack.BackgroundImage = Image.FromFile(MAGetImagePath(My.Resources.MmBrainstormAddIn.imageCardLookS))

        Dim image1 As String

        image1 = MAGetImagePath(My.Resources.MmBrainstormAddIn.imageFolder)
        btnIconSelect.BackgroundImage = Image.FromFile(image1)

        image1 = MAGetImagePath(My.Resources.MmBrainstormAddIn.imageFolder)
        btnSelectFile.BackgroundImage = Image.FromFile(image1)

        ' Card type combobox
        cboCardType.Enabled = False
        cboCardType.Items.Clear()
        cboCardType.Items.Add(My.Resources.MmBrainstormAddIn.cboCardTypeItem0)
        cboCardType.Items.Add(My.Resources.MmBrainstormAddIn.cboCardTypeItem1)
        cboCardType.Items.Add(My.Resources.MmBrainstormAddIn.cboCardTypeItem2)
        cboCardType.Text = My.Resources.MmBrainstormAddIn.cboCardTypeItem0
        cboCardType.Enabled = True

        ' Tooltips - buttons and fields
        ttipEditCard.SetToolTip(Cancel_Button, My.Resources.MmBrainstormAddIn.ttecCancel_Button)
        ttipEditCard.SetToolTip(OK_Button, My.Resources.MmBrainstormAddIn.ttecOK_Button)
        ttipEditCard.SetToolTip(btnPreview, My.Resources.MmBrainstormAddIn.ttbtnPreview)
        ttipEditCard.SetToolTip(btnDelete, My.Resources.MmBrainstormAddIn.ttbtnDelete)

    End Sub

    Private Sub frmEditCard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' initializing is already False here, so every control Card2Gui sets fires its change
        ' handler, which runs Gui2Card and enables OK. Card2Gui therefore disables OK as its last
        ' step.
        Card2Gui(gcard)

    End Sub

    Private Sub frmEditCard_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Releases the four images opened with Image.FromFile in InitializeResources, freeing
        ' their files.
        Panel1.BackgroundImage.Dispose()
        pnlBack.BackgroundImage.Dispose()
        btnIconSelect.BackgroundImage.Dispose()
        btnSelectFile.BackgroundImage.Dispose()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult on a form shown with ShowDialog closes it, and the caller reads the
        ' result.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        MsgBox("todo")
    End Sub

    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        MsgBox("todo")
    End Sub

    Private Sub cboCardType_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCardType.SelectedIndexChanged
        ' The index is 0 for Regular, 1 for Image and 2 for Word, matching setMode's panels.
        setMode(cboCardType.SelectedIndex)
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub
    Private Sub rdoChallenge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoChallenge.Click
        lblType.Hide()
        cboCardType.Hide()
        ' Challenge cards always use the text-and-image layout, so the type selector is hidden and
        ' mode 0 is forced.
        setMode(0)
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub

    Private Sub rdoImpulse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoImpulse.Click
        lblType.Show()
        cboCardType.Show()
        ' Returning to Ideas restores the layout of whatever type is still selected in the combo
        ' box.
        setMode(cboCardType.SelectedIndex)
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub

    Private Sub txtPrompt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPrompt.TextChanged
        ' Each prompt box copies its text to the other two. The loop ends because a TextBox raises
        ' TextChanged only when the assigned text differs from the current one.
        txtFocusWordPrompt.Text = txtPrompt.Text
        txtImagePrompt.Text = txtPrompt.Text
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub

    Private Sub txtImagePrompt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtImagePrompt.TextChanged
        txtFocusWordPrompt.Text = txtImagePrompt.Text
        txtPrompt.Text = txtImagePrompt.Text
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub

    Private Sub txtFocusWordPrompt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFocusWordPrompt.TextChanged
        txtPrompt.Text = txtFocusWordPrompt.Text
        txtImagePrompt.Text = txtFocusWordPrompt.Text
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub

    Private Sub btnSelectFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectFile.Click
        fdlgOpenImage.Filter = My.Resources.MmBrainstormAddIn.fdlgImageFilter
        fdlgOpenImage.FilterIndex = 1

        If (fdlgOpenImage.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            picImageBig.ImageLocation = fdlgOpenImage.FileName
            picImageSmall.ImageLocation = fdlgOpenImage.FileName
            imagefile = fdlgOpenImage.FileName
            Gui2Card(gcard)
            OK_Button.Enabled = True
        End If
    End Sub

    Private Sub btnIconSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIconSelect.Click
        fdlgOpenImage.Filter = My.Resources.MmBrainstormAddIn.fdlgImageFilter
        fdlgOpenImage.FilterIndex = 1

        If (fdlgOpenImage.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            imagefile = fdlgOpenImage.FileName
            picImageBig.ImageLocation = imagefile
            picImageSmall.ImageLocation = imagefile
            Gui2Card(gcard)
            OK_Button.Enabled = True
        End If

    End Sub

    Private Sub txtDetails_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDetails.TextChanged
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub

    Private Sub rdoImpulse_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoImpulse.CheckedChanged
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub

    Private Sub rdoChallenge_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoChallenge.CheckedChanged
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub

    Private Sub txtFocusWord_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFocusWord.TextChanged
        Gui2Card(gcard)
        OK_Button.Enabled = True
    End Sub

#Region "Set mode"
    ''' <summary>
    ''' If Challenge is checked, mode becomes 0 whatever is passed in and the prompt is limited to
    ''' 125 characters; otherwise it is limited to 200. For example, Ideas with mode 2 shows only
    ''' pnlText. A mode outside 0 to 2, such as -1 from an empty selection, leaves all three panels
    ''' hidden.
    ''' </summary>
    Sub setMode(ByVal mode As Integer)
        ' Clears all panels first, so exactly one is visible after a valid mode.
        HideAll()
        If (rdoChallenge.Checked) Then
            mode = 0
            cboCardType.Hide()
            lblType.Hide()
            txtPrompt.MaxLength = 125
        Else
            cboCardType.Show()
            lblType.Show()
            txtPrompt.MaxLength = 200
        End If

        If mode = 0 Then
            pnlTextAndImage.Show()
        ElseIf mode = 1 Then
            pnlImage.Show()
        ElseIf mode = 2 Then
            pnlText.Show()
        End If
    End Sub

    Private Sub HideAll()
        pnlText.Hide()
        pnlImage.Hide()
        pnlTextAndImage.Hide()
    End Sub
#End Region

#Region "migration from UltCard fields to GUI fields and back"
    'Convert between GUI fields and card fields
    ' Do this extra work here as GUI field names
    ' may be different from card object fields

    Private Sub Gui2Card(ByRef c As Card)
        ' Skipped during construction, as explained at the initializing field.
        If initializing Then Return
        c.Text = txtPrompt.Text
        c.Word = txtFocusWord.Text
        ' When no file was picked this session, the image comes from the picture box, which
        ' Card2Gui filled with the resolved path or "".
        If imagefile <> "" Then
            c.Image = imagefile
        Else
            c.Image = picImageBig.ImageLocation
        End If
        ' eliminate the image validation just in case something got corrupted elsewhere.
        ' we'll go ahead and try to write it.

        c.BackText = txtDetails.Text
        If rdoChallenge.Checked = True Then
            c.Mode = "Challenge"
        Else
            c.Mode = "Ideas"
        End If
        ' With no selection (index -1), c.Type keeps its previous value.
        If cboCardType.SelectedIndex = 0 Then
            c.Type = "Regular"
        ElseIf cboCardType.SelectedIndex = 1 Then
            c.Type = "Image"
        ElseIf cboCardType.SelectedIndex = 2 Then
            c.Type = "Word"
        End If
    End Sub

    ''' <summary>
    ''' Fills the controls from the card, then chooses the layout from c.Type. Mode and type are
    ''' applied last, after the text fields, so setMode sees the final radio state.
    ''' </summary>
    Private Sub Card2Gui(ByVal c As Card)
        txtPrompt.Text = c.Text
        txtFocusWordPrompt.Text = c.Text
        txtImagePrompt.Text = c.Text
        txtFocusWord.Text = c.Word
        ' The image is resolved in three steps: the stored value as a path, then the path built by
        ' MAGetCardImagePath, else cleared. So a bare file name can still be found.
        If MAFileExists(c.Image) Then
            picImageSmall.ImageLocation = c.Image
            picImageBig.ImageLocation = c.Image
        Else
            Dim tImage As String
            tImage = MAGetCardImagePath(c.Image)
            If MAFileExists(tImage) Then
                picImageSmall.ImageLocation = tImage
                picImageBig.ImageLocation = tImage
            Else
                picImageSmall.ImageLocation = ""
                picImageBig.ImageLocation = ""
            End If
        End If
        txtDetails.Text = c.BackText
        rdoChallenge.Checked = c.Mode = "Challenge"
        ' Keeps the two radio buttons exclusive even though they are set in code.
        rdoImpulse.Checked = Not rdoChallenge.Checked
        If rdoChallenge.Checked Then
            ' A Challenge card is forced to type "Image", selecting index 1. setMode(1) then sees
            ' Challenge checked and shows pnlTextAndImage. Example: a Challenge card stored as
            ' "Word" ends up with combo index 1 and the text-and-image panel.
            c.Type = "Image"
        End If


        If c.Type = "Regular" Then
            cboCardType.SelectedIndex = 0
            setMode(0)
        ElseIf c.Type = "Image" Then
            cboCardType.SelectedIndex = 1
            setMode(1)
        ElseIf c.Type = "Word" Then
            cboCardType.SelectedIndex = 2
            setMode(2)
        Else
            ' For an unknown type string the user is warned and the text-and-image layout is
            ' shown. The combo box selection is left as it was.
            MsgBox(My.Resources.MmBrainstormAddIn.errorCardType)
            setMode(0)
        End If

        ' Cancels the OK enabling done by change handlers that fired while the fields above were
        ' filled, so OK only lights up after a real user edit.
        OK_Button.Enabled = False
    End Sub

#End Region

End Class
