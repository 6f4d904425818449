''' <summary>
''' Wraps the host mind-map application's interop objects behind MA-prefixed calls that let other
''' code read and edit the active map: file paths under a BrainstormingAddIn folder, topic search
''' and creation, attributes, icon markers, undo transactions and selection. setMMapp must run
''' first, because every call reaches the application through the module's mmapp field.
''' MAGetCurrentMap, MAGetCentralTopic and MAStartUndo refresh the shared currentmap, which the
''' editability, undo-end and selection calls read. MAGetCentralTopic also caches the central topic
''' that MAFindTopic falls back to. MATopic and MAMap each wrap one interop reference, so callers
''' pass these structures around. Icon calls first make sure the map has an icon marker group named
''' by the connectName resource that holds the question mark, lightbulb and exclamation stock icons.
''' </summary>
Module mdlMapAPI
    Dim mmapp As Elnerex.MindManager.Interop.Application = Nothing
    Dim mmtaskpane As Elnerex.MindManager.Interop.TaskPane = Nothing
    Public deckchanged As Boolean = False

    ''' <summary>
    ''' Value type holding one document reference; copies of it share the same document.
    ''' </summary>
    Public Structure MAMap
        Dim map As Elnerex.MindManager.Interop.Document
    End Structure

    Public Structure MATopic
        Dim topic As Elnerex.MindManager.Interop.Topic
    End Structure

    ''' <summary>
    ''' Shared state refreshed by the calls below; foundtopic carries the recursive search result
    ''' out to MAFindTopic, and undotransaction links MAStartUndo to MAEndUndo.
    ''' </summary>
    Dim currentmap As MAMap
    Dim centraltopic As MATopic
    Dim foundtopic As Elnerex.MindManager.Interop.Topic
    Dim undotransaction As Elnerex.MindManager.Interop.Transaction

    ''' <summary>
    ''' Must run before any other member; it also drops cached map and topic references so nothing
    ''' from an earlier application object is reused.
    ''' </summary>
    Public Sub setMMapp(ByVal mmappobj As Elnerex.MindManager.Interop.Application, ByVal taskpane As Elnerex.MindManager.Interop.TaskPane)
        mmapp = mmappobj
        mmtaskpane = taskpane
        currentmap.map = Nothing
        centraltopic.topic = Nothing
        foundtopic = Nothing
    End Sub

    Public Sub MAShowGui()
        mmtaskpane.TabVisible = True
    End Sub

    ''' <summary>
    ''' Builds &lt;local data folder&gt;\BrainstormingAddIn\filename and creates the folder on the
    ''' way, since callers write files there; returns "" when setMMapp has not supplied an
    ''' application.
    ''' </summary>
    Public Function MAGetLocalDataPath(ByVal filename As String) As String
        MAGetLocalDataPath = ""

        If Not IsNothing(mmapp) Then
            MAGetLocalDataPath = mmapp.GetPath(Elnerex.MindManager.Interop.MmDirectory.mmDirectoryLocal)
            MAGetLocalDataPath = System.IO.Path.Combine(MAGetLocalDataPath, "BrainstormingAddIn")
            If Dir(MAGetLocalDataPath, FileAttribute.Normal) = "" Then
                ' Directory.CreateDirectory leaves an existing folder untouched, so reaching this
                ' line when the folder exists does no harm.
                System.IO.Directory.CreateDirectory(MAGetLocalDataPath)
            End If
            MAGetLocalDataPath = System.IO.Path.Combine(MAGetLocalDataPath, filename)
        End If
    End Function

    ''' <summary>
    ''' Resolves filename under the application directory's BrainstormingAddIn folder without
    ''' creating anything; returns "" without an application.
    ''' </summary>
    Public Function MAGetAppPath(ByVal filename As String) As String
        MAGetAppPath = ""

        If Not IsNothing(mmapp) Then
            MAGetAppPath = mmapp.GetPath(Elnerex.MindManager.Interop.MmDirectory.mmDirectoryApplication)
            MAGetAppPath = System.IO.Path.Combine(MAGetAppPath, "BrainstormingAddIn")
            MAGetAppPath = System.IO.Path.Combine(MAGetAppPath, filename)
        End If
    End Function

    ''' <summary>
    ''' Gives the same result as MAGetAppPath for the same filename.
    ''' </summary>
    Public Function MAGetImagePath(ByVal filename As String) As String
        MAGetImagePath = ""

        If Not IsNothing(mmapp) Then
            MAGetImagePath = mmapp.GetPath(Elnerex.MindManager.Interop.MmDirectory.mmDirectoryApplication)
            MAGetImagePath = System.IO.Path.Combine(MAGetImagePath, "BrainstormingAddIn")
            MAGetImagePath = System.IO.Path.Combine(MAGetImagePath, filename)
        End If
    End Function

    ''' <summary>
    ''' Like MAGetAppPath with one more level, e.g. "x.png" becomes &lt;application
    ''' dir&gt;\BrainstormingAddIn\BrainstormCardImages\x.png.
    ''' </summary>
    Public Function MAGetCardImagePath(ByVal filename As String) As String
        MAGetCardImagePath = ""

        If Not IsNothing(mmapp) Then
            MAGetCardImagePath = mmapp.GetPath(Elnerex.MindManager.Interop.MmDirectory.mmDirectoryApplication)
            MAGetCardImagePath = System.IO.Path.Combine(MAGetCardImagePath, "BrainstormingAddIn")
            MAGetCardImagePath = System.IO.Path.Combine(MAGetCardImagePath, "BrainstormCardImages")
            MAGetCardImagePath = System.IO.Path.Combine(MAGetCardImagePath, filename)
        End If
    End Function

    Public Function MAFileExists(ByVal filename As String) As Boolean
        ' Dir returns "" when nothing matches the path; "" and Nothing name no file.
        Return (filename <> "" AndAlso Dir(filename, FileAttribute.Normal) <> "")
    End Function

    ''' <summary>
    ''' Re-reads the active document on every call, so a map switch in the host is picked up; the
    ''' returned structure is a copy that wraps the same document reference as currentmap.
    ''' </summary>
    Public Function MAGetCurrentMap() As MAMap
        currentmap.map = Nothing
        currentmap.map = mmapp.ActiveDocument
        Return currentmap
    End Function

    ''' <summary>
    ''' Reads the cached currentmap without refreshing it, so the answer is for the map from the
    ''' last refresh; False when no map is cached.
    ''' </summary>
    Public Function MAIsEditable() As Boolean
        If IsNothing(currentmap.map) Then
            Return False
        Else
            Return currentmap.map.IsEditable
        End If
    End Function

    Public Function MAGetCentralTopic() As MATopic
        centraltopic.topic = Nothing
        currentmap = New MAMap
        ' Also refreshes currentmap. The cached centraltopic is the fallback start point for
        ' MAFindTopic. With no map open, the topic stays Nothing.
        currentmap = MAGetCurrentMap()
        If Not IsNothing(currentmap.map) Then centraltopic.topic = currentmap.map.VisibleCentralTopic
        Return centraltopic
    End Function

    ''' <summary>
    ''' ByRef, so the caller's own structure is cleared.
    ''' </summary>
    Public Sub MAClearTopic(ByRef topic As MATopic)
        topic.topic = Nothing
    End Sub

    ''' <summary>
    ''' True when the wrapped topic is any of the five kinds the host reports; a Nothing reference
    ''' gives False without touching the interop object.
    ''' </summary>
    Public Function MAIsTopic(ByVal topic As MATopic) As Boolean
        If Not IsNothing(topic.topic) Then
            If topic.topic.IsCentralTopic _
            Or topic.topic.IsMainTopic _
            Or topic.topic.IsSubTopic _
            Or topic.topic.IsFloatingTopic _
            Or topic.topic.IsCalloutTopic Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Depth-first, pre-order search: the topic is tested before its subtopics, children in
    ''' SubTopics order, and the first exact text match wins. Each call clears foundtopic on entry,
    ''' so after a failed search it is Nothing, and after a hit it holds the match because no
    ''' further call runs once True propagates up.
    ''' </summary>
    Private Function findtopic(ByVal topic As Elnerex.MindManager.Interop.Topic, ByVal strfind As String) As Boolean
        foundtopic = Nothing

        If strfind = topic.Text Then
            foundtopic = topic
            Return True
        Else
            For Each subtopic As Elnerex.MindManager.Interop.Topic In topic.SubTopics
                If findtopic(subtopic, strfind) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' Searches the subtree under starttopic, starttopic included; a start that is not a topic
    ''' falls back to the central topic cached by MAGetCentralTopic, so that call must have run with
    ''' a map open. Returns an empty MATopic when nothing matches.
    ''' </summary>
    Public Function MAFindTopic(ByVal starttopic As MATopic, ByVal searchtext As String) As MATopic
        MAFindTopic.topic = Nothing
        If MAIsTopic(starttopic) Then
            findtopic(starttopic.topic, searchtext)
        Else
            findtopic(centraltopic.topic, searchtext)
        End If
        MAFindTopic.topic = foundtopic
    End Function

    ''' <summary>
    ''' Adds a child with the given text; notes are written and committed only when note is
    ''' non-empty. A target that is not a topic yields an empty MATopic and changes nothing.
    ''' </summary>
    Public Function MAAddSubTopic(ByVal addtotopic As MATopic, ByVal text As String, Optional ByVal note As String = "") As MATopic
        If MAIsTopic(addtotopic) Then
            MAAddSubTopic.topic = addtotopic.topic.AddSubTopic(text)
            If note <> "" Then
                MAAddSubTopic.topic.Notes.Text = note
                MAAddSubTopic.topic.Notes.Commit()
            End If
        Else
            MAAddSubTopic = New MATopic
        End If
    End Function
    Public Function MAAddBitmapTopic(ByVal addtotopic As MATopic, ByVal bitmap As Bitmap) As MATopic
        Dim filename As String
        ' The image passes through one fixed temporary file in the local data folder, overwritten
        ' on every call and written even when the target is not a topic.
        filename = MAGetLocalDataPath("tmpimage.bmp")
        bitmap.Save(filename)
        If MAIsTopic(addtotopic) Then
            MAAddBitmapTopic.topic = addtotopic.topic.AddSubTopic("")
            MAAddBitmapTopic.topic.CreateImage(filename)
        Else
            MAAddBitmapTopic = New MATopic
        End If
    End Function


    ''' <summary>
    ''' Reuses any topic in addtotopic's subtree (itself included) whose text equals topictext,
    ''' otherwise adds a new child; e.g. adding "Cost" where a grandchild "Cost" exists returns that
    ''' grandchild, adds nothing and leaves its note unchanged.
    ''' </summary>
    Public Function MAAddUniqueTopic(ByVal addtotopic As MATopic, ByVal topictext As String, Optional ByVal topicnote As String = "") As MATopic
        MAAddUniqueTopic = MAFindTopic(addtotopic, topictext)
        If Not MAIsTopic(MAAddUniqueTopic) Then
            MAAddUniqueTopic = MAAddSubTopic(addtotopic, topictext, topicnote)
        End If
    End Function

    ''' <summary>
    ''' strarr and notearr are parallel, so notearr needs at least as many entries as strarr. Each
    ''' entry goes through MAAddUniqueTopic, so {"A","A"} adds one topic and later entries see
    ''' topics added by earlier ones.
    ''' </summary>
    Public Sub MAAddSubTopics(ByVal topic As MATopic, ByVal strarr() As String, ByVal notearr() As String)
        Dim i As Integer
        Dim str As String
        i = 0
        For Each str In strarr
            MAAddUniqueTopic(topic, str, notearr(i))
            i += 1
        Next

    End Sub

    ''' <summary>
    ''' Refreshes currentmap and opens a named transaction on it; pair each call with MAEndUndo so
    ''' the edits made in between commit as one undo step.
    ''' </summary>
    Public Sub MAStartUndo(ByVal undotext As String)
        MAGetCurrentMap()
        If Not IsNothing(currentmap.map) Then
            undotransaction = currentmap.map.NewTransaction(undotext)
            undotransaction.Start()
        End If
    End Sub

    ''' <summary>
    ''' Commits the transaction opened by MAStartUndo and relies on currentmap being unchanged since
    ''' then.
    ''' </summary>
    Public Sub MAEndUndo()
        If Not IsNothing(currentmap.map) Then
            undotransaction.Commit()
        End If
    End Sub

    Private Const e_IdeaStockIcon As Elnerex.MindManager.Interop.MmStockIcon = Elnerex.MindManager.Interop.MmStockIcon.mmStockIconLightbulb
    Private Const e_ChallengeStockIcon As Elnerex.MindManager.Interop.MmStockIcon = Elnerex.MindManager.Interop.MmStockIcon.mmStockIconQuestionMark
    Private Const e_FocusStockIcon As Elnerex.MindManager.Interop.MmStockIcon = Elnerex.MindManager.Interop.MmStockIcon.mmStockIconExclamationMark

    ''' <summary>
    ''' Makes sure the stock icon exists as a marker. It scans the document's icon groups: a
    ''' matching marker in a single-icon group is deleted and then re-added to m_BSGroup, while one
    ''' in an ordinary icon group counts as present. Only the first group with a match is
    ''' considered. Returns False if an interop call throws.
    ''' </summary>
    Private Function f_AssertStockIcon(ByVal m_Doc As Elnerex.MindManager.Interop.Document _
                                     , ByVal m_BSGroup As Elnerex.MindManager.Interop.MapMarkerGroup _
                                     , ByVal e_StockIcon As Elnerex.MindManager.Interop.MmStockIcon _
                                     , ByVal s_Label As String) As Boolean
        Dim m_thisIcon As Elnerex.MindManager.Interop.MapMarker = Nothing
        Dim m_thisGroup As Elnerex.MindManager.Interop.MapMarkerGroup
        Dim m_thisMarker As Elnerex.MindManager.Interop.MapMarker

        Try
            For Each m_thisGroup In m_Doc.MapMarkerGroups
                Select Case m_thisGroup.Type
                    Case Elnerex.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon _
                       , Elnerex.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon
                        For Each m_thisMarker In m_thisGroup
                            Select Case m_thisMarker.Type
                                Case Elnerex.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon _
                                   , Elnerex.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon
                                    If m_thisMarker.Icon.Type = Elnerex.MindManager.Interop.MmIconType.mmIconTypeStock Then
                                        If m_thisMarker.Icon.StockIcon = e_StockIcon Then
                                            m_thisIcon = m_thisMarker
                                            Exit For
                                        End If
                                    End If
                            End Select
                        Next
                        If Not m_thisIcon Is Nothing Then
                            If m_thisGroup.Type = Elnerex.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon Then
                                m_thisIcon.Delete()
                                m_thisIcon = Nothing
                            Else
                                f_AssertStockIcon = True
                            End If
                            Exit For
                        End If
                End Select
            Next
            ' Nothing here means no match was found or the match was deleted above, so the icon is
            ' added to m_BSGroup.
            If m_thisIcon Is Nothing Then
                m_thisIcon = m_BSGroup.AddStockIconMarker(s_Label, e_StockIcon)
                f_AssertStockIcon = True
            End If
        Catch ex As Exception
            f_AssertStockIcon = False
        End Try

        m_thisGroup = Nothing
        m_thisMarker = Nothing
        m_thisIcon = Nothing

    End Function

    ''' <summary>
    ''' Finds the icon group named by the connectName resource or creates it with MutuallyExclusive
    ''' off, then asserts the question mark, lightbulb and exclamation icons in that order, stopping
    ''' at the first failure; True only when the group exists and all three succeed.
    ''' </summary>
    Private Function f_AssertMarkerGroup(ByVal m_Doc As Elnerex.MindManager.Interop.Document) As Boolean
        Dim s_MarkerGroup As String = My.Resources.MmBrainstormAddIn.connectName

        Dim m_thisGroup As Elnerex.MindManager.Interop.MapMarkerGroup
        Dim m_BSGroup As Elnerex.MindManager.Interop.MapMarkerGroup

        m_BSGroup = Nothing
        m_thisGroup = Nothing
        f_AssertMarkerGroup = False

        For Each m_thisGroup In m_Doc.MapMarkerGroups
            Select Case m_thisGroup.Type
                Case Elnerex.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon
                    If m_thisGroup.Name = s_MarkerGroup Then
                        m_BSGroup = m_thisGroup
                        Exit For
                    End If
            End Select
        Next
        If m_BSGroup Is Nothing Then
            Try
                m_BSGroup = m_Doc.MapMarkerGroups.AddIconMarkerGroup(s_MarkerGroup)
                m_BSGroup.MutuallyExclusive = False
            Catch ex As Exception
                ' A failed creation leaves m_BSGroup Nothing, so the function returns False.
                m_BSGroup = Nothing
            End Try
        End If

        If Not m_BSGroup Is Nothing Then
            If f_AssertStockIcon(m_Doc, m_BSGroup, Elnerex.MindManager.Interop.MmStockIcon.mmStockIconQuestionMark, My.Resources.MmBrainstormAddIn.frmChallengesTitle) Then
                If f_AssertStockIcon(m_Doc, m_BSGroup, Elnerex.MindManager.Interop.MmStockIcon.mmStockIconLightbulb, My.Resources.MmBrainstormAddIn.frmEnterIdeasTitle) Then
                    If f_AssertStockIcon(m_Doc, m_BSGroup, Elnerex.MindManager.Interop.MmStockIcon.mmStockIconExclamationMark, My.Resources.MmBrainstormAddIn.btnFocusOnSelectedChallenge) Then
                        f_AssertMarkerGroup = True
                    End If
                End If
            End If
        End If

        m_thisGroup = Nothing
        m_BSGroup = Nothing

    End Function


    ''' <summary>
    ''' Sets one attribute, chosen by the attr string, on the wrapped topic, which is used without a
    ''' validity check. Unknown attr names and unmatched icon names change nothing, and every path
    ''' that completes returns True.
    ''' </summary>
    Public Function MASetAttr(ByVal topic As MATopic, ByVal attr As String, ByVal value1 As String, Optional ByVal value2 As String = "") As Boolean
        Dim prio As Integer
        Dim red As Byte, green As Byte, blue As Byte
        If attr = "Text" Then
            topic.topic.Text = value1
        ElseIf attr = "Notes" Then
            topic.topic.Notes.Text = value1
            topic.topic.Notes.Commit()
        ElseIf attr = "Priority" Then
            ' Val reads the leading number: "2" gives 2 and Priority2, while "7", "" or "abc" (Val
            ' 0) all end as no priority.
            prio = Val(value1)
            If prio = 0 Then
                topic.topic.Task.Priority = Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriorityNone
            ElseIf prio = 1 Then
                topic.topic.Task.Priority = Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriority1

            ElseIf prio = 2 Then
                topic.topic.Task.Priority = Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriority2
            ElseIf prio = 3 Then
                topic.topic.Task.Priority = Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriority3
            Else
                topic.topic.Task.Priority = Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriorityNone
            End If
        ElseIf attr = "TextColor" Then
            If Len(value1) <> 11 Then
                MsgBox("Error:MaSetAttr:Invalid Color Size")
            Else
                ' Colors come as three zero-padded fields at positions 1, 5 and 9, e.g. "255 128
                ' 000" yields red 255, green 128, blue 0 after the string-to-Byte conversion;
                ' alpha is always 255.
                red = Mid(value1, 1, 3)
                green = Mid(value1, 5, 3)
                blue = Mid(value1, 9, 3)
            End If
            topic.topic.TextColor.SetARGB(255, red, green, blue)
        ElseIf attr = "ShapeColor" Then
            If Len(value1) <> 11 Then
                MsgBox("Error:MaSetAttr:Invalid Color Size")
            Else
                red = Mid(value1, 1, 3)
                green = Mid(value1, 5, 3)
                blue = Mid(value1, 9, 3)
            End If
            topic.topic.FillColor.SetARGB(255, red, green, blue)
        ElseIf attr = "Custom" Then
            ' value1=attrname value2=attrvalue
            Dim customAttributes As Elnerex.MindManager.Interop.CustomAttributes = topic.topic("http://schemas.realize.se/therealizer/therealizeraddin/1.0")
            customAttributes.SetAttributeValue(value1, value2)
        ElseIf attr = "Icon" Then
            ' Only "Bulb" and "Question" map to icons; any other value2 leaves im Unknown and
            ' nothing is added. The marker group is ensured before the icon is added, and errors
            ' are traced rather than raised.
            If value1 = "PreDefined" Then
                Dim im As Elnerex.MindManager.Interop.MmStockIcon = Elnerex.MindManager.Interop.MmStockIcon.mmStockIconUnknown
                Select Case value2
                    Case "Bulb"
                        im = Elnerex.MindManager.Interop.MmStockIcon.mmStockIconLightbulb
                    Case "Question"
                        im = Elnerex.MindManager.Interop.MmStockIcon.mmStockIconQuestionMark
                End Select
                If im <> Elnerex.MindManager.Interop.MmStockIcon.mmStockIconUnknown Then
                    Try
                        If f_AssertMarkerGroup(topic.topic.Document) Then
                            topic.topic.AllIcons.AddStockIcon(im, True)
                        End If
                    Catch ex As Exception
                        Diagnostics.Trace.WriteLine("Error creating or applying map marker", ex.Message)
                    End Try
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads attributes by the same names MASetAttr uses; an attr matching no branch returns the
    ''' MAError resource text.
    ''' </summary>
    Public Function MAGetAttr(ByVal topic As MATopic, ByVal attr As String, Optional ByVal value As String = "") As String
        If attr = "Text" Then
            Return topic.topic.Text
        ElseIf attr = "Notes" Then
            Return topic.topic.Notes.Text
        ElseIf attr = "Priority" Then
            ' Maps the three priorities to "1" to "3" and anything else to "0".
            If topic.topic.Task.Priority = Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriority1 Then
                Return "1"
            ElseIf topic.topic.Task.Priority = Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriority2 Then
                Return "2"
            ElseIf topic.topic.Task.Priority = Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriority3 Then
                Return "3"
            ElseIf topic.topic.Task.Priority = Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriorityNone Then
                Return "0"
            Else
                Return "0"
            End If
        ElseIf attr = "TextColor" Then
            Dim sTextColor As String
            sTextColor = ""
            Dim red As Byte, green As Byte, blue As Byte, alpha As Byte
            topic.topic.TextColor.GetARGB(alpha, red, green, blue)
            ' Values are unpadded and space-separated, e.g. red 255, green 0, blue 12 gives "255 0
            ' 12", which differs from the 11-character form MASetAttr's color branches read.
            sTextColor = red & " " & green & " " & blue
            Return sTextColor
        ElseIf attr = "ShapeColor" Then
            Dim sFillColor As String

            sFillColor = ""
            Dim red As Byte, green As Byte, blue As Byte, alpha As Byte
            topic.topic.FillColor.GetARGB(alpha, red, green, blue)
            sFillColor = red & " " & green & " " & blue
            Return sFillColor
        ElseIf attr = "Custom" Then
            ' value=attrname
            Dim customAttributes As Elnerex.MindManager.Interop.CustomAttributes = topic.topic("http://schemas.realize.se/therealizer/therealizeraddin/1.0")
            Return customAttributes.GetAttributeValue(value)
        End If
        Return My.Resources.MmBrainstormAddIn.MAError
    End Function

    ''' <summary>
    ''' Adds the exclamation icon to the topic's user icons only after the brainstorm marker group
    ''' is ensured; nothing is added if that fails.
    ''' </summary>
    Public Sub MAMarkTopic(ByVal topic As MATopic)
        If f_AssertMarkerGroup(topic.topic.Document) Then
            topic.topic.UserIcons.AddStockIcon(Elnerex.MindManager.Interop.MmStockIcon.mmStockIconExclamationMark, True)
        End If
    End Sub

    Public Sub MASwitchTopicText(ByVal topic1 As MATopic, ByVal topic2 As MATopic)
        Dim text1 As String
        ' topic2's text is saved before it is overwritten, so the two texts swap instead of both
        ' ending as topic1's.
        text1 = MAGetAttr(topic2, "Text")
        MASetAttr(topic2, "Text", MAGetAttr(topic1, "Text"))
        MASetAttr(topic1, "Text", text1)
    End Sub

    ''' <summary>
    ''' This and the other selection calls use the cached currentmap, so MAGetCurrentMap,
    ''' MAGetCentralTopic or MAStartUndo must have set it.
    ''' </summary>
    Public Function MAHasSelection() As Boolean
        Return Not currentmap.map.Selection.IsEmpty
    End Function

    Public Sub MASelectionClear()
        currentmap.map.Selection.RemoveAll()
    End Sub

    Public Sub MASelectionAdd(ByVal topic As MATopic)
        currentmap.map.Selection.Add(topic.topic)
    End Sub

    Public Function MAGetSelectedTopic() As MATopic
        MAGetSelectedTopic.topic = currentmap.map.Selection.PrimaryTopic
    End Function

    ''' <summary>
    ''' Resizes topicarr to the selection count and fills it in selection order; an empty selection
    ''' gives a zero-length array. Always returns True.
    ''' </summary>
    Public Function MAGetSelectedTopics(ByRef topicarr() As MATopic) As Boolean
        Dim i As Integer
        i = 0
        ' ReDim to Count - 1 gives exactly Count slots, e.g. 3 selected topics give indexes 0 to
        ' 2.
        ReDim Preserve topicarr(MAGetSelectionSize() - 1)
        For Each topic As Elnerex.MindManager.Interop.Topic In currentmap.map.Selection
            topicarr(i).topic = topic
            i += 1
        Next
        MAGetSelectedTopics = True
    End Function

    Public Function MAGetSelectionSize() As Integer
        Return currentmap.map.Selection.Count
    End Function


End Module
