' Connects the add-in to the host application, adds a ribbon button with five commands, and places
' a MainForm inside a task pane. OnConnection stores the host application and window, builds the
' commands and pane, and subscribes to document events, which eventHandler_Fire passes to the
' form. The click handlers activate or toggle the pane or open the form's dialogs, and most
' UpdateState handlers disable commands when f_IsExpiredTrial is true. Shutdown saves the card
' deck if deckchanged is set, and disconnection releases the pane, button, form and COM references
' in turn. clsTransactionWrapper runs a caller's delegate inside a document transaction and blocks
' until that transaction has finished executing.
Imports Elnerex.MindManager.Interop
Imports System.Windows.Forms

''' <summary>
''' The host finds and creates this COM class through the ProgId and Guid, so changing either breaks
''' the add-in's registration.
''' </summary>
<System.Runtime.InteropServices.ProgId("Elnerex.MmBrainstormAddIn.3"), System.Runtime.InteropServices.Guid("7DF36E4F-34D5-41CA-8BA5-B1CD701FBDCE")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2
    Private startTime As DateTime = Now
    Private m_applicationtaskpane As Elnerex.MindManager.Interop.TaskPane
    Dim o_addInInstance As Object
    ''' <summary>
    ''' WithEvents is required for the Handles clauses below to receive Click and UpdateState;
    ''' events arrive only after OnConnection assigns each field.
    ''' </summary>
    Private WithEvents mmCommand As Elnerex.MindManager.Interop.Command
    Private WithEvents mmCommand2 As Elnerex.MindManager.Interop.Command
    Private WithEvents mmChallenge As Elnerex.MindManager.Interop.Command
    Private WithEvents mmIdea As Elnerex.MindManager.Interop.Command
    Private WithEvents mmInspiration As Elnerex.MindManager.Interop.Command
    Protected WithEvents eventHandler As Elnerex.MindManager.Interop.Event = Nothing
    Dim addintext As String = My.Resources.MmBrainstormAddIn.connectName
    ''' <summary>
    ''' Both image fields read the same resource, so the command's small and large icons are
    ''' identical.
    ''' </summary>
    Dim addinimage As String = My.Resources.MmBrainstormAddIn.connectImage1
    Dim addinimagelarge As String = My.Resources.MmBrainstormAddIn.connectImage1
    Dim bsCommandBar As Elnerex.MindManager.Interop.CommandBar
    Dim mmmenubutton As Elnerex.MindManager.Interop.ribbonTab
    Dim mmribbongroup As Elnerex.MindManager.Interop.RibbonGroup
    Dim mmribbonbutton As Elnerex.MindManager.Interop.Control
    ''' <summary>
    ''' Created once in OnConnection and disposed in OnDisconnection; the click handlers rely on it
    ''' being set in between.
    ''' </summary>
    Dim mform As MainForm = Nothing
    ''' <summary>
    ''' Writes the deck only when deckchanged is set, to a local data path built from the fileCards
    ''' resource name.
    ''' </summary>
    Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        If deckchanged Then
            Dim dname As String = MAGetLocalDataPath(My.Resources.MmBrainstormAddIn.fileCards)
            DeckSave(dname)
        End If
    End Sub

    Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete

    End Sub
    Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        ' The shared host references are cleared first, before the pane and button they point at
        ' are deleted.
        setMMapp(Nothing, Nothing)
        m_applicationtaskpane.Delete()
        m_applicationtaskpane = Nothing
        ' DeleteButton takes the field ByRef, so mmribbonbutton ends up Nothing even if Delete
        ' fails.
        DeleteButton(mmribbonbutton)
        If Not mform Is Nothing Then
            mform.Close()
            mform.Dispose()
            mform = Nothing
        End If
        ' Releases the runtime wrappers for the commands and the event object so the host can free
        ' them once the add-in lets go.
        If System.Runtime.InteropServices.Marshal.IsComObject(mmCommand2) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mmCommand2)
        If System.Runtime.InteropServices.Marshal.IsComObject(mmChallenge) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mmChallenge)
        If System.Runtime.InteropServices.Marshal.IsComObject(mmIdea) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mmIdea)
        If System.Runtime.InteropServices.Marshal.IsComObject(mmInspiration) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mmInspiration)
        If System.Runtime.InteropServices.Marshal.IsComObject(eventHandler) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(eventHandler)
        If System.Runtime.InteropServices.Marshal.IsComObject(mmCommand) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(mmCommand)
        m_ApplicationWindow = Nothing
        m_ApplicationObject = Nothing
        o_addInInstance = Nothing
        ' Forces collection after every reference above is cleared, so leftover wrappers are
        ' finalized now rather than later.
        GC.Collect()
    End Sub
    ''' <summary>
    ''' Nothing is a no-op; a failed Delete is logged and swallowed, and the caller's reference is
    ''' cleared in both cases.
    ''' </summary>
    Sub DeleteButton(ByRef button As Elnerex.MindManager.Interop.Control)
        If Not button Is Nothing Then
            Try
                button.Delete()
            Catch ex As Exception
                ' object is not valid and can be ignored
                Trace.WriteLine("cannot delete button", ex.Message)
            End Try
            button = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the host object and UI culture are set before any resource text is read, and
    ''' the commands exist before the ribbon button that hosts them.
    ''' </summary>
    Sub OnConnection(ByVal application As Object, _
      ByVal connectMode As Extensibility.ext_ConnectMode, _
       ByVal addInInst As Object, ByRef custom As System.Array) _
       Implements Extensibility.IDTExtensibility2.OnConnection
        startTime = Now
        p_Trace("Start timing " & TimeOfDay)

        m_ApplicationObject = CType(application, Elnerex.MindManager.Interop.Application)
        m_ApplicationWindow = Form.FromHandle(CType(m_ApplicationObject.hWnd, IntPtr))
        o_addInInstance = addInInst
        Dim ID As Integer
        Dim btImage As String
        setMMapp(m_ApplicationObject, Nothing)
        ' Setting the UI culture from the host language makes the resource captions and tooltips
        ' read afterward come out localized.
        System.Threading.Thread.CurrentThread.CurrentUICulture() = New Globalization.CultureInfo(m_ApplicationObject.MindManagerLanguage)
        Dim mnuTabExtraPoints As Elnerex.MindManager.Interop.ribbonTab
        mnuTabExtraPoints = m_ApplicationObject.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabHome)
        mmribbongroup = mnuTabExtraPoints.Groups.FindRibbonGroupByUri("http://www.elnerex.com/MindManager/Ribbon/2007/ToolsGroup")
        ' Removes a control of the same name if one is found, so reconnecting does not leave a
        ' duplicate button; this happens only when the index is above zero.
        Dim ix As Integer = mmribbongroup.GroupControls.FindByName(My.Resources.MmBrainstormAddIn.connectName)
        If ix > 0 Then mmribbongroup.GroupControls(ix).Delete()
        ' All five commands are registered under the same add-in name with distinct ids.
        mmCommand = m_ApplicationObject.Commands.Add("Elnerex.MmBrainstormAddIn", "brainstorm")
        ' Caption and tooltip each join two resource strings with a line feed.
        mmCommand.Caption = My.Resources.MmBrainstormAddIn.connectName & vbLf & My.Resources.MmBrainstormAddIn.mmBrainstormingCmdKeytip
        mmCommand.ToolTip = My.Resources.MmBrainstormAddIn.ttconnect1 & vbLf & My.Resources.MmBrainstormAddIn.connectName
        btImage = MAGetImagePath(addinimage)
        mmCommand.ImagePath = btImage
        btImage = MAGetImagePath(addinimagelarge)
        mmCommand.LargeImagePath = btImage
        mmCommand2 = m_ApplicationObject.Commands.Add("Elnerex.MmBrainstormAddIn", "brainstorm2")
        mmCommand2.Caption = My.Resources.MmBrainstormAddIn.mmCommand2
        btImage = MAGetImagePath(My.Resources.MmBrainstormAddIn.mmCommand2Image)
        mmCommand2.ImagePath = btImage
        mmCommand2.LargeImagePath = btImage
        mmChallenge = m_ApplicationObject.Commands.Add("Elnerex.MmBrainstormAddIn", "challenge")
        mmChallenge.Caption = My.Resources.MmBrainstormAddIn.mmChallenge
        btImage = MAGetImagePath(My.Resources.MmBrainstormAddIn.mmChallengeImage)
        mmChallenge.ImagePath = btImage
        mmChallenge.LargeImagePath = btImage
        mmIdea = m_ApplicationObject.Commands.Add("Elnerex.MmBrainstormAddIn", "idea")
        mmIdea.Caption = My.Resources.MmBrainstormAddIn.mmIdea
        btImage = MAGetImagePath(My.Resources.MmBrainstormAddIn.mmIdeaImage)
        mmIdea.ImagePath = btImage
        mmIdea.LargeImagePath = btImage
        mmInspiration = m_ApplicationObject.Commands.Add("Elnerex.MmBrainstormAddIn", "inspiration")
        mmInspiration.Caption = My.Resources.MmBrainstormAddIn.mmInspiration
        btImage = MAGetImagePath(My.Resources.MmBrainstormAddIn.mmInspirationImage)
        mmInspiration.ImagePath = btImage
        mmInspiration.LargeImagePath = btImage

        ' mmCommand is the main part of the two-part button; its drop-down lists mmCommand2, a
        ' separator, then challenge, idea and inspiration.
        mmribbonbutton = mmribbongroup.GroupControls.AddTwoPartButton(mmCommand, 1)
        mmribbonbutton.Controls.AddButton(mmCommand2, 0)
        mmribbonbutton.Controls.AddSeparator(0)
        mmribbonbutton.Controls.AddButton(mmChallenge, 0)
        mmribbonbutton.Controls.AddButton(mmIdea, 0)
        mmribbonbutton.Controls.AddButton(mmInspiration, 0)

        ' The form and pane are created only when no form exists yet.
        If IsNothing(mform) Then

            mform = New MainForm
            btImage = MAGetImagePath(My.Resources.MmBrainstormAddIn.mmbrainstorm16Image)
            ' Reading Handle creates the form's window; its handle is passed as an integer so the
            ' host can embed the form in the new pane.
            ID = mform.Handle.ToInt32
            m_applicationtaskpane = m_ApplicationObject.TaskPanes.Add(ID, btImage, My.Resources.MmBrainstormAddIn.connectName, My.Resources.MmBrainstormAddIn.connectName)
            If m_applicationtaskpane.IsValid Then

            End If
            ' setMMapp is reset and called again so the shared state now holds the pane as well as
            ' the application.
            setMMapp(Nothing, Nothing)
            setMMapp(m_ApplicationObject, m_applicationtaskpane)
        End If
        m_applicationtaskpane.TabVisible = True
        m_applicationtaskpane.Width = 280
        ' Mode 1 is the normal start mode; the inspiration command switches to mode 2.
        mform.SetMode(1)
        Dim eventFilter As Integer
        eventFilter = 526792
        ' Matching document events fire eventHandler, whose handler forwards the flag to the form.
        eventHandler = m_ApplicationObject.Events.AddDocumentEvent(eventFilter, True, True, Nothing)

        p_Trace("End timing at " & TimeOfDay)
    End Sub


