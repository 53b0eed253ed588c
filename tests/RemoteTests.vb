Imports System.Globalization
Imports System.Threading

Public Class RemoteTests
    Private Shared Function Direct(ByVal form As iCart15.FormMain, ByVal password As String) As String
        Return "127.0.0.1" & SpecTail & form.IsEncryptString(password, 10, True)
    End Function

    Private Shared Function ThroughDdns(ByVal form As iCart15.FormMain, ByVal ddnsPassword As String) As String
        ' Spec through DDNS: the host part becomes shop&pw= plus the DDNS password passed through
        ' IsEncryptString with 5. The SQL password stays Secret1, so only the DDNS step can fail.
        Return "shop&pw=" & form.IsEncryptString(ddnsPassword, 5, True) & SpecTail & form.IsEncryptString("Secret1", 10, True)
    End Function

    Private Shared Function OrdersOn(ByVal form As iCart15.FormMain) As Boolean
        ' All three buttons on means a tested connection. Because of AndAlso, the failure tests
        ' only require that at least one of them is still off.
        Return form.ButtonPucharse.Enabled AndAlso form.ButtonSale.Enabled AndAlso form.ButtonEditDiret.Enabled
    End Function

    ''' <summary>菜单 then 测试连接, its message boxes answered with OK.</summary>
    Private Shared Sub TestConnection(ByVal form As iCart15.FormMain)
        form.MenuItem1.PerformClick()
        Run(AddressOf form.ButtonTest.PerformClick)
    End Sub

    ''' <summary>Two pending products: quantities 2 and 1, purchase prices 3.5 and 4, sale prices 5 and 6.</summary>
    Private Shared Sub TwoPendingProducts(ByVal form As iCart15.FormMain)
        SaveProduct(form, "P1", "101", "Pear", "3.5", "5", "2", "10")
        SaveProduct(form, "P2", "102", "Plum", "4", "6", "1", "20")
    End Sub

    ''' <summary>菜单 then 待上传: the pending list, with the connection tested.</summary>
    Private Shared Sub ShowPending(ByVal form As iCart15.FormMain)
        form.MenuItem1.PerformClick()
        Run(AddressOf form.ButtonUpload.PerformClick)
    End Sub

    ''' <summary>菜单, 待上传, then the order or edit button, its questions answered in turn.</summary>
    Private Shared Sub Send(ByVal form As iCart15.FormMain, ByVal button As Button, ParamArray answers As DialogResult())
        ShowPending(form)
        Run(AddressOf button.PerformClick, answers.Select(AddressOf Press).ToArray())
    End Sub

    <Fact>
    Sub TestConnectionDirectEnablesTheOrders()
        Using standIns As New StandIns()
            Dim form As iCart15.FormMain = Start()
            Try
                Configure(form, Direct(form, "Secret1"), False)
                TestConnection(form)
                Assert.Equal("成功连接", form.Text)
                Assert.True(OrdersOn(form))
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Sub TestConnectionThroughDdnsEnablesTheOrders()
        Using standIns As New StandIns()
            Dim form As iCart15.FormMain = Start()
            Try
                Configure(form, ThroughDdns(form, "pw1"), True)
                TestConnection(form)
                ' Success through DDNS shows no message box, only the title.
                Assert.Empty(Shown)
                Assert.Equal("成功连接", form.Text)
                Assert.True(OrdersOn(form))
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Sub DdnsDownIsReported()
        ' No StandIns here, so nothing listens on the DDNS port. The program must report a network
        ' failure in one box and leave the orders off.
        Dim form As iCart15.FormMain = Start()
        Try
            Configure(form, ThroughDdns(form, "pw1"), True)
            TestConnection(form)
            Assert.Equal({"DDNS网络故障: DDNS服务器无法连接，请稍候再试。"}, Shown)
            Assert.False(OrdersOn(form))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Sub WrongDdnsPasswordIsReported()
        Using standIns As New StandIns()
            Dim form As iCart15.FormMain = Start()
            Try
                ' The DDNS server answers a wrong password with status 200 and an empty body
                ' rather than an error status. The program must read that empty answer as an
                ' authorisation failure.
                Configure(form, ThroughDdns(form, "wrong"), True)
                TestConnection(form)
                Assert.Equal({"DDNS授权失败: DDNS授权失败，请联系管理员"}, Shown)
                Assert.False(OrdersOn(form))
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Sub SqlServerDownLeavesTheOrdersOff()
        ' With no server running, only the buttons are checked; the messages shown are not
        ' asserted.
        Dim form As iCart15.FormMain = Start()
        Try
            Configure(form, Direct(form, "Secret1"), False)
            TestConnection(form)
            Assert.False(OrdersOn(form))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Sub WrongSqlPasswordLeavesTheOrdersOff()
        Using standIns As New StandIns()
            Dim form As iCart15.FormMain = Start()
            Try
                Configure(form, Direct(form, "wrong"), False)
                TestConnection(form)
                ' The SQL server refuses the login with error 18456. The program must show exactly
                ' one box, starting with the connection-error prefix.
                Assert.StartsWith("出错:  连接错误 ", Assert.Single(Shown))
                Assert.NotEqual("成功连接", form.Text)
                Assert.False(OrdersOn(form))
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Sub PendingListPagesThenTestsTheConnection()
        Using standIns As New StandIns()
            Dim form As iCart15.FormMain = Start()
            Try
                TwoPendingProducts(form)
                Configure(form, Direct(form, "Secret1"), False)
                ' The pending list pages through the Local- products in saved order, showing the
                ' first as 1/2. Opening it also tests the connection, so the orders come on
                ' without 测试连接.
                ShowPending(form)
                Assert.Equal("1/2", form.LabelPos.Text)
                Assert.Equal("P1", form.TextBoxUserCode.Text)
                Assert.True(OrdersOn(form))
                form.ButtonNext.PerformClick()
                Assert.Equal("P2", form.TextBoxUserCode.Text)
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Sub DirectEditSendsEachPendingProductOnce()
        Using standIns As New StandIns()
            Dim form As iCart15.FormMain = Start()
            Try
                TwoPendingProducts(form)
                Configure(form, Direct(form, "Secret1"), False)
                ' Sent twice: No to the clearing question keeps both products pending, so the
                ' second send carries them again. The remote table must still hold two rows, so a
                ' resent product adds no second row. Shown holds only the second run's box.
                Send(form, form.ButtonEditDiret, DialogResult.No)
                Send(form, form.ButtonEditDiret, DialogResult.Yes)
                Assert.Equal({"操作完毕: 直接修改商品表完成，清空待上传数据吗？"}, Shown)
                Assert.Equal(2L, standIns.Remote("select count(*) from Products"))
                ' After the name, SaveProduct takes purchase price, sale price, quantity and
                ' stock. SQLite prints float columns with a decimal part, hence 5.0 for the typed
                ' 5.
                Assert.Equal("101|Pear|3.5|5.0|10.0", standIns.Remote("select BarCode||'|'||ProductName||'|'||PricePurchase||'|'||UnitPrice||'|'||UnitsInStock from Products where UserCode='P1'"))
                Assert.Equal("102|Plum|4.0|6.0|20.0", standIns.Remote("select BarCode||'|'||ProductName||'|'||PricePurchase||'|'||UnitPrice||'|'||UnitsInStock from Products where UserCode='P2'"))
                ShowPending(form)
                Assert.Equal("0", form.SQLite_quiry("select count(*) from Products where ProductName3 like 'Local-%'"))
                ' With the pending list emptied by Yes, the position label is blank.
                Assert.Equal("", form.LabelPos.Text)
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Sub DirectEditFromTheLastPageSendsEveryPendingProduct()
        Using standIns As New StandIns()
            Dim form As iCart15.FormMain = Start()
            Try
                TwoPendingProducts(form)
                Configure(form, Direct(form, "Secret1"), False)
                ShowPending(form)
                form.ButtonNext.PerformClick()
                Assert.Equal("2/2", form.LabelPos.Text)
                ' Sending from page 2/2 must still send P1, so the send walks the whole list
                ' rather than starting at the product shown.
                Run(AddressOf form.ButtonEditDiret.PerformClick, Press(DialogResult.Yes))
                Assert.Equal("P1 10.0,P2 20.0", standIns.Remote("select group_concat(UserCode||' '||UnitsInStock) from Products"))
                Assert.Equal("0", form.SQLite_quiry("select count(*) from Products where ProductName3 like 'Local-%'"))
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Sub DirectEditWithTheServerGoneKeepsThePendingProducts()
        Dim form As iCart15.FormMain = Start()
        Try
            TwoPendingProducts(form)
            Using standIns As New StandIns()
                Configure(form, Direct(form, "Secret1"), False)
                ShowPending(form)
            End Using
            ' The Using block stopped the servers after the pending list had tested the
            ' connection. The buttons are therefore on but the send fails: one error box, and both
            ' products stay tagged Local- for a later send.
            Run(AddressOf form.ButtonEditDiret.PerformClick, Press(DialogResult.Yes))
            Assert.Contains("上传商品遇到错误", Assert.Single(Shown))
            Assert.Equal("2", form.SQLite_quiry("select count(*) from Products where ProductName3 like 'Local-%'"))
        Finally
            form.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Through 待上传, or with only 测试连接 pressed, so that the pending list is not shown.
    ''' </summary>
    <Theory>
    <InlineData("进货单", "Purchase", "select group_concat(UserCode||' '||Quantity||' '||UnitPrice||' '||PriceSale) from [Purchase Details] where OrderID=1", 11.0, False)>
    <InlineData("销售单", "Orders", "select group_concat(UserCode||' '||Quantity||' '||UnitPricePuchase||' '||UnitPrice) from [Order Details] where OrderID=1", 16.0, False)>
    <InlineData("进货单", "Purchase", "select group_concat(UserCode||' '||Quantity||' '||UnitPrice||' '||PriceSale) from [Purchase Details] where OrderID=1", 11.0, True)>
    <InlineData("销售单", "Orders", "select group_concat(UserCode||' '||Quantity||' '||UnitPricePuchase||' '||UnitPrice) from [Order Details] where OrderID=1", 16.0, True)>
    Sub OrderHasALineForEachPendingProduct(ByVal order As String, ByVal header As String, ByVal lines As String, ByVal subTotal As Double, ByVal afterTheTestAlone As Boolean)
        Using standIns As New StandIns()
            Dim form As iCart15.FormMain = Start()
            Try
                TwoPendingProducts(form)
                Configure(form, Direct(form, "Secret1"), False)
                Dim button As Button = If(order = "进货单", form.ButtonPucharse, form.ButtonSale)
                ' Without ShowPending, the order button must gather the pending products itself,
                ' after only the connection test.
                If afterTheTestAlone Then
                    TestConnection(form)
                    Run(AddressOf button.PerformClick, Press(DialogResult.Yes))
                Else
                    Send(form, button, DialogResult.Yes)
                End If
                Assert.Equal({"操作完毕: 生成远端" & order & "完成" & vbCrLf & vbCrLf & "单据编号: 1" & vbCrLf & "清空待上传数据吗？"}, Shown)
                ' The subtotal is quantity times price over both lines: purchase 2×3.5 + 1×4 = 11,
                ' sale 2×5 + 1×6 = 16.
                Assert.Equal(subTotal, standIns.Remote("select SubTotal from " & header & " where OrderID=1"))
                ' Each line keeps quantity, purchase price and sale price. Purchase Details stores
                ' them as Quantity, UnitPrice and PriceSale; Order Details stores them as
                ' Quantity, UnitPricePuchase and UnitPrice.
                Assert.Equal("P1 2.0 3.5 5.0,P2 1.0 4.0 6.0", standIns.Remote(lines))
                Assert.Equal("0", form.SQLite_quiry("select count(*) from Products where ProductName3 like 'Local-%'"))
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A device whose culture writes a decimal comma: the product is typed and shown with commas,
    ''' and the server gets the same fractions.
    ''' </summary>
    <Theory>
    <InlineData("进货单", "Purchase", "select Quantity||' '||UnitPrice from [Purchase Details]", "1.5 3.5", 5.25)>
    <InlineData("销售单", "Orders", "select Quantity||' '||UnitPrice from [Order Details]", "1.5 5.5", 8.25)>
    Sub OrderUnderADecimalCommaKeepsItsFractions(ByVal order As String, ByVal header As String, ByVal lines As String, ByVal line As String, ByVal subTotal As Double)
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' es-ES is set before the form starts, so its boxes read and show numbers with a decimal
        ' comma.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-ES")
        Using standIns As New StandIns()
            Dim form As iCart15.FormMain = Start()
            Try
                ' The values are typed as es-ES writes them. The server must get 3.5, 5.5 and 1.5,
                ' giving 1.5×3.5 = 5.25 for the purchase and 1.5×5.5 = 8.25 for the sale.
                SaveProduct(form, "P1", "101", "Pear", "3,5", "5,5", "1,5", "10,5")
                Configure(form, Direct(form, "Secret1"), False)
                Send(form, If(order = "进货单", form.ButtonPucharse, form.ButtonSale), DialogResult.Yes)
                Assert.Equal(0.21, standIns.Remote("select Tax from Products"))
                Assert.Equal(line, standIns.Remote(lines))
                Assert.Equal(subTotal, standIns.Remote("select SubTotal from " & header))
            Finally
                form.Close()
                ' The culture is restored in Finally, so a failed assertion does not leave es-ES
                ' on the thread for later tests.
                Thread.CurrentThread.CurrentCulture = culture
            End Try
        End Using
    End Sub
End Class
