''' <summary>
''' Shows a prompt dialog whose title, prompt text, default response and OK caption are set by
''' Populate; an empty OK caption falls back to a resource string, and the Cancel caption always
''' comes from resources. Clicking OK closes the form with DialogResult.OK only when the response
''' box holds text, and with Cancel when it is empty.
''' </summary>
Friend Class frmInputBox

    Friend Sub Populate(ByVal s_Prompt As String, Optional ByVal s_Title As String = "", Optional ByVal s_DefaultResponse As String = "", Optional ByVal s_btnOK As String = "")

        With Me

            .Text = s_Title
            .lblPrompt.Text = s_Prompt
            .txtResponse.Text = s_DefaultResponse

            If s_btnOK.Length = 0 Then
                .btnOK.Text = My.Resources.MmAnalyticViewsAddIn.btnDone
            Else
                .btnOK.Text = s_btnOK
            End If
            .btnCancel.Text = My.Resources.MmAnalyticViewsAddIn.btnCancel

        End With

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnOK.Click

        If (txtResponse.Text.Length = 0) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
        Me.Close()

    End Sub

End Class
