''' <summary>
''' The jobs of the add-in, each through Connect and the host as the runner joins them, and the
''' rules the views rest on: what is stored in the map's attributes and read back from them.
''' </summary>
Public Class AnalyticViewsTests

    ''' <summary>
    ''' This is the attribute namespace for view data; each view's slot number is appended to it.
    ''' For example, the first view is read under ".../viewdata/0", as HostRun.ViewAttr does.
    ''' </summary>
    Private Shared ReadOnly ViewData As String = "http://www.realize.se/schemas/viewdata/"

    <Fact>
    Public Sub Start_PutsTheGroupAndCommandsOnTheRibbonForTheProfessionalEditionOnly()
        Using run As New HostRun()
            ' Single asserts that the add-in's group is the only group on the fifth ribbon tab.
            Dim group As RibbonGroupClass = run.App.RibbonTabs.Items(4).Items.Single()
            Assert.Equal("Analytic Views", group.Caption)
            Assert.Equal({"New Analysis", "Open View", "Add to View"}, group.Controls.Items.Select(Function(c) c.Caption).ToArray())
            ' The Open View and Add to View commands each hold 20 entries. These are the Cmd
            ' indices 5 to 24 and 25 to 44.
            Assert.Equal(20, group.Controls.Items(1).SubControls.Items.Count)
            Assert.Equal(20, group.Controls.Items(2).SubControls.Items.Count)
            ' A map without views: New can start, View and Add have nothing to offer.
            Assert.True(run.Enabled(0))
            Assert.False(run.Enabled(2))
            Assert.False(run.Enabled(1))
            ' Disposing inside the Using shows that disconnecting removes the controls and the
            ' group. The reconnect that follows leaves End Using a connected add-in to disconnect.
            run.Dispose()
            Assert.Empty(group.Controls.Items)
            Assert.Empty(run.App.RibbonTabs.Items(4).Items)
            run.AddIn = AddIns.Connect(run.App, GetType(Connect).Assembly)
        End Using
        Using run As New HostRun(Elnerex.MindManager.Interop.MmEdition.mmEdition17Enterprise)
            ' With the enterprise edition, no commands are registered at all.
            Assert.Empty(run.App.AllCommands.Items)
        End Using
    End Sub

    <Fact>
    Public Sub New_BuildsAViewFromTheDefaultTemplateWithTheSelectedTopics()
        Using run As New HostRun()
            Dim alpha As TopicClass = run.Topic("Alpha")
            run.Topic("Beta")
            ' NewView waits until the list shows both selected topics.
            run.NewView(2)
            Assert.Equal({"Alpha", "Beta"}, run.ListTexts())
            ' Open View and Add to View offer the new view at once, with no other map activated.
            Assert.Equal("Priority Matrix", run.Cmd(5).Caption)
            Assert.True(run.Cmd(5).VisibleInDynamicMenu)
            Assert.True(run.Cmd(25).VisibleInDynamicMenu)
            ' A new view is stored in slot 0, with the name and axis settings of the default
            ' template. The axis settings are held as one comma-joined string.
            Assert.Equal("Priority Matrix", run.ViewAttr(0, "analyticsname"))
            Assert.Equal("Effort,High,Low,True", run.ViewAttr(0, "analyticsx"))
            ' Only slot 0 exists, so the host answers "@@notfound@@" for an attribute in slot 1.
            Assert.Equal("@@notfound@@", run.ViewAttr(1, "analyticsname"))
            ' Every topic that was selected when the view was made is marked "used" in its own
            ' slot-0 topic data.
            Assert.Equal("used", run.TopicAttr(alpha, 0, "analyticsstatus"))
            ' The HostRun constructor deleted the local add-in folder, so this icon file must have
            ' been written by this run when the view was made.
            Assert.True(File.Exists(Path.Combine(run.App.GetPath(Elnerex.MindManager.Interop.MmDirectory.mmDirectoryLocal), "AnalyticViewsAddIn", "Icons", "TaskPriorityIcon-1.jpg")))
            Assert.True(run.Enabled(2))
            Assert.True(run.Enabled(1))
        End Using
    End Sub

    <Fact>
    Public Sub ViewAndAddEntries_AddTheSelectionAndOpenTheViewSavedInTheMap()
        Using run As New HostRun()
            run.Topic("Alpha")
            run.NewView(1)
            ' The test closes the form and clears the selection before selecting Gamma, so the Add
            ' entry adds only Gamma.
            HostRun.Click(run.Find("btnClose"))
            run.Map.Selected.RemoveAll()
            Dim gamma As TopicClass = run.Topic("Gamma")
            ' Cmd(25) is the first Add entry, which belongs to the view in slot 0.
            run.Cmd(25).DoClick()
            HostRun.Pump(Function() run.List.Items.Count = 2)
            Assert.Equal("used", run.TopicAttr(gamma, 0, "analyticsstatus"))
            Assert.Equal("Priority Matrix", run.Cmd(5).Caption)
            Assert.True(run.Cmd(5).VisibleInDynamicMenu)
            ' With only one view in the map, the second View entry stays hidden.
            Assert.False(run.Cmd(6).VisibleInDynamicMenu)
            HostRun.Click(run.Find("btnClose"))
            run.Map.Selected.RemoveAll()
            ' Restart moves firstCommand past the commands of the earlier connection, so the Cmd
            ' indices below point at the commands just registered.
            run.Restart()
            ' The selection is empty, so opening the view adds nothing. The list shows only what
            ' the map stored for the view.
            run.Cmd(5).DoClick()
            HostRun.Pump(Function() run.List.Items.Count = 2)
            Assert.Equal({"Alpha", "Gamma"}, run.ListTexts())
        End Using
    End Sub

    <Fact>
    Public Sub Chart_TopicMovedOntoTheChartAndDraggedKeepsItsPlaceInTheMap()
        Using run As New HostRun()
            Dim alpha As TopicClass = run.Topic("Alpha")
            ' A second topic of the same text, as two new topics with the default name are.
            Dim twin As TopicClass = run.Topic("Alpha")
            run.NewView(2)
            run.List.Items(0).Selected = True
            run.List.Items(1).Selected = True
            ' Moving the selected topics onto the chart empties the list. Each moved topic is
            ' marked "inuse" and placed at the centre, "50.0;50.0".
            HostRun.Click(run.Find("btnAddTopicToMatrix"))
            Assert.Empty(run.List.Items)
            Assert.Equal("inuse", run.TopicAttr(alpha, 0, "analyticsstatus"))
            Assert.Equal("50.0;50.0", run.TopicAttr(alpha, 0, "analyticscoord"))

            Dim glg As AxGlgoleLib.AxGlg = run.Find("Glg")
            ' Dragging right and down moves the coordinates from 50;50 to about 60;40, so x grows
            ' to the right and y grows upward. The ranges allow half a unit for pixel rounding.
            Drag(glg, "Topics/Topic0", 0.07, -0.07)
            Dim coord() As Double = run.TopicAttr(alpha, 0, "analyticscoord").Split(";"c).Select(Function(s) Double.Parse(s, Globalization.CultureInfo.InvariantCulture)).ToArray()
            Assert.InRange(coord(0), 59.5, 60.5)
            Assert.InRange(coord(1), 39.5, 40.5)
            ' The twin's place goes to the twin, not to the first topic of its text.
            Dim alphaPlace As String = run.TopicAttr(alpha, 0, "analyticscoord")
            Drag(glg, "Topics/Topic1", -0.07, 0.07)
            ' The twin is dragged the other way. Only the twin's stored place changes, which shows
            ' the drag is matched to the topic itself and not to its text.
            Assert.NotEqual("50.0;50.0", run.TopicAttr(twin, 0, "analyticscoord"))
            Assert.Equal(alphaPlace, run.TopicAttr(alpha, 0, "analyticscoord"))

            ' A marker line is dragged only while the marker controls are shown; its place is kept in the view.
            HostRun.Raise(run.Find("chkShowMarkers"), "OnClick", EventArgs.Empty)
            ' Raising OnClick on the check box shows the marker controls. Only then can Marker2 be
            ' dragged.
            Drag(glg, "Marker2", -0.07, 0)
            ' After the drag, the view's level string changes, and the test checks its start and
            ' one inner run.
            Assert.StartsWith("0.00:75.00:4", run.ViewAttr(0, "analyticslevel"))
            Assert.Contains(":100.00:100.00:25.00:", run.ViewAttr(0, "analyticslevel"))

            ' The chart's picture goes to the clipboard (the bitmap handle the chart gives must be read).
            HostRun.Click(run.Find("btnCopyClipboard"))
        End Using
    End Sub

    ''' <summary>Presses on the object, moves by the given share of the chart and lets go.</summary>
    Private Shared Sub Drag(ByVal glg As AxGlgoleLib.AxGlg, ByVal name As String, ByVal dx As Double, ByVal dy As Double)
        ' MoveX is a share of the chart's width, so multiplying by the width gives the pixel
        ' column. For example, 0.5 on a chart 400 wide gives 200, and 202 with the 2-pixel nudge
        ' into the object.
        Dim x As Integer = CInt(glg.GetDResource(name & "/MoveX") * glg.Width) + 2
        ' MoveY is counted from the bottom, while pixel rows are counted from the top. That is why
        ' the share is flipped with 1 minus MoveY.
        Dim y As Integer = CInt((1 - glg.GetDResource(name & "/MoveY")) * glg.Height) - 2
        HostRun.Raise(glg, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        HostRun.Raise(glg, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, x, y, 0))
        ' The dy share is subtracted because screen rows grow downward, so a positive dy moves the
        ' pointer up the chart.
        HostRun.Raise(glg, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, x + CInt(dx * glg.Width), y - CInt(dy * glg.Height), 0))
        HostRun.Raise(glg, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x + CInt(dx * glg.Width), y - CInt(dy * glg.Height), 0))
    End Sub

    <Fact>
    Public Sub ApplyMarkers_PutsEachTopicsMarkerOnItByItsPlaceOnTheChart()
        Using run As New HostRun()
            Dim topics() As TopicClass = {run.Topic("High"), run.Topic("Middle"), run.Topic("Low")}
            run.NewView(3)
            For Each item As ListViewItem In run.List.Items
                item.Selected = True
            Next
            HostRun.Click(run.Find("btnAddTopicToMatrix"))
            HostRun.Click(run.Find("btnClose"))
            ' Priority 1 gets a priority marker, 2 a stock icon, 3 a custom icon.
            run.Map.CentralTopic(ViewData & "0").SetAttributeValue("analyticsicon", "TaskPriorityIcon-1.jpg,StockIcon-8.jpg,CustomIcon-Star.jpg,")
            Dim places() As String = {"90.0;90.0", "50.0;50.0", "10.0;10.0"}
            For i As Integer = 0 To 2
                ' These places decide each topic's priority. The assertions below show that 90;90
                ' gives priority 1, 50;50 gives 2 and 10;10 gives 3.
                topics(i)("http://www.realize.se/schemas/topicdata/0").SetAttributeValue("analyticscoord", places(i))
            Next
            ' The selection is cleared so that opening the view does not add the selected topics
            ' to it again.
            run.Map.Selected.RemoveAll()
            run.Cmd(5).DoClick()
            HostRun.Click(run.Find("btnApplyMarkers"))
            Assert.Equal(Elnerex.MindManager.Interop.MmTaskPriority.mmTaskPriority1, topics(0).Task.Priority)
            Assert.Equal(Elnerex.MindManager.Interop.MmStockIcon.mmStockIconLightbulb, CType(topics(1).AllIcons, IconsClass).Stock.Single())
            Assert.Equal({"CustomIcon-Star"}, CType(topics(2).AllIcons, IconsClass).Custom)
            ' The marker applied to each topic is recorded in its own attribute, as a string
            ' separated by "|".
            Assert.StartsWith("MarkerType|3|", topics(0)("http://elnerex.com/addins/analysisview/storedmarkerprofile").GetAttributeValue("MarkerProfile"))

            ' Applied again after the places changed, the stored profile takes the old marker off first.
            HostRun.Click(run.Find("btnClose"))
            ' Middle moves to 10;10, the place of priority 3. After markers are applied again, its
            ' stock icon should go and the custom icon of priority 3 should come in its place.
            topics(1)("http://www.realize.se/schemas/topicdata/0").SetAttributeValue("analyticscoord", "10.0;10.0")
            run.Cmd(5).DoClick()
            HostRun.Click(run.Find("btnApplyMarkers"))
            Assert.Empty(CType(topics(1).AllIcons, IconsClass).Stock)
            Assert.Equal({"CustomIcon-Star"}, CType(topics(1).AllIcons, IconsClass).Custom)
        End Using
    End Sub

    <Fact>
    Public Sub ConfigureAndDelete_RenameTheViewWithItsMarkersAndDeleteAView()
        Using run As New HostRun()
            Dim alpha As TopicClass = run.Topic("Alpha")
            run.NewView(1)
            Dim carried As String = ""
            ' Answer sets up its timer before the click that opens the modal dialog. The callback
            ' then runs from the message loop while ShowDialog is waiting.
            HostRun.Answer(Function(f) TypeOf f Is dlgConfigure,
                           Sub(f)
                               f.Controls.Find("txtViewname", True)(0).Text = "Top_Risks"
                               ' An axis edited on the segmented panel carries over to the 2-axis one; a label may hold a comma.
                               HostRun.Raise(f.Controls.Find("rdoSegmented", True)(0), "OnClick", EventArgs.Empty)
                               f.Controls.Find("txtSegmentedHorizontal", True)(0).Text = "Cost, total"
                               HostRun.Raise(f.Controls.Find("rdo2Axis", True)(0), "OnClick", EventArgs.Empty)
                               ' The horizontal text is read only after switching back to the
                               ' 2-axis panel.
                               HostRun.Raise(f.Controls.Find("rdo2Axis", True)(0), "OnClick", EventArgs.Empty)
                               carried = f.Controls.Find("txt2AxisHorizontal", True)(0).Text
                               HostRun.Click(f.Controls.Find("btn2AxisMarker1", True)(0))
                               ' mnuIcons is not public, so the dialog's icon menu is read by
                               ' reflection.
                               Dim menu As ContextMenuStrip = f.GetType().GetProperty("mnuIcons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                               Dim icons = menu.Items.OfType(Of ToolStripMenuItem)().SelectMany(Function(m) m.DropDownItems.Cast(Of ToolStripItem)())
                               ' Icon items carry their file path in Tag. Picking the priority-1
                               ' icon for the first marker makes it the first entry of
                               ' analyticsicon.
                               icons.First(Function(b) CStr(b.Tag).EndsWith("TaskPriorityIcon-1.jpg")).PerformClick()
                               menu.Close()
                               HostRun.Click(f.Controls.Find("OK_Button", True)(0))
                           End Sub)
            HostRun.Click(run.Find("btnConfigure"))
            Dim tabs As TabControl = run.Find("tabControl")
            Assert.Equal("Top_Risks", tabs.TabPages(0).Text)
            Assert.Equal("Top_Risks", run.ViewAttr(0, "analyticsname"))
            Assert.Equal("Top_Risks", run.Cmd(5).Caption)
            Assert.StartsWith("TaskPriorityIcon-1.jpg,", run.ViewAttr(0, "analyticsicon"))
            Assert.Equal("Cost, total", carried)

            ' The "+" tab adds a view; Delete takes the shown one out of the map again, and the
            ' topics of the views after it move with their views.
            For i As Integer = 1 To 2
                ' The last tab is the "+" tab. Selecting it and raising OnClick, twice, adds views
                ' in slots 1 and 2.
                tabs.SelectedIndex = tabs.TabPages.Count - 1
                HostRun.Raise(tabs, "OnClick", EventArgs.Empty)
            Next
            Assert.Equal("New View 1", run.ViewAttr(2, "analyticsname"))
            ' The first listed topic goes onto the new view in slot 2. The assertions after the
            ' delete show that this topic is Alpha.
            run.List.Items(0).Selected = True
            HostRun.Click(run.Find("btnAddTopicToMatrix"))
            tabs.SelectedIndex = 1
            HostRun.Raise(tabs, "OnClick", EventArgs.Empty)
            ' The confirmation answer is set up before the Delete click, because the click shows a
            ' message box and waits on it.
            HostRun.AnswerMessage(DialogResult.OK)
            HostRun.Click(run.Find("btnDelete"))
            ' After the delete, the tabs are the two remaining views and the "+" tab.
            Assert.Equal(3, tabs.TabPages.Count)
            Assert.Equal("New View 1", run.ViewAttr(1, "analyticsname"))
            ' The view that was in slot 2 has moved down into slot 1, leaving slot 2 empty.
            ' Alpha's topic data moved with it, from slot 2 to slot 1.
            Assert.Equal("@@notfound@@", run.ViewAttr(2, "analyticsname"))
            Assert.Equal("inuse", run.TopicAttr(alpha, 1, "analyticsstatus"))
            Assert.Equal("50.0;50.0", run.TopicAttr(alpha, 1, "analyticscoord"))
            Assert.Equal({"Top_Risks", "New View 1"}, {run.Cmd(5).Caption, run.Cmd(6).Caption})

            ' Started again, the add-in reads the views back from the map, the comma label's too.
            run.Restart()
            Assert.Equal({"Top_Risks", "New View 1"}, {run.Cmd(5).Caption, run.Cmd(6).Caption})
        End Using
    End Sub

    <Fact>
    Public Sub Templates_SavedAsTemplateAreInTheTemplatesFileAndCanBeDeleted()
        Using run As New HostRun()
            run.Topic("Alpha")
            run.NewView(1)
            ' The templates file sits in the local add-in folder. HostRun clears that folder, so
            ' the file starts with only the installed template.
            Dim file As String = Path.Combine(run.App.GetPath(Elnerex.MindManager.Interop.MmDirectory.mmDirectoryLocal), "AnalyticViewsAddIn", "AnalyticViews.xml")
            HostRun.Answer(Function(f) f.GetType().Name = "frmInputBox",
                           Sub(f)
                               f.Controls.Find("txtResponse", True)(0).Text = "Mine"
                               ' The OK button shows a message box. The answer to it is set up
                               ' before the click, from inside the first callback.
                               HostRun.AnswerMessage(DialogResult.OK)
                               HostRun.Click(f.Controls.Find("btnOK", True)(0))
                           End Sub)
            HostRun.Click(run.Find("btnSaveAsTemplate"))
            ' Each analyticsview element holds the name of one template, in file order.
            Dim names = XDocument.Load(file).Descendants("analyticsview").Select(Function(e) e.Value).ToArray()
            Assert.Equal({"Priority Matrix", "Mine"}, names)

            HostRun.Answer(Function(f) f.GetType().Name = "frmTemplates",
                           Sub(f)
                               Dim list As ListView = f.Controls.Find("lstTemplates", True)(0)
                               Assert.Equal({"Priority Matrix", "Mine"}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                               list.Items(1).Selected = True
                               ' Yes confirms the delete that the button asks about.
                               HostRun.AnswerMessage(DialogResult.Yes)
                               HostRun.Click(f.Controls.Find("btnDelete", True)(0))
                               HostRun.Click(f.Controls.Find("btnClose", True)(0))
                           End Sub)
            HostRun.Click(run.Find("btnManageTemplates"))
            ' Only the saved template is gone; the installed one is kept.
            Assert.Equal({"Priority Matrix"}, XDocument.Load(file).Descendants("analyticsview").Select(Function(e) e.Value).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub UnsortedTopics_NewTopicGoesIntoTheMapAndRemovedTopicsLeaveTheView()
        Using run As New HostRun()
            Dim alpha As TopicClass = run.Topic("Alpha")
            run.NewView(1)
            ' The new topic is not a direct child of the central topic. It sits under a main topic
            ' named "Analytic topics", which is why all subtopics are searched.
            HostRun.Click(run.Find("btnTopicAdd"))
            Dim added As TopicClass = CType(run.Map.CentralTopic, TopicClass).AllSubTopics.Cast(Of TopicClass)().Single(Function(t) t.Text = "New topic")
            Assert.Equal("Analytic topics", added.Parent.Text)
            Assert.Equal("used", run.TopicAttr(added, 0, "analyticsstatus"))
            Assert.Equal({"Alpha", "New topic"}, run.ListTexts())
            run.List.Items(0).Selected = True
            HostRun.Click(run.Find("btnTopicDelete"))
            Assert.Equal({"New topic"}, run.ListTexts())
            ' Deleting from the list does not remove Alpha from the map. It only marks Alpha
            ' "notused" in the view's slot.
            Assert.Equal("notused", run.TopicAttr(alpha, 0, "analyticsstatus"))
        End Using
    End Sub

    <Fact>
    Public Sub DocumentEvents_TheFormFollowsTheSelectionAndClosesWithTheMap()
        Using run As New HostRun()
            run.Topic("Alpha")
            run.NewView(1)
            run.Topic("Beta")
            ' Beta is selected after the view is open. Pumping until the list shows two topics
            ' checks that the form picks up the new selection.
            run.Form.Invalidate()
            HostRun.Pump(Function() run.List.Items.Count = 2)
            ' Closing the map hides the form.
            run.Map.Close()
            Assert.False(run.Form.Visible)
        End Using
    End Sub

End Class
