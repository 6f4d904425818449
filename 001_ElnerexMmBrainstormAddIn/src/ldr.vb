Namespace ldr
    ''' <summary>
    ''' Called at the end of a form's InitializeComponent. The forms of this add-in set their own texts
    ''' from My.Resources.MmBrainstormAddIn (frmEditCard.InitializeResources), so there is nothing to load.
    ''' </summary>
    Friend Module resources
        Friend Sub load_resources(ByVal form As Form)
        End Sub
    End Module
End Namespace
