''' <summary>
''' The brainstorm task pane. Its window handle is the pane's id. Mode 1 shows the selected topic, the
''' challenge and idea dialogs and the branch sets; mode 2 the inspiration cards, which the card dialog
''' shows one at a time.
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' The mode 1 page. Both panels fill the form and SetMode makes only one of them visible.
    ''' AutoScroll lets this long column of controls scroll inside the 520-pixel-high client area.
    ''' </summary>
    Private ReadOnly pnlBrainstorm As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
    ''' <summary>
    ''' The mode 2 page. It holds only a picture and three buttons, so it has no scrolling.
    ''' </summary>
    Private ReadOnly pnlCards As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
    ''' <summary>
    ''' AutoSize is off, so a long topic text stays within 250 by 36 pixels instead of widening the
    ''' column.
    ''' </summary>
    Friend ReadOnly lblTopic As New Label With {.AutoSize = False, .Width = 250, .Height = 36}
    ''' <summary>
    ''' Its Text ("categorization" or "refinement") is the key passed to every branch-set and
    ''' branches call below. The item strings therefore name the stored groups.
    ''' </summary>
    Friend ReadOnly cboBranchType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
    Friend ReadOnly cboBranchSet As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
    ''' <summary>
    ''' Holds the chosen set's branches, one per line. Every edit is written straight back through
    ''' BranchesUpdate (the TextChanged handler), so branch text has no separate save step.
    ''' </summary>
    Friend ReadOnly txtBranches As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Width = 250, .Height = 90}
    Friend ReadOnly txtSetName As New TextBox With {.Width = 250}
    ''' <summary>
    ''' The card dialog. dlgCardShow creates it and keeps it between calls. The user can close it,
    ''' which disposes it, so each use checks IsDisposed before reusing it.
    ''' </summary>
    Friend cards As frmCards = Nothing
    Private mode As Integer = 1
    ''' <summary>
    ''' The deck is read from a file only on the first dlgCardShow. Later calls only move to the
    ''' next card.
    ''' </summary>
    Private deckopened As Boolean = False

    Public Sub New()
        Text = My.Resources.MmBrainstormAddIn.connectName
        ClientSize = New Size(280, 520)
        ' Mode 1: the topic the pane follows, the dialogs and the branch sets.
        pnlBrainstorm.Controls.Add(lblTopic)
        ' NewButton wraps each Action in a Click handler. The "..." captions mark buttons that
        ' open a dialog.
        pnlBrainstorm.Controls.Add(NewButton(My.Resources.MmBrainstormAddIn.frmChallengesTitle & "...", AddressOf dlgChallengeShow))
        pnlBrainstorm.Controls.Add(NewButton(My.Resources.MmBrainstormAddIn.frmEnterIdeasTitle & "...", AddressOf dlgEnterIdeasShow))
        ' Switches the pane to the cards page before showing a card, so the cards page stays in
        ' the pane while the card dialog is open.
        pnlBrainstorm.Controls.Add(NewButton(My.Resources.MmBrainstormAddIn.mmInspiration & "...", Sub()
                                                                                                      SetMode(2)
                                                                                                      dlgCardShow()
                                                                                                  End Sub))
        ' These two names are the storage keys for branch sets. Index 0 ("categorization") is the
        ' one selected at the end of this block.
        cboBranchType.Items.AddRange(New Object() {"categorization", "refinement"})
        pnlBrainstorm.Controls.Add(cboBranchType)
        pnlBrainstorm.Controls.Add(cboBranchSet)
        pnlBrainstorm.Controls.Add(txtBranches)
        pnlBrainstorm.Controls.Add(NewButton("Add branches to map", AddressOf AddBranches))
        pnlBrainstorm.Controls.Add(txtSetName)
        pnlBrainstorm.Controls.Add(NewButton("New branch set", AddressOf NewBranchSet))
        pnlBrainstorm.Controls.Add(NewButton(My.Resources.MmBrainstormAddIn.btnDelete, AddressOf DeleteBranchSet))
        pnlBrainstorm.Controls.Add(NewButton("Load branch sets...", AddressOf LoadBranches))
        pnlBrainstorm.Controls.Add(NewButton("Save branch sets...", AddressOf SaveBranches))
        ' A new type reloads the set list and selects that type's first set, if there is one.
        AddHandler cboBranchType.SelectedIndexChanged, Sub() ShowBranchSets(0)
        ' This assignment raises txtBranches.TextChanged, and that handler writes the same text
        ' back under the same set index.
        AddHandler cboBranchSet.SelectedIndexChanged, Sub() txtBranches.Text = BranchesRead(cboBranchType.Text, cboBranchSet.SelectedIndex)
        AddHandler txtBranches.TextChanged, Sub() BranchesUpdate(cboBranchType.Text, cboBranchSet.SelectedIndex, txtBranches.Text)
        ' Raises SelectedIndexChanged, so ShowBranchSets(0) fills the set list while the form is
        ' being built. The handlers above must already be attached for this to happen.
        cboBranchType.SelectedIndex = 0
        ' Mode 2: the cards.
        pnlCards.Controls.Add(New PictureBox With {.Image = My.Resources.cardlook2, .Width = 250, .Height = 120, .SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle})
        pnlCards.Controls.Add(NewButton(My.Resources.MmBrainstormAddIn.mmInspiration & "...", AddressOf dlgCardShow))
        pnlCards.Controls.Add(NewButton("Load deck from text...", AddressOf LoadDeckTxt))
        ' The button captioned with the add-in's name leads back to the brainstorm page.
        pnlCards.Controls.Add(NewButton(My.Resources.MmBrainstormAddIn.connectName, Sub() SetMode(1)))
        Controls.Add(pnlCards)
        Controls.Add(pnlBrainstorm)
        ' The pane opens on the brainstorm page.
        SetMode(1)
    End Sub

    ''' <summary>
    ''' Every pane button is 250 pixels wide, the width of the column, and simply runs the Action it
    ''' was given.
    ''' </summary>
    Private Function NewButton(ByVal caption As String, ByVal onclick As Action) As Button
        Dim b As New Button With {.Text = caption, .Width = 250}
        AddHandler b.Click, Sub() onclick()
        Return b
    End Function

    ''' <summary>
    ''' 1 shows the brainstorm page, 2 the cards page.
    ''' </summary>
    Public Sub SetMode(ByVal newmode As Integer)
        mode = newmode
        ' Any value other than 1 or 2 hides both panels. For example, SetMode(0) leaves the pane
        ' blank.
        pnlBrainstorm.Visible = (mode = 1)
        pnlCards.Visible = (mode = 2)
    End Sub

    ''' <summary>
    ''' Back to the cards' front and the whole selection, and the topic of the active map shown again.
    ''' </summary>
    Public Sub ResetForm()
        ' The card dialog may never have been created, or the user may have closed it. ResetCards
        ' only clears its flags; they take effect on the next card it shows.
        If Not IsNothing(cards) AndAlso Not cards.IsDisposed Then cards.ResetCards()
        ShowSelectedTopic()
    End Sub

    ''' <summary>
    ''' Every document event the add-in subscribed to (added, closed, activated, deactivated, selection
    ''' changed, before an object is deleted) may change the topic the pane follows.
    ''' </summary>
    Public Sub MMHandleSelectionEvent(ByVal flag As Integer)
        ' The flag is ignored: every event is handled the same way, by reading the topic again.
        ShowSelectedTopic()
    End Sub

    Private Sub ShowSelectedTopic()
        ' With no active map the label is emptied, so ParentTopic is called only when a map
        ' exists.
        If IsNothing(MAGetCurrentMap().map) Then
            lblTopic.Text = ""
        Else
            ' Shows the selected topic's text, or the central topic's text when nothing is
            ' selected. The test expects "Central Topic" after the selection is cleared.
            lblTopic.Text = MAGetAttr(ParentTopic(), "Text")
        End If
    End Sub

    ''' <summary>
    ''' The selected topic of the active map, else its central topic: where ideas and branches go.
    ''' </summary>
    Friend Shared Function ParentTopic() As MATopic
        ' The returned map is not used here; the call is made before the selection and
        ' central-topic queries that follow.
        MAGetCurrentMap()
        If MAHasSelection() Then
            Return MAGetSelectedTopic()
        End If
        Return MAGetCentralTopic()
    End Function

