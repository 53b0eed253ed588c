<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.ButtonUpload = New System.Windows.Forms.Button
        Me.ButtonSave = New System.Windows.Forms.Button
        Me.Buttoncfg = New System.Windows.Forms.Button
        Me.ButtonPre = New System.Windows.Forms.Button
        Me.ButtonNext = New System.Windows.Forms.Button
        Me.LabelPos = New System.Windows.Forms.Label
        Me.PanelMenu = New System.Windows.Forms.Panel
        Me.Button2 = New System.Windows.Forms.Button
        Me.ButtonTest = New System.Windows.Forms.Button
        Me.ButtonAdd = New System.Windows.Forms.Button
        Me.TextBoxRemark = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.ButtonEditDiret = New System.Windows.Forms.Button
        Me.ButtonSale = New System.Windows.Forms.Button
        Me.ButtonPucharse = New System.Windows.Forms.Button
        Me.LabelPID = New System.Windows.Forms.Label
        Me.TextBoxProductName = New System.Windows.Forms.TextBox
        Me.TextBoxUserCode = New System.Windows.Forms.TextBox
        Me.TextBoxFind = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBoxBarCode = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBoxPricePurchase = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBoxUnitPrice = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.TextBoxUnitsInStock = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.TextBoxProductName3 = New System.Windows.Forms.TextBox
        Me.CheckBoxFindMH = New System.Windows.Forms.CheckBox
        Me.ButtonFind = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.TextBoxUnitsEdit = New System.Windows.Forms.TextBox
        Me.TextBoxSupplierID = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.TextBoxCategoryID = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.TextBoxProductName2 = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TextBoxReorderLevel = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.ButtonMenu = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TextBoxQuantityPerUnit2nd = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.TextBoxQuantityPerUnit = New System.Windows.Forms.TextBox
        Me.PanelMenu.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.mainMenu1.MenuItems.Add(Me.MenuItem2)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "菜单"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "保存"
        '
        'ButtonUpload
        '
        Me.ButtonUpload.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonUpload.Location = New System.Drawing.Point(77, 6)
        Me.ButtonUpload.Name = "ButtonUpload"
        Me.ButtonUpload.Size = New System.Drawing.Size(68, 50)
        Me.ButtonUpload.TabIndex = 11
        Me.ButtonUpload.Text = "待上传" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'ButtonSave
        '
        Me.ButtonSave.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonSave.Location = New System.Drawing.Point(4, 61)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(68, 50)
        Me.ButtonSave.TabIndex = 10
        Me.ButtonSave.Text = "保存"
        '
        'Buttoncfg
        '
        Me.Buttoncfg.BackColor = System.Drawing.SystemColors.Control
        Me.Buttoncfg.Location = New System.Drawing.Point(4, 119)
        Me.Buttoncfg.Name = "Buttoncfg"
        Me.Buttoncfg.Size = New System.Drawing.Size(68, 50)
        Me.Buttoncfg.TabIndex = 12
        Me.Buttoncfg.Text = "设置"
        '
        'ButtonPre
        '
        Me.ButtonPre.Location = New System.Drawing.Point(3, 27)
        Me.ButtonPre.Name = "ButtonPre"
        Me.ButtonPre.Size = New System.Drawing.Size(58, 20)
        Me.ButtonPre.TabIndex = 8
        Me.ButtonPre.Text = "<<-"
        '
        'ButtonNext
        '
        Me.ButtonNext.Location = New System.Drawing.Point(155, 27)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.Size = New System.Drawing.Size(58, 20)
        Me.ButtonNext.TabIndex = 9
        Me.ButtonNext.Text = "->>"
        '
        'LabelPos
        '
        Me.LabelPos.Location = New System.Drawing.Point(72, 27)
        Me.LabelPos.Name = "LabelPos"
        Me.LabelPos.Size = New System.Drawing.Size(69, 20)
        Me.LabelPos.Text = "0/0"
        Me.LabelPos.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PanelMenu
        '
        Me.PanelMenu.BackColor = System.Drawing.SystemColors.MenuText
        Me.PanelMenu.Controls.Add(Me.Button2)
        Me.PanelMenu.Controls.Add(Me.ButtonTest)
        Me.PanelMenu.Controls.Add(Me.ButtonAdd)
        Me.PanelMenu.Controls.Add(Me.TextBoxRemark)
        Me.PanelMenu.Controls.Add(Me.Label9)
        Me.PanelMenu.Controls.Add(Me.ButtonEditDiret)
        Me.PanelMenu.Controls.Add(Me.ButtonSale)
        Me.PanelMenu.Controls.Add(Me.ButtonPucharse)
        Me.PanelMenu.Controls.Add(Me.Buttoncfg)
        Me.PanelMenu.Controls.Add(Me.ButtonSave)
        Me.PanelMenu.Controls.Add(Me.ButtonUpload)
        Me.PanelMenu.Location = New System.Drawing.Point(4, 53)
        Me.PanelMenu.Name = "PanelMenu"
        Me.PanelMenu.Size = New System.Drawing.Size(228, 244)
        Me.PanelMenu.Visible = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.SystemColors.Control
        Me.Button2.Location = New System.Drawing.Point(77, 119)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(68, 50)
        Me.Button2.TabIndex = 16
        Me.Button2.Text = "预留"
        '
        'ButtonTest
        '
        Me.ButtonTest.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonTest.Location = New System.Drawing.Point(77, 62)
        Me.ButtonTest.Name = "ButtonTest"
        Me.ButtonTest.Size = New System.Drawing.Size(68, 50)
        Me.ButtonTest.TabIndex = 15
        Me.ButtonTest.Text = "测试连接"
        '
        'ButtonAdd
        '
        Me.ButtonAdd.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonAdd.Location = New System.Drawing.Point(3, 5)
        Me.ButtonAdd.Name = "ButtonAdd"
        Me.ButtonAdd.Size = New System.Drawing.Size(68, 50)
        Me.ButtonAdd.TabIndex = 13
        Me.ButtonAdd.Text = "新添"
        '
        'TextBoxRemark
        '
        Me.TextBoxRemark.Location = New System.Drawing.Point(6, 189)
        Me.TextBoxRemark.Multiline = True
        Me.TextBoxRemark.Name = "TextBoxRemark"
        Me.TextBoxRemark.Size = New System.Drawing.Size(212, 50)
        Me.TextBoxRemark.TabIndex = 4
        '
        'Label9
        '
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.Label9.Location = New System.Drawing.Point(4, 174)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 18)
        Me.Label9.Text = "备注"
        '
        'ButtonEditDiret
        '
        Me.ButtonEditDiret.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonEditDiret.Location = New System.Drawing.Point(151, 119)
        Me.ButtonEditDiret.Name = "ButtonEditDiret"
        Me.ButtonEditDiret.Size = New System.Drawing.Size(68, 50)
        Me.ButtonEditDiret.TabIndex = 2
        Me.ButtonEditDiret.Text = "直接修改"
        '
        'ButtonSale
        '
        Me.ButtonSale.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonSale.Location = New System.Drawing.Point(151, 6)
        Me.ButtonSale.Name = "ButtonSale"
        Me.ButtonSale.Size = New System.Drawing.Size(68, 50)
        Me.ButtonSale.TabIndex = 1
        Me.ButtonSale.Text = "销售单"
        '
        'ButtonPucharse
        '
        Me.ButtonPucharse.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonPucharse.Location = New System.Drawing.Point(151, 62)
        Me.ButtonPucharse.Name = "ButtonPucharse"
        Me.ButtonPucharse.Size = New System.Drawing.Size(68, 50)
        Me.ButtonPucharse.TabIndex = 0
        Me.ButtonPucharse.Text = "进货单"
        '
        'LabelPID
        '
        Me.LabelPID.Location = New System.Drawing.Point(139, 60)
        Me.LabelPID.Name = "LabelPID"
        Me.LabelPID.Size = New System.Drawing.Size(55, 12)
        Me.LabelPID.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TextBoxProductName
        '
        Me.TextBoxProductName.Location = New System.Drawing.Point(66, 54)
        Me.TextBoxProductName.Multiline = True
        Me.TextBoxProductName.Name = "TextBoxProductName"
        Me.TextBoxProductName.Size = New System.Drawing.Size(144, 36)
        Me.TextBoxProductName.TabIndex = 3
        '
        'TextBoxUserCode
        '
        Me.TextBoxUserCode.Location = New System.Drawing.Point(66, 2)
        Me.TextBoxUserCode.Name = "TextBoxUserCode"
        Me.TextBoxUserCode.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxUserCode.TabIndex = 1
        '
        'TextBoxFind
        '
        Me.TextBoxFind.Location = New System.Drawing.Point(27, 2)
        Me.TextBoxFind.Name = "TextBoxFind"
        Me.TextBoxFind.Size = New System.Drawing.Size(97, 21)
        Me.TextBoxFind.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 20)
        Me.Label1.Text = "编号"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 20)
        Me.Label2.Text = "条码"
        '
        'TextBoxBarCode
        '
        Me.TextBoxBarCode.Location = New System.Drawing.Point(66, 28)
        Me.TextBoxBarCode.Name = "TextBoxBarCode"
        Me.TextBoxBarCode.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxBarCode.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 20)
        Me.Label3.Text = "名称"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(4, 98)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(58, 20)
        Me.Label4.Text = "进价"
        '
        'TextBoxPricePurchase
        '
        Me.TextBoxPricePurchase.Location = New System.Drawing.Point(66, 96)
        Me.TextBoxPricePurchase.Name = "TextBoxPricePurchase"
        Me.TextBoxPricePurchase.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxPricePurchase.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(4, 123)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 20)
        Me.Label5.Text = "卖价"
        '
        'TextBoxUnitPrice
        '
        Me.TextBoxUnitPrice.Location = New System.Drawing.Point(66, 122)
        Me.TextBoxUnitPrice.Name = "TextBoxUnitPrice"
        Me.TextBoxUnitPrice.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxUnitPrice.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(4, 150)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(58, 20)
        Me.Label6.Text = "库存"
        '
        'TextBoxUnitsInStock
        '
        Me.TextBoxUnitsInStock.Location = New System.Drawing.Point(66, 148)
        Me.TextBoxUnitsInStock.Name = "TextBoxUnitsInStock"
        Me.TextBoxUnitsInStock.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxUnitsInStock.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(4, 202)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 20)
        Me.Label7.Text = "编辑日期"
        '
        'TextBoxProductName3
        '
        Me.TextBoxProductName3.Location = New System.Drawing.Point(66, 200)
        Me.TextBoxProductName3.Name = "TextBoxProductName3"
        Me.TextBoxProductName3.ReadOnly = True
        Me.TextBoxProductName3.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxProductName3.TabIndex = 7
        '
        'CheckBoxFindMH
        '
        Me.CheckBoxFindMH.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.CheckBoxFindMH.Location = New System.Drawing.Point(128, 2)
        Me.CheckBoxFindMH.Name = "CheckBoxFindMH"
        Me.CheckBoxFindMH.Size = New System.Drawing.Size(55, 20)
        Me.CheckBoxFindMH.TabIndex = 13
        Me.CheckBoxFindMH.Text = "模糊"
        '
        'ButtonFind
        '
        Me.ButtonFind.Location = New System.Drawing.Point(177, 2)
        Me.ButtonFind.Name = "ButtonFind"
        Me.ButtonFind.Size = New System.Drawing.Size(36, 20)
        Me.ButtonFind.TabIndex = 14
        Me.ButtonFind.Text = "查询"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(4, 176)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 20)
        Me.Label8.Text = "数量"
        '
        'TextBoxUnitsEdit
        '
        Me.TextBoxUnitsEdit.Location = New System.Drawing.Point(66, 174)
        Me.TextBoxUnitsEdit.Name = "TextBoxUnitsEdit"
        Me.TextBoxUnitsEdit.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxUnitsEdit.TabIndex = 26
        '
        'TextBoxSupplierID
        '
        Me.TextBoxSupplierID.Location = New System.Drawing.Point(69, 55)
        Me.TextBoxSupplierID.Name = "TextBoxSupplierID"
        Me.TextBoxSupplierID.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxSupplierID.TabIndex = 53
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(7, 57)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(58, 20)
        Me.Label10.Text = "供应商"
        '
        'TextBoxCategoryID
        '
        Me.TextBoxCategoryID.Location = New System.Drawing.Point(69, 29)
        Me.TextBoxCategoryID.Name = "TextBoxCategoryID"
        Me.TextBoxCategoryID.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxCategoryID.TabIndex = 52
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(7, 31)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(58, 20)
        Me.Label11.Text = "类别"
        '
        'TextBoxProductName2
        '
        Me.TextBoxProductName2.Location = New System.Drawing.Point(69, 3)
        Me.TextBoxProductName2.Name = "TextBoxProductName2"
        Me.TextBoxProductName2.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxProductName2.TabIndex = 51
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(7, 4)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(58, 20)
        Me.Label12.Text = "名称2"
        '
        'TextBoxReorderLevel
        '
        Me.TextBoxReorderLevel.Location = New System.Drawing.Point(69, 82)
        Me.TextBoxReorderLevel.Name = "TextBoxReorderLevel"
        Me.TextBoxReorderLevel.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxReorderLevel.TabIndex = 58
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(7, 84)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(66, 20)
        Me.Label13.Text = "库存下限"
        '
        'ButtonMenu
        '
        Me.ButtonMenu.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ButtonMenu.Font = New System.Drawing.Font("Tahoma", 15.0!, System.Drawing.FontStyle.Regular)
        Me.ButtonMenu.Location = New System.Drawing.Point(3, 2)
        Me.ButtonMenu.Name = "ButtonMenu"
        Me.ButtonMenu.Size = New System.Drawing.Size(21, 21)
        Me.ButtonMenu.TabIndex = 60
        Me.ButtonMenu.Text = "≡"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Location = New System.Drawing.Point(0, 52)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(239, 248)
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(239, 248)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TextBoxProductName)
        Me.TabPage1.Controls.Add(Me.TextBoxProductName3)
        Me.TabPage1.Controls.Add(Me.TextBoxUserCode)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.TextBoxPricePurchase)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.TextBoxUnitsEdit)
        Me.TabPage1.Controls.Add(Me.TextBoxUnitPrice)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.TextBoxUnitsInStock)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.TextBoxBarCode)
        Me.TabPage1.Controls.Add(Me.LabelPID)
        Me.TabPage1.Location = New System.Drawing.Point(0, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(239, 225)
        Me.TabPage1.Text = "常规资料"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TextBoxQuantityPerUnit2nd)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.Label15)
        Me.TabPage2.Controls.Add(Me.TextBoxQuantityPerUnit)
        Me.TabPage2.Controls.Add(Me.TextBoxProductName2)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.Label11)
        Me.TabPage2.Controls.Add(Me.TextBoxReorderLevel)
        Me.TabPage2.Controls.Add(Me.TextBoxCategoryID)
        Me.TabPage2.Controls.Add(Me.Label13)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.TextBoxSupplierID)
        Me.TabPage2.Location = New System.Drawing.Point(0, 0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(231, 222)
        Me.TabPage2.Text = "类别/供应商"
        '
        'TextBoxQuantityPerUnit2nd
        '
        Me.TextBoxQuantityPerUnit2nd.Location = New System.Drawing.Point(69, 136)
        Me.TextBoxQuantityPerUnit2nd.Name = "TextBoxQuantityPerUnit2nd"
        Me.TextBoxQuantityPerUnit2nd.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxQuantityPerUnit2nd.TabIndex = 63
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(7, 138)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(66, 20)
        Me.Label14.Text = "件/箱"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(7, 111)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(58, 20)
        Me.Label15.Text = "件/包"
        '
        'TextBoxQuantityPerUnit
        '
        Me.TextBoxQuantityPerUnit.Location = New System.Drawing.Point(69, 109)
        Me.TextBoxQuantityPerUnit.Name = "TextBoxQuantityPerUnit"
        Me.TextBoxQuantityPerUnit.Size = New System.Drawing.Size(144, 21)
        Me.TextBoxQuantityPerUnit.TabIndex = 62
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.ClientSize = New System.Drawing.Size(240, 300)
        Me.Controls.Add(Me.PanelMenu)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ButtonMenu)
        Me.Controls.Add(Me.ButtonFind)
        Me.Controls.Add(Me.LabelPos)
        Me.Controls.Add(Me.ButtonNext)
        Me.Controls.Add(Me.ButtonPre)
        Me.Controls.Add(Me.CheckBoxFindMH)
        Me.Controls.Add(Me.TextBoxFind)
        Me.KeyPreview = True
        Me.Menu = Me.mainMenu1
        Me.Name = "FormMain"
        Me.Text = "盘点机"
        Me.PanelMenu.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

    Friend WithEvents ButtonUpload As System.Windows.Forms.Button
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents Buttoncfg As System.Windows.Forms.Button
    Friend WithEvents ButtonPre As System.Windows.Forms.Button
    Friend WithEvents ButtonNext As System.Windows.Forms.Button
    Friend WithEvents LabelPos As System.Windows.Forms.Label
    Friend WithEvents PanelMenu As System.Windows.Forms.Panel
    Friend WithEvents ButtonEditDiret As System.Windows.Forms.Button
    Friend WithEvents ButtonSale As System.Windows.Forms.Button
    Friend WithEvents ButtonPucharse As System.Windows.Forms.Button
    Friend WithEvents TextBoxRemark As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents LabelPID As System.Windows.Forms.Label
    Friend WithEvents TextBoxProductName As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxUserCode As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxFind As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxBarCode As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPricePurchase As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxUnitPrice As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBoxUnitsInStock As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBoxProductName3 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxFindMH As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonFind As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBoxUnitsEdit As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxSupplierID As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBoxCategoryID As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TextBoxProductName2 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TextBoxReorderLevel As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ButtonMenu As System.Windows.Forms.Button
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TextBoxQuantityPerUnit2nd As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TextBoxQuantityPerUnit As System.Windows.Forms.TextBox
    Friend WithEvents ButtonAdd As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ButtonTest As System.Windows.Forms.Button

End Class
