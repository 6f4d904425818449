' Lists the view templates held in an mdlViewData store and lets the user add, delete and edit
' them, or create views in the parent MainForm from the selected ones. Each list item's Tag and
' position are used as indexes into the store, so handlers assume list order matches store order.
' After each change the store is saved to the local views file, and most handlers then rebuild the
' list from it. The read-only flag keeps the add, delete, edit and create buttons disabled, and it
' also blocks double-click editing.
Imports System.ComponentModel

Public Class frmTemplates

    ''' <summary>
    ''' Shared by every handler; its entry order must match the list rows, because rows are read
    ''' back by position or Tag.
    ''' </summary>
    Dim templates As New mdlViewData
    Private myparent As MainForm

    Private imagessmall As ImageList

    ''' <summary>
    ''' When True, LoadTemplates disables Add, the selection handler keeps the other action buttons
    ''' off, and double-click does not open the editor.
    ''' </summary>
    Private b__IsReadOnlyMap As Boolean

    Public Sub New(ByVal mf As MainForm, ByVal b_IsReadOnlyMap As Boolean)
        ' This call is required by the Windows Form Designer. 
        InitializeComponent()

        b__IsReadOnlyMap = b_IsReadOnlyMap

        ' Add any initialization after the InitializeComponent() call.
        btnClose.Text = My.Resources.MmAnalyticViewsAddIn.btnClose
        btnNewViewFromTemplate.Text = My.Resources.MmAnalyticViewsAddIn.btnNewViewFromTemplate
        lblTemplates.Text = My.Resources.MmAnalyticViewsAddIn.lblTemplates
        Me.Text = My.Resources.MmAnalyticViewsAddIn.titleTemplates

        Dim s_BtnImagePath As String

        s_BtnImagePath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgedit, False)
        btnEdit.Image = Image.FromFile(s_BtnImagePath)
        '
        s_BtnImagePath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgminus, False)
        btnDelete.Image = Image.FromFile(s_BtnImagePath)
        '
        s_BtnImagePath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgplus, False)
        btnAdd.Image = Image.FromFile(s_BtnImagePath)
        ' '
        ttipTemplates.SetToolTip(btnAdd, My.Resources.MmAnalyticViewsAddIn.ttipCreateTemplate)
        ttipTemplates.SetToolTip(btnDelete, My.Resources.MmAnalyticViewsAddIn.ttipDeleteTemplate)
        ttipTemplates.SetToolTip(btnEdit, My.Resources.MmAnalyticViewsAddIn.ttipEditTemplate)
        ttipTemplates.SetToolTip(btnNewViewFromTemplate, My.Resources.MmAnalyticViewsAddIn.ttipNewViewFromTemplate)
        ttipTemplates.SetToolTip(btnClose, My.Resources.MmAnalyticViewsAddIn.ttipCloseTemplate)

        ' Holds a single 16x16 icon, and every list item points at image index 0; because it is
        ' owned by components, it is disposed with the form.
        imagessmall = New ImageList(Me.components)
        imagessmall.ImageSize = New Size(16, 16)
        s_BtnImagePath = MAGetImagePath("GridViewTemplate.png", False)
        imagessmall.Images.Add(Bitmap.FromFile(s_BtnImagePath))

        myparent = mf

    End Sub

    ''' <summary>
    ''' Visits every template rather than only the selected ones, so after saving, the "default"
    ''' setting is "true" on exactly the selected templates and "false" on all the others.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewViewFromTemplate.Click

        Dim i_Item As Integer
        Dim vue As mdlUtil.AView
        Dim s_File As String
        For i_Item = 0 To lstTemplates.Items.Count - 1

            ' Reads by row position, which assumes row i of the list is entry i of the store.
            vue = templates.ViewRead(i_Item)
            If (lstTemplates.Items(i_Item).Selected) Then
                myparent.CreateView(vue)
                myparent.RebuildTopicList(False, -1)
                ' The default flag is changed after CreateView and RebuildTopicList have already
                ' run with vue.
                vue.analyticssettings = UpdateSettingFromString(vue.analyticssettings, "default", "true")

            Else
                vue.analyticssettings = UpdateSettingFromString(vue.analyticssettings, "default", "false")
            End If
            templates.ViewUpdate(i_Item, vue)

        Next
        s_File = MAGetLocalDataPath(My.Resources.MmAnalyticViewsAddIn.fileViews)
        templates.ViewsSave(s_File)

        LoadTemplates()

        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

    Private Sub frmTemplates_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        LoadTemplates()

    End Sub

    ''' <summary>
    ''' Reloads the store, then rebuilds the list with each Tag equal to its row index; since no row
    ''' is selected afterwards, the selection-dependent buttons are turned off.
    ''' </summary>
    Private Sub LoadTemplates()
        Dim items As ListViewItem
        Dim irow As Integer

        templates.TemplatesLoad()

        lstTemplates.Clear()
        lstTemplates.SmallImageList = imagessmall
        For irow = 0 To templates.Count() - 1
            items = lstTemplates.Items.Add(templates.ViewRead(irow).analyticsview)
            items.Tag = irow
            items.ImageIndex = 0
        Next

        ' Adding needs no selection, so only the read-only flag decides it.
        btnAdd.Enabled = (Not b__IsReadOnlyMap)
        btnDelete.Enabled = False
        btnEdit.Enabled = False
        btnNewViewFromTemplate.Enabled = False

    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click


        Dim s_vues As String
        Dim items As ListViewItem
        Dim newview As Integer
        Dim vu As mdlUtil.AView
        vu = Nothing
        Dim s_indexedview As String = ""
        Dim i_viewcount As Integer = 1


        s_vues = MAGetLocalDataPath(My.Resources.MmAnalyticViewsAddIn.fileViews)

        mdlUtil.ViewInit(vu)

        vu.analyticsview = My.Resources.MmAnalyticViewsAddIn.NewTemplate
        s_indexedview = vu.analyticsview
        ' ViewFind returns -1 when no template has the name; for example, if the base name and
        ' "base (1)" both exist, the loop tries the base, then (1), and stops at "base (2)".
        Do While (templates.ViewFind(s_indexedview) <> -1)
            s_indexedview = vu.analyticsview & " (" & i_viewcount.ToString & ")"
            i_viewcount = i_viewcount + 1
        Loop
        vu.analyticsview = s_indexedview

        ' ViewCreate returns the new entry's index, which becomes the item's Tag.
        newview = templates.ViewCreate(vu)

        ' Add new template
        lstTemplates.SelectedItems.Clear()
        items = lstTemplates.Items.Add(vu.analyticsview)
        items.Tag = newview
        ' The selection was cleared first, so the new item is the only selected one and
        ' EditTemplate, which reads SelectedItems(0), opens it.
        items.Selected = True

        ' Saved before the editor opens, so the new template is in the file whatever happens in
        ' the dialog.
        templates.ViewsSave(s_vues)

        EditTemplate()

    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        Dim message, s_vues As String
        Dim item As ListViewItem

        Dim deleteitem As Integer
        Dim selecteditem As Integer = 0
        Dim s_temp As String = ""
        Dim i_count As Integer

        ' Needs at least one selected item; the Delete button is enabled only while a selection
        ' exists. Only this first item's name appears in the confirmation, although every selected
        ' item is deleted.
        selecteditem = lstTemplates.SelectedItems.Item(0).Tag

        s_temp = templates.ViewRead(selecteditem).analyticsview
        message = String.Format(My.Resources.MmAnalyticViewsAddIn.errTemplate, s_temp)

        If MsgBox(message, MsgBoxStyle.YesNo, My.Resources.MmAnalyticViewsAddIn.titleDeleteTemplate) = MsgBoxResult.Yes Then

            i_count = 0
            ' Each ViewDelete shifts the later entries down by one, so the count of earlier
            ' deletions is subtracted from each Tag. For example, with Tags 1 and 3 selected,
            ' entry 1 is deleted, then 3-1=2 is deleted, which is the old entry 3.
            For ii = 0 To lstTemplates.SelectedItems.Count - 1

                deleteitem = lstTemplates.SelectedItems.Item(ii).Tag
                If (deleteitem >= 0) And (deleteitem - i_count < templates.Count()) Then
                    deleteitem = deleteitem - i_count
                    templates.ViewDelete(deleteitem)
                    i_count = i_count + 1
                End If

            Next
            For Each item In lstTemplates.SelectedItems
                lstTemplates.Items.Remove(item)
            Next
            ' Renumbers the Tags to the new row positions so they again match store indexes.
            For Each item In lstTemplates.Items
                item.Tag = item.Index
            Next

        End If

        ' Runs whether or not the user confirmed the deletion.
        s_vues = MAGetLocalDataPath(My.Resources.MmAnalyticViewsAddIn.fileViews)
        templates.ViewsSave(s_vues)

        btnDelete.Enabled = ((Not b__IsReadOnlyMap) And (lstTemplates.SelectedItems.Count > 0))
        btnEdit.Enabled = ((Not b__IsReadOnlyMap) And (lstTemplates.SelectedItems.Count > 0))
        btnNewViewFromTemplate.Enabled = ((Not b__IsReadOnlyMap) And (lstTemplates.SelectedItems.Count > 0))

    End Sub

    Private Sub lstTemplates_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTemplates.DoubleClick

        If (lstTemplates.SelectedItems.Count > 0) And (Not b__IsReadOnlyMap) Then
            EditTemplate()
        End If

    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click

        EditTemplate()

    End Sub

    ''' <summary>
    ''' Uses the row Index, not the Tag, of the first selected item; the two agree after
    ''' LoadTemplates or after the renumbering in btnDelete_Click. The dialog gets the store itself,
    ''' and afterwards the store is saved and the list is rebuilt from the reloaded templates.
    ''' </summary>
    Private Sub EditTemplate()
        Dim view As New Object
        Dim dlgConfig As dlgConfigure
        Dim s_vues As String

        view = templates.ViewRead(lstTemplates.SelectedItems(0).Index)
        dlgConfig = New dlgConfigure(templates, view, lstTemplates.SelectedItems(0).Index, My.Resources.MmAnalyticViewsAddIn.EditTemplate, True)
        dlgConfig.ShowDialog()
        dlgConfig.Dispose()

        s_vues = MAGetLocalDataPath(My.Resources.MmAnalyticViewsAddIn.fileViews)
        templates.ViewsSave(s_vues)
        LoadTemplates()

    End Sub

    ''' <summary>
    ''' Action buttons are enabled only while something is selected and the map is not read-only.
    ''' </summary>
    Private Sub lstTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTemplates.SelectedIndexChanged
        If (lstTemplates.SelectedItems.Count > 0) Then
            btnDelete.Enabled = (Not b__IsReadOnlyMap)
            btnEdit.Enabled = (Not b__IsReadOnlyMap)
            btnNewViewFromTemplate.Enabled = (Not b__IsReadOnlyMap)
        Else
            btnDelete.Enabled = False
            btnEdit.Enabled = False
            btnNewViewFromTemplate.Enabled = False
        End If

    End Sub
End Class
