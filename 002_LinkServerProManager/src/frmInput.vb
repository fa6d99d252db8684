''' <summary>
''' Modal text-entry dialog: OK or Cancel sets the DialogResult and closes it, the link fills the
''' box with a random code, and OK stays enabled only while the box holds non-space text.
''' </summary>
Public Class frmInput

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub lnkGenerate_Click(sender As System.Object, e As System.EventArgs) Handles lnkGenerate.Click
        Dim g As String = Guid.NewGuid.ToString.Replace("-", String.Empty)
        ' Takes characters 1–4 and 5–8 of the dashless GUID, skipping character 0; "a1b2c3d4e…"
        ' gives "OM-1B2C-3D4E".
        txt.Text = "OM-" & g.Substring(1, 4).ToUpperInvariant & "-" & g.Substring(5, 4).ToUpperInvariant
    End Sub

    Private Sub txt_TextChanged(sender As System.Object, e As System.EventArgs) Handles txt.TextChanged
        ' Space-only text keeps OK disabled.
        OK_Button.Enabled = Trim(txt.Text).Length > 0
    End Sub
End Class
