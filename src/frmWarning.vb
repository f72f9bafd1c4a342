Public Class frmWarning

    Private Sub cmdAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbort.Click
        ' Unticking Enabled cancels the pending shutdown; the next tick shows the stopped state.
        frmMain.chkEnabled.Checked = False
        Me.Hide()
    End Sub
End Class