#Region "Commands"
    ''' <summary>
    ''' Enabled unless the trial has expired; checked mirrors pane activation, so the button appears
    ''' pressed while the pane is active.
    ''' </summary>
    Private Sub mmCommand_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles mmCommand.UpdateState
        enabled = Not f_IsExpiredTrial()
        checked = m_applicationtaskpane.IsActivated

    End Sub

    Private Sub mmCommand2_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles mmCommand2.UpdateState
        enabled = Not f_IsExpiredTrial()
        checked = m_applicationtaskpane.IsActivated
    End Sub

    ''' <summary>
    ''' Unlike the other commands, challenge is always enabled and never checked.
    ''' </summary>
    Private Sub mmChallenge_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles mmChallenge.UpdateState
        enabled = True
        checked = False
    End Sub

    Private Sub mmIdea_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles mmIdea.UpdateState
        enabled = Not f_IsExpiredTrial()
        checked = False
    End Sub

    Private Sub mmInspiration_UpdateState(ByRef enabled As Boolean, ByRef checked As Boolean) Handles mmInspiration.UpdateState
        enabled = Not f_IsExpiredTrial()
        checked = False
    End Sub

    ''' <summary>
    ''' The first click activates the pane and shows the form; later clicks only toggle pane
    ''' visibility, and the tab is kept visible either way.
    ''' </summary>
    Private Sub mmCommand_Click() Handles mmCommand.Click
        If Not m_applicationtaskpane.IsActivated Then
            m_applicationtaskpane.Activate()
            mform.Show()
        Else
            m_applicationtaskpane.Visible = Not m_applicationtaskpane.Visible
        End If
        m_applicationtaskpane.TabVisible = True
    End Sub

    ''' <summary>
    ''' Behaves the same as mmCommand_Click.
    ''' </summary>
    Private Sub mmCommand2_Click() Handles mmCommand2.Click
        If Not m_applicationtaskpane.IsActivated Then
            m_applicationtaskpane.Activate()
            mform.Show()
        Else
            m_applicationtaskpane.Visible = Not m_applicationtaskpane.Visible
        End If
        m_applicationtaskpane.TabVisible = True
    End Sub

    ''' <summary>
    ''' Does nothing if the form has not been created.
    ''' </summary>
    Private Sub mmChallenge_Click() Handles mmChallenge.Click
        If Not IsNothing(mform) Then
            mform.dlgChallengeShow()
        End If
    End Sub

    Private Sub mmIdea_Click() Handles mmIdea.Click
        If Not IsNothing(mform) Then
            mform.dlgEnterIdeasShow()
        End If
    End Sub

    ''' <summary>
    ''' When the pane is not yet active, it is activated and the form reset, then set back to hidden
    ''' if it was hidden before; for example, vis False leaves it hidden after Activate. The card
    ''' dialog then opens in mode 2.
    ''' </summary>
    Private Sub mmInspiration_Click() Handles mmInspiration.Click
        If Not m_applicationtaskpane.IsActivated Then
            Dim vis As Boolean = m_applicationtaskpane.Visible
            m_applicationtaskpane.Activate()
            mform.ResetForm()
            If Not vis Then m_applicationtaskpane.Visible = vis
        End If
        m_applicationtaskpane.TabVisible = True
        If Not IsNothing(mform) Then
            mform.SetMode(2)
            mform.dlgCardShow()
        End If
    End Sub

