Imports System.Data.SQLite
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection

''' <summary>
''' Drives FormMain as the program makes it, answers its dialogs and runs the stand-ins.
''' </summary>
Module Ui
    Public ReadOnly Folder As String = Path.GetDirectoryName(GetType(iCart15.FormMain).Assembly.Location)
    Public ReadOnly Database As String = Path.Combine(Folder, "iCart15.exe.db3")
    Public Const SqlPort As Integer = 14330
    ''' <summary>The server spec after its host, up to the password.</summary>
    Public ReadOnly SpecTail As String = ",ds_shop," & SqlPort & ",,sqlexpress,"

    ''' <summary>The caption and text of each message box answered, in order.</summary>
    Public Shown As New List(Of String)

    ''' <summary>
    ''' FormMain, My.Forms' default instance as My.Application makes it, shown on a new database
    ''' and with new connection pools, free of an earlier test's failed connection.
    ''' </summary>
    Function Start() As iCart15.FormMain
        File.Delete(Database)
        System.Data.SqlClient.SqlConnection.ClearAllPools()
        Dim form As iCart15.FormMain = iCart15.My.MyProject.Forms.FormMain
        form.Show()
        Return form
    End Function

    ''' <summary>
    ''' Runs the action; each modal form it opens goes to the next handler. Forms beyond the
    ''' handlers are noted in Shown and cancelled.
    ''' </summary>
    Sub Run(ByVal action As Action, ParamArray handlers As Action(Of Form)())
        Shown.Clear()
        Dim pending As New Queue(Of Action(Of Form))(handlers)
        Dim handled As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If dialog.Modal AndAlso dialog.Visible AndAlso handled.Add(dialog) Then
                        If pending.Count > 0 Then pending.Dequeue()(dialog) Else Press(DialogResult.Cancel)(dialog)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Assert.Empty(pending)
    End Sub

    ''' <summary>Answers a message box with the given button.</summary>
    Function Press(ByVal result As DialogResult) As Action(Of Form)
        Return Sub(box)
                   Dim text As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                   Shown.Add(box.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(box))))
                   box.DialogResult = result
               End Sub
    End Function

    ''' <summary>设置: the server spec and the DDNS flag, saved with OK.</summary>
    Sub Configure(ByVal form As iCart15.FormMain, ByVal serverSpec As String, ByVal ddns As Boolean)
        form.ButtonMenu.PerformClick()
        Run(AddressOf form.Buttoncfg.PerformClick,
            Sub(dialog)
                Dim settings As iCart15.FormRemoteConStrAgente = CType(dialog, iCart15.FormRemoteConStrAgente)
                settings.TextBoxConStr.Text = serverSpec
                settings.CheckBoxDDNS.Checked = ddns
                settings.ButtonOK.PerformClick()
            End Sub)
    End Sub

    ''' <summary>A new product: 菜单, 新添, the fields filled, 保存, 菜单.</summary>
    Sub SaveProduct(ByVal form As iCart15.FormMain, ByVal code As String, ByVal barCode As String, ByVal name As String,
                    Optional ByVal purchase As String = "1", Optional ByVal price As String = "2", Optional ByVal quantity As String = "1", Optional ByVal stock As String = "10")
        form.MenuItem1.PerformClick()
        form.ButtonAdd.PerformClick()
        form.TextBoxUserCode.Text = code
        form.TextBoxBarCode.Text = barCode
        form.TextBoxProductName.Text = name
        form.TextBoxPricePurchase.Text = purchase
        form.TextBoxUnitPrice.Text = price
        form.TextBoxUnitsEdit.Text = quantity
        form.TextBoxUnitsInStock.Text = stock
        For Each box As TextBox In {form.TextBoxQuantityPerUnit, form.TextBoxQuantityPerUnit2nd, form.TextBoxReorderLevel, form.TextBoxCategoryID, form.TextBoxSupplierID}
            box.Text = "1"
        Next
        form.ButtonSave.PerformClick()
        form.MenuItem1.PerformClick()
    End Sub

    ''' <summary>
    ''' The stand-ins of stubs/, on a new data folder: the SQL one on SqlPort with sa's password
    ''' Secret1, the DDNS one on http_proxy's port for user shop, password pw1.
    ''' </summary>
    Class StandIns
        Implements IDisposable
        Public ReadOnly Data As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Private ReadOnly stubs As Process

        Sub New()
            Dim proxy As New Uri(Environment.GetEnvironmentVariable("http_proxy"))
            Dim start As New ProcessStartInfo("mono", String.Join(" ", Path.Combine(Folder, "Stubs.exe"), Data, SqlPort, "Secret1", proxy.Port, "shop", "pw1"))
            start.UseShellExecute = False
            start.RedirectStandardOutput = True
            stubs = Process.Start(start)
            Assert.Equal("ready", stubs.StandardOutput.ReadLine())
        End Sub

        Function Remote(ByVal sql As String) As Object
            Using db As New SQLiteConnection("Data Source=" & Path.Combine(Data, "ds_shop.db3"))
                db.Open()
                Return New SQLiteCommand(sql, db).ExecuteScalar()
            End Using
        End Function

        Sub Dispose() Implements IDisposable.Dispose
            stubs.Kill()
            stubs.WaitForExit()
            System.Data.SqlClient.SqlConnection.ClearAllPools()
        End Sub
    End Class
End Module
