Namespace ldr

    ''' <summary>
    ''' Called at the end of InitializeComponent. The forms set their own texts, so there is nothing
    ''' left for it to load.
    ''' </summary>
    Friend NotInheritable Class ResourceLoader

        Friend Shared Sub load_resources(ByVal target As Object)
        End Sub

    End Class

End Namespace
