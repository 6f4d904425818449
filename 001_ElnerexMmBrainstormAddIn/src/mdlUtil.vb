''' <summary>
''' Holds add-in-wide helpers: a current-command string, copying a bitmap to the clipboard, numbered
''' trace output, a cached expired-trial check and centering a form over the host window, the last
''' two reading m_ApplicationObject, which must be set first.
''' </summary>
Module mdlUtil
    Friend m_ApplicationObject As Elnerex.MindManager.Interop.Application
    Friend m_ApplicationWindow As System.Windows.Forms.Form

    Private addinpath As String = ""
    Private datapath As String = ""
    Private mycommand As String = ""

    'set the current command
    Public Sub UtilSetCommand(ByVal c As String)
        mycommand = c
    End Sub

    'get the current command
    Public Function UtilGetCommand() As String
        UtilGetCommand = mycommand
    End Function

    Public Sub bitmap2clipboard(ByVal mybmp As Bitmap)
        System.Windows.Forms.Clipboard.SetImage(mybmp)
    End Sub

    Friend Sub p_Trace(ByVal s_Message As String)

        ' Static, so the counter persists across calls and numbers messages 0001, 0002 and so on.
        Static n_messageNumber As Integer = 0

        n_messageNumber += 1
        Diagnostics.Trace.WriteLine(String.Format("{0} {1} #{2}: {3}", _
                                         My.Resources.MmBrainstormAddIn.connectName, _
                                         Format(Now, "HH:mm:ss.ffff"), _
                                         Format(n_messageNumber, "0000"), _
                                         s_Message))

    End Sub

    Friend Function f_IsExpiredTrial() As Boolean

        ' UseDefault marks not yet asked; the host is queried once and the answer is reused after
        ' that.
        Static bln_isTrial As TriState = TriState.UseDefault

        If bln_isTrial = TriState.UseDefault Then
            bln_isTrial = TriState.False
            If m_ApplicationObject.GetTrialExpired Then
                bln_isTrial = TriState.True
            End If
        End If
        f_IsExpiredTrial = (bln_isTrial = TriState.True)

    End Function

    Friend Sub p_CentreForm(ByVal o_Form As System.Windows.Forms.Form)

        Try
            ' Offsets by half the size difference, e.g. host left 100 and width 1000 with a
            ' 300-wide form gives left 450; failures are ignored.
            o_Form.Left = m_ApplicationObject.Left + ((m_ApplicationObject.Width - o_Form.Width) / 2)
            o_Form.Top = m_ApplicationObject.Top + ((m_ApplicationObject.Height - o_Form.Height) / 2)
        Catch ex As Exception
            ' Don't care
        End Try

    End Sub



End Module
