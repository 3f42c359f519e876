''' <summary>
''' Checks tracking of the tuner channels that the mediacenter process reports: a monitor-only run,
''' Run's refusals and the settings it saves, Stop, Auto set's refusals, and autorun under /h. Most
''' tests drive a form in this process through FormDriver. The /h tests start ChildProgram instead
''' and read the status line it prints five times a second. There the log field comes last, with its
''' line breaks turned into "|".
''' </summary>
Public Class TrackingTests
    ''' <summary>
    ''' Counting matching lines makes a channel logged twice fail a check for exactly one.
    ''' </summary>
    Private Shared Function LogLines(ByVal form As frmMain, ByVal text As String) As Integer
        Return form.TextBox1.Lines.Count(Function(line) line.Contains(text))
    End Function

    <Fact>
    Public Sub MonitorOnlyRunShowsAndLogsTheTunersChannels()
        Using driver As New FormDriver
            Dim mediaCenter As StandIn = driver.StartStandIn("mediacenter", "202 245")
            Dim form As frmMain = driver.Start()
            ' Monitor only needs no ports, so Run shows no message box, and every choice control
            ' is disabled while Stop is enabled.
            form.checkMon.Checked = True
            Assert.Null(driver.Click(form.butRun))
            Assert.False(form.butRun.Enabled Or form.TunerList0.Enabled Or form.TunerList1.Enabled Or form.butTest0.Enabled Or form.butAuto.Enabled)
            Assert.True(form.butStop.Enabled)
            driver.Expect("Tuner 1: 202", Function() form.lblT0C.Text)
            driver.Expect("Tuner 2: 245", Function() form.lblT1C.Text)
            ' In this mode tuner 1 is logged as COM1 and tuner 2 as COM2, each once for its first
            ' channel.
            Assert.Equal(1, LogLines(form, ": COM1-> 202"))
            Assert.Equal(1, LogLines(form, ": COM2-> 245"))

            ' "300 0" moves tuner 1 to 300 and shows tuner 2 as "Not in use".
            mediaCenter.Send("300 0")
            driver.Expect("Tuner 1: 300", Function() form.lblT0C.Text)
            driver.Expect("Tuner 2: Not in use", Function() form.lblT1C.Text)
            Assert.Equal(1, LogLines(form, ": COM1-> 300"))
            ' Three "-> " lines are 202, 245 and 300, so tuner 2 going to 0 is not logged.
            Assert.Equal(3, LogLines(form, "-> "))
        End Using
    End Sub
End Class

