Namespace My.Resources

    ''' <summary>Looks up the add-in's localized strings in MmAnalyticViewsAddIn.resx.</summary>
    Friend Class MmAnalyticViewsAddIn

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Elnerex.MmAnalyticViewsAddIn.MmAnalyticViewsAddIn", GetType(MmAnalyticViewsAddIn).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property EditTemplate() As String
            Get
                Return ResourceManager.GetString("EditTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MAError() As String
            Get
                Return ResourceManager.GetString("MAError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NameExists() As String
            Get
                Return ResourceManager.GetString("NameExists", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NewTemplate() As String
            Get
                Return ResourceManager.GetString("NewTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SelectTemplate() As String
            Get
                Return ResourceManager.GetString("SelectTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateNamePrompt() As String
            Get
                Return ResourceManager.GetString("TemplateNamePrompt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TitleAnalysisViewCreated() As String
            Get
                Return ResourceManager.GetString("TitleAnalysisViewCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TitleAnalysisWindow() As String
            Get
                Return ResourceManager.GetString("TitleAnalysisWindow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TitleDeleteView() As String
            Get
                Return ResourceManager.GetString("TitleDeleteView", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TitleSaveAsTemplate() As String
            Get
                Return ResourceManager.GetString("TitleSaveAsTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnApplyMarkers() As String
            Get
                Return ResourceManager.GetString("btnApplyMarkers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnCancel() As String
            Get
                Return ResourceManager.GetString("btnCancel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnClose() As String
            Get
                Return ResourceManager.GetString("btnClose", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnConfigure() As String
            Get
                Return ResourceManager.GetString("btnConfigure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnDelete() As String
            Get
                Return ResourceManager.GetString("btnDelete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnDone() As String
            Get
                Return ResourceManager.GetString("btnDone", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnManageTemplates() As String
            Get
                Return ResourceManager.GetString("btnManageTemplates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnMoveTopicintoview() As String
            Get
                Return ResourceManager.GetString("btnMoveTopicintoview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnNewViewFromTemplate() As String
            Get
                Return ResourceManager.GetString("btnNewViewFromTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnSave() As String
            Get
                Return ResourceManager.GetString("btnSave", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property btnSaveAsTemplate() As String
            Get
                Return ResourceManager.GetString("btnSaveAsTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property dlgConfirm2() As String
            Get
                Return ResourceManager.GetString("dlgConfirm2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property dlgConfirm2_2() As String
            Get
                Return ResourceManager.GetString("dlgConfirm2_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property dlgInfo1() As String
            Get
                Return ResourceManager.GetString("dlgInfo1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property dlginfo2() As String
            Get
                Return ResourceManager.GetString("dlginfo2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property errBounds() As String
            Get
                Return ResourceManager.GetString("errBounds", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property errIndex() As String
            Get
                Return ResourceManager.GetString("errIndex", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property errMode() As String
            Get
                Return ResourceManager.GetString("errMode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property errTemplate() As String
            Get
                Return ResourceManager.GetString("errTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property errTopicIndex() As String
            Get
                Return ResourceManager.GetString("errTopicIndex", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property errTopicStatus() As String
            Get
                Return ResourceManager.GetString("errTopicStatus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property errTopicView() As String
            Get
                Return ResourceManager.GetString("errTopicView", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property errType() As String
            Get
                Return ResourceManager.GetString("errType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property errViewIndex() As String
            Get
                Return ResourceManager.GetString("errViewIndex", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property fileLocal() As String
            Get
                Return ResourceManager.GetString("fileLocal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property fileViews() As String
            Get
                Return ResourceManager.GetString("fileViews", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property glgFileName() As String
            Get
                Return ResourceManager.GetString("glgFileName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property img2axis() As String
            Get
                Return ResourceManager.GetString("img2axis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgArrowDown() As String
            Get
                Return ResourceManager.GetString("imgArrowDown", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgArrowLeft() As String
            Get
                Return ResourceManager.GetString("imgArrowLeft", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgArrowRight() As String
            Get
                Return ResourceManager.GetString("imgArrowRight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgArrowUp() As String
            Get
                Return ResourceManager.GetString("imgArrowUp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgLabelQuadrant() As String
            Get
                Return ResourceManager.GetString("imgLabelQuadrant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgNoimage() As String
            Get
                Return ResourceManager.GetString("imgNoimage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgShowMarkers() As String
            Get
                Return ResourceManager.GetString("imgShowMarkers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgcopy() As String
            Get
                Return ResourceManager.GetString("imgcopy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgedit() As String
            Get
                Return ResourceManager.GetString("imgedit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgleft() As String
            Get
                Return ResourceManager.GetString("imgleft", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgminus() As String
            Get
                Return ResourceManager.GetString("imgminus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgplus() As String
            Get
                Return ResourceManager.GetString("imgplus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgquadrants() As String
            Get
                Return ResourceManager.GetString("imgquadrants", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imgsegmented() As String
            Get
                Return ResourceManager.GetString("imgsegmented", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblArrow() As String
            Get
                Return ResourceManager.GetString("lblArrow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblHorizontalAxis() As String
            Get
                Return ResourceManager.GetString("lblHorizontalAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblMarkers() As String
            Get
                Return ResourceManager.GetString("lblMarkers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblPrimary() As String
            Get
                Return ResourceManager.GetString("lblPrimary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblQuadrants() As String
            Get
                Return ResourceManager.GetString("lblQuadrants", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblQuadrants1() As String
            Get
                Return ResourceManager.GetString("lblQuadrants1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblQuadrants2() As String
            Get
                Return ResourceManager.GetString("lblQuadrants2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblQuadrants3() As String
            Get
                Return ResourceManager.GetString("lblQuadrants3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblQuadrants4() As String
            Get
                Return ResourceManager.GetString("lblQuadrants4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblSecondary() As String
            Get
                Return ResourceManager.GetString("lblSecondary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblShowMarkerControls() As String
            Get
                Return ResourceManager.GetString("lblShowMarkerControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblTemplateName() As String
            Get
                Return ResourceManager.GetString("lblTemplateName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblTemplates() As String
            Get
                Return ResourceManager.GetString("lblTemplates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblUnsortedTopics() As String
            Get
                Return ResourceManager.GetString("lblUnsortedTopics", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblVerticalAxis() As String
            Get
                Return ResourceManager.GetString("lblVerticalAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblViewName() As String
            Get
                Return ResourceManager.GetString("lblViewName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblViewTemplate() As String
            Get
                Return ResourceManager.GetString("lblViewTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property lblViewType() As String
            Get
                Return ResourceManager.GetString("lblViewType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property newanalyticstopic() As String
            Get
                Return ResourceManager.GetString("newanalyticstopic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property newtopicname() As String
            Get
                Return ResourceManager.GetString("newtopicname", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property newviewname() As String
            Get
                Return ResourceManager.GetString("newviewname", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property rdo2Axis() As String
            Get
                Return ResourceManager.GetString("rdo2Axis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property rdoBands() As String
            Get
                Return ResourceManager.GetString("rdoBands", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property rdoQuadrants() As String
            Get
                Return ResourceManager.GetString("rdoQuadrants", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property rdoSegmented() As String
            Get
                Return ResourceManager.GetString("rdoSegmented", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property rdoSetsHighPriority() As String
            Get
                Return ResourceManager.GetString("rdoSetsHighPriority", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property titleConfigure() As String
            Get
                Return ResourceManager.GetString("titleConfigure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property titleDeleteTemplate() As String
            Get
                Return ResourceManager.GetString("titleDeleteTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property titleTemplates() As String
            Get
                Return ResourceManager.GetString("titleTemplates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttip2axis() As String
            Get
                Return ResourceManager.GetString("ttip2axis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipAddTopic() As String
            Get
                Return ResourceManager.GetString("ttipAddTopic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipAddView() As String
            Get
                Return ResourceManager.GetString("ttipAddView", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipApplyMarkers() As String
            Get
                Return ResourceManager.GetString("ttipApplyMarkers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipChangeMarker() As String
            Get
                Return ResourceManager.GetString("ttipChangeMarker", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipChangeMarkers() As String
            Get
                Return ResourceManager.GetString("ttipChangeMarkers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipCloseConfig() As String
            Get
                Return ResourceManager.GetString("ttipCloseConfig", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipCloseTemplate() As String
            Get
                Return ResourceManager.GetString("ttipCloseTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipCloseWindow() As String
            Get
                Return ResourceManager.GetString("ttipCloseWindow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipConfigure() As String
            Get
                Return ResourceManager.GetString("ttipConfigure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipCopyClipboard() As String
            Get
                Return ResourceManager.GetString("ttipCopyClipboard", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipCreateTemplate() As String
            Get
                Return ResourceManager.GetString("ttipCreateTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipDelete() As String
            Get
                Return ResourceManager.GetString("ttipDelete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipDeleteTemplate() As String
            Get
                Return ResourceManager.GetString("ttipDeleteTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipEditTemplate() As String
            Get
                Return ResourceManager.GetString("ttipEditTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipHorizDirection() As String
            Get
                Return ResourceManager.GetString("ttipHorizDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipManageTemplates() As String
            Get
                Return ResourceManager.GetString("ttipManageTemplates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipMarkerInfo() As String
            Get
                Return ResourceManager.GetString("ttipMarkerInfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipMoveTopicstoMatrix() As String
            Get
                Return ResourceManager.GetString("ttipMoveTopicstoMatrix", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipNewViewFromTemplate() As String
            Get
                Return ResourceManager.GetString("ttipNewViewFromTemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipQuadrant() As String
            Get
                Return ResourceManager.GetString("ttipQuadrant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipRemoveTopic() As String
            Get
                Return ResourceManager.GetString("ttipRemoveTopic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipSaveAstemplate() As String
            Get
                Return ResourceManager.GetString("ttipSaveAstemplate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipSegmented() As String
            Get
                Return ResourceManager.GetString("ttipSegmented", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ttipVertDirection() As String
            Get
                Return ResourceManager.GetString("ttipVertDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property xmlcomment() As String
            Get
                Return ResourceManager.GetString("xmlcomment", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
