Imports Elnerex.MindManager.Interop

Friend Module mdlUtil


    ''' <summary>
    ''' A structure, so every assignment or list read copies it.
    ''' </summary>
    Public Structure TopicInfo

        Dim id As Integer         'in MM, always -1
        Dim text As String          'text, optionally without tags
        Dim status As String      'inuse, notcreated, notinuse, notused
        Dim x As Double
        Dim y As Double
        Dim priority As Integer   ' 0)none, 1)low, 2)medium, 3)high(, 4)top)
        Dim view As String 'just a read onlcy variable testCheck
        Dim topicguid As String
        Dim glg As String 'only placeholder

    End Structure

    ''' <summary>
    ''' topiclist is a class reference, so copies of an AView share one topic list.
    ''' </summary>
    Public Structure AView

        Dim analyticsview As String                 'i.e. "Strategic Priority Matrix"
        Dim analyticstype As String                 '2axis, cloud, rings
        Dim analyticssettings As String             'example selection=abcdefgh,hilite=true,autoresize=true

        Dim analyticsxname As String
        Dim analyticsxhighisgood As Boolean 'x:1 right, y:1 top =1 else -1
        Dim analyticsxlow As String                 'i.e. Weak
        Dim analyticsxhigh As String                'i.e  Strong

        Dim analyticsyname As String
        Dim analyticsyhighisgood As Boolean 'x:1 right, y:1 top =1 else -1
        Dim analyticsylow As String                 'i.e. Unattractive
        Dim analyticsyhigh As String                'i.e. Attractive

        Dim analyticsarea As String                 'open ",,,"
        Dim analyticsfocus As String                'medium,medium,medium,medium,medium,medium,medium,
        Dim analyticslevel As String                'open ::::::::
        Dim analyticsicon As String                 'open ",,,"
        Dim analyticsglg As String
        Dim analyticscustom As String
        Dim topiclist As mdlTopic

    End Structure

    Public Const T_AddIn_Name As String = "Elnerex.MmAnalyticViewsAddIn"
    Public Const B_MMD_5372 As Boolean = True

    Friend m_ApplicationObject As Elnerex.MindManager.Interop.Application
    Public Sub TopicInit(ByRef tmptopic As TopicInfo)

        With tmptopic
            .id = -1
            .text = ""
            .status = "notused"
            ' Fields a load does not fill keep these defaults; TopicLoadCoord, for example, leaves
            ' x or y at 50 when that half of the pair is empty.
            .x = 50
            .y = 50
            .priority = 0
            .view = ""
            .topicguid = ""
            .glg = ""

        End With


    End Sub
    Public Sub DisplayTopic(ByVal t As TopicInfo)

        Dim tmp As String = ""

        tmp = tmp & "id=" & t.id.ToString & vbCrLf
        tmp = tmp & "priority=" & t.priority.ToString & vbCrLf
        tmp = tmp & "status=" & t.status & vbCrLf
        tmp = tmp & "text=" & t.text & vbCrLf
        tmp = tmp & "topicguid=" & t.topicguid & vbCrLf
        tmp = tmp & "view=" & t.view & vbCrLf
        tmp = tmp & "x=" & t.x.ToString & vbCrLf
        tmp = tmp & "y=" & t.y.ToString & vbCrLf

        MsgBox(tmp)

    End Sub
    Public Sub ViewInit(ByRef tmpview As AView)

        With tmpview
            .analyticsview = ""
            .analyticssettings = ""
            .analyticstype = "2axis"    '  2axis, cloud, rings

            .analyticsxname = ""
            .analyticsxhighisgood = True
            .analyticsxlow = ""
            .analyticsxhigh = ""

            .analyticsyname = ""
            .analyticsyhighisgood = True
            .analyticsylow = ""
            .analyticsyhigh = ""

            ' Four empty fields when split on ",".
            .analyticsarea = ",,,"  '  open ",,,"
            .analyticsfocus = ""
            ' Seven colons give eight empty fields when split on ":".
            .analyticslevel = ":::::::"
            .analyticsicon = ",,,"
            .analyticsglg = ""

            .analyticscustom = ""
            ' Every call creates a new, empty list, so reinitialising a view drops its topics.
            .topiclist = New mdlTopic

        End With

    End Sub
    Public Sub DisplayView(ByVal v As AView)

        Dim temp As String = ""

        temp = temp & "analyticsview=" & v.analyticsview & vbCrLf
        temp = temp & "analyticstype=" & v.analyticstype & vbCrLf
        temp = temp & "analyticssettings=" & v.analyticssettings & vbCrLf
        temp = temp & vbCrLf

        temp = temp & "analyticsxname=" & v.analyticsxname & vbCrLf
        temp = temp & "analyticsxhighisgood=" & v.analyticsxhighisgood & vbCrLf
        temp = temp & "analyticsxlow=" & v.analyticsxlow & vbCrLf
        temp = temp & "analyticsxhigh=" & v.analyticsxhigh & vbCrLf
        temp = temp & vbCrLf

        temp = temp & "analyticsyname=" & v.analyticsyname & vbCrLf
        temp = temp & "analyticsyhighisgood=" & v.analyticsyhighisgood & vbCrLf
        temp = temp & "analyticsylow=" & v.analyticsylow & vbCrLf
        temp = temp & "Manalyticsyhighode=" & v.analyticsyhigh & vbCrLf
        temp = temp & vbCrLf

        temp = temp & "analyticsarea=" & v.analyticsarea & vbCrLf
        temp = temp & "analyticsfocus=" & v.analyticsfocus & vbCrLf
        temp = temp & "analyticslevel=" & v.analyticslevel & vbCrLf
        temp = temp & vbCrLf
        temp = temp & "analyticsicon=" & v.analyticsicon & vbCrLf
        temp = temp & "analyticsglg=" & v.analyticsglg & vbCrLf
        temp = temp & "analyticscustom=" & v.analyticscustom & vbCrLf

        MsgBox(temp)

    End Sub

    ''' <summary>
    ''' Not an exact inverse of underline2space: "a_b c" becomes "a_b_c" and then comes back as "a b
    ''' c".
    ''' </summary>
    Public Function space2underline(ByVal convstr As String) As String

        space2underline = Replace(convstr, " ", "_")

    End Function
    Public Function underline2space(ByVal convstr As String) As String

        underline2space = Replace(convstr, "_", " ")

    End Function
    ''' <summary>
    ''' percent = (coord * 1000 - 150) / 7. For example, 0.15 gives 0, 0.5 gives 50 and 0.85 gives
    ''' 100. Coordinates outside 0.15 to 0.85 fall below 0 or above 100.
    ''' </summary>
    Public Function coord2percent(ByVal coord As Double) As Double

        'mm version: 2000 - 150 ; 2000/1000 = 2 ; 2*1000 = 2000
        'perc maybe negative? In any case needs to be calculated in other place that is not lying close to
        'the EDGE; because moved key from mm canvas to border cannot be changed.
        coord2percent = (((coord * 1000) / 7) - 150 / 7)
        'returns 0 - 100%

    End Function
    ''' <summary>
    ''' Example: 50 gives (350 + 150) / 1000 = 0.5.
    ''' </summary>
    Public Function percent2coord(ByVal percent As Double) As Double

        'coord2percent -> returns 0 - 100%
        'inverse of coord2percent
        percent2coord = (((percent * 7) + 150) / 1000)

    End Function
    Public Function GetIconFromString(ByVal s_csList As String, ByVal i_Index As Integer, m_Document As Elnerex.MindManager.Interop.Document) As String
        Dim temp() As String
        Dim iconpath As String
        GetIconFromString = ""
        iconpath = ""
        ' Read i-th element of iconstring.
        ReDim temp(0 To 128)
        temp = Split(s_csList, ",")
        ' A negative index, an index past the end or an empty element falls through to the
        ' no-image path.
        If i_Index >= 0 AndAlso temp.Count > i_Index AndAlso (Not IsNothing(temp(i_Index)) And temp(i_Index) <> "") Then
            iconpath = MAGetLocalIconPath(temp(i_Index)) 'just an empty icon
            If Not (MAFileExists(iconpath)) Then
                ' Falls back to a converted icon name when the local path does not exist.
                iconpath = MarkerProfileCache.f_IconNameConversion(iconpath, m_Document)
            End If

            If (MAFileExists(iconpath)) Then
                GetIconFromString = iconpath
            End If

        End If

        'if the iuconstring is empty, then the No icon is returned; 
        If GetIconFromString.Length = 0 Then
            GetIconFromString = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgNoimage, False)
        End If

        Exit Function

    End Function
    ''' <summary>
    ''' Reads "name=value" pairs joined by ",". For example, "selection=abc,hilite=true" with
    ''' "hilite" gives "true". The name match is case-sensitive and the first non-empty value wins.
    ''' </summary>
    Public Function GetSettingFromString(ByVal concatstr As String, ByVal setting As String) As String

        Dim temp() As String
        Dim splitItem As String

        GetSettingFromString = ""

        ReDim temp(0 To 128)

        If InStr(concatstr, ",", CompareMethod.Binary) > 0 Then

            temp = Split(concatstr, ",")
            Dim pair() As String
            ReDim pair(0 To 128)
            For Each splitItem In temp

                ' An empty value counts the same as not found, so the search goes on to later
                ' pairs with the same name.
                GetSettingFromString = GetSettingStr(splitItem, setting)
                If GetSettingFromString <> "" Then
                    Exit Function
                End If

            Next

            GetSettingFromString = ""
            Exit Function

        ElseIf InStr(concatstr, "=") > 0 Then

            'no separator
            splitItem = concatstr
            GetSettingFromString = GetSettingStr(splitItem, setting)
            Exit Function

        Else
            GetSettingFromString = ""
            Exit Function
        End If

    End Function
    Private Function GetSettingStr(ByVal valuepair As String, ByVal setting As String) As String

        Dim pair(0 To 128) As String

        GetSettingStr = ""

        If InStr(valuepair, "=") > 0 Then
            'reconstruct single settings value pair
            pair = Split(valuepair, "=")
            ' Only the text between the first and second "=" is returned, so "k=a=b" gives "a".
            If pair(0) = setting Then
                GetSettingStr = pair(1)
                Exit Function
            Else
                GetSettingStr = ""
                Exit Function
            End If
        Else
            GetSettingStr = ""
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Replaces the value of every pair with that name and keeps the order; a name that is absent
    ''' is added at the end. For example, ("hilite=true,autoresize=true", "hilite", "false") gives
    ''' "hilite=false,autoresize=true".
    ''' </summary>
    Public Function UpdateSettingFromString(ByVal concatstr As String, ByVal setting As String, ByVal newvalue As String) _
                                            As String

        Dim temp() As String
        Dim splitItem As String
        Dim webstr As String
        Dim found As Boolean

        UpdateSettingFromString = ""
        webstr = ""

        found = False

        ReDim temp(0 To 128)

        If InStr(concatstr, ",", CompareMethod.Binary) > 0 Then

            temp = Split(concatstr, ",")
            Dim pair As String = ""
            Dim pairs(0 To 128) As String

            For Each splitItem In temp
                'reconstruct single settings value pair

                pair = UpdateSettingStr(splitItem, setting, newvalue)
                If pair <> "" Then
                    found = True
                    splitItem = pair
                End If

                ' Empty items ahead of the first non-empty one are dropped, because webstr is
                ' still empty when they are reached.
                If webstr = "" Then
                    webstr = splitItem
                Else
                    webstr = webstr & "," & splitItem
                End If

            Next

            'if no setting found, add it
            If Not found Then
                If webstr = "" Then
                    webstr = setting & "=" & newvalue
                Else
                    webstr = webstr & "," & setting & "=" & newvalue
                End If
            End If

            UpdateSettingFromString = webstr
            Exit Function

        ElseIf InStr(concatstr, "=") > 0 Then

            'no separator
            splitItem = concatstr

            webstr = UpdateSettingStr(splitItem, setting, newvalue)
            If webstr <> "" Then
                'the concatstr is modified
                UpdateSettingFromString = webstr

                Exit Function
            Else

                'setting is not present in concatstr
                If concatstr = "" Then
                    UpdateSettingFromString = setting & "=" & newvalue
                    Exit Function
                Else

                    'add it
                    UpdateSettingFromString = concatstr & "," & setting & "=" & newvalue
                    Exit Function

                End If

            End If

        Else

            'empty or garbage string
            webstr = setting & "=" & newvalue
            ' A string with neither "," nor "=" is thrown away and replaced by the single pair.
            UpdateSettingFromString = webstr

            Exit Function

        End If

    End Function

    Private Function UpdateSettingStr(ByVal valuepair As String, ByVal setting As String, _
                              ByVal newvalue As String) As String
        'If the settings is the selected setting, reconstruct setting=newvalue
        'else return an empty string to indicate that the concatstr is unmodified
        'In this case newvalue is not used

        Dim pair(0 To 128) As String

        'empty string denotes that valuepair is not the setting

        UpdateSettingStr = ""

        If InStr(valuepair, "=") > 0 Then
            'reconstruct single settings value pair
            pair = Split(valuepair, "=")
            If pair(0) = setting Then
                UpdateSettingStr = setting & "=" & newvalue
                Exit Function
            Else

                UpdateSettingStr = ""
                Exit Function
            End If
        Else

            UpdateSettingStr = ""
            Exit Function

        End If

    End Function

    Public Function Abbreviate(ByVal instr As String, _
                              ByVal reqlen As Integer) As String

        'set to your own desires
        Abbreviate = ""
        ' Returned as it is when reqlen is under 15 or the text is shorter than reqlen. Text of
        ' exactly reqlen characters is still abbreviated.
        If Len(instr) < reqlen Or reqlen < 15 Then
            Abbreviate = instr
            Exit Function
        Else
            ' The result is exactly reqlen long. For example, with reqlen 20: 14 characters, then
            ' "...", then the last 3.
            Abbreviate = Left(instr, reqlen - 6) & "..." & Right(instr, 3)
            Exit Function
        End If

    End Function


    Friend Function f_GetTopicText(ByVal m_Topic As Topic) As String
        ' Purpose: Return text of m_Topic. Resulting string has max 15 chars.
        'hack: fix special treatment of image in topic??? in SR 1/4
        'on other maps, methode GetDisplayText(14) or GetExcerpt(14,"boolean")
        'failes to return just the text,

        Return m_Topic.Title.GetDisplayText(15)

    End Function
    Friend Sub p_Trace( _
               ByVal s_Message As String _
               )
        ' Purpose: Trace current message. This is normally the name of the
        '   calling routine.

        Static int_ThisRoutineCalls As Integer = 0
        ' Static, so the count runs for the life of the process. Past 9999 the "0000" format just
        ' shows more digits.
        int_ThisRoutineCalls = int_ThisRoutineCalls + 1  'this routine was called

        ' Write trace statement into Immediate window or eventlog-file:
        System.Diagnostics.Trace.WriteLine(String.Format("{0} {1} #{2}: {3}", T_AddIn_Name, _
                             Format(Now, "HH:mm:ss.ffff"), _
                             Format(int_ThisRoutineCalls, "0000"), _
                              s_Message))

    End Sub


    ''' <summary>
    ''' Returns "" both on Cancel and on OK with an empty box.
    ''' </summary>
    Public Function f_InputBox( _
               ByVal s_Prompt As String, _
               Optional ByVal s_Title As String = "", _
               Optional ByVal s_DefaultResponse As String = "", _
               Optional ByVal s_btnOK As String = _
               "" _
               ) As String
        ' Purpose: Present similar interface like VBA's InputBox()

        Dim m_Form As New frmInputBox
        Dim s_ReturnValue As String = ""  ' Default = ''
        With m_Form
            .Populate(s_Prompt, s_Title, s_DefaultResponse, s_btnOK)
            .ShowDialog()
            If .DialogResult = DialogResult.OK Then
                s_ReturnValue = .txtResponse.Text
            End If
        End With
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        m_Form.Dispose()
        m_Form = Nothing
        Return s_ReturnValue

    End Function


End Module
