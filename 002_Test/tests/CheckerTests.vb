' The checker's jobs on a real window (run under xvfb-run), with the stand-in component beside the tests.
Public Class CheckerTests
    ' The form as Sub Main makes it, shown so that its Load runs the check.
    Private Shared Function Shown() As frmMain
        Dim form As New frmMain
        form.Show()
        Return form
    End Function

    Private Shared Function Find(ByVal form As Form, ByVal name As String) As Control
        Return form.Controls.Find(name, True).Single()
    End Function

    <Fact> Public Sub CheckInstallShowsTheComponentInFreeMode()
        Using form As frmMain = Shown()
            Assert.Equal("devMail.Net successfuly loaded.", Find(form, "lblStatus").Text)
            Assert.Equal(Drawing.Color.Green, Find(form, "lblStatus").ForeColor)
            Assert.StartsWith("devBiz.Net.Mail, Version=1.0.0.0,", Find(form, "txtFullName").Text)
            Assert.EndsWith("devBiz.Net.Mail.dll", Find(form, "lblLocation").Text)
            Assert.Equal("No", Find(form, "lblGAC").Text)
            Assert.Equal("devMail.Net v1.0.0 runs in FREE mode. (Limited functionality)", Find(form, "lblLicense").Text)
            Assert.True(Find(form, "txtMC").Visible)
            Assert.Matches("^[0-9A-F]{16}$", Find(form, "txtMC").Text)
            Assert.True(Find(form, "LinkLabel2").Visible)
        End Using
    End Sub
End Class
