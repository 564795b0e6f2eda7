' Stand-in for Microsoft.VisualBasic's InputBox, this member only. Mono's InputBox shows two lines
' of its prompt and cuts the rest, so the service-code prompt never shows its "Service Code:" line;
' .NET Framework's grows to fit the prompt. Compiled into DBSelector (DBSelector.vbproj), where
' Main's unqualified InputBox call finds it before the VB runtime's; the rest of that runtime stays
' Mono's.
Module InputDialog

    ''' <summary>
    ''' A modal dialog with the whole prompt above a text box: OK returns the text, Cancel returns "".
    ''' </summary>
    Public Function InputBox(ByVal Prompt As String, ByVal Title As String) As String
        Using dialog As New Form, lblPrompt As New Label, txtAnswer As New TextBox, btnOK As New Button, btnCancel As New Button
            dialog.Text = If(Title = "", My.Application.Info.Title, Title)
            dialog.FormBorderStyle = FormBorderStyle.FixedDialog
            dialog.StartPosition = FormStartPosition.CenterScreen
            dialog.MinimizeBox = False
            dialog.MaximizeBox = False
            dialog.ShowInTaskbar = False
            lblPrompt.Text = Prompt
            lblPrompt.Location = New Point(12, 12)
            lblPrompt.Size = lblPrompt.GetPreferredSize(New Size(360, 0))
            txtAnswer.SetBounds(12, lblPrompt.Bottom + 12, 360, txtAnswer.Height)
            btnOK.Text = "OK"
            btnOK.DialogResult = DialogResult.OK
            btnOK.SetBounds(216, txtAnswer.Bottom + 12, 75, 23)
            btnCancel.Text = "Cancel"
            btnCancel.DialogResult = DialogResult.Cancel
            btnCancel.SetBounds(297, btnOK.Top, 75, 23)
            dialog.Controls.AddRange(New Control() {lblPrompt, txtAnswer, btnOK, btnCancel})
            dialog.AcceptButton = btnOK
            dialog.CancelButton = btnCancel
            dialog.ClientSize = New Size(384, btnOK.Bottom + 12)
            If dialog.ShowDialog() = DialogResult.OK Then Return txtAnswer.Text
            Return ""
        End Using
    End Function

End Module
