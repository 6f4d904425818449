Imports System.Runtime.InteropServices
Imports Elnerex.MindManager.Interop

#Region "Read me for Add-in installation and setup information."
' When run, the Add-in wizard prepared the registry for the Add-in.
' At a later time, if the Add-in becomes unavailable for reasons such as:
'   1) You moved this project to a computer other than which is was originally created on.
'   2) You chose 'Yes' when presented with a message asking if you wish to remove the Add-in.
'   3) Registry corruption.
' you will need to re-register the Add-in by building the MmAnalyticViewsAddInSetup project, 
' right click the project in the Solution Explorer, then choose install.
#End Region

<GuidAttribute("23ECAFCC-4F3F-4533-8437-02D47F92841A"), ProgIdAttribute("Elnerex.MmAnalyticViewsAddIn.3")> _
Public Class Connect

	Implements Extensibility.IDTExtensibility2

	Dim startTime As Date = Now
	Dim currentedition As MmEdition

	Dim o_addInInstance As Object


	#Region " AddCommands - Commands/Button "

	''' <summary>
	''' The New New Command is called by the ribbon.
	''' </summary>
	Private WithEvents NewCommand As Command
	Private WithEvents AddCommand As Command
	Private WithEvents ViewCommand As Command
	Private WithEvents ManageTemplatesCommand As Command
	Private WithEvents NoSavedViewsCommand As Command

	Private WithEvents ViewCommand0 As Command
	Private WithEvents ViewCommand1 As Command
	Private WithEvents ViewCommand2 As Command
	Private WithEvents ViewCommand3 As Command
	Private WithEvents ViewCommand4 As Command
	Private WithEvents ViewCommand5 As Command
	Private WithEvents ViewCommand6 As Command
	Private WithEvents ViewCommand7 As Command
	Private WithEvents ViewCommand8 As Command
	Private WithEvents ViewCommand9 As Command
	Private WithEvents ViewCommand10 As Command
	Private WithEvents ViewCommand11 As Command
	Private WithEvents ViewCommand12 As Command
	Private WithEvents ViewCommand13 As Command
	Private WithEvents ViewCommand14 As Command
	Private WithEvents ViewCommand15 As Command
	Private WithEvents ViewCommand16 As Command
	Private WithEvents ViewCommand17 As Command
	Private WithEvents ViewCommand18 As Command
	Private WithEvents ViewCommand19 As Command

	Private WithEvents AddCommand0 As Command
	Private WithEvents AddCommand1 As Command
	Private WithEvents AddCommand2 As Command
	Private WithEvents AddCommand3 As Command
	Private WithEvents AddCommand4 As Command
	Private WithEvents AddCommand5 As Command
	Private WithEvents AddCommand6 As Command
	Private WithEvents AddCommand7 As Command
	Private WithEvents AddCommand8 As Command
	Private WithEvents AddCommand9 As Command
	Private WithEvents AddCommand10 As Command
	Private WithEvents AddCommand11 As Command
	Private WithEvents AddCommand12 As Command
	Private WithEvents AddCommand13 As Command
	Private WithEvents AddCommand14 As Command
	Private WithEvents AddCommand15 As Command
	Private WithEvents AddCommand16 As Command
	Private WithEvents AddCommand17 As Command
	Private WithEvents AddCommand18 As Command
	Private WithEvents AddCommand19 As Command

	''' <summary>
	''' Shared by the UpdateState handlers and the refresh routines. Each of them reloads it, so
	''' it reflects whichever ran last.
	''' </summary>
	Private viewscount As Integer = 0

	''' <summary>
	''' Provide the event handler for this Add-in. Use this to hook into MindManager
	''' events that can aid functionality for this Add-in.
	''' </summary>
	Protected WithEvents eventHandler As MindManager.Interop.Event = Nothing

	#End Region

	#Region " AddRibbon Intgration Elements - Ribbon Groups/Buttons "

	''' <summary>
	''' Ribbon interface objects.
	''' </summary>
	Private mmribbongroup As RibbonGroup
	Private NewRibbonButton As Control
	Private ViewRibbonButton As Control
	Private AddRibbonButton As Control
	''' <summary>
	''' Indexes 0 to 19 are filled, one per drop-down command.
	''' </summary>
	Private ViewCommandbutton(20) As Control
	Private AddCommandButton(20) As Control

	#End Region

	''' <summary>
	''' Source of all captions; ViewRead(i) is called only for i below the count ViewsLoad
	''' returned.
	''' </summary>
	Private views As New mdlViewData

	''' <summary>
	''' Stays Nothing until a Professional-edition connection creates it.
	''' </summary>
	Private mform As MainForm = Nothing

	' set/get language for dialoges
	Private Sub p_SetLanguage()
		' The host language is read on the first call and kept for the life of this instance,
		' so a later language change in the host is not picked up until reload. Only a
		' non-empty reply is cached, so an empty one is read again on the next call.
		Static sCurrentLanguage As String = ""
		If sCurrentLanguage.Length = 0 Then sCurrentLanguage = m_ApplicationObject.MindManagerLanguage
		' CurrentUICulture applies to the calling thread only, so this runs on each command
		' path right before the form is shown, so that resource lookups for the dialog use the
		' host language. The CultureInfo constructor throws if the name is not a known
		' culture.
		System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(sCurrentLanguage)
	End Sub

	#Region " Connection Methods "

	''' <summary>
	''' Implements the OnDisconnection method of the IDTExtensibility2 interface.
	''' Indicates that the Add-in is being unloaded from the host application.
	''' Do any required cleanup and release references.
	''' </summary>
	''' <param name='RemoveMode'>Describes how the Add-in is being unloaded.</param>
	''' <param name='custom'></param>
	''' <remarks></remarks>
	Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

		' Commands, ribbon controls, form and event handler are made only for the Professional
		' edition in OnConnection, so other editions only drop the application and add-in
		' references here. currentedition holds the value read at connection, so both methods
		' take the same path.
		If Not currentedition = MmEdition.mmEdition14Professional Then
			setMMapp(Nothing, Nothing)
			m_ApplicationObject = Nothing
			o_addInInstance = Nothing
			GC.Collect()
			Exit Sub
		End If

		' Every release below expects the field to have been set by OnConnection; all of them
		' are set together on the Professional path.
		Marshal.ReleaseComObject(NewCommand)
		Marshal.ReleaseComObject(ViewCommand)
		Marshal.ReleaseComObject(AddCommand)

		Marshal.ReleaseComObject(ManageTemplatesCommand)
		Marshal.ReleaseComObject(NoSavedViewsCommand)

		Marshal.ReleaseComObject(ViewCommand0)
		Marshal.ReleaseComObject(ViewCommand1)
		Marshal.ReleaseComObject(ViewCommand2)
		Marshal.ReleaseComObject(ViewCommand3)
		Marshal.ReleaseComObject(ViewCommand4)
		Marshal.ReleaseComObject(ViewCommand5)
		Marshal.ReleaseComObject(ViewCommand6)
		Marshal.ReleaseComObject(ViewCommand7)
		Marshal.ReleaseComObject(ViewCommand8)
		Marshal.ReleaseComObject(ViewCommand9)
		Marshal.ReleaseComObject(ViewCommand10)
		Marshal.ReleaseComObject(ViewCommand11)
		Marshal.ReleaseComObject(ViewCommand12)
		Marshal.ReleaseComObject(ViewCommand13)
		Marshal.ReleaseComObject(ViewCommand14)
		Marshal.ReleaseComObject(ViewCommand15)
		Marshal.ReleaseComObject(ViewCommand16)
		Marshal.ReleaseComObject(ViewCommand17)
		Marshal.ReleaseComObject(ViewCommand18)
		Marshal.ReleaseComObject(ViewCommand19)

		Marshal.ReleaseComObject(AddCommand0)
		Marshal.ReleaseComObject(AddCommand1)
		Marshal.ReleaseComObject(AddCommand2)
		Marshal.ReleaseComObject(AddCommand3)
		Marshal.ReleaseComObject(AddCommand4)
		Marshal.ReleaseComObject(AddCommand5)
		Marshal.ReleaseComObject(AddCommand6)
		Marshal.ReleaseComObject(AddCommand7)
		Marshal.ReleaseComObject(AddCommand8)
		Marshal.ReleaseComObject(AddCommand9)
		Marshal.ReleaseComObject(AddCommand10)
		Marshal.ReleaseComObject(AddCommand11)
		Marshal.ReleaseComObject(AddCommand12)
		Marshal.ReleaseComObject(AddCommand13)
		Marshal.ReleaseComObject(AddCommand14)
		Marshal.ReleaseComObject(AddCommand15)
		Marshal.ReleaseComObject(AddCommand16)
		Marshal.ReleaseComObject(AddCommand17)
		Marshal.ReleaseComObject(AddCommand18)
		Marshal.ReleaseComObject(AddCommand19)

		Marshal.ReleaseComObject(eventHandler)

		' The form is torn down before the ribbon controls are deleted and before setMMapp
		' clears the application, in this order.
		If Not mform Is Nothing Then
			mform.Destroy()
			mform.Dispose()
			mform = Nothing
		End If

		o_addInInstance = Nothing

		' Buttons are deleted before the group that holds them.
		NewRibbonButton.Delete()
		NewRibbonButton = Nothing

		ViewRibbonButton.Delete()
		ViewRibbonButton = Nothing

		AddRibbonButton.Delete()
		AddRibbonButton = Nothing

		mmribbongroup.Delete()
		mmribbongroup = Nothing

		setMMapp(Nothing, Nothing)

		GC.Collect()

	End Sub

	''' <summary>
	''' Implements the OnConnection method of the IDTExtensibility2 interface.
	''' Receives notification that the Add-in is being loaded.
	''' </summary>
	''' <param name='application'>Root object of the host application.</param>
	''' <param name='connectMode'>Describes how the Add-in is being loaded.</param>
	''' <param name='addInInst'>Object representing this Add-in.</param>
	''' <param name='custom'></param>
	''' <remarks></remarks>
	Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection

		' Reset on each connection.
		startTime = Now
		p_Trace("OnConnection() started")

		o_addInInstance = addInInst

		' Must come before p_SetLanguage and the edition read, which both go through
		' m_ApplicationObject.
		setMMapp(application, Nothing)

		' set/get language for dialoges
		p_SetLanguage()

		' Kept so OnDisconnection can tell which setup path ran.
		currentedition = m_ApplicationObject.Edition
		' Other editions get no ribbon group, commands, form or event handler, so none of the
		' handlers below can fire for them.
		If Not currentedition = MmEdition.mmEdition14Professional Then
			Exit Sub
		End If

		'****************************************************************************************************************************
		' CREATE THE CONTROL OBJECTS
		' Place our commands and created ribbon button(s) into the ribbon.
		' to avoid name collision,
		' after closing MM3 the rest is not removed from rubbon .. 
		' so need analyse if item exsts before create it
		'****************************************************************************************************************************

		mmribbongroup = m_ApplicationObject.Ribbon.Tabs(5).Groups.Add(3, My.Resources.DisplayName, "http://www.elnerex.com/MindManager/Ribbon/2007/AnalasysGroup", mdlMapAPI.MAGetImagePath(My.Resources.mmCommand3Image, False))

		' A leftover control named "analytics" in the group is deleted before the buttons are
		' added. A returned index of 0 or less is taken as not found.
		Dim itm As Integer = mmribbongroup.GroupControls.FindByName("analytics")
		If itm > 0 Then mmribbongroup.GroupControls.Item(itm).Delete()

		' Add MMAV commands to a ribbon group and set up hotkeys.

		NewCommand = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		' Caption and tooltip each hold two parts joined by a line feed; for the caption the
		' second part comes from a key-tip resource.
		NewCommand.Caption = My.Resources.mmCommand & vbLf & My.Resources.mmCommandNewKeyTip
		NewCommand.ToolTip = My.Resources.ttconnect1 & vbLf & My.Resources.mmCommand
		NewCommand.ImagePath = MAGetImagePath(My.Resources.mmCommand1Image, True)
		NewCommand.LargeImagePath = MAGetImagePath(My.Resources.mmCommand1Image, False)

		AddCommand = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand.Caption = My.Resources.mmCommand2 & vbLf & My.Resources.mmCommandAddKeyTip
		AddCommand.ToolTip = My.Resources.ttconnect3 & vbLf & My.Resources.mmCommand2
		AddCommand.ImagePath = MAGetImagePath(My.Resources.mmCommand2Image, True)
		AddCommand.LargeImagePath = MAGetImagePath(My.Resources.mmCommand2Image, False)

		ViewCommand = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand.Caption = My.Resources.mmCommand3 & vbLf & My.Resources.mmCommandViewKeyTip
		ViewCommand.ToolTip = My.Resources.ttconnect2 & vbLf & My.Resources.mmCommand3
		ViewCommand.ImagePath = MAGetImagePath(My.Resources.mmCommand3Image, True)
		ViewCommand.LargeImagePath = MAGetImagePath(My.Resources.mmCommand3Image, False)

		ManageTemplatesCommand = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ManageTemplatesCommand.Caption = My.Resources.mmCommand11
		ManageTemplatesCommand.ToolTip = My.Resources.ttconnect11

		NoSavedViewsCommand = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		NoSavedViewsCommand.Caption = My.Resources.mmCommand21
		NoSavedViewsCommand.ToolTip = My.Resources.ttconnect21

		' The 40 drop-down commands must exist before the buttons below bind to them.
		' CreateViewAddCommands sets captions only, while UpdateViewAddCommands also sets
		' VisibleInDynamicMenu, so both run.
		CreateViewAddCommands() ' Fill the dynamic menus for add and view
		UpdateViewAddCommands()

		' Add ribbon buttons to the group.
		NewRibbonButton = mmribbongroup.GroupControls.AddButton(NewCommand, 0)

		' Drop-down entry i runs ViewCommand i and opens saved view i. The slots end at 19, so
		' at most the first 20 saved views get an entry.
		ViewRibbonButton = mmribbongroup.GroupControls.AddTwoPartButton(ViewCommand, 0)
		ViewCommandbutton(0) = ViewRibbonButton.Controls.AddButton(ViewCommand0, 0)
		ViewCommandbutton(1) = ViewRibbonButton.Controls.AddButton(ViewCommand1, 0)
		ViewCommandbutton(2) = ViewRibbonButton.Controls.AddButton(ViewCommand2, 0)
		ViewCommandbutton(3) = ViewRibbonButton.Controls.AddButton(ViewCommand3, 0)
		ViewCommandbutton(4) = ViewRibbonButton.Controls.AddButton(ViewCommand4, 0)
		ViewCommandbutton(5) = ViewRibbonButton.Controls.AddButton(ViewCommand5, 0)
		ViewCommandbutton(6) = ViewRibbonButton.Controls.AddButton(ViewCommand6, 0)
		ViewCommandbutton(7) = ViewRibbonButton.Controls.AddButton(ViewCommand7, 0)
		ViewCommandbutton(8) = ViewRibbonButton.Controls.AddButton(ViewCommand8, 0)
		ViewCommandbutton(9) = ViewRibbonButton.Controls.AddButton(ViewCommand9, 0)
		ViewCommandbutton(10) = ViewRibbonButton.Controls.AddButton(ViewCommand10, 0)
		ViewCommandbutton(11) = ViewRibbonButton.Controls.AddButton(ViewCommand11, 0)
		ViewCommandbutton(12) = ViewRibbonButton.Controls.AddButton(ViewCommand12, 0)
		ViewCommandbutton(13) = ViewRibbonButton.Controls.AddButton(ViewCommand13, 0)
		ViewCommandbutton(14) = ViewRibbonButton.Controls.AddButton(ViewCommand14, 0)
		ViewCommandbutton(15) = ViewRibbonButton.Controls.AddButton(ViewCommand15, 0)
		ViewCommandbutton(16) = ViewRibbonButton.Controls.AddButton(ViewCommand16, 0)
		ViewCommandbutton(17) = ViewRibbonButton.Controls.AddButton(ViewCommand17, 0)
		ViewCommandbutton(18) = ViewRibbonButton.Controls.AddButton(ViewCommand18, 0)
		ViewCommandbutton(19) = ViewRibbonButton.Controls.AddButton(ViewCommand19, 0)

		' Same layout as the View button; entry i adds the topics of saved view i.
		AddRibbonButton = mmribbongroup.GroupControls.AddTwoPartButton(AddCommand, 0)
		AddCommandButton(0) = AddRibbonButton.Controls.AddButton(AddCommand0, 0)
		AddCommandButton(1) = AddRibbonButton.Controls.AddButton(AddCommand1, 0)
		AddCommandButton(2) = AddRibbonButton.Controls.AddButton(AddCommand2, 0)
		AddCommandButton(3) = AddRibbonButton.Controls.AddButton(AddCommand3, 0)
		AddCommandButton(4) = AddRibbonButton.Controls.AddButton(AddCommand4, 0)
		AddCommandButton(5) = AddRibbonButton.Controls.AddButton(AddCommand5, 0)
		AddCommandButton(6) = AddRibbonButton.Controls.AddButton(AddCommand6, 0)
		AddCommandButton(7) = AddRibbonButton.Controls.AddButton(AddCommand7, 0)
		AddCommandButton(8) = AddRibbonButton.Controls.AddButton(AddCommand8, 0)
		AddCommandButton(9) = AddRibbonButton.Controls.AddButton(AddCommand9, 0)
		AddCommandButton(10) = AddRibbonButton.Controls.AddButton(AddCommand10, 0)
		AddCommandButton(11) = AddRibbonButton.Controls.AddButton(AddCommand11, 0)
		AddCommandButton(12) = AddRibbonButton.Controls.AddButton(AddCommand12, 0)
		AddCommandButton(13) = AddRibbonButton.Controls.AddButton(AddCommand13, 0)
		AddCommandButton(14) = AddRibbonButton.Controls.AddButton(AddCommand14, 0)
		AddCommandButton(15) = AddRibbonButton.Controls.AddButton(AddCommand15, 0)
		AddCommandButton(16) = AddRibbonButton.Controls.AddButton(AddCommand16, 0)
		AddCommandButton(17) = AddRibbonButton.Controls.AddButton(AddCommand17, 0)
		AddCommandButton(18) = AddRibbonButton.Controls.AddButton(AddCommand18, 0)
		AddCommandButton(19) = AddRibbonButton.Controls.AddButton(AddCommand19, 0)

		' Place the dockable dialog into the application.
		If IsNothing(mform) Then mform = New MainForm()

		' Each value is one flag from the list in eventHandler_Fire: object modified 4, document
		' added 8, closed 64, activated 128, deactivated 256, selection changed 2048 and before
		' object deleted 524288. Or-ed together they give 526796.
		Dim myEventTypes As Integer = 4 Or 8 Or 64 Or 128 Or 256 Or 2048 Or 524288

		eventHandler = m_ApplicationObject.Events.AddDocumentEvent(myEventTypes, True, True, Nothing)

		p_Trace("OnConnection() finished")

	End Sub

	''' <summary>
	''' CommandBar Command Button UpdateState Event Handler
	''' Handles command button updates for Create, Add and View.
	''' </summary>
	''' <param name="enabled">Command Enabled/Disabled</param>
	''' <param name="checked">Command Checked/Unchecked</param>
	''' <remarks></remarks>
	Private Sub NewCommand_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles NewCommand.UpdateState

		' VB's And does not short-circuit, so MAIsEditable runs even when no window is open.
		With MAGetCurrentMap()
			enabled = m_ApplicationObject.Windows.Count > 0 And MAIsEditable()
		End With

	End Sub

	''' <summary>
	''' CommandBar Command Button UpdateState Event Handler
	''' Handles command button updates for Create, Add and View.
	''' </summary>
	''' <param name="enabled">Command Enabled/Disabled</param>
	''' <param name="checked">Command Checked/Unchecked</param>
	''' <remarks></remarks>
	Private Sub AddCommand_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles AddCommand.UpdateState

		Dim bIsEditable As Boolean = False
		' Reloads the saved views of the current map on every state query and overwrites the
		' shared viewscount. Add needs at least one view, an editable map and a selected
		' topic; all three calls always run, since And does not short-circuit.
		viewscount = views.ViewsLoad(MAGetCurrentMap())
		enabled = (viewscount > 0 And MAIsEditable() And MAHasTopicSelected())

	End Sub

	''' <summary>
	''' CommandBar Command Button UpdateState Event Handler
	''' Handles command button updates for Create, Add and View.
	''' </summary>
	''' <param name="enabled">Command Enabled/Disabled</param>
	''' <param name="checked">Command Checked/Unchecked</param>
	''' <remarks></remarks>
	Private Sub ViewCommand_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles ViewCommand.UpdateState

		MAGetCurrentMap()

		' View is enabled as soon as the map holds one saved view; editability is not required
		' for opening.
		viewscount = views.ViewsLoad(MAGetCurrentMap())
		enabled = (viewscount > 0)

	End Sub

	''' <summary>
	''' Drop-down entries are always enabled; entries without a view are hidden through
	''' VisibleInDynamicMenu in UpdateViewAddCommands instead.
	''' </summary>
	Private Sub ViewCommandX_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles _
				ViewCommand0.UpdateState, ViewCommand1.UpdateState, ViewCommand2.UpdateState, ViewCommand3.UpdateState, _
				ViewCommand4.UpdateState, ViewCommand5.UpdateState, ViewCommand6.UpdateState, ViewCommand7.UpdateState, _
				ViewCommand8.UpdateState, ViewCommand9.UpdateState, ViewCommand10.UpdateState, ViewCommand11.UpdateState, _
				ViewCommand12.UpdateState, ViewCommand13.UpdateState, ViewCommand14.UpdateState, ViewCommand15.UpdateState, _
				ViewCommand16.UpdateState, ViewCommand17.UpdateState, ViewCommand18.UpdateState, ViewCommand19.UpdateState

		enabled = True
	End Sub

	Private Sub ManageTemplatesCommand_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles ManageTemplatesCommand.UpdateState
		enabled = True
	End Sub

	Private Sub NoSavedViewsCommand_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles NoSavedViewsCommand.UpdateState
		enabled = True
	End Sub

	''' <summary>
	''' Despite its name this handles Execute, not UpdateState, of all 40 drop-down entries, so
	''' every click on an entry also reloads the views and rewrites captions and visibility,
	''' alongside the per-index click handler.
	''' </summary>
	Private Sub ViewAddCommandX_UpdateState() Handles _
	AddCommand0.Execute, AddCommand1.Execute, AddCommand2.Execute, AddCommand3.Execute, _
	AddCommand4.Execute, AddCommand5.Execute, AddCommand6.Execute, AddCommand7.Execute, _
	AddCommand8.Execute, AddCommand9.Execute, AddCommand10.Execute, AddCommand11.Execute, _
	AddCommand12.Execute, AddCommand13.Execute, AddCommand14.Execute, AddCommand15.Execute, _
	AddCommand16.Execute, AddCommand17.Execute, AddCommand18.Execute, AddCommand19.Execute, _
	ViewCommand0.Execute, ViewCommand1.Execute, ViewCommand2.Execute, ViewCommand3.Execute, _
	ViewCommand4.Execute, ViewCommand5.Execute, ViewCommand6.Execute, ViewCommand7.Execute, _
	ViewCommand8.Execute, ViewCommand9.Execute, ViewCommand10.Execute, ViewCommand11.Execute, _
	ViewCommand12.Execute, ViewCommand13.Execute, ViewCommand14.Execute, ViewCommand15.Execute, _
	ViewCommand16.Execute, ViewCommand17.Execute, ViewCommand18.Execute, ViewCommand19.Execute

		UpdateViewAddCommands()
	End Sub

	#End Region

	#Region "Command Execute Events"

	''' <summary>
	''' Add-in button for new launches.
	''' </summary>
	''' <remarks></remarks>
	Private Sub NewCommand_Click() Handles NewCommand.Execute

		p_SetLanguage()
		mform.Show()
		mform.MakeVisible()
		' -1 is passed where the other paths pass a saved-view index from 0 to 19.
		mform.InitAnalytics(-1, True)

	End Sub

	Private Sub ViewCommand_Click() Handles ViewCommand.Execute

		' The main part of View opens the first saved view, the same as ViewCommand0. It is
		' enabled only while viewscount is above 0.
		p_HandleViewCommand(0)

	End Sub

	Private Sub ViewCommand0Click() Handles ViewCommand0.Execute

		p_HandleViewCommand(0)

	End Sub

	Private Sub ViewCommand1Click() Handles ViewCommand1.Execute

		p_HandleViewCommand(1)

	End Sub

	Private Sub ViewCommand2Click() Handles ViewCommand2.Execute

		p_HandleViewCommand(2)

	End Sub

	Private Sub ViewCommand3Click() Handles ViewCommand3.Execute

		p_HandleViewCommand(3)

	End Sub

	Private Sub ViewCommand4Click() Handles ViewCommand4.Execute

		p_HandleViewCommand(4)

	End Sub

	Private Sub ViewCommand5Click() Handles ViewCommand5.Execute

		p_HandleViewCommand(5)

	End Sub

	Private Sub ViewCommand6Click() Handles ViewCommand6.Execute

		p_HandleViewCommand(6)

	End Sub

	Private Sub ViewCommand7Click() Handles ViewCommand7.Execute

		p_HandleViewCommand(7)

	End Sub

	Private Sub ViewCommand8Click() Handles ViewCommand8.Execute

		p_HandleViewCommand(8)

	End Sub

	Private Sub ViewCommand9Click() Handles ViewCommand9.Execute

		p_HandleViewCommand(9)

	End Sub

	Private Sub ViewCommand10Click() Handles ViewCommand10.Execute

		p_HandleViewCommand(10)

	End Sub

	Private Sub ViewCommand11Click() Handles ViewCommand11.Execute

		p_HandleViewCommand(11)

	End Sub

	Private Sub ViewCommand12Click() Handles ViewCommand12.Execute

		p_HandleViewCommand(12)

	End Sub

	Private Sub ViewCommand13Click() Handles ViewCommand13.Execute

		p_HandleViewCommand(13)

	End Sub

	Private Sub ViewCommand14Click() Handles ViewCommand14.Execute

		p_HandleViewCommand(14)

	End Sub

	Private Sub ViewCommand15Click() Handles ViewCommand15.Execute

		p_HandleViewCommand(15)

	End Sub

	Private Sub ViewCommand16Click() Handles ViewCommand16.Execute

		p_HandleViewCommand(16)

	End Sub

	Private Sub ViewCommand17Click() Handles ViewCommand17.Execute

		p_HandleViewCommand(17)

	End Sub

	Private Sub ViewCommand18Click() Handles ViewCommand18.Execute

		p_HandleViewCommand(18)

	End Sub

	Private Sub ViewCommand19Click() Handles ViewCommand19.Execute

		p_HandleViewCommand(19)

	End Sub

	''' <summary>
	''' i_ViewToShow is the position in the list ViewsLoad built, 0 to 19; False opens the view
	''' without adding topics.
	''' </summary>
	Private Sub p_HandleViewCommand(ByVal i_ViewToShow As Integer)
		p_HandleViewAddCommand(i_ViewToShow, False)
	End Sub

	''' <summary>
	''' Clicking the main part of Add runs nothing here; topics are added through its drop-down
	''' entries.
	''' </summary>
	Private Sub AddCommand_Click() Handles AddCommand.Execute

	End Sub

	Private Sub AddCommand0Click() Handles AddCommand0.Execute

		p_HandleAddCommand(0)

	End Sub

	Private Sub AddCommand1Click() Handles AddCommand1.Execute

		p_HandleAddCommand(1)

	End Sub

	Private Sub AddCommand2Click() Handles AddCommand2.Execute

		p_HandleAddCommand(2)

	End Sub

	Private Sub AddCommand3Click() Handles AddCommand3.Execute

		p_HandleAddCommand(3)

	End Sub

	Private Sub AddCommand4Click() Handles AddCommand4.Execute

		p_HandleAddCommand(4)

	End Sub

	Private Sub AddCommand5Click() Handles AddCommand5.Execute

		p_HandleAddCommand(5)

	End Sub

	Private Sub AddCommand6Click() Handles AddCommand6.Execute

		p_HandleAddCommand(6)

	End Sub

	Private Sub AddCommand7Click() Handles AddCommand7.Execute

		p_HandleAddCommand(7)

	End Sub

	Private Sub AddCommand8Click() Handles AddCommand8.Execute

		p_HandleAddCommand(8)

	End Sub

	Private Sub AddCommand9Click() Handles AddCommand9.Execute

		p_HandleAddCommand(9)

	End Sub

	Private Sub AddCommand10Click() Handles AddCommand10.Execute

		p_HandleAddCommand(10)

	End Sub

	Private Sub AddCommand11Click() Handles AddCommand11.Execute

		p_HandleAddCommand(11)

	End Sub

	Private Sub AddCommand12Click() Handles AddCommand12.Execute

		p_HandleAddCommand(12)

	End Sub

	Private Sub AddCommand13Click() Handles AddCommand13.Execute

		p_HandleAddCommand(13)

	End Sub

	Private Sub AddCommand14Click() Handles AddCommand14.Execute

		p_HandleAddCommand(14)

	End Sub

	Private Sub AddCommand15Click() Handles AddCommand15.Execute

		p_HandleAddCommand(15)

	End Sub

	Private Sub AddCommand16Click() Handles AddCommand16.Execute

		p_HandleAddCommand(16)

	End Sub

	Private Sub AddCommand17Click() Handles AddCommand17.Execute

		p_HandleAddCommand(17)

	End Sub

	Private Sub AddCommand18Click() Handles AddCommand18.Execute

		p_HandleAddCommand(18)

	End Sub

	Private Sub AddCommand19Click() Handles AddCommand19.Execute

		p_HandleAddCommand(19)

	End Sub

	Private Sub p_HandleAddCommand(ByVal i_ViewToShow As Integer)

		p_HandleViewAddCommand(i_ViewToShow, True)

	End Sub

	''' <summary>
	''' The language is set before Show so the form's texts use it. mform exists whenever these
	''' commands exist, because both are made only on the Professional path.
	''' </summary>
	Private Sub p_HandleViewAddCommand(ByVal i_ViewToShow As Integer, ByVal b_AddTopics As Boolean)

		p_SetLanguage()

		mform.Show()
		mform.MakeVisible()
		mform.InitAnalytics(i_ViewToShow, b_AddTopics)

	End Sub

	#End Region

	#Region "IDTExtensibility2 Implementation"

	''' <summary>
	''' Occurs immediately before MindManager is shut down. You can return control to MindManager after this event to cancel the unload of the MindManager application.
	''' Note: This event does not fire when the user terminates MindManager using the CTRL+ALT+DEL key combination and may not be fired when the Windows operating system is shut down.
	''' </summary>
	''' <param name="custom">Argument Array.</param>
	''' <remarks></remarks>
	Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
		' Nothing is being done here in the Add-in.
	End Sub

	''' <summary>
	''' Occurs when the collection of Add-ins changes.
	''' </summary>
	''' <param name="custom">Argument Array.</param>
	''' <remarks></remarks>
	Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
		' Nothing is being done here in the Add-in.
	End Sub

	''' <summary>
	''' Occurs after MindManager has completed its startup sequence.
	''' </summary>
	''' <param name="custom">Argument Array.</param>
	''' <remarks></remarks>
	Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
		' Nothing is being done here in the Add-in.
	End Sub

	#End Region

	#Region "Add Command Group Helper Methods"

	''' <summary>
	''' Creates Add Commands for Views.
	''' </summary>
	''' <remarks>When the add-in is run the the first time it should create any commands 
	''' this add-in will use (When a command has been deleted, it is no longer available to 
	''' be re-created.)
	''' </remarks>
	Private Sub CreateViewAddCommands()

		' The True result goes to ImagePath and the False result to LargeImagePath, as for the
		' main buttons. One pair serves all 20 View entries.
		Dim mmibutton_1 As String = MAGetImagePath(My.Resources.mmCommand3Image, False)
		Dim mmibutton_c1 As String = MAGetImagePath(My.Resources.mmCommand3Image, True)

		' Each Commands.Add takes the next id, so the View entries get 6 to 25 and must stay
		' created before the Add entries.
		ViewCommand0 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand0.ImagePath = mmibutton_c1
		ViewCommand0.LargeImagePath = mmibutton_1
		' Set on each drop-down command, whose Caption is rewritten at run time.
		ViewCommand0.Mutable = True
		ViewCommand1 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand1.ImagePath = mmibutton_c1
		ViewCommand1.LargeImagePath = mmibutton_1
		ViewCommand1.Mutable = True
		ViewCommand2 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand2.ImagePath = mmibutton_c1
		ViewCommand2.LargeImagePath = mmibutton_1
		ViewCommand2.Mutable = True
		ViewCommand3 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand3.ImagePath = mmibutton_c1
		ViewCommand3.LargeImagePath = mmibutton_1
		ViewCommand3.Mutable = True
		ViewCommand4 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand4.ImagePath = mmibutton_c1
		ViewCommand4.LargeImagePath = mmibutton_1
		ViewCommand4.Mutable = True
		ViewCommand5 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand5.ImagePath = mmibutton_c1
		ViewCommand5.LargeImagePath = mmibutton_1
		ViewCommand5.Mutable = True
		ViewCommand6 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand6.ImagePath = mmibutton_c1
		ViewCommand6.LargeImagePath = mmibutton_1
		ViewCommand6.Mutable = True
		ViewCommand7 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand7.ImagePath = mmibutton_c1
		ViewCommand7.LargeImagePath = mmibutton_1
		ViewCommand7.Mutable = True
		ViewCommand8 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand8.ImagePath = mmibutton_c1
		ViewCommand8.LargeImagePath = mmibutton_1
		ViewCommand8.Mutable = True
		ViewCommand9 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand9.ImagePath = mmibutton_c1
		ViewCommand9.LargeImagePath = mmibutton_1
		ViewCommand9.Mutable = True
		ViewCommand10 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand10.ImagePath = mmibutton_c1
		ViewCommand10.LargeImagePath = mmibutton_1
		ViewCommand10.Mutable = True
		ViewCommand11 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand11.ImagePath = mmibutton_c1
		ViewCommand11.LargeImagePath = mmibutton_1
		ViewCommand11.Mutable = True
		ViewCommand12 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand12.ImagePath = mmibutton_c1
		ViewCommand12.LargeImagePath = mmibutton_1
		ViewCommand12.Mutable = True
		ViewCommand13 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand13.ImagePath = mmibutton_c1
		ViewCommand13.LargeImagePath = mmibutton_1
		ViewCommand13.Mutable = True
		ViewCommand14 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand14.ImagePath = mmibutton_c1
		ViewCommand14.LargeImagePath = mmibutton_1
		ViewCommand14.Mutable = True
		ViewCommand15 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand15.ImagePath = mmibutton_c1
		ViewCommand15.LargeImagePath = mmibutton_1
		ViewCommand15.Mutable = True
		ViewCommand16 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand16.ImagePath = mmibutton_c1
		ViewCommand16.LargeImagePath = mmibutton_1
		ViewCommand16.Mutable = True
		ViewCommand17 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand17.ImagePath = mmibutton_c1
		ViewCommand17.LargeImagePath = mmibutton_1
		ViewCommand17.Mutable = True
		ViewCommand18 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand18.ImagePath = mmibutton_c1
		ViewCommand18.LargeImagePath = mmibutton_1
		ViewCommand18.Mutable = True
		ViewCommand19 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		ViewCommand19.ImagePath = mmibutton_c1
		ViewCommand19.LargeImagePath = mmibutton_1
		ViewCommand19.Mutable = True


		' The same two variables are reused for the Add entries' image.
		mmibutton_1 = MAGetImagePath(My.Resources.mmCommand2Image, False)
		mmibutton_c1 = MAGetImagePath(My.Resources.mmCommand2Image, True)

		AddCommand0 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand0.ImagePath = mmibutton_c1
		AddCommand0.LargeImagePath = mmibutton_1
		AddCommand0.Mutable = True
		AddCommand1 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand1.ImagePath = mmibutton_c1
		AddCommand1.LargeImagePath = mmibutton_1
		AddCommand1.Mutable = True
		AddCommand2 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand2.ImagePath = mmibutton_c1
		AddCommand2.LargeImagePath = mmibutton_1
		AddCommand2.Mutable = True
		AddCommand3 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand3.ImagePath = mmibutton_c1
		AddCommand3.LargeImagePath = mmibutton_1
		AddCommand3.Mutable = True
		AddCommand4 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand4.ImagePath = mmibutton_c1
		AddCommand4.LargeImagePath = mmibutton_1
		AddCommand4.Mutable = True
		AddCommand5 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand5.ImagePath = mmibutton_c1
		AddCommand5.LargeImagePath = mmibutton_1
		AddCommand5.Mutable = True
		AddCommand6 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand6.ImagePath = mmibutton_c1
		AddCommand6.LargeImagePath = mmibutton_1
		AddCommand6.Mutable = True
		AddCommand7 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand7.ImagePath = mmibutton_c1
		AddCommand7.LargeImagePath = mmibutton_1
		AddCommand7.Mutable = True
		AddCommand8 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand8.ImagePath = mmibutton_c1
		AddCommand8.LargeImagePath = mmibutton_1
		AddCommand8.Mutable = True
		AddCommand9 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand9.ImagePath = mmibutton_c1
		AddCommand9.LargeImagePath = mmibutton_1
		AddCommand9.Mutable = True
		AddCommand10 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand10.ImagePath = mmibutton_c1
		AddCommand10.LargeImagePath = mmibutton_1
		AddCommand10.Mutable = True
		AddCommand11 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand11.ImagePath = mmibutton_c1
		AddCommand11.LargeImagePath = mmibutton_1
		AddCommand11.Mutable = True
		AddCommand12 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand12.ImagePath = mmibutton_c1
		AddCommand12.LargeImagePath = mmibutton_1
		AddCommand12.Mutable = True
		AddCommand13 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand13.ImagePath = mmibutton_c1
		AddCommand13.LargeImagePath = mmibutton_1
		AddCommand13.Mutable = True
		AddCommand14 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand14.ImagePath = mmibutton_c1
		AddCommand14.LargeImagePath = mmibutton_1
		AddCommand14.Mutable = True
		AddCommand15 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand15.ImagePath = mmibutton_c1
		AddCommand15.LargeImagePath = mmibutton_1
		AddCommand15.Mutable = True
		AddCommand16 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand16.ImagePath = mmibutton_c1
		AddCommand16.LargeImagePath = mmibutton_1
		AddCommand16.Mutable = True
		AddCommand17 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand17.ImagePath = mmibutton_c1
		AddCommand17.LargeImagePath = mmibutton_1
		AddCommand17.Mutable = True
		AddCommand18 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand18.ImagePath = mmibutton_c1
		AddCommand18.LargeImagePath = mmibutton_1
		AddCommand18.Mutable = True
		AddCommand19 = m_ApplicationObject.Commands.Add("Elnerex.MmAnalyticViewsAddIn", f_NextCommandId())
		AddCommand19.ImagePath = mmibutton_c1
		AddCommand19.LargeImagePath = mmibutton_1
		AddCommand19.Mutable = True

		' Without an open map the count is 0 and no caption is set.
		If Not IsNothing(MAGetCurrentMap().Map) Then
			viewscount = views.ViewsLoad(MAGetCurrentMap())
		Else
			viewscount = 0
		End If

		' Entry i gets a caption only when i < viewscount. With 3 views, entries 0, 1 and 2
		' are named and 3 to 19 keep whatever caption they had; views past index 19 get no
		' entry.
		If 0 < viewscount Then ViewCommand0.Caption = views.ViewRead(0).analyticsview
		If 1 < viewscount Then ViewCommand1.Caption = views.ViewRead(1).analyticsview
		If 2 < viewscount Then ViewCommand2.Caption = views.ViewRead(2).analyticsview
		If 3 < viewscount Then ViewCommand3.Caption = views.ViewRead(3).analyticsview
		If 4 < viewscount Then ViewCommand4.Caption = views.ViewRead(4).analyticsview
		If 5 < viewscount Then ViewCommand5.Caption = views.ViewRead(5).analyticsview
		If 6 < viewscount Then ViewCommand6.Caption = views.ViewRead(6).analyticsview
		If 7 < viewscount Then ViewCommand7.Caption = views.ViewRead(7).analyticsview
		If 8 < viewscount Then ViewCommand8.Caption = views.ViewRead(8).analyticsview
		If 9 < viewscount Then ViewCommand9.Caption = views.ViewRead(9).analyticsview
		If 10 < viewscount Then ViewCommand10.Caption = views.ViewRead(10).analyticsview
		If 11 < viewscount Then ViewCommand11.Caption = views.ViewRead(11).analyticsview
		If 12 < viewscount Then ViewCommand12.Caption = views.ViewRead(12).analyticsview
		If 13 < viewscount Then ViewCommand13.Caption = views.ViewRead(13).analyticsview
		If 14 < viewscount Then ViewCommand14.Caption = views.ViewRead(14).analyticsview
		If 15 < viewscount Then ViewCommand15.Caption = views.ViewRead(15).analyticsview
		If 16 < viewscount Then ViewCommand16.Caption = views.ViewRead(16).analyticsview
		If 17 < viewscount Then ViewCommand17.Caption = views.ViewRead(17).analyticsview
		If 18 < viewscount Then ViewCommand18.Caption = views.ViewRead(18).analyticsview
		If 19 < viewscount Then ViewCommand19.Caption = views.ViewRead(19).analyticsview
		If 0 < viewscount Then AddCommand0.Caption = views.ViewRead(0).analyticsview
		If 1 < viewscount Then AddCommand1.Caption = views.ViewRead(1).analyticsview
		If 2 < viewscount Then AddCommand2.Caption = views.ViewRead(2).analyticsview
		If 3 < viewscount Then AddCommand3.Caption = views.ViewRead(3).analyticsview
		If 4 < viewscount Then AddCommand4.Caption = views.ViewRead(4).analyticsview
		If 5 < viewscount Then AddCommand5.Caption = views.ViewRead(5).analyticsview
		If 6 < viewscount Then AddCommand6.Caption = views.ViewRead(6).analyticsview
		If 7 < viewscount Then AddCommand7.Caption = views.ViewRead(7).analyticsview
		If 8 < viewscount Then AddCommand8.Caption = views.ViewRead(8).analyticsview
		If 9 < viewscount Then AddCommand9.Caption = views.ViewRead(9).analyticsview
		If 10 < viewscount Then AddCommand10.Caption = views.ViewRead(10).analyticsview
		If 11 < viewscount Then AddCommand11.Caption = views.ViewRead(11).analyticsview
		If 12 < viewscount Then AddCommand12.Caption = views.ViewRead(12).analyticsview
		If 13 < viewscount Then AddCommand13.Caption = views.ViewRead(13).analyticsview
		If 14 < viewscount Then AddCommand14.Caption = views.ViewRead(14).analyticsview
		If 15 < viewscount Then AddCommand15.Caption = views.ViewRead(15).analyticsview
		If 16 < viewscount Then AddCommand16.Caption = views.ViewRead(16).analyticsview
		If 17 < viewscount Then AddCommand17.Caption = views.ViewRead(17).analyticsview
		If 18 < viewscount Then AddCommand18.Caption = views.ViewRead(18).analyticsview
		If 19 < viewscount Then AddCommand19.Caption = views.ViewRead(19).analyticsview
	End Sub

	''' <summary>
	''' Adds Add Commands for each Views in the document to the specified CommandBar.
	''' This is called by the menu, document, and window events to update available add commands
	''' based on the current state of the application.
	''' </summary>
	''' <remarks></remarks>
	Private Sub UpdateViewAddCommands()

		' Called at connection, on clicks on any entry, and on object modified and document
		' activated events. Without an open map the count is 0, which hides every entry.
		If Not IsNothing(MAGetCurrentMap().Map) Then
			viewscount = views.ViewsLoad(MAGetCurrentMap())
		Else
			viewscount = 0
		End If

		If 0 < viewscount Then ViewCommand0.Caption = views.ViewRead(0).analyticsview
		If 1 < viewscount Then ViewCommand1.Caption = views.ViewRead(1).analyticsview
		If 2 < viewscount Then ViewCommand2.Caption = views.ViewRead(2).analyticsview
		If 3 < viewscount Then ViewCommand3.Caption = views.ViewRead(3).analyticsview
		If 4 < viewscount Then ViewCommand4.Caption = views.ViewRead(4).analyticsview
		If 5 < viewscount Then ViewCommand5.Caption = views.ViewRead(5).analyticsview
		If 6 < viewscount Then ViewCommand6.Caption = views.ViewRead(6).analyticsview
		If 7 < viewscount Then ViewCommand7.Caption = views.ViewRead(7).analyticsview
		If 8 < viewscount Then ViewCommand8.Caption = views.ViewRead(8).analyticsview
		If 9 < viewscount Then ViewCommand9.Caption = views.ViewRead(9).analyticsview
		If 10 < viewscount Then ViewCommand10.Caption = views.ViewRead(10).analyticsview
		If 11 < viewscount Then ViewCommand11.Caption = views.ViewRead(11).analyticsview
		If 12 < viewscount Then ViewCommand12.Caption = views.ViewRead(12).analyticsview
		If 13 < viewscount Then ViewCommand13.Caption = views.ViewRead(13).analyticsview
		If 14 < viewscount Then ViewCommand14.Caption = views.ViewRead(14).analyticsview
		If 15 < viewscount Then ViewCommand15.Caption = views.ViewRead(15).analyticsview
		If 16 < viewscount Then ViewCommand16.Caption = views.ViewRead(16).analyticsview
		If 17 < viewscount Then ViewCommand17.Caption = views.ViewRead(17).analyticsview
		If 18 < viewscount Then ViewCommand18.Caption = views.ViewRead(18).analyticsview
		If 19 < viewscount Then ViewCommand19.Caption = views.ViewRead(19).analyticsview

		' Entry i is shown only while i < viewscount. With 3 views, entries 0 to 2 show and 3
		' to 19 are hidden along with any older captions.
		ViewCommand0.VisibleInDynamicMenu = (0 < viewscount)
		ViewCommand1.VisibleInDynamicMenu = (1 < viewscount)
		ViewCommand2.VisibleInDynamicMenu = (2 < viewscount)
		ViewCommand3.VisibleInDynamicMenu = (3 < viewscount)
		ViewCommand4.VisibleInDynamicMenu = (4 < viewscount)
		ViewCommand5.VisibleInDynamicMenu = (5 < viewscount)
		ViewCommand6.VisibleInDynamicMenu = (6 < viewscount)
		ViewCommand7.VisibleInDynamicMenu = (7 < viewscount)
		ViewCommand8.VisibleInDynamicMenu = (8 < views.Count())
		ViewCommand9.VisibleInDynamicMenu = (9 < views.Count())
		ViewCommand10.VisibleInDynamicMenu = (10 < viewscount)
		ViewCommand11.VisibleInDynamicMenu = (11 < viewscount)
		ViewCommand12.VisibleInDynamicMenu = (12 < viewscount)
		ViewCommand13.VisibleInDynamicMenu = (13 < viewscount)
		ViewCommand14.VisibleInDynamicMenu = (14 < viewscount)
		ViewCommand15.VisibleInDynamicMenu = (15 < viewscount)
		ViewCommand16.VisibleInDynamicMenu = (16 < viewscount)
		ViewCommand17.VisibleInDynamicMenu = (17 < viewscount)
		ViewCommand18.VisibleInDynamicMenu = (18 < viewscount)
		ViewCommand19.VisibleInDynamicMenu = (19 < viewscount)

		If 0 < viewscount Then AddCommand0.Caption = views.ViewRead(0).analyticsview
		If 1 < viewscount Then AddCommand1.Caption = views.ViewRead(1).analyticsview
		If 2 < viewscount Then AddCommand2.Caption = views.ViewRead(2).analyticsview
		If 3 < viewscount Then AddCommand3.Caption = views.ViewRead(3).analyticsview
		If 4 < viewscount Then AddCommand4.Caption = views.ViewRead(4).analyticsview
		If 5 < viewscount Then AddCommand5.Caption = views.ViewRead(5).analyticsview
		If 6 < viewscount Then AddCommand6.Caption = views.ViewRead(6).analyticsview
		If 7 < viewscount Then AddCommand7.Caption = views.ViewRead(7).analyticsview
		If 8 < viewscount Then AddCommand8.Caption = views.ViewRead(8).analyticsview
		If 9 < viewscount Then AddCommand9.Caption = views.ViewRead(9).analyticsview
		If 10 < viewscount Then AddCommand10.Caption = views.ViewRead(10).analyticsview
		If 11 < viewscount Then AddCommand11.Caption = views.ViewRead(11).analyticsview
		If 12 < viewscount Then AddCommand12.Caption = views.ViewRead(12).analyticsview
		If 13 < viewscount Then AddCommand13.Caption = views.ViewRead(13).analyticsview
		If 14 < viewscount Then AddCommand14.Caption = views.ViewRead(14).analyticsview
		If 15 < viewscount Then AddCommand15.Caption = views.ViewRead(15).analyticsview
		If 16 < viewscount Then AddCommand16.Caption = views.ViewRead(16).analyticsview
		If 17 < viewscount Then AddCommand17.Caption = views.ViewRead(17).analyticsview
		If 18 < viewscount Then AddCommand18.Caption = views.ViewRead(18).analyticsview
		If 19 < viewscount Then AddCommand19.Caption = views.ViewRead(19).analyticsview

		' Same rule for the Add entries.
		AddCommand0.VisibleInDynamicMenu = (0 < viewscount)
		AddCommand1.VisibleInDynamicMenu = (1 < viewscount)
		AddCommand2.VisibleInDynamicMenu = (2 < viewscount)
		AddCommand3.VisibleInDynamicMenu = (3 < viewscount)
		AddCommand4.VisibleInDynamicMenu = (4 < viewscount)
		AddCommand5.VisibleInDynamicMenu = (5 < viewscount)
		AddCommand6.VisibleInDynamicMenu = (6 < viewscount)
		AddCommand7.VisibleInDynamicMenu = (7 < viewscount)
		AddCommand8.VisibleInDynamicMenu = (8 < views.Count())
		AddCommand9.VisibleInDynamicMenu = (9 < views.Count())
		AddCommand10.VisibleInDynamicMenu = (10 < viewscount)
		AddCommand11.VisibleInDynamicMenu = (11 < viewscount)
		AddCommand12.VisibleInDynamicMenu = (12 < viewscount)
		AddCommand13.VisibleInDynamicMenu = (13 < viewscount)
		AddCommand14.VisibleInDynamicMenu = (14 < viewscount)
		AddCommand15.VisibleInDynamicMenu = (15 < viewscount)
		AddCommand16.VisibleInDynamicMenu = (16 < viewscount)
		AddCommand17.VisibleInDynamicMenu = (17 < viewscount)
		AddCommand18.VisibleInDynamicMenu = (18 < viewscount)
		AddCommand19.VisibleInDynamicMenu = (19 < viewscount)
	End Sub

	#End Region

	#Region "Map Event Handling"
	''' <summary>
	''' Handles various MindManager events of interest to this Add-in. Handling these events
	''' can enhance the usefulness of this Add-in.
	''' </summary>
	''' <param name="flag">The event that occured.</param>
	''' <param name="timing">Event timing specifier.</param>
	''' <param name="source">The object that caused the event, such as a Map or Window object.</param>
	''' <param name="extra">Extra information sometimes passed by the event.</param>
	''' <remarks></remarks>
	Private Sub eventHandler_Fire(ByVal flag As System.Int32, ByVal timing As MmEventTime, ByVal source As Object, _
	  ByRef extra As Object) Handles eventHandler.Fire

		'The flags as the host's MmDocumentEventFlags numbers them:
		'flag  1    mmEventFlagObjectAdded           A topic or other object is added.
		'flag  2    mmEventFlagObjectDeleted         An object is deleted.
		'flag  4    mmEventFlagObjectModified        An object is modified, such as a topic's text or attributes.
		'flag  8    mmEventFlagDocumentAdded         A document is created.
		'flag 16    mmEventFlagDocumentOpened        A document is opened.
		'flag 32    mmEventFlagDocumentSaved         A document is saved.
		'flag 64    mmEventFlagDocumentClosed        A document is closed.
		'flag128    mmEventFlagDocumentActivated     A document becomes the active one.
		'flag256    mmEventFlagDocumentDeactivated   A document stops being the active one.
		'flag 2048  mmEventFlagDocumentSelectionChanged  The current selection changes.
		'flag 524288    mmEventFlagBeforeObjectDeleted   An object is about to be deleted.

		Select Case flag
			' These cases do nothing in the Select; the flags still reach the form below.
			Case 524288
			Case 8, 256, 2048
			Case 128
				' An activated map rebuilds both lists from the current map.
				UpdateViewAddCommands()
			Case 64 'DocumentClosed
				' Runs before the form is told of the same event below.
				p_ClearCurrentMap()
			Case 4 'ObjectModified
				' The lists follow the views saved in the map, as New Analysis or a rename changes them.
				UpdateViewAddCommands()
		End Select

		' Every event that reaches this handler is passed on to the form after the Select,
		' including the flags whose cases are empty. For DocumentClosed the form sees the event
		' after p_ClearCurrentMap has run.
		If Not IsNothing(mform) Then
			mform.MMHandleSelectionEvent(flag)
		End If

	End Sub


	#End Region

	#Region " Helper Functions "

	''' <summary>
	''' NextCommandId
	''' .: The global identifier: .
	''' </summary>
	''' <remarks></remarks>
	Private Function f_NextCommandId() As String

		' Static locals in an instance method belong to this Connect instance, so the counter
		' keeps rising across calls on it and starts again at 1 only for a new instance. With
		' the creation order in OnConnection the ids come out as New 1, Add 2, View 3,
		' ManageTemplates 4, NoSavedViews 5, ViewCommand0 to 19 as 6 to 25, and AddCommand0 to
		' 19 as 26 to 45.
		Static sId As Integer = 0
		sId = sId + 1
		' Gives "AnalyticViewsCmd" followed by the counter, for example "AnalyticViewsCmd26"
		' for AddCommand0; moving or adding a Commands.Add call shifts the id of every command
		' created after it.
		Return "AnalyticViewsCmd" & sId.ToString
	End Function

	''' <summary>
	''' Releases what OnDisconnection hands it only when it is a COM object: the host's objects
	''' are not COM objects when the host runs them in-process, and releasing those throws.
	''' </summary>
	Private NotInheritable Class Marshal
		Friend Shared Sub ReleaseComObject(ByVal o As Object)
			If System.Runtime.InteropServices.Marshal.IsComObject(o) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
		End Sub
	End Class

	#End Region

End Class
