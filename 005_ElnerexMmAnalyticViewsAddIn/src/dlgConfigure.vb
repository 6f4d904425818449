' Lets the user edit one analytics view record in a dialog with one panel per view type (2-axis,
' segmented, quadrant), and writes it back into the parent view collection on Done. The
' constructor localizes the controls, loads placeholder images and fills the template list. Load
' then reads every marker from the current map into an icon menu with one submenu per group,
' before ShowData copies the record into all three panels. A marker button sets iconbuttonnumber
' and opens that menu, and the chosen item calls SetIconOnButton, which updates that slot on every
' panel at once. OK_Button_Click checks that the name is unique, reads the fields from the checked
' type's panel and calls ViewUpdate at the saved index.
Imports Elnerex.MindManager.Interop
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.IO

Public Class dlgConfigure

    'Manage our views
    Private parentviews As mdlViewData
    ''' <summary>
    ''' Record being edited. It is set from the constructor's currentview, copied into the controls
    ''' by ShowData, and overwritten field by field in OK_Button_Click before being passed to
    ''' ViewUpdate.
    ''' </summary>
    Private v As mdlUtil.AView
    ''' <summary>
    ''' Position of the record in parentviews. ViewUpdate writes there, and the name check in
    ''' OK_Button_Click lets a match at this index through.
    ''' </summary>
    Dim parentindex As Integer
    Dim mode As String = "2axis"
    ''' <summary>
    ''' Templates loaded in the constructor. Their order matches the items in cboTemplate, so a
    ''' combo index is also a template index.
    ''' </summary>
    Dim templates As New mdlViewData

    'Manage our icons
    Dim iconbuttonnumber As Integer = 0  'Current button for icon selection
    Dim selectedicon As System.Drawing.Image 'Icon for button
    ''' <summary>
    ''' Group name from the previous AddIconButton call. A new submenu starts only when this
    ''' changes, so markers must arrive grouped together.
    ''' </summary>
    Dim latestgroupname As String = ""  'Keep track of where we are in the groups
    ''' <summary>
    ''' Icon path from the previous AddIconButton call; it is reset to "@" in Load once the menu is
    ''' built.
    ''' </summary>
    Dim latesticonfile As String = "@"  'Current icon file
    ''' <summary>
    ''' Submenu that AddIconButton adds buttons into. It is Nothing until the first group is seen
    ''' and is cleared again in Load after the menu is built.
    ''' </summary>
    Dim latestsubmenu As ToolStripMenuItem  'Current submenu start

    ''' <summary>
    ''' Value returned by f_InputBox in txtVertical_TextChanged. ShowData seeds it from the record
    ''' and OK_Button_Click writes it back.
    ''' </summary>
    Private glgstr As String

    ''' <summary>
    ''' pv is the parent view collection, currentview is the record to edit, and saveindex is where
    ''' Done writes it back. When istemplate is True the name label reads as a template name and the
    ''' template picker is hidden. Images come from files located by MAGetImagePath, and
    ''' Image.FromFile raises an exception if a path has no readable image.
    ''' </summary>
    Public Sub New(ByVal pv As Object, ByRef currentview As Object, ByVal saveindex As Integer, ByVal newtitle As String, ByVal istemplate As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        OK_Button.Text = My.Resources.MmAnalyticViewsAddIn.btnDone
        Cancel_Button.Text = My.Resources.MmAnalyticViewsAddIn.btnCancel

        'Localization
        If istemplate = True Then
            lblViewName.Text = My.Resources.MmAnalyticViewsAddIn.lblTemplateName
        Else
            lblViewName.Text = My.Resources.MmAnalyticViewsAddIn.lblViewName
        End If
        lblViewTemplate.Text = My.Resources.MmAnalyticViewsAddIn.lblViewTemplate
        lblViewType.Text = My.Resources.MmAnalyticViewsAddIn.lblViewType

        lbl2AxisTop.Text = My.Resources.MmAnalyticViewsAddIn.rdo2Axis
        Dim imagepath As String
        ' Each type button and direction arrow gets its picture from a file whose name is held in
        ' the resources, resolved to a full path by MAGetImagePath.
        imagepath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.img2axis, False)
        rdo2Axis.BackgroundImage = Image.FromFile(imagepath)

        imagepath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgsegmented, False)
        rdoSegmented.BackgroundImage = Image.FromFile(imagepath)

        imagepath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgquadrants, False)
        rdoQuadrants.BackgroundImage = Image.FromFile(imagepath)

        lblSegmentedTop.Text = My.Resources.MmAnalyticViewsAddIn.rdoSegmented
        lblQuadrantsTop.Text = My.Resources.MmAnalyticViewsAddIn.rdoQuadrants

        lblArrowVert.Text = My.Resources.MmAnalyticViewsAddIn.lblArrow
        lblArrowHoriz.Text = My.Resources.MmAnalyticViewsAddIn.lblArrow

        imagepath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgArrowUp, False)
        rdo2AxisVerticalHighIsGood.BackgroundImage = Image.FromFile(imagepath)

        imagepath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgArrowDown, False)
        rdo2AxisVerticalHighIsNotGood.BackgroundImage = Image.FromFile(imagepath)

        imagepath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgArrowRight, False)
        rdo2AxisHorizontalHighIsGood.BackgroundImage = Image.FromFile(imagepath)

        imagepath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgArrowLeft, False)
        rdo2AxisHorizontalHighIsNotGood.BackgroundImage = Image.FromFile(imagepath)

        imagepath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgLabelQuadrant, False)
        lblMarkerQuadrants.BackgroundImage = Image.FromFile(imagepath)

        lbl2AxisHorizontalSecondary.Text = My.Resources.MmAnalyticViewsAddIn.lblSecondary
        lbl2AxisHorizontalPrimary.Text = My.Resources.MmAnalyticViewsAddIn.lblPrimary
        lbl2AxisVerticalSecondary.Text = My.Resources.MmAnalyticViewsAddIn.lblSecondary
        lbl2AxisVerticalPrimary.Text = My.Resources.MmAnalyticViewsAddIn.lblPrimary
        lbl2AxisMarkers.Text = My.Resources.MmAnalyticViewsAddIn.lblMarkers

        rdoSegmentedHorizontalHighIsGood.Text = My.Resources.MmAnalyticViewsAddIn.rdoSetsHighPriority
        ' The segmented panel's direction buttons get text but stay hidden. ShowData still sets
        ' them and OK_Button_Click still reads them, so the direction flags pass through them for
        ' segmented views.
        rdoSegmentedHorizontalHighIsGood.Hide()

        rdoSegmentedHorizontalhighIsNotGood.Text = My.Resources.MmAnalyticViewsAddIn.rdoSetsHighPriority
        rdoSegmentedHorizontalhighIsNotGood.Hide()

        lblSegmentedHorizontalSecondary.Text = My.Resources.MmAnalyticViewsAddIn.lblSecondary
        lblSegmentedHorizontalPrimary.Text = My.Resources.MmAnalyticViewsAddIn.lblPrimary

        lbl2AxisHorizontalAxisLabels.Text = My.Resources.MmAnalyticViewsAddIn.lblHorizontalAxis
        lbl2AxisVerticalAxisLabels.Text = My.Resources.MmAnalyticViewsAddIn.lblVerticalAxis
        lblSegmentedHorizontalAxislabels.Text = My.Resources.MmAnalyticViewsAddIn.lblHorizontalAxis
        lblSegmentedVerticalAxisLabels.Text = My.Resources.MmAnalyticViewsAddIn.lblVerticalAxis

        rdoSegmentedVerticalHighIsNotGood.Text = My.Resources.MmAnalyticViewsAddIn.rdoSetsHighPriority
        rdoSegmentedVerticalHighIsNotGood.Hide()
        rdoSegmentedVerticalHighIsGood.Text = My.Resources.MmAnalyticViewsAddIn.rdoSetsHighPriority
        rdoSegmentedVerticalHighIsGood.Hide()
        lblSegmentedVerticalSecondary.Text = My.Resources.MmAnalyticViewsAddIn.lblSecondary
        lblSegmentedVerticalPrimary.Text = My.Resources.MmAnalyticViewsAddIn.lblPrimary

        lblSegmentedMarkers.Text = My.Resources.MmAnalyticViewsAddIn.lblMarkers

        lblQuadrantMarkers.Text = My.Resources.MmAnalyticViewsAddIn.lblMarkers
        lblQuadrant1.Text = My.Resources.MmAnalyticViewsAddIn.lblQuadrants1
        lblQuadrant2.Text = My.Resources.MmAnalyticViewsAddIn.lblQuadrants2
        lblQuadrant3.Text = My.Resources.MmAnalyticViewsAddIn.lblQuadrants3
        lblQuadrant4.Text = My.Resources.MmAnalyticViewsAddIn.lblQuadrants4
        lblQuadrants.Text = My.Resources.MmAnalyticViewsAddIn.lblQuadrants

        rdoMarkerBands.Text = My.Resources.MmAnalyticViewsAddIn.rdoBands
        rdoMarkerQuadrants.Text = My.Resources.MmAnalyticViewsAddIn.rdoQuadrants

        'Initialize the markers to blanks
        imagepath = MAGetImagePath(My.Resources.MmAnalyticViewsAddIn.imgNoimage, False)
        ' Every marker slot starts with the blank image. Its Tag holds only the file name, because
        ' the Tags are what OK_Button_Click joins into the icon string.
        btn2AxisMarker1.BackgroundImage = Image.FromFile(imagepath)
        btn2AxisMarker2.BackgroundImage = Image.FromFile(imagepath)
        btn2AxisMarker3.BackgroundImage = Image.FromFile(imagepath)
        btn2AxisMarker4.BackgroundImage = Image.FromFile(imagepath)

        btn2AxisMarker1.Tag = Path.GetFileName(imagepath)
        btn2AxisMarker2.Tag = Path.GetFileName(imagepath)
        btn2AxisMarker3.Tag = Path.GetFileName(imagepath)
        btn2AxisMarker4.Tag = Path.GetFileName(imagepath)

        ' The 2-axis panel shows three marker slots. The fourth is still loaded by ShowData and
        ' saved by Done.
        btn2AxisMarker4.Hide()

        btnSegmentedMarker1.BackgroundImage = Image.FromFile(imagepath)
        btnSegmentedMarker2.BackgroundImage = Image.FromFile(imagepath)
        btnsegmentedMarker3.BackgroundImage = Image.FromFile(imagepath)
        btnsegmentedMarker3_2.BackgroundImage = Image.FromFile(imagepath)
        btnSegmentedMarker4.BackgroundImage = Image.FromFile(imagepath)

        btnSegmentedMarker1.Tag = Path.GetFileName(imagepath)
        btnSegmentedMarker2.Tag = Path.GetFileName(imagepath)
        btnsegmentedMarker3.Tag = Path.GetFileName(imagepath)
        btnsegmentedMarker3_2.Tag = Path.GetFileName(imagepath)
        btnSegmentedMarker4.Tag = Path.GetFileName(imagepath)

        ' The segmented panel starts in the bands layout (buttons 1 to 3). SetSegmentMarkerType
        ' swaps in buttons 3_2 and 4 for the quadrants layout.
        btnsegmentedMarker3_2.Hide()
        btnSegmentedMarker4.Hide()

        btnQuadrantMarker1.BackgroundImage = Image.FromFile(imagepath)
        btnQuadrantMarker2.BackgroundImage = Image.FromFile(imagepath)
        btnQuadrantMarker3.BackgroundImage = Image.FromFile(imagepath)
        btnQuadrantMarker4.BackgroundImage = Image.FromFile(imagepath)

        btnQuadrantMarker1.Tag = Path.GetFileName(imagepath)
        btnQuadrantMarker2.Tag = Path.GetFileName(imagepath)
        btnQuadrantMarker3.Tag = Path.GetFileName(imagepath)
        btnQuadrantMarker4.Tag = Path.GetFileName(imagepath)

        ttpConfigure.SetToolTip(rdo2AxisVerticalHighIsGood, My.Resources.MmAnalyticViewsAddIn.ttipVertDirection)
        ttpConfigure.SetToolTip(rdo2AxisVerticalHighIsNotGood, My.Resources.MmAnalyticViewsAddIn.ttipVertDirection)
        ttpConfigure.SetToolTip(rdo2AxisHorizontalHighIsGood, My.Resources.MmAnalyticViewsAddIn.ttipHorizDirection)
        ttpConfigure.SetToolTip(rdo2AxisHorizontalHighIsNotGood, My.Resources.MmAnalyticViewsAddIn.ttipHorizDirection)

        ttpConfigure.SetToolTip(btn2AxisMarker1, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btn2AxisMarker2, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btn2AxisMarker3, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btn2AxisMarker4, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)

        ttpConfigure.SetToolTip(btnQuadrantMarker1, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btnQuadrantMarker2, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btnQuadrantMarker3, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btnQuadrantMarker4, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)

        ttpConfigure.SetToolTip(btnSegmentedMarker1, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btnSegmentedMarker2, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btnsegmentedMarker3, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btnsegmentedMarker3_2, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)
        ttpConfigure.SetToolTip(btnSegmentedMarker4, My.Resources.MmAnalyticViewsAddIn.ttipChangeMarker)

        ttpConfigure.SetToolTip(Cancel_Button, My.Resources.MmAnalyticViewsAddIn.ttipCloseConfig)
        ttpConfigure.SetToolTip(rdo2Axis, My.Resources.MmAnalyticViewsAddIn.ttip2axis)
        ttpConfigure.SetToolTip(rdoSegmented, My.Resources.MmAnalyticViewsAddIn.ttipSegmented)
        ttpConfigure.SetToolTip(rdoQuadrants, My.Resources.MmAnalyticViewsAddIn.ttipQuadrant)

        'Set title and store parent view object and current view
        Me.Text = newtitle
        If istemplate = True Then
            lblViewTemplate.Hide()
            cboTemplate.Hide()
        End If
        parentviews = pv
        parentindex = saveindex
        v = currentview
        ' The title set above is replaced so that it ends with the current record's name.
        Me.Text = newtitle & " " & v.analyticsview

        'Populate the templates list for new views
        templates.TemplatesLoad()
        For i = 0 To templates.Count - 1
            cboTemplate.Items.Add(templates.ViewRead(i).analyticsview)
        Next
        cboTemplate.Text = My.Resources.MmAnalyticViewsAddIn.SelectTemplate

    End Sub

    ''' <summary>
    ''' Builds the icon menu from the map's markers, then fills every panel from the record. The
    ''' fields AddIconButton uses to track its position are reset afterwards.
    ''' </summary>
    Private Sub dlgConfigure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Get all of the markers from the map
        SaveMapIcons()

        ShowData(v, Nothing)
        latestsubmenu = Nothing
        latesticonfile = "@"

    End Sub

    ''' <summary>
    ''' The name is checked before any other field is read. ViewFind returns -1 when no view has the
    ''' name, and a match at parentindex is this same record, so keeping its own name is allowed. On
    ''' a clash a message is shown and the dialog stays open.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        'Get the data from the form fields.  THe title is common regardless
        'of the view type.
        v.analyticsview = txtViewname.Text

        'Test to make sure that the view name is unique
        If parentviews.ViewFind(v.analyticsview) > -1 And parentviews.ViewFind(v.analyticsview) <> parentindex Then
            MsgBox(My.Resources.MmAnalyticViewsAddIn.NameExists, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Resources.MmAnalyticViewsAddIn.titleConfigure)
            Exit Sub
        End If

        ' The 2-axis panel's axis fields are always copied first. The segmented branch below
        ' overwrites them, while the quadrant type keeps these values.
        v.analyticsyname = txt2AxisVertical.Text
        v.analyticsyhigh = txt2AxisVerticalTop.Text
        v.analyticsylow = txt2AxisVerticalBottom.Text
        v.analyticsxname = txt2AxisHorizontal.Text
        v.analyticsxlow = txt2AxisHorizontalLeft.Text
        v.analyticsxhigh = txt2AxisHorizontalRight.Text
        v.analyticsxhighisgood = rdo2AxisHorizontalHighIsGood.Checked
        v.analyticsyhighisgood = rdo2AxisVerticalHighIsGood.Checked
        ' Marker file names are joined in slot order, e.g. "a.jpg,b.jpg,c.jpg,d.jpg". ShowData
        ' passes this string to GetIconFromString with slot indexes 0 to 3.
        v.analyticsicon = btn2AxisMarker1.Tag.ToString & "," & _
            btn2AxisMarker2.Tag.ToString & "," & _
            btn2AxisMarker3.Tag.ToString & "," & _
            btn2AxisMarker4.Tag.ToString
        ' Quadrant labels are saved for every view type as four comma-separated parts. ShowData
        ' needs that shape because it reads parts 0 to 3.
        v.analyticsarea = txtQuadrant1.Text & "," & _
                txtQuadrant2.Text & "," & _
                txtQuadrant3.Text & "," & _
                txtQuadrant4.Text

        'Now save the view type fields.
        If rdo2Axis.Checked = True Then
            v.analyticstype = "2axis"
        End If
        If rdoSegmented.Checked = True Then
            v.analyticstype = "segmented"
            v.analyticsyname = txtSegmentedVertical.Text
            If rdoMarkerBands.Checked = True Then
                ' The marker layout is stored under the markertype key in the settings string.
                ' SetSetting reads it back when the record is shown again.
                v.analyticssettings = UpdateSettingFromString(v.analyticssettings, "markertype", "bands")
            Else
                v.analyticssettings = UpdateSettingFromString(v.analyticssettings, "markertype", "quadrants")
            End If
            v.analyticsyhigh = txtSegmentedVerticalTop.Text
            v.analyticsylow = txtSegmentedVerticalBottom.Text
            v.analyticsxname = txtSegmentedHorizontal.Text
            v.analyticsxlow = txtSegmentedHorizontalLeft.Text
            v.analyticsxhigh = txtSegmentedHorizontalRight.Text
            v.analyticsxhighisgood = rdoSegmentedHorizontalHighIsGood.Checked
            v.analyticsyhighisgood = rdoSegmentedVerticalHighIsGood.Checked
            ' Segmented views save buttons 1, 2, 3 and 4. Button 3_2 shares slot 3 with button 3
            ' because SetIconOnButton gives both the same icon.
            v.analyticsicon = btnSegmentedMarker1.Tag.ToString & "," & _
                btnSegmentedMarker2.Tag.ToString & "," & _
                btnsegmentedMarker3.Tag.ToString & "," & _
                btnSegmentedMarker4.Tag.ToString
        End If
        If rdoQuadrants.Checked = True Then
            v.analyticstype = "quadrant"
            v.analyticsicon = btnQuadrantMarker1.Tag.ToString & "," & _
                btnQuadrantMarker2.Tag.ToString & "," & _
                btnQuadrantMarker3.Tag.ToString & "," & _
                btnQuadrantMarker4.Tag.ToString
        End If
        ' Holds the input-box result, or the value ShowData loaded if the user never opened the
        ' input box.
        v.analyticsglg = glgstr

        'Write the data into the views record.
        parentviews.ViewUpdate(parentindex, v)
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Leaves the parent collection untouched; only Done calls ViewUpdate.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub rdo2Axis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo2Axis.Click
        ' The fields carry over only from the panel shown, so clicking the current type keeps them.
        If pnlSegmented.Visible Then Get2AxisInfo()
        SetMode("2axis")
    End Sub

    Private Sub rdoSegmented_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoSegmented.Click
        ' Switching to segmented from the 2-axis panel copies its axis texts across, mirroring
        ' rdo2Axis_Click.
        If pnl2Axis.Visible Then GetSegmentedInfo()
        SetMode("segmented")
    End Sub

    Private Sub rdoQuadrants_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoQuadrants.Click
        ' The quadrant panel has no axis fields, so nothing is copied; the hidden panels keep
        ' their texts.
        SetMode("quadrant")
    End Sub

    ''' <summary>
    ''' Loads the chosen template into the dialog under a name not yet used in parentviews. It then
    ''' marks that template as the default and every other one as not, and saves and reloads the
    ''' template file.
    ''' </summary>
    Private Sub cboTemplate_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboTemplate.SelectedIndexChanged
        Dim tempview As mdlUtil.AView
        Dim uniquename As String
        Dim newname As String
        Dim ndx As Integer

        'Get the init
        uniquename = txtViewname.Text
        ndx = 1

        'Go look through all of the templates.  Mark the one selected
        'to be the default.
        For i = 0 To templates.Count - 1
            tempview = templates.ViewRead(i)
            If i = cboTemplate.SelectedIndex Then
                'This one was selected.  Init the dialog
                uniquename = tempview.analyticsview
                ndx = 1
                ' Example: if "Risk" and "Risk 1" already exist, the loop tries "Risk", then "Risk
                ' 1", and settles on "Risk 2".
                Do While parentviews.ViewFind(uniquename) <> -1
                    uniquename = tempview.analyticsview & " " & ndx.ToString
                    ndx = ndx + 1
                Loop
                ' ShowData fills the name box with the template's own name, so the unique name
                ' must be written after it.
                ShowData(tempview, Nothing)
                txtViewname.Text = uniquename

                'This is the default template
                tempview.analyticssettings = UpdateSettingFromString(tempview.analyticssettings, "default", "true")
            Else
                tempview.analyticssettings = UpdateSettingFromString(tempview.analyticssettings, "default", "false")
            End If
            templates.ViewUpdate(i, tempview)
        Next
        ' The templates are written to the views file in the local data folder and read back, so
        ' templates then holds exactly what was saved.
        newname = MAGetLocalDataPath(My.Resources.MmAnalyticViewsAddIn.fileViews)
        templates.ViewsSave(newname)
        templates.ViewsLoad(newname)

    End Sub

    ''' <summary>
    ''' Each of these handlers serves one slot on all three panels. It records the slot in
    ''' iconbuttonnumber and opens the icon menu at the cursor, and ToolButton_Click applies the
    ''' choice to that slot.
    ''' </summary>
    Private Sub btnQuadrantMarker1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuadrantMarker1.Click, btnSegmentedMarker1.Click, btn2AxisMarker1.Click
        iconbuttonnumber = 1
        mnuIcons.Show(Cursor.Position.X, Cursor.Position.Y)
    End Sub

    Private Sub btnQuadrantMarker2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuadrantMarker2.Click, btnSegmentedMarker2.Click, btn2AxisMarker2.Click
        iconbuttonnumber = 2
        mnuIcons.Show(Cursor.Position.X, Cursor.Position.Y)
    End Sub

    Private Sub btnQuadrantMarker3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuadrantMarker3.Click, btnsegmentedMarker3.Click, btn2AxisMarker3.Click
        iconbuttonnumber = 3
        mnuIcons.Show(Cursor.Position.X, Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' In the quadrants layout, this third segmented button maps to slot 3, the same slot as
    ''' btnsegmentedMarker3.
    ''' </summary>
    Private Sub btnsegmentedMarker3_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsegmentedMarker3_2.Click
        iconbuttonnumber = 3
        mnuIcons.Show(Cursor.Position.X, Cursor.Position.Y)
    End Sub

    Private Sub btnQuadrantMarker4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuadrantMarker4.Click, btn2AxisMarker4.Click, btnSegmentedMarker4.Click
        iconbuttonnumber = 4
        mnuIcons.Show(Cursor.Position.X, Cursor.Position.Y)
    End Sub

    ''' <summary>
    ''' Switches which segmented marker buttons are visible. OK_Button_Click saves the choice as
    ''' markertype.
    ''' </summary>
    Private Sub rdoMarkerBands_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoMarkerBands.Click
        SetSegmentMarkerType("bands")
    End Sub

    Private Sub rdoMarkerQuadrants_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoMarkerQuadrants.Click
        SetSegmentMarkerType("quadrants")
    End Sub

    'Set all of the fields based on a view record structure
    Private Sub ShowData(ByVal v As mdlUtil.AView, ByVal m_Document As Document)
        Dim settingsvec(128) As String
        Dim settingstr As String
        Dim settings() As String
        Dim icon As String
        Dim i As Integer

        'Set the dialog box fields
        txtViewname.Text = v.analyticsview
        ' The panel for the record's type is shown first. An unrecognised type falls back to
        ' 2-axis and shows an error message.
        SetMode(v.analyticstype)

        txt2AxisVertical.Text = v.analyticsyname
        txtSegmentedVertical.Text = v.analyticsyname

        'Handle settings if they exist
        If InStr(v.analyticssettings, ",") > 0 Then
            settingsvec = Split(v.analyticssettings, ",")
            settings = New String(128) {}
            For Each settingstr In settingsvec
                SetSetting(settingstr)
            Next
        ElseIf InStr(v.analyticssettings, "=") > 0 Then
            SetSetting(v.analyticssettings)
        End If

        txt2AxisVerticalTop.Text = v.analyticsyhigh
        txtSegmentedVerticalTop.Text = v.analyticsyhigh
        txt2AxisVerticalBottom.Text = v.analyticsylow
        txtSegmentedVerticalBottom.Text = v.analyticsylow
        txt2AxisHorizontal.Text = v.analyticsxname
        txtSegmentedHorizontal.Text = v.analyticsxname
        txt2AxisHorizontalLeft.Text = v.analyticsxlow
        txtSegmentedHorizontalLeft.Text = v.analyticsxlow
        txt2AxisHorizontalRight.Text = v.analyticsxhigh
        txtSegmentedHorizontalRight.Text = v.analyticsxhigh
        rdo2AxisHorizontalHighIsGood.Checked = v.analyticsxhighisgood
        rdo2AxisHorizontalHighIsNotGood.Checked = Not v.analyticsxhighisgood
        rdoSegmentedHorizontalHighIsGood.Checked = v.analyticsxhighisgood
        rdoSegmentedHorizontalhighIsNotGood.Checked = Not v.analyticsxhighisgood
        rdo2AxisVerticalHighIsGood.Checked = v.analyticsyhighisgood
        rdo2AxisVerticalHighIsNotGood.Checked = Not v.analyticsyhighisgood
        rdoSegmentedVerticalHighIsGood.Checked = v.analyticsyhighisgood
        rdoSegmentedVerticalHighIsNotGood.Checked = Not v.analyticsyhighisgood

        ' Needs at least four comma-separated parts, e.g. "Q1,Q2,Q3,Q4". With fewer parts, reading
        ' settings(3) throws.
        settings = Split(v.analyticsarea, ",")
        txtQuadrant1.Text = settings(0)
        txtQuadrant2.Text = settings(1)
        txtQuadrant3.Text = settings(2)
        txtQuadrant4.Text = settings(3)

        'Handle getting the icons.  If they are empty, then create an icon
        'string of ,,,.
        If v.analyticsicon = "" Then
            v.analyticsicon = ",,,"
        End If

        ' Each slot i is applied by setting iconbuttonnumber to i + 1 and calling SetIconOnButton,
        ' the same path a menu click takes. Resetting it to 0 afterwards makes a stray
        ' SetIconOnButton call change nothing.
        For i = 0 To 3
            icon = GetIconFromString(v.analyticsicon, i, m_Document)
            iconbuttonnumber = i + 1
            SetIconOnButton(icon)
        Next

        iconbuttonnumber = 0
        glgstr = v.analyticsglg
    End Sub

    ''' <summary>
    ''' Applies one key=value pair. Only markertype with the value bands or quadrants has an effect,
    ''' and other keys such as default are ignored. The radio buttons are set here as well as the
    ''' layout, because setting Checked in code does not raise their Click handlers.
    ''' </summary>
    Private Sub SetSetting(ByVal valuepair As String)
        Dim settingsvec(128) As String

        If InStr(valuepair, "=") > 0 Then
            settingsvec = Split(valuepair, "=")
            'Set the settings for bands or segments on a segmented piemenu
            If settingsvec(0) = "markertype" And settingsvec(1) = "bands" Then
                Me.rdoMarkerBands.Checked = True
                Me.rdoMarkerQuadrants.Checked = False
                SetSegmentMarkerType(settingsvec(1))
            ElseIf settingsvec(0) = "markertype" And settingsvec(1) = "quadrants" Then
                Me.rdoMarkerQuadrants.Checked = True
                Me.rdoMarkerBands.Checked = False
                SetSegmentMarkerType(settingsvec(1))
            End If
        End If


    End Sub

    'Set which of the view options to show and hide
    Private Sub SetMode(ByVal mode As String)

        rdo2Axis.Checked = False
        rdoSegmented.Checked = False
        rdoQuadrants.Checked = False
        pnl2Axis.Hide()
        pnlSegmented.Hide()
        pnlQuadrants.Hide()

        If mode = "2axis" Then
            rdo2Axis.Checked = True
            pnl2Axis.Show()
        ElseIf mode = "segmented" Then
            rdoSegmented.Checked = True
            pnlSegmented.Show()
        ElseIf mode = "quadrant" Then
            rdoQuadrants.Checked = True
            pnlQuadrants.Show()
        Else
            rdo2Axis.Checked = True
            pnl2Axis.Show()
            MsgBox(My.Resources.MmAnalyticViewsAddIn.errType)
            Exit Sub
        End If
    End Sub

    'Handle copying fields between segmented views and 2 axis views
    Private Sub GetSegmentedInfo()
        ' Copies only the axis texts. Markers are already shared between panels through
        ' SetIconOnButton.
        txtSegmentedHorizontal.Text = txt2AxisHorizontal.Text
        txtSegmentedHorizontalLeft.Text = txt2AxisHorizontalLeft.Text
        txtSegmentedHorizontalRight.Text = txt2AxisHorizontalRight.Text
        txtSegmentedVertical.Text = txt2AxisVertical.Text
        txtSegmentedVerticalBottom.Text = txt2AxisVerticalBottom.Text
        txtSegmentedVerticalTop.Text = txt2AxisVerticalTop.Text
    End Sub
    ''' <summary>
    ''' Reverse copy, from the segmented panel into the 2-axis panel.
    ''' </summary>
    Private Sub Get2AxisInfo()
        txt2AxisHorizontal.Text = txtSegmentedHorizontal.Text
        txt2AxisHorizontalLeft.Text = txtSegmentedHorizontalLeft.Text
        txt2AxisHorizontalRight.Text = txtSegmentedHorizontalRight.Text
        txt2AxisVertical.Text = txtSegmentedVertical.Text
        txt2AxisVerticalBottom.Text = txtSegmentedVerticalBottom.Text
        txt2AxisVerticalTop.Text = txtSegmentedVerticalTop.Text
    End Sub

    'Save the marker icons from the MM applicaiton to prepare to show them in the menus
    Public Sub SaveMapIcons()
        Dim lstmarkergroups As Integer
        Dim lstmarkers As Integer
        Dim currentgroup As Integer
        Dim currentmarker As Integer
        Dim maingroupname As String
        Dim iconfilename As String
        Dim thisgroup As MapMarkerGroup

        ' Groups and the markers inside them are read by index starting at 1 from the current map.
        lstmarkergroups = MAGetCurrentMap().Map.MapMarkerGroups().Count
        For currentgroup = 1 To lstmarkergroups
            thisgroup = MAGetCurrentMap().Map.MapMarkerGroups().Item(currentgroup)
            lstmarkers = thisgroup.Count()
            For currentmarker = 1 To lstmarkers
                'Save the next icon
                maingroupname = f_GetMapMarkerName(currentgroup, currentmarker)
                ' A marker with an empty name is skipped entirely: no file, no menu item and no
                ' cache entry.
                If maingroupname.Length > 0 Then
                    iconfilename = MAGetLocalIconPath(maingroupname & ".jpg")
                    ' The JPEG is written only if the file is missing, so an icon file already in
                    ' the local icon folder is reused unchanged.
                    If Not MAFileExists(iconfilename) Then
                        'Not the marker on the map
                        thisgroup(currentmarker).SaveIcon(iconfilename, Elnerex.MindManager.Interop.MmGraphicType.mmGraphicTypeJpeg)
                    End If

                    'Put the icon on the menu
                    AddIconButton(thisgroup.Name, iconfilename)

                    'Cache for marker
                    Call MarkerProfileCache.f_CacheMarker(thisgroup(currentmarker), iconfilename)

                End If
            Next
            thisgroup = Nothing
        Next

    End Sub

    'Create and add the toolstrip buttons to the menus for each icon
    Private Sub AddIconButton(ByVal groupname As String, ByVal iconfile As String)
        Dim thisbutton As ToolStripButton
        Dim tempname As String
        Dim tempfile As String
        Dim submenu As ToolStripMenuItem


        tempname = Path.GetFileName(latesticonfile)

        'Handle moving the menus around
        tempfile = Path.GetFileName(iconfile)
        ' SaveMapIcons passes markers one group at a time, so a change of group name starts a new
        ' submenu and all following buttons go into it.
        If groupname <> latestgroupname Then
            'This guy gets a new submenu built
            submenu = New ToolStripMenuItem
            mnuIcons.Items.Add(submenu)
            submenu.Text = groupname
            latestsubmenu = submenu
        End If
        latestgroupname = groupname
        latesticonfile = iconfile

        thisbutton = New ToolStripButton
        ' latestsubmenu must already exist here. On the first call latestgroupname is empty, so a
        ' non-empty group name creates the first submenu.
        latestsubmenu.DropDownItems.Add(thisbutton)
        thisbutton.Text = " "
        ' The Tag keeps the full icon path because SetIconOnButton loads the image from it; the
        ' marker buttons then keep only the file name.
        thisbutton.Tag = iconfile
        thisbutton.BackgroundImageLayout = ImageLayout.Center
        thisbutton.Size = New System.Drawing.Size(22, 22)
        thisbutton.BackgroundImage = Image.FromFile(iconfile)
        ' Every menu button shares ToolButton_Click, which reads the path back from Tag.
        AddHandler thisbutton.Click, AddressOf ToolButton_Click
    End Sub

    'Handle establish a selection of an icon and configuring the selection onto the 
    'icon selection buttons
    Private Sub ToolButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim thisbutton As ToolStripButton

        thisbutton = CType(sender, ToolStripButton)
        SetIconOnButton(CStr(thisbutton.Tag))

    End Sub

    ''' <summary>
    ''' iconbuttonnumber picks the slot, and the same image and file name go onto that slot's button
    ''' in every panel, so markers stay the same when the type changes. Values other than 1 to 4,
    ''' such as 0, change nothing.
    ''' </summary>
    Private Sub SetIconOnButton(ByVal iconfile As String)
        If iconbuttonnumber = 1 Then
            btn2AxisMarker1.BackgroundImage = Image.FromFile(iconfile)
            btn2AxisMarker1.Tag = Path.GetFileName(iconfile)
            btnSegmentedMarker1.BackgroundImage = Image.FromFile(iconfile)
            btnSegmentedMarker1.Tag = Path.GetFileName(iconfile)
            btnQuadrantMarker1.BackgroundImage = Image.FromFile(iconfile)
            btnQuadrantMarker1.Tag = Path.GetFileName(iconfile)
        ElseIf iconbuttonnumber = 2 Then
            btn2AxisMarker2.BackgroundImage = Image.FromFile(iconfile)
            btn2AxisMarker2.Tag = Path.GetFileName(iconfile)
            btnSegmentedMarker2.BackgroundImage = Image.FromFile(iconfile)
            btnSegmentedMarker2.Tag = Path.GetFileName(iconfile)
            btnQuadrantMarker2.BackgroundImage = Image.FromFile(iconfile)
            btnQuadrantMarker2.Tag = Path.GetFileName(iconfile)
        ElseIf iconbuttonnumber = 3 Then
            btn2AxisMarker3.BackgroundImage = Image.FromFile(iconfile)
            btn2AxisMarker3.Tag = Path.GetFileName(iconfile)
            btnsegmentedMarker3.BackgroundImage = Image.FromFile(iconfile)
            btnsegmentedMarker3.Tag = Path.GetFileName(iconfile)
            ' Both third segmented buttons get the icon, so whichever layout is shown displays it.
            btnsegmentedMarker3_2.BackgroundImage = Image.FromFile(iconfile)
            btnsegmentedMarker3_2.Tag = Path.GetFileName(iconfile)
            btnQuadrantMarker3.BackgroundImage = Image.FromFile(iconfile)
            btnQuadrantMarker3.Tag = Path.GetFileName(iconfile)
        ElseIf iconbuttonnumber = 4 Then
            btn2AxisMarker4.BackgroundImage = Image.FromFile(iconfile)
            btn2AxisMarker4.Tag = Path.GetFileName(iconfile)
            btnSegmentedMarker4.BackgroundImage = Image.FromFile(iconfile)
            btnSegmentedMarker4.Tag = Path.GetFileName(iconfile)
            btnQuadrantMarker4.BackgroundImage = Image.FromFile(iconfile)
            btnQuadrantMarker4.Tag = Path.GetFileName(iconfile)
        End If

    End Sub

    ''' <summary>
    ''' Bands shows segmented buttons 1, 2 and 3; quadrants shows 1, 2, 3_2 and 4. Any other value
    ''' leaves visibility as it is.
    ''' </summary>
    Public Sub SetSegmentMarkerType(ByVal type As String)
        If type = "bands" Then

            btnsegmentedMarker3.Show()
            btnsegmentedMarker3_2.Hide()
            btnSegmentedMarker4.Hide()

        ElseIf type = "quadrants" Then


            btnsegmentedMarker3.Hide()
            btnsegmentedMarker3_2.Show()
            btnSegmentedMarker4.Show()

        End If
    End Sub

    Private Sub txtVertical_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSegmentedVertical.TextChanged, txt2AxisVertical.TextChanged, txtQuadrant1.TextChanged
        Dim isempty As Boolean = False

        'Determine if the textbox is "empty"
        If Strings.Right(txtSegmentedVertical.Text, 5) = "@@glg" Then
            txtSegmentedVertical.Text = Strings.Left(txtSegmentedVertical.Text, Len(txtSegmentedVertical.Text) - 5)
            isempty = True
        ElseIf Strings.Right(txt2AxisVertical.Text, 5) = "@@glg" Then
            txt2AxisVertical.Text = Strings.Left(txt2AxisVertical.Text, Len(txt2AxisVertical.Text) - 5)
            isempty = True
        ElseIf Strings.Right(txtQuadrant1.Text, 5) = "@@glg" Then
            txtQuadrant1.Text = Strings.Left(txtQuadrant1.Text, Len(txtQuadrant1.Text) - 5)
            isempty = True
        End If

        'If the text box is empty, then show the dialog to change to a glg
        If isempty = True Then
            glgstr = f_InputBox("glg", "glg", glgstr, "")
        End If

    End Sub

    Private Sub pnlSegmented_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlSegmented.Paint

    End Sub

End Class
