' Keeps a local SQLite list of products on a Windows Forms form, lets the user find, page through,
' add and edit them, and sends pending edits and purchase or sales orders to a SQL Server
' database. SQLite_init opens the shared connection conn, which every local query uses. serch
' builds a WHERE and LIMIT tail in txtfind, counts matches into result_count and loads the row at
' offset into the text boxes. Saving a product writes a "Local-" marker into ProductName3, and
' that marker is what makes the product pending. A connection test turns the config table's spec
' into a tested SQL Server connection string, optionally finding the host through a DDNS lookup,
' and only then enables the order buttons. saveDates and the order handlers walk the pending rows
' by stepping offset and calling serch, then read each product back from the boxes before sending
' batched SQL through SQL_quiry.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Net.Sockets
Imports System.Net

Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Directory of the executing module's file. The SQLite database file is kept in this
    ''' directory.
    ''' </summary>
    Public AppPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName)
    ''' <summary>
    ''' The module's file name, extension included, which names the database: a module "Shop.exe"
    ''' gives "Shop.exe.db3".
    ''' </summary>
    Public AppName As String = System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).Name
    ''' <summary>
    ''' Comma-separated connection spec read from the config row ConnectionString.
    ''' exp_sql_ConnectionString turns it into a real connection string.
    ''' </summary>
    Public MySettingsConnectionString As String = ""
    ''' <summary>
    ''' Tested SQL Server connection string, which sql() sets after a successful open. Every upload
    ''' and order uses it, and a non-empty value is what enables the order buttons. A failed test
    ''' does not clear an earlier value.
    ''' </summary>
    Public MySettingsConnectionStringReal As String = ""
    ''' <summary>
    ''' Alternate password. It is used when field 3 of the spec is "v14", and for the single retry
    ''' after a failed open.
    ''' </summary>
    Public PW2014 As String = "PW2014_PLACEHOLDER"
    ''' <summary>
    ''' Lets show_info be called through Invoke when the title must change from another thread.
    ''' </summary>
    Private Delegate Sub ShowInfoDelegate(ByVal publicinfo As String)
    ''' <summary>
    ''' Shared SQLite connection. SQLite_init creates it and the Closing handler closes it, while
    ''' SQLite_quiry and serch reopen it whenever it is not open.
    ''' </summary>
    Dim conn As SQLiteConnection
    ''' <summary>
    ''' Last status text. show_info copies it into the window title.
    ''' </summary>
    Public publicinfo As String = ""
    ''' <summary>
    ''' Tail of the Products query that serch builds: a WHERE clause and, in the paged modes, LIMIT
    ''' offset,1. serch's count query and its row query both use it.
    ''' </summary>
    Public txtfind As String = ""
    ''' <summary>
    ''' Number of matches that the last paged search counted while offset was 0. The paging buttons,
    ''' the arrow keys and the upload and order loops all stop at result_count - 1.
    ''' </summary>
    Dim result_count As Integer
    ''' <summary>
    ''' Zero-based index of the row shown in a paged search. Setting it to 0 before calling serch
    ''' makes serch count the matches again.
    ''' </summary>
    Dim offset As Integer = 0

    'enCrakPname
    Public Function enCrakPname(ByVal servername As String) As String
        ' Only the text after the first "&pw=" is decoded, by shifting each character down by 5
        ' through IsEncryptString; the prefix is kept. For example, "shop&pw=fg" becomes
        ' "shop&pw=ab". A marker at index 0, or no marker at all, leaves the name unchanged. The
        ' result becomes the user value of the DDNS query in exp_sql_ConnectionString.
        If servername.IndexOf("&pw=") > 0 Then
            Dim dncs(2) As String
            dncs(0) = servername.Substring(0, servername.IndexOf("&pw="))
            ' Length of the remainder: the total length minus the marker position minus the 4
            ' marker characters. For "shop&pw=fg" this is 10 - 4 - 4 = 2.
            dncs(1) = servername.Substring(servername.IndexOf("&pw=") + 4, servername.Length - servername.IndexOf("&pw=") - 4)
            dncs(1) = IsEncryptString(dncs(1), 5, False)
            servername = dncs(0) & "&pw=" & dncs(1)
        End If
        Return servername
    End Function
    '加解密
    Function IsEncryptString(ByVal EncryptString As String, ByVal offset As Integer, ByVal IsEncrypt As Boolean) As String
        ' Shifts each character's ASCII code up (IsEncrypt True) or down (IsEncrypt False) by
        ' offset, one character at a time. For example, "c" (99) with offset 5 encrypts to "h"
        ' (104) and decrypts back to "c". Both directions must use the same offset; the calls in
        ' this form decode with 5 or 10.
        Dim strEncrypt As String = String.Empty
        Dim mEncoding As System.Text.Encoding = System.Text.Encoding.ASCII
        For i As Integer = 0 To EncryptString.Length - 1
            ' Characters outside ASCII become "?" (63) at this step, so they do not survive a
            ' round trip.
            Dim bteEncrypt As Byte() = mEncoding.GetBytes(EncryptString.Chars(i).ToString)
            Dim nResult As Integer = Convert.ToInt32(bteEncrypt(0))
            If IsEncrypt Then
                nResult = nResult + offset
            Else
                nResult = nResult - offset
            End If
            Dim bteTemp As Byte() = New Byte(0) {}
            ' Convert.ToByte throws an OverflowException when the shifted code falls below 0 or
            ' above 255, for example when decrypting a space (32) with offset 40. Nothing here
            ' catches it, so the exception reaches the caller's handler.
            bteTemp(0) = Convert.ToByte(nResult)
            strEncrypt += mEncoding.GetString(bteTemp, 0, bteTemp.Length)
        Next
        Return strEncrypt
    End Function
    '初始化sqlite
    Sub SQLite_init()
        ' Creates the database file on first run and opens the shared connection. The schema is
        ' built only when this call created the file, so an existing file is used as it is. Any
        ' error is swallowed, which can leave conn unset or closed; later local queries then fall
        ' into their own Catch blocks.
        Try
            Dim newFile As Boolean = False
            If Not System.IO.File.Exists(AppPath & "\" & AppName & ".db3") Then
                System.Data.SQLite.SQLiteConnection.CreateFile(AppPath & "\" & AppName & ".db3")
                newFile = True
            End If
            conn = New SQLiteConnection("Data Source=" & AppPath & "\" & AppName & ".db3" & ";Version=3;")
            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If
            Dim cmd As SQLiteCommand = New SQLiteCommand(conn)
            If newFile Then
                ' The config table holds name/value pairs. COLLATE NOCASE makes comparisons on
                ' name and value ignore case.
                cmd.CommandText = "create table if not exists [config] (ID  integer PRIMARY KEY AUTOINCREMENT NOT NULL," & vbTab & "name varchar(128) COLLATE NOCASE,value nvarchar(300) NOT NULL COLLATE NOCASE);"
                cmd.ExecuteNonQuery()
                ' Seeds the three rows that other code reads or updates by name: the connection
                ' spec, the DDNS flag and the order remark. The remark is only ever updated, never
                ' inserted, so storing it depends on this seed row.
                cmd.CommandText = "insert into config  (name,value)  values ('ConnectionString','')"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "insert into config  (name,value)  values ('ddns','')"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "insert into config  (name,value)  values ('remark','')"
                cmd.ExecuteNonQuery()
                ' The Products columns are the ones serch reads. ProductName3 carries the "Local-"
                ' pending marker, and UnitsOnOrder holds the quantity edited on the form.
                cmd.CommandText = "create table if not exists [Products] (ProductID integer PRIMARY KEY AUTOINCREMENT NOT NULL,UserCode nvarchar(50),BarCode nvarchar(50),ProductName nvarchar(200),ProductName2 nvarchar(200),ProductName3 nvarchar(50)," _
                & "PricePurchase decimal,UnitPrice decimal,UnitsInStock double,UnitsOnOrder double,QuantityPerUnit int,QuantityPerUnit2nd int,ReorderLevel double,CategoryID int,SupplierID integer);"
                cmd.ExecuteNonQuery()
            End If
            cmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    ' 查询sqlite 如果查询失败 或者null 返回false
    Public Function SQLite_quiry(ByVal Sql_str As String) As String
        ' Returns the first value of the result as text. It returns "" when there is no value or
        ' when the statement fails. It returns "false" for an empty statement or when the
        ' connection cannot be used, for example when conn was never created. Callers that count
        ' rows pass this text to CInt, and callers that read settings check for "false".
        If Sql_str.Length = 0 Then Return "false"
        Try
            Dim rs As Object = ""
            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If
            Dim cmd As SQLiteCommand = New SQLiteCommand(conn)
            cmd.CommandText = Sql_str
            Try
                ' An INSERT or UPDATE gives Nothing here, so statements with no result set also
                ' return "".
                rs = cmd.ExecuteScalar()
                If rs IsNot Nothing Then
                    rs = rs.ToString()
                Else
                    rs = ""
                End If
            Catch ex As Exception
            End Try
            cmd.Dispose()
            Return rs.ToString()
        Catch ex As Exception
            Return "false"
        End Try
    End Function
    '查询sql
    Public Function SQL_quiry(ByVal connectionString As String, ByVal Sql_str As String, Optional ByVal no_msg As Boolean = False) As String
        ' Opens a new SQL Server connection for each call and closes it in Finally. With no_msg
        ' True, the first result value comes back as text and execution errors are swallowed into
        ' "". With no_msg False, the result is dropped: success gives "" and an execution error
        ' gives "错误" plus its message. A failed open gives "false". The upload and order code
        ' joins these replies and treats an empty total as success.
        If Sql_str.Length = 0 Then Return "false"
        Try
            ' Processes pending window messages before the blocking open so the form can repaint.
            Application.DoEvents()
            Dim connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Try
                Dim selectCMD As New SqlCommand
                Dim uid As String = ""
                Dim pass As String = ""
                selectCMD.Connection = connection
                ' CommandTimeout is measured in seconds, so large batches get a very long time to
                ' run.
                selectCMD.CommandTimeout = 600000
                selectCMD.CommandText = Sql_str
                selectCMD.CommandType = CommandType.Text
                Dim rs As Object = ""
                If no_msg Then
                    Try
                        rs = selectCMD.ExecuteScalar()
                        If rs IsNot Nothing Then
                            rs = rs.ToString()
                        Else
                            rs = "" ' 返回空值，指令成功
                        End If
                    Catch ex As Exception
                    End Try
                Else
                    selectCMD.ExecuteScalar()
                End If
                Return rs.ToString()
            Catch ex As Exception
                Return "错误" & ex.Message
            Finally
                connection.Close()
            End Try
        Catch ex As Exception
            Return "false"
        End Try
    End Function

    ''' <summary>
    ''' 负责授权的DDNS
    ''' </summary>
    ''' <param name="url">比如 "http://ddns.example/sql/?user=av41"</param>
    Public Function getRegDDNS(ByVal url As String) As String
        ' Fetches the body of a GET request to url, read as text in the system's default encoding.
        ' exp_sql_ConnectionString expects either "host:port" or a bare host, and keeps the part
        ' before the colon.
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse
        Dim resStream As System.IO.Stream
        Dim streamRead As System.IO.StreamReader

        Try
            Dim strData As String

            ' Any exception returns "WebF", and an empty body returns "F".
            request = HttpWebRequest.Create(url)
            response = request.GetResponse()

            resStream = response.GetResponseStream()

            streamRead = New System.IO.StreamReader(resStream, System.Text.Encoding.Default)

            strData = streamRead.ReadToEnd()

            resStream.Close()

            If strData.Length = 0 Then
                Application.DoEvents()
                Return "F"
            Else
                Return strData
            End If
        Catch ex As Exception
            Return "WebF"
        End Try
    End Function

    ''' <summary>
    ''' Closes the shared SQLite connection as the form closes, so the database file is released.
    ''' </summary>
    Private Sub FormMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        '关闭窗体
        If conn.State = ConnectionState.Open Then
            conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' The arrow keys page the same way as the Prev and Next buttons and keep offset within 0 to
    ''' result_count - 1. With result_count 3, Right at offset 2 does nothing.
    ''' </summary>
    Private Sub FormMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Right
                If offset < result_count - 1 Then
                    offset += 1
                    serch()
                End If
            Case Keys.Left
                If offset > 0 Then
                    offset -= 1
                    serch()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Steps back one row. Because offset is not 0, serch keeps the earlier result_count and only
    ''' moves the LIMIT.
    ''' </summary>
    Private Sub ButtonPre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPre.Click
        If offset > 0 Then
            offset -= 1
            serch()
        End If
    End Sub

    ''' <summary>
    ''' Steps forward one row and stops at the last match.
    ''' </summary>
    Private Sub ButtonNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNext.Click
        If offset < result_count - 1 Then
            offset += 1
            serch()
        End If
    End Sub

    '窗体加载
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The order buttons start disabled; ButtonTest or ButtonUpload enables them once a tested
        ' connection string exists. SQLite_init must run before any search or save, because both
        ' use conn.
        ButtonPucharse.Enabled = False
        ButtonSale.Enabled = False
        ButtonEditDiret.Enabled = False
        SQLite_init()
    End Sub
    ''' <summary>
    ''' Turns a comma-separated spec into a SQL Server connection string and proves it works by
    ''' opening it once. The fields are: 0 server (or the DDNS user name), 1 database, 2 port, 3
    ''' password selector, 4 instance, 5 encoded password. A missing or empty field keeps its
    ''' default. The result is one of: the working connection string; an error text containing
    ''' "连接错误"; "WebF" or "F" from the DDNS lookup; "ERROR" in place of any error text when name is
    ''' given; or "" when something fails before connecting.
    ''' </summary>
    Public Function exp_sql_ConnectionString(ByVal DDNS As Boolean, ByVal ip As String, Optional ByVal name As String = "") As String
        Try
            Dim sqlerr As String = Now & "  测试SQL"
            Debug.WriteLine(Now & "  测试SQL")
            Dim array_ip(6) As String

            ' For example, "host,,1500" gives server host, database ds_shop (field 1 is empty),
            ' port 1500, and the default instance and password.
            array_ip = ip.Split(",")
            Dim ipServer As String = ip
            Dim ipDatabase As String = "ds_shop"
            Dim ipPort As String = "1433"
            ' The default password is decoded from a built-in string with offset 5. Fields 3 and 5
            ' can replace it.
            Dim ipConnectPassword As String = IsEncryptString("ENCODED_PASSWORD_1", 5, False)
            Dim ipInstance As String = "sqlexpress"
            Dim ConnectionString As String = ""
            '取出数组进行各种判断

            If array_ip.Length > 0 Then '第0位是ip
                ipServer = array_ip(0)
            End If
            If array_ip.Length > 1 Then
                If array_ip(1).Length > 0 Then
                    ipDatabase = array_ip(1) '第1位是 数据库
                End If
            End If
            If array_ip.Length > 2 Then
                If array_ip(2).Length > 0 Then
                    ipPort = array_ip(2) '第2位端口
                End If
            End If
            If array_ip.Length > 3 Then
                Try
                    If array_ip(3) = "v14" Then
                        ipConnectPassword = PW2014
                    ElseIf array_ip(3) = "ds" Then
                        ipConnectPassword = IsEncryptString("ENCODED_PASSWORD_2", 10, False)
                    End If
                Catch ex As Exception
                End Try
            End If
            If array_ip.Length > 4 Then '第4位是实例
                If array_ip(4).Length > 0 Then
                    ipInstance = array_ip(4)
                End If
            End If
            ' Field 5 is applied last, so it overrides whatever field 3 chose. It is decoded with
            ' offset 10.
            If array_ip.Length > 5 Then '第5位是密码
                If array_ip(5).Length > 0 Then
                    ipConnectPassword = IsEncryptString(array_ip(5), 10, False)
                End If
            End If
            ' With the example spec and DDNS off, the result is Data
            ' Source=host\sqlexpress,1500;Initial Catalog=ds_shop;... with user sa. Connection
            ' Timeout=1 makes Open give up after about one second.
            Dim ConnectionStringPublic As String = "\" & ipInstance & "," & ipPort & ";Initial Catalog=" & ipDatabase & ";Persist Security Info=True;User ID=sa;Password=" & ipConnectPassword & ";Connection Timeout=1"
            ' 申明一个新的SqlConnection连接数据库,
            Dim cconn1 As New SqlClient.SqlConnection()
            If DDNS Then
                ' In DDNS mode, field 0 is a user name that may carry an encoded "&pw=" part,
                ' which enCrakPname decodes. The lookup returns the host to connect to.
                Dim strurl As String = "http://ddns.example/sql/?user=" & enCrakPname(ipServer)
                Dim strHtml As String = getRegDDNS(strurl) ' 访问一个连接，返回 ip:port
                ' 判断返回结果 失败的时候内容长度为零
                If strHtml = "WebF" Or strHtml = "F" Then
                    If name.Length > 0 Then strHtml = "ERROR"
                    Return strHtml
                End If
                ' The port in the DDNS reply is dropped because the port comes from field 2, so
                ' "host:1433" becomes "host". A colon at index 0 leaves the text as it is.
                If strHtml.IndexOf(":") > 0 Then
                    strHtml = strHtml.Substring(0, strHtml.IndexOf(":"))
                End If
                cconn1.ConnectionString = "Data Source=" + strHtml + ConnectionStringPublic
            Else
                cconn1.ConnectionString = "Data Source=" + ipServer + ConnectionStringPublic
            End If
            Application.DoEvents()
            Try
                Debug.WriteLine(Now & "  测试SQL OPEN")
                ' Opening and closing once is the whole test. Only a successful open sets the
                ' string that is returned.
                cconn1.Open()
                cconn1.Close()
                ConnectionString = cconn1.ConnectionString
            Catch ex As SqlClient.SqlException When ex.Number = 17
                ' Error 17 yields its own text. Any other SqlException goes on to the Catch below.
                Select Case ex.Number
                    Case 17
                        Debug.WriteLine(Now & "  测试SQL错误")
                        ConnectionString = " 连接错误 :远程主机不在线" & vbCrLf & sqlerr
                        If name.Length > 0 Then ConnectionString = "ERROR"
                End Select
            Catch a As Exception
                ' For other failures, a login failure among them, the connection is retried once
                ' with PW2014 unless field 3 is "v14". With fewer than four fields, array_ip(3)
                ' throws and the inner Catch builds the error text.
                Try
                    If array_ip(3) <> "v14" Then
                        ' The retry replaces the password text inside the built connection string
                        ' with PW2014. If that open succeeds, the changed string is returned.
                        cconn1.ConnectionString = cconn1.ConnectionString.Replace(ipConnectPassword, PW2014)
                        cconn1.Open()
                        cconn1.Close()
                        ConnectionString = cconn1.ConnectionString
                    Else
                        Debug.WriteLine(Now & "  测试SQL错误" & a.Message)
                        ConnectionString = " 连接错误 " & a.Message & vbCrLf & sqlerr
                        If name.Length > 0 Then ConnectionString = "ERROR"
                    End If
                Catch ex As Exception
                    Debug.WriteLine(Now & "  测试SQL错误" & a.Message)
                    ConnectionString = " 连接错误 " & ex.Message & vbCrLf & sqlerr
                    If name.Length > 0 Then ConnectionString = "ERROR"
                End Try

            End Try
            Return ConnectionString
        Catch ex As Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Shows status text in the form's title bar. Callers go through Invoke when they are not on
    ''' the UI thread.
    ''' </summary>
    Private Sub show_info(ByVal publicinfo As String)
        Me.Text = publicinfo
    End Sub
    ''' <summary>
    ''' Runs the connection test for a spec and turns its result into feedback for the user. DDNS
    ''' failures get their own message boxes, an error text is shown as it is, and any other result
    ''' is stored in MySettingsConnectionStringReal. No name is passed, so "ERROR" never comes back
    ''' here. In every case the status ends up in the title.
    ''' </summary>
    Private Sub sql(ByVal DDNS As Boolean, ByVal ip As String, ByVal save As Boolean)
        Dim constr As String = exp_sql_ConnectionString(DDNS, ip)
        Select Case constr
            Case "WebF"
                constr = "DDNS服务器无法连接，请稍候再试。"
                MsgBox("DDNS服务器无法连接，请稍候再试。", MsgBoxStyle.Information, "DDNS网络故障")
                publicinfo = constr
            Case "F"
                constr = "DDNS授权失败，请联系管理员"
                MsgBox("DDNS授权失败，请联系管理员", MsgBoxStyle.Information, "DDNS授权失败")
                publicinfo = constr
            Case Else
                Try
                    ' An empty result, from an unexpected error before connecting, also passes this
                    ' check. It then leaves MySettingsConnectionStringReal empty, so the order
                    ' buttons stay disabled.
                    If constr.IndexOf("连接错误") = -1 Then
                        MySettingsConnectionStringReal = constr
                        publicinfo = "成功连接"
                        Application.DoEvents()
                    Else
                        publicinfo = constr
                        MsgBox(constr, MsgBoxStyle.Information, "出错")
                    End If
                Catch ex As Exception
                    publicinfo = constr
                    MsgBox(constr, MsgBoxStyle.Information, "出错")
                End Try
        End Select

        If Me.InvokeRequired Then
            Me.Invoke(New ShowInfoDelegate(AddressOf show_info), New Object() {publicinfo})
        Else
            Call show_info(publicinfo)
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A new search disables the order buttons, so ButtonTest or ButtonUpload must run again before
    ''' an order can be sent. Setting offset to 0 makes serch count the matches again.
    ''' </summary>
    Private Sub ButtonFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFind.Click
        ButtonPucharse.Enabled = False
        ButtonSale.Enabled = False
        ButtonEditDiret.Enabled = False
        ' Selecting the search text means the next input replaces it.
        TextBoxFind.SelectAll()
        offset = 0
        serch()
    End Sub

    Private Sub TextBoxFind_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFind.GotFocus
        TextBoxFind.SelectAll()
    End Sub

    ''' <summary>
    ''' Enter starts a fresh search from the first match, like ButtonFind, but does not change the
    ''' order buttons.
    ''' </summary>
    Private Sub TextBoxFind_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBoxFind.KeyDown
        If e.KeyCode = Keys.Enter Then
            offset = 0
            serch()
        End If
    End Sub
    ''' <summary>
    ''' Clears every product box, chooses one of three modes from the search text and the fuzzy
    ''' check box, loads the matching row into the boxes and LabelPID, and writes a position or
    ''' "无数据" to the title. The two paged modes fetch one row at a time with LIMIT offset,1 and
    ''' count matches only when offset is 0. Exact mode reads every row that matches, so the last
    ''' row read stays on the form. Any exception shows a message box and an "出错" status.
    ''' </summary>
    Private Sub serch()
        Try
            ' The paging buttons stay hidden unless a paged mode shows them again.
            ButtonPre.Visible = False
            ButtonNext.Visible = False
            LabelPos.Text = ""
            TextBoxUserCode.Text = ""
            TextBoxBarCode.Text = ""
            TextBoxProductName.Text = ""
            TextBoxPricePurchase.Text = ""
            TextBoxUnitPrice.Text = ""
            TextBoxUnitsInStock.Text = ""
            TextBoxProductName3.Text = ""
            TextBoxUnitsEdit.Text = ""
            TextBoxProductName2.Text = ""
            TextBoxQuantityPerUnit.Text = ""
            TextBoxQuantityPerUnit2nd.Text = ""
            TextBoxReorderLevel.Text = ""
            TextBoxCategoryID.Text = ""
            TextBoxSupplierID.Text = ""
            LabelPID.Text = ""
            Dim find As String = TextBoxFind.Text
            ' The text "上传资料" lists the pending rows, those whose ProductName3 starts with
            ' "Local-". saveDates and the order handlers walk the pending rows through this mode.
            If find = "上传资料" Then
                ' SQLite's LIMIT offset,count skips offset rows and returns count rows, so offset
                ' 2 gives the third pending product.
                txtfind = " where ProductName3 like 'Local-%'  limit " & offset & ",1"
                ButtonPre.Visible = True
                ButtonNext.Visible = True
                If offset = 0 Then
                    ' The count query reuses txtfind with its LIMIT 0,1 tail. count(*) yields a
                    ' single row, so that limit does not change the count. If SQLite_quiry returns
                    ' "false", CInt throws and the Catch below reports the error.
                    result_count = CInt(SQLite_quiry("select count(*) From Products" & txtfind))
                    If result_count > 0 Then
                        ButtonPre.Enabled = False
                        ButtonNext.Enabled = True
                        LabelPos.Text = "1" & "/" & CStr(result_count)
                    Else
                        ' With no match, the search text moves into the barcode box, where save or
                        ' ButtonAdd would store it, and the search box is cleared.
                        TextBoxBarCode.Text = TextBoxFind.Text
                        TextBoxFind.Text = ""
                        publicinfo = "无数据"
                        If Me.InvokeRequired Then
                            Me.Invoke(New ShowInfoDelegate(AddressOf show_info), New Object() {publicinfo})
                        Else
                            Call show_info(publicinfo)
                        End If
                        Exit Sub
                    End If
                Else
                    ' With result_count 3, offset 1 shows "2/3" with both buttons enabled, and
                    ' offset 2 shows "3/3" with Next disabled. The keys and buttons never move
                    ' offset past result_count - 1.
                    If offset = 0 Then
                        'first
                        ButtonPre.Enabled = False
                        ButtonNext.Enabled = True
                        LabelPos.Text = CStr(offset + 1) & "/" & CStr(result_count)
                    ElseIf offset < result_count - 1 Then
                        ButtonPre.Enabled = True
                        ButtonNext.Enabled = True
                        LabelPos.Text = CStr(offset + 1) & "/" & CStr(result_count)
                    ElseIf offset = result_count - 1 Then
                        ButtonPre.Enabled = True
                        ButtonNext.Enabled = False
                        LabelPos.Text = CStr(offset + 1) & "/" & CStr(result_count)
                    End If
                End If
            Else
                If CheckBoxFindMH.Checked Then
                    ' Fuzzy mode matches the text anywhere in UserCode, BarCode or ProductName,
                    ' with single quotes doubled for SQL. An empty box drops the WHERE clause, so
                    ' the search pages through every product.
                    txtfind = IIf(TextBoxFind.TextLength > 0, " where UserCode like '%" & TextBoxFind.Text.Replace("'", "''") & "%' or BarCode like '%" & TextBoxFind.Text.Replace("'", "''") & "%' or ProductName like '%" & TextBoxFind.Text.Replace("'", "''") & "%' ", "") & " limit " & offset & ",1"
                    ButtonPre.Visible = True
                    ButtonNext.Visible = True
                    If offset = 0 Then
                        result_count = CInt(SQLite_quiry("select count(*) From Products" & txtfind))
                        If result_count > 0 Then
                            ButtonPre.Enabled = False
                            ButtonNext.Enabled = True
                            LabelPos.Text = "1" & "/" & CStr(result_count)
                        Else
                            TextBoxBarCode.Text = TextBoxFind.Text
                            publicinfo = "无数据"
                            TextBoxFind.Text = ""
                            If Me.InvokeRequired Then
                                Me.Invoke(New ShowInfoDelegate(AddressOf show_info), New Object() {publicinfo})
                            Else
                                Call show_info(publicinfo)
                            End If
                            Exit Sub
                        End If
                    Else
                        If offset = 0 Then
                            'first
                            ButtonPre.Enabled = False
                            ButtonNext.Enabled = True
                            LabelPos.Text = CStr(offset + 1) & "/" & CStr(result_count)
                        ElseIf offset < result_count - 1 Then
                            ButtonPre.Enabled = True
                            ButtonNext.Enabled = True
                            LabelPos.Text = CStr(offset + 1) & "/" & CStr(result_count)
                        ElseIf offset = result_count - 1 Then
                            ButtonPre.Enabled = True
                            ButtonNext.Enabled = False
                            LabelPos.Text = CStr(offset + 1) & "/" & CStr(result_count)
                        End If

                    End If
                Else
                    ' Exact mode compares the whole text with UserCode or BarCode and has no
                    ' LIMIT, so it neither pages nor counts.
                    If TextBoxFind.TextLength > 0 Then txtfind = " where UserCode = '" & TextBoxFind.Text.Replace("'", "''") & "' or BarCode = '" & TextBoxFind.Text.Replace("'", "''") & "'"
                    ' In exact mode, an empty box only prompts for a code and leaves the form
                    ' cleared.
                    If Not (TextBoxFind.TextLength > 0) Then
                        publicinfo = "请输入条码或者编号"
                        If Me.InvokeRequired Then
                            Me.Invoke(New ShowInfoDelegate(AddressOf show_info), New Object() {publicinfo})
                        Else
                            Call show_info(publicinfo)
                        End If
                        Exit Sub
                    End If
                End If
            End If
            ' conn is reopened here if something has closed it.
            If conn.State <> ConnectionState.Open Then conn.Open()
            Dim cmd As SQLiteCommand = New SQLiteCommand(conn)
            ' The column order fixes the indexes read below. Index 7 is ProductID, which goes into
            ' LabelPID; index 8 is UnitsOnOrder, which is shown as the edit quantity.
            cmd.CommandText = "select  UserCode,BarCode,ProductName,PricePurchase,UnitPrice,UnitsInStock," _
            & "ProductName3,ProductID,UnitsOnOrder,ProductName2,QuantityPerUnit,QuantityPerUnit2nd,ReorderLevel,CategoryID,SupplierID from  [Products]" & txtfind

            Dim reader As SQLiteDataReader = cmd.ExecuteReader()
            Dim reval As Boolean = False
            While reader.Read()
                ' A NULL column leaves its box empty, because every box was cleared above. Numbers
                ' go into the boxes as text in the current culture, which is why save and the
                ' upload code pass them through sqlNumber or turn commas into dots.
                If Not reader.Item(0) Is System.DBNull.Value Then : TextBoxUserCode.Text = reader.GetString(0) : End If
                If Not reader.Item(1) Is System.DBNull.Value Then : TextBoxBarCode.Text = reader.GetString(1) : End If
                If Not reader.Item(2) Is System.DBNull.Value Then : TextBoxProductName.Text = reader.GetString(2) : End If
                If Not reader.Item(3) Is System.DBNull.Value Then : TextBoxPricePurchase.Text = reader.GetDecimal(3) : End If
                If Not reader.Item(4) Is System.DBNull.Value Then : TextBoxUnitPrice.Text = reader.GetDecimal(4) : End If
                If Not reader.Item(5) Is System.DBNull.Value Then : TextBoxUnitsInStock.Text = reader.GetDouble(5) : End If
                If Not reader.Item(6) Is System.DBNull.Value Then : TextBoxProductName3.Text = reader.GetString(6) : End If
                ' LabelPID is the row key: save updates the row it names, and the order lines send
                ' it as ProductID.
                If Not reader.Item(7) Is System.DBNull.Value Then : LabelPID.Text = reader.GetInt32(7) : End If
                If Not reader.Item(8) Is System.DBNull.Value Then : TextBoxUnitsEdit.Text = reader.GetDouble(8) : End If
                If Not reader.Item(9) Is System.DBNull.Value Then : TextBoxProductName2.Text = reader.GetString(9) : End If
                If Not reader.Item(10) Is System.DBNull.Value Then : TextBoxQuantityPerUnit.Text = reader.GetInt32(10) : End If
                If Not reader.Item(11) Is System.DBNull.Value Then : TextBoxQuantityPerUnit2nd.Text = reader.GetInt32(11) : End If
                If Not reader.Item(12) Is System.DBNull.Value Then : TextBoxReorderLevel.Text = reader.GetDouble(12) : End If
                If Not reader.Item(13) Is System.DBNull.Value Then : TextBoxCategoryID.Text = reader.GetInt32(13) : End If
                If Not reader.Item(14) Is System.DBNull.Value Then : TextBoxSupplierID.Text = reader.GetInt64(14) : End If
                reval = True
            End While
            reader.Close()
            ' On success the title shows the 1-based position; offset 0 of 3 shows "1/3".
            publicinfo = CStr(offset + 1) & "/" & CStr(result_count)
            If Not reval Then
                ' When nothing was read, the search text goes into the barcode box, as in the
                ' no-match case above.
                TextBoxBarCode.Text = TextBoxFind.Text
                publicinfo = " 无数据"
            End If
            If Me.InvokeRequired Then
                Me.Invoke(New ShowInfoDelegate(AddressOf show_info), New Object() {publicinfo})
            Else
                Call show_info(publicinfo)
            End If
            cmd.Dispose()

        Catch ex As Exception
            ' Errors appear both in a message box and in the title.
            MsgBox(ex.Message)
            publicinfo = "出错:" & ex.Message
            If Me.InvokeRequired Then
                Me.Invoke(New ShowInfoDelegate(AddressOf show_info), New Object() {publicinfo})
            Else
                Call show_info(publicinfo)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as Buttoncfg_Click, except that it does not hide the menu.
    ''' </summary>
    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            FormRemoteConStrAgente.ShowDialog()
            If FormRemoteConStrAgente.DialogResult = System.Windows.Forms.DialogResult.OK Then
                Dim constr As String = FormRemoteConStrAgente.constr
                MySettingsConnectionString = constr
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Hides the menu and opens FormRemoteConStrAgente modally; on OK, its constr becomes
    ''' MySettingsConnectionString. The value is held only in memory, and ButtonTest and
    ''' ButtonUpload reload the field from the config table before they test.
    ''' </summary>
    Private Sub Buttoncfg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buttoncfg.Click
        Try
            PanelMenu.Hide()
            FormRemoteConStrAgente.ShowDialog()
            If FormRemoteConStrAgente.DialogResult = DialogResult.OK Then
                Dim constr As String = FormRemoteConStrAgente.constr
                MySettingsConnectionString = constr
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TextBoxFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFind.TextChanged

    End Sub
    ''' <summary>
    ''' 待上传按钮
    ''' </summary>
    Private Sub ButtonUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpload.Click
        ' Acts only while the button reads "待上传". It shows the first pending product and, when the
        ' config table holds a connection spec, tests that spec through sql(), passing the ddns
        ' row's value as the DDNS flag. Once a tested connection string exists, from this call or
        ' an earlier one, it loads the saved remark and enables the order buttons.
        Dim newip As String
        Select Case ButtonUpload.Text.Trim()
            Case "待上传"
                '上传资料
                offset = 0
                TextBoxFind.Text = "上传资料"
                serch()
                MySettingsConnectionString = SQLite_quiry("select value from  config where name='ConnectionString'")
                ' SQLite_quiry returns "false" when the local database cannot be read, so that
                ' value is skipped in the same way as an empty spec.
                If MySettingsConnectionString.Length > 0 And (MySettingsConnectionString <> "false") Then ''如果有最近
                    newip = SQLite_quiry("select value from  config where name='ddns'")
                    Me.Text = "正在测试连接"
                    sql(IIf(newip.Length > 0, newip, False), MySettingsConnectionString, False) 'DDNS 方式
                End If
                If MySettingsConnectionStringReal.Length > 0 Then
                    TextBoxRemark.Text = SQLite_quiry("select value from  config where name='remark'")
                    ButtonPucharse.Enabled = True
                    ButtonSale.Enabled = True
                    ButtonEditDiret.Enabled = True
                End If
        End Select
    End Sub
    ''' <summary>
    ''' 保存
    ''' </summary>
    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        save()
    End Sub
    ''' <summary>
    ''' Writes the form's boxes into the local Products row named by LabelPID and marks the row
    ''' pending for upload.
    ''' </summary>
    Private Sub save()
        ' With no current row, a placeholder row is inserted first. AUTOINCREMENT ids only grow,
        ' so the highest ProductID is the row just inserted, and the update below then fills it.
        If LabelPID.Text = "" Then
            SQLite_quiry("insert into Products(UserCode, BarCode, ProductName, PricePurchase, UnitPrice) values('xx','x','xxx',1,1)")
            LabelPID.Text = SQLite_quiry(" select ProductID from Products  order by ProductID desc   limit 1") ' before update get id 
        End If
        Dim changeStr As String = "insert into Products(UserCode, BarCode, ProductName,ProductName2, PricePurchase, UnitPrice,UnitPrice2, " _
            & "ProductName3,Discount,Tax,QuantityPerUnit,QuantityPerUnit2nd,Picture,UnitsInStock,CategoryID,timestamp)" _
            & " values(@UserCode,@BarCode,@ProductName,@ProductName2,@PricePurchase,@UnitPrice ,@UnitPrice2,@ProductName3 ,@Discount,@Tax ,@QuantityPerUnit,@QuantityPerUnit2nd ,@CategoryID,@UnitsInStock,@UnitsEdit ,@CategoryID,@timestamp)"
        ' The marker is written into the box first, so the update below stores it and the form
        ' shows it.
        TextBoxProductName3.Text = "Local-" & Date.Now.Date.Day & "/" & Date.Now.Date.Month & "/" & Date.Now.Date.Year
        ' ProductName3 is set to "Local-" plus day/month/year without zero padding, which is the
        ' marker the "上传资料" search lists. The quantity field 数量 is stored in UnitsOnOrder, and
        ' serch reads it back from there. The numbers go through sqlNumber, since the boxes show them
        ' in the device's culture, and an empty box becomes NULL, which serch skips.
        changeStr = "update  Products set UserCode='" & TextBoxUserCode.Text.Replace("'", "''") & "', BarCode='" & TextBoxBarCode.Text.Replace("'", "''") & "'," _
        & " ProductName='" & TextBoxProductName.Text.Replace("'", "''") & "', PricePurchase=" & sqlNumber(TextBoxPricePurchase.Text) & ", UnitPrice=" & sqlNumber(TextBoxUnitPrice.Text) & ", ProductName3='" & TextBoxProductName3.Text.Replace("'", "''") & "'" _
        & ",UnitsInStock=" & sqlNumber(TextBoxUnitsInStock.Text) & ",UnitsOnOrder=" & sqlNumber(TextBoxUnitsEdit.Text) & ",ProductName2='" & TextBoxProductName2.Text.Replace("'", "''") & "',QuantityPerUnit=" & sqlNumber(TextBoxQuantityPerUnit.Text) & ",QuantityPerUnit2nd=" & sqlNumber(TextBoxQuantityPerUnit2nd.Text) & ",ReorderLevel=" & sqlNumber(TextBoxReorderLevel.Text) & ",CategoryID=" & sqlNumber(TextBoxCategoryID.Text) & ",SupplierID=" & sqlNumber(TextBoxSupplierID.Text) & " where ProductID=" & LabelPID.Text
        ' The update runs on the shared connection, and the ProductID in its WHERE clause comes
        ' straight from LabelPID.
        SQLite_quiry(changeStr)
    End Sub
    ''' <summary>
    ''' Direct edit: saveDates(True) also overwrites the server's stock with UnitsInStock and
    ''' creates no order.
    ''' </summary>
    Private Sub ButtonEditDiret_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonEditDiret.Click
        saveDates(True)

    End Sub
    ''' <summary>
    ''' Parses the text in the current culture and writes it back with a dot as the decimal sign for
    ''' SQL. In a culture that uses a decimal comma, "1,5" becomes "1.5"; "" or "abc" becomes NULL.
    ''' Every numeric column in save and saveDates goes through this function.
    ''' </summary>
    Private Function sqlNumber(ByVal text As String) As String
        If IsNumeric(text) Then
            Return CDbl(text).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return "NULL"
    End Function
    ''' <summary>
    ''' Sends the pending products. False, after a message, when the server answers with an error.
    ''' </summary>
    Private Function saveDates(Optional ByVal editstockb As Boolean = False) As Boolean

        ' For each pending local product, sends an insert-if-missing followed by an update keyed
        ' by UserCode to the server's Products table. Returns False only when a batch reply is not
        ' empty. With editstockb True it also sets the server's stock and then offers to clear the
        ' pending markers; otherwise it goes back to the first pending product so that an order
        ' can walk the same rows.
        Dim taxa As Double = 0.21 '设置税率
        Dim orderremark As String = ""
        Dim updatemorebase As String
        Dim sb As New StringBuilder()
        Dim reply As String = ""

        ' Each pass sends the record shown on the form and then calls serch to step to the next
        ' one, starting from the first pending product whatever the form shows.
        TextBoxFind.Text = "上传资料"
        offset = 0
        serch()
        ' With result_count 0, serch has already shown "无数据" and the loop body never runs. Nothing
        ' is sent and the reply stays empty, so the call counts as a success.
        For i As Integer = 0 To result_count - 1
        ' Non-numeric pack sizes, category and supplier fall back to 1. IIf returns the box text,
        ' which VB converts to Integer on assignment, so "12" becomes 12.
        Dim quantityperunit As Integer = IIf(IsNumeric(TextBoxQuantityPerUnit.Text), TextBoxQuantityPerUnit.Text, 1)
        Dim quantityperunit2nd As Integer = IIf(IsNumeric(TextBoxQuantityPerUnit2nd.Text), TextBoxQuantityPerUnit2nd.Text, 1)
        Dim categoryid As Integer = IIf(IsNumeric(TextBoxCategoryID.Text), TextBoxCategoryID.Text, 1)
        Dim supplierid As Integer = IIf(IsNumeric(TextBoxSupplierID.Text), TextBoxSupplierID.Text, 1)
        ' The doubled quote makes [MarketingNO] an empty string literal in the UPDATE.
        Dim marketingno As String = "''"

        ' Only the direct-edit path sends the stock column; order uploads do not change the
        ' server's stock.
        Dim editstock As String = IIf(editstockb, ",UnitsInStock = " & sqlNumber(TextBoxUnitsInStock.Text), "")

        updatemorebase = " ,ProductName2='" & TextBoxProductName2.Text.Replace("'", "''") & "'," & _
        "QuantityPerUnit='" & quantityperunit & "'," & _
        "QuantityPerUnit2nd='" & quantityperunit2nd & "'," & _
        "ReorderLevel=" & sqlNumber(TextBoxReorderLevel.Text) & "," & _
        "CategoryID='" & categoryid & "'," & _
        "SupplierID='" & supplierid & "'"
        Dim count As Integer = 0

            ' The stub INSERT runs only when the code is not yet on the server. The UPDATE that
            ' follows overwrites the row with this UserCode.
            sb.Append("INSERT INTO Products ([UserCode], [BarCode], [ProductName], [PricePurchase], [UnitPrice]) SELECT N'" & TextBoxUserCode.Text.Replace("'", "''") & "',N'" & TextBoxBarCode.Text.Replace("'", "''") & "',N'xx',0,0 WHERE NOT EXISTS (SELECT * FROM Products WHERE UserCode = N'" & TextBoxUserCode.Text.Replace("'", "''") & "');")
            ' ProductName3 on the server gets the bare d/m/yyyy date without the "Local-" prefix.
            ' Tax gets taxa with any comma turned into a dot, so it reads 0.21 in every culture.
            sb.Append("UPDATE   Products   SET  UserCode = N'" & TextBoxUserCode.Text.Replace("'", "''") & "',BarCode = N'" & TextBoxBarCode.Text.Replace("'", "''") & "',ProductName = N'" & TextBoxProductName.Text.Replace("'", "''") & "', Tax='" & taxa.ToString.Replace(",", ".") & "', PricePurchase = " & sqlNumber(TextBoxPricePurchase.Text) & ",UnitPrice = " & sqlNumber(TextBoxUnitPrice.Text) & ",ProductName3 = '" & Date.Now.Date.Day & "/" & Date.Now.Date.Month & "/" & Date.Now.Date.Year & "',[MarketingNO]=" & marketingno & updatemorebase & editstock & "  WHERE UserCode = '" & TextBoxUserCode.Text.Replace("'", "''") & "' ;")

            ' Statements are sent in batches once the text passes 50000 characters. The remainder
            ' is sent after the loop. Each reply is "" on success and is kept.
            If sb.ToString.Length > 50000 Then
                Application.DoEvents()
                reply &= SQL_quiry(MySettingsConnectionStringReal, sb.ToString, False)
                sb = New StringBuilder()
            End If
            ' Advancing offset and calling serch refills the boxes with the next pending row for
            ' the next pass. On the last row offset does not change, so the loop ends with the
            ' last product shown.
            If offset < result_count - 1 Then
                offset += 1
                serch()
            End If
        Next
        Try
            ' SQL_quiry returns "false" when it cannot connect, which also makes reply non-empty.
            If sb.Length > 0 Then reply &= SQL_quiry(MySettingsConnectionStringReal, sb.ToString, False)
        Catch ex As Exception
        End Try
        ' An error leaves the pending products as they are, and no order follows.
        If reply.Length > 0 Then
            MsgBox("上传商品遇到错误,请检查远端主机是否连线." & reply)
            Return False
        End If
        ' An order goes on from the first pending product and asks its own question at its end.
        If Not editstockb Then
            offset = 0
            serch()
            Return True
        End If
        Dim sqlupdate As String
        ' Clearing replaces the "Local-" marker with today's date, so those rows leave the pending
        ' list but keep their data.
        If MsgBox("直接修改商品表完成，清空待上传数据吗？", vbYesNo, "操作完毕") = MsgBoxResult.Yes Then
            sqlupdate = "update  Products set ProductName3='" & Date.Now.Date.Day & "/" & Date.Now.Date.Month & "/" & Date.Now.Date.Year & "' where ProductName3 like 'Local-%' "
            SQLite_quiry(sqlupdate)
        End If

        ' After a direct edit, offset is 0 and the search box is empty.
        ButtonUpload.Text = "待上传"
        PanelMenu.Visible = False
        offset = 0
        TextBoxFind.Text = ""
        serch()
        Return True
    End Function
    ''' <summary>
    ''' 进货单
    ''' </summary>
    Private Sub ButtonPucharse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPucharse.Click
        ' Creates a purchase order on the server from the pending products. It pushes the
        ' products, inserts the header and reads its id, and sends one detail line per pending
        ' row. It then sets the header's SubTotal from the lines and offers to clear the pending
        ' markers.
        Try
            Dim employeeid As String = "PDA"
            ' The remark gets the prefix "Desde PDA", and its quotes are doubled for the N'...'
            ' literal.
            Dim remark As String = ("Desde PDA" & TextBoxRemark.Text).Replace("'", "''")
            ' saveDates pushes the product edits first, then goes back to the first pending
            ' product for the order's lines.
            If Not saveDates() Then Exit Sub
            Dim nomina As Integer = 1
            Dim almacen As Integer = 1
            Dim quantity As Integer = 0
            Dim Bultos As Integer = 0
            Dim preciov As Double = 0
            Dim preciovs As String
            Try
                ' SubTotal starts as this fixed value and is replaced by the sum of the lines once
                ' they are stored.
                preciov = 9999
            Catch ex As Exception
            End Try
            preciovs = preciov.ToString
            Try
                preciovs = preciov.ToString().Replace(",", ".")
            Catch ex As Exception
            End Try
            Dim fechas As String = Date.Now.ToString
            Dim fecham As String = Date.Now.ToString
            Try
                ' Dates are written in year-month-day order without zero padding for the SQL
                ' literal; fecham adds hours and minutes.
                fechas = Format(Date.Now, "yyyy-M-d")
                fecham = Format(Date.Now, "yyyy-M-d H:mm")
            Catch ex As Exception

            End Try
            Dim notas As String = "打单机器名"
            Dim status As String = "0"
            Dim estado As String = "服务中"
            Dim formapago As String = "Cash"

            Dim sqlstring As String = "INSERT INTO [Purchase] ([SupplierID], [EmployeeID], [OrderDate],  [Final], [Status], [SubTotal] ," & _
                             " [Remark]) VALUES ( " & _
                           almacen & "," & nomina & ",'" & fechas & "','" & status & "','" & estado & "'," & preciovs & ",N'" & remark & "'); select scope_identity()"
            ' With no_msg True, the id comes back as text. If the header insert fails, SQL_quiry
            ' returns "" or "false", CInt throws, and the outer Catch shows the error before any
            ' line is sent.
            Dim OrderID As Integer = CInt(SQL_quiry(MySettingsConnectionStringReal, sqlstring, True)) ' OrderID = scope_identity()
            If IsNumeric(OrderID) Then
                Dim IVA21 As Integer = 1
                Dim subtitle1 As Integer = 1
                Dim subtitle2 As Integer = 1
                Dim codart As Integer = 1
                Dim codigo_b As String = ""
                Dim codigo_user As String = ""
                Dim concepto As String = ""
                Dim unidades As Double = 1
                Dim preciocompra As Double = 0
                Dim precioventa As Double = 0
                Dim iva As Integer = 1
                Dim dto As Integer = 0
                Dim Reintegro As Double = 0
                Dim LineUnidades As Double = 0
                Dim sb As New StringBuilder()
                Dim failed As String = ""
                Dim count As Integer = 0

                ' Each pass reads the product currently in the boxes, so the loop depends on
                ' saveDates having left offset at 0 on the first pending row.
                For i As Integer = 0 To result_count - 1
                    codart = CInt(LabelPID.Text)
                    codigo_b = TextBoxBarCode.Text
                    codigo_user = TextBoxUserCode.Text.Replace("'", "''")
                    concepto = TextBoxProductName.Text.Replace("'", "''")
                    ' CDbl throws on an empty or non-numeric quantity or price box. That ends in
                    ' the outer Catch after the header has been inserted.
                    unidades = CDbl(TextBoxUnitsEdit.Text)
                    preciocompra = CDbl(TextBoxPricePurchase.Text)
                    precioventa = CDbl(TextBoxUnitPrice.Text)
                    ' Purchase lines store the purchase price as UnitPrice and the sale price as
                    ' PriceSale. Commas in the numbers become dots so SQL can parse them.
                    sqlstring = "INSERT INTO [Purchase Details] ([OrderID], [ProductID], [UserCode], [ProductName], [UnitPrice], [Discount],[Quantity],[QuantityPerUnit2nd],[QuantityPerUnit],[Bultos2nd],[Bultos] ,[Tax],PriceSale ) VALUES (" & OrderID & ",'" & codart & "','" & codigo_user & "',N'" & concepto.Replace("'", "") & "'," & preciocompra.ToString.Replace(",", ".") & "," & dto & "," & unidades.ToString.Replace(",", ".") & "," & iva & "," & IVA21 & "," & subtitle1 & "," & subtitle2 & "," & Reintegro & "," & precioventa.ToString.Replace(",", ".") & ");"
                    sb.Append(sqlstring)
                    If sb.ToString.Length > 50000 Then
                        Application.DoEvents()
                        failed &= SQL_quiry(MySettingsConnectionStringReal, sb.ToString, False)
                        sb = New StringBuilder()
                    End If

                    If offset < result_count - 1 Then
                        offset += 1
                        serch()
                    End If
                Next
                ' The trailing select gives a numeric reply only if the last batch ran. With
                ' no_msg True, errors come back as "", and a failed batch is reported below.
                If IsNumeric(SQL_quiry(MySettingsConnectionStringReal, sb.ToString & "select scope_identity()", True)) AndAlso failed = "" Then
                    ' SubTotal becomes sum(UnitPrice*Quantity) over the lines: 3 at 2.5 and 1 at 4
                    ' give 11.5. A sum that comes back empty makes CDbl throw into the outer
                    ' Catch.
                    Dim total_s As Double = CDbl(SQL_quiry(MySettingsConnectionStringReal, "SELECT sum([UnitPrice]*[Quantity]) as stotal   FROM  [Purchase Details] where OrderID=" & OrderID, True))
                    SQL_quiry(MySettingsConnectionStringReal, "update Purchase  set SubTotal=" & total_s.ToString.Replace(",", ".") & "  where OrderID=" & OrderID, False)
                    Dim sqlupdate As String
                    ' The confirmation shows the new order number; answering Yes clears the
                    ' pending markers the same way saveDates does.
                    If MsgBox("生成远端进货单完成" & vbCrLf & vbCrLf & "单据编号: " & OrderID & vbCrLf & "清空待上传数据吗？", vbYesNo, "操作完毕") = MsgBoxResult.Yes Then
                        sqlupdate = "update  Products set ProductName3='" & Date.Now.Date.Day & "/" & Date.Now.Date.Month & "/" & Date.Now.Date.Year & "' where ProductName3 like 'Local-%' "
                        SQLite_quiry(sqlupdate)
                    End If

                    ' The form then returns to an empty search with the menu hidden.
                    ButtonUpload.Text = "待上传"
                    PanelMenu.Visible = False
                    offset = 0
                    TextBoxFind.Text = ""
                    serch()

                Else
                    MsgBox("添加订单遇到错误,请检查远端主机是否连线." & failed)
                End If
            Else
                MsgBox("添加订单遇到错误,请检查远端主机是否连线.")
            End If
        Catch ex As Exception
            MsgBox("添加订单遇到错误,请检查远端主机是否连线." & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' 销售单
    ''' </summary>
    Private Sub ButtonSale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSale.Click
        ' Creates a sales order in the same way as ButtonPucharse_Click, using the Orders and
        ' Order Details tables. The products are pushed first, then the header, the lines and the
        ' recomputed SubTotal.
        Try
            If Not saveDates() Then Exit Sub
            Dim remark As String = ("Desde PDA" & TextBoxRemark.Text).Replace("'", "''")
            Dim CustomerID As Integer = 1
            Dim EmployeeID As Integer = 1
            Dim ProductsID As Integer = 0
            Dim Bultos As Integer = 0
            Dim PriceBase As Double = 0
            Dim TotalBase As String
            Try
                ' This fixed value goes into the header's SubTotal column and is replaced by the
                ' line total at the end.
                PriceBase = 999
            Catch ex As Exception
            End Try
            TotalBase = PriceBase.ToString
            Try
                TotalBase = PriceBase.ToString().Replace(",", ".")
            Catch ex As Exception
            End Try
            Dim fechas As String = Date.Now.ToString
            Dim fecham As String = Date.Now.ToString
            Try
                fechas = Format(Date.Now, "yyyy-M-d")
                fecham = Format(Date.Now, "yyyy-M-d H:mm")
            Catch ex As Exception
            End Try
            Dim notas As String = "打单机器名"
            Dim status As String = "0"
            Dim estado As String = "服务中"
            Dim formapago As String = ""
            Dim factura As Integer = 0
            Dim albaran As Integer = 0
            Dim subtotal As Double = 0
            Dim PayCash As Double = 0
            Dim Cash As Double = 0
            Dim VISA As Double = 0
            Dim PayOthers As Double = 0
            Dim TributeUnit As Boolean = True
            Dim Profits As Double = 0
            Dim TributeC As Double = 0
            Dim TributeUnitPrice As Double = 0
            Dim FacturaTotal As Double = 0
            Dim FacturaTipoIVA As Double = 0
            Dim PedidoStock As Double = 0 '单据冻结锁定的库存数量
            Dim Discount As Double = 0 '整单折扣
            Dim ShipPostalCode As Integer = 0

            Dim sqlstring As String = ""
            ' The header carries customer 1, employee 1, zero amounts and the status text. The
            ' trailing select scope_identity() returns the new OrderID through SQL_quiry with
            ' no_msg True.
            sqlstring = sqlstring & "INSERT INTO [Orders] ([CustomerID], [EmployeeID], [OrderDate],  [Final], [Status],  [FacturaID], [AlbaranID], [RequiredDate],  [ShipName], [ShipAddress],   [Remark],  [SubTotal], [ValueAddTax], [Receivd], [PayMode], [Cash], [VISA],  [PayOthers], [TaxInclude],  [Profits], [TaxC], [PriceBase],  [PriceIncTax], [AttachTax],[ShipPostalCode],[Discount]) VALUES ( " & CustomerID & "," & EmployeeID & ",'" & fechas & "','" & status & "',N'" & estado & "'," & factura & "," & albaran & ",'" & fecham & "','" & PedidoStock & "','" & notas & "',N'" & remark & "','" & TotalBase & "'," & subtotal & "," & PayCash & ",'" & formapago & "'," & Cash & "," & VISA & "," & PayOthers & ",'" & TributeUnit & "'," & Profits & "," & TributeC & "," & TributeUnitPrice & "," & FacturaTotal & "," & FacturaTipoIVA & ",'" & ShipPostalCode & "'," & Discount & ") select scope_identity()"
            Dim OrderID As Integer = CInt(SQL_quiry(MySettingsConnectionStringReal, sqlstring, True)) ' OrderID = scope_identity()
            If IsNumeric(OrderID) Then
                Dim IVA21 As Integer = 1
                Dim subtitle1 As Integer = 1
                Dim subtitle2 As Integer = 1
                Dim codart As Integer = 1
                Dim codigo_b As String = ""
                Dim codigo_user As String = ""
                Dim concepto As String = ""
                Dim unidades As Double = 1
                Dim preciocompra As Double = 0
                Dim precioventa As Double = 0
                Dim iva As Integer = 1
                Dim dto As Integer = 0
                Dim Reintegro As Double = 0
                Dim LineUnidades As Double = 0
                Dim sb As New StringBuilder()
                Dim failed As String = ""
                Dim count As Integer = 0

                For i As Integer = 0 To result_count - 1
                    codart = CInt(LabelPID.Text)
                    codigo_b = TextBoxBarCode.Text.Replace("'", "''")
                    codigo_user = TextBoxUserCode.Text.Replace("'", "''")
                    concepto = TextBoxProductName.Text.Replace("'", "''")
                    ' The quantity comes from the edit quantity box, which serch fills from
                    ' UnitsOnOrder.
                    unidades = CDbl(TextBoxUnitsEdit.Text)
                    preciocompra = CDbl(TextBoxPricePurchase.Text)
                    precioventa = CDbl(TextBoxUnitPrice.Text)
                    ' Prices and quantity have commas turned into dots, as in the purchase lines.
                    sqlstring = "INSERT INTO [Order Details] ([OrderID], [ProductID], [BarCode], [UserCode], [ProductName], [UnitPricePuchase], [UnitPrice], [Discount],[Quantity],[QuantityPerUnit2nd],[QuantityPerUnit],[Bultos2nd],[Bultos] ,[Tax], [TaxC] ) VALUES (" & OrderID & "," & codart & ",'" & codigo_b & "','" & codigo_user & "',N'" & concepto.Replace("'", "") & "'," & preciocompra.ToString.Replace(",", ".") & "," & precioventa.ToString.Replace(",", ".") & "," & dto & "," & unidades.ToString.Replace(",", ".") & "," & iva & "," & IVA21 & "," & subtitle1 & "," & subtitle2 & "," & Reintegro & "," & LineUnidades & ");"
                    sb.Append(sqlstring)
                    If sb.ToString.Length > 50000 Then
                        Application.DoEvents()
                        failed &= SQL_quiry(MySettingsConnectionStringReal, sb.ToString, False)
                        sb = New StringBuilder()
                    End If
                    If offset < result_count - 1 Then
                        offset += 1
                        serch()
                    End If
                Next
                If IsNumeric(SQL_quiry(MySettingsConnectionStringReal, sb.ToString & "select scope_identity()", True)) AndAlso failed = "" Then
                    ' Here UnitPrice holds the sale price, so SubTotal is the sale value of the
                    ' lines: 2 at 1.5 gives 3.
                    Dim total_s As Double = CDbl(SQL_quiry(MySettingsConnectionStringReal, "SELECT sum([UnitPrice]*[Quantity]) as stotal   FROM  [Order Details] where OrderID=" & OrderID, True))
                    SQL_quiry(MySettingsConnectionStringReal, "update Orders  set SubTotal=" & total_s.ToString.Replace(",", ".") & "  where OrderID=" & OrderID, False)
                    Dim sqlupdate As String
                    If MsgBox("生成远端销售单完成" & vbCrLf & vbCrLf & "单据编号: " & OrderID & vbCrLf & "清空待上传数据吗？", vbYesNo, "操作完毕") = MsgBoxResult.Yes Then
                        sqlupdate = "update  Products set ProductName3='" & Date.Now.Date.Day & "/" & Date.Now.Date.Month & "/" & Date.Now.Date.Year & "' where ProductName3 like 'Local-%' "
                        SQLite_quiry(sqlupdate)
                    End If

                    ButtonUpload.Text = "待上传"
                    PanelMenu.Visible = False
                    offset = 0
                    TextBoxFind.Text = ""
                    serch()

                Else
                    MsgBox("添加订单遇到错误,请检查远端主机是否连线." & failed)
                End If
            Else
                MsgBox("添加订单遇到错误,请检查远端主机是否连线.")
            End If
        Catch ex As Exception
            MsgBox("添加订单遇到错误,请检查远端主机是否连线." & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the remark into its config row whenever the box loses focus. Only an UPDATE runs, so
    ''' the row must already exist.
    ''' </summary>
    Private Sub TextBoxRemark_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxRemark.LostFocus
        SQLite_quiry("update config  set value ='" & TextBoxRemark.Text.Replace("'", "''") & "'  where name='remark'")
    End Sub

    Private Sub ButtonMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMenu.Click
        showMenu()
    End Sub
    ''' <summary>
    ''' Places the menu panel below the menu button, offset by the upload button's height, toggles
    ''' it, and reloads the saved remark into its box.
    ''' </summary>
    Private Sub showMenu()
        PanelMenu.Top = ButtonMenu.Top + ButtonUpload.Height
        PanelMenu.Left = ButtonMenu.Left
        PanelMenu.Visible = Not PanelMenu.Visible
        TextBoxRemark.Text = SQLite_quiry("select value from  config where name='remark'")
    End Sub

    ''' <summary>
    ''' Menu item that toggles the same panel as ButtonMenu.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        showMenu()
    End Sub

    ''' <summary>
    ''' Menu item that saves the same way as ButtonSave.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        save()
    End Sub

    ''' <summary>
    ''' Whatever the boxes hold, including values left over from the last product shown, goes into
    ''' the new row, and save then marks it pending.
    ''' </summary>
    Private Sub ButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click
        ' The placeholder row's id comes back from last_insert_rowid, and save() fills that row.
        LabelPID.Text = SQLite_quiry("insert into Products(UserCode, BarCode, ProductName, PricePurchase, UnitPrice) values('xx','x','xxx',1,1); select last_insert_rowid()")
        save()
    End Sub

    ''' <summary>
    ''' Tests the saved connection spec without running a search. Once a tested connection string
    ''' exists, from this test or an earlier one, it loads the remark and enables the order buttons.
    ''' </summary>
    Private Sub ButtonTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTest.Click
        Dim newip As String
        MySettingsConnectionString = SQLite_quiry("select value from  config where name='ConnectionString'")
        If MySettingsConnectionString.Length > 0 And (MySettingsConnectionString <> "false") Then ''如果有最近
            newip = SQLite_quiry("select value from  config where name='ddns'")
            Me.Text = "正在测试连接"
            sql(IIf(newip.Length > 0, newip, False), MySettingsConnectionString, False) 'DDNS 方式
        End If
        If MySettingsConnectionStringReal.Length > 0 Then
            TextBoxRemark.Text = SQLite_quiry("select value from  config where name='remark'")
            ButtonPucharse.Enabled = True
            ButtonSale.Enabled = True
            ButtonEditDiret.Enabled = True
        End If
    End Sub
End Class