#Region "Dialogs"
    ''' <summary>
    ''' Modal. The dialog stores the edited list itself when it closes.
    ''' </summary>
    Public Sub dlgChallengeShow()
        Using dlg As New frmChallenges
            dlg.ShowDialog()
        End Using
    End Sub

    Public Sub dlgEnterIdeasShow()
        ' Without a map there is no topic to put ideas under, so no dialog opens.
        If IsNothing(MAGetCurrentMap().map) Then Exit Sub
        Using dlg As New frmEnterIdeas(ParentTopic())
            dlg.ShowDialog()
        End Using
        ' Reads the topic again after the modal dialog, since the selection may have changed while
        ' it was open.
        ShowSelectedTopic()
    End Sub

    ''' <summary>
    ''' Opens the deck at the first call: the user's deck under the local data path, else the deck shipped
    ''' with the add-in. Then the card dialog shows the next card; it stays open beside the map.
    ''' </summary>
    Public Sub dlgCardShow()
        ' Runs once per pane. The user's deck under the local data path is tried first, then the
        ' shipped deck in the application directory. If neither exists no deck is loaded, yet
        ' deckopened is still set, so neither file is looked for again.
        If Not deckopened Then
            Dim fname As String = MAGetLocalDataPath(My.Resources.MmBrainstormAddIn.fileCards)
            If Not MAFileExists(fname) Then
                fname = System.IO.Path.Combine(m_ApplicationObject.GetPath(Elnerex.MindManager.Interop.MmDirectory.mmDirectoryApplication), GetCardsFile())
            End If
            If MAFileExists(fname) Then DeckLoad(fname)
            deckopened = True
        End If
        ' A new frmCards shows a card from its own constructor (SelectCards). ShowNext is
        ' therefore called only on an existing dialog, so each later call moves on exactly one
        ' card.
        If IsNothing(cards) OrElse cards.IsDisposed Then
            cards = New frmCards
        Else
            cards.ShowNext()
        End If
        ' Show rather than ShowDialog, so the card dialog stays open beside the map while the user
        ' works.
        cards.Show()
        cards.BringToFront()
    End Sub

    ''' <summary>
    ''' A deck from a tab-separated text file replaces the open deck, and its cards show.
    ''' </summary>
    Private Sub LoadDeckTxt()
        Using dlg As New OpenFileDialog With {.Filter = "Text (*.txt)|*.txt"}
            If dlg.ShowDialog() = DialogResult.OK Then
                ' The text file's cards replace the open deck; the test expects a one-card deck
                ' after loading a file with one card row.
                DeckLoadTxt(dlg.FileName)
                ' Marked as changed, like every other change the card code makes to the deck.
                deckchanged = True
                ' Shows a card of the new deck, creating the card dialog if it is missing or
                ' closed.
                dlgCardShow()
            End If
        End Using
    End Sub
