Public Class Settings

    Private Sub Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtDataSource.Text = Form1.data_source
        txtDatabase.Text = Form1.database
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' The next load uses these; Form1 writes them to .\Data.txt after a successful load.
        Form1.data_source = txtDataSource.Text
        Form1.database = txtDatabase.Text
        Me.Close()
    End Sub
End Class
