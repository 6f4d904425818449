''' <summary>
''' The rules the pane's jobs rest on: the card deck, the challenge list and the branch sets.
''' </summary>
Public Class ModuleTests
    Implements IDisposable

    ''' <summary>
    ''' Path.GetTempFileName creates an empty file on the spot. xUnit makes a new instance of the
    ''' class for each test, so each test gets its own file, and Dispose below deletes it.
    ''' </summary>
    Private ReadOnly tmpFile As String = Path.GetTempFileName()

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(tmpFile)
    End Sub

    ''' <summary>
    ''' Word and BackText are built from the text, so each field can be checked after a round trip.
    ''' For example, "One" gets "One word" and "One back".
    ''' </summary>
    Private Shared Sub AddCard(ByVal text As String, ByVal type As String, ByVal mode As String, Optional ByVal favorite As Boolean = False)
        Dim c As New Card
        ' CardInit runs before the fields are set, so the values assigned below override anything
        ' it puts on the card.
        CardInit(c)
        c.Text = text
        c.Type = type
        c.Mode = mode
        c.Word = text & " word"
        c.BackText = text & " back"
        c.Favorite = favorite
        CardCreate(c)
    End Sub

    <Fact>
    Public Sub Deck_SavedAndLoaded_KeepsEveryCardAndField()
        ' The deck is shared module state, so every test that uses it clears it first. Otherwise
        ' cards left by an earlier test would change the counts.
        DeckClear()
        AddCard("One", "Regular", "Ideas", True)
        ' The ampersand and angle brackets check that markup characters come back from the saved
        ' file unchanged.
        AddCard("Two & <more>", "Word", "Ideas")
        AddCard("Three", "Regular", "Challenge")
        DeckSave(tmpFile)
        DeckClear()
        Assert.Equal(0, DeckCount())
        DeckLoad(tmpFile)
        Assert.Equal(3, DeckCount())
        CardSelect("Word", "Ideas")
        Dim c = CardGetNext()
        Assert.Equal("Two & <more>", c.Text)
        Assert.Equal("Two & <more> word", c.Word)
        Assert.Equal("Two & <more> back", c.BackText)
        ' This card was the second one created after DeckClear. It carries number 2, and that
        ' number survives saving and loading.
        Assert.Equal(2, c.Cardno)
        Assert.False(c.Favorite)
        CardSelect("Regular", "Ideas")
        Assert.True(CardGetNext().Favorite)
    End Sub

    <Fact>
    Public Sub Cards_NextAndPreviousWrapOverTheSelection_FavouritesOnly_ChallengesApart()
        DeckClear()
        AddCard("A", "Regular", "Ideas")
        AddCard("B", "Regular", "Ideas", True)
        AddCard("C", "Regular", "Ideas")
        AddCard("Q", "Regular", "Challenge")
        AddCard("W", "Word", "Ideas")
        CardSelect("Regular", "Ideas")
        ' The three cards are compared only after sorting, so the test does not rely on the order
        ' in which the selection deals them.
        Dim seen = Enumerable.Range(0, 3).Select(Function(i) CardGetNext().Text).ToList()
        Assert.Equal({"A", "B", "C"}, seen.OrderBy(Function(s) s).ToArray())
        ' A fourth Next after three cards wraps around to the first card dealt.
        Assert.Equal(seen(0), CardGetNext().Text)
        ' Starting from the first card, Previous wraps back to the last card and then steps down
        ' to the middle one.
        Assert.Equal(seen(2), CardGetPrevious().Text)
        Assert.Equal(seen(1), CardGetPrevious().Text)
        ' Favourites only: B, again and again; marking another one adds it.
        Assert.True(HasFavorites())
        Assert.Equal("B", CardGetNext(True).Text)
        Assert.Equal("B", CardGetPrevious(True).Text)
        Assert.True(IsFavorite())
        CardSelect("Regular", "Ideas")
        Dim other = CardGetNext()
        ' The test skips B so that the card it marks is one that is not already a favourite.
        ' StoreFavorite applies to the card last returned.
        If other.Text = "B" Then other = CardGetNext()
        StoreFavorite(True)
        ' With two favourites, the favourites-only Next deals both, in an order the test does not
        ' fix. That is why both sides are sorted.
        Assert.Equal({"B", other.Text}.OrderBy(Function(s) s).ToArray(), {CardGetNext(True).Text, CardGetNext(True).Text}.OrderBy(Function(s) s).ToArray())
        ' Challenge cards are a selection of their own; a type without cards gives the empty card.
        CardSelect("Word", "Challenge")
        ' Q was added with the Regular type, yet it is dealt when Word is asked for. In the
        ' Challenge mode, the requested type does not keep it out.
        Assert.Equal("Q", CardGetNext().Text)
        CardSelect("Image", "Ideas")
        Assert.Equal("No Cards", CardGetNext().Text)
        Assert.False(IsFavorite())
        Dim none As New Card
        ' Reading into a fresh card fails when the selection holds no cards. The card's Type then
        ' reads "Regular".
        Assert.False(CardRead(none))
        Assert.Equal("Regular", none.Type)
    End Sub

    <Fact>
    Public Sub Challenges_ExportedAndImported_KeepTheirOrderAndBlankEntries()
        ' The challenge text has one blank entry and one entry padded with spaces. Exporting and
        ' importing keeps the blank entry in its place and trims the padding.
        ChallengesSet("How might we grow?" & vbCrLf & vbCrLf & "  Why now?  ")
        ChallengesExport(tmpFile)
        ChallengesSet("other")
        ChallengesImport(tmpFile)
        ' Before this check the list was overwritten with "other", so a matching result shows the
        ' import replaced the list rather than adding to it.
        Assert.Equal("How might we grow?" & vbCrLf & vbCrLf & "Why now?", ChallengesGet())
    End Sub

    <Fact>
    Public Sub Branches_SavedAndLoaded_KeepSetsOfBothTypesAndTheirBranches()
        ' The set names are trimmed. For the input "Who", " What " and two line breaks, the text
        ' read back is "Who", "What" and a single trailing newline.
        BranchesSetSetAll("categorization", "Who" & vbCrLf & " What " & vbCrLf & vbCrLf)
        ' Unlike challenges, the empty line between branches is dropped, and "  Staff " comes back
        ' trimmed.
        BranchesUpdate("categorization", 0, "Customers" & vbCrLf & vbCrLf & "  Staff ")
        BranchesSetSetAll("refinement", "")
        ' The set was created with index 9, yet after saving and loading it is read at position 0,
        ' with a count of 1. The lone line feed between its branches comes back as vbNewLine.
        BranchSetCreate("refinement", 9, "Steps", "First" & vbLf & "Then")
        BranchesSave(tmpFile)
        BranchesSetSetAll("categorization", "")
        BranchesSetSetAll("refinement", "")
        BranchesLoad(tmpFile)
        Assert.Equal("Who" & vbNewLine & "What" & vbNewLine, BranchSetGetAll("categorization"))
        Assert.Equal("Customers" & vbNewLine & "Staff", BranchesRead("categorization", 0))
        ' The second categorization set has no branches, so reading them gives an empty string.
        Assert.Equal("", BranchesRead("categorization", 1))
        Assert.Equal("Steps", BranchSetRead("refinement", 0))
        Assert.Equal("First" & vbNewLine & "Then", BranchesRead("refinement", 0))
        Assert.Equal(1, BranchSetCount("refinement"))
    End Sub

    <Fact>
    Public Sub MapAPI_FileExists_IsFalseForNoName()
        ' Both an empty name and Nothing give False.
        Assert.False(MAFileExists(""))
        Assert.False(MAFileExists(Nothing))
        Assert.True(MAFileExists(tmpFile))
        Assert.False(MAFileExists(tmpFile & ".none"))
    End Sub

    <Fact>
    Public Sub MapAPI_CentralTopic_IsNoneWithNoMapOpen()
        ' A new host with no document passed in has no open map, so the returned topic is Nothing.
        setMMapp(New ApplicationClass(), Nothing)
        Assert.Null(MAGetCentralTopic().topic)
    End Sub
End Class