#End Region

#Region "Branches"
    Private Sub ShowBranchSets(ByVal index As Integer)
        cboBranchSet.Items.Clear()
        ' Set names arrive joined by vbNewLine. Empty pieces are skipped, so a trailing newline
        ' adds no item.
        For Each s As String In Split(BranchSetGetAll(cboBranchType.Text), vbNewLine)
            If s <> "" Then cboBranchSet.Items.Add(s)
        Next
        ' Clearing the items leaves SelectedIndex at -1, so the TextChanged raised here reaches
        ' BranchesUpdate with index -1.
        txtBranches.Text = ""
        ' An index at or past the end selects nothing and leaves the box empty, for example index
        ' 0 when the type has no sets. Selecting raises the handler that fills txtBranches.
        If index < cboBranchSet.Items.Count Then cboBranchSet.SelectedIndex = index
    End Sub

    Private Sub NewBranchSet()
        ' Blank or all-space names create nothing.
        If Trim(txtSetName.Text) = "" Then Exit Sub
        ' The new set is appended at index BranchSetCount, the count before creation. For example,
        ' with 3 sets it goes to index 3; the count becomes 4, and ShowBranchSets(3) selects it.
        BranchSetCreate(cboBranchType.Text, BranchSetCount(cboBranchType.Text), Trim(txtSetName.Text))
        txtSetName.Text = ""
        ShowBranchSets(BranchSetCount(cboBranchType.Text) - 1)
    End Sub

    Private Sub DeleteBranchSet()
        ' The branches go first, then the set, both at the same index. The test expects the
        ' following set to move down into that index and keep its own branches.
        BranchesDelete(cboBranchType.Text, cboBranchSet.SelectedIndex)
        BranchSetDelete(cboBranchType.Text, cboBranchSet.SelectedIndex)
        ' After a delete the list is rebuilt and its first set is shown.
        ShowBranchSets(0)
    End Sub

    ''' <summary>
    ''' The branches of the chosen set become subtopics of the selected topic, each once.
    ''' </summary>
    Friend Sub AddBranches()
        ' Needs an active map and a chosen set. Uses Or, so both conditions are evaluated.
        If IsNothing(MAGetCurrentMap().map) Or cboBranchSet.SelectedIndex < 0 Then Exit Sub
        Dim branches As New List(Of String)
        ' Carriage returns are removed before splitting on line feeds, so CRLF and LF text both
        ' split into lines. For example, "A" & vbCrLf & vbCrLf & " B " gives "A" and "B".
        For Each s As String In Split(Replace(txtBranches.Text, vbCr, ""), vbLf)
            If Trim(s) <> "" Then branches.Add(Trim(s))
        Next
        Dim parent As MATopic = ParentTopic()
        ' The undo step is named after the chosen set.
        MAStartUndo(cboBranchSet.Text)
        ' The third array has one Nothing entry per branch. With no branches, both arrays are
        ' empty.
        MAAddSubTopics(parent, branches.ToArray(), New String(branches.Count - 1) {})
        MAEndUndo()
    End Sub

    Private Sub LoadBranches()
        Using dlg As New OpenFileDialog With {.Filter = "XML (*.xml)|*.xml"}
            If dlg.ShowDialog() = DialogResult.OK Then
                ' After loading, the list is rebuilt from the first set of the current type.
                BranchesLoad(dlg.FileName)
                ShowBranchSets(0)
            End If
        End Using
    End Sub

    Private Sub SaveBranches()
        Using dlg As New SaveFileDialog With {.Filter = "XML (*.xml)|*.xml"}
            If dlg.ShowDialog() = DialogResult.OK Then BranchesSave(dlg.FileName)
        End Using
    End Sub
#End Region

End Class

''' <summary>
''' The card dialog: one card of the chosen type at a time, next and previous in shuffled order, the
''' favourites alone, its back, and new, edited and deleted cards.
''' </summary>
Friend Class frmCards
    Inherits Form

    ''' <summary>
    ''' SelectCards maps its index to "Regular", "Image" and "Word", so the three resource items
    ''' must stay in that order.
    ''' </summary>
    Friend ReadOnly cboCardType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
    ''' <summary>
    ''' Checked selects "Challenge" cards; unchecked selects "Ideas" cards.
    ''' </summary>
    Friend ReadOnly chkChallengeCards As New CheckBox With {.Text = My.Resources.MmBrainstormAddIn.rdoChallenge, .AutoSize = True}
    ''' <summary>
    ''' ShowCard swaps its background between the front and back images. The labels and picture are
    ''' transparent so that background shows through.
    ''' </summary>
    Private ReadOnly pnlCard As New Panel With {.Width = 250, .Height = 170, .BackgroundImageLayout = ImageLayout.Stretch, .BorderStyle = BorderStyle.FixedSingle}
    Friend ReadOnly lblCardText As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .BackColor = Color.Transparent}
    Friend ReadOnly lblCardWord As New Label With {.Dock = DockStyle.Bottom, .Height = 24, .TextAlign = ContentAlignment.MiddleCenter, .BackColor = Color.Transparent}
    Private ReadOnly picCard As New PictureBox With {.Dock = DockStyle.Top, .Height = 60, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.Transparent}
    ''' <summary>
    ''' Friend, so the tests can click them.
    ''' </summary>
    Friend btnPrev, btnNext, btnFavorite, btnPrevFavorite, btnNextFavorite, btnBack, btnEdit, btnNew, btnDeleteCard, btnIdeas As Button
    ''' <summary>
    ''' When set, ShowCard shows the back text and the back image. btnBack toggles it and ResetCards
    ''' clears it.
    ''' </summary>
    Private showback As Boolean = False
    ''' <summary>
    ''' When set, &lt; and &gt; move only among favourites. The favourite buttons set it;
    ''' SelectCards and ResetCards clear it.
    ''' </summary>
    Private usefavorites As Boolean = False

    Public Sub New()
        Text = My.Resources.MmBrainstormAddIn.mmInspiration
        ClientSize = New Size(270, 360)
        StartPosition = FormStartPosition.CenterScreen
        Dim page As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
        cboCardType.Items.AddRange(New Object() {My.Resources.MmBrainstormAddIn.cboCardTypeItem0, My.Resources.MmBrainstormAddIn.cboCardTypeItem1, My.Resources.MmBrainstormAddIn.cboCardTypeItem2})
        ' Set before the SelectedIndexChanged handler is attached, so it does not run SelectCards.
        ' The constructor calls SelectCards once, at its end.
        cboCardType.SelectedIndex = 0
        page.Controls.Add(cboCardType)
        page.Controls.Add(chkChallengeCards)
        ' The Fill label is added first. The Top picture and Bottom word, added later, take their
        ' edges first, and the text fills the space between them.
        pnlCard.Controls.Add(lblCardText)
        pnlCard.Controls.Add(picCard)
        pnlCard.Controls.Add(lblCardWord)
        page.Controls.Add(pnlCard)
        ' Previous follows usefavorites. After a favourite button, < and > stay among favourites
        ' until the selection changes.
        btnPrev = NewButton("<", My.Resources.left, Sub() ShowCard(CardGetPrevious(usefavorites)))
        btnNext = NewButton(">", My.Resources.right, AddressOf ShowNext)
        btnPrevFavorite = NewButton("<*", My.Resources.leftfav, Sub() ShowFavorite(False))
        btnNextFavorite = NewButton("*>", My.Resources.rightfav, Sub() ShowFavorite(True))
        btnFavorite = NewButton("-", My.Resources.favoff, AddressOf ToggleFavorite)
        ' Flips the side and redraws the same card (gcard) rather than moving to another one.
        btnBack = NewButton(My.Resources.MmBrainstormAddIn.lblBack, My.Resources.info, Sub()
                                                                                        showback = Not showback
                                                                                        ShowCard(gcard)
                                                                                    End Sub)
        btnEdit = NewButton("Edit...", My.Resources.edit, Sub() EditCard(False))
        ' New, Delete and Ideas buttons carry no image.
        btnNew = NewButton(My.Resources.MmBrainstormAddIn.cardNewCard & "...", Nothing, Sub() EditCard(True))
        btnDeleteCard = NewButton(My.Resources.MmBrainstormAddIn.btnDelete, Nothing, AddressOf DeleteCard)
        btnIdeas = NewButton(My.Resources.MmBrainstormAddIn.frmEnterIdeasTitle & "...", Nothing, AddressOf ShowIdeas)
        Dim row1 As New FlowLayoutPanel With {.AutoSize = True}
        row1.Controls.AddRange(New Control() {btnPrev, btnNext, btnPrevFavorite, btnNextFavorite, btnFavorite})
        Dim row2 As New FlowLayoutPanel With {.AutoSize = True}
        row2.Controls.AddRange(New Control() {btnBack, btnEdit, btnNew, btnDeleteCard, btnIdeas})
        page.Controls.Add(row1)
        page.Controls.Add(row2)
        Controls.Add(page)
        ' Changing the card type or the challenge box selects a new set of cards and shows its
        ' first card.
        AddHandler cboCardType.SelectedIndexChanged, Sub() SelectCards()
        AddHandler chkChallengeCards.CheckedChanged, Sub() SelectCards()
        SelectCards()
    End Sub

    Private Function NewButton(ByVal caption As String, ByVal image As Image, ByVal onclick As Action) As Button
        ' AutoSize lets each button fit its image and caption in one row.
        Dim b As New Button With {.Text = caption, .Image = image, .AutoSize = True, .TextImageRelation = TextImageRelation.ImageBeforeText}
        AddHandler b.Click, Sub() onclick()
        Return b
    End Function

    Friend Sub ResetCards()
        ' Only flags are cleared; the card on screen changes when the next card is shown.
        showback = False
        usefavorites = False
    End Sub

    Friend Sub ShowNext()
        ShowCard(CardGetNext(usefavorites))
    End Sub

    ''' <summary>
    ''' The same flow as the pane's idea dialog, into the pane's ParentTopic, but the pane's label
    ''' is not refreshed afterwards.
    ''' </summary>
    Private Sub ShowIdeas()
        If IsNothing(MAGetCurrentMap().map) Then Exit Sub
        Using dlg As New frmEnterIdeas(MainForm.ParentTopic())
            dlg.ShowDialog()
        End Using
    End Sub

#Region "Cards"
    Private Sub SelectCards()
        ' An index of -1 (nothing selected) is raised to 0 by Math.Max, so it reads as "Regular".
        Dim types() As String = {"Regular", "Image", "Word"}
        CardSelect(types(Math.Max(0, cboCardType.SelectedIndex)), If(chkChallengeCards.Checked, "Challenge", "Ideas"))
        ' A new selection always starts outside favourites mode.
        usefavorites = False
        ShowCard(CardGetNext())
    End Sub

    Private Sub ShowCard(ByVal c As Card)
        Dim tmp As New Card
        ' tmp only tests whether CardRead yields a card. hascard enables favourite, edit and
        ' delete.
        Dim hascard As Boolean = CardRead(tmp)
        ' gcard is the card now shown; back, favourite, edit and delete all act on it.
        gcard = c
        lblCardText.Text = If(showback, c.BackText, c.Text)
        lblCardWord.Text = c.Word
        pnlCard.BackgroundImage = If(showback, My.Resources.cardback_impulse, My.Resources.cardlook2)
        Dim img As String = ""
        ' c.Image is used as given if that file exists. Otherwise a non-empty name is looked up
        ' under MAGetCardImagePath. Otherwise the empty string clears the picture.
        If MAFileExists(c.Image) Then
            img = c.Image
        ElseIf c.Image <> "" AndAlso MAFileExists(MAGetCardImagePath(c.Image)) Then
            img = MAGetCardImagePath(c.Image)
        End If
        picCard.ImageLocation = img
        ' The star image and the "*" or "-" caption both mirror IsFavorite for the card just
        ' shown.
        btnFavorite.Image = If(IsFavorite(), My.Resources.favon, My.Resources.favoff)
        btnFavorite.Text = If(IsFavorite(), "*", "-")
        btnFavorite.Enabled = hascard
        btnEdit.Enabled = hascard
        btnDeleteCard.Enabled = hascard
        ' The favourite arrows are usable only while some favourite exists.
        btnPrevFavorite.Enabled = HasFavorites()
        btnNextFavorite.Enabled = HasFavorites()
    End Sub

    Private Sub ShowFavorite(ByVal forward As Boolean)
        ' From here, < and > also stay among favourites.
        usefavorites = True
        ShowCard(If(forward, CardGetNext(True), CardGetPrevious(True)))
    End Sub

    Private Sub ToggleFavorite()
        ' Flips the current card's favourite flag, then redraws so the star matches.
        StoreFavorite(Not IsFavorite())
        deckchanged = True
        ShowCard(gcard)
    End Sub

    ''' <summary>
    ''' The edit dialog works on gcard: the current card, or a new one.
    ''' </summary>
    Private Sub EditCard(ByVal isnew As Boolean)
        Dim c As New Card
        ' Edits only if this is not a new card and CardRead yields one. Otherwise even the Edit
        ' button starts a new card from CardInitNew.
        Dim editing As Boolean = (Not isnew) AndAlso CardRead(c)
        If Not editing Then CardInitNew(c)
        ' The constructor flag is True for a new card.
        Using dlg As New frmEditCard(Not editing)
            ' Set before the dialog is shown: its Load reads gcard.
            gcard = c
            If dlg.ShowDialog() = DialogResult.OK Then
                If editing Then
                    ' Only OK stores anything: an existing card is updated, a new one is created.
                    ' Cancel leaves the deck as it was.
                    CardUpdate(gcard)
                Else
                    CardCreate(gcard)
                End If
                deckchanged = True
            End If
        End Using
        ' Read back and shown again after OK or Cancel, so the dialog shows the deck's current
        ' card.
        CardRead(c)
        ShowCard(c)
    End Sub

    Private Sub DeleteCard()
        ' Deletes the current card, then moves on to the next one.
        CardDelete()
        deckchanged = True
        ShowNext()
    End Sub
