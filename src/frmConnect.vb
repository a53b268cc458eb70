''' <summary>
''' The previous screen of frmReportsNmdb: takes the server, database, user id and password that
''' its Load connects with.
''' </summary>
Public Class frmConnect

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        'Hand the connection values on to the report screen
        Dim frmReports As New frmReportsNmdb
        frmReports.setConnectionParam(Me.txtServer.Text, Me.txtDBName.Text, Me.txtUserId.Text, Me.txtPassword.Text)
        frmReports.Show()
        Me.Hide()
    End Sub
End Class
