''' <summary>
''' Drives frmMain as the program joins it, on the X display, closing each message box it shows
''' and keeping its text. Each driver starts with no settings file, no registry key and an empty
''' port folder, and ends the stand-ins it started.
''' </summary>
Public Class FormDriver
    Implements IDisposable

    Public Shared ReadOnly SettingsFile As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SerialController", "settings.txt")
    ' Written as frmMain writes it, so that Mono's cache of the key is the one dropped.
    Public Const ServiceKey = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Media Center\\Service"
    Public Shared ReadOnly Folder As String = IO.Path.GetDirectoryName(GetType(frmMain).Assembly.Location)
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly standIns As New List(Of StandIn)
    Private ReadOnly forms As New List(Of frmMain)
    Private WithEvents messageCloser As New Timer With {.Interval = 50, .Enabled = True}

    Public Sub New()
        IO.File.Delete(SettingsFile)
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(ServiceKey, False)
        Dim ports As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(ports)
        Environment.SetEnvironmentVariable("COM_PORT_DIR", ports)
    End Sub

    Public Function Start() As frmMain
        Dim form As New frmMain
        forms.Add(form)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Clicks the button and gives the text of the message box it showed, if any.</summary>
    Public Function Click(ByVal button As Button) As String
        Messages.Clear()
        button.PerformClick()
        Application.DoEvents()
        Return Messages.LastOrDefault()
    End Function

    ''' <summary>Lets the form run until value gives expected, for at most some seconds.</summary>
    Public Sub Expect(Of T)(ByVal expected As T, ByVal value As Func(Of T), Optional ByVal seconds As Integer = 5)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        While Not Equals(expected, value()) And Date.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.Equal(expected, value())
    End Sub

    ''' <summary>Checks the ports and check boxes that the form shows as chosen.</summary>
    Public Shared Sub AssertChoices(ByVal form As frmMain, ByVal tuner1 As String, ByVal tuner2 As String, ByVal newCommands As Boolean, ByVal autorun As Boolean)
        Assert.Equal(tuner1, form.TunerList0.SelectedItem)
        Assert.Equal(tuner2, form.TunerList1.SelectedItem)
        Assert.Equal(newCommands, form.chkNew.Checked)
        Assert.Equal(autorun, form.chkAuto.Checked)
    End Sub

    Public Function StartStandIn(ByVal name As String, ByVal args As String) As StandIn
        Return Track(New StandIn(IO.Path.Combine(Folder, name), args))
    End Function

    ''' <summary>Starts receivers on COM3 at channel 245 and on COM5 at channel 202.</summary>
    Public Function StartReceivers() As StandIn()
        Return {StartStandIn("receiver", "3 245"), StartStandIn("receiver", "5 202")}
    End Function

    ''' <summary>
    ''' Starts the tests' own program (ChildProgram) with these arguments; with a user, as that user
    ''' from a copy in the temporary folder, which any user can read.
    ''' </summary>
    Public Function StartProgram(ByVal args As String, Optional ByVal user As String = Nothing) As StandIn
        If user Is Nothing Then Return Track(New StandIn("mono", """" & IO.Path.Combine(Folder, "SerialController.Tests.exe") & """ " & args))
        Dim copy As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        For Each file As String In IO.Directory.GetFiles(Folder)
            IO.File.Copy(file, IO.Path.Combine(copy, IO.Path.GetFileName(file)))
        Next
        Return Track(New StandIn("runuser", "-u " & user & " -- mono """ & IO.Path.Combine(copy, "SerialController.Tests.exe") & """ " & args))
    End Function

    Private Function Track(ByVal standIn As StandIn) As StandIn
        standIns.Add(standIn)
        Return standIn
    End Function

    Public Shared Function MessageText(ByVal box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box))
    End Function

    Private Sub messageCloser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles messageCloser.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name = "MessageBoxForm" Then
                Messages.Add(MessageText(box))
                box.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        messageCloser.Dispose()
        For Each form As frmMain In forms
            form.Dispose()
        Next
        For Each standIn As StandIn In standIns
            standIn.Signal("TERM")
            standIn.Process.WaitForExit(5000)
        Next
    End Sub
End Class

''' <summary>A stand-in or the tests' own program in a process of its own, with its output lines.</summary>
Public Class StandIn
    Public ReadOnly Process As Process
    Public ReadOnly Lines As New Concurrent.ConcurrentQueue(Of String)

    Public Sub New(ByVal file As String, ByVal args As String)
        Process = Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        AddHandler Process.OutputDataReceived, Sub(sender, e) If e.Data IsNot Nothing Then Lines.Enqueue(e.Data)
        Process.BeginOutputReadLine()
        WaitForLines(1)
    End Sub

    Public ReadOnly Property LastLine() As String
        Get
            Return Lines.LastOrDefault()
        End Get
    End Property

    Public Sub WaitForLines(ByVal count As Integer)
        Dim deadline As Date = Date.Now.AddSeconds(10)
        While Lines.Count < count And Date.Now < deadline
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>Waits for an output line that fits and gives it.</summary>
    Public Function WaitForLine(ByVal fits As Func(Of String, Boolean), Optional ByVal seconds As Integer = 10) As String
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        While Not Lines.Any(fits) And Date.Now < deadline
            Threading.Thread.Sleep(20)
        End While
        Assert.Contains(Lines, New Predicate(Of String)(Function(line) fits(line)))
        Return Lines.First(fits)
    End Function

    ''' <summary>Gives the stand-in a line on its input and waits for its answer.</summary>
    Public Sub Send(ByVal line As String)
        Dim count As Integer = Lines.Count
        Process.StandardInput.WriteLine(line)
        WaitForLines(count + 1)
    End Sub

    Public Sub Signal(ByVal name As String)
        If Not Process.HasExited Then Process.Start("kill", "-" & name & " " & Process.Id).WaitForExit()
    End Sub
End Class