#End Region
End Class

''' <summary>
''' The challenge list: edited one a line, imported and exported as XML; the challenge on the caret's line
''' goes into the map as a topic marked with the question mark and the focus marker.
''' </summary>
Friend Class frmChallenges
    Inherits Form

    Friend ReadOnly txtChallenges As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    ''' <summary>
    ''' WithEvents together with the Handles clauses below wires the three buttons.
    ''' </summary>
    Friend WithEvents btnFocus As New Button With {.Text = My.Resources.MmBrainstormAddIn.btnFocusOnSelectedChallenge, .AutoSize = True}
    Friend WithEvents btnImport As New Button With {.Text = "Import...", .AutoSize = True}
    Friend WithEvents btnExport As New Button With {.Text = "Export...", .AutoSize = True}
    ''' <summary>
    ''' DialogResult OK makes a click close the modal dialog without a handler.
    ''' </summary>
    Friend ReadOnly btnClose As New Button With {.Text = "Close", .AutoSize = True, .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = My.Resources.MmBrainstormAddIn.frmChallengesTitle
        ClientSize = New Size(420, 300)
        StartPosition = FormStartPosition.CenterScreen
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        buttons.Controls.AddRange(New Control() {btnFocus, btnImport, btnExport, btnClose})
        Controls.Add(txtChallenges)
        Controls.Add(buttons)
        ' With no AcceptButton, Enter in the multiline box types a new line instead of closing the
        ' dialog.
        AcceptButton = Nothing
        ' Escape clicks btnClose, so it also ends with DialogResult OK.
        CancelButton = btnClose
        txtChallenges.Text = ChallengesGet()
        p_CentreForm(Me)
    End Sub

    Private Sub btnFocus_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFocus.Click
        Dim lines() As String = Split(Replace(txtChallenges.Text, vbCr, ""), vbLf)
        ' The caret's line is the count of line feeds before SelectionStart in the raw text. For
        ' example, for "A"&vbCrLf&"B"&vbCrLf&"C" with the caret at 7, there are 2 line feeds, so
        ' ix is 2 and the line is "C". Removing the CRs in lines does not change that count.
        Dim ix As Integer = UBound(Split(txtChallenges.Text.Substring(0, txtChallenges.SelectionStart), vbLf))
        ' A caret on a blank line does nothing.
        If ix >= lines.Length OrElse Trim(lines(ix)) = "" Then Exit Sub
        If IsNothing(MAGetCurrentMap().map) Then Exit Sub
        MAStartUndo(Text)
        ' Added under the central topic. The test expects that focusing a challenge already in the
        ' map adds no second topic.
        Dim t As MATopic = MAAddUniqueTopic(MAGetCentralTopic(), Trim(lines(ix)))
        MASetAttr(t, "Icon", "PreDefined", "Question")
        ' The test expects the question mark icon, then the exclamation mark from marking.
        MAMarkTopic(t)
        MAEndUndo()
        ' The focused topic becomes the only selection.
        MASelectionClear()
        MASelectionAdd(t)
    End Sub

    Private Sub btnImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImport.Click
        Using dlg As New OpenFileDialog With {.Filter = "XML (*.xml)|*.xml"}
            If dlg.ShowDialog() = DialogResult.OK Then
                ChallengesImport(dlg.FileName)
                ' The box is refilled from the stored list after the import.
                txtChallenges.Text = ChallengesGet()
            End If
        End Using
    End Sub

    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExport.Click
        Using dlg As New SaveFileDialog With {.Filter = "XML (*.xml)|*.xml"}
            If dlg.ShowDialog() = DialogResult.OK Then
                ' The edited text, with its trailing spaces and line breaks trimmed, is stored
                ' first, so the export writes what the user sees.
                ChallengesSet(txtChallenges.Text.TrimEnd())
                ChallengesExport(dlg.FileName)
            End If
        End Using
    End Sub

    Private Sub frmChallenges_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Stored on every close, whichever way the dialog ends.
        ChallengesSet(txtChallenges.Text.TrimEnd())
    End Sub
End Class

''' <summary>
''' Ideas typed one a line become subtopics of the given topic, each with the lightbulb, in one undo step.
''' </summary>
Friend Class frmEnterIdeas
    Inherits Form

    ''' <summary>
    ''' Fixed at construction, so a selection change while the dialog is open does not move the
    ''' ideas.
    ''' </summary>
    Private ReadOnly target As MATopic
    ''' <summary>
    ''' AcceptsReturn lets Enter start a new line instead of pressing OK.
    ''' </summary>
    Friend ReadOnly txtIdeas As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill, .AcceptsReturn = True}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Friend ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal parenttopic As MATopic)
        target = parenttopic
        Text = My.Resources.MmBrainstormAddIn.frmEnterIdeasTitle & ": " & MAGetAttr(target, "Text")
        ClientSize = New Size(360, 240)
        StartPosition = FormStartPosition.CenterScreen
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        ' With RightToLeft flow, Cancel (added first) sits at the right edge and OK sits to its
        ' left.
        buttons.Controls.AddRange(New Control() {btnCancel, btnOK})
        Controls.Add(txtIdeas)
        Controls.Add(buttons)
        CancelButton = btnCancel
        p_CentreForm(Me)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' All ideas form one undo step. With no non-blank lines, the step is opened and closed
        ' empty.
        MAStartUndo(My.Resources.MmBrainstormAddIn.frmEnterIdeasTitle)
        For Each idea As String In txtIdeas.Lines
            If Trim(idea) <> "" Then
                ' Trimmed, so "  Mountains 1  " becomes "Mountains 1". Each new subtopic gets the
                ' lightbulb icon.
                MASetAttr(MAAddSubTopic(target, Trim(idea)), "Icon", "PreDefined", "Bulb")
            End If
        Next
        MAEndUndo()
    End Sub
End Class
