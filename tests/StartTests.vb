Imports Microsoft.Win32

Public Class StartTests
    <Fact>
    Public Sub FirstStartAddsTheRegistryKeyAndLaterStartsLogNothing()
        Using driver As New FormDriver
            Dim form As frmMain = driver.Start()
            Assert.StartsWith("DEBUG Ver. ", form.lblVer.Text)
            Assert.EndsWith(": Adding reg key", form.TextBox1.Text)
            Assert.Equal(1, Registry.LocalMachine.OpenSubKey(FormDriver.ServiceKey).GetValue("AlwaysUseFPD"))
            Assert.Equal(0, form.Icon.ToBitmap().GetPixel(8, 8).A)
            Assert.Equal("", driver.Start().TextBox1.Text)
        End Using
    End Sub
End Class
