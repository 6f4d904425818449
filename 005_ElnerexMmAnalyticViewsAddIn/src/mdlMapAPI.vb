' Wraps the MindManager interop object model in helpers the add-in calls for file paths, icon
' export, topic creation and search, attribute reads and writes, selection handling and undo
' transactions. setMMapp must run first, because most routines go through the stored application
' object. Maps and topics travel in the small MAMap and MATopic structures. Several routines share
' module-level state: MAGetCurrentMap refreshes v_CurrentMap, which the selection and undo
' routines then read, while the recursive searches report through m_FoundTopic and the
' v_ViewTopics array. Exported marker icons are written under the local data folder and passed to
' MarkerProfileCache.
Imports Elnerex.MindManager.Interop
Imports System.IO
Imports System.Drawing.Bitmap
Imports Elnerex.MmAnalyticViewsAddIn.MarkerProfileCache

Module mdlMapAPI

    ''' <summary>
    ''' Holds one map document so callers pass a single value type around; copying the structure
    ''' copies the reference, not the document.
    ''' </summary>
    Public Structure MAMap
        Dim Map As Document
    End Structure

    ''' <summary>
    ''' Holds one topic reference; a MATopic whose Topic is Nothing is how the routines below signal
    ''' "no topic", and MAIsTopic is the check for it.
    ''' </summary>
    Public Structure MATopic
        Dim Topic As Topic
    End Structure


    ''' <summary>
    ''' Cached active map, overwritten by MAGetCurrentMap, MAGetCentralTopic and MAStartUndo; the
    ''' selection routines and MAEndUndo read it without refreshing, so one of those must have run
    ''' first.
    ''' </summary>
    Private v_CurrentMap As MAMap
    ''' <summary>
    ''' Central topic from the last MAGetCentralTopic() call; MAFindTopic falls back to it when
    ''' handed something that isn't a topic.
    ''' </summary>
    Private v_CentralTopic As MATopic
    ''' <summary>
    ''' Accumulator filled by findviewtopic. It always keeps one empty slot past the last match, so
    ''' it has i_ViewTopics + 1 elements.
    ''' </summary>
    Private v_ViewTopics() As MATopic = New MATopic(-1) {}
    Private i_ViewTopics As Integer = 0
    ''' <summary>
    ''' Result slot for the recursive findtopic, read by MAFindTopic right after the search returns.
    ''' </summary>
    Private m_FoundTopic As Topic

    ''' <summary>
    ''' Undo transaction opened by MAStartUndo and committed by MAEndUndo; only one can be open
    ''' through this module at a time.
    ''' </summary>
    Dim m_Transaction As Transaction


    'Declaration of the UserControl of Taskpane
    Dim m_Taskpane As TaskPane = Nothing

    'Should be called by MmAddIn:OnStartup(appOb as Application, Reason as MmStartupReason)
    Public Sub setMMapp(mmappobj As Elnerex.MindManager.Interop.Application, taskpane As Elnerex.MindManager.Interop.TaskPane)
        ' Stored here for every path, map and selection routine below to use.
        m_ApplicationObject = mmappobj

        m_Taskpane = taskpane

        ' Drops cached references left from an earlier start-up so no routine reads a topic or map
        ' from a previous session.
        v_CurrentMap.Map = Nothing
        v_CentralTopic.Topic = Nothing
        m_FoundTopic = Nothing


        If i_ViewTopics > 0 Then
            ' Runs to i_ViewTopics inclusive so the trailing empty slot kept by findviewtopic is
            ' cleared as well.
            For n = 0 To i_ViewTopics
                v_ViewTopics(n).Topic = Nothing
            Next
        End If

    End Sub

    Public Sub MAShowGui()
        m_Taskpane.TabVisible = True
    End Sub

    'Should work with alle MindManager versions
    'Returns the full Filename of a file in the local Data-Directory of MindManager e.g.:c:\Doc....\Elnerex\MindManager\200x\Data
    'so you don't need a hardcoded path in your code.
    Public Function MAGetLocalDataPath(ByVal filename As String) As String
        Dim s_Path As String

        ' Returns an empty string when setMMapp has not run yet.
        MAGetLocalDataPath = ""

        If Not IsNothing(m_ApplicationObject) Then
            ' Result is Local\AnalyticViewsAddIn\filename, with the add-in folder created on
            ' demand; the file itself is not created.
            s_Path = m_ApplicationObject.GetPath(MmDirectory.mmDirectoryLocal)
            s_Path = Path.Combine(s_Path, "AnalyticViewsAddIn")

            If Dir(s_Path, FileAttribute.Normal) = "" Then
                ' CreateDirectory leaves an existing folder as it is, so this call is harmless
                ' when the folder is already there.
                Directory.CreateDirectory(s_Path)
            End If

            s_Path = Path.Combine(s_Path, filename)
            MAGetLocalDataPath = s_Path
        End If

    End Function

    ''' <summary>
    ''' Same as MAGetLocalDataPath but one level deeper, in an Icons subfolder that MASaveIcons
    ''' fills and MAClearIconCache removes.
    ''' </summary>
    Public Function MAGetLocalIconPath(ByVal filename As String) As String
        Dim s_Path As String

        MAGetLocalIconPath = ""

        If Not IsNothing(m_ApplicationObject) Then
            s_Path = m_ApplicationObject.GetPath(MmDirectory.mmDirectoryLocal)
            s_Path = Path.Combine(s_Path, "AnalyticViewsAddIn")

            If Dir(s_Path, FileAttribute.Normal) = "" Then
                Directory.CreateDirectory(s_Path)
            End If


            s_Path = Path.Combine(s_Path, "Icons")

            If Dir(s_Path, FileAttribute.Normal) = "" Then
                Directory.CreateDirectory(s_Path)
            End If

            If Not IsNothing(MAGetCurrentMap.Map) Then
            End If


            s_Path = Path.Combine(s_Path, filename)
            MAGetLocalIconPath = s_Path
        End If

    End Function


    ''' <summary>
    ''' Deletes the whole Icons folder and its contents recursively; MAGetLocalIconPath recreates
    ''' the folder the next time an icon path is requested.
    ''' </summary>
    Public Sub MAClearIconCache()
        Dim s_Path As String

        s_Path = m_ApplicationObject.GetPath(Elnerex.MindManager.Interop.MmDirectory.mmDirectoryLocal)
        s_Path = Path.Combine(s_Path, "AnalyticViewsAddIn")
        s_Path = Path.Combine(s_Path, "Icons")
        If Directory.Exists(s_Path) Then
            Directory.Delete(s_Path, True)
        End If

    End Sub

    ''' <summary>
    ''' Exports the icon of every named marker in the active map as a JPEG in the Icons folder and
    ''' registers each marker and its file path with MarkerProfileCache. Groups and markers are
    ''' indexed from 1, matching the interop collections.
    ''' </summary>
    Public Sub MASaveIcons()


        Dim i_markergroup As Integer
        Dim i_iconcount As Integer
        Dim m_markergroup As MapMarkerGroup
        Dim s_iconname As String


        ' MAGetCurrentMap re-reads the active document on each call, so a map must be open for the
        ' whole loop.
        i_markergroup = MAGetCurrentMap.Map.MapMarkerGroups.Count
        For n = 1 To i_markergroup
            m_markergroup = MAGetCurrentMap.Map.MapMarkerGroups(n)
            i_iconcount = m_markergroup.Count
            For i = 1 To i_iconcount
                s_iconname = f_GetMapMarkerName(n, i)
                ' Markers whose name comes back empty, such as those in non-icon groups or those
                ' that raised an error, are skipped entirely.
                If s_iconname.Length > 0 Then
                    s_iconname = MAGetLocalIconPath(s_iconname & ".jpg")

                    ' An existing file is reused rather than saved again, so an icon written
                    ' earlier stays as it is until MAClearIconCache runs.
                    If MAFileExists(s_iconname) Then
                    Else
                        m_markergroup(i).SaveIcon(s_iconname, MmGraphicType.mmGraphicTypeJpeg)

                    End If
                    ' Runs for new and existing files alike, so every named marker is registered
                    ' even when nothing was written.
                    Call MarkerProfileCache.f_CacheMarker(m_markergroup(i), s_iconname)
                End If
            Next
            m_markergroup = Nothing
        Next


    End Sub

    ''' <summary>
    ''' Gives the base file name used for a marker's icon. Only priority, percentage, single-icon
    ''' and icon groups produce a name: a custom icon is named after its cleaned signature, a stock
    ''' icon after its Icon.Name. Any exception, such as a bad index, yields "".
    ''' </summary>
    Public Function f_GetMapMarkerName(i_GroupIndex As Integer, i_MarkerIndex As Integer) As String
        Dim m_MapMarkerGroup As MapMarkerGroup = Nothing
        f_GetMapMarkerName = ""
        Try
            m_MapMarkerGroup = MAGetCurrentMap.Map.MapMarkerGroups(i_GroupIndex)
            Select Case m_MapMarkerGroup.Type
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypePriority, MmMapMarkerGroupType.mmMapMarkerGroupTypePercentageComplete, MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon, MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon
                    If m_MapMarkerGroup(i_MarkerIndex).Icon.Type = MmIconType.mmIconTypeCustom Then
                        f_GetMapMarkerName = f_CleanFileRootName(m_MapMarkerGroup(i_MarkerIndex).Icon.CustomIconSignature)
                    Else
                        f_GetMapMarkerName = m_MapMarkerGroup(i_MarkerIndex).Icon.Name
                    End If
                Case Else
                    f_GetMapMarkerName = ""
            End Select
        Catch ex As Exception
            f_GetMapMarkerName = ""

        End Try

        m_MapMarkerGroup = Nothing
    End Function

    ''' <summary>
    ''' Strips characters that Windows rejects in file names, plus "..". Example: "a/b..c" becomes
    ''' "abc". A single dot is kept, so "a...b" becomes "a.b".
    ''' </summary>
    Private Function f_CleanFileRootName(s_FileName As String) As String
        'remove illegal file name characters from the string
        Dim s_IllegalFileChars As String()
        Dim s_IllegalFileChar As String
        s_IllegalFileChars = {"<", ">", ":", """", "/", "\", "|", "?", "*", ".."}
        If s_FileName.Length > 0 Then
            For Each s_IllegalFileChar In s_IllegalFileChars
                s_FileName = s_FileName.Replace(s_IllegalFileChar, "")
            Next
            ' A name made only of illegal characters becomes "empty" so a file can still be
            ' written; an empty input stays empty, and MASaveIcons then skips it.
            If s_FileName.Length = 0 Then
                s_FileName = "empty"
            End If
        End If

        Return (s_FileName)
    End Function

    ''' <summary>
    ''' Like MAGetLocalDataPath but under the application's install directory, and no folder is
    ''' created.
    ''' </summary>
    Public Function MAGetAppPath(ByVal filename As String) As String
        Dim s_Path As String

        MAGetAppPath = ""

        If Not IsNothing(m_ApplicationObject) Then
            s_Path = m_ApplicationObject.GetPath(MmDirectory.mmDirectoryApplication)
            s_Path = Path.Combine(s_Path, "AnalyticViewsAddIn")
            s_Path = Path.Combine(s_Path, filename)
            MAGetAppPath = s_Path
        End If

    End Function

    ''' <summary>
    ''' Builds a path to an image under the application's AnalyticViewsAddIn folder; "" when
    ''' setMMapp has not run.
    ''' </summary>
    Public Function MAGetImagePath(s_Filename As String, Optional ByVal b_Return16x16 As Boolean = False) As String
        Dim s_Path As String = ""

        If Not IsNothing(m_ApplicationObject) Then
            s_Path = m_ApplicationObject.GetPath(MmDirectory.mmDirectoryApplication)
            s_Path = Path.Combine(s_Path, "AnalyticViewsAddIn")
            If b_Return16x16 Then
                ' Replaces every "32" in the name, so "view32.png" becomes "view16.png", but
                ' "a320_32.png" becomes "a160_16.png".
                s_Filename = s_Filename.Replace("32", "16")
            End If
            s_Path = Path.Combine(s_Path, s_Filename)
        End If
        Return s_Path
    End Function

    Public Function MAFileExists(ByVal filename As String) As Boolean
        ' Dir returns "" when nothing matches, so a non-empty result means a matching file exists.
        Return Dir(filename, FileAttribute.Normal) <> ""
    End Function

    ''' <summary>
    ''' Resets the cache first, so with no documents open the returned Map is Nothing instead of a
    ''' stale document. The result also updates v_CurrentMap for the routines that read it directly.
    ''' </summary>
    Public Function MAGetCurrentMap() As MAMap
        v_CurrentMap.Map = Nothing

        If m_ApplicationObject.AllDocuments.Count > 0 Then
            v_CurrentMap.Map = m_ApplicationObject.ActiveDocument
        End If
        Return v_CurrentMap
    End Function

    Friend Sub p_ClearCurrentMap()
        v_CurrentMap.Map = Nothing
    End Sub


    ''' <summary>
    ''' Returns False when no documents are open; otherwise reports whether the active document can
    ''' be edited.
    ''' </summary>
    Public Function MAIsEditable() As Boolean
        MAIsEditable = False

        If m_ApplicationObject.Documents.Count > 0 Then
            MAIsEditable = m_ApplicationObject.ActiveDocument.IsEditable
        End If

    End Function

    Friend Function MAHasTopicSelected() As Boolean
        MAHasTopicSelected = False

        If m_ApplicationObject.Documents.Count > 0 Then
            MAHasTopicSelected = m_ApplicationObject.ActiveDocument.Selection.HasTopic
        End If
    End Function

    ''' <summary>
    ''' Needs a real topic; an empty MATopic would raise a null reference here.
    ''' </summary>
    Public Function MAGetTopicUid(v_Topic As MATopic) As String

        MAGetTopicUid = v_Topic.Topic.Guid

    End Function

    ''' <summary>
    ''' Refreshes v_CurrentMap and returns the visible central topic of the active map, also caching
    ''' it for MAFindTopic. An open map is required.
    ''' </summary>
    Public Function MAGetCentralTopic() As MATopic
        v_CentralTopic.Topic = Nothing
        v_CurrentMap = MAGetCurrentMap()

        v_CentralTopic.Topic = v_CurrentMap.Map.VisibleCentralTopic

        Return v_CentralTopic
    End Function

    ''' <summary>
    ''' Overload for a given map: returns its CentralTopic rather than VisibleCentralTopic and
    ''' leaves the module caches untouched.
    ''' </summary>
    Public Function MAGetCentralTopic(v_Map As MAMap) As MATopic
        MAGetCentralTopic.Topic = Nothing
        MAGetCentralTopic.Topic = v_Map.Map.CentralTopic
    End Function


    Public Sub MAClearTopic(ByRef v_Topic As MATopic)
        v_Topic.Topic = Nothing
    End Sub

    ''' <summary>
    ''' True only for a non-Nothing reference whose topic is central, main, sub, floating or
    ''' callout; Nothing gives False without touching the interop object.
    ''' </summary>
    Public Function MAIsTopic(v_Topic As MATopic) As Boolean
        If Not IsNothing(v_Topic.Topic) Then
            If v_Topic.Topic.IsCentralTopic Or v_Topic.Topic.IsMainTopic Or v_Topic.Topic.IsSubTopic Or v_Topic.Topic.IsFloatingTopic Or v_Topic.Topic.IsCalloutTopic Then
                MAIsTopic = True
            Else
                MAIsTopic = False
            End If
        Else
            MAIsTopic = False
        End If
    End Function

    'find topic ignoring spaces
    Public Function MAFindTopic(v_Topic As MATopic, searchtext As String) As MATopic
        ' Searches the whole subtree under the given topic, not only its direct children, and
        ' returns the first match in depth-first order, or an empty MATopic.
        MAFindTopic.Topic = Nothing

        If MAIsTopic(v_Topic) = True Then
            findtopic(v_Topic.Topic, searchtext)
        Else
            ' Falls back to the central topic cached by the last MAGetCentralTopic() call, which
            ' is Nothing if that call never ran.
            findtopic(v_CentralTopic.Topic, searchtext)
        End If

        MAFindTopic.Topic = m_FoundTopic
    End Function

    ''' <summary>
    ''' When the parent is not a topic nothing is added and the result is an empty MATopic. The note
    ''' is written and committed only when it is non-empty.
    ''' </summary>
    Public Function MAAddSubTopic(v_ParentTopic As MATopic, text As String, Optional note As String = "") As MATopic
        If MAIsTopic(v_ParentTopic) Then
            MAAddSubTopic.Topic = v_ParentTopic.Topic.AddSubTopic(text)
            If Not note = "" Then
                MAAddSubTopic.Topic.Notes.Text = note
                MAAddSubTopic.Topic.Notes.Commit()
            End If
        End If
    End Function

    Public Function MAAddBitmapTopic(v_ParentTopic As MATopic, bitmap As System.Drawing.Bitmap) As MATopic
        ' The image is written to a fixed temporary file in the data folder before the parent is
        ' checked, so each call overwrites the previous one.
        Dim s_Tempfilename As String = MAGetLocalDataPath("tmpimage.bmp")
        bitmap.Save(s_Tempfilename)
        If MAIsTopic(v_ParentTopic) Then
            MAAddBitmapTopic.Topic = v_ParentTopic.Topic.AddSubTopic("")
            MAAddBitmapTopic.Topic.CreateImage(s_Tempfilename)
        End If
    End Function


    ''' <summary>
    ''' Returns the existing topic when one with the same text already sits anywhere under the
    ''' parent, so repeated calls add no duplicates.
    ''' </summary>
    Public Function MAAddUniqueTopic(v_ParentTopic As MATopic, topictext As String, Optional topicnote As String = "") As MATopic
        MAAddUniqueTopic = MAFindTopic(v_ParentTopic, topictext)
        If Not MAIsTopic(MAAddUniqueTopic) Then
            MAAddUniqueTopic = MAAddSubTopic(v_ParentTopic, topictext, topicnote)
        End If
    End Function

    ''' <summary>
    ''' notearr is indexed in step with strarr, so it must have at least as many elements; the
    ''' created or found topics are discarded.
    ''' </summary>
    Public Sub MAAddSubTopics(v_ParentTopic As MATopic, strarr() As String, notearr() As String)
        Dim i_notecount As Integer
        Dim s_note As String
        i_notecount = 0
        For Each s_note In strarr
            MAAddUniqueTopic(v_ParentTopic, s_note, notearr(i_notecount))
            i_notecount = i_notecount + 1
        Next
    End Sub

    ''' <summary>
    ''' Opens a named undo transaction on the active map, refreshing v_CurrentMap first; nothing
    ''' opens when no map is open.
    ''' </summary>
    Public Sub MAStartUndo(undotext As String)
        MAGetCurrentMap()

        If Not IsNothing(v_CurrentMap.Map) Then
            m_Transaction = v_CurrentMap.Map.NewTransaction(undotext)
            m_transaction.Start
        End If
    End Sub

    ''' <summary>
    ''' Commits the transaction from MAStartUndo; it must follow a successful MAStartUndo on the
    ''' same map, because m_Transaction is not checked here.
    ''' </summary>
    Public Sub MAEndUndo()
        If Not IsNothing(v_CurrentMap.Map) Then
            m_Transaction.Commit()
        End If
    End Sub

    'Should replace the old MASetTopicAttribute(value1,value2) for the old mmDocument document Objects
    'but as a hack for BusinessView We use still the Name Argument e.g. "Notes" only value2 can be used as Argument e.g. Icon->Name
    Public Function MASetAttr(v_Topic As MATopic, attr As String, value1 As String, Optional value2 As String = "") As Boolean
        If attr = "Text" Then
            v_Topic.Topic.Text = value1
        ElseIf attr = "Notes" Then
            v_Topic.Topic.Notes.Text = value1
            v_Topic.Topic.Notes.Commit()
        ElseIf attr = "Priority" Then
            Dim prio As Integer
            ' Val turns non-numeric text into 0, so "abc" clears the priority, just like "0" or
            ' any number above 4.
            prio = Val(value1)
            If prio = 0 Then
                v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriorityNone
            ElseIf prio = 1 Then
                v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriority1
            ElseIf prio = 2 Then
                v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriority2
            ElseIf prio = 3 Then
                v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriority3
            ElseIf prio = 4 Then
                v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriority4
            Else
                v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriorityNone
            End If
        ElseIf attr = "CustIcon" Then
            p_ApplyMarkerByFilename(v_Topic.Topic, value1)
        ElseIf attr = "TextColor" Then
            Dim red, green, blue As Byte


            ' Expects three 3-digit fields at positions 1, 5 and 9, e.g. "255 000 128" gives red
            ' 255, green 0, blue 128. Each field must be 0–255 to fit a Byte.
            If Len(value1) <> 11 Then
                MsgBox("Error:MaSetAttr:Invalid Color Size")
            Else
                red = Mid(value1, 1, 3)
                green = Mid(value1, 5, 3)
                blue = Mid(value1, 9, 3)
                v_Topic.Topic.TextColor.SetARGB(255, red, green, blue)
            End If

        ElseIf attr = "ShapeColor" Then
            Dim redT, greenT, blueT As Byte


            If Len(value1) <> 11 Then
                MsgBox("Error:MaSetAttr:Invalid Color Size")
            Else
                redT = Mid(value1, 1, 3)
                greenT = Mid(value1, 5, 3)
                blueT = Mid(value1, 9, 3)
                v_Topic.Topic.FillColor.SetARGB(255, redT, greenT, blueT)
            End If

        ElseIf attr = "Custom" Then
            Dim custom As Elnerex.MindManager.Interop.CustomAttributes
            ' Reads and writes go through one fixed custom-attribute namespace, the same one
            ' MAGetAttr and findviewtopic use.
            custom = v_Topic.Topic.CustomAttributes("http://schemas.realize.se/therealizer/therealizeraddin/1.0")
            custom.SetAttributeValue(value1, value2)
            custom = Nothing
        ElseIf attr = "Icon" Then
            ' Only "PreDefined" with Bulb, Question or Scale adds a stock icon; every other
            ' combination is ignored.
            If value1 = "PreDefined" Then

                If value2 = "Bulb" Then
                    v_Topic.Topic.UserIcons.AddStockIcon(MmStockIcon.mmStockIconLightbulb, True)
                ElseIf value2 = "Question" Then
                    v_Topic.Topic.UserIcons.AddStockIcon(MmStockIcon.mmStockIconQuestionMark, True)
                ElseIf value2 = "Scale" Then
                    v_Topic.Topic.UserIcons.AddStockIcon(MmStockIcon.mmStockIconScales, True)
                End If
            End If
        End If

        Return True


    End Function

    ''' <summary>
    ''' Text goes through f_GetTopicText and Custom reads a named value from the add-in's namespace;
    ''' an unknown attribute name returns the MAError resource string.
    ''' </summary>
    Public Function MAGetAttr(v_Topic As MATopic, attr As String, Optional value As String = "") As String
        If attr = "Text" Then
            MAGetAttr = f_GetTopicText(v_Topic.Topic)
        ElseIf attr = "Notes" Then
            MAGetAttr = v_Topic.Topic.Notes.Text
        ElseIf attr = "Priority" Then
            ' Priorities 1 to 3 map to "1" through "3"; every other priority, including none,
            ' gives "0".
            If v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriority1 Then
                MAGetAttr = "1"
            ElseIf v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriority2 Then
                MAGetAttr = "2"
            ElseIf v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriority3 Then
                MAGetAttr = "3"
            ElseIf v_Topic.Topic.Task.Priority = MmTaskPriority.mmTaskPriorityNone Then
                MAGetAttr = "0"
            Else
                MAGetAttr = "0"
            End If

        ElseIf attr = "TextColor" Then
            Dim TextColor As String
            Dim red, green, blue, transparancy As Byte

            TextColor = ""
            v_Topic.Topic.TextColor.GetARGB(red, blue, green, transparancy)
            TextColor = blue & " " & green & " " & transparancy

            MAGetAttr = TextColor

        ElseIf attr = "ShapeColor" Then
            Dim FillColor As String
            Dim redT, greenT, blueT, transparancyT As Byte

            FillColor = ""
            v_Topic.Topic.FillColor.GetARGB(redT, greenT, blueT, transparancyT)


            FillColor = greenT & " " & blueT & " " & transparancyT

            MAGetAttr = FillColor

        ElseIf attr = "Custom" Then
            Dim custom As Elnerex.MindManager.Interop.CustomAttributes
            custom = v_Topic.Topic.CustomAttributes("http://schemas.realize.se/therealizer/therealizeraddin/1.0")
            MAGetAttr = custom.GetAttributeValue(value)
            custom = Nothing
        Else
            MAGetAttr = My.Resources.MmAnalyticViewsAddIn.MAError
        End If

    End Function


    'Marks a Topic with the built-in exclamation mark StockIcon
    Public Sub MAMarkTopic(v_Topic As MATopic)
        ' Appends the stock icon to the topic's user icons each time it is called.
        v_Topic.Topic.UserIcons.AddStockIcon(MmStockIcon.mmStockIconExclamationMark, True)

    End Sub

    Public Sub MASwitchTopicText(v_Topic1 As MATopic, v_Topic2 As MATopic)
        Dim temp As String
        ' Topic2's text is saved before it is overwritten, so the swap works even when both
        ' arguments refer to the same topic.
        temp = MAGetAttr(v_Topic2, "Text", "")
        MASetAttr(v_Topic2, "Text", MAGetAttr(v_Topic1, "Text", ""))
        MASetAttr(v_Topic1, "Text", temp)
    End Sub

    ''' <summary>
    ''' Reads the cached v_CurrentMap, so MAGetCurrentMap or a routine that calls it must have run
    ''' first; this applies to all the selection routines below.
    ''' </summary>
    Public Function MAHasSelection() As Boolean
        MAHasSelection = v_CurrentMap.Map.Selection.HasTopic

    End Function

    Public Sub MASelectionClear()
        With v_CurrentMap.Map.Selection
            .RemoveAll()
        End With
    End Sub

    Public Sub MASelectionAdd(v_Topic As MATopic)
        v_CurrentMap.Map.Selection.Add(v_Topic.Topic)
    End Sub

    'returns the first topic of the selection
    Public Function MAGetSelectedTopic() As MATopic
        ' Returns the selection's primary topic, which may be Nothing when no topic is selected.
        MAGetSelectedTopic.Topic = v_CurrentMap.Map.Selection.PrimaryTopic
    End Function


    ''' <summary>
    ''' Fills v_Topics with the selected topics in selection order and skips other selected objects.
    ''' The array gets size + 1 slots, so the last one stays empty; the result is False when nothing
    ''' is selected.
    ''' </summary>
    Public Function MAGetSelectedTopics(ByRef v_Topics() As MATopic) As Boolean
        Dim i_selsize As Integer
        If Not MAHasSelection() Then
            Return False
        End If

        i_selsize = MAGetSelectionSize()
        ReDim Preserve v_Topics(0 To i_selsize)
        Dim i_num = 0
        If v_CurrentMap.Map.Selection.HasTopic Then
            For Each obj As DocumentObject In v_CurrentMap.Map.Selection
                If obj.Type = MmDocumentObjectType.mmDocumentObjectTypeTopic Then
                    v_Topics(i_num).Topic = obj
                    i_num += 1
                End If
            Next
        End If
        Return True
    End Function


    ''' <summary>
    ''' Checks only the direct children of the central topic for a non-empty analyticsview_ custom
    ''' attribute and collects them into v_Topics.
    ''' </summary>
    Public Function MAGetViewTopics_old(ByRef v_Topics() As MATopic, nospaceview As String) As Boolean
        Dim i_selsize As Integer = 0
        Dim s_ViewTopicText As String
        Dim v_topic As MATopic
        ReDim Preserve v_Topics(0 To i_selsize)
        For Each o_childtopic As Topic In v_CurrentMap.Map.CentralTopic.SubTopics(False)
            v_topic.Topic = o_childtopic
            s_ViewTopicText = MAGetAttr(v_topic, "Custom", "analyticsview_" & nospaceview)
            MsgBox("topic=" & f_GetTopicText(v_topic.Topic) & " " & i_selsize.ToString)
            If s_ViewTopicText <> "" Then
                ReDim Preserve v_Topics(0 To i_selsize + 1)
                v_Topics(i_selsize).Topic = o_childtopic
                i_selsize += 1
            End If
        Next

        v_topic.Topic = Nothing
        Return True

    End Function


    ''' <summary>
    ''' Clears the accumulator, collects view topics from the whole tree below the visible central
    ''' topic, and copies them out. Returns the match count; v_Topics has one more slot than that,
    ''' e.g. 2 matches fill indices 0 and 1 and leave index 2 empty.
    ''' </summary>
    Public Function MAGetViewTopics(ByRef v_Topics() As MATopic, searchview As String) As Integer
        i_ViewTopics = 0
        ReDim Preserve v_ViewTopics(0 To i_ViewTopics)
        ' MAGetCentralTopic refreshes v_CurrentMap as well, so an open map is required here.
        findviewtopic(MAGetCentralTopic().Topic, searchview)
        ReDim Preserve v_Topics(0 To i_ViewTopics)
        For n = 0 To i_ViewTopics
            v_Topics(n).Topic = v_ViewTopics(n).Topic
        Next
        Return i_ViewTopics
    End Function

    ' looks through m_Topic and all its sub-topics for topics that belong to the given view
    Private Function findviewtopic(m_Topic As Topic, strfind As String) As Boolean
        Dim s_ViewTopicText As String
        Dim v_topic As MATopic
        v_topic.Topic = m_Topic
        ' A topic belongs to the view when its custom attribute "analyticsview_" plus the view
        ' name is non-empty; the start topic itself is checked too.
        s_ViewTopicText = MAGetAttr(v_topic, "Custom", "analyticsview_" & strfind)

        If s_ViewTopicText <> "" Then
            ' Grows the array by one before filling the current last slot, which keeps one empty
            ' slot after the last match.
            ReDim Preserve v_ViewTopics(0 To i_ViewTopics + 1)
            v_ViewTopics(i_ViewTopics).Topic = m_Topic
            i_ViewTopics += 1
        End If

        Dim subTopic As Topic
        ' Visits children after their parent, so matches are listed in depth-first order.
        For Each subTopic In m_Topic.SubTopics(False)
            Call findviewtopic(subTopic, strfind)
        Next


        v_topic.Topic = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Counts only selected objects of topic type, so a selection holding other objects gives a
    ''' smaller count than its total size.
    ''' </summary>
    Public Function MAGetSelectionSize() As Integer
        Dim i_size As Integer = 0
        If v_CurrentMap.Map.Selection.HasTopic Then
            For Each obj As DocumentObject In v_CurrentMap.Map.Selection
                If obj.Type = MmDocumentObjectType.mmDocumentObjectTypeTopic Then
                    i_size += 1
                End If
            Next
        End If
        Return i_size
    End Function

    'find a topic in topic, v_topic, or central topic ignoring spaces and stops once the first match is found
    Private Function findtopic(topic As Topic, strfind As String) As Boolean
        ' Clearing on entry means a branch that fails leaves m_FoundTopic as Nothing; a match
        ' returns at once, so the found topic is not cleared again.
        m_FoundTopic = Nothing
        ' Search in this topic's text.
        If strfind = f_GetTopicText(topic) Then
            m_FoundTopic = topic
            ' Stop all recursion and return topic.
            Return True

        End If

        ' Recurse through the sub-topics of this topic.
        For Each subTopic As Topic In topic.SubTopics(False)
            ' A True result from any subtree ends the whole search, so only the first match is
            ' kept.
            If findtopic(subTopic, strfind) Then
                Return True
            End If
        Next

        ' Topic not found.
        Return False
    End Function


End Module