#End Region
    ''' <summary>
    ''' The flag goes to the form unchanged; timing, source and extra are not used.
    ''' </summary>
    Private Sub eventHandler_Fire(ByVal flag As Integer, ByVal timing As Elnerex.MindManager.Interop.MmEventTime, ByVal source As Object, ByRef extra As Object) Handles eventHandler.Fire
        If Not IsNothing(mform) Then
            mform.MMHandleSelectionEvent(flag)
        End If

    End Sub

End Class

''' <summary>
''' Wraps a host transaction so a delegate can change a document inside it; a given instance keeps
''' one transaction per document and drops it after an error.
''' </summary>
Class clsTransactionWrapper



    ''' <summary>
    ''' Receives the document that the transaction's Execute event supplies.
    ''' </summary>
    Friend Delegate Sub TransactionHandler(ByVal m_Document As Elnerex.MindManager.Interop.Document)
    Private s__Name As String
    Private m__Document As Elnerex.MindManager.Interop.Document = Nothing
    ''' <summary>
    ''' WithEvents routes the transaction's Execute event to p_Transaction_Execute.
    ''' </summary>
    Private WithEvents m__Transaction As Elnerex.MindManager.Interop.Transaction = Nothing
    Private p__Handler As TransactionHandler

    Friend Sub New(ByVal s_Name As String)

        s__Name = s_Name

    End Sub

    ''' <summary>
    ''' Returns True once a transaction has started and stopped executing; returns False when no
    ''' document is available or an exception is raised.
    ''' </summary>
    Friend Function Execute(ByVal m_Document As Elnerex.MindManager.Interop.Document, _
                            ByVal p_Handler As TransactionHandler, _
                            Optional ByVal b_IsUndoable As Boolean = False, _
                            Optional ByVal s_UndoCaption As String = "") As Boolean

        Dim b_Return As Boolean = False

        Try

            ' Default to ActiveDocument if necessary
            If (m_Document Is Nothing) AndAlso (m_ApplicationObject.Documents.Count > 0) Then
                m_Document = m_ApplicationObject.ActiveDocument
            End If

            If Not (m_Document Is Nothing) Then

                ' Create a new transaction object with each call 
                ' if our target document is changed or transaction is nulled by last post-Execute
                If (Not (m_Document Is m__Document)) Or (m__Transaction Is Nothing) Then
                    m__Document = m_Document
                    m__Transaction = m__Document.NewTransaction(s_UndoCaption)
                    m__Transaction.IsUndoable = b_IsUndoable
                End If

                ' Note our callback handler in OUTER scope for event subscription
                p__Handler = p_Handler

                If Not (m__Transaction Is Nothing) Then

                    m__Transaction.Start()
                    ' m__Transaction at this point is in "executing" state

                    ' Yield the process while waiting on the host task queue
                    Threading.Thread.Sleep(10)
                    While (m__Transaction.IsExecuting)
                        Threading.Thread.Sleep(0)
                    End While
                    ' m__Transaction at this point is in "executed" state

                    b_Return = True

                End If

            End If

        Catch ex As Exception

            Trace.WriteLine("clsTransactionWrapper(" & s__Name & ").Execute failed:" & vbNewLine & _
                            s__Name & vbNewLine & ex.Message & vbNewLine & ex.StackTrace)
            b_Return = False
            ' Clearing the transaction makes the next Execute call create a fresh one.
            m__Transaction = Nothing

        End Try

        Return b_Return

    End Function

    ''' <summary>
    ''' Drops the document, transaction and handler references; a later Execute builds a new
    ''' transaction.
    ''' </summary>
    Friend Sub Destroy()

        ' Important, release all handles...
        If Not (m__Document Is Nothing) Then
            m__Document = Nothing
        End If
        If Not (m__Transaction Is Nothing) Then
            m__Transaction = Nothing
        End If
        p__Handler = Nothing

    End Sub

    ''' <summary>
    ''' Exceptions from the caller's handler are logged here and not rethrown to the host.
    ''' </summary>
    Private Sub p_Transaction_Execute(ByVal m_Document As Elnerex.MindManager.Interop.Document) Handles m__Transaction.Execute

        Try

            p__Handler.Invoke(m_Document)

        Catch ex As Exception

            Trace.WriteLine("clsTransactionWrapper(" & s__Name & ") execution callback failed:" & vbNewLine & _
                            ex.Message & vbNewLine & ex.StackTrace)

        End Try

    End Sub

End Class
