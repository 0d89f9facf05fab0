' Dialog that shows localized text and lets the user set a "don't ask again" choice, kept in the
' shared options singleton. On load, the checkbox is ticked when SelectBoardFace equals swUnknown.
' OK writes the choice back and saves it. Both buttons set DialogResult and close, and FormClosed
' sets IsClosed for callers that poll it.
Imports cwOPTDEF
Imports cwLanguage.clsLanguage


Public Class frmOrientation2
    ''' <summary>
    ''' Set only by the FormClosed handler, so it stays False until the form has actually closed.
    ''' </summary>
    Private mClosed As Boolean

    Public ReadOnly Property IsClosed() As Boolean
        Get
            Return mClosed
        End Get
    End Property

    Private Sub frmOrientation2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = langStr(237)
        Me.lblCaption.Text = langStr(1110)
        Me.lblCaption2.Text = langStr(1111)
        btnOK.Text = langStr(731)
        btnCancel.Text = langStr(719)
        chkDontAskAgain.Text = langStr(1127)

        ' Any stored value other than swUnknown leaves the checkbox unticked.
        If clsOptions.Instance.SelectBoardFace = ctlBoardFace.etlBoardFace.swUnknown Then
            chkDontAskAgain.Checked = True
        Else
            chkDontAskAgain.Checked = False
        End If
    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel closes without touching the stored options.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If chkDontAskAgain.Checked = True Then
            clsOptions.Instance.SelectBoardFace = ctlBoardFace.etlBoardFace.swUnknown
        Else
            ' Unticked stores the literal 1, not an enum member.
            clsOptions.Instance.SelectBoardFace = 1
        End If

        ' Saved at once, before the dialog closes.
        clsOptions.Instance.Save()

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmOrientation2_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        mClosed = True
    End Sub
End Class
