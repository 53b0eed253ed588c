Imports System.Data.SQLite

Public Class StartTests
    <Fact>
    Sub StartCreatesTheDatabaseWithItsConfigRows()
        ' Deleting the database first makes startup create it, so the config rows read below come
        ' from that run alone.
        IO.File.Delete(Database)
        Dim timer As New Timer With {.Interval = 200}
        Dim title As String = ""
        ' Application.Run blocks in its own message loop, so this tick fires inside it after 200
        ' ms. It reads the main form's caption and closes the form, which ends Run.
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   title = iCart15.My.MyProject.Forms.FormMain.Text
                                   iCart15.My.MyProject.Forms.FormMain.Close()
                               End Sub
        timer.Start()
        iCart15.My.MyProject.Application.Run(New String() {})
        Assert.Equal("盘点机", title)
        Using db As New SQLiteConnection("Data Source=" & Database)
            db.Open()
            Dim names As New List(Of String)
            Dim reader As SQLiteDataReader = New SQLiteCommand("select name from config order by ID", db).ExecuteReader()
            While reader.Read()
                names.Add(reader.GetString(0))
            End While
            ' The names must match in this ID order.
            Assert.Equal({"ConnectionString", "ddns", "remark"}, names)
        End Using
    End Sub
End Class
