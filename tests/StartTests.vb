''' <summary>
''' Opens the main dialog under German and then US English, checking that the title stays fixed, the
''' Close and Report buttons take the language's texts, and Start is enabled only while an ID is
''' typed.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub OpensWithTheTextsOfTheUserLanguage()
        For Each lang In {"de-DE|Schließen|Bericht", "en-US|Close|Report"}
            ' Each entry is culture, Close text and Report text, separated by bars.
            Dim expected As String() = lang.Split("|"c)
            Ui.InLanguage(expected(0),
                Sub() Ui.Drive(AddressOf frmMain.Main,
                    Sub(frm)
                        Dim dlg As frmMain = frm
                        Assert.Equal("PrideTor Addin-Manager", dlg.Text.Trim)
                        Assert.Equal(expected(1), dlg.cmdClose.Text)
                        Assert.Equal(expected(2), dlg.cmdReport.Text)
                        Assert.False(dlg.cmdOK.Enabled)
                        dlg.txtName.Text = "MyAddin"
                        Assert.True(dlg.cmdOK.Enabled)
                        dlg.txtName.Text = ""
                        dlg.Close()
                    End Sub))
        Next
    End Sub

End Class
