''' <summary>
''' Checks that pressing OK in the settings dialog stores the server spec and the DDNS flag in three
''' places: the config table, the form's connection string and the dialog itself. It then checks
''' that pressing Cancel on the reopened dialog, after editing both fields, leaves all three
''' unchanged.
''' </summary>
Public Class SettingsTests
    <Fact>
    Sub OkKeepsTheSpecAndDdnsAndCancelChangesNothing()
        Dim form As iCart15.FormMain = Start()
        ' The spec is the host, then SpecTail, then the password "y".
        Dim spec As String = "shop&pw=x" & SpecTail & "y"
        Try
            Configure(form, spec, True)
            Assert.Equal(spec, form.SQLite_quiry("select value from config where name='ConnectionString'"))
            Assert.Equal("True", form.SQLite_quiry("select value from config where name='ddns'"))
            Assert.Equal(spec, form.MySettingsConnectionString)

            form.ButtonMenu.PerformClick()
            Dim reopened As String = ""
            Run(AddressOf form.Buttoncfg.PerformClick,
                Sub(dialog)
                    Dim settings As iCart15.FormRemoteConStrAgente = CType(dialog, iCart15.FormRemoteConStrAgente)
                    ' Captures what the reopened dialog shows before its fields are edited, so a
                    ' correct save reads as spec & "|True".
                    reopened = settings.TextBoxConStr.Text & "|" & settings.CheckBoxDDNS.Checked
                    settings.TextBoxConStr.Text = "other"
                    settings.CheckBoxDDNS.Checked = False
                    settings.ButtonCancel.PerformClick()
                End Sub)
            Assert.Equal(spec & "|True", reopened)
            Assert.Equal(spec, form.SQLite_quiry("select value from config where name='ConnectionString'"))
            Assert.Equal("True", form.SQLite_quiry("select value from config where name='ddns'"))
            Assert.Equal(spec, form.MySettingsConnectionString)
        Finally
            ' Closing in Finally removes the form even when an assertion fails.
            form.Close()
        End Try
    End Sub
End Class
