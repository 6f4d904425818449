' Runs the analytic-views window. A tab control lists the views stored on the current map, and the
' last tab adds a new view. A side list holds topics that are not yet placed, and the Glg drawing
' control shows the selected view as a matrix where dragged topics get a priority. View and topic
' records live in views, templates in templates and the map selection in selectedlist; most
' handlers change one of these, write it back to the map, then call RebuildTopicList to redraw.
' InitAnalytics must wait for Glg_Ready, and Glg_SelectEvent passes the picked object to the drag
' code through selobjname.
Imports Elnerex.MindManager.Interop
Imports System.IO

Public Class MainForm

    ''' <summary>
    ''' Debug switch: "none" hides txtDebug on load, "input" makes Glg_Input write event details
    ''' into it, and "coord" makes the drag handlers show pointer coordinates there.
    ''' </summary>
    Private debugstr As String = "none"
    ''' <summary>
    ''' Wrapper for the current map. Destroy and map deactivation set its Map member to Nothing and
    ''' activation fills it again, so code that reads v_MyMap.Map expects an active map.
    ''' </summary>
    Private v_MyMap As mdlMapAPI.MAMap
    ''' <summary>
    ''' Views and topic records of the current map, indexed like the tabs: view i sits on tab i,
    ''' followed by the trailing add tab.
    ''' </summary>
    Private views As New mdlViewData
    ''' <summary>
    ''' Template views loaded from the template file; they seed new views, and Save as template adds
    ''' to them.
    ''' </summary>
    Private templates As New mdlViewData
    ''' <summary>
    ''' Topics from the current map selection. List item tags point into it with negative numbers:
    ''' tag -n-1 means entry n.
    ''' </summary>
    Private selectedlist As New mdlTopic
    ''' <summary>
    ''' Set once by Glg_Ready. Until then InitAnalytics and ShowView return early because the
    ''' drawing is not loaded.
    ''' </summary>
    Private glgready As Boolean = False
    ''' <summary>
    ''' Glg resource path of the object picked last, such as "Topics/Topic3" or "Marker2". Glg_Input
    ''' branches on whether it contains Topic or Marker; empty means nothing is selected.
    ''' </summary>
    Private selobjname As String = ""
    ''' <summary>
    ''' Previous selection. It lets a repeated click on the same topic get a thicker frame, and lets
    ''' the old frame be cleared when nothing new is hit.
    ''' </summary>
    Private lastselobjname As String = ""
    ''' <summary>
    ''' View index to show after the next load. -1 asks LoadViewsFromMap to create a new view, and
    ''' InitAnalytics keeps that -1 while it waits for Glg_Ready.
    ''' </summary>
    Private i__ViewToShow As Integer = 0
    ''' <summary>
    ''' Whether RebuildTopicList copies the map selection into the view numbered i__SelectionView.
    ''' </summary>
    Private b__UseSelection As Boolean = True
    Private i__SelectionView As Integer = 0
    ''' <summary>
    ''' 1 while the priority markers are shown and draggable, 0 otherwise; it is a Double because
    ''' ShowMarkerControls passes it straight to Glg.SetDResource. Glg_SelectEvent lets topics be
    ''' picked only at 0 and markers only above 0.
    ''' </summary>
    Private markervisibility As Double = 0
    ''' <summary>
    ''' Set by map events in MMHandleSelectionEvent; the next Paint re-runs InitAnalytics and clears
    ''' it.
    ''' </summary>
    Private mapchanged As Boolean = False
    ''' <summary>
    ''' Record id whose label edit was started by the add button, or -1 for none. UpdateTopic falls
    ''' back to it when no list item is selected, then resets it.
    ''' </summary>
    Private edittopicid As Integer = -1
    ''' <summary>
    ''' Last drawing image copied to the clipboard by a right click in Glg_SelectEvent.
    ''' </summary>
    Private my_img As Bitmap

    ''' <summary>
    ''' Marker positions in percent of the matrix. Markers 2 and 3 define the upper priority line
    ''' and markers 1 and 4 the lower one, as CalcPriority reads them. The defaults (0,75),
    ''' (50,100), (100,25), (50,0) match the fallbacks in ShowView. EndLineDrag refreshes these
    ''' fields from the drawing.
    ''' </summary>
    Private prio1x As Double = 0
    Private prio1y As Double = 75
    Private prio2x As Double = 50
    Private prio2y As Double = 100
    Private prio3x As Double = 100
    Private prio3y As Double = 25
    Private prio4x As Double = 50
    Private prio4y As Double = 0

    ' variables needed to fix the point when you drag it:
    Private b_DragOffsetValid As Boolean = False
    ''' <summary>
    ''' Offset in percent between the pointer and the dragged topic's origin. It is measured on the
    ''' first motion event, so the topic keeps the grabbed point under the pointer instead of
    ''' jumping.
    ''' </summary>
    Private i_DragOffsetX As Double = 0
    Private i_DragOffsetY As Double = 0

    ''' <summary>
    ''' Applies localized texts, images and tooltips once InitializeComponent has created the
    ''' controls. The four marker buttons start with the placeholder image, which ShowView replaces
    ''' with the view's icons when icon files exist.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        btnDelete.Text = My.Resources.MmAnalyticViewsAddIn.btnDelete
        btnConfigure.Text = My.Resources.MmAnalyticViewsAddIn.btnConfigure
        btnSave.Text = My.Resources.MmAnalyticViewsAddIn.btnSave
        btnApplyMarkers.Text = My.Resources.MmAnalyticViewsAddIn.btnApplyMarkers
        btnClose.Text = My.Resources.MmAnalyticViewsAddIn.btnClose
        lblUnsortedTopics.Text = My.Resources.MmAnalyticViewsAddIn.lblUnsortedTopics
        btnManageTemplates.Text = My.Resources.MmAnalyticViewsAddIn.btnManageTemplates
        btnSaveAsTemplate.Text = My.Resources.MmAnalyticViewsAddIn.btnSaveAsTemplate
        Me.Text = My.Resources.MmAnalyticViewsAddIn.TitleAnalysisWindow
        btnAddTopicToMatrix.Text = My.Resources.MmAnalyticViewsAddIn.btnMoveTopicintoview
        lblMarkers.Text = My.Resources.MmAnalyticViewsAddIn.lblMarkers

        Dim imagestr As String = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgNoimage, False)
        Me.btnMarker1.BackgroundImage = System.Drawing.Image.FromFile(imagestr)
        Me.btnMarker2.BackgroundImage = System.Drawing.Image.FromFile(imagestr)
        Me.btnMarker3.BackgroundImage = System.Drawing.Image.FromFile(imagestr)
        Me.btnMarker4.BackgroundImage = System.Drawing.Image.FromFile(imagestr)
        btnConfigure.Text = My.Resources.MmAnalyticViewsAddIn.btnConfigure
        imagestr = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgleft, False)
        Me.btnRemoveTopicFromMatrix.BackgroundImage = System.Drawing.Image.FromFile(imagestr)
        ' This button stays hidden; RemoveTopicFromMatrix is reached through the Delete key in
        ' glgtrace.
        btnRemoveTopicFromMatrix.Hide()
        imagestr = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgminus, False)
        Me.btnTopicDelete.BackgroundImage = System.Drawing.Image.FromFile(imagestr)
        imagestr = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgplus, False)
        Me.btnTopicAdd.BackgroundImage = System.Drawing.Image.FromFile(imagestr)
        imagestr = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgcopy, False)
        Me.btnCopyClipboard.BackgroundImage = System.Drawing.Image.FromFile(imagestr)
        LblShowMarkerControls.Text = My.Resources.MmAnalyticViewsAddIn.lblShowMarkerControls
        chkShowMarkers.Text = My.Resources.MmAnalyticViewsAddIn.lblShowMarkerControls
        imagestr = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgShowMarkers, False)
        Me.btnShowMarkerControls.BackgroundImage = System.Drawing.Image.FromFile(imagestr)

        Me.ttpMainForm.SetToolTip(btnConfigure, My.Resources.MmAnalyticViewsAddIn.ttipConfigure)
        Me.ttpMainForm.SetToolTip(btnDelete, My.Resources.MmAnalyticViewsAddIn.ttipDelete)
        Me.ttpMainForm.SetToolTip(TabPage2, My.Resources.MmAnalyticViewsAddIn.ttipAddView)
        Me.ttpMainForm.SetToolTip(btnManageTemplates, My.Resources.MmAnalyticViewsAddIn.ttipManageTemplates)
        Me.ttpMainForm.SetToolTip(btnSaveAsTemplate, My.Resources.MmAnalyticViewsAddIn.ttipSaveAstemplate)
        Me.ttpMainForm.SetToolTip(btnApplyMarkers, My.Resources.MmAnalyticViewsAddIn.ttipApplyMarkers)
        Me.ttpMainForm.SetToolTip(btnClose, My.Resources.MmAnalyticViewsAddIn.ttipCloseWindow)
        Me.ttpMainForm.SetToolTip(btnTopicAdd, My.Resources.MmAnalyticViewsAddIn.ttipAddTopic)
        Me.ttpMainForm.SetToolTip(btnTopicDelete, My.Resources.MmAnalyticViewsAddIn.ttipRemoveTopic)
        Me.ttpMainForm.SetToolTip(btnMarker1, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarkers)
        Me.ttpMainForm.SetToolTip(btnMarker2, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarkers)
        Me.ttpMainForm.SetToolTip(btnMarker3, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarkers)
        Me.ttpMainForm.SetToolTip(btnMarker4, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarkers)
        Me.ttpMainForm.SetToolTip(btnAddTopicToMatrix, My.Resources.MmAnalyticViewsAddIn.ttipMoveTopicstoMatrix)
        Me.ttpMainForm.SetToolTip(btnCopyClipboard, My.Resources.MmAnalyticViewsAddIn.ttipCopyClipboard)

    End Sub

    ''' <summary>
    ''' Releases the map object held in v_MyMap. Code that reads v_MyMap.Map afterwards needs
    ''' InitAnalytics or a map activation first.
    ''' </summary>
    Friend Sub Destroy()

        v_MyMap.Map = Nothing

    End Sub

    ''' <summary>
    ''' Saves the topic records back to the map, then cancels the close and hides the form. The
    ''' instance and its loaded drawing therefore stay alive, and MakeVisible or InitAnalytics can
    ''' use them again.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If Not IsNothing(v_MyMap) Then
            views.ViewSaveTopics(v_MyMap)
        End If
        e.Cancel = True
        Me.Hide()
        Return
    End Sub

    ''' <summary>
    ''' Hides the debug box unless a debug mode is set, then points the Glg control at its drawing
    ''' file. The rest of the setup happens in InitAnalytics once Glg_Ready has run.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If debugstr = "none" Then
            txtDebug.Hide()
        End If
        MAClearIconCache()
        Glg.DrawingFile = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.glgFileName, False)

    End Sub

    ''' <summary>
    ''' Restores a minimized window and raises it; it does not reload any data.
    ''' </summary>
    Public Sub MakeVisible()

        If WindowState = System.Windows.Forms.FormWindowState.Minimized Then
            WindowState = System.Windows.Forms.FormWindowState.Normal
        End If

        BringToFront()

    End Sub

    ''' <summary>
    ''' Entry point for showing a view. An index of -1 asks for a new view made from the default
    ''' template. Before the drawing is ready the arguments are only stored, and -1 is restored so
    ''' the new-view request survives; Glg_Ready then calls back with them. Once ready, it takes the
    ''' current map, loads templates and views, shows the selected tab, reloads the map selection
    ''' and rebuilds the list, copying the selection into this view when b_UseSelection is set.
    ''' </summary>
    Public Sub InitAnalytics(ByVal i_ViewToShow As Integer, ByVal b_UseSelection As Boolean)

        Dim b_ShowNew As Boolean = False
        mapchanged = False
        If i_ViewToShow = -1 Then
            b_ShowNew = True
            i_ViewToShow = 0
        End If
        i__ViewToShow = i_ViewToShow
        b__UseSelection = b_UseSelection
        ' The view passed in is also the one that takes the map selection in RebuildTopicList,
        ' which compares it with i__ViewToShow.
        i__SelectionView = i_ViewToShow

        If Not glgready Then
            If b_ShowNew Then
                i__ViewToShow = -1
            End If
            Return
        End If

        Me.Icon = Drawing.Icon.ExtractAssociatedIcon(MAGetImagePath("analytic.ico", False))

        v_MyMap = MAGetCurrentMap()

        btnTopicDelete.Enabled = False
        btnAddTopicToMatrix.Enabled = False

        ' These helper buttons and marker toggles are hidden; SetViewMode and ShowView show
        ' chkShowMarkers again for views that use markers.
        Button1.Hide()
        btnSave.Hide()
        LblShowMarkerControls.Hide()
        btnShowMarkerControls.Hide()

        templates.TemplatesLoad()

        MASaveIcons()

        ' ShowView reads tabControl.SelectedIndex, which LoadViewsFromMap has just set through
        ' ShowTab, so these two calls must stay in this order.
        LoadViewsFromMap(b_ShowNew)
        ShowView(tabControl.SelectedIndex, v_MyMap.Map)

        LoadSelectionFromMap()
        RebuildTopicList(b__UseSelection, i__ViewToShow)

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Keeps the drawing square, sized to the panel's smaller side minus 2: a 300x200 panel gives a
    ''' 198x198 drawing. Panels smaller than 100 in either direction are ignored, and nothing is
    ''' resized before the drawing is ready.
    ''' </summary>
    Private Sub pnlSize_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlSize.Resize

        Dim i_newsize As Integer

        If pnlSize.Width < 100 Or pnlSize.Height < 100 Then
            Exit Sub
        End If
        ' determine if width or height is the smallest
        If pnlSize.Width < pnlSize.Height Then
            i_newsize = pnlSize.Width - 2     ' width smaller, take that
        Else
            i_newsize = pnlSize.Height - 2     ' height smaller, take that
        End If

        If glgready Then
            Glg.Width = i_newsize
            Glg.Height = i_newsize
        End If

    End Sub

    ''' <summary>
    ''' Clicking a tab, including the add tab, goes through DoNewTab.
    ''' </summary>
    Private Sub tabControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabControl.Click

        DoNewTab()

    End Sub

    ''' <summary>
    ''' Double-clicking the panel selects the trailing add tab, so DoNewTab creates a new view.
    ''' </summary>
    Private Sub Panel3_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel3.DoubleClick

        tabControl.SelectedIndex = tabControl.TabPages.Count - 1
        DoNewTab()

    End Sub

    ''' <summary>
    ''' First saves the topics of the current view. If the trailing tab was clicked and the map is
    ''' editable, it creates a view named from the resource text; on a read-only map it leaves
    ''' without reloading. Views are then reloaded from the map, and the chosen tab is shown and
    ''' redrawn with a fresh selection and topic list.
    ''' </summary>
    Private Sub DoNewTab()

        i__ViewToShow = tabControl.SelectedIndex
        views.ViewSaveTopics(v_MyMap)
        If tabControl.SelectedIndex = tabControl.TabPages.Count - 1 Then

            ' add new view
            If Not MAIsEditable() Then
                Exit Sub
            End If
            CreateView(My.Resources.MmAnalyticViewsAddIn.newviewname)
        End If

        ' i__ViewToShow was taken from the add tab's index before the new tab was inserted in
        ' front of it, so it is now the new view's index. For example, with three views on tabs 0
        ' to 2, clicking tab 3 shows the new view 3.
        LoadViewsFromMap()
        If Not views.IsEmpty() Then
            ShowTab(i__ViewToShow)
            ShowView(i__ViewToShow, v_MyMap.Map)
            LoadSelectionFromMap()
            RebuildTopicList(True, i__ViewToShow)
        End If

        btnAddTopicToMatrix.Enabled = lstTopics.SelectedItems.Count > 0 And MAIsEditable()

    End Sub

    ''' <summary>
    ''' Asks for confirmation with the view's name in the title; DeleteView then removes, saves and
    ''' moves to the previous tab, and the list is rebuilt.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        Dim av_ViewToDelete As AView

        If Not MAIsEditable() Then
            Exit Sub
        End If

        av_ViewToDelete = views.ViewRead(tabControl.SelectedIndex)
        If MsgBox(My.Resources.MmAnalyticViewsAddIn.dlgConfirm2 & vbCrLf & My.Resources.MmAnalyticViewsAddIn.dlgConfirm2_2, MsgBoxStyle.OkCancel, My.Resources.MmAnalyticViewsAddIn.TitleDeleteView & ": " & av_ViewToDelete.analyticsview) = MsgBoxResult.Ok Then

            DeleteView(tabControl.SelectedIndex)
            RebuildTopicList()
        End If
    End Sub

    Private Sub btnConfigure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigure.Click

        If Not MAIsEditable() Then
            Exit Sub
        End If

        DoConfigure()
    End Sub

    ''' <summary>
    ''' Opens the configuration dialog on the selected view, then redraws it and saves all views. If
    ''' the name changed, the tab caption and the view name stored in topic records are updated so
    ''' the topics stay tied to the renamed view. The view's Glg commands run again and the list is
    ''' rebuilt.
    ''' </summary>
    Private Sub DoConfigure()

        Dim oldAView As AView
        Dim oldName As String

        oldAView = views.ViewRead(tabControl.SelectedIndex)
        oldName = oldAView.analyticsview

        ' Create instance.
        p_EnableControls(MAIsEditable())
        If Not MAIsEditable() Then
            Exit Sub
        End If
        Dim dlg As New dlgConfigure(views, CObj(oldAView), Me.tabControl.SelectedIndex, My.Resources.MmAnalyticViewsAddIn.titleConfigure, False)

        dlg.ShowDialog()
        ShowView(tabControl.SelectedIndex, v_MyMap.Map)

        ' Save views back to Map if we need to.
        views.ViewsSave(v_MyMap)
        oldAView = views.ViewRead(tabControl.SelectedIndex)
        If oldAView.analyticsview <> oldName Then
            UpdateTab(tabControl.SelectedIndex, oldAView.analyticsview)
            views.TopicsUpdateViewName(v_MyMap, oldAView.analyticsview)
        End If

        DoGlgViewCommands(oldAView.analyticsglg)

        RebuildTopicList()

    End Sub

    ''' <summary>
    ''' Runs a command string of ';'-separated entries of the form type:resource:values against the
    ''' drawing. 's' sets a string, 'd' sets a number read with Val, and 'g' sets three numbers. For
    ''' example, "d:Marker1/Visibility:0;s:MainHeader/String:Plan" hides a marker and sets the
    ''' heading. Type letters may be upper or lower case; entries of another type only trigger
    ''' Update. An empty string does nothing.
    ''' </summary>
    Private Sub DoGlgViewCommands(ByVal cmdstr As String)

        Dim gcmds(128) As String
        Dim sops(128) As String
        Dim gcmd As String

        If cmdstr = "" Then
            Exit Sub
        End If
        ' Change GLG screen
        ' used for custom view adjustments
        gcmds = Split(cmdstr, ";")
        For Each gcmd In gcmds
            sops = New String(128) {}
            sops = Split(gcmd, ":")
            If sops(0) = "s" Or sops(0) = "S" Then
                Glg.SetSResource(sops(1), sops(2))
            ElseIf sops(0) = "d" Or sops(0) = "D" Then
                Glg.SetDResource(sops(1), Val(sops(2)))
            ElseIf sops(0) = "g" Or sops(0) = "G" Then
                Glg.SetGResource(sops(1), Val(sops(2)), Val(sops(3)), Val(sops(4)))
            End If
            Glg.Update()
        Next

    End Sub

    ''' <summary>
    ''' Opens the template manager, read-only when the map cannot be edited. Templates are then
    ''' reloaded from the user's data file or, if it is missing, from the file under the application
    ''' path. The list is rebuilt only when the dialog returns OK.
    ''' </summary>
    Private Sub btnManageTemplates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManageTemplates.Click

        Dim dlg As frmTemplates
        Dim res As DialogResult
        Dim s As String

        dlg = New frmTemplates(Me, Not MAIsEditable())
        res = dlg.ShowDialog
        s = MAGetLocalDataPath(My.Resources.MmAnalyticViewsAddIn.fileViews)
        If MAFileExists(s) Then
            templates.ViewsLoad(s)
        Else
            s = IO.Path.Combine(My.Resources.MmAnalyticViewsAddIn.fileLocal, My.Resources.MmAnalyticViewsAddIn.fileViews)
            s = MAGetAppPath(s)
            If MAFileExists(s) Then
                templates.ViewsLoad(s)
            End If
        End If

        If res = Windows.Forms.DialogResult.OK Then
            RebuildTopicList()
        End If

    End Sub

    ''' <summary>
    ''' Copies the selected view into templates under a unique name, saves templates to the user's
    ''' data file and reports the result. An empty name from the prompt cancels without saving.
    ''' </summary>
    Private Sub btnSaveAsTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAsTemplate.Click

        Dim analyticstemplate As AView = New AView
        analyticstemplate = Nothing

        Dim number As Integer = 1
        Dim templatename As String
        analyticstemplate = views.ViewRead(tabControl.SelectedIndex)
        Dim proposename As String = analyticstemplate.analyticsview
        Dim filename As String
        ' Proposes a free name by appending a counter. With "Risk" and "Risk 1" present, "Risk"
        ' gives "Risk 1", then "Risk 2", which is proposed.
        While templates.ViewFind(proposename) <> -1
            proposename = analyticstemplate.analyticsview & " " & number.ToString
            number += 1
        End While
        templatename = f_InputBox(My.Resources.MmAnalyticViewsAddIn.TemplateNamePrompt, _
                                  My.Resources.MmAnalyticViewsAddIn.TitleSaveAsTemplate, _
                                  proposename, _
                                  My.Resources.MmAnalyticViewsAddIn.btnSave)
        ' The prompt repeats while the typed name already exists among the templates.
        While templates.ViewFind(templatename) <> -1
            templatename = f_InputBox(My.Resources.MmAnalyticViewsAddIn.NameExists & vbCrLf & vbCrLf & My.Resources.MmAnalyticViewsAddIn.TemplateNamePrompt, _
                                      My.Resources.MmAnalyticViewsAddIn.TitleSaveAsTemplate, _
                                      proposename, _
                                      My.Resources.MmAnalyticViewsAddIn.btnSave)
        End While
        If templatename = "" Then
            Exit Sub
        End If

        analyticstemplate.analyticsview = templatename

        ' Add template to templates collection.
        templates.ViewCreate(analyticstemplate)

        ' Save templates.
        filename = MAGetLocalDataPath(My.Resources.MmAnalyticViewsAddIn.fileViews)
        templates.ViewsSave(filename)

        MsgBox(My.Resources.MmAnalyticViewsAddIn.dlgInfo1 & " " & analyticstemplate.analyticsview & vbCrLf & vbCrLf & My.Resources.MmAnalyticViewsAddIn.dlginfo2, _
               MsgBoxStyle.Information, _
               My.Resources.MmAnalyticViewsAddIn.TitleAnalysisViewCreated)

    End Sub

    ''' <summary>
    ''' Delete needs at least two views besides the add tab, so the last view cannot be deleted;
    ''' Configure needs one view. Both also need an editable map.
    ''' </summary>
    Private Sub tabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabControl.SelectedIndexChanged

        btnDelete.Enabled = tabControl.TabPages.Count > 2 And MAIsEditable()
        btnConfigure.Enabled = tabControl.TabPages.Count > 1 And MAIsEditable()

    End Sub

    ''' <summary>
    ''' Creates a map topic and its record, then finds the list item whose tag equals the returned
    ''' id and starts label editing on it. edittopicid tells UpdateTopic which record the edit
    ''' belongs to.
    ''' </summary>
    Private Sub btnTopicAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTopicAdd.Click

        Dim item As ListViewItem
        Dim newid As Integer

        p_EnableControls(MAIsEditable())
        If MAIsEditable() Then
            newid = CreateTopic()
        End If
        For Each item In lstTopics.Items
            If CInt(item.Tag) = newid Then
                edittopicid = newid
                item.BeginEdit()
                Exit Sub
            End If
        Next
    End Sub

    Private Sub btnTopicDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTopicDelete.Click

        p_EnableControls(MAIsEditable())
        If MAIsEditable() Then
            DeleteTopic()
        End If
    End Sub

    ''' <summary>
    ''' Blocks renaming in the list while the map is read-only.
    ''' </summary>
    Private Sub lstTopics_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lstTopics.BeforeLabelEdit
        If Not MAIsEditable() Then
            e.CancelEdit = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' An empty or unchanged label does nothing, because a Nothing Label compares equal to "".
    ''' Otherwise UpdateTopic renames both the record and the map topic.
    ''' </summary>
    Private Sub lstTopics_AfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lstTopics.AfterLabelEdit

        If e.Label <> "" Then
            If MAIsEditable() Then
                UpdateTopic(e.Label, edittopicid)
            Else
                e.CancelEdit = True
            End If

        End If

    End Sub

    Private Sub lstTopics_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstTopics.MouseDoubleClick

        AddTopicToMatrix()

    End Sub

    ''' <summary>
    ''' Deleting needs only a selection, but adding to the matrix also needs an editable map.
    ''' </summary>
    Private Sub lstTopics_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTopics.SelectedIndexChanged

        btnTopicDelete.Enabled = lstTopics.SelectedItems.Count > 0
        btnAddTopicToMatrix.Enabled = lstTopics.SelectedItems.Count > 0 And MAIsEditable()

    End Sub

    Private Sub btnAddTopicToMatrix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTopicToMatrix.Click

        AddTopicToMatrix()
        btnAddTopicToMatrix.Enabled = lstTopics.SelectedItems.Count > 0 And MAIsEditable()

    End Sub

    ''' <summary>
    ''' Places each selected list item on the matrix by setting its status to "inuse" and computing
    ''' its priority from its stored x,y. Non-negative tags index the view's records directly. A
    ''' negative tag names a selection entry, which is first copied into the view as a new record.
    ''' Out-of-range tags are reported one by one.
    ''' </summary>
    Private Sub AddTopicToMatrix()

        Dim i As Integer
        Dim topicid As Integer
        Dim topic As TopicInfo

        If lstTopics.SelectedItems.Count <= 0 Then
            Exit Sub
        End If
        If Not MAIsEditable() Then
            Exit Sub
        End If

        For i = 0 To lstTopics.SelectedItems.Count - 1
            topicid = CInt(lstTopics.SelectedItems(i).Tag)
            If topicid >= 0 And topicid < views.TopicCountAll() Then
                topic = views.TopicRead(topicid)
                topic.status = "inuse"
                topic.priority = CalcPriority(topic.x, topic.y)
                views.TopicUpdate(topicid, topic)
                views.TopicSaveCoord(v_MyMap, topic)
            ElseIf topicid < 0 And -1 * topicid - 1 < selectedlist.TopicCountAll() Then

                ' Decodes the selection index: tag -1 gives entry 0, and tag -4 gives entry 3.
                topicid = -1 * topicid - 1

                topic = selectedlist.TopicRead(topicid)
                topic.status = "inuse"
                topic.view = views.ViewRead(tabControl.SelectedIndex).analyticsview
                ' The new record's id is the index TopicCreate returns, and the priority and
                ' coordinates are written under that id.
                topic.id = views.TopicCreate(topic)
                topic.priority = CalcPriority(topic.x, topic.y)
                views.TopicUpdate(topic.id, topic)
                views.TopicSaveCoord(v_MyMap, topic)
            Else
                MsgBox(My.Resources.MmAnalyticViewsAddIn.errBounds & " " & topicid.ToString)
            End If
        Next
        ' Passing False keeps RebuildTopicList from merging the map selection again.
        RebuildTopicList(False)

    End Sub

    Private Sub btnRemoveTopicFromMatrix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveTopicFromMatrix.Click

        RemoveTopicFromMatrix()

    End Sub

    ''' <summary>
    ''' Takes the selected object off the matrix: its drawing object is hidden and moved to the
    ''' origin, and its record goes back to "used" so it reappears in the list. The record index
    ''' comes from the object's Tag/String, which AddTopictoGlg set to the record index. selobjname
    ''' is cleared afterwards, so a second Delete does nothing.
    ''' </summary>
    Private Sub RemoveTopicFromMatrix()

        Dim topic As TopicInfo
        Dim topicid As Integer

        If Not MAIsEditable() Then
            Exit Sub
        End If
        If selobjname = "" Then
            Exit Sub
        End If
        Glg.SetDResource(selobjname & "/Visibility", 0)
        Glg.SetDResource(selobjname & "/" & "MoveX", 0)
        Glg.SetDResource(selobjname & "/" & "MoveY", 0)
        Glg.Update()
        topicid = CInt(Val(Glg.GetSResource(selobjname & "/" & "Tag/String")))
        topic = views.TopicRead(topicid)
        topic.status = "used"
        views.TopicUpdate(topicid, topic)
        views.TopicSaveCoord(v_MyMap, topic)
        RebuildTopicList(False)
        selobjname = ""

    End Sub

    ''' <summary>
    ''' Writes each placed topic's priority icon to its map topic as the CustIcon attribute. Map
    ''' topics are found by guid, and records that are not "inuse" or have no matching topic are
    ''' skipped. Priority p picks icon p-1 of the view's icon list. Nothing is written when the
    ''' lookup gives the placeholder image.
    ''' </summary>
    Private Sub btnApplyMarkers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApplyMarkers.Click

        Dim i As Integer
        Dim iconfile As String
        Dim topic As MATopic
        Dim oldview As AView
        Dim sourcedocument As Document = Nothing

        oldview = views.ViewRead(tabControl.SelectedIndex)
        If Not MAIsEditable() Then
            Exit Sub
        End If
        For i = 0 To views.TopicCountAll() - 1
            topic.Topic = v_MyMap.Map.Range(MmRange.mmRangeAllTopics, False).FindByGuid(views.TopicRead(i).topicguid)
            If MAIsTopic(topic) Then
                If views.TopicRead(i).status = "inuse" Then
                    ' This first lookup uses the document of the previous topic handled (Nothing
                    ' for the first) and only decides whether to write; the value written comes
                    ' from a second lookup with this topic's document.
                    iconfile = GetIconFromString(oldview.analyticsicon, views.TopicRead(i).priority - 1, sourcedocument)
                    sourcedocument = topic.Topic.Document
                    If iconfile <> MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgNoimage, False) Then
                        MASetAttr(topic, "CustIcon", GetIconFromString(oldview.analyticsicon, views.TopicRead(i).priority - 1, sourcedocument), "")
                    End If
                    topic.Topic = Nothing
                End If
            End If
        Next
        sourcedocument = Nothing

    End Sub

    ''' <summary>
    ''' Toggles the markers: at visibility 0 they are shown, otherwise hidden.
    ''' </summary>
    Private Sub btnShowMarkerControls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowMarkerControls.Click

        If Not MAIsEditable() Then
            Exit Sub
        End If

        ShowMarkerControls(markervisibility = 0)

    End Sub

    ''' <summary>
    ''' The checkbox toggles the same state as the marker button and is re-synced by
    ''' ShowMarkerControls.
    ''' </summary>
    Private Sub chkShowMarkers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowMarkers.Click

        If Not MAIsEditable() Then
            Exit Sub
        End If

        ShowMarkerControls(markervisibility = 0)

    End Sub

    ''' <summary>
    ''' The four marker buttons open the same configuration dialog as btnConfigure.
    ''' </summary>
    Private Sub btnMarker_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarker1.Click, btnMarker2.Click, btnMarker3.Click, btnMarker4.Click

        If Not MAIsEditable() Then
            Exit Sub
        End If
        DoConfigure()

    End Sub

    Private Sub ShowPriorityArea(ByVal visible As Boolean)

        If visible Then
            Glg.SetDResource("PrioArea/Visibility", 1)
        Else
            Glg.SetDResource("PrioArea/Visibility", 0)
        End If
        Glg.Update()

    End Sub

    ''' <summary>
    ''' Syncs the checkbox and markervisibility, sets the tooltips of all four markers and sets the
    ''' visibility of Marker1 in the drawing; the other markers' visibility is not set here.
    ''' </summary>
    Private Sub ShowMarkerControls(ByVal visible As Boolean)

        If visible Then
            chkShowMarkers.Checked = True
            markervisibility = 1
        Else
            chkShowMarkers.Checked = False
            markervisibility = 0
        End If
        Glg.SetSResource("Marker1/TooltipString", My.Resources.MmAnalyticViewsAddIn.ttipMarkerInfo)
        Glg.SetSResource("Marker2/TooltipString", My.Resources.MmAnalyticViewsAddIn.ttipMarkerInfo)
        Glg.SetSResource("Marker3/TooltipString", My.Resources.MmAnalyticViewsAddIn.ttipMarkerInfo)
        Glg.SetSResource("Marker4/TooltipString", My.Resources.MmAnalyticViewsAddIn.ttipMarkerInfo)
        Glg.SetDResource("Marker1/Visibility", markervisibility)
        Glg.Update()

    End Sub

    Private Sub Glg_HCallback(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Glg.HCallback

        Return

    End Sub

    ''' <summary>
    ''' Runs once. The first Ready marks the drawing as loaded and replays InitAnalytics with the
    ''' view index and selection flag stored while it waited.
    ''' </summary>
    Private Sub Glg_Ready(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Glg.Ready

        If glgready = False Then
            glgready = True
            InitAnalytics(i__ViewToShow, b__UseSelection)
        End If

    End Sub

    ''' <summary>
    ''' Puts the drawing in 2axis mode and hides the object Topic0.
    ''' </summary>
    Private Sub Glg_VCallback(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Glg.VCallback

        SetViewMode("2axis")
        Glg.SetDResource("/Topics/Topic0/Visibility", 0)
        Glg.Update()

    End Sub

    ''' <summary>
    ''' Turns pointer events from the drawing into drags. A grab starts a topic or marker drag,
    ''' motion moves it and an ungrab ends it; which one depends on selobjname, set earlier by
    ''' Glg_SelectEvent. Pointer values come from the sender's ValueX and ValueY and are converted
    ''' to percent first. On a read-only map the events only reach the debug output.
    ''' </summary>
    Private Sub Glg_Input(ByVal sender As System.Object, ByVal e As AxGlgoleLib._DGlgEvents_InputEvent) Handles Glg.Input

        If debugstr = "input" Then
            txtDebug.Text = "FULL:" & e.fullOrigin
            txtDebug.Text = txtDebug.Text & "   ORIGIN:" & e.origin
            txtDebug.Text = txtDebug.Text & "   FORMAT:" & e.format
            txtDebug.Text = txtDebug.Text & "   ACTION:" & e.action
            txtDebug.Text = txtDebug.Text & "   SUB:" & e.subAction
        End If
        If Not MAIsEditable() Then
            Exit Sub
        End If
        If (e.origin = "$Widget" And e.action = "GrabPointer") Then
            If InStr(selobjname, "Topic", CompareMethod.Text) > 0 Then
                StartDrag()
            ElseIf InStr(selobjname, "Marker", CompareMethod.Text) > 0 Then
                StartLineDrag()
            End If
        ElseIf (e.origin = "$Widget" And e.action = "UngrabPointer") Then
            Dim x As Double = coord2percent(CDbl(sender.getDresource("ValueX")))
            Dim y As Double = coord2percent(CDbl(sender.getDresource("ValueY")))
            If InStr(selobjname, "Topic", CompareMethod.Text) > 0 Then
                EndDrag(x, y)
            ElseIf InStr(selobjname, "Marker", CompareMethod.Text) > 0 Then
                EndLineDrag(x, y)
            End If
        ElseIf (e.origin = "$Widget" And e.subAction = "Motion") Then
            Dim x As Double = coord2percent(CDbl(sender.getDresource("ValueX")))
            Dim y As Double = coord2percent(CDbl(sender.getDresource("ValueY")))
            If InStr(selobjname, "Topic", CompareMethod.Text) > 0 Then
                DragMotion(x, y)
            ElseIf InStr(selobjname, "Marker", CompareMethod.Text) > 0 Then
                DragLineMotion(x, y)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A left click arrives as a series of events: SelectionStart, one event per object hit, then
    ''' SelectionEnd. Start clears the old frame and the selection. The first visible topic hit
    ''' becomes selobjname with a frame of width 2, or 3 if it was already selected, and topiccnt
    ''' makes later hits in the same click ignored. End clears the previous frame when no topic was
    ''' hit. Button 3 copies the drawing to the clipboard.
    ''' </summary>
    Private Sub Glg_SelectEvent(ByVal sender As System.Object, ByVal e As AxGlgoleLib._DGlgEvents_SelectEvent) Handles Glg.SelectEvent

        ' Static locals keep the hit list and the topic count across the events of one click.
        Static selname As String = ""
        Static topiccnt As Integer = 0
        Dim bittest As Long

        Select Case e.button
            Case 1 ' Left mouse button ->select
                If e.selected_name = "@@SelectionStart@@" Then
                    topiccnt = 0
                    If Not selobjname = "" Then
                        Glg.SetDResource(selobjname & "/Text/Box/LineWidth", 0)
                        Glg.SetDResource(selobjname & "/TextInput/Visibility", 0)
                    End If
                    lastselobjname = selobjname
                    selobjname = ""
                    selname = e.selected_name

                ElseIf e.selected_name = "@@SelectionEnd@@" Then
                    selname &= vbCr & vbLf & e.selected_name
                    txtDebug.Text = selname
                    If topiccnt = 0 And Not lastselobjname = "" Then
                        Glg.SetDResource(lastselobjname & "/Text/Box/LineWidth", 0)
                        lastselobjname = ""
                    End If

                Else
                    selname &= vbCr & vbLf & e.selected_name
                    If InStr(e.selected_name, "Topics/Topic", CompareMethod.Text) > 0 And markervisibility = 0 Then
                        ' Hidden topic objects, such as blank slots left by GlgHideAll, cannot be
                        ' selected.
                        If Glg.GetDResource("Topics/Topic" & GetTopicNumbers(e.selected_name) & "/Visibility") = 0 Then
                            Exit Sub
                        End If
                        If topiccnt = 0 Then
                            selobjname = "Topics/Topic" & GetTopicNumbers(e.selected_name)
                            Glg.SetDResource(selobjname & "/Text/Box/LineWidth", 2)
                            Glg.SetDResource(selobjname & "/TextInput/Visibility", 0)
                            If lastselobjname = selobjname Then
                                Glg.SetDResource(selobjname & "/Text/Box/LineWidth", 3)
                            End If
                            selobjname = "Topics/Topic" & GetTopicNumbers(e.selected_name)
                        End If
                        topiccnt += 1
                    End If
                    ' Markers can be picked only while marker controls are shown; their digits
                    ' form the name, as in "Marker2".
                    If InStr(e.selected_name, "Marker", CompareMethod.Text) > 0 And markervisibility > 0 Then
                        selobjname = "Marker" & GetTopicNumbers(e.selected_name)
                    End If

                End If
            Case 3
                ' GenerateImage returns a bitmap handle as a Long, which is wrapped in an IntPtr
                ' for FromHbitmap.
                bittest = Glg.GenerateImage(0, Nothing, 0)
                my_img = System.Drawing.Image.FromHbitmap(New System.IntPtr(bittest))

                Clipboard.SetImage(my_img)
        End Select
        Glg.Update()

    End Sub

    ''' <summary>
    ''' Watches raw window messages from the drawing; pressing Delete removes the selected topic
    ''' from the matrix.
    ''' </summary>
    Private Sub glgtrace(ByVal sender As System.Object, ByVal e As AxGlgoleLib._DGlgEvents_TraceEvent) Handles Glg.Trace
        If e.message = 256 Then ' key down
            If e.wParam = 46 Then ' Delete key
                ' remove topic from matrix
                RemoveTopicFromMatrix()
            End If
        ElseIf e.message = 257 Then ' key up
        ElseIf e.message = 514 Then
        End If
    End Sub

    ''' <summary>
    ''' Copies the current drawing to the clipboard as an image, like a right click on the drawing.
    ''' </summary>
    Private Sub btnCopyClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyClipboard.Click

        Dim bittest As Long
        bittest = Glg.GenerateImage(0, Nothing, 0)
        Dim my_img As System.Drawing.Bitmap = System.Drawing.Image.FromHbitmap(New System.IntPtr(bittest))
        Clipboard.SetImage(my_img)
    End Sub

    ''' <summary>
    ''' Adds a view under a unique name, adds its tab in front of the add tab, draws it, saves the
    ''' views to the map and returns its index. With "View" and "View 1" present, "View" is tried,
    ''' then "View 1", and "View 2" is used. The argument is cast to AView.
    ''' </summary>
    Public Function CreateView(ByVal addview As Object) As Integer

        Dim view As AView = CType(addview, AView)
        Dim index As Integer
        Dim counter As Integer = 1
        Dim newname As String

        newname = view.analyticsview
        While views.ViewFind(newname) <> -1
            newname = view.analyticsview & " " & counter.ToString
            counter += 1
        End While
        view.analyticsview = newname
        index = views.ViewCreate(view)

        CreateTab(newname)
        ShowView(index, v_MyMap.Map)

        ' Save views back to Map.
        views.ViewsSave(v_MyMap)
        Return index

    End Function

    ''' <summary>
    ''' Builds a view with ViewInit defaults and the given name, then hands it to the Object
    ''' overload.
    ''' </summary>
    Private Function CreateView(ByVal name As String) As Integer

        Dim view As AView = New AView

        view = Nothing

        ViewInit(view)
        view.analyticsview = name
        Return CreateView(CObj(view))

    End Function

    ''' <summary>
    ''' Draws view index: it sets the mode and the axis headings and labels, and for 2axis views
    ''' shows one arrow per axis by which end is marked good. It then fills the four area labels,
    ''' places the priority markers from the level string and loads up to four marker icons onto the
    ''' buttons, then runs the view's Glg commands. Out-of-range indices are reported and nothing is
    ''' drawn.
    ''' </summary>
    Private Sub ShowView(ByVal index As Integer, ByVal m_Document As Document)

        Dim iconfile As String
        Dim i As Integer
        Dim x1 As Double = 0
        Dim y1 As Double = 75
        Dim x2 As Double = 50
        Dim y2 As Double = 100
        Dim x3 As Double = 100
        Dim y3 As Double = 25
        Dim x4 As Double = 50
        Dim y4 As Double = 0
        Dim sops(128) As String

        If Not glgready Then
            Exit Sub
        End If

        If 0 > index Or index >= views.Count() Then
            MsgBox(My.Resources.MmAnalyticViewsAddIn.errViewIndex & " " & index.ToString)
            Exit Sub
        End If

        Dim oldview As AView
        oldview = views.ViewRead(index)

        SetViewMode(oldview.analyticstype)
        Glg.SetSResource("MainHeader/String", oldview.analyticsview)
        ' Top and bottom headers share the x labels, and left and right share the y labels;
        ' SetViewMode decides which pair is visible. On the x axis group 0 holds the low label, on
        ' the y axis the high one.
        Glg.SetSResource("TopHeader/String", oldview.analyticsxname)

        Glg.SetSResource("TopArea/RectGroup1/Text/String", oldview.analyticsxhigh)
        Glg.SetSResource("TopArea/RectGroup0/Text/String", oldview.analyticsxlow)
        Glg.SetSResource("BottomHeader/String", oldview.analyticsxname)

        Glg.SetSResource("BottomArea/RectGroup1/Text/String", oldview.analyticsxhigh)
        Glg.SetSResource("BottomArea/RectGroup0/Text/String", oldview.analyticsxlow)
        Glg.SetSResource("LeftHeader/String", oldview.analyticsyname)

        Glg.SetSResource("LeftArea/RectGroup0/Text/String", oldview.analyticsyhigh)
        Glg.SetSResource("LeftArea/RectGroup1/Text/String", oldview.analyticsylow)
        Glg.SetSResource("RightHeader/String", oldview.analyticsyname)

        Glg.SetSResource("RightArea/RectGroup0/Text/String", oldview.analyticsyhigh)
        Glg.SetSResource("RightArea/RectGroup1/Text/String", oldview.analyticsylow)
        ' Set visibility for all arrows.
        Glg.SetDResource("/ArrowUp/Visibility", 0)
        Glg.SetDResource("/ArrowDown/Visibility", 0)
        Glg.SetDResource("/ArrowRight/Visibility", 0)
        Glg.SetDResource("/ArrowLeft/Visibility", 0)
        ' Now for 2axis we need to choose between green and red arrows.
        If oldview.analyticstype = "2axis" And oldview.analyticsxhighisgood = True Then
            Glg.SetDResource("/ArrowRight/Visibility", 1)
        ElseIf oldview.analyticstype = "2axis" And Not oldview.analyticsxhighisgood Then
            Glg.SetDResource("/ArrowLeft/Visibility", 1)
        End If

        If oldview.analyticstype = "2axis" And oldview.analyticsyhighisgood = True Then
            Glg.SetDResource("/ArrowUp/Visibility", 1)
        ElseIf oldview.analyticstype = "2axis" And Not oldview.analyticsyhighisgood Then
            Glg.SetDResource("/ArrowDown/Visibility", 1)
        End If

        ' analyticsarea must hold at least four comma-separated labels, one per matrix area.
        sops = Split(oldview.analyticsarea, ",")
        Glg.SetSResource("DrawArea/RectGroup0/Text/String", sops(0))
        Glg.SetSResource("DrawArea/RectGroup1/Text/String", sops(1))
        Glg.SetSResource("DrawArea/RectGroup2/Text/String", sops(2))
        Glg.SetSResource("DrawArea/RectGroup3/Text/String", sops(3))

        ' make sure the marker settings are stored in percentage values
        x1 = 0
        y1 = 75
        x2 = 50
        y2 = 100
        x3 = 100
        y3 = 25
        x4 = 50
        y4 = 0

        ' The level string is used only when it contains a colon, and it must then hold eight
        ' fields. An empty field keeps the default above. Val reads the leading number, so a
        ' non-numeric field yields 0; a ',' written under another culture is read as '.'.
        If (InStr(oldview.analyticslevel, ":") > 0) Then
            sops = Split(oldview.analyticslevel.Replace(",", "."), ":")
            If Not sops(0) = "" Then
                x1 = Val(sops(0))
            End If
            If Not sops(1) = "" Then
                y1 = Val(sops(1))
            End If
            If Not sops(2) = "" Then
                x2 = Val(sops(2))
            End If
            If Not sops(3) = "" Then
                y2 = Val(sops(3))
            End If
            If Not sops(4) = "" Then
                x3 = Val(sops(4))
            End If
            If Not sops(5) = "" Then
                y3 = Val(sops(5))
            End If
            If Not sops(6) = "" Then
                x4 = Val(sops(6))
            End If
            If Not sops(7) = "" Then
                y4 = Val(sops(7))
            End If
        End If
        ' These calls move only the drawn markers. The prio fields that CalcPriority reads keep
        ' their values until EndLineDrag reads the markers back.
        SetPrioCoord(1, x1, y1)
        SetPrioCoord(2, x2, y2)
        SetPrioCoord(3, x3, y3)
        SetPrioCoord(4, x4, y4)
        i = 0
        ' Icon i goes to btnMarker(i+1), i from 0 to 3. A missing icon file leaves the current
        ' image, and a replaced image is disposed to free its file handle and memory.
        Do
            iconfile = GetIconFromString(oldview.analyticsicon, i, m_Document)
            If MAFileExists(iconfile) Then
                Dim markerimage As Image = Image.FromFile(iconfile)
                Dim oldimage As Image = Nothing
                If i = 0 Then
                    oldimage = btnMarker1.BackgroundImage
                    btnMarker1.BackgroundImage = markerimage
                ElseIf i = 1 Then
                    oldimage = btnMarker2.BackgroundImage
                    btnMarker2.BackgroundImage = markerimage
                ElseIf i = 2 Then
                    oldimage = btnMarker3.BackgroundImage
                    btnMarker3.BackgroundImage = markerimage
                ElseIf i = 3 Then
                    oldimage = btnMarker4.BackgroundImage
                    btnMarker4.BackgroundImage = markerimage
                End If
                If Not oldimage Is Nothing Then
                    oldimage.Dispose()
                End If
            End If
            i += 1
        Loop Until i > 3

        ' 2axis views, and segmented views whose markertype is not "quadrants", use three markers
        ' and show the priority area; other views show the fourth marker button.
        If oldview.analyticstype = "2axis" Then
            btnMarker4.Hide()
            ShowPriorityArea(True)
            chkShowMarkers.Show()
        ElseIf oldview.analyticstype = "segmented" And GetSettingFromString(oldview.analyticssettings, "markertype") <> "quadrants" Then
            btnMarker4.Hide()
            ShowPriorityArea(True)
            chkShowMarkers.Show()
        Else
            btnMarker4.Show()
        End If
        DoGlgViewCommands(oldview.analyticsglg)

        Glg.Update()

    End Sub

    ''' <summary>
    ''' Stores the changed view, saves views to the map, then redraws and selects it.
    ''' </summary>
    Private Sub UpdateView(ByVal index As Integer, ByVal v As AView)

        views.ViewUpdate(index, v)
        views.ViewsSave(v_MyMap)
        ShowView(index, v_MyMap.Map)
        ShowTab(index)

    End Sub

    ''' <summary>
    ''' Removes the view, saves, removes its tab and shows the previous view. When view 0 is
    ''' deleted, the tab control's own new selection stands.
    ''' </summary>
    Private Sub DeleteView(ByVal index As Integer)

        views.ViewDelete(index)
        views.ViewsSave(v_MyMap)
        DeleteTab(index)
        If views.Count > 0 And index > 0 Then
            ShowView(index - 1, v_MyMap.Map)
            ShowTab(index - 1)
        End If

    End Sub

    ''' <summary>
    ''' Picks the view to fill: an existing view with this name; otherwise the first view if any
    ''' view tab exists; otherwise a new view copied from the named template or the first template.
    ''' If addselection is set, map-selected topics are then added to selectedlist, and the list is
    ''' rebuilt once the drawing is ready.
    ''' </summary>
    Private Sub NewViewFromTemplate(Optional ByVal name As String = "", Optional ByVal addselection As Boolean = True)

        Dim template As AView = New AView
        Dim topic As Topic
        Dim topicinfo As TopicInfo
        Dim exists As Boolean
        Dim documentobject As DocumentObject
        Dim i As Integer

        template = Nothing
        If views.ViewFind(name) >= 0 Then
            template = views.ViewRead(views.ViewFind(name))
            tabControl.SelectTab(views.ViewFind(name))
        ElseIf tabControl.TabPages.Count > 1 Then

            template = views.ViewRead(0)
            tabControl.SelectTab(views.ViewFind(template.analyticsview))

        Else
            If templates.ViewFind(name) >= 0 Then
                template = templates.ViewRead(templates.ViewFind(name))
            Else
                template = templates.ViewRead(0)
            End If

            views.ViewCreate(template)
            views.ViewsSave(v_MyMap)
            tabControl.TabPages.Insert(tabControl.TabPages.Count - 1, template.analyticsview)
            tabControl.SelectTab(tabControl.TabPages.Count - 2)
            If Not views.IsEmpty() Then
                ShowView(tabControl.TabPages.Count - 2, v_MyMap.Map)
            End If
        End If

        ' Add a new view with all selected topics.
        ' if a view of the template alreay exist the topics should be added to the existing view.
        If addselection Then
            ' Only topic objects in the selection count. A guid match prevents duplicates, and new
            ' entries start as "notused" at 0.5,0.5.
            For Each documentobject In v_MyMap.Map.Selection
                If documentobject.Type = MmDocumentObjectType.mmDocumentObjectTypeTopic Then
                    topic = documentobject
                    exists = False
                    For i = 0 To selectedlist.TopicCountAll - 1
                        If selectedlist.TopicRead(i).topicguid = topic.Guid Then
                            exists = True
                            Exit For
                        End If
                    Next
                    If exists = False Then
                        topicinfo = Nothing
                        topicinfo.text = f_GetTopicText(topic)
                        topicinfo.topicguid = topic.Guid
                        topicinfo.status = "notused"
                        topicinfo.view = ""
                        topicinfo.x = 0.5
                        topicinfo.y = 0.5
                        selectedlist.TopicCreate(topicinfo)
                    End If
                End If
            Next
            topic = Nothing
        End If
        If glgready Then
            RebuildTopicList()
        End If

    End Sub

    ''' <summary>
    ''' Reloads views and their topic records from the map and rebuilds every view tab. When
    ''' startnew is set or the map has no views, it first creates a view from the default template.
    ''' The tab to show is i__ViewToShow if in range, else the tab selected before the reload.
    ''' </summary>
    Private Sub LoadViewsFromMap(Optional ByVal startnew As Boolean = False)

        Dim s As String
        Dim counter As Integer = 1
        Dim i As Integer
        Dim showtabindex As Integer = tabControl.SelectedIndex

        ' Load views from Map.
        views.ViewsLoad(v_MyMap)
        views.ViewsLoadTopics(v_MyMap)
        ' The new view's name is made unique like in CreateView, and the view is saved to the map
        ' at once.
        If startnew Or views.Count() = 0 Then
            Dim view As AView
            Dim templateindex As Integer

            templateindex = FindLastTemplate()
            view = templates.ViewRead(templateindex)
            s = view.analyticsview
            While views.ViewFind(s) <> -1
                s = view.analyticsview & " " & counter.ToString
                counter += 1
            End While
            view.analyticsview = s
            views.ViewCreate(view)
            ' Save a new view.
            views.ViewsSave(v_MyMap)
        End If

        ' display views in Tabs.
        DeleteTabs()
        For i = 0 To views.Count() - 1
            CreateTab(views.ViewRead(i).analyticsview)
        Next
        ' A new view is the last one, so it becomes the view to show and, when the selection is
        ' used, the view that takes the selection.
        If startnew Then
            i__ViewToShow = views.Count() - 1
            If b__UseSelection Then
                i__SelectionView = i__ViewToShow
            End If
        End If
        If i__ViewToShow >= 0 And i__ViewToShow <= views.Count() - 1 Then
            ShowTab(i__ViewToShow)
        ElseIf showtabindex <= views.Count() - 1 Then
            ShowTab(showtabindex)
        End If

    End Sub

    ''' <summary>
    ''' Returns the index of the first template whose settings contain "default=true", or 0 when
    ''' none does.
    ''' </summary>
    Public Function FindLastTemplate() As Integer

        Dim i As Integer
        Dim view As AView

        For i = 0 To templates.Count() - 1
            view = templates.ViewRead(i)
            If InStr(view.analyticssettings, "default=true") > 0 Then
                Return i
            End If
        Next
        Return 0

    End Function

    Public Function GetViewsCount() As Integer

        Return views.Count()

    End Function

    ''' <summary>
    ''' New tabs go in front of the trailing add tab, which stays last, and the new tab is then
    ''' selected. With tabs [A, +], inserting B gives [A, B, +] and selects index 1.
    ''' </summary>
    Private Sub CreateTab(ByVal name As String)

        tabControl.TabPages.Insert(tabControl.TabPages.Count - 1, name)
        ShowTab(tabControl.TabPages.Count - 2)

    End Sub

    Private Sub ShowTab(ByVal index As Integer)

        tabControl.SelectTab(index)

    End Sub

    Private Sub UpdateTab(ByVal index As Integer, ByVal text As String)

        tabControl.TabPages.Item(index).Text = text

    End Sub

    Private Sub DeleteTab(ByVal index As Integer)

        tabControl.TabPages.RemoveAt(index)

    End Sub

    ''' <summary>
    ''' The loop bound is fixed at the start: with n tabs, tab 0 is removed n-1 times, leaving only
    ''' the add tab.
    ''' </summary>
    Private Sub DeleteTabs()

        Dim i As Integer

        For i = 0 To tabControl.TabPages.Count - 2
            DeleteTab(0)
        Next

    End Sub

    ''' <summary>
    ''' Appends one tab per view without clearing existing tabs, then selects the first.
    ''' </summary>
    Private Sub ShowTabs()

        Dim i As Integer

        For i = 0 To views.Count() - 1
            tabControl.TabPages.Insert(tabControl.TabPages.Count - 1, views.ViewRead(i).analyticsview)
        Next
        tabControl.SelectTab(0)

    End Sub

    ''' <summary>
    ''' Creates a topic named from the resource text under a unique analytics topic beneath the
    ''' central topic. It records the topic in the selected view with status "used" so it appears in
    ''' the list, saves its attributes and rebuilds the list. It returns the record count taken
    ''' before TopicCreate, which btnTopicAdd_Click matches against item tags.
    ''' </summary>
    Private Function CreateTopic() As Integer

        Dim topic As TopicInfo = New TopicInfo
        ' Add a topic to the current view/tab as child to the analytics topic.
        Dim returncreate As Integer

        topic = Nothing
        Dim central As MATopic
        central.Topic = v_MyMap.Map.VisibleCentralTopic
        Dim analytic As MATopic = MAAddUniqueTopic(central, My.Resources.MmAnalyticViewsAddIn.newanalyticstopic, "")
        Dim newtopic As MATopic = MAAddSubTopic(analytic, My.Resources.MmAnalyticViewsAddIn.newtopicname, "")

        ' Add topic datastructure (to save guid and x,y data on map).
        TopicInit(topic)
        topic.view = views.ViewRead(tabControl.SelectedIndex).analyticsview
        topic.topicguid = MAGetTopicUid(newtopic)
        topic.status = "used"
        topic.text = f_GetTopicText(newtopic.Topic)
        topic.id = views.TopicCountAll
        returncreate = views.TopicCreate(topic)
        views.TopicSaveCoord(v_MyMap, returncreate)
        ' add topic to list

        RebuildTopicList()

        ' Reset the COM object.
        newtopic.Topic = Nothing
        analytic.Topic = Nothing
        central.Topic = Nothing
        Return topic.id

    End Function

    ''' <summary>
    ''' Renames a record and its map topic. The record comes from the first selected item, else from
    ''' edittopicid (which is then reset), else record 0. A negative id changes the selectedlist
    ''' entry instead of a view record. The map topic is found by the record's guid.
    ''' </summary>
    Private Sub UpdateTopic(ByVal newname As String, ByVal topicid As Integer)

        Dim topic As TopicInfo
        Dim changedid As Integer
        Dim maptopic As MATopic

        If lstTopics.SelectedItems.Count() > 0 Then
            changedid = CInt(lstTopics.SelectedItems(0).Tag)
        ElseIf Not edittopicid < 0 Then
            changedid = edittopicid
            edittopicid = -1
        Else
            changedid = 0
        End If

        If changedid >= 0 And changedid < views.TopicCountAll() Then
            topic = views.TopicRead(changedid)
            topic.text = newname
            views.TopicUpdate(changedid, topic)
            views.TopicSaveCoord(v_MyMap, changedid)
        ElseIf changedid < 0 And -1 * changedid - 1 < selectedlist.TopicCountAll() Then
            changedid = -1 * changedid - 1
            topic = selectedlist.TopicRead(changedid)
            topic.text = newname
            selectedlist.TopicUpdate(changedid, topic)
        Else
            MsgBox(My.Resources.MmAnalyticViewsAddIn.errBounds & ":" & changedid.ToString)
            Exit Sub
        End If
        maptopic.Topic = v_MyMap.Map.Range(MmRange.mmRangeAllTopics, False).FindByGuid(topic.topicguid)
        If MAIsTopic(maptopic) Then
            maptopic.Topic.Text = newname
            maptopic.Topic = Nothing
        End If
        RebuildTopicList()

    End Sub

    ''' <summary>
    ''' Removes the selected items. A view record is marked "notused", saved to the map and then
    ''' deleted from the view; a selection entry is only deleted from selectedlist. Each deletion
    ''' shifts the later indices down, so delcount and selcount are subtracted. For example,
    ''' selected tags 2 and 5 delete record 2, then record 4.
    ''' </summary>
    Private Sub DeleteTopic()

        Dim delcount As Integer = 0
        Dim selcount As Integer = 0
        Dim topic As TopicInfo
        Dim topicid As Integer
        Dim i As Integer

        For i = 0 To lstTopics.SelectedItems.Count - 1
            topicid = CInt(lstTopics.SelectedItems(i).Tag)
            If topicid >= 0 And topicid - delcount < views.TopicCountAll() Then
                topicid = topicid - delcount
                topic = views.TopicRead(topicid)
                topic.status = "notused"
                views.TopicUpdate(topicid, topic)
                views.TopicSaveCoord(v_MyMap, topicid)
                views.TopicDelete(topicid)
                delcount += 1
            ElseIf topicid < 0 And -1 * topicid - 1 - selcount < selectedlist.TopicCountAll() Then
                topicid = -1 * topicid - 1
                topicid = topicid - selcount
                selectedlist.TopicDelete(topicid)
                selcount += 1
            Else
                MsgBox(My.Resources.MmAnalyticViewsAddIn.errBounds & " " & i.ToString & ":" & topicid.ToString)
            End If
        Next
        RebuildTopicList()

    End Sub

    ''' <summary>
    ''' Replaces selectedlist with the topics in the map's current selection, each with TopicInit
    ''' defaults, its text and its guid.
    ''' </summary>
    Private Sub LoadSelectionFromMap()

        Dim documentobject As DocumentObject = Nothing
        Dim topic As Topic = Nothing

        selectedlist.TopicDeleteAll()
        Dim topicinfo As TopicInfo

        ' load selected topics from map
        For Each documentobject In v_MyMap.Map.Selection
            If documentobject.Type = MmDocumentObjectType.mmDocumentObjectTypeTopic Then
                topic = documentobject
                topicinfo = Nothing
                TopicInit(topicinfo)
                topicinfo.text = f_GetTopicText(topic)
                topicinfo.topicguid = topic.Guid
                selectedlist.TopicCreate(topicinfo)
            End If
        Next
        ' Reset COM object.
        documentobject = Nothing
        topic = Nothing

    End Sub

    ''' <summary>
    ''' Removes from the map's selection any topic whose guid matches selection entry selindex.
    ''' </summary>
    Private Sub RemoveMapSelection(ByVal selindex As Integer)
        Dim documentobject As DocumentObject
        Dim topic As Topic = Nothing
        For Each documentobject In v_MyMap.Map.Selection
            If documentobject.Type = MmDocumentObjectType.mmDocumentObjectTypeTopic Then
                topic = documentobject
                If (selectedlist.TopicRead(selindex).topicguid = topic.Guid) Then
                    v_MyMap.Map.Selection.Remove(documentobject)
                End If
            End If
        Next
        topic = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds the side list and the drawn topics from the records. Records with status "used"
    ''' become list items tagged with their index, "inuse" ones are drawn in the drawing slot with
    ''' the same index and get their priority recomputed, "notused" ones are skipped, and any other
    ''' status is reported. Apply markers is enabled when a topic is placed and the map is editable.
    ''' </summary>
    Public Sub RebuildTopicList(Optional ByVal b_UseSelection As Boolean = False, Optional ByVal i_SelectionView As Integer = -1)

        Dim selectedtopic As TopicInfo
        Dim topic As TopicInfo
        Dim item As ListViewItem
        Dim exists As Boolean
        Dim i As Integer
        Dim j As Integer

        lstTopics.Clear()
        ' Slots are reset for both collections together, so the drawing has at least as many topic
        ' objects as records.
        GlgHideAll(views.TopicCountAll() + selectedlist.TopicCountAll())

        ' The selection is merged only into the view it was meant for, when i_SelectionView equals
        ' i__ViewToShow. Selected topics already "used" or "inuse" in the view, matched by guid,
        ' are not added again.
        If b_UseSelection And i_SelectionView = i__ViewToShow Then

            For i = 0 To selectedlist.TopicCountAll - 1
                exists = False
                For j = 0 To views.TopicCountAll - 1
                    If selectedlist.TopicRead(i).topicguid = views.TopicRead(j).topicguid Then
                        If views.TopicRead(j).status = "used" Or views.TopicRead(j).status = "inuse" Then
                            exists = True
                            Exit For
                        End If
                    End If
                Next
                If exists = False Then
                    selectedtopic = selectedlist.TopicRead(i)
                    selectedtopic.status = "used"
                    selectedtopic.view = views.ViewRead(tabControl.SelectedIndex).analyticsview
                    selectedtopic.id = views.TopicCreate(selectedtopic)
                    selectedtopic.priority = CalcPriority(selectedtopic.x, selectedtopic.y)
                    views.TopicUpdate(selectedtopic.id, selectedtopic)
                    views.TopicSaveCoord(v_MyMap, selectedtopic)
                End If
            Next
        End If
        For i = 0 To views.TopicCountAll - 1
            If views.TopicRead(i).status = "used" Then
                item = lstTopics.Items.Add(views.TopicRead(i).text)
                item.Tag = i
            ElseIf views.TopicRead(i).status = "inuse" Then
                topic = views.TopicRead(i)
                AddTopictoGlg(i, topic, False)
                topic.priority = CalcPriority(topic.x, topic.y)
                views.TopicUpdate(i, topic)
            ElseIf views.TopicRead(i).status = "notused" Then
            Else
                MsgBox(My.Resources.MmAnalyticViewsAddIn.errTopicStatus, MsgBoxStyle.Exclamation)
            End If
        Next

        Glg.Update()
        btnApplyMarkers.Enabled = views.TopicCountInUse > 0 And MAIsEditable()

    End Sub

    ''' <summary>
    ''' Writes a record's coordinates as "x,y", its status and, if set, its Glg command into the map
    ''' topic's attributes for this view. space2underline turns the view name into part of the
    ''' namespace. A record whose guid matches no map topic is skipped.
    ''' </summary>
    Private Sub MASavePositionInMap(ByVal t As TopicInfo)

        Dim topic As MATopic

        topic.Topic = v_MyMap.Map.Range(MmRange.mmRangeAllTopics, False).FindByGuid(t.topicguid)
        If Not IsNothing(topic.Topic) Then
            Dim customattributes As CustomAttributes
            customattributes = topic.Topic("http://www.realize.se/schemas/topicdata/" & space2underline(t.view))
            customattributes.SetAttributeValue("analyticscoord", t.x.ToString & "," & t.y.ToString)
            customattributes.SetAttributeValue("analyticsstatus", t.status)
            If Not t.glg = "" Then
                customattributes.SetAttributeValue("analyticsglg", t.glg)
            End If
            customattributes = Nothing
            topic.Topic = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Reads back what MASavePositionInMap wrote. A missing topic, missing namespace or empty
    ''' coordinate string gives status "notused". Otherwise x and y are read with Val, and the
    ''' status stored on the topic is taken.
    ''' </summary>
    Private Function MALoadPositionFromMap(ByVal t As TopicInfo) As TopicInfo

        Dim sops(5) As String
        Dim attr As CustomAttributes
        Dim topic As MATopic
        Dim valstr As String
        Dim valstrx As String
        Dim valstry As String

        topic.Topic = v_MyMap.Map.Range(MmRange.mmRangeAllTopics, False).FindByGuid(t.topicguid)
        If Not MAIsTopic(topic) Then
            t.status = "notused"
            topic.Topic = Nothing
            Return t
        End If
        If Not topic.Topic.HasAttributesNamespace("http://www.realize.se/schemas/topicdata/" & space2underline(t.view)) Then
            t.status = "notused"
            topic.Topic = Nothing
            Return t
        End If
        attr = topic.Topic("http://www.realize.se/schemas/topicdata/" & space2underline(t.view))
        valstr = attr.GetAttributeValue("analyticscoord")
        If valstr = "" Then
            t.status = "notused"
            topic.Topic = Nothing
            Return t
        End If

        ' For example, "40.5,60" gives x 40.5 and y 60.
        sops = Split(valstr, ",")
        valstrx = sops(0) ' x coordinate
        valstry = sops(1) ' y coordinate
        If valstrx = "" Or valstry = "" Then
            t.status = "notused"
        End If
        If Not valstrx = "" Then
            t.x = Val(valstrx)
        End If
        If Not valstry = "" Then
            t.y = Val(valstry)
        End If
        t.status = attr.GetAttributeValue("analyticsstatus")

        ' Reset COM object.
        topic.Topic = Nothing
        attr = Nothing

        Return t

    End Function

    ''' <summary>
    ''' Marks the offset invalid so the first motion event measures it, and hides the active-element
    ''' marker during the drag.
    ''' </summary>
    Private Sub StartDrag()

        Me.b_DragOffsetValid = False ' initiate offset is not valid so that we can calculate it in the "Motion" event.

        Glg.SetDResource(("ActiveElement/Visibility"), 0)
        Glg.Update()

    End Sub

    ''' <summary>
    ''' Moves the selected topic with the pointer and updates its priority label, colour and icon as
    ''' it moves. On the first motion the offset between the pointer and the object's position is
    ''' saved. For example, grabbing at x=42 on an object at 40 gives offset 2, so a pointer at 50
    ''' puts the object at 48.
    ''' </summary>
    Private Sub DragMotion(ByVal x As Double, ByVal y As Double)

        Dim xstr As String = Format(x, "##0.00")
        Dim ystr As String = Format(y, "##0.00")

        ' if we have not yet calculated the position of "x" in relation to the "drag point" then we need to set the offset so that we maintain the same relative position between selection and drag-point
        If Not Me.b_DragOffsetValid Then
            Me.i_DragOffsetX = x - coord2percent(CDbl(Glg.GetDResource(selobjname & "/" & "MoveX"))) ' save the offset value for X!
            Me.i_DragOffsetY = y - coord2percent(CDbl(Glg.GetDResource(selobjname & "/" & "MoveY"))) ' save the offset value for Y!
            Me.b_DragOffsetValid = True ' now it is valid!
        End If
        If Me.b_DragOffsetValid Then
            x = x - Me.i_DragOffsetX
            y = y - Me.i_DragOffsetY
        End If
        If debugstr = "coord" Then
            txtDebug.Text = "x,y=(" & Strings.Left(x.ToString, 4) & ", " & Strings.Left(y.ToString, 4) & ")"
        End If
        Glg.SetDResource(selobjname & "/" & "MoveX", percent2coord(x))
        Glg.SetDResource(selobjname & "/" & "MoveY", percent2coord(y))
        Glg.SetSResource(selobjname & "/" & "Priority/String", CalcPriority(x, y).ToString)
        Glg.SetGResource(selobjname & "/" & "Priority/Box/FillColor", CalcPrioColor("R", x, y), CalcPrioColor("G", x, y), CalcPrioColor("B", x, y))
        Glg.SetSResource(selobjname & "/" & "Icon/ImageFile", GetPrioIcon(CalcPriority(x, y)))
        Glg.Update()

    End Sub

    ''' <summary>
    ''' Finishes a topic drag: it applies the last offset, resets it, and stores the new x, y and
    ''' priority in the record named by the object's Tag/String, saving them to the map.
    ''' </summary>
    Private Sub EndDrag(ByVal x As Double, ByVal y As Double)

        Dim xstr As String
        Dim ystr As String
        Dim topic As TopicInfo
        Dim topicid As Integer

        ' Used if part of the topic were not clicked.
        If Me.b_DragOffsetValid Then
            x = x - Me.i_DragOffsetX
            y = y - Me.i_DragOffsetY
            Me.b_DragOffsetValid = False
        End If

        xstr = Format(x, "##0.00")
        ystr = Format(y, "##0.00")

        If debugstr = "coord" Then
            txtDebug.Text = "x,y=(" & Strings.Left(x.ToString, 4) & ", " & Strings.Left(y.ToString, 4) & ")"
        End If

        topicid = CInt(Glg.GetSResource(selobjname & "/" & "Tag/String"))
        topic = views.TopicRead(topicid)
        topic.x = x
        topic.y = y
        topic.priority = CalcPriority(x, y)
        views.TopicUpdate(topicid, topic)
        views.TopicSaveCoord(v_MyMap, topicid)

        Glg.Update()

    End Sub

    Private Sub StartLineDrag()

        Return

    End Sub

    ''' <summary>
    ''' Moves a marker but keeps it on its edge of the matrix: Marker1 stays on x=0, Marker2 on
    ''' y=100, Marker3 on x=100 and Marker4 on y=0, so each slides along one side. The marker number
    ''' comes from the digits in selobjname.
    ''' </summary>
    Private Sub DragLineMotion(ByVal x As Double, ByVal y As Double)

        Dim xstr As String = Format(x, "##0.00")
        Dim ystr As String = Format(y, "##0.00")

        If GetTopicNumbers(selobjname) = "2" Then
            y = 100
        ElseIf GetTopicNumbers(selobjname) = "3" Then
            x = 100
        ElseIf GetTopicNumbers(selobjname) = "1" Then
            x = 0
        ElseIf GetTopicNumbers(selobjname) = "4" Then
            y = 0
        End If
        SetPrioCoord(CInt(GetTopicNumbers(selobjname)), x, y)
        If debugstr = "coord" Then
            txtDebug.Text = "x,y=(" & Strings.Left(x.ToString, 4) & ", " & Strings.Left(y.ToString, 4) & ")"
        End If

        Glg.Update()

    End Sub

    ''' <summary>
    ''' On release, reads all four marker positions back into the prio fields and stores them in the
    ''' view's level string as x1:y1:x2:y2:x3:y3:x4:y4 with two decimals. The defaults give
    ''' "0.00:75.00:50.00:100.00:100.00:25.00:50.00:0.00", and ShowView reads this back. Views are
    ''' saved to the current map and the list is rebuilt so priorities are recalculated.
    ''' </summary>
    Private Sub EndLineDrag(ByVal x As Double, ByVal y As Double)

        Dim xstr As String = Format(x, "##0.00")
        Dim ystr As String = Format(y, "##0.00")

        prio1x = coord2percent(Glg.GetDResource("/Marker1/MoveX"))
        prio1y = coord2percent(Glg.GetDResource("/Marker1/MoveY"))
        prio2x = coord2percent(Glg.GetDResource("/Marker2/MoveX"))
        prio2y = coord2percent(Glg.GetDResource("/Marker2/MoveY"))
        prio3x = coord2percent(Glg.GetDResource("/Marker3/MoveX"))
        prio3y = coord2percent(Glg.GetDResource("/Marker3/MoveY"))
        prio4x = coord2percent(Glg.GetDResource("/Marker4/MoveX"))
        prio4y = coord2percent(Glg.GetDResource("/Marker4/MoveY"))
        Dim view As AView
        Dim levelstr(14) As String

        If debugstr = "coord" Then
            txtDebug.Text = "x,y=(" & Strings.Left(x.ToString, 4) & ", " & Strings.Left(y.ToString, 4) & ")"
        End If
        view = views.ViewRead(tabControl.SelectedIndex)
        levelstr(0) = Format(prio1x, "##0.00")
        levelstr(1) = ":"
        levelstr(2) = Format(prio1y, "##0.00")
        levelstr(3) = ":"
        levelstr(4) = Format(prio2x, "##0.00")
        levelstr(5) = ":"
        levelstr(6) = Format(prio2y, "##0.00")
        levelstr(7) = ":"
        levelstr(8) = Format(prio3x, "##0.00")
        levelstr(9) = ":"
        levelstr(10) = Format(prio3y, "##0.00")
        levelstr(11) = ":"
        levelstr(12) = Format(prio4x, "##0.00")
        levelstr(13) = ":"
        levelstr(14) = Format(prio4y, "##0.00")
        view.analyticslevel = levelstr(0) & levelstr(1) & levelstr(2) & levelstr(3) & levelstr(4) & levelstr(5) & levelstr(6) & levelstr(7) & _
                              levelstr(8) & levelstr(9) & levelstr(10) & levelstr(11) & levelstr(12) & levelstr(13) & levelstr(14)
        views.ViewUpdate(tabControl.SelectedIndex, view)
        views.ViewsSave(MAGetCurrentMap())
        RebuildTopicList()

    End Sub

    ''' <summary>
    ''' Maps a position in percent to a priority for the selected view. 2axis views and segmented
    ''' views with markertype "bands" use two lines: above the line through markers 2 and 3 is 1,
    ''' above the line through markers 1 and 4 is 2, and anything else is 3. Quadrant and other
    ''' segmented views split at 50/50. Any other type returns the Integer default 0.
    ''' </summary>
    Private Function CalcPriority(ByVal x As Double, ByVal y As Double) As Integer

        Dim view As AView
        Dim m As Double
        Dim k As Double
        Dim l As Double

        view = views.ViewRead(tabControl.SelectedIndex)
        ' m = k x + l  <-- line equation

        If view.analyticstype = "2axis" Or (view.analyticstype = "segmented" And GetSettingFromString(view.analyticssettings, "markertype") = "bands") Then
            ' A vertical line would divide by zero, so x is nudged by 0.01; the nudge stays in
            ' prio2x.
            If prio2x - prio3x = 0 Then
                prio2x = prio2x + 0.01
            End If
            ' With the defaults, the line through (50,100) and (100,25) has slope -1.5 and
            ' intercept 175. At x=60 the line is at 85, so y=90 gives priority 1.
            m = (prio2y - prio3y) / (prio2x - prio3x)
            k = prio2y - m * prio2x
            l = m * x + k
            If y > l Then
                Return 1
            End If
            If prio1x - prio4x = 0 Then
                prio1x = prio1x + 0.01
            End If
            ' With the defaults, the line through (0,75) and (50,0) has slope -1.5 and intercept
            ' 75. At x=60 the line is at -15, so y=10 gives priority 2.
            m = (prio1y - prio4y) / (prio1x - prio4x)
            k = prio1y - m * prio1x
            l = m * x + k
            If y > l Then
                Return 2
            End If
            Return 3
        ElseIf view.analyticstype = "quadrant" Or view.analyticstype = "segmented" Then
            ' Quadrants: top right is 2, top left 1, bottom right 4, bottom left 3. For example,
            ' x=70, y=30 gives 4.
            If x > 50 And y > 50 Then
                Return 2
            ElseIf y > 50 Then
                Return 1
            ElseIf x > 50 Then
                Return 4
            Else
                Return 3
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns one colour channel from 0 to 1 for the priority at x,y: 0 is grey (0.7 each), 1 red,
    ''' 2 green, 3 blue and 4 yellow. An unknown channel name gives 0. CalcPriority is run again for
    ''' each test.
    ''' </summary>
    Private Function CalcPrioColor(ByVal rgb As String, ByVal x As Double, ByVal y As Double) As Double

        If CalcPriority(x, y) = 0 Then
            If rgb = "R" Then
                Return 0.7
            ElseIf rgb = "G" Then
                Return 0.7
            ElseIf rgb = "B" Then
                Return 0.7
            Else
                Return 0
            End If
        ElseIf CalcPriority(x, y) = 1 Then
            If rgb = "R" Then
                Return 1
            ElseIf rgb = "G" Then
                Return 0
            ElseIf rgb = "B" Then
                Return 0
            Else
                Return 0
            End If
        ElseIf CalcPriority(x, y) = 2 Then
            If rgb = "R" Then
                Return 0
            ElseIf rgb = "G" Then
                Return 1
            ElseIf rgb = "B" Then
                Return 0
            Else
                Return 0
            End If
        ElseIf CalcPriority(x, y) = 3 Then
            If rgb = "R" Then
                Return 0
            ElseIf rgb = "G" Then
                Return 0
            ElseIf rgb = "B" Then
                Return 1
            Else
                Return 0
            End If
        ElseIf CalcPriority(x, y) = 4 Then
            If rgb = "R" Then
                Return 1
            ElseIf rgb = "G" Then
                Return 1
            ElseIf rgb = "B" Then
                Return 0
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Priority p picks icon p-1 from the selected view's icon list, which MAGetLocalIconPath turns
    ''' into a local path.
    ''' </summary>
    Private Function GetPrioIcon(ByVal prio As Integer) As String

        Dim iconfile As String

        iconfile = MAGetLocalIconPath(GetIconFromString(views.ViewRead(tabControl.SelectedIndex).analyticsicon, prio - 1, v_MyMap.Map))
        Return iconfile

    End Function

    ''' <summary>
    ''' Places marker coord at x,y in the drawing. The matching corner of the priority area is
    ''' clamped to the range 1 to 99, so a marker at x=0 puts its area point at 1. The fixed points
    ''' pi1 and pi2 sit at (1,99) and (99,1).
    ''' </summary>
    Private Sub SetPrioCoord(ByVal coord As Integer, ByVal x As Double, ByVal y As Double)

        Glg.SetDResource("/Marker" & coord.ToString & "/" & "MoveX", percent2coord(x))
        Glg.SetDResource("/Marker" & coord.ToString & "/" & "MoveY", percent2coord(y))
        If x > 99 Then
            x = 99
        End If
        If y > 99 Then
            y = 99
        End If
        If x < 1 Then
            x = 1
        End If
        If y < 1 Then
            y = 1
        End If
        Glg.SetDResource("/PrioArea/p" & coord.ToString & "/" & "MoveX", percent2coord(x))
        Glg.SetDResource("/PrioArea/p" & coord.ToString & "/" & "MoveY", percent2coord(y))
        Glg.SetDResource("/PrioArea/pi1/MoveX", percent2coord(1))
        Glg.SetDResource("/PrioArea/pi1/MoveY", percent2coord(99))
        Glg.SetDResource("/PrioArea/pi2/MoveX", percent2coord(99))
        Glg.SetDResource("/PrioArea/pi2/MoveY", percent2coord(1))

    End Sub

    Private Sub MASaveViewInMap(ByVal v As AView)

    End Sub

    Private Function MALoadViewFromMap(ByVal name As String) As AView

        Dim v As AView
        v = Nothing

        Return v

    End Function

    ''' <summary>
    ''' Keeps every digit of the string in order: "Topics/Topic12/Text" gives "12" and "Marker3"
    ''' gives "3". Digits elsewhere in the name are joined in too.
    ''' </summary>
    Private Function GetTopicNumbers(ByVal resstr As String) As String

        Dim i As Integer = 0
        Dim numbers As String = "0123456789"
        Dim ress As String = ""

        For i = 1 To Len(resstr)
            If InStr(numbers, Mid(resstr, i, 1)) Then
                ress = ress & Mid(resstr, i, 1)
            End If
        Next

        Return ress

    End Function

    ''' <summary>
    ''' Hides every mode-dependent part of the drawing, then shows the parts for the given mode.
    ''' 2axis shows the bottom and left labels, places the markers from the prio fields and keeps
    ''' the current marker visibility. Segmented shows the same labels with other anchoring and
    ''' turns markers off. Quadrant shows the four area labels and turns markers off. An unknown
    ''' mode is reported.
    ''' </summary>
    Private Sub SetViewMode(ByVal mode As String)

        Glg.SetDResource("/Marker1/Visibility", 0)
        Glg.SetDResource("/PrioArea/Visibility", 0)
        Glg.SetDResource("/TopHeader/Visibility", 0)
        Glg.SetDResource("/BottomHeader/Visibility", 0)
        Glg.SetDResource("/RightHeader/Visibility", 0)
        Glg.SetDResource("/LeftHeader/Visibility", 0)
        Glg.SetDResource("/TopArea/Visibility", 0)
        Glg.SetDResource("/BottomArea/Visibility", 0)
        Glg.SetDResource("/LeftArea/Visibility", 0)
        Glg.SetDResource("/RightArea/Visibility", 0)
        Glg.SetDResource("/DrawArea/RectGroup0/Text/Visibility", 0)
        Glg.SetDResource("/DrawArea/RectGroup1/Text/Visibility", 0)
        Glg.SetDResource("/DrawArea/RectGroup2/Text/Visibility", 0)
        Glg.SetDResource("/DrawArea/RectGroup3/Text/Visibility", 0)
        Glg.SetDResource("/ArrowUp/Visibility", 0)
        Glg.SetDResource("/ArrowDown/Visibility", 0)
        Glg.SetDResource("/ArrowRight/Visibility", 0)
        Glg.SetDResource("/ArrowLeft/Visibility", 0)
        Glg.SetDResource("/ActiveElement/Visibility", 0)
        LblShowMarkerControls.Hide()
        btnShowMarkerControls.Hide()
        chkShowMarkers.Hide()

        If mode = "2axis" Then
            Glg.SetDResource("/BottomHeader/Visibility", 1)
            Glg.SetDResource("/LeftHeader/Visibility", 1)
            Glg.SetDResource("/BottomArea/Visibility", 1)
            Glg.SetDResource("/LeftArea/Visibility", 1)
            Glg.SetDResource("/TopArea/RectGroup0/Text/Anchoring", 33)
            Glg.SetDResource("/TopArea/RectGroup1/Text/Anchoring", 34)
            Glg.SetDResource("/BottomArea/RectGroup0/Text/Anchoring", 33)
            Glg.SetDResource("/BottomArea/RectGroup1/Text/Anchoring", 34)
            Glg.SetDResource("/LeftArea/RectGroup0/Text/Anchoring", 18)
            Glg.SetDResource("/LeftArea/RectGroup1/Text/Anchoring", 34)
            Glg.SetDResource("/RightArea/RectGroup0/Text/Anchoring", 18)
            Glg.SetDResource("/RightArea/RectGroup1/Text/Anchoring", 34)

            SetPrioCoord(1, prio1x, prio1y)
            SetPrioCoord(2, prio2x, prio2y)
            SetPrioCoord(3, prio3x, prio3y)
            SetPrioCoord(4, prio4x, prio4y)
            chkShowMarkers.Show()
            ShowMarkerControls(Not (markervisibility = 0))

        ElseIf mode = "segmented" Then
            Glg.SetDResource("/BottomHeader/Visibility", 1)
            Glg.SetDResource("/LeftHeader/Visibility", 1)
            Glg.SetDResource("/BottomArea/Visibility", 1)
            Glg.SetDResource("/LeftArea/Visibility", 1)
            Glg.SetDResource("/TopArea/RectGroup0/Text/Anchoring", 32)
            Glg.SetDResource("/TopArea/RectGroup1/Text/Anchoring", 32)
            Glg.SetDResource("/BottomArea/RectGroup0/Text/Anchoring", 32)
            Glg.SetDResource("/BottomArea/RectGroup1/Text/Anchoring", 32)
            Glg.SetDResource("/LeftArea/RectGroup0/Text/Anchoring", 2)
            Glg.SetDResource("/LeftArea/RectGroup1/Text/Anchoring", 2)
            Glg.SetDResource("/RightArea/RectGroup0/Text/Anchoring", 2)
            Glg.SetDResource("/RightArea/RectGroup1/Text/Anchoring", 2)
            markervisibility = 0
            ShowMarkerControls(False)
        ElseIf mode = "quadrant" Then
            Glg.SetDResource("/DrawArea/RectGroup0/Text/Anchoring", 16)
            Glg.SetDResource("/DrawArea/RectGroup1/Text/Anchoring", 16)
            Glg.SetDResource("/DrawArea/RectGroup2/Text/Anchoring", 32)
            Glg.SetDResource("/DrawArea/RectGroup3/Text/Anchoring", 32)
            Glg.SetDResource("/DrawArea/RectGroup0/Text/Visibility", 1)
            Glg.SetDResource("/DrawArea/RectGroup1/Text/Visibility", 1)
            Glg.SetDResource("/DrawArea/RectGroup2/Text/Visibility", 1)
            Glg.SetDResource("/DrawArea/RectGroup3/Text/Visibility", 1)
            markervisibility = 0
            ShowMarkerControls(False)
        Else
            MsgBox(My.Resources.MmAnalyticViewsAddIn.errMode & " " & mode)
        End If
        Glg.Update()

    End Sub

    ''' <summary>
    ''' Resets the drawing's topic slots. The slots counted by Topics/Factor are hidden and moved to
    ''' 0,0, and Factor grows to noofobj if more are needed but is not reduced here. Slots 0 to
    ''' noofobj-1 are then filled from a blank record and hidden again, ready for AddTopictoGlg.
    ''' </summary>
    Public Sub GlgHideAll(ByVal noofobj As Integer)

        Dim prevcount As Integer
        Dim topicinfo As TopicInfo = New TopicInfo
        Dim i As Integer

        topicinfo = Nothing
        Glg.SetDResource("Topics/Topic/Visibility", 0)
        prevcount = CInt(Glg.GetDResource("Topics/Factor"))
        For i = 0 To prevcount - 1
            Glg.SetDResource("Topics/Topic" & Trim(i.ToString) & "/MoveX", 0)
            Glg.SetDResource("Topics/Topic" & Trim(i.ToString) & "/MoveY", 0)
            Glg.SetDResource("Topics/Topic" & Trim(i.ToString) & "/Visibility", 0)
        Next
        Glg.Update()

        If noofobj > Glg.GetDResource("Topics/Factor") Then
            Glg.SetDResource("Topics/Factor", noofobj)
            Glg.Update()
        End If

        ' create topics
        TopicInit(topicinfo)
        For i = 0 To noofobj - 1
            AddTopictoGlg(i, topicinfo)
            Glg.SetDResource("Topics/Topic" & Trim(i.ToString) & "/MoveX", 0)
            Glg.SetDResource("Topics/Topic" & Trim(i.ToString) & "/MoveY", 0)
            Glg.SetDResource("Topics/Topic" & Trim(i.ToString) & "/Visibility", 0)
        Next
        Glg.Update()

    End Sub

    ''' <summary>
    ''' Grows Factor to the record count, then shows the slots of "inuse" records, hides the others
    ''' and hides every slot's priority label.
    ''' </summary>
    Public Sub AddTopicsToGlg()

        Dim i As Integer
        Dim topicinfo As TopicInfo

        Glg.SetDResource("Topics/Topic/Visibility", 0)
        If views.TopicCountAll() > Glg.GetDResource("Topics/Factor") Then
            Glg.SetDResource("Topics/Factor", views.TopicCountAll)
            Glg.Update()
        End If

        i = 0
        For i = 0 To views.TopicCountAll() - 1
            topicinfo = views.TopicRead(i)
            If topicinfo.status = "inuse" Then
                AddTopictoGlg(i, topicinfo)
                Glg.SetDResource("Topics/Topic" & Trim(i.ToString) & "/Visibility", 1)
            Else
                Glg.SetDResource("Topics/Topic" & Trim(i.ToString) & "/Visibility", 0)
            End If
            Glg.SetDResource("Topics/Topic" & Trim(i.ToString) & "/Priority/Visibility", 0)
        Next
        Glg.Update()

    End Sub

    ''' <summary>
    ''' Fills drawing slot pos (Topics/Topic&lt;pos&gt;) from a record: tag, full text and text cut
    ''' to 30 characters, position, priority with its icon and colour, and the status, view, guid
    ''' and command strings. It then shows the slot without a frame. The tag equals pos, which
    ''' EndDrag and RemoveTopicFromMatrix read back as the record index, so callers pass the
    ''' record's index in views.
    ''' </summary>
    Public Sub AddTopictoGlg(ByVal pos As Integer, ByVal tinfo As Object, Optional ByVal showdata As Boolean = False)

        Dim topicinfo As TopicInfo = CType(tinfo, TopicInfo)
        Dim showsetting As Double
        If showdata Then
            showsetting = 1
        Else
            showsetting = 0
        End If
        showsetting = 0
        Glg.SetSResource("/Topics/Topic" & Trim(pos.ToString) & "/Tag/String", pos.ToString)
        Glg.SetSResource("Topics/Topic" & Trim(pos.ToString) & "/FullText/String", topicinfo.text)
        Glg.SetSResource("Topics/Topic" & Trim(pos.ToString) & "/Text/String", Abbreviate(topicinfo.text, 30))
        Glg.SetSResource("Topics/Topic" & Trim(pos.ToString) & "/Text/TooltipString", topicinfo.text)
        Glg.SetDResource("Topics/Topic" & Trim(pos.ToString) & "/MoveX", percent2coord(topicinfo.x))
        Glg.SetDResource("Topics/Topic" & Trim(pos.ToString) & "/MoveY", percent2coord(topicinfo.y))
        Glg.SetSResource("Topics/Topic" & Trim(pos.ToString) & "/Priority/String", CalcPriority(topicinfo.x, topicinfo.y).ToString)
        Glg.SetDResource("Topics/Topic" & Trim(pos.ToString) & "/Priority/Visibility", 0)
        Glg.SetSResource("Topics/Topic" & Trim(pos.ToString) & "/Icon/ImageFile", GetPrioIcon(CalcPriority(topicinfo.x, topicinfo.y)))
        Glg.SetGResource("Topics/Topic" & Trim(pos.ToString) & "/Priority/Box/FillColor", CalcPrioColor("R", topicinfo.x, topicinfo.y), CalcPrioColor("G", topicinfo.x, topicinfo.y), CalcPrioColor("B", topicinfo.x, topicinfo.y))
        Glg.SetSResource("Topics/Topic" & Trim(pos.ToString) & "/Status/String", topicinfo.status)
        Glg.SetSResource("Topics/Topic" & Trim(pos.ToString) & "/ViewName/String", topicinfo.view)
        Glg.SetSResource("Topics/Topic" & Trim(pos.ToString) & "/MapGuid/String", topicinfo.topicguid)
        Glg.SetSResource("Topics/Topic" & Trim(pos.ToString) & "/GlgCommand/String", topicinfo.glg)
        Glg.SetDResource("/Tag/Visibility", showsetting)
        Glg.SetDResource("/Priority/Visibility", showsetting)
        Glg.SetDResource("/Status/Visibility", showsetting)
        Glg.SetDResource("/ViewName/Visibility", showsetting)
        Glg.SetDResource("/MapGuid/Visibility", showsetting)
        Glg.SetDResource("/GlgCommand/Visibility", showsetting)
        Glg.SetDResource("Topics/Topic" & Trim(pos.ToString) & "/Text/Box/LineWidth", 0)
        Glg.SetDResource("Topics/Topic" & Trim(pos.ToString) & "/Visibility", 1)

    End Sub

    ''' <summary>
    ''' Reacts to map event flags (see the comments below). Selection changes, deletions and edits
    ''' mark the map changed so the next Paint re-initializes. Deactivation saves the views and the
    ''' current tab index into map-level attributes and releases the map. Activation takes the
    ''' current map and, when a tab index was stored, re-initializes on that view. Closing the map
    ''' closes the form, which only hides it.
    ''' </summary>
    Public Sub MMHandleSelectionEvent(ByVal flag As Integer)

        If flag = 2048 Then ' selection changed
            mapchanged = True
        ElseIf flag = 8 Then ' map added
            i__ViewToShow = -1
        ElseIf flag = 256 Then ' map deactivated
            If views.HasViews(v_MyMap) Then
                views.ViewsSave(v_MyMap)
                Dim ca As CustomAttributes = v_MyMap.Map("http://www.realize.se/schemas/analytic")
                ca.SetAttributeValue("tabindex", Me.tabControl.SelectedIndex.ToString)
                ca = Nothing
            End If
            v_MyMap.Map = Nothing
        ElseIf flag = 128 Then ' map activated
            Dim tabindexstr As String = ""
            Dim viewindex As Integer
            v_MyMap.Map = Nothing
            v_MyMap.Map = MAGetCurrentMap().Map
            If Not v_MyMap.Map Is Nothing Then
                Dim ca As CustomAttributes = v_MyMap.Map("http://www.realize.se/schemas/analytic")
                tabindexstr = ca.GetAttributeValue("tabindex")
                If Not tabindexstr = "" Then
                    viewindex = CInt(tabindexstr)
                    InitAnalytics(viewindex, b__UseSelection)
                End If
                ca = Nothing
            End If
            p_EnableControls(MAIsEditable())
        ElseIf flag = 64 Then ' map closed
            If Me.Visible Then Me.Close()
        ElseIf flag = 524288 Then ' before an object is deleted
            mapchanged = True
        ElseIf flag = 4 Then ' object modified
            mapchanged = True
        ElseIf flag = 2 Then

        End If

    End Sub

    ''' <summary>
    ''' Enables controls by editability. Apply markers also needs a placed topic, Configure needs a
    ''' view and Delete needs two views; Add to matrix checks the selection and the map itself.
    ''' </summary>
    Private Sub p_EnableControls(ByVal b_EnableControls As Boolean)

        btnApplyMarkers.Enabled = b_EnableControls And views.TopicCountInUse > 0
        btnConfigure.Enabled = b_EnableControls And tabControl.TabPages.Count > 1
        btnDelete.Enabled = b_EnableControls And tabControl.TabPages.Count > 2
        btnTopicAdd.Enabled = b_EnableControls      ' like the New button
        btnTopicDelete.Enabled = b_EnableControls   ' selection include like the Delete button
        btnMarker1.Enabled = b_EnableControls
        btnMarker2.Enabled = b_EnableControls
        btnMarker3.Enabled = b_EnableControls
        btnMarker4.Enabled = b_EnableControls
        btnAddTopicToMatrix.Enabled = lstTopics.SelectedItems.Count > 0 And MAIsEditable()
        chkShowMarkers.Enabled = b_EnableControls

    End Sub

    ''' <summary>
    ''' Builds a segmented view from the labels now in the drawing, marks both axes as high-is-good,
    ''' adds it to views and saves to the map.
    ''' </summary>
    Public Sub Glg2View()
        Dim view As AView
        view = New AView
        ViewInit(view)
        view.analyticsview = Glg.GetSResource("MainHeader/String")
        view.analyticstype = "segmented"
        view.analyticsxname = Glg.GetSResource("TopHeader/String")
        view.analyticsxlow = Glg.GetSResource("TopArea/RectGroup0/Text/String")
        view.analyticsxhigh = Glg.GetSResource("TopArea/RectGroup1/Text/String")
        view.analyticsxhighisgood = True
        view.analyticsyname = Glg.GetSResource("LeftHeader/String")
        view.analyticsyhigh = Glg.GetSResource("LeftArea/RectGroup0/Text/String")
        view.analyticsylow = Glg.GetSResource("LeftArea/RectGroup1/Text/String")
        view.analyticsyhighisgood = True
        view.analyticsarea = Glg.GetSResource("DrawArea/RectGroup0/Text/String") & "," & _
                             Glg.GetSResource("DrawArea/RectGroup1/Text/String") & "," & _
                             Glg.GetSResource("DrawArea/RectGroup2/Text/String") & "," & _
                             Glg.GetSResource("DrawArea/RectGroup3/Text/String")

        views.ViewCreate(view)
        views.ViewsSave(v_MyMap)

    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' code to load views incase it has been deleted from the map.
        Dim i As Integer
        ' Tries the user's data file first, then the file under the application path. Tabs are
        ' appended in front of the add tab without clearing the existing ones, and the first tab
        ' is selected.
        Dim inputfilename As String = MAGetLocalDataPath(My.Resources.MmAnalyticViewsAddIn.fileViews)
        If MAFileExists(inputfilename) Then
            views.ViewsLoad(inputfilename)
        Else
            inputfilename = IO.Path.Combine(My.Resources.MmAnalyticViewsAddIn.fileLocal, My.Resources.MmAnalyticViewsAddIn.fileViews)
            inputfilename = MAGetAppPath(inputfilename)
            If MAFileExists(inputfilename) Then
                views.ViewsLoad(inputfilename)
            End If
        End If
        For i = 0 To views.Count() - 1
            tabControl.TabPages.Insert(tabControl.TabPages.Count - 1, views.ViewRead(i).analyticsview)
        Next
        tabControl.SelectTab(0)

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

    End Sub

    ''' <summary>
    ''' Deferred reloads happen here: when a map event set mapchanged and the drawing is ready,
    ''' InitAnalytics runs again with the stored view and selection flag. The flag is then cleared
    ''' and controls are refreshed.
    ''' </summary>
    Private Sub MainForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        If mapchanged And glgready Then
            InitAnalytics(i__ViewToShow, b__UseSelection)
        End If
        mapchanged = False

        p_EnableControls(MAIsEditable())

    End Sub

    Private Sub lstTopics_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstTopics.KeyDown
        If Not MAIsEditable() Then
            Exit Sub
        End If
        If lstTopics.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        ' All three tests detect F2; the first match opens the label editor on the first selected
        ' item, which triggers BeforeLabelEdit and AfterLabelEdit.
        If e.KeyValue = 113 Then ' F2 is pressed
            lstTopics.SelectedItems(0).BeginEdit()
        ElseIf e.KeyCode = Keys.F2 Then
            lstTopics.SelectedItems(0).BeginEdit()
        ElseIf e.KeyData = Keys.F2 Then
            lstTopics.SelectedItems(0).BeginEdit()
        End If
    End Sub

    Private Sub Glg_Input2(ByVal sender As Object, ByVal e As AxGlgoleLib._DGlgEvents_Input2Event) Handles Glg.Input2

    End Sub
End Class
