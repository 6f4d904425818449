Imports Elnerex.MindManager.Interop

''' <summary>
''' Keeps the TopicInfo entries of one view in memory. An entry's index is its position in the list,
''' so deleting an entry shifts every later index down by one.
''' </summary>
Friend Class mdlTopic

    Private alltopics As List(Of mdlUtil.TopicInfo)

    Public Sub New()
        alltopics = New List(Of mdlUtil.TopicInfo)

    End Sub

    ''' <summary>
    ''' Returns IndexOf rather than Count - 1. TopicInfo is a structure, so if an equal entry is
    ''' already in the list, the earlier position is returned.
    ''' </summary>
    Public Function TopicCreate(ByVal t As mdlUtil.TopicInfo) As Integer

        alltopics.Add(t)

        'note: do not jump to the saving of the coordinates:
        'if customtopics does not exist on map yet, the attribute (and namespace) can only be added if MindManager is in edit mode.
        'The saving will be done a after the customtopics topic is created (separate function)

        Return alltopics.IndexOf(t)

    End Function

    Public Function TopicRead(ByVal tindex As Integer) As mdlUtil.TopicInfo

        ' Returns a copy of the structure, so changing the result changes nothing until it is
        ' passed back through TopicUpdate. An index out of range throws.
        Return alltopics.Item(tindex)


    End Function

    Public Sub TopicUpdate(ByVal tindex As Integer, ByVal t As mdlUtil.TopicInfo)

        alltopics.Item(tindex) = t

        'note: do not jump to the saving of the coordinates: in edit mode only from user action!

    End Sub

    Public Sub TopicDelete(ByVal tindex As Integer)

        Try
            ' An index out of range shows a message instead of throwing, and the list stays as it
            ' was.
            alltopics.RemoveAt(tindex)
        Catch ex As Exception
            MsgBox(My.Resources.MmAnalyticViewsAddIn.errTopicIndex)
        End Try


    End Sub
    Public Sub TopicDeleteAll()
        alltopics.Clear()
    End Sub

    ''' <summary>
    ''' The attributes on the map are removed before the list is cleared, because the loop takes
    ''' each topic's guid from the list.
    ''' </summary>
    Public Sub TopicDeleteAllWithCoords(v_Map As MAMap, viewno As Integer)

        For Each t As mdlUtil.TopicInfo In alltopics
            TopicDeleteCoord(v_Map, viewno, t)
        Next

        TopicDeleteAll()

    End Sub

    ''' <summary>
    ''' Moves the place of every topic in the list from the namespace of view fromno to that of
    ''' view tono, as a view moves to another slot.
    ''' </summary>
    Friend Sub TopicsMoveCoords(v_Map As MAMap, fromno As Integer, tono As Integer)

        For Each t As mdlUtil.TopicInfo In alltopics
            TopicDeleteCoord(v_Map, fromno, t)
            TopicSaveCoord(v_Map, tono, t)
        Next

    End Sub

    Public Function TopicCountAll() As Integer

        Return alltopics.Count

    End Function

    Friend Function TopicCountInUse() As Integer

        Dim i_cnt As Integer = 0
        For index As Integer = 0 To alltopics.Count - 1
            ' The comparison ignores case, so "InUse" also counts. Every other status, including
            ' an empty one, is not counted.
            If String.Compare(alltopics.Item(index).status, "inuse", True) = 0 Then
                i_cnt = i_cnt + 1
            End If
        Next

        Return i_cnt

    End Function

    Public Function IsEmpty() As Boolean
        If alltopics.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Finds the first entry whose text matches exactly, case-sensitively, and returns -1 when
    ''' there is none. Text loaded from the map comes from f_GetTopicText, so it may be shortened.
    ''' </summary>
    Public Function TopicFind(ByVal tname As String) As Integer

        Dim ct As mdlUtil.TopicInfo = New mdlUtil.TopicInfo
        Dim index As Integer = 0

        For Each ct In alltopics
            If ct.text = tname Then
                Return index
            End If
            index = index + 1
        Next

        Return -1

    End Function

    Public Sub TopicsDisplay()

        Dim temp As String = "Topics in current view=" & vbCrLf & vbCrLf

        For index As Integer = 0 To alltopics.Count - 1

            temp = temp & alltopics.Item(index).text & ":" & alltopics.Item(index).status & vbCrLf

        Next

        MsgBox(temp)

    End Sub

    ''' <summary>
    ''' The namespace number comes from views.ViewFind(t.view), so TopicSaveCoord must be called
    ''' with that same number for the view. A missing topic, a missing namespace or an empty
    ''' coordinate each returns t with status "notused".
    ''' </summary>
    Public Function TopicLoadCoord(ByVal v_Map As MAMap, ByVal views As mdlViewData, _
                                   ByVal t As mdlUtil.TopicInfo) As mdlUtil.TopicInfo

        Dim cattopic As CustomAttributes
        Dim coorda(5) As String
        Dim coords As String
        Dim a_Topic As New MATopic

        Dim v_Document As Document = v_Map.Map
        a_Topic.Topic = v_Document.Range(MmRange.mmRangeAllTopics).FindByGuid(t.topicguid)
        If Not MAIsTopic(a_Topic) Then
            t.status = "notused"
            a_Topic.Topic = Nothing
            Return t
        End If

        'first check if the 'topicdata' namespace - for the current view - is present
        Dim viewindex As Integer
        viewindex = views.ViewFind(t.view)

        If Not a_Topic.Topic.HasAttributesNamespace("http://www.realize.se/schemas/topicdata/" & _
                                                    Trim(viewindex.ToString)) Then
            t.status = "notused"
            a_Topic.Topic = Nothing
            Return t
        End If

        'then try to get the coords

        cattopic = a_Topic.Topic("http://www.realize.se/schemas/topicdata/" & _
                                 Trim(viewindex.ToString))
        coords = cattopic.GetAttributeValue("analyticscoord")
        If coords = "" Then
            'no coords
            t.status = "notused"
            a_Topic.Topic = Nothing
            Return t
        End If

        ' Expects "x;y" as TopicSaveCoord writes it.
        coorda = Split(coords, ";")
        Dim x_val As String = coorda(0)
        Dim y_val As String = coorda(1)

        t.status = cattopic.GetAttributeValue("analyticsstatus")
        'cleanup

        If x_val = "" Or y_val = "" Then
            ' A status that was read is still overridden when either half of the pair is empty.
            t.status = "notused"
        End If

        ' Val reads only '.' as the decimal point, so a ',' written under another culture is
        ' read as '.'. An empty half leaves the caller's value; after TopicInit that is 50.
        If x_val <> "" Then
            t.x = Val(x_val.Replace(",", "."))
        End If
        If y_val <> "" Then
            t.y = Val(y_val.Replace(",", "."))
        End If

        If t.status = "" Then
            'system error, structural error in topicdata
            t.status = "notused"
        End If

        ' When the attribute is absent, t.glg keeps the value the caller passed in.
        If cattopic.HasAttribute("analyticsglg") Then
            t.glg = cattopic.GetAttributeValue("analyticsglg")
        End If

        a_Topic.Topic = Nothing
        cattopic = Nothing

        Return t

    End Function

    Public Sub TopicSaveCoord(ByVal v_Map As MAMap, ByVal viewno As Integer, ByVal index As Integer)

        Dim t As mdlUtil.TopicInfo = TopicRead(index)
        TopicSaveCoord(v_Map, viewno, t)

    End Sub

    ''' <summary>
    ''' Always overwrites the coordinate pair for the topic in namespace viewno. When the map, the
    ''' topic or a valid viewno is missing, nothing is written.
    ''' </summary>
    Public Sub TopicSaveCoord(ByVal v_Map As MAMap, ByVal viewno As Integer, _
                              ByVal t As mdlUtil.TopicInfo)

        Dim cattopic As CustomAttributes
        Dim xval, yval As String
        Dim a_Topic As New MATopic

        ' This only warns; the save still goes on.
        If t.view = "" Then
            MsgBox("Analytics: can't save topicinfo, no viewname")
        End If

        'may be in some situations, the map has not been opened yet at all
        If v_Map.Map IsNot Nothing Then
            Dim v_Document As Document = v_Map.Map
            a_Topic.Topic = v_Document.Range(MmRange.mmRangeAllTopics).FindByGuid(t.topicguid)
        End If


        If Not MAIsTopic(a_Topic) Then
            a_Topic.Topic = Nothing
            Exit Sub
        End If

        If viewno >= 0 Then
            cattopic = a_Topic.Topic("http://www.realize.se/schemas/topicdata/" & _
                                     Trim(viewno.ToString))
        Else
            MsgBox(My.Resources.MmAnalyticViewsAddIn.errTopicView, MsgBoxStyle.Exclamation)
            a_Topic.Topic = Nothing
            Exit Sub
        End If

        ' One decimal place, for example 37.26 becomes "37.3" and 5 becomes "5.0", so a stored
        ' pair looks like "37.3;5.0".
        xval = Format(t.x, "##0.0")
        yval = Format(t.y, "##0.0")
        cattopic.SetAttributeValue("analyticscoord", _
                                   xval & ";" & yval)

        ' An empty status or glg leaves any stored attribute as it is, so saving can never clear
        ' them.
        If t.status <> "" Then
            cattopic.SetAttributeValue("analyticsstatus", t.status)
        End If

        'maybe support glg not anymore
        If t.glg <> "" Then
            cattopic.SetAttributeValue("analyticsglg", t.glg)
        End If

        a_Topic.Topic = Nothing
        cattopic = Nothing

    End Sub

    Friend Sub TopicDeleteCoord(ByVal v_Map As MAMap, ByVal viewno As Integer, _
                                ByVal t As mdlUtil.TopicInfo)

        Dim cattopic As CustomAttributes
        Dim v_Document As Document = v_Map.Map
        Dim m_Topic As Topic = v_Document.Range(MmRange.mmRangeAllTopics).FindByGuid(t.topicguid)
        If (m_Topic Is Nothing) Then
            Exit Sub
        End If
        Dim topicattnamespace As String = "http://www.realize.se/schemas/topicdata/" & _
                                    Trim(viewno.ToString)

        If (m_Topic.HasAttributesNamespace(topicattnamespace)) Then
            cattopic = m_Topic.CustomAttributes(topicattnamespace)
            ' Removes everything in this view's namespace: coordinates, status and glg.
            cattopic.DeleteAll()
            cattopic = Nothing
        End If

        m_Topic = Nothing

    End Sub

    ''' <summary>
    ''' Walks the map from the central topic of the current map. Clearing the list first makes a
    ''' reload replace the entries instead of adding to them.
    ''' </summary>
    Public Sub TopicsLoadFromMap(ByVal v_Map As MAMap, ByVal view As mdlUtil.AView, ByVal viewno As Integer)

        Dim t As Topic
        t = MAGetCurrentMap.Map.CentralTopic

        'first delete the current list
        alltopics.Clear()

        GetTopicsInfo(t, view, viewno)
        t = Nothing

    End Sub

    ''' <summary>
    ''' Adds topics depth-first, each parent before its children. Only topics that carry this view's
    ''' namespace are added.
    ''' </summary>
    Private Sub GetTopicsInfo(ByVal intopic As Topic, ByVal v As mdlUtil.AView, _
                               ByVal viewno As Integer)

        Dim t As Topic
        Dim cat As CustomAttributes
        Dim newtopic As mdlUtil.TopicInfo
        Dim coordinates(5) As String

        If intopic.HasAttributesNamespace("http://www.realize.se/schemas/topicdata/" & _
                                           Trim(viewno.ToString)) Then

            cat = intopic.CustomAttributes("http://www.realize.se/schemas/topicdata/" & _
                                           Trim(viewno.ToString))
            newtopic.view = v.analyticsview
            newtopic.text = mdlUtil.f_GetTopicText(intopic)
            newtopic.topicguid = intopic.Guid
            Dim c As String = cat.GetAttributeValue("analyticscoord")
            ' Without coordinates, x and y stay 0, the structure's default, and the status is
            ' "notused".
            If c = "" Then
                newtopic.status = "notused"
            Else
                coordinates = Split(c, ";")


                'need extra testing for separator "."; in Macedonian, "," is the separator
                newtopic.x = Convert.ToDouble(coordinates(0))
                newtopic.y = Convert.ToDouble(coordinates(1))

                newtopic.status = cat.GetAttributeValue("analyticsstatus")
            End If

            newtopic.glg = cat.GetAttributeValue("analyticsglg")

            Me.TopicCreate(newtopic)

            cat = Nothing

        End If

        'if not yet at end of tree, explode the next branch
        If intopic.SubTopics.Count > 0 Then
            For Each t In intopic.SubTopics
                Me.GetTopicsInfo(t, v, viewno)
            Next
        End If


        t = Nothing

    End Sub


End Class
