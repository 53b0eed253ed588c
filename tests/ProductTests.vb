Imports System.Reflection

Public Class ProductTests
    ''' <summary>
    ''' Invokes a protected On… method that Control declares, such as OnKeyDown, on the given
    ''' control. Reflection's Invoke dispatches to any override, and the base method raises the
    ''' event, so the form's handlers run as for real input, which PerformClick cannot imitate.
    ''' </summary>
    Private Shared Sub Raise(ByVal control As Control, ByVal handler As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {e})
    End Sub

    <Fact>
    Sub ExactSearchFillsTheFormOrCopiesAMissIntoTheBarCode()
        Dim form As iCart15.FormMain = Start()
        Try
            SaveProduct(form, "A1", "111", "Apple")
            form.TextBoxFind.Text = "111"
            form.ButtonFind.PerformClick()
            Assert.Equal("A1", form.TextBoxUserCode.Text)
            Assert.Equal("Apple", form.TextBoxProductName.Text)

            form.TextBoxFind.Text = "999"
            ' Enter in the search box also searches. For 999 nothing matches, so the text must
            ' move into the bar code box and the name is cleared, ready for a new product.
            Raise(form.TextBoxFind, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal("999", form.TextBoxBarCode.Text)
            Assert.Equal("", form.TextBoxProductName.Text)
            Assert.Contains("无数据", form.Text)

            ' An empty search puts the prompt text in the title instead of a result.
            form.TextBoxFind.Text = ""
            form.ButtonFind.PerformClick()
            Assert.Equal("请输入条码或者编号", form.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Sub FuzzySearchPagesThroughTheMatches()
        Dim form As iCart15.FormMain = Start()
        Try
            SaveProduct(form, "A1", "111", "Apple")
            SaveProduct(form, "B2", "222", "Banana")
            SaveProduct(form, "A3", "333", "Cherry")
            form.CheckBoxFindMH.Checked = True
            ' Fuzzy search on A must match all three products. Cherry matches only through its
            ' code A3, and Banana only through its name, where the letter is lower case. Matches
            ' follow the order they were saved, shown as position/total.
            form.TextBoxFind.Text = "A"
            form.ButtonFind.PerformClick()
            Assert.Equal("1/3", form.LabelPos.Text)
            Assert.Equal("Apple", form.TextBoxProductName.Text)
            form.ButtonNext.PerformClick()
            Assert.Equal("2/3", form.LabelPos.Text)
            Assert.Equal("Banana", form.TextBoxProductName.Text)
            ' The right arrow, pressed on the form itself, moves to the next match as ButtonNext
            ' does.
            Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Right))
            Assert.Equal("3/3", form.LabelPos.Text)
            form.ButtonPre.PerformClick()
            Assert.Equal("2/3", form.LabelPos.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Sub AddThenSaveMakesALocalProduct()
        Dim form As iCart15.FormMain = Start()
        Try
            form.ButtonMenu.PerformClick()
            form.ButtonAdd.PerformClick()
            form.TextBoxUserCode.Text = "N1"
            form.TextBoxProductName.Text = "New"
            form.ButtonSave.PerformClick()
            ' A locally added product is tagged in ProductName3 with Local- and the unpadded
            ' day/month/year. RemoteTests counts these tags as the pending products.
            Dim today As String = "Local-" & Date.Now.Day & "/" & Date.Now.Month & "/" & Date.Now.Year
            Assert.Equal(today, form.SQLite_quiry("select ProductName3 from Products where UserCode='N1'"))
            Assert.Equal("1", form.SQLite_quiry("select count(*) from Products"))
            form.TextBoxFind.Text = "N1"
            Run(AddressOf form.ButtonFind.PerformClick)
            ' Finding the new product by its code shows no message box.
            Assert.Empty(Shown)
            Assert.Equal("New", form.TextBoxProductName.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Sub SaveAfterAMissedSearchMakesANewProduct()
        Dim form As iCart15.FormMain = Start()
        Try
            SaveProduct(form, "A1", "111", "Apple")
            form.TextBoxFind.Text = "111"
            form.ButtonFind.PerformClick()
            form.TextBoxFind.Text = "999"
            form.ButtonFind.PerformClick()
            form.TextBoxProductName.Text = "NewThing"
            ' After the search for 999 missed, saving must insert a new row with that bar code and
            ' leave Apple, found before, unchanged.
            form.MenuItem2.PerformClick()
            Assert.Equal("Apple", form.SQLite_quiry("select ProductName from Products where UserCode='A1' and BarCode='111'"))
            Assert.Equal("NewThing", form.SQLite_quiry("select ProductName from Products where BarCode='999'"))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Sub RemarkIsKeptWhenItsBoxLosesFocus()
        Dim form As iCart15.FormMain = Start()
        Try
            form.MenuItem1.PerformClick()
            form.TextBoxRemark.Text = "note"
            ' The remark is stored on LostFocus. Clearing the box and reopening the menu must
            ' bring note back, so the stored value, not the box's text, is what the menu shows.
            Raise(form.TextBoxRemark, "OnLostFocus", EventArgs.Empty)
            form.ButtonMenu.PerformClick()
            Assert.False(form.PanelMenu.Visible)
            form.TextBoxRemark.Text = ""
            form.ButtonMenu.PerformClick()
            Assert.Equal("note", form.TextBoxRemark.Text)
        Finally
            form.Close()
        End Try
    End Sub
End Class
