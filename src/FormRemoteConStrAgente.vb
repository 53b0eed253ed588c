Imports System.Data.SQLite

Public Class FormRemoteConStrAgente
    ''' <summary>
    ''' The server spec saved by OK, which FormMain reads after the dialog closes.
    ''' </summary>
    Public constr As String = ""

    Private Sub FormRemoteConStrAgente_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBoxConStr.Text = FormMain.SQLite_quiry("select value from  config where name='ConnectionString'")
        CheckBoxDDNS.Checked = (FormMain.SQLite_quiry("select value from  config where name='ddns'") = Boolean.TrueString)
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' ddns is kept as "True" or "False", which ButtonTest turns back into the Boolean.
        Using conn As New SQLiteConnection("Data Source=" & FormMain.AppPath & "\" & FormMain.AppName & ".db3" & ";Version=3;")
            conn.Open()
            Dim cmd As New SQLiteCommand("update config set value=@value where name=@name", conn)
            cmd.Parameters.AddWithValue("@name", "ConnectionString")
            cmd.Parameters.AddWithValue("@value", TextBoxConStr.Text)
            cmd.ExecuteNonQuery()
            cmd.Parameters("@name").Value = "ddns"
            cmd.Parameters("@value").Value = CheckBoxDDNS.Checked.ToString()
            cmd.ExecuteNonQuery()
        End Using
        constr = TextBoxConStr.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
