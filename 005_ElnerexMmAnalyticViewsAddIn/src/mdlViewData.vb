' Holds a list of analytic views in memory and stores them in two ways. In the map, each view is a
' set of custom attributes on the central topic, one attribute namespace per slot number. In a
' file, they are an XML template list. ViewsLoad(map) reads slots 0, 1, 2 and so on until it finds
' the "@@notfound@@" end marker, and skips slots marked "@@notused@@". ViewsSave(map) writes every
' view and then the end marker. The shared field currentindex picks the view that every Topic
' method forwards to, and ViewRead, ViewUpdate, ViewDelete and ViewsLoad move it.
Option Strict On
Option Explicit On
Imports System.Xml

Friend Class mdlViewData

    ''' <summary>
    ''' A view's position in this list is its index, and ViewsSave(map) writes it to the attribute
    ''' slot with that same number.
    ''' </summary>
    Private allviews As New List(Of AView)
    ''' <summary>
    ''' The view that the Topic methods act on. It starts at 0, so on an empty list only
    ''' TopicCountAll and TopicCountInUse avoid an out-of-range Item call, because they check the
    ''' range first.
    ''' </summary>
    Private currentindex As Integer = 0

    '==ViewCreate==================================================================
    ' Create a new entry.
    '==============================================================================
    Public Function ViewCreate(v As AView) As Integer
        ' The new entry is added last, so its index is Count - 1 even if an equal view is already
        ' listed.
        allviews.Add(v)
        Return allviews.Count - 1
    End Function

    '==ViewRead====================================================================
    ' Read an entry
    '==============================================================================
    Public Function ViewRead(viewindex As Integer) As AView
        ' Reading a view also makes it current, so later Topic calls act on it. An index outside
        ' 0..Count-1 throws from Item.
        currentindex = viewindex
        Return allviews.Item(viewindex)
    End Function

    '==ViewUpdate==================================================================
    ' Update an entry
    '==============================================================================
    Public Sub ViewUpdate(viewindex As Integer, v As AView)
        ' Like ViewRead, this moves currentindex to the replaced entry.
        currentindex = viewindex
        allviews.Item(viewindex) = v
    End Sub

    '==ViewDelete==================================================================
    ' Delete entry at viewindex
    '==============================================================================
    Public Sub ViewDelete(viewindex As Integer)
        ' Indexes above Count show a message and return before the map or the list is touched.
        If viewindex > allviews.Count Then
            MsgBox("Analytics:saveindex out of range", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' The slot's attribute set on the central topic is found by the viewdata namespace with
        ' the index appended, the same key that ViewLoad and ViewSave use.
        Dim att As Elnerex.MindManager.Interop.CustomAttributes
        Dim t As MATopic
        t.Topic = MAGetCurrentMap().Map.CentralTopic
        att = t.Topic("http://www.realize.se/schemas/viewdata/" & viewindex.ToString)
        'Remove the topic coordinate attributes from the topics too.
        att.DeleteAll()
        ' Marking the slot "@@notused@@" instead of "@@notfound@@" makes ViewsLoad and HasViews
        ' skip it and go on. If it were marked "@@notfound@@", they would stop here and miss every
        ' later slot.
        att.SetAttributeValue("analyticsname", "@@notused@@")

        Try
            ' The view's topic coordinates are removed while the view is still in the list,
            ' because they are found by its current index.
            allviews.Item(viewindex).topiclist.TopicDeleteAllWithCoords(MAGetCurrentMap, viewindex)
            allviews.RemoveAt(viewindex)
            ' The topics of each later view move with it, from its old slot to its new one.
            For i As Integer = viewindex To allviews.Count - 1
                Dim moved As New mdlTopic()
                ' Worked example: deleting view 1 of four leaves three views. With i=1, the topics
                ' saved under slot 2 are loaded and their coordinates are moved to slot 1. With
                ' i=2, slot 3 moves to slot 2.
                moved.TopicsLoadFromMap(MAGetCurrentMap, allviews.Item(i), i + 1)
                moved.TopicsMoveCoords(MAGetCurrentMap, i + 1, i)
            Next
            'Reduce currentindex if it becomes out of range
            If viewindex > 0 Then
                ' The view before the deleted one becomes current. For example, deleting view 3
                ' makes view 2 current.
                currentindex = viewindex - 1
            ElseIf currentindex >= allviews.Count Then
                ' When the first view is deleted, currentindex is reduced only if out of range.
                currentindex = allviews.Count - 1
            End If
        Catch ex As Exception
            ' A failure anywhere in the cleanup or removal shows the index. By then the attribute
            ' slot is already marked unused.
            MsgBox(My.Resources.MmAnalyticViewsAddIn.errIndex & " " & viewindex.ToString)
        End Try
        att = Nothing
        t.Topic = Nothing
    End Sub

    '==ViewsLoad==================================================================
    ' Check what views exist in this map
    '==============================================================================
    Public Function ViewsLoad(ByVal v_Map As MAMap) As Integer
        ' saveindex counts the slots that are scanned. The return value is the number of the slot
        ' that ended the scan, and unused slots are counted in it. For example, slots "A",
        ' "@@notused@@", "B" and then "@@notfound@@" return 3, load two views and leave
        ' currentindex at 1.
        Dim saveindex As Integer = 0
        Dim viewname As String = ""

        ' Clearing first means the list holds only this map's views. With a missing or invalid
        ' map, the function returns 0 and the list stays empty.
        allviews.Clear()
        If v_Map.Map IsNot Nothing Then
            If v_Map.Map.IsValid Then
                Dim tmp_aview As AView = ViewLoad(v_Map, saveindex)
                viewname = tmp_aview.analyticsview
                While viewname <> "@@notfound@@"
                    If viewname <> "@@notused@@" Then
                        ' ViewCreate returns the new entry's index, so currentindex ends on the
                        ' last view that was loaded.
                        currentindex = ViewCreate(tmp_aview)
                    End If
                    saveindex = saveindex + 1
                    ' Slots after the first are read from the map that MAGetCurrentMap returns, so
                    ' the result matches v_Map only when v_Map is the current map.
                    tmp_aview = ViewLoad(MAGetCurrentMap(), saveindex)
                    viewname = tmp_aview.analyticsview
                End While
            End If
        End If
        Return saveindex
    End Function

    Public Function HasViews(ByVal v_Map As MAMap) As Boolean
        ' Returns True when some slot before the end marker holds a real view name. Worked cases:
        ' slot 0 "A" skips the loop and gives True. Slot 0 "@@notused@@" followed by slot 1
        ' "@@notfound@@" gives False. Slot 0 "@@notfound@@" gives False.
        Dim saveindex As Integer = 0
        HasViews = False
        If v_Map.Map IsNot Nothing Then
            If v_Map.Map.IsValid Then
                Dim tmp_temp As AView = ViewLoad(v_Map, saveindex)
                ' Leading unused slots are stepped over. The first slot with any other name
                ' decides the result inside the loop.
                While tmp_temp.analyticsview = "@@notused@@"
                    saveindex = saveindex + 1
                    tmp_temp = ViewLoad(MAGetCurrentMap(), saveindex)
                    If tmp_temp.analyticsview = "@@notfound@@" Then
                        Return False
                    End If
                    If tmp_temp.analyticsview <> "@@notused@@" Then
                        Return True 'An existing view, get out
                    End If
                End While
                ' Reached when slot 0 was not "@@notused@@". Any name other than the end marker
                ' counts as a view.
                If tmp_temp.analyticsview <> "@@notfound@@" Then
                    HasViews = True
                End If
            End If
        End If
    End Function

    Public Sub ViewsLoadTopics(ByVal v_Map As MAMap)
        Dim i As Integer
        Dim tmp_View As AView
        ' Each view's topics are loaded from the coordinates stored under its list index. Because
        ' ViewRead sets currentindex, the last view is current when the loop ends.
        For i = 0 To allviews.Count - 1
            tmp_View = ViewRead(i)
            If IsNothing(tmp_View.topiclist) Then 'This ability been added after the introduction of the viewdata.
                tmp_View.topiclist = New mdlTopic()
            End If
            tmp_View.topiclist.TopicsLoadFromMap(MAGetCurrentMap(), tmp_View, i)
            ' The changed view, which may have a new topiclist, is stored back at the same index.
            ViewUpdate(i, tmp_View)
        Next
    End Sub

    Public Sub ViewLoadTopics(ByVal v_Map As MAMap)
        Dim tmp_View As New AView
        ' Loads topics only for the current view. A topiclist is created if the entry has none, so
        ' TopicsLoadFromMap always has one to fill.
        tmp_View = allviews.Item(currentindex)
        If IsNothing(tmp_View.topiclist) Then
            tmp_View.topiclist = New mdlTopic()
        End If
        allviews.Item(currentindex) = tmp_View
        allviews.Item(currentindex).topiclist.TopicsLoadFromMap(MAGetCurrentMap(), allviews.Item(currentindex), currentindex)
    End Sub

    Private Function ViewLoad(ByVal v_Map As MAMap, saveindex As Integer) As AView
        Dim att As Elnerex.MindManager.Interop.CustomAttributes
        Dim t As MATopic
        Dim tmp_av As New AView
        Dim space(5) As String
        Dim tmp_string As String

        t.Topic = v_Map.Map.CentralTopic
        ' The defaults come first, so the end-marker return paths still give a fully initialised
        ' view.
        ViewInit(tmp_av)

        If t.Topic.HasAttributesNamespace("http://www.realize.se/schemas/viewdata/" & (saveindex.ToString)) = False Then
            tmp_av.analyticsview = "@@notfound@@"
            Return tmp_av
        End If

        att = t.Topic("http://www.realize.se/schemas/viewdata/" & (saveindex.ToString))
        tmp_av.analyticsview = att.GetAttributeValue("analyticsname")
        If tmp_av.analyticsview = "@@notfound@@" Then
            att = Nothing
            t.Topic = Nothing
            Return tmp_av
        End If
        ' underline2space reverses the space2underline encoding that ViewSave applies to every
        ' stored text value.
        tmp_av.analyticstype = (underline2space(att.GetAttributeValue("analyticstype")))
        tmp_av.analyticssettings = (underline2space(att.GetAttributeValue("analyticssettings")))
        ' The axis is stored as name,high,low,highisgood. For example, "Cost,High,Low,True" gives
        ' name Cost, high High, low Low and highisgood True. ViewSave writes a comma inside a label
        ' as %2C, so it doesn't shift the fields. Fewer than four fields throws on space(3).
        tmp_string = underline2space(att.GetAttributeValue("analyticsx"))
        space = Split(tmp_string, ",")
        tmp_av.analyticsxname = space(0).Replace("%2C", ",")
        tmp_av.analyticsxhigh = space(1).Replace("%2C", ",")
        tmp_av.analyticsxlow = space(2).Replace("%2C", ",")
        tmp_av.analyticsxhighisgood = CBool(space(3))
        ' The Y axis uses the same four-field format and %2C escape as the X axis above.
        tmp_string = underline2space(att.GetAttributeValue("analyticsy"))
        space = Split(tmp_string, ",")
        tmp_av.analyticsyname = space(0).Replace("%2C", ",")
        tmp_av.analyticsyhigh = space(1).Replace("%2C", ",")
        tmp_av.analyticsylow = space(2).Replace("%2C", ",")
        tmp_av.analyticsyhighisgood = CBool(space(3))
        tmp_av.analyticsarea = (underline2space(att.GetAttributeValue("analyticsarea")))
        tmp_av.analyticscustom = (underline2space(att.GetAttributeValue("analyticscustom")))
        tmp_av.analyticsglg = underline2space(att.GetAttributeValue("analyticsglg"))
        tmp_av.analyticsicon = underline2space(att.GetAttributeValue("analyticsicon"))
        tmp_av.analyticsfocus = underline2space(att.GetAttributeValue("analyticsfocus"))

        tmp_av.analyticslevel = underline2space(att.GetAttributeValue("analyticslevel"))

        att = Nothing
        t = Nothing
        Return tmp_av
    End Function

    Public Sub ViewsSave(ByVal v_Map As MAMap)
        Dim i As Integer

        ' Each view is written to the slot numbered by its list index.
        For i = 0 To allviews.Count - 1
            ViewSave(v_Map, i)
        Next
        ' The end marker goes into slot Count, so loaders stop there even if older, higher slots
        ' are left from an earlier, longer list. For example, three views fill slots 0 to 2, and
        ' slot 3 gets "@@notfound@@".
        ViewSave(v_Map, allviews.Count)
    End Sub

    Public Sub ViewSaveTopics(ByVal v_Map As MAMap)
        Dim count As Integer
        Dim i As Integer
        Dim tmp_View As New AView
        ' This copy is used only to check that the current view has a topic list. If it has none,
        ' nothing is saved.
        tmp_View = allviews.Item(currentindex)
        If IsNothing(tmp_View.topiclist) Then
            Exit Sub
        End If
        ' Every topic of the current view is saved, and TopicSaveCoord uses currentindex as the
        ' slot number.
        count = TopicCountAll()
        For i = 0 To count - 1
            TopicSaveCoord(v_Map, i)
        Next
    End Sub

    Private Sub ViewSave(ByVal v_Map As MAMap, saveindex As Integer)
        Dim att As Elnerex.MindManager.Interop.CustomAttributes
        Dim t As MATopic
        ' Indexes above Count show a message and write nothing. Index Count itself is allowed,
        ' because it holds the end marker.
        If saveindex > allviews.Count Then
            MsgBox("Analytics:saveindex out of range", MsgBoxStyle.Exclamation)
            t.Topic = Nothing
            Exit Sub
        End If
        t.Topic = v_Map.Map.CentralTopic
        att = t.Topic("http://www.realize.se/schemas/viewdata/" & saveindex.ToString)
        ' The end-marker slot gets only its name. Other attributes already in that slot are left
        ' as they are.
        If saveindex = allviews.Count Then
            att.SetAttributeValue("analyticsname", "@@notfound@@")
            att = Nothing
            t.Topic = Nothing
            Exit Sub
        End If
        att.SetAttributeValue("analyticsname", allviews.Item(saveindex).analyticsview)
        ' The index is stored as well, but ViewLoad does not read it back.
        att.SetAttributeValue("analyticsid", (saveindex).ToString)
        att.SetAttributeValue("analyticstype", space2underline(allviews.Item(saveindex).analyticstype))
        ' Optional fields are written as empty text when they are empty.
        If (space2underline(allviews.Item(saveindex).analyticssettings)) <> "" Then
            att.SetAttributeValue("analyticssettings", space2underline(allviews.Item(saveindex).analyticssettings))
        Else
            att.SetAttributeValue("analyticssettings", "")
        End If
        ' The X axis is packed as name,high,low,highisgood. Commas inside labels become %2C before
        ' joining, so ViewLoad can split on commas. The Boolean is written with ToString, which
        ' gives True or False, and CBool reads that back.
        att.SetAttributeValue("analyticsx", space2underline(Replace(allviews.Item(saveindex).analyticsxname, ",", "%2C")) & "," & space2underline(Replace(allviews.Item(saveindex).analyticsxhigh, ",", "%2C")) & "," & space2underline(Replace(allviews.Item(saveindex).analyticsxlow, ",", "%2C")) & "," & space2underline(allviews.Item(saveindex).analyticsxhighisgood.ToString))
        att.SetAttributeValue("analyticsy", space2underline(Replace(allviews.Item(saveindex).analyticsyname, ",", "%2C")) & "," & space2underline(Replace(allviews.Item(saveindex).analyticsyhigh, ",", "%2C")) & "," & space2underline(Replace(allviews.Item(saveindex).analyticsylow, ",", "%2C")) & "," & space2underline(allviews.Item(saveindex).analyticsyhighisgood.ToString))
        If (space2underline(allviews.Item(saveindex).analyticsarea)) <> "" Then
            att.SetAttributeValue("analyticsarea", space2underline(allviews.Item(saveindex).analyticsarea))
        Else
            att.SetAttributeValue("analyticsarea", "")
        End If
        If (space2underline(allviews.Item(saveindex).analyticscustom)) <> "" Then
            att.SetAttributeValue("analyticscustom", space2underline(allviews.Item(saveindex).analyticscustom))
        Else
            att.SetAttributeValue("analyticscustom", "")
        End If
        If (space2underline(allviews.Item(saveindex).analyticsglg)) <> "" Then
            att.SetAttributeValue("analyticsglg", space2underline(allviews.Item(saveindex).analyticsglg))
        Else
            att.SetAttributeValue("analyticsglg", "")
        End If
        If (space2underline(allviews.Item(saveindex).analyticsicon)) <> "" Then
            att.SetAttributeValue("analyticsicon", space2underline(allviews.Item(saveindex).analyticsicon))
        Else
            att.SetAttributeValue("analyticsicon", "")
        End If
        If (space2underline(allviews.Item(saveindex).analyticsfocus)) <> "" Then
            att.SetAttributeValue("analyticsfocus", space2underline(allviews.Item(saveindex).analyticsfocus))
        Else
            att.SetAttributeValue("analyticsfocus", "")
        End If
        If (space2underline(allviews.Item(saveindex).analyticslevel)) <> "" Then
            att.SetAttributeValue("analyticslevel", space2underline(allviews.Item(saveindex).analyticslevel))
        Else
            att.SetAttributeValue("analyticslevel", "")
        End If

        att = Nothing
        t.Topic = Nothing
    End Sub

    '==ViewCount==================================================================
    ' Count existing views
    '==============================================================================
    Public Function Count() As Integer
        Return allviews.Count
    End Function

    '==ViewEmpty==================================================================
    ' Check if map contains any views
    '==============================================================================
    Public Function IsEmpty() As Boolean
        Return (allviews.Count = 0)
    End Function

    '==ViewFind==================================================================
    ' Find first view with the given name
    '==============================================================================
    Public Function ViewFind(ByVal viewname As String) As Integer
        ' Linear search that returns the index of the first view whose name equals viewname, or -1
        ' when there is none.
        Dim i As Integer
        Dim tmp_av As New AView
        i = 0
        For i = 0 To allviews.Count - 1
            If allviews.Item(i).analyticsview = viewname Then
                Return i
            End If
        Next

        Return -1 'Not found
    End Function

    '==TopicCreate==================================================================
    ' Create a new entry.
    '==============================================================================
    Public Function TopicCreate(t As TopicInfo) As Integer
        ' This and the following Topic methods forward to the topic list of the view at
        ' currentindex. That view must exist and have a topiclist, or Item or the call throws.
        Return allviews.Item(currentindex).topiclist.TopicCreate(t)
    End Function

    '==TopicRead==================================================================
    ' Read an entry
    '==============================================================================
    Public Function TopicRead(tindex As Integer) As TopicInfo
        Return allviews.Item(currentindex).topiclist.TopicRead(tindex)
    End Function

    '==TopicUpdate==================================================================
    ' Update an entry
    '==============================================================================
    Public Sub TopicUpdate(tindex As Integer, t As TopicInfo)
        allviews.Item(currentindex).topiclist.TopicUpdate(tindex, t)
    End Sub

    '==TopicDelete==================================================================
    ' Delete entry at tindex
    '==============================================================================
    Public Sub TopicDelete(tindex As Integer)
        allviews.Item(currentindex).topiclist.TopicDelete(tindex)
    End Sub

    Public Sub TopicsUpdateViewName(ByVal v_Map As MAMap, newname As String)
        Dim count As Integer
        Dim i As Integer
        Dim tmp_Topic As TopicInfo
        ' Each topic of the current view gets the new view name and is saved to the map at once,
        ' so the stored coordinates carry the new name. An empty list returns without doing
        ' anything.
        count = TopicCountAll()
        If count <= 0 Then
            Exit Sub
        End If
        For i = 0 To count - 1
            tmp_Topic = TopicRead(i)
            tmp_Topic.view = newname
            TopicUpdate(i, tmp_Topic)
            TopicSaveCoord(v_Map, tmp_Topic)
        Next
    End Sub

    Public Sub TopicSaveCoord(ByVal v_Map As MAMap, tindex As Integer)
        ' currentindex is passed as the slot number, so the coordinates are stored under the
        ' current view's index.
        allviews.Item(currentindex).topiclist.TopicSaveCoord(v_Map, currentindex, tindex)
    End Sub

    Public Sub TopicSaveCoord(ByVal v_Map As MAMap, t As TopicInfo)
        ' This overload saves from a TopicInfo value instead of a list position.
        ' TopicsUpdateViewName uses it right after changing that topic's view name.
        allviews.Item(currentindex).topiclist.TopicSaveCoord(v_Map, currentindex, t)
    End Sub

    '==TopicCountAll==================================================================
    ' Count all topics of the current view
    '==============================================================================
    Public Function TopicCountAll() As Integer
        Dim tcount As Integer = 0
        ' When the list is empty or currentindex is outside it, the count is 0 and nothing throws.
        If (currentindex >= 0 And currentindex < allviews.Count) Then
            tcount = allviews.Item(currentindex).topiclist.TopicCountAll()
        End If
        Return tcount
    End Function

    '==TopicCountInUse==================================================================
    ' Count all used topics of the current view
    '==============================================================================
    Public Function TopicCountInUse() As Integer
        Dim tcount As Integer = 0
        If (currentindex >= 0 And currentindex < allviews.Count) Then
            tcount = allviews.Item(currentindex).topiclist.TopicCountInUse()
        End If
        Return tcount
    End Function

    '==TopicEmpty==================================================================
    ' Check if current views contains any topics
    '==============================================================================
    Public Function TopicIsEmpty() As Boolean
        ' Unlike the count methods, this does no range check on currentindex.
        Return (allviews.Item(currentindex).topiclist.IsEmpty())
    End Function

    '==TopicFind==================================================================
    ' Find first topic with the given name
    '==============================================================================
    Public Function TopicFind(tname As String) As Integer
        Return allviews.Item(currentindex).topiclist.TopicFind(tname)
    End Function

    '==TopicsDisplay=================================================================
    ' Display content of tlist for debugging
    '=================================================================================
    Public Sub TopicsDisplay()
        allviews.Item(currentindex).topiclist.TopicsDisplay()
    End Sub

    'Databases======================================================================
    ' Load view templates from an XML file
    '===============================================================================
    Public Sub ViewsLoad(filename As String)
        ' Streams the template file. Each text node is assigned to the AView field named by the
        ' most recent start element. A view's closing tag appends the working view to the list.
        ' Elements with other names are ignored.
        Dim reader As New XmlTextReader(filename)
        Try
        ' With no resolver, the reader does not fetch external resources that the file refers to.
        reader.XmlResolver = Nothing
        reader.MoveToContent()

        Dim tmp_xmlNodeName As String = ""
        Dim tmp_xmlText As String
        Dim tmp_curAView As New AView


        tmp_xmlText = "start"
        ViewInit(tmp_curAView)
        ' The template list replaces any views already held. If parsing throws partway through,
        ' the views read so far remain.
        allviews.Clear()

        Do While (reader.Read())

            Select Case reader.NodeType
                Case XmlNodeType.Element
                    tmp_xmlNodeName = reader.Name
                    If reader.HasAttributes Then
                        ' Attributes are stepped over and their values are not used.
                        While reader.MoveToNextAttribute()
                        End While
                    End If
                Case XmlNodeType.Text
                    ' An empty element gives no Text node, so its field keeps the value that
                    ' ViewInit set.
                    tmp_xmlText = tmp_xmlText & "::" & reader.Value
                    If tmp_xmlNodeName = "analyticsview" Then
                        tmp_curAView.analyticsview = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticstype" Then
                        tmp_curAView.analyticstype = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticssettings" Then
                        tmp_curAView.analyticssettings = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsxname" Then
                        tmp_curAView.analyticsxname = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsxhighisgood" Then
                        ' CBool reads the True or False text that ViewsSave writes with CStr.
                        ' Other text throws.
                        tmp_curAView.analyticsxhighisgood = CBool(reader.Value)
                    ElseIf tmp_xmlNodeName = "analyticsxlow" Then
                        tmp_curAView.analyticsxlow = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsxhigh" Then
                        tmp_curAView.analyticsxhigh = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsyname" Then
                        tmp_curAView.analyticsyname = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsyhighisgood" Then
                        tmp_curAView.analyticsyhighisgood = CBool(reader.Value)
                    ElseIf tmp_xmlNodeName = "analyticsylow" Then
                        tmp_curAView.analyticsylow = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsyhigh" Then
                        tmp_curAView.analyticsyhigh = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsarea" Then
                        tmp_curAView.analyticsarea = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsfocus" Then
                        tmp_curAView.analyticsfocus = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticslevel" Then
                        tmp_curAView.analyticslevel = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsicon" Then
                        tmp_curAView.analyticsicon = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticsglg" Then
                        tmp_curAView.analyticsglg = reader.Value
                    ElseIf tmp_xmlNodeName = "analyticscustom" Then
                        tmp_curAView.analyticscustom = reader.Value
                    End If

                Case XmlNodeType.EndElement
                    ' Only the closing tag of view commits a view. Field closing tags leave the
                    ' working view unchanged.
                    If reader.Name = "view" Then
                        allviews.Add(tmp_curAView)
                        ViewInit(tmp_curAView)
                    End If

            End Select

        Loop
        Finally
            ' The file is closed whether or not parsing succeeded.
            reader.Close()
        End Try
    End Sub 'ViewsLoad

    Public Sub ViewsSave(ByRef filename As String)
        '==================================================================
        'XMLWriter
        '==================================================================

        Dim tmp_numView As Integer = 0

        ' Writes the templates as an analytics root element with one view element per list entry.
        ' Each field has its own child element. The reader matches children by name, so their
        ' order here is not required by ViewsLoad.
        Dim writer As New XmlTextWriter(filename, System.Text.Encoding.UTF8)
        Try

        writer.Formatting = Formatting.Indented
        ' Write the xml declaration
        writer.WriteStartDocument()
        ' Write a short little comment
        writer.WriteComment(My.Resources.MmAnalyticViewsAddIn.xmlcomment)
        ' Create the root element
        writer.WriteStartElement("analytics")

        For Each view As AView In allviews
            ' Write the first view element
            writer.WriteStartElement("view")
            tmp_numView = tmp_numView + 1
            writer.WriteStartElement("analyticsview")
            writer.WriteString(view.analyticsview)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticstype")
            writer.WriteString(view.analyticstype)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticssettings")
            writer.WriteString(view.analyticssettings)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsxname")
            writer.WriteString(view.analyticsxname)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsxhighisgood")
            ' CStr gives True or False, the form that CBool accepts when the file is loaded again.
            writer.WriteString(CStr(view.analyticsxhighisgood))
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsxlow")
            writer.WriteString(view.analyticsxlow)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsxhigh")
            writer.WriteString(view.analyticsxhigh)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsyname")
            writer.WriteString(view.analyticsyname)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsyhighisgood")
            writer.WriteString(CStr(view.analyticsyhighisgood))
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsylow")
            writer.WriteString(view.analyticsylow)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsyhigh")
            writer.WriteString(view.analyticsyhigh)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsarea")
            writer.WriteString(view.analyticsarea)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsfocus")
            writer.WriteString(view.analyticsfocus)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticslevel")
            writer.WriteString(view.analyticslevel)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsicon")
            writer.WriteString(view.analyticsicon)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticsglg")
            writer.WriteString(view.analyticsglg)
            writer.WriteEndElement()

            writer.WriteStartElement("analyticscustom")
            writer.WriteString(view.analyticscustom)
            writer.WriteEndElement()

            ' Write the end tag for the view element
            writer.WriteEndElement()
        Next view

        ' Write the end tag for the root element
        writer.WriteEndElement()
        Finally
            ' Closing in Finally releases the file even when a write throws.
            writer.Close()
        End Try

    End Sub

    Public Sub TemplatesLoad()
        ' The local data folder is tried first. The file found there replaces the current list
        ' through ViewsLoad.
        Dim tmp_path = MAGetLocalDataPath(My.Resources.MmAnalyticViewsAddIn.fileViews)

        If MAFileExists(tmp_path) Then
            ViewsLoad(tmp_path)
        Else 'Templates was purposely removed from App and is now stored in LocalData together with toolbar.
            ' Otherwise the file is looked for under the application path inside the fileLocal
            ' folder. If neither file exists, the view list is left as it was.
            tmp_path = System.IO.Path.Combine(My.Resources.MmAnalyticViewsAddIn.fileLocal, My.Resources.MmAnalyticViewsAddIn.fileViews)
            tmp_path = MAGetAppPath(tmp_path)
            If MAFileExists(tmp_path) Then
                ViewsLoad(tmp_path)
            End If
        End If

    End Sub

End Class
