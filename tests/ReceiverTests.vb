''' <summary>
''' Checks the commands frmMain sends over serial ports to receiver processes, each on a port file
''' in the driver's port folder, which print a line for every channel they get. Each test starts
''' receivers on COM3 at channel 245 and COM5 at channel 202, chooses ports in the two lists and
''' clicks a button. It then waits on the receivers' last lines and on the form's labels and log.
''' Click returns the text of the message box the driver closed, or Nothing if none was shown.
''' </summary>
Public Class ReceiverTests
    <Fact>
    Public Sub TestSendsChannel123ToTheChosenPortOrAsksForOne()
        Using driver As New FormDriver
            Dim receivers As StandIn() = driver.StartReceivers()
            Dim receiver3 As StandIn = receivers(0), receiver5 As StandIn = receivers(1)
            Dim form As frmMain = driver.Start()
            ' With neither list chosen yet, each test button answers with a message box that names
            ' its own tuner.
            Assert.Equal("Select a COM port for tuner 1", driver.Click(form.butTest0))
            Assert.Equal("Select a COM port for tuner 2", driver.Click(form.butTest1))
            ' The pause gives any stray write time to arrive. The count stays 2, the one start-up
            ' line each StandIn constructor waited for, so neither refused click reached a
            ' receiver.
            Threading.Thread.Sleep(200)
            Assert.Equal(2, receiver3.Lines.Count + receiver5.Lines.Count)
            form.TunerList0.SelectedItem = "COM3"
            form.TunerList1.SelectedItem = "COM5"
            Assert.Equal("Selected Tuenr is going to channel 123", driver.Click(form.butTest0))
            ' Expect keeps pumping events for up to five seconds, because the receiver prints from
            ' its own process.
            driver.Expect("COM3: channel 123", Function() receiver3.LastLine)
            Assert.Equal("Selected Tuenr is going to channel 123", driver.Click(form.butTest1))
            driver.Expect("COM5: channel 123", Function() receiver5.LastLine)
        End Using
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub RunSendsEachTunersChannelToItsReceiver(ByVal newCommands As Boolean)
        Using driver As New FormDriver
            Dim receivers As StandIn() = driver.StartReceivers()
            Dim receiver3 As StandIn = receivers(0), receiver5 As StandIn = receivers(1)
            ' "202 245" puts tuner 1 on 202 and tuner 2 on 245, as the label checks below bear
            ' out.
            Dim mediaCenter As StandIn = driver.StartStandIn("mediacenter", "202 245")
            Dim form As frmMain = driver.Start()
            form.chkNew.Checked = newCommands
            form.TunerList0.SelectedItem = "COM3"
            form.TunerList1.SelectedItem = "COM5"
            driver.Click(form.butRun)
            driver.Expect("COM3: channel 202", Function() receiver3.LastLine)
            driver.Expect("COM5: channel 245", Function() receiver5.LastLine)
            Assert.Equal("Tuner 1: 202", form.lblT0C.Text)
            Assert.Equal("Tuner 2: 245", form.lblT1C.Text)

            ' Send waits for the answer line. Tuner 1 goes to 1000, which is still sent to COM3
            ' while the log notes "Chan >999".
            mediaCenter.Send("1000 245")
            driver.Expect("COM3: channel 1000", Function() receiver3.LastLine)
            Assert.Contains("Chan >999", form.TextBox1.Text)
            ' Two lines means only the start-up line and "channel 245": tuner 2 stayed at 245, so
            ' COM5 got nothing new.
            Assert.Equal(2, receiver5.Lines.Count)
        End Using
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub AutoSetChoosesThePortWhoseReceiverIsOnEachTunersChannel(ByVal newCommands As Boolean)
        Using driver As New FormDriver
            driver.StartReceivers()
            driver.StartStandIn("mediacenter", "202 245")
            Dim form As frmMain = driver.Start()
            form.chkNew.Checked = newCommands
            ' No message box is shown. The receiver on COM5 is at 202, tuner 1's channel, and COM3
            ' at 245 matches tuner 2, so the lists are filled crosswise.
            Assert.Null(driver.Click(form.butAuto))
            Assert.Equal("COM5", form.TunerList0.SelectedItem)
            Assert.Equal("COM3", form.TunerList1.SelectedItem)
        End Using
    End Sub

    <Fact>
    Public Sub APortWithNoReceiverOrNoAnswerIsLoggedAndTrackingGoesOn()
        Using driver As New FormDriver
            Dim receivers As StandIn() = driver.StartReceivers()
            Dim receiver3 As StandIn = receivers(0), receiver5 As StandIn = receivers(1)
            Dim mediaCenter As StandIn = driver.StartStandIn("mediacenter", "202 245")
            Dim form As frmMain = driver.Start()
            form.TunerList0.SelectedItem = "COM3"
            form.TunerList1.SelectedItem = "COM5"
            driver.Click(form.butRun)
            driver.Expect("COM5: channel 245", Function() receiver5.LastLine)

            ' SIGSTOP freezes receiver5, so COM5 gets no answer. The form logs
            ' IndexOutOfRangeException, yet it still updates tuner 2's label and sends tuner 1's
            ' channel to COM3.
            receiver5.Signal("STOP")
            mediaCenter.Send("300 400")
            driver.Expect("Tuner 2: 400", Function() form.lblT1C.Text)
            Assert.Contains("IndexOutOfRangeException", form.TextBox1.Text)
            Assert.Equal("COM3: channel 300", receiver3.LastLine)

            ' With receiver3 gone, COM3 has no receiver, and the failure shows in the log as "Port
            ' in Use". SIGCONT resumes receiver5, which then takes channel 600.
            receiver3.Signal("TERM")
            receiver3.Process.WaitForExit(5000)
            receiver5.Signal("CONT")
            mediaCenter.Send("500 600")
            driver.Expect("COM5: channel 600", Function() receiver5.LastLine)
            Assert.Contains("Port in Use", form.TextBox1.Text)
        End Using
    End Sub
End Class
