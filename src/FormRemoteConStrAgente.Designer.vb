<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRemoteConStrAgente
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.LabelFormat = New System.Windows.Forms.Label
        Me.TextBoxConStr = New System.Windows.Forms.TextBox
        Me.CheckBoxDDNS = New System.Windows.Forms.CheckBox
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(232, 20)
        Me.Label1.Text = "远端服务器"
        '
        'LabelFormat
        '
        Me.LabelFormat.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.LabelFormat.Location = New System.Drawing.Point(4, 27)
        Me.LabelFormat.Name = "LabelFormat"
        Me.LabelFormat.Size = New System.Drawing.Size(232, 28)
        Me.LabelFormat.Text = "server,database,port,v14|ds,instance,password"
        '
        'TextBoxConStr
        '
        Me.TextBoxConStr.Location = New System.Drawing.Point(4, 58)
        Me.TextBoxConStr.Multiline = True
        Me.TextBoxConStr.Name = "TextBoxConStr"
        Me.TextBoxConStr.Size = New System.Drawing.Size(232, 60)
        Me.TextBoxConStr.TabIndex = 0
        '
        'CheckBoxDDNS
        '
        Me.CheckBoxDDNS.Location = New System.Drawing.Point(4, 124)
        Me.CheckBoxDDNS.Name = "CheckBoxDDNS"
        Me.CheckBoxDDNS.Size = New System.Drawing.Size(100, 20)
        Me.CheckBoxDDNS.TabIndex = 1
        Me.CheckBoxDDNS.Text = "DDNS"
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(4, 150)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(68, 50)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "确定"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(77, 150)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(68, 50)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "取消"
        '
        'FormRemoteConStrAgente
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(240, 300)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.CheckBoxDDNS)
        Me.Controls.Add(Me.TextBoxConStr)
        Me.Controls.Add(Me.LabelFormat)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FormRemoteConStrAgente"
        Me.Text = "设置"
        Me.ResumeLayout(False)

    End Sub
#End Region

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelFormat As System.Windows.Forms.Label
    Friend WithEvents TextBoxConStr As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxDDNS As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

End Class
