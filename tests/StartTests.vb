''' <summary>
''' Checks what frmMain does as it starts: the registry key it adds, the ports it lists and the
''' choices it restores from the shared settings file. Each FormDriver begins with no key and no
''' settings file, so the first Start in a test is a first start.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub FirstStartAddsTheRegistryKeyAndLaterStartsLogNothing()
        Using driver As New FormDriver
            Dim form As frmMain = driver.Start()
            Assert.StartsWith("DEBUG Ver. ", form.lblVer.Text)
            Assert.EndsWith(": Adding reg key", form.TextBox1.Text)
            Assert.Equal(1, Registry.LocalMachine.OpenSubKey(FormDriver.ServiceKey).GetValue("AlwaysUseFPD"))
            Assert.Equal(0, form.Icon.ToBitmap().GetPixel(8, 8).A)
            ' A second form finds the key already there and leaves its log empty.
            Assert.Equal("", driver.Start().TextBox1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutRightsToTheMachineHiveShowsTheFormAndLogsTheFailure()
        Using driver As New FormDriver
            ' As user nobody the key can't be written. The form still shows, and the log has a
            ' line with the failure text after "Adding reg key".
            Dim line As String = driver.StartProgram("", "nobody").WaitForLine(Function(l) l.StartsWith("state=Normal"))
            Assert.Matches("log=.*: Adding reg key.*: .+", line)
            Assert.Null(Registry.LocalMachine.OpenSubKey(FormDriver.ServiceKey))
        End Using
    End Sub

    <Fact>
    Public Sub BothListsShowThePortsThatAreThere()
        Using driver As New FormDriver
            driver.StartReceivers()
            Dim form As frmMain = driver.Start()
            ' Only the receivers' COM3 and COM5 exist in the fresh port folder.
            Assert.Equal({"COM3", "COM5"}, form.TunerList0.Items.Cast(Of String))
            Assert.Equal({"COM3", "COM5"}, form.TunerList1.Items.Cast(Of String))
        End Using
    End Sub

    <Fact>
    Public Sub StartShowsTheSavedChoicesOrElseTheDesignersDefaults()
        Using driver As New FormDriver
            driver.StartReceivers()
            FormDriver.AssertChoices(driver.Start(), Nothing, Nothing, True, False)

            Dim settings As New AppSettings(AppSettings.Config.SharedFile)
            ' The saved value "2" for NewC shows chkNew unchecked, and "1" for Auto checks
            ' chkAuto.
            For Each pair As String() In {({"Tuner0COM", "3"}), ({"Tuner1COM", "5"}), ({"NewC", "2"}), ({"Auto", "1"})}
                settings.SaveSetting(pair(0), pair(1))
            Next
            FormDriver.AssertChoices(driver.Start(), "COM3", "COM5", False, True)
        End Using
    End Sub
End Class