''' <summary>
''' Checks the refusals and side effects of Run, Stop and Auto set, and the autorun path that a /h
''' start takes.
''' </summary>
Public Class RunTests
    <Fact>
    Public Sub RunRefusesWithoutTwoPortsOrMediaCenterAndSavesNothing()
        Using driver As New FormDriver
            driver.StartReceivers()
            Dim form As frmMain = driver.Start()
            ' The checks come in this order: tuner 1's port, tuner 2's port, distinct ports, then
            ' the mediacenter process, which is not running here.
            Assert.Equal("Select a COM port for tuner 1", driver.Click(form.butRun))
            form.TunerList0.SelectedItem = "COM3"
            Assert.Equal("Select a COM port for tuner 2", driver.Click(form.butRun))
            form.TunerList1.SelectedItem = "COM3"
            Assert.Equal("Tuners need unique COM ports", driver.Click(form.butRun))
            form.TunerList1.SelectedItem = "COM5"
            Assert.Equal("TunerTracker.dll improperly installed", driver.Click(form.butRun))
            Assert.True(form.butRun.Enabled)
            ' A refused Run leaves Run enabled and writes no settings file.
            Assert.False(IO.File.Exists(FormDriver.SettingsFile))
        End Using
    End Sub

    <Fact>
    Public Sub RunSavesTheChoicesThatTheNextStartShows()
        Using driver As New FormDriver
            driver.StartReceivers()
            driver.StartStandIn("mediacenter", "202 245")
            Dim form As frmMain = driver.Start()
            form.TunerList0.SelectedItem = "COM5"
            form.TunerList1.SelectedItem = "COM3"
            form.chkNew.Checked = False
            form.chkAuto.Checked = True
            Assert.Null(driver.Click(form.butRun))
            ' A successful Run writes all five keys in this order, with "Using2=1" among them and
            ' "NewC=2" for the unchecked box.
            Assert.Equal({"Tuner0COM=5", "Tuner1COM=3", "Using2=1", "NewC=2", "Auto=1"}, IO.File.ReadAllLines(FormDriver.SettingsFile))
            form.butStop.PerformClick()
            FormDriver.AssertChoices(driver.Start(), "COM5", "COM3", False, True)
        End Using
    End Sub

    <Fact>
    Public Sub StopEnablesTheChoicesAgainAndEndsTracking()
        Using driver As New FormDriver
            Dim mediaCenter As StandIn = driver.StartStandIn("mediacenter", "202 245")
            Dim form As frmMain = driver.Start()
            form.checkMon.Checked = True
            driver.Click(form.butRun)
            driver.Expect("Tuner 1: 202", Function() form.lblT0C.Text)
            form.butStop.PerformClick()
            Assert.True(form.butRun.Enabled And form.TunerList0.Enabled And form.TunerList1.Enabled And form.butTest0.Enabled And form.butTest1.Enabled And form.butAuto.Enabled)
            Assert.False(form.butStop.Enabled)
            ' After Stop, the channel change must not reach the label. The sleep and one event
            ' pass give it the chance to fail.
            mediaCenter.Send("300 0")
            Threading.Thread.Sleep(500)
            Application.DoEvents()
            Assert.Equal("Tuner 1: 202", form.lblT0C.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AutoSetRefusesWithoutTwoPortsMediaCenterOrDifferentChannels()
        Using driver As New FormDriver
            driver.StartStandIn("receiver", "3 245")
            ' With one receiver, only one port exists, which is too few for two tuners.
            Assert.Equal("Not enough serial ports!!!", driver.Click(driver.Start().butAuto))
            driver.StartStandIn("receiver", "5 202")
            Dim form As frmMain = driver.Start()
            Assert.Equal("TunerTracker.dll improperly installed", driver.Click(form.butAuto))
            ' The form is reused; with both tuners on 202 no port can be matched by channel.
            driver.StartStandIn("mediacenter", "202 202")
            Assert.Equal("Set Tuners to different channels!", driver.Click(form.butAuto))
        End Using
    End Sub

    <Fact>
    Public Sub AutorunWithSlashHStartsTrackingOnceMediaCenterIsThere()
        Using driver As New FormDriver
            driver.StartReceivers()
            driver.StartStandIn("mediacenter", "202 245")
            Dim settings As New AppSettings(AppSettings.Config.SharedFile)
            settings.SaveSetting("Tuner0COM", "5")
            settings.SaveSetting("Tuner1COM", "3")
            settings.SaveSetting("Auto", "1")
            Dim program As StandIn = driver.StartProgram("/h")
            ' Saved ports and Auto=1 under /h start the program minimized, out of the taskbar and
            ' in the tray. Tracking runs, so Run is disabled, and tuner 1 soon shows 202.
            program.WaitForLine(Function(line) line.StartsWith("state=Minimized taskbar=False tray=True run=False "))
            program.WaitForLine(Function(line) line.Contains(" tuner1=Tuner 1: 202 "))
        End Using
    End Sub

    <Fact>
    Public Sub AutorunWithSlashHGivesUpWhenMediaCenterNeverComes()
        Using driver As New FormDriver
            Call New AppSettings(AppSettings.Config.SharedFile).SaveSetting("Auto", "1")
            Dim program As StandIn = driver.StartProgram("/h")
            program.WaitForLine(Function(line) line.StartsWith("state=Minimized taskbar=False tray=True run=False "))
            ' With no mediacenter process, Run stays enabled and the log ends with "Media Center
            ' not yet loaded".
            program.WaitForLine(Function(line) line.Contains(" run=True ") And line.EndsWith(": Media Center not yet loaded"))
            ' Up to 25 seconds are allowed for the message box that gives up.
            Dim last As String = program.WaitForLine(Function(line) line.Contains(" message=Media Center not loaded "), 25)
            ' By the time the box shows, the log holds five "not yet loaded" entries.
            Assert.Equal(5, Text.RegularExpressions.Regex.Matches(last, ": Media Center not yet loaded").Count)
        End Using
    End Sub
End Class
