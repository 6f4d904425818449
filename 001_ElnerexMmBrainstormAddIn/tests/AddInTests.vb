<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of the add-in, started as the host starts it: Connect, the ribbon's commands, the pane and its dialogs.
''' </summary>
Public Class AddInTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own host
    ''' object and its own snapshot of the deck.
    ''' </summary>
    Private ReadOnly app As New ApplicationClass()
    Private addIn As Extensibility.IDTExtensibility2
    Private ReadOnly localDeck As String = Path.Combine(app.GetPath(MmDirectory.mmDirectoryLocal), "BrainstormingAddIn", "Cards.xml")
    ''' <summary>
    ''' The user's deck is read when the test starts, before any test code writes it, so Dispose can
    ''' put it back or delete it.
    ''' </summary>
    Private ReadOnly localDeckBefore As String = If(File.Exists(localDeck), File.ReadAllText(localDeck), Nothing)

    ''' <summary>
    ''' Starts the add-in on a new map. The trial check asks the host once and keeps the answer; it is
    ''' cleared here so that each test's own host answers it.
    ''' </summary>
    Private Sub Start(Optional ByVal trialExpired As Boolean = True)
        ' Tests default to an expired trial; Start(False) runs with the full command set.
        app.TrialExpired = trialExpired
        ' Every non-public static TriState field of that module goes back to UseDefault, whichever
        ' of them caches the trial answer.
        For Each f In GetType(Connect).Assembly.GetType("Elnerex.MmBrainstormAddIn.mdlUtil").GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            If f.FieldType Is GetType(TriState) Then f.SetValue(Nothing, TriState.UseDefault)
        Next
        ' Cleared so the deckchanged assertions see only this test's changes.
        deckchanged = False
        app.Documents.Add(True)
        addIn = AddIns.Connect(app, GetType(Connect).Assembly)
        ' Showing the form creates its handle and controls; the pane id test compares against that
        ' handle.
        PaneForm.Show() ' as the host's window shows its panes
    End Sub

    Private ReadOnly Property Map As DocumentClass
        Get
            Return CType(app.ActiveDocument, DocumentClass)
        End Get
    End Property

    Private ReadOnly Property PaneForm As MainForm
        Get
            Return CType(app.Panes.Items(0).Form, MainForm)
        End Get
    End Property

    Private Function Cmd(ByVal name As String) As CommandClass
        ' First throws if no command has that name, which fails the test.
        Return app.AllCommands.Items.First(Function(c) c.Name = name)
    End Function

    Private Shared Function Icons(ByVal t As Topic) As MmStockIcon()
        Return CType(CType(t, TopicClass).AllIcons, IconsClass).Stock.ToArray()
    End Function

    ''' <summary>
    ''' Runs opener, which shows a modal dialog of type T; act drives the dialog, which is then closed if still open.
    ''' </summary>
    Private Shared Sub WithDialog(Of T As Form)(ByVal opener As Action, ByVal act As Action(Of T))
        WithDialogs(opener, Sub(f) act(CType(f, T)))
    End Sub

    ''' <summary>
    ''' Runs opener, which shows modal dialogs one after another; each act drives the next newly opened one, which is then closed if still open.
    ''' </summary>
    Private Shared Sub WithDialogs(ByVal opener As Action, ByVal ParamArray acts() As Action(Of Form))
        ' seen holds the forms already open before opener runs, so only dialogs opened by opener
        ' are driven.
        Dim seen As New List(Of Form)(System.Windows.Forms.Application.OpenForms.Cast(Of Form)()), ticks As Integer = 0, done As Integer = 0
        Dim err As Exception = Nothing
        ' A WinForms timer ticks on the UI thread, and it keeps ticking inside the modal loop of
        ' the ShowDialog that opener blocks in.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       ticks += 1
                                       Dim f = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) Not seen.Contains(x))
                                       ' Waits up to 100 ticks (about 5 seconds at 50 ms) for a
                                       ' new form before giving up.
                                       If f Is Nothing AndAlso ticks < 100 Then Return
                                       ' Stops after the last act is handed its form, or when the
                                       ' wait for a form has run out.
                                       If f Is Nothing OrElse done + 1 = acts.Length Then timer.Stop()
                                       If f Is Nothing Then Return
                                       seen.Add(f)
                                       Try
                                           acts(done)(f)
                                       Catch ex As Exception
                                           ' An exception is caught inside the Tick handler and
                                           ' rethrown only after opener has returned, when the
                                           ' dialogs are closed.
                                           err = ex
                                       End Try
                                       done += 1
                                       ' Setting DialogResult on a modal form that the act left
                                       ' open closes it. That ends its ShowDialog, so opener can
                                       ' go on or open the next dialog.
                                       If Not f.IsDisposed AndAlso f.DialogResult = DialogResult.None Then f.DialogResult = DialogResult.Cancel
                                   End Sub
            timer.Start()
            opener()
            timer.Stop()
        End Using
        If err IsNot Nothing Then Throw err
        ' Fails when fewer dialogs appeared than there were acts.
        Assert.True(done = acts.Length, done & " of " & acts.Length & " dialogs were shown")
    End Sub

    Private Function PaneButton(ByVal caption As String) As Button
        ' Searches the buttons of both pane pages, whether visible or not.
        Return PaneForm.Controls.Cast(Of System.Windows.Forms.Control).SelectMany(Function(p) p.Controls.OfType(Of Button)()).First(Function(b) b.Text = caption)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Skipped when the test never started the add-in or has already disconnected it and
        ' removed the pane.
        If addIn IsNot Nothing AndAlso app.Panes.Items.Count > 0 Then
            ' The card dialog is not a child of the pane form, so it is disposed on its own.
            PaneForm?.cards?.Dispose()
            PaneForm?.Dispose()
            AddIns.Disconnect(addIn)
        End If
        ' The user's deck, which a changed deck overwrites at shutdown, as it was.
        If localDeckBefore Is Nothing Then File.Delete(localDeck) Else File.WriteAllText(localDeck, localDeckBefore)
    End Sub

    <Fact>
    Public Sub Start_PutsFiveCommandsOnTheHomeTabAndAPane_FourDisabledWhileTrialExpired()
        Start()
        ' The assertions that follow expect one control in the group, not two.
        AddIns.Connect(app, GetType(Connect).Assembly) ' a second start replaces the older control
        Dim group = app.RibbonTabs.Items(0).Items.Single(Function(g) g.Uri = "http://www.elnerex.com/MindManager/Ribbon/2007/ToolsGroup")
        Assert.Equal(1, group.Controls.Items.Count)
        Dim split = group.Controls.Items(0)
        Assert.True(split.TwoPart)
        Assert.Equal("brainstorm", split.Command.Name)
        Assert.Equal({"brainstorm2", Nothing, "challenge", "idea", "inspiration"}, split.SubControls.Items.Select(Function(c) c.Command?.Name).ToArray())
        Assert.Equal({"Brainstorm", "Brainstorm 2", "Challenge", "Idea", "Inspiration"}, app.AllCommands.Items.Take(5).Select(Function(c) c.Caption.Split(ChrW(10))(0)).ToArray())
        Assert.True(app.AllCommands.Items.All(Function(c) c.ImagePath.EndsWith(".png") AndAlso File.Exists(c.ImagePath)))
        Dim pane = app.Panes.Items(0)
        Assert.Equal(280, pane.Width)
        Assert.True(pane.TabVisible)
        ' The pane is known to the host by its form's window handle.
        Assert.Equal(PaneForm.Handle.ToInt32(), pane.Id)
        For Each name In {"brainstorm", "brainstorm2", "idea", "inspiration", "challenge"}
            Dim enabled, checked As Boolean
            Cmd(name).DoUpdateState(enabled, checked)
            ' While the trial is expired, only "challenge" is enabled.
            Assert.Equal(name = "challenge", enabled)
        Next
    End Sub

    <Fact>
    Public Sub Brainstorm_FirstClickShowsThePane_LaterClicksToggleIt()
        Start(False)
        Dim pane = app.Panes.Items(0)
        Dim enabled, checked As Boolean
        For Each name In {"brainstorm", "brainstorm2"}
            Cmd(name).DoClick()
            Cmd(name).DoUpdateState(enabled, checked)
            Assert.True(enabled)
            Assert.True(checked)
            Assert.True(pane.Visible)
            ' A second click hides the pane and unchecks the command.
            Cmd(name).DoClick()
            Cmd(name).DoUpdateState(enabled, checked)
            Assert.False(checked)
            Assert.False(pane.Visible)
        Next
    End Sub

    <Fact>
    Public Sub Challenge_FocusOnTheChallengeAtTheCaret_PutsItInTheMapMarked()
        Start()
        ' Empties the stored list, so the assertion at the end sees only this test's text.
        ChallengesSet("")
        WithDialog(Of frmChallenges)(AddressOf Cmd("challenge").DoClick,
            Sub(dlg)
                dlg.txtChallenges.Text = "How might we save time?" & vbCrLf & "How to sell more tickets?" & vbCrLf & "What stops us?"
                ' The caret at the end of the text lies on the last line.
                dlg.txtChallenges.SelectionStart = dlg.txtChallenges.Text.Length
                dlg.btnFocus.PerformClick()
            End Sub)
        ' The topic collection is 1-based: index 1 is the only subtopic, as the count check
        ' confirms.
        Dim topic = Map.CentralTopic.SubTopics()(1)
        Assert.Equal(1, Map.CentralTopic.SubTopics.Count)
        Assert.Equal("What stops us?", topic.Text)
        Assert.Equal({MmStockIcon.mmStockIconQuestionMark, MmStockIcon.mmStockIconExclamationMark}, Icons(topic))
        Assert.Same(topic, Map.Selection.PrimaryTopic)
        ' The list was stored when the dialog closed, joined with CRLF as typed.
        Assert.Equal("How might we save time?" & vbCrLf & "How to sell more tickets?" & vbCrLf & "What stops us?", ChallengesGet())
        ' Reopened, the list is read back from ChallengesGet: the caret at the end of line 2, then at the end of the text, on the last line, whose topic is there already.
        WithDialog(Of frmChallenges)(AddressOf Cmd("challenge").DoClick,
            Sub(dlg)
                dlg.txtChallenges.SelectionStart = dlg.txtChallenges.Text.IndexOf(vbCrLf & "What")
                dlg.btnFocus.PerformClick()
                dlg.txtChallenges.SelectionStart = dlg.txtChallenges.Text.Length
                dlg.btnFocus.PerformClick()
            End Sub)
        Assert.Equal({"What stops us?", "How to sell more tickets?"}, Map.CentralTopic.SubTopics.Cast(Of Topic).Select(Function(t) t.Text).ToArray())
    End Sub

    <Fact>
    Public Sub Idea_TypedIdeasBecomeSubtopicsOfTheSelectedTopicWithTheLightbulb()
        Start(False)
        Dim parent = Map.CentralTopic.AddSubTopic("Holiday")
        Map.Selection.Add(parent)
        For n = 1 To 2
            ' A copy per pass, so the lambda captures this pass's number.
            Dim i = n
            WithDialog(Of frmEnterIdeas)(AddressOf Cmd("idea").DoClick,
                Sub(dlg)
                    ' The blank line is skipped and the spaces around "Mountains" are trimmed.
                    dlg.txtIdeas.Text = "Beach " & i & vbCrLf & vbCrLf & "  Mountains " & i & "  "
                    dlg.btnOK.PerformClick()
                End Sub)
        Next
        Assert.Equal({"Beach 1", "Mountains 1", "Beach 2", "Mountains 2"}, parent.SubTopics.Cast(Of Topic).Select(Function(t) t.Text).ToArray())
        Assert.True(parent.SubTopics.Cast(Of Topic).All(Function(t) Icons(t).SequenceEqual({MmStockIcon.mmStockIconLightbulb})))
        ' One marker group of the add-in, however often ideas come in; the map's own stock icons are not added again.
        Dim groups = CType(Map.MapMarkerGroups, MapMarkerGroupsClass).Items
        Assert.Single(groups.Where(Function(g) g.Name = "Brainstorm"))
        Assert.Single(groups.SelectMany(Function(g) g.Items).Where(Function(m) m.Icon IsNot Nothing AndAlso m.Icon.StockIcon = MmStockIcon.mmStockIconLightbulb))
        ' Cancel adds nothing.
        WithDialog(Of frmEnterIdeas)(AddressOf Cmd("idea").DoClick, Sub(dlg)
                                                                       dlg.txtIdeas.Text = "Never"
                                                                       dlg.btnCancel.PerformClick()
                                                                   End Sub)
        ' Cancel leaves the four ideas from the two OK rounds.
        Assert.Equal(4, parent.SubTopics.Count)
    End Sub

    <Fact>
    Public Sub Inspiration_ShowsCardsOfTheDeck_AFavouriteIsSavedAtShutdown()
        Directory.CreateDirectory(Path.GetDirectoryName(localDeck))
        ' Builds a two-card deck, saves it as the user's deck, then empties memory, so the
        ' inspiration command has to load it from the file.
        DeckClear()
        For Each cardText In {"First card", "Second card"}
            Dim c As New Card
            CardInit(c)
            c.Text = cardText
            c.Type = "Regular"
            c.Mode = "Ideas"
            CardCreate(c)
        Next
        DeckSave(localDeck)
        DeckClear()
        Start(False)
        Cmd("inspiration").DoClick()
        Dim cards = PaneForm.cards
        Assert.True(cards.Visible)
        Dim shown = cards.lblCardText.Text
        Assert.Contains(shown, {"First card", "Second card"})
        ' Making the shown card a favourite marks the deck as changed.
        cards.btnFavorite.PerformClick()
        Assert.True(deckchanged)
        Cmd("inspiration").DoClick()
        ' A second click moves on, which in a two-card deck means the other card.
        Assert.NotEqual(shown, cards.lblCardText.Text)
        cards.btnNextFavorite.PerformClick()
        ' With one favourite, the favourite arrow comes back to the first card shown.
        Assert.Equal(shown, cards.lblCardText.Text)
        Dim form = PaneForm
        ' Disconnecting writes the changed deck to the user's file, which the checks below read.
        AddIns.Disconnect(addIn)
        Assert.Empty(app.Panes.Items)
        ' The split button and the pane's form go with the add-in.
        Assert.Empty(app.RibbonTabs.Items(0).Items.Single(Function(g) g.Uri = "http://www.elnerex.com/MindManager/Ribbon/2007/ToolsGroup").Controls.Items)
        Assert.True(form.IsDisposed)
        cards.Dispose()
        form.Dispose()
        Dim saved = File.ReadAllText(localDeck)
        Assert.Contains("<Text>" & shown & "</Text>", saved)
        ' Exactly one card was saved as a favourite.
        Assert.Equal(1, saved.Split({"<Favorite>True</Favorite>"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub EditCard_NewCardFromThePane_IsAddedOnSave_NotOnCancel()
        Start(False)
        Cmd("inspiration").DoClick()
        Dim count = DeckCount()
        Dim newButton = PaneForm.cards.btnNew
        WithDialog(Of frmEditCard)(AddressOf newButton.PerformClick,
            Sub(dlg)
                ' OK starts out disabled in a new card's dialog.
                Assert.False(dlg.OK_Button.Enabled)
                dlg.txtPrompt.Text = "Ask a stranger"
                dlg.txtFocusWord.Text = "Stranger"
                dlg.rdoImpulse.Checked = True
                ' Index 2 is stored as Type "Word".
                dlg.cboCardType.SelectedIndex = 2
                dlg.OK_Button.PerformClick()
            End Sub)
        Assert.Equal(count + 1, DeckCount())
        Assert.True(deckchanged)
        Dim saved = Path.GetTempFileName()
        DeckSave(saved)
        ' The saved XML is cut at each "<card>", and the piece with the new prompt is checked.
        Dim card = File.ReadAllText(saved).Split({"<card>"}, StringSplitOptions.None).Single(Function(x) x.Contains("Ask a stranger"))
        File.Delete(saved)
        Assert.Contains("<Word>Stranger</Word>", card)
        Assert.Contains("<Type>Word</Type>", card)
        Assert.Contains("<Mode>Ideas</Mode>", card)
        WithDialog(Of frmEditCard)(AddressOf newButton.PerformClick,
            Sub(dlg)
                dlg.txtPrompt.Text = "Not kept"
                dlg.Cancel_Button.PerformClick()
            End Sub)
        ' Cancel adds no card.
        Assert.Equal(count + 1, DeckCount())
    End Sub

    <Fact>
    Public Sub LoadDeckFromText_OnTheCardsPage_ConfirmedHeader_ItsCardsShow()
        Start(False)
        Cmd("inspiration").DoClick()
        Dim txt = Path.GetTempFileName()
        ' A header row, then one tab-separated card with the same columns.
        File.WriteAllLines(txt, {String.Join(vbTab, "No", "Type", "Mode", "Name", "Back", "Language", "Text", "Word", "Image", "Favorite"),
                                 String.Join(vbTab, "1", "Regular", "Ideas", "Door", "Ask who comes", "English", "Sell tickets at the door", "Door", "", "False")})
        WithDialogs(AddressOf PaneButton("Load deck from text...").PerformClick,
                    Sub(dlg)
                        ' As a user would: into the file's folder first (the folder the dialog recalls may be gone), then the file.
                        Dim fileName = dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                        For Each typed In {Path.GetDirectoryName(txt), txt}
                            fileName.Text = typed
                            dlg.AcceptButton.PerformClick()
                        Next
                    End Sub,
                    Sub(confirm) confirm.DialogResult = DialogResult.Yes)
        File.Delete(txt)
        ' The text file's single card replaces the open deck.
        Assert.Equal(1, DeckCount())
        Assert.Equal("Sell tickets at the door", PaneForm.cards.lblCardText.Text)
        Assert.Equal("Door", PaneForm.cards.lblCardWord.Text)
        Assert.Equal("Ideas", gcard.Mode)
        Assert.Equal("English", gcard.Language)
        Assert.True(deckchanged)
    End Sub

    <Fact>
    Public Sub DeleteBranchSet_TheChosenSetGoesWithItsBranches_TheNextKeepsItsOwn()
        Start(False)
        Dim pane = PaneForm
        Dim count = BranchSetCount("categorization")
        For Each name In {"Guests", "Venues"}
            pane.txtSetName.Text = name
            ' Creating a set selects it, so the text typed next is stored under that set.
            PaneButton("New branch set").PerformClick()
            pane.txtBranches.Text = name & " 1" & vbCrLf & name & " 2"
        Next
        ' count is the index of "Guests", the first set created here.
        pane.cboBranchSet.SelectedIndex = count
        PaneButton("Delete").PerformClick()
        Assert.Equal(count + 1, BranchSetCount("categorization"))
        Assert.Equal("Venues", BranchSetRead("categorization", count))
        Assert.Equal("Venues 1" & vbCrLf & "Venues 2", BranchesRead("categorization", count))
        Assert.DoesNotContain("Guests", pane.cboBranchSet.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub SelectionEvents_ThePaneFollowsTheSelectedTopic()
        Start(False)
        Dim topic = Map.CentralTopic.AddSubTopic("Budget")
        Map.Selection.Add(topic)
        Assert.Equal("Budget", PaneForm.lblTopic.Text)
        ' With no selection the pane shows the central topic again.
        Map.Selection.RemoveAll()
        Assert.Equal("Central Topic", PaneForm.lblTopic.Text)
    End Sub
End Class
