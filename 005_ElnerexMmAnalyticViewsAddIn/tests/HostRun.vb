<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The host with the add-in connected as the runner starts it, and what a user does with the
''' add-in's window. The add-in keeps its state in modules, so the tests run one after another.
''' </summary>
Public NotInheritable Class HostRun
    Implements IDisposable

    Public ReadOnly App As ApplicationClass
    Public ReadOnly Map As DocumentClass
    Public AddIn As Extensibility.IDTExtensibility2
    Private firstCommand As Integer

    Public Sub New(Optional ByVal edition As Elnerex.MindManager.Interop.MmEdition = Elnerex.MindManager.Interop.MmEdition.mmEdition14Professional)
        App = New ApplicationClass(edition)
        ' Every run starts from the installed templates, as on a fresh install.
        Dim local As String = Path.Combine(App.GetPath(Elnerex.MindManager.Interop.MmDirectory.mmDirectoryLocal), "AnalyticViewsAddIn")
        If Directory.Exists(local) Then Directory.Delete(local, True)
        Map = CType(App.Documents.Add(True), DocumentClass)
        AddIn = AddIns.Connect(App, GetType(Connect).Assembly)
    End Sub

    ''' <summary>Unloads the add-in and loads it again, as a new start of the host with the same map.</summary>
    Public Sub Restart()
        AddIns.Disconnect(AddIn)
        firstCommand = App.AllCommands.Items.Count
        AddIn = AddIns.Connect(App, GetType(Connect).Assembly)
    End Sub

    ''' <summary>0 New, 1 Add, 2 View, 5 to 24 the View entries, 25 to 44 the Add entries.</summary>
    Public Function Cmd(ByVal index As Integer) As CommandClass
        Return App.AllCommands.Items(firstCommand + index)
    End Function

    Public Function Enabled(ByVal index As Integer) As Boolean
        Dim isEnabled, isChecked As Boolean
        Cmd(index).DoUpdateState(isEnabled, isChecked)
        Return isEnabled
    End Function

    ''' <summary>A new main topic, added to the selection.</summary>
    Public Function Topic(ByVal text As String) As TopicClass
        Dim t As TopicClass = CType(CType(Map.CentralTopic, TopicClass).AddSubTopic(text), TopicClass)
        Map.Selected.Add(t)
        Return t
    End Function

    Public Function ViewAttr(ByVal slot As Integer, ByVal name As String) As String
        Return Map.CentralTopic("http://www.realize.se/schemas/viewdata/" & slot).GetAttributeValue(name)
    End Function

    Public Function TopicAttr(ByVal t As TopicClass, ByVal slot As Integer, ByVal name As String) As String
        Return t("http://www.realize.se/schemas/topicdata/" & slot).GetAttributeValue(name)
    End Function

    Public ReadOnly Property Form As MainForm
        Get
            Return CType(AddIn.GetType().GetField("mform", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(AddIn), MainForm)
        End Get
    End Property

    Public Function Find(ByVal name As String) As Object
        Return Form.Controls.Find(name, True)(0)
    End Function

    Public ReadOnly Property List As ListView
        Get
            Return CType(Find("lstTopics"), ListView)
        End Get
    End Property

    Public Function ListTexts() As String()
        Return List.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>Clicks New and waits until the chart is ready and the view shows the selection.</summary>
    Public Sub NewView(ByVal topics As Integer)
        Cmd(0).DoClick()
        Pump(Function() List.Items.Count = topics)
    End Sub

    Public Shared Sub Pump(ByVal done As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(10)
        Do Until done() OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(done())
    End Sub

    Public Shared Sub Click(ByVal button As Object)
        CType(button, Button).PerformClick()
    End Sub

    ''' <summary>Raises a control's protected On... method, as the user's mouse does.</summary>
    Public Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {e})
    End Sub

    ''' <summary>Answers the next modal dialog that passes the test, while the code under test waits on it.</summary>
    Public Shared Sub Answer(ByVal isIt As Func(Of Form, Boolean), ByVal act As Action(Of Form))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Modal AndAlso isIt(f))
                                   If dialog Is Nothing Then Return
                                   timer.Stop()
                                   act(dialog)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Presses OK (or Yes) on the next message box.</summary>
    Public Shared Sub AnswerMessage(ByVal result As DialogResult)
        Answer(Function(f) f.GetType().Name.Contains("MessageBox"), Sub(f) f.DialogResult = result)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AddIns.Disconnect(AddIn)
    End Sub

End Class
