' Keeps a deck of Card structures in memory and lets callers browse a filtered, shuffled subset of
' it. Decks come in from XML (DeckLoad) or a tab-separated text file (DeckLoadTxt) and go out to
' XML (DeckSave). Every change to the deck ends by rebuilding three index maps in order: selection
' maps a position to a deck index for the chosen type and mode, favorites maps a position to a
' deck index for favourite cards within selection, and randomlookup maps a position to a shuffled
' selection position. CardGetNext and CardGetPrevious walk those maps and set deckindex, the
' shared cursor used by CardRead, CardUpdate, CardDelete, IsFavorite and StoreFavorite, so those
' act on whichever card navigation or the last rebuild left current.
Imports System.Xml

Module mdlCards
    'cards globals
    Private defaultcardsfile As String = My.Resources.MmBrainstormAddIn.CardsFilePath ' "Cards.xml"
    ''' <summary>
    ''' When False, randomlookup becomes the identity map, so browsing follows the order of
    ''' selection.
    ''' </summary>
    Private userandom As Boolean = True 'randomize display of cards
    Private deck As New List(Of Card) 'full list of cards
    ''' <summary>
    ''' Index into deck of the current card; -1 means no card is current.
    ''' </summary>
    Private deckindex As Integer = 0 'where in deck are we
    ''' <summary>
    ''' Keys are consecutive positions from 0, values are deck indices of the cards that passed the
    ''' type/mode filter.
    ''' </summary>
    Private selection As New Dictionary(Of Integer, Integer) 'face card selection
    Private selectionindex As Integer = 0
    Private favorites As New Dictionary(Of Integer, Integer) 'favorites card selection
    Private favoriteindex As Integer = 0
    ''' <summary>
    ''' Keys are selection positions 0..n-1, values are the same positions in shuffled order.
    ''' </summary>
    Private randomlookup As New Dictionary(Of Integer, Integer) 'current order of cards
    ''' <summary>
    ''' Remembered so CardUpdate and RebuildAll can rebuild the selection with the last filter.
    ''' </summary>
    Private currentcardtype As String = "Regular" 'the last card selection
    Private currentchallengetype As String = "Challenge" 'the last challenge selection
    '
    Public Structure Card
        Public Cardno As Integer
        Public Version As String
        Public Created As String
        Public Modified As String
        Public Language As String 'default is English
        Public Type As String 'regular, area, transformation...
        Public Mode As String 'individual or group or both?
        Public Name As String 'name
        Public Text As String 'card text, unique
        Public Word As String 'text that replaces avatar photo
        Public Image As String 'image name (for photo)
        Public BackText As String 'back card text
        Public Used As Boolean 'card used
        Public Favorite As Boolean 'card marked favorite
        Public Custom As String 'reserved for user defined data (not unique)
    End Structure

    Public gcard As Card 'the last card we used
    '

    ''' <summary>
    ''' get the default card file
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCardsFile() As String
        ' Returns a relative path, so where it points depends on the caller's base directory.
        Return System.IO.Path.Combine("BrainstormingAddIn", defaultcardsfile)
    End Function
    '
    ''' <summary>
    ''' choose which cards we are playing with
    ''' </summary>
    ''' <param name="cardtype"></param>
    ''' <param name="mode"></param>
    Public Sub CardSelect(cardtype As String, mode As String)
        ' Order matters: favorites and randomlookup are both built from selection, so selection
        ' must be rebuilt first.
        RebuildSelection(cardtype, mode)
        RebuildFavorites()
        RebuildRandomLookup()
    End Sub
    '
    Public Function CardGetNext(Optional favorite As Boolean = False) As Card
        Dim tmpcard As New Card
        CardInit(tmpcard) 'initialize as empty for cases there nothing is selected
        ' With nothing selected the caller gets the CardInit placeholder, and -1 makes IsFavorite
        ' and CardRead treat no card as current.
        If (selection.Count <= 0) Then
            deckindex = -1 'signals no cards in selection
            Return tmpcard
        ElseIf (favorite = True And favorites.Count <= 0) Then 'if no items in favorites get out
            deckindex = -1
            Return tmpcard
        Else
            If favorite Then
                favoriteindex += 1
                If favoriteindex > (favorites.Count - 1) Then
                    favoriteindex = 0 'at end go to top
                End If
                ' favorites holds deck indices directly, so favourite browsing follows selection
                ' order and ignores randomlookup.
                deckindex = favorites.Item(favoriteindex)
                Return deck(deckindex)
            Else
                selectionindex += 1
                If selectionindex > (selection.Count - 1) Then
                    selectionindex = 0  'at end go to top
                End If
                ' Two lookups: randomlookup turns the position into a shuffled selection position,
                ' and selection turns that into a deck index.
                deckindex = selection.Item(randomlookup.Item(selectionindex)) 'get randomized pointer to cards selected
                Return deck(deckindex)
            End If
        End If
    End Function
    '
    Public Function CardGetPrevious(Optional favorite As Boolean = False) As Card
        Dim tmpcard As New Card
        CardInit(tmpcard) 'initialize as empty for cases there nothing is selected
        If (selection.Count <= 0) Then 'if no items in selection get out
            deckindex = -1 'signals no cards in selection
            Return tmpcard
        ElseIf (favorite = True And favorites.Count <= 0) Then 'if no items in favorites get out
            deckindex = -1
            Return tmpcard
        Else
            If favorite Then
                favoriteindex -= 1
                If favoriteindex < 0 Then
                    favoriteindex = favorites.Count - 1  'at top go to end
                End If
                deckindex = favorites.Item(favoriteindex)
                Return deck(deckindex)
            Else
                selectionindex -= 1
                If selectionindex < 0 Then
                    selectionindex = selection.Count - 1  'at top go to last item
                End If
                deckindex = selection.Item(randomlookup.Item(selectionindex)) 'get randomized order
                Return deck(deckindex)
            End If
        End If
    End Function
    '
    Public Function IsFavorite() As Boolean
        ' Guards against -1, which would otherwise throw on the deck lookup.
        If deckindex >= 0 Then
            Return deck(deckindex).Favorite
        End If
        Return False
    End Function
    '
    Public Sub StoreFavorite(value As Boolean)
        Dim tmpcard As New Card
        Current2Card(tmpcard)
        tmpcard.Favorite = value
        Card2Current(tmpcard)
        RebuildFavorites() 'update the cache
    End Sub
    '
    Public Function HasFavorites() As Boolean
        Return favorites.Count > 0
    End Function
    '
    Private Sub Current2Card(ByRef c As Card)
        'copy current card of the deck into c
        c.Cardno = deck(deckindex).Cardno
        c.Version = deck(deckindex).Version
        c.Created = deck(deckindex).Created
        c.Modified = deck(deckindex).Modified
        c.Language = deck(deckindex).Language
        c.Type = deck(deckindex).Type
        c.Mode = deck(deckindex).Mode
        c.Name = deck(deckindex).Name
        c.Text = deck(deckindex).Text
        c.Word = deck(deckindex).Word
        c.Image = deck(deckindex).Image
        c.BackText = deck(deckindex).BackText
        c.Used = deck(deckindex).Used
        c.Favorite = deck(deckindex).Favorite
        c.Custom = deck(deckindex).Custom
    End Sub
    '
    Private Sub Card2Current(ByRef c As Card)
        'save c as current card of the deck
        Dim tmpcard As New Card
        tmpcard.Cardno = c.Cardno
        tmpcard.Version = c.Version
        tmpcard.Created = c.Created
        tmpcard.Modified = c.Modified
        tmpcard.Language = c.Language
        tmpcard.Type = c.Type
        tmpcard.Mode = c.Mode
        tmpcard.Name = c.Name
        tmpcard.Text = c.Text
        tmpcard.Word = c.Word
        tmpcard.Image = c.Image
        tmpcard.BackText = c.BackText
        tmpcard.Used = c.Used
        tmpcard.Favorite = c.Favorite
        tmpcard.Custom = c.Custom
        deck(deckindex) = tmpcard 'replace it in the deck
    End Sub
    '
    Public Function CardCreate(cardtocreate As Card) As Boolean
        Try
            deck.Add(cardtocreate) 'attempt to add to deck
        Catch
            MsgBox(My.Resources.MmBrainstormAddIn.errorCardCreate)
            Return False
        End Try
        RebuildAll()
        Return True
    End Function
    '
    Public Function CardRead(ByRef card As Card) As Boolean
        If deckindex < 0 Then
            CardInitNew(card)
            Return False
        End If
        Try
            Current2Card(card)
        Catch
            MsgBox(My.Resources.MmBrainstormAddIn.errorCardIndex & deckindex.ToString)
            Return False
        End Try
        Return True
    End Function
    '
    Public Function CardUpdate(card As Card) As Boolean
        If deckindex >= 0 Then 'if valid index overwrite it
            Card2Current(card)
        Else
            CardCreate(card) 'else create it
        End If
        RebuildSelection(currentcardtype, currentchallengetype)
        RebuildFavorites()
        RebuildRandomLookup()
        Return True
    End Function
    '
    Public Function CardDelete() As Boolean
        If deckindex >= 0 Then
            Try
                If deck.Count > 1 Then
                    deck.RemoveAt(deckindex)
                Else
                    DeckClear()
                    deckindex = -1
                End If
            Catch
                MsgBox(My.Resources.MmBrainstormAddIn.errorCardDelete & deckindex.ToString)
            End Try
            RebuildAll()
        End If
    End Function
    '
    Private Sub RebuildSelection(cardtype As String, mode As String)
        Dim tmppersonal As String = ""
        If mode = "Challenge" Then 'we only select from the challenge cards
            selection.Clear()
            Dim lastindex As Integer = 0
            For i As Integer = 0 To deck.Count - 1
                Dim ctmp As Card = deck(i)
                If ctmp.Mode = "Challenge" Then
                    selection.Add(lastindex, i)
                    lastindex += 1
                End If
            Next
        Else 'we select cards based on group or individual
            selection.Clear()
            Dim lastindex As Integer = 0
            For i As Integer = 0 To deck.Count - 1
                Dim ctmp As Card = deck(i)
                If ctmp.Type = cardtype And deck(i).Mode <> "Challenge" Then
                    selection.Add(lastindex, i)
                    lastindex += 1
                End If
            Next
        End If
        currentchallengetype = mode
        currentcardtype = cardtype
        selectionindex = 0 'refocus card back on beginning
    End Sub
    '
    Private Sub RebuildFavorites()
        favorites.Clear()
        Dim lastindex As Integer = 0
        For i As Integer = 0 To selection.Count - 1
            If deck.Item(selection.Item(i)).Favorite = True Then
                favorites.Add(lastindex, selection.Item(i))
                lastindex += 1
            End If
        Next
        favoriteindex = 0 'reset
    End Sub
    '
    Private Sub RebuildRandomLookup()
        Dim ti As Integer 'index
        Dim tv As Integer 'value
        Dim r As Integer
        Dim ltmp As New List(Of Integer)
        ltmp.Clear()
        randomlookup.Clear()
        For ti = 0 To selection.Count - 1
            ltmp.Add(ti)
        Next ti
        For ti = 0 To selection.Count - 1
            If ltmp.Count > 0 Then
                r = CInt(Int(ltmp.Count * Rnd()))
            Else
                r = 0 'default 0 - prevents unexpected behavior in prior step
            End If
            tv = (ltmp.Item(r))
            ltmp.RemoveAt(r)
            If userandom Then
                randomlookup.Add(ti, tv) 'customize
            Else
                randomlookup.Add(ti, ti) 'not customized
            End If
        Next ti
    End Sub
    '
    Private Sub RebuildAll()
        'signal cards need rebuilding
        CardSelect(currentcardtype, currentchallengetype)
        RebuildFavorites()
        RebuildRandomLookup()
        ' The first deck card becomes current, or none when the deck is empty.
        If deck.Count > 0 Then
            deckindex = 0
        Else
            deckindex = -1
        End If
    End Sub
    '
    Public Sub DeckLoad(filename As String)
        Dim reader As New XmlTextReader(filename)
        ' Stops the reader from resolving external resources such as DTDs.
        reader.XmlResolver = Nothing
        Try
        reader.MoveToContent()
        Dim tmpcard As New Card 'temp
        Dim strname As String = ""
        CardInit(tmpcard)
        ' The old deck is discarded only once the file has been opened and positioned.
        deck.Clear()
        Do While (reader.Read())
            Select Case reader.NodeType
                Case XmlNodeType.Element
                    ' The remembered name tells the following Text node which field it fills.
                    strname = reader.Name
                    If (reader.HasAttributes) Then
                        Do While (reader.MoveToNextAttribute())
                            'handle attributes here
                        Loop
                    End If
                ' Text of unknown elements is ignored, and a field whose element has no text keeps
                ' its CardInit value.
                Case XmlNodeType.Text
                    If strname = "Cardno" Then
                        ' CInt and CBool throw on malformed text; the exception leaves this method
                        ' after Finally has run.
                        tmpcard.Cardno = CInt(reader.Value)
                    ElseIf strname = "Version" Then
                        tmpcard.Version = reader.Value
                    ElseIf strname = "Created" Then
                        tmpcard.Created = reader.Value
                    ElseIf strname = "Modified" Then
                        tmpcard.Modified = reader.Value
                    ElseIf strname = "Language" Then
                        tmpcard.Language = reader.Value
                    ElseIf strname = "Type" Then
                        tmpcard.Type = reader.Value
                    ElseIf strname = "Mode" Then
                        tmpcard.Mode = reader.Value
                    ElseIf strname = "Name" Then
                        tmpcard.Name = reader.Value
                    ElseIf strname = "Text" Then
                        tmpcard.Text = reader.Value
                    ElseIf strname = "Word" Then
                        tmpcard.Word = reader.Value
                    ElseIf strname = "Image" Then
                        tmpcard.Image = reader.Value
                    ElseIf strname = "BackText" Then
                        tmpcard.BackText = reader.Value
                    ElseIf strname = "Used" Then
                        tmpcard.Used = CBool(reader.Value)
                    ElseIf strname = "Favorite" Then
                        tmpcard.Favorite = CBool(reader.Value)
                    ElseIf strname = "Custom" Then
                        tmpcard.Custom = reader.Value
                    End If
                Case XmlNodeType.EndElement
                    ' The name check is case-sensitive, so it matches the lowercase card element
                    ' that DeckSave writes.
                    If reader.Name = "card" Then 'end of one item
                        deck.Add(tmpcard)
                        CardInit(tmpcard) '(need to reset before next node)
                    End If
            End Select
        Loop
        Finally
        ' Runs even when parsing fails, so the maps match whatever part of the deck was loaded.
        reader.Close()
        'reset everything
        RebuildAll()
        End Try
    End Sub
    '
    Public Sub DeckSave(ByRef filename As String)
        Dim i As Integer = 0
        Dim tmpcard As Card
        Dim writer As New XmlTextWriter(filename, System.Text.Encoding.UTF8)
        writer.Formatting = Formatting.Indented
        writer.WriteStartDocument()
        writer.WriteComment(My.Resources.MmBrainstormAddIn.xmlBranchComment)
        writer.WriteStartElement("deck")
        For Each tmpcard In deck
            writer.WriteStartElement("card")
            ' Numbers cards by save position, so the Cardno held in memory is not written.
            i += 1
            writer.WriteStartElement("Cardno")
            writer.WriteString(CStr(i)) 'cardno is index + 1
            writer.WriteEndElement()
            writer.WriteStartElement("Version")
            writer.WriteString(tmpcard.Version)
            writer.WriteEndElement()
            writer.WriteStartElement("Created")
            writer.WriteString(tmpcard.Created)
            writer.WriteEndElement()
            writer.WriteStartElement("Modified")
            writer.WriteString(tmpcard.Modified)
            writer.WriteEndElement()
            writer.WriteStartElement("Language")
            writer.WriteString(tmpcard.Language)
            writer.WriteEndElement()
            writer.WriteStartElement("Type")
            writer.WriteString(tmpcard.Type)
            writer.WriteEndElement()
            writer.WriteStartElement("Mode")
            writer.WriteString(tmpcard.Mode)
            writer.WriteEndElement()
            writer.WriteStartElement("Name")
            writer.WriteString(tmpcard.Name)
            writer.WriteEndElement()
            writer.WriteStartElement("Text")
            writer.WriteString(tmpcard.Text)
            writer.WriteEndElement()
            writer.WriteStartElement("Word")
            writer.WriteString(tmpcard.Word)
            writer.WriteEndElement()
            writer.WriteStartElement("Image")
            writer.WriteString(tmpcard.Image)
            writer.WriteEndElement()
            writer.WriteStartElement("BackText")
            writer.WriteString(tmpcard.BackText)
            writer.WriteEndElement()
            writer.WriteStartElement("Used")
            ' CStr writes "True" or "False", which CBool in DeckLoad reads back.
            writer.WriteString(CStr(tmpcard.Used))
            writer.WriteEndElement()
            writer.WriteStartElement("Favorite")
            writer.WriteString(CStr(tmpcard.Favorite))
            writer.WriteEndElement()
            writer.WriteStartElement("Custom")
            writer.WriteString(tmpcard.Custom)
            writer.WriteEndElement()
            writer.WriteEndElement() 'card
        Next
        writer.WriteEndElement() 'deck
        writer.Close()
    End Sub
    '
    Public Sub DeckLoadTxt(filename As String)
        Dim tmpcard As Card
        ' Ten empty fields so the confirmation box can still be built when the file is empty.
        Dim fields() As String = {"", "", "", "", "", "", "", "", "", ""}
        tmpcard = New Card
        Dim i1 As Integer = FreeFile()
        FileOpen(i1, filename, OpenMode.Input)
        Try
        Dim i As Integer = 0
        Dim line As String
        If Not (EOF(i1)) Then
            line = LineInput(i1)
            fields = Split(line, vbTab)
        End If
        If MsgBox("Structure=" & vbCr & fields(0) & vbCr & fields(1) & vbCr & fields(2) & vbCr & fields(3) & vbCr _
           & fields(4) & vbCr & fields(5) & vbCr & fields(6) & vbCr & fields(7) & vbCr & fields(8) & vbCr & fields(9) & vbCr & vbCr & "ok?", vbYesNo) = vbYes Then
            CardInit(tmpcard)
            deck.Clear()
            Do While Not (EOF(i1)) 'we are not at eof
                line = LineInput(i1)
                fields = Split(line, vbTab) 'get a line with tabs
                If Not Trim(fields(1)) = "" Then
                    tmpcard.Cardno = i
                    tmpcard.Type = fields(1)
                    tmpcard.Mode = fields(2)
                    tmpcard.Name = fields(3)
                    tmpcard.BackText = fields(4)
                    tmpcard.Language = fields(5)
                    tmpcard.Text = fields(6)
                    tmpcard.Word = fields(7)
                    tmpcard.Image = fields(8)
                    ' CBool throws when column 9 is not a boolean value.
                    tmpcard.Favorite = CBool(fields(9))
                    i += 1
                    deck.Add(tmpcard)
                    CardInit(tmpcard)
                End If
            Loop
        End If
        Finally
        FileClose(i1)
        'reset everything
        RebuildAll()
        End Try
    End Sub
    '
    Public Sub DeckClear()
        ' RebuildAll leaves the maps empty and deckindex at -1.
        deck.Clear()
        RebuildAll()
    End Sub
    '
    Public Function DeckCount() As Integer
        Return deck.Count
    End Function
    '
    ''' <summary>
    ''' end of all cards
    ''' </summary>
    ''' <param name="tmpcard">have no cards left - reset</param>
    Public Sub CardInit(ByRef tmpcard As Card)
        tmpcard.Cardno = 0
        tmpcard.Version = ""
        tmpcard.Created = ""
        tmpcard.Modified = ""
        tmpcard.Language = ""
        tmpcard.Type = ""
        tmpcard.Mode = ""
        tmpcard.Name = ""
        tmpcard.Text = "No Cards"
        tmpcard.Word = ""
        tmpcard.Image = ""
        tmpcard.BackText = ""
        tmpcard.Used = False
        tmpcard.Favorite = False
        tmpcard.Custom = ""
    End Sub
    '
    ''' <summary>
    ''' start new card - name... is Me.Deck.Count + 1
    ''' </summary>
    ''' <param name="tmpcard"></param>
    Public Sub CardInitNew(ByRef tmpcard As Card)
        Dim ci As Integer = deck.Count + 1
        tmpcard.Cardno = 0
        tmpcard.Version = ""
        tmpcard.Created = ""
        tmpcard.Modified = ""
        tmpcard.Language = ""
        tmpcard.Type = "Regular" 'default is regular
        tmpcard.Mode = "All" 'default is all
        tmpcard.Name = ""
        tmpcard.Text = My.Resources.MmBrainstormAddIn.cardNewCard & " (" & ci.ToString & ")" 'default is new card with index name
        tmpcard.Word = ""
        tmpcard.Image = ""
        tmpcard.BackText = ""
        tmpcard.Used = False
        tmpcard.Favorite = False
        tmpcard.Custom = ""
    End Sub
    '
    Public Sub DisplayCard(c As Card)
        Dim s As String = "" 'debugging routine
        s = s & "Cardno=" & c.Cardno & vbCrLf
        s = s & "Version=" & c.Version & vbCrLf
        s = s & "Created=" & c.Created & vbCrLf
        s = s & "Modified=" & c.Modified & vbCrLf
        s = s & "Language=" & c.Language & vbCrLf
        s = s & "Type=" & c.Type & vbCrLf
        s = s & "Mode=" & c.Mode & vbCrLf
        s = s & "Name=" & c.Name & vbCrLf
        s = s & "Text=" & c.Text & vbCrLf
        s = s & "Word=" & c.Word & vbCrLf
        s = s & "Image=" & c.Image & vbCrLf
        s = s & "BackText=" & c.BackText & vbCrLf
        s = s & "Used=" & c.Used & vbCrLf
        s = s & "Favorite=" & c.Favorite & vbCrLf
        s = s & "Custom=" & c.Custom & vbCrLf
        MsgBox(s)
    End Sub
    '
End Module
