' Watches the current channel of up to two tuners in a shared memory view named "TunerTracker" and
' sends each new channel to a device on a serial port. Run checks the COM port choices and maps
' the view, then Timer1 polls it. processChan compares each value with curChan and calls
' changeChannel only when it changes; changeChannel either logs the change (monitor mode) or sends
' it with the new or old command set. Settings fill the lists and checkboxes at load and are
' written back after a successful start. With /h and auto-start, Timer2 waits for the Media Center
' window and then starts by itself.
Imports System.Runtime.InteropServices

Public Class frmMain
    ''' <summary>
    ''' Number of Timer2 checks for the Media Center window before it gives up.
    ''' </summary>
    Const loadRetry = 5
    Dim running As Boolean
    ''' <summary>
    ''' Holds the persisted settings, which loadSet reads and runTracker writes.
    ''' </summary>
    Dim reader As New AppSettings(AppSettings.Config.SharedFile)
    ''' <summary>
    ''' COM port numbers used while running: element 0 for tuner 1 and element 1 for tuner 2.
    ''' Element 1 is 0 when only one tuner is used.
    ''' </summary>
    Dim tunCOM(2) As Short
    ''' <summary>
    ''' Address of the mapped "TunerTracker" view, or 0 when no view is mapped. mapTunerTracker sets
    ''' it and getChans reads from it.
    ''' </summary>
    Dim ptr As Integer
    ''' <summary>
    ''' Counts Timer2 ticks during the automatic start and is compared with loadRetry.
    ''' </summary>
    Dim loadCount As Short
    ''' <summary>
    ''' One port object shared by every routine that sends commands or reads a channel. Each of
    ''' those routines opens it and closes it again within the same call.
    ''' </summary>
    Dim serial As New Rs232

    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Short
    Private Declare Sub CopyMemoryRead Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Long, ByVal Source As Int32, ByVal Length As Int32)
    Private Declare Function OpenFileMapping Lib "kernel32" Alias "OpenFileMappingA" (ByVal dwDesiredAccess As Int32, ByVal bInheritHandle As Int32, ByVal lpName As String) As Int32
    Private Declare Function MapViewOfFile Lib "kernel32" (ByVal hFileMappingObject As Int32, ByVal dwDesiredAccess As Int32, ByVal dwFileOffsetHigh As Int32, ByVal dwFileOffsetLow As Int32, ByVal dwNumberOfBytesToMap As Int32) As Int32
    Private Declare Function UnmapViewOfFile Lib "kernel32" (ByVal lpBaseAddress As Int32) As Int32
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Int32) As Int32

    ''' <summary>
    ''' Last channel sent to each tuner. processChan uses it so a command goes out only when the
    ''' mapped value changes.
    ''' </summary>
    Dim curChan(2) As Short
    Const DEBUG As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public WithEvents TrayIcon As System.Windows.Forms.NotifyIcon
    Private isShown As Boolean

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The tray icon stays hidden until minimize shows it. Its context menu is the form's
        ' IconMenu.
        TrayIcon = New System.Windows.Forms.NotifyIcon
        isShown = True
        With TrayIcon
            .Visible = False
            .Icon = Me.Icon
            .Text = "Not Running"
            .ContextMenu = Me.IconMenu
        End With

        If DEBUG = True Then
            lblVer.Text = "DEBUG Ver. " & Application.ProductVersion
        Else
            lblVer.Text = "Ver. " & Application.ProductVersion
        End If
        ' populateLists must run before loadSet, because loadSet selects saved ports by their
        ' "COMn" text in the lists.
        Call populateLists()
        Call regKey()
        Call loadSet()

        Dim args() As String = Environment.GetCommandLineArgs
        'args(0) is program path
        If args.GetLength(0) > 1 Then
            If args(1) = "/h" Then
                WindowState = FormWindowState.Minimized
                If chkAuto.Checked Then
                    butRun.Enabled = False
                    Timer2.Enabled = True
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' This writes AlwaysUseFPD = 1 under HKLM, which needs write access to that hive; without it the
    ''' failure is logged and the program starts anyway. A value that is already nonzero is left alone.
    ''' </summary>
    Private Sub regKey()
        Try
            Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Media Center\\Service", True)

            ' OpenSubKey returns Nothing when the key does not exist, so the key is created along
            ' with the value.
            If regKey Is Nothing Then
                If DEBUG Then
                    TextBox1.AppendText(getTime() & ": Adding reg key")
                End If
                regKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Media Center\\Service")
                regKey.SetValue("AlwaysUseFPD", 1)
                regKey.Close()
            ElseIf regKey.GetValue("AlwaysUseFPD", 0) = 0 Then
                If DEBUG Then
                    TextBox1.AppendText(getTime() & ": Adding reg key")
                End If
                regKey.SetValue("AlwaysUseFPD", 1)
                regKey.Close()
            Else
                regKey.Close()
            End If
        Catch ex As Exception
            ' Logs any failure, such as missing registry access, and does not rethrow it.
            TextBox1.AppendText(getTime() & ": " & ex.Message & System.Environment.NewLine)
        End Try

    End Sub

    Private Sub populateLists()
        ' Each element is a port number. The same "COMn" items go into both lists in the same
        ' order, which butAuto depends on when it uses one index for both lists.
        Dim comList() As Short = GetAvailablePorts()
        TunerList0.Items.Clear()

        Dim i As Short
        For i = 0 To comList.GetLength(0) - 1
            TunerList0.Items.Add("COM" & comList(i))
            TunerList1.Items.Add("COM" & comList(i))
        Next

    End Sub

    Private Sub loadSet()
        ' When a setting is missing or is not a number, CShort fails and Resume Next skips that
        ' statement. The variable then keeps its default of 0, so neither branch runs and the
        ' control keeps its designer state.
        On Error Resume Next
        Dim tuner0 As Short = CShort(reader.GetSetting("Tuner0COM"))
        Dim tuner1 As Short = CShort(reader.GetSetting("Tuner1COM"))
        Dim using2 As Short = CShort(reader.GetSetting("Using2"))
        ' Settings use 1 for checked and 2 for unchecked. For Using2, only 1 changes the checkbox.
        If using2 = 1 Then
            chkUse2.Checked = True
        ElseIf using2 = 2 Then

        End If
        Dim newC As Short = CShort(reader.GetSetting("NewC"))
        If newC = 1 Then
            chkNew.Checked = True
        ElseIf newC = 2 Then
            chkNew.Checked = False
        End If
        If tuner0 > 0 Then
            ' IndexOf gives -1 for a saved port that is no longer listed, and SelectedIndex -1
            ' leaves the list with nothing selected.
            TunerList0.SelectedIndex = TunerList0.Items.IndexOf("COM" & tuner0)

        End If
        If tuner1 > 0 Then
            TunerList1.SelectedIndex = TunerList1.Items.IndexOf("COM" & tuner1)
        End If

        Dim [auto] As Short = CShort(reader.GetSetting("Auto"))
        If [auto] = 1 Then
            chkAuto.Checked = True
        ElseIf [auto] = 2 Then
            chkAuto.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Also handles a double click on the tray icon, so both restore the window, show it in the
    ''' taskbar again and hide the icon.
    ''' </summary>
    Private Sub MenuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpen.Click, TrayIcon.DoubleClick
        Me.WindowState = FormWindowState.Normal
        Me.ShowInTaskbar = True
        isShown = True
        TrayIcon.Visible = False
    End Sub

    Private Sub MenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExit.Click
        TrayIcon.Visible = False
        ' End stops the whole process right after the form closes.
        Me.Close()
        End

    End Sub

    Private Sub Form1_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Call minimize()
    End Sub

    Private Sub minimize()
        ' isShown keeps this from running again for further size events while the form is already
        ' in the tray.
        If isShown = True And Me.WindowState = FormWindowState.Minimized Then
            isShown = False
            Me.ShowInTaskbar = False
            TrayIcon.Visible = True
        End If
    End Sub

    Private Sub butRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRun.Click
        Call runTracker()
    End Sub

    Private Sub runTracker()
        ' Monitor mode skips the port checks and uses the fixed ports 1 and 2, because
        ' changeChannel only logs in that mode and never opens a port.
        If Not checkMon.Checked Then
            If Not TunerList0.SelectedItem Is Nothing Then
                ' Substring(3) removes the "COM" prefix, so "COM5" gives port 5.
                tunCOM(0) = Short.Parse(TunerList0.SelectedItem.ToString.Substring(3))
            Else
                MsgBox("Select a COM port for tuner 1")
                Exit Sub
            End If

            ' With a second tuner, a port must be selected for it. Without one, port 0 marks it
            ' unused, and processChan skips tuner 2 while chkUse2 is unchecked.
            If Not TunerList1.SelectedItem Is Nothing And chkUse2.Checked = True Then
                tunCOM(1) = Short.Parse(TunerList1.SelectedItem.ToString.Substring(3))
            ElseIf chkUse2.Checked = False Then
                tunCOM(1) = 0
            Else
                MsgBox("Select a COM port for tuner 2")
                Exit Sub
            End If

            ' Stops two tuners from sharing one port. Example: COM3 selected in both lists gives 3
            ' = 3, and the run is refused.
            If tunCOM(0) = tunCOM(1) Then
                MsgBox("Tuners need unique COM ports")
                Exit Sub
            End If
        Else
            tunCOM(0) = 1
            tunCOM(1) = 2
        End If

        Dim usingChkNew As Short
        Dim chans(2) As Short
        ' If the "TunerTracker" mapping does not exist, ptr is 0 and getChans returns Nothing.
        Call mapTunerTracker()
        ' getChans returns Nothing when the view could not be mapped, so a missing mapping stops
        ' the start here.
        chans = getChans
        If chans Is Nothing Then
            MsgBox("TunerTracker.dll improperly installed")
        Else
            running = True
            butRun.Enabled = False
            butStop.Enabled = True
            TunerList1.Enabled = False
            TunerList0.Enabled = False
            ' Timer1 starts polling the view through processChan. Timer2 is turned off so an
            ' automatic start cannot also run.
            Timer1.Enabled = True
            Timer2.Enabled = False
            GroupBox4.Enabled = True
            butTest0.Enabled = False
            butAuto.Enabled = False
            butTest1.Enabled = False
            TrayIcon.Text = "Operating Tuners"

            ' Settings are saved only after a successful start, the ports only outside monitor mode.
            ' Booleans are stored as 1 for checked and 2 for unchecked.
            If Not checkMon.Checked Then reader.SaveSetting("Tuner0COM", CStr(tunCOM(0)))
            If chkUse2.Checked Then
                usingChkNew = 1
                If Not checkMon.Checked Then reader.SaveSetting("Tuner1COM", CStr(tunCOM(1)))
            Else
                usingChkNew = 2
            End If
            reader.SaveSetting("Using2", CStr(usingChkNew))

            If chkNew.Checked Then
                usingChkNew = 1
            Else
                usingChkNew = 2
            End If
            reader.SaveSetting("NewC", CStr(usingChkNew))

            If chkAuto.Checked Then
                usingChkNew = 1
            Else
                usingChkNew = 2
            End If
            reader.SaveSetting("Auto", CStr(usingChkNew))
        End If


    End Sub

    ''' <summary>
    ''' Reverses the control changes made by runTracker and stops Timer1. curChan is kept, so after
    ''' Run again a tuner gets a command only when its mapped channel differs from the last one
    ''' sent.
    ''' </summary>
    Private Sub butStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butStop.Click
        TrayIcon.Text = "Not Running"
        butAuto.Enabled = True
        running = False
        butRun.Enabled = True
        butStop.Enabled = False
        TunerList1.Enabled = True
        TunerList0.Enabled = True
        Timer1.Enabled = False
        GroupBox4.Enabled = False
        butTest0.Enabled = True
        butTest1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Call processChan()

    End Sub

    ''' <summary>
    ''' Maps a view of "TunerTracker" to ptr, which is 0 when the mapping does not exist. Access 4 is
    ''' FILE_MAP_READ. The view of an earlier call is unmapped first, and the handle is closed once the
    ''' view holds the mapping.
    ''' </summary>
    Private Sub mapTunerTracker()
        If ptr <> 0 Then UnmapViewOfFile(ptr)
        Dim mapping As Int32 = OpenFileMapping(4, 0, "TunerTracker")
        ' Only the first 10 bytes are mapped, which covers the two reads getChans makes.
        ptr = MapViewOfFile(mapping, 4, 0, 0, 10)
        ' The handle can be closed here, because an open view keeps the mapping alive.
        CloseHandle(mapping)
    End Sub

    ''' <summary>
    ''' Reads tuner 1's channel from the two bytes at offset 0 of the view, and tuner 2's from the
    ''' two bytes at offset 4. The array is only returned after both reads.
    ''' </summary>
    Private Function getChans() As Short()
        Dim returnValue(2) As Short
        If ptr <> 0 Then
            returnValue(0) = 10
            returnValue(1) = 10
            CopyMemoryRead(returnValue(0), ptr, 2)
            CopyMemoryRead(returnValue(1), ptr + 4, 2)
        Else
            Return Nothing
        End If
        Return returnValue
    End Function

    Private Sub processChan()
        Dim chans(2) As Short
        chans = getChans()
        If chans Is Nothing Then
            TextBox1.AppendText("TunerTracker.dll improperly installed")
            Exit Sub
        End If

        ' A mapped value of 0 means the tuner is idle. It only updates the label and sends no
        ' command.
        If chans(0) = 0 Then
            lblT0C.Text = "Tuner 1: Not in use"
        End If

        If chans(1) = 0 Then
            lblT1C.Text = "Tuner 2: Not in use"
        End If

        ' Sends only on a change to a nonzero channel. Example: curChan(0) = 120 and the view
        ' shows 245, so 245 is stored and sent to tunCOM(0). A later tick that still shows 245
        ' sends nothing.
        If curChan(0) <> chans(0) And chans(0) <> 0 Then
            curChan(0) = chans(0)
            changeChannel(tunCOM(0), curChan(0))
            lblT0C.Text = "Tuner 1: " & curChan(0)
        End If

        ' Tuner 2 is only tracked while chkUse2 is checked, even if the view reports a channel for
        ' it.
        If curChan(1) <> chans(1) And chans(1) <> 0 And chkUse2.Checked = True Then
            curChan(1) = chans(1)
            changeChannel(tunCOM(1), curChan(1))
            lblT1C.Text = "Tuner 2: " & curChan(1)
        End If

    End Sub

    Private Sub changeChannel(ByVal SerialPort As Short, ByVal newchan As Short)

        ' Channels above 999 are only logged, and only in debug. The command is still sent.
        If newchan > 999 Then
            If DEBUG Then
                Me.TextBox1.AppendText(getTime() & "Chan >999" & System.Environment.NewLine)
            End If
        End If

        ' Monitor mode logs the channel that would be sent and never touches a serial port.
        If Me.checkMon.Checked Then
            Me.TextBox1.AppendText(getTime() & ": COM" & SerialPort & "-> " & newchan & System.Environment.NewLine)

        Else
            If DEBUG Then
                Me.TextBox1.AppendText(getTime() & ": COM" & SerialPort & "-> " & newchan & System.Environment.NewLine)
            End If

            ' chkNew selects between the two command sets. They use the same handshake but
            ' different frames and lengths.
            If Me.chkNew.Checked Then
                newChangeChannel(SerialPort, newchan)
            Else
                oldChangeChannel(SerialPort, newchan)
            End If
        End If
    End Sub

    Private Function getTime() As String
        ' Date and time of day, formatted by the current culture, used as the prefix of each log
        ' line.
        Return DateValue(Now) & " " & TimeValue(Now)
    End Function

    Private Sub newChangeChannel(ByVal SerialPort As Short, ByVal newchan As Short)

        ' Sends the power-on frame and waits for one valid reply byte before sending the channel
        ' frame. Each step is tried up to three times, because tries = 2 and the loops count from
        ' 0. Any exception is logged, and the port is closed in every case. Worst-case waits on
        ' the UI thread are 3 × (10 + 500) ms for power-on plus 3 × 100 ms for the channel frame.
        Dim i, n As Integer
        Dim success, turnedOn As Boolean
        Dim [on](2) As Byte
        [on](0) = &HFA
        [on](1) = &H82
        Dim change(6) As Byte
        change(0) = &HFA
        change(1) = &HA6
        ' The channel is split into high and low bytes. Example: 300 gives Int(300 / 256) = 1 and
        ' 300 Mod 256 = 44; 123 gives 0 and 123.
        change(2) = Int(newchan / 256)
        change(3) = newchan Mod 256
        change(4) = &HFF
        change(5) = &HFF

        Const tries = 2
        Try
            ' A port that is already open elsewhere is reported through the catch block and not
            ' opened.
            If Not Rs232.IsPortAvailable(SerialPort) Then
                Throw New Exception("Port in Use")
            End If
            With serial
                'open serialport
                .Open(SerialPort, 9600, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 4)
                'Turn on reciever
                For n = 0 To tries
                    .Write([on])

                    System.Threading.Thread.Sleep(10)
                    .Read(1)
                    'Check if respose
                    success = ValidRecieved(.InputStream)
                    ' A reply counts only when it is exactly one byte equal to F0. Otherwise the
                    ' bad byte is logged, and the code waits 500 ms before resending.
                    If success Then
                        'Flush stream
                        .ClearInputBuffer()
                        turnedOn = True
                        Exit For
                    End If
                    'timeout before next try
                    System.Threading.Thread.Sleep(500)
                Next
                ' After three failed power-on attempts, the channel frame is never sent.
                If Not turnedOn Then
                    Throw New Exception("Failed to turn on")
                End If

                'change chanel
                For i = 0 To tries
                    .Write(change)
                    System.Threading.Thread.Sleep(100)
                    .Read(3)
                    ' Needs F0 first and F4 in the second or third byte. If all three attempts
                    ' fail, the loop just ends and nothing is logged.
                    success = ValidChangeCommand(.InputStream)
                    If success Then
                        .ClearInputBuffer()
                        Exit For
                    End If
                    ' The input buffer is cleared before a retry, so the next check reads only the
                    ' new reply.
                    .ClearInputBuffer()
                Next

            End With
        Catch ex As Exception
            Me.TextBox1.AppendText(getTime() & ": " & ex.ToString & System.Environment.NewLine)
        Finally
            ' Closing here lets the next call reopen the shared port object whether or not the
            ' exchange worked.
            serial.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Same handshake, retry counts and waits as newChangeChannel, but with a different power-on
    ''' byte, a different command byte and a four-element channel frame carrying the same high and
    ''' low channel bytes.
    ''' </summary>
    Private Sub oldChangeChannel(ByVal SerialPort As Short, ByVal newchan As Short)
        Dim i, n As Integer
        Dim success, turnedOn As Boolean
        Dim [on](2) As Byte
        [on](0) = &HFA
        [on](1) = &H2
        Dim change(4) As Byte
        change(0) = &HFA
        change(1) = &H46
        ' Same split as the new command set. Example: channel 512 gives 2 and 0.
        change(2) = Int(newchan / 256)
        change(3) = newchan Mod 256

        Const tries = 2
        Try
            If Not Rs232.IsPortAvailable(SerialPort) Then
                Throw New Exception("Port in Use")
            End If
            With serial
                'open serialport
                .Open(SerialPort, 9600, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 4)
                'Turn on reciever
                For n = 0 To tries
                    .Write([on])
                    System.Threading.Thread.Sleep(10)
                    .Read(1)
                    'Check if respose
                    success = ValidRecieved(.InputStream)
                    If success Then
                        'Flush stream
                        .ClearInputBuffer()
                        turnedOn = True
                        Exit For
                    End If
                    'timeout before next try
                    System.Threading.Thread.Sleep(500)
                Next
                If Not turnedOn Then
                    Throw New Exception("Failed to turn on")
                End If

                'change chanel
                For i = 0 To tries
                    .Write(change)
                    System.Threading.Thread.Sleep(100)
                    .Read(3)
                    success = ValidChangeCommand(.InputStream)
                    If success Then
                        .ClearInputBuffer()
                        Exit For
                    End If
                    .ClearInputBuffer()
                Next

            End With
        Catch ex As Exception
            Me.TextBox1.AppendText(getTime() & ": " & ex.ToString & System.Environment.NewLine)
        Finally
            serial.Close()
        End Try

    End Sub

    Private Function ValidCommand(ByVal inputStream() As Byte) As Boolean
        If inputStream.GetLength(0) = 1 And (inputStream(0) = &HF0 Or inputStream(0) = &HF2 Or inputStream(0) = &HF4) Then
            Return True
        End If
        Me.TextBox1.AppendText(getTime() & ": Bad Command: " & inputStream(0) & System.Environment.NewLine)
        Return False
    End Function

    ''' <summary>
    ''' Reads the first three bytes without checking the length of the array.
    ''' </summary>
    Private Function ValidChangeCommand(ByVal inputStream() As Byte) As Boolean

        If inputStream(0) = &HF0 And (inputStream(1) = &HF4 Or inputStream(2) = &HF4) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Accepts only a reply of exactly one byte equal to F0. Anything else is logged in hexadecimal
    ''' before returning False.
    ''' </summary>
    Private Function ValidRecieved(ByVal inputStream() As Byte) As Boolean
        If inputStream.GetLength(0) = 1 And inputStream(0) = &HF0 Then
            Return True
        End If
        Me.TextBox1.AppendText(getTime() & ": Bad Command: " & inputStream(0).ToString("x3") & System.Environment.NewLine)
        Return False
    End Function
    ''' <summary>
    ''' A channel reply for the new command set must be six bytes long and start with F0. ignoreErr
    ''' turns off the log line.
    ''' </summary>
    Private Function newValidGet(ByVal inputStream() As Byte, Optional ByVal ignoreErr As Boolean = False) As Boolean
        If inputStream.GetLength(0) = 6 And inputStream(0) = &HF0 Then
            Return True
        End If
        If ignoreErr = False Then
            Me.TextBox1.AppendText(getTime() & ": Bad Command: " & inputStream(0).ToString("x3") & System.Environment.NewLine)
        End If
        Return False
    End Function

    ''' <summary>
    ''' The old command set's channel reply must be four bytes long and start with F0.
    ''' </summary>
    Private Function oldValidGet(ByVal inputStream() As Byte, Optional ByVal ignoreErr As Boolean = False) As Boolean
        If inputStream.GetLength(0) = 4 And inputStream(0) = &HF0 Then
            Return True
        End If
        If ignoreErr = False Then
            Me.TextBox1.AppendText(getTime() & ": Bad Command: " & inputStream(0) & System.Environment.NewLine)
        End If
        Return False
    End Function

    Private Function ValidProc(ByVal inputStream() As Byte) As Boolean
        If inputStream.GetLength(0) = 1 And inputStream(0) = &HF4 Then
            Return True
        End If
        Me.TextBox1.AppendText(getTime() & ": Bad Command: " & inputStream(0) & System.Environment.NewLine)
        Return False
    End Function

    ''' <summary>
    ''' Sends channel 123 through changeChannel to the port selected now, not to tunCOM. In monitor
    ''' mode it is only logged.
    ''' </summary>
    Private Sub butTest0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butTest0.Click
        Dim Tune0 As Short
        If Not TunerList0.SelectedItem Is Nothing Then
            MsgBox("Selected Tuenr is going to channel 123")
            Tune0 = Short.Parse(TunerList0.SelectedItem.ToString.Substring(3))
        Else
            MsgBox("Select a COM port for tuner 1")
            Exit Sub
        End If
        changeChannel(Tune0, 123)

    End Sub

    Private Sub butTest1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butTest1.Click
        Dim Tune1 As Short
        If Not TunerList1.SelectedItem Is Nothing Then
            MsgBox("Selected Tuenr is going to channel 123")
            Tune1 = Short.Parse(TunerList1.SelectedItem.ToString.Substring(3))
        Else
            MsgBox("Select a COM port for tuner 2")
            Exit Sub
        End If
        changeChannel(Tune1, 123)
    End Sub

    Private Sub chkUse2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUse2.CheckedChanged
        ' The second tuner's test button comes back only when the new command set is also
        ' selected.
        If chkUse2.Checked = False Then
            TunerList1.Enabled = False
            butTest1.Enabled = False
            butAuto.Enabled = False
        Else
            TunerList1.Enabled = True
            butAuto.Enabled = True
            If chkNew.Checked = True Then
                butTest1.Enabled = True
            End If
        End If
    End Sub

    Private Sub chkNew_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNew.CheckedChanged
        ' DEBUG is a True constant, so the warning for the old commands only shows in a build
        ' where it is False.
        If Not chkNew.Checked Then
            If Not DEBUG Then
                MsgBox("Old commands are purely experimetnal as I am UNABLE to test them")
            End If
        Else
            butTest0.Enabled = True
            butAuto.Enabled = True
            If chkUse2.Checked = True Then
                butTest1.Enabled = True
            End If
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
    End Sub

    Private Sub butAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAuto.Click
        ' Auto-detection needs at least two ports, one for each tuner.
        If TunerList0.Items.Count < 2 Then
            MsgBox("Not enough serial ports!!!")
            Exit Sub
        End If
        Dim chans(2) As Short
        Call mapTunerTracker()
        chans = getChans()
        If chans Is Nothing Then
            MsgBox("TunerTracker.dll improperly installed")
            Exit Sub
        End If
        ' The tuners must be on different channels, so that each port's reported channel matches
        ' at most one tuner.
        If chans(0) = chans(1) Then
            MsgBox("Set Tuners to different channels!")
            Exit Sub
        End If

        Dim perPort As Short
        ' Asks every listed port for its channel. A port that reports tuner 1's channel is
        ' selected in TunerList0, and one that reports tuner 2's channel in TunerList1. Example:
        ' the view shows 120 and 245 and COM3 answers 245, so COM3 is selected for tuner 2.
        For perPort = 0 To TunerList0.Items.Count - 1
            Dim curPort As Short = Short.Parse(TunerList0.Items(perPort).ToString.Substring(3))
            Dim checkChan As Short = getChannel(curPort, True)
            If checkChan = chans(0) Then
                TunerList0.SelectedIndex = perPort
            ElseIf checkChan = chans(1) Then
                TunerList1.SelectedIndex = perPort
            End If
        Next
    End Sub

    ''' <summary>
    ''' The return value is -1 when the reply fails validation or an exception is caught, so that a
    ''' port that gives no channel never matches an idle tuner's 0.
    ''' </summary>
    Private Function newGetChan(ByVal SerialPort As Short, ByVal ignoreErr As Boolean) As Short
        Dim getChan(2) As Byte
        getChan(0) = &HFA
        getChan(1) = &H87
        Try
            If Not Rs232.IsPortAvailable(SerialPort) Then
                Throw New Exception("Port in Use")
            End If
            With serial
                .Open(SerialPort, 9600, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 6)
                .Write(getChan)
                System.Threading.Thread.Sleep(100)
                ' Reads six bytes. The channel is byte 1 × 256 + byte 2, so bytes 1 and 44 give
                ' 300.
                .Read(6)

                If newValidGet(.InputStream, True) Then
                    newGetChan = CShort(.InputStream(1) * 256 + .InputStream(2))
                    .ClearInputBuffer()
                Else
                    newGetChan = -1
                End If
            End With
        Catch ex As Exception
            newGetChan = -1
            TextBox1.AppendText(getTime() & ": " & ex.ToString & System.Environment.NewLine)
        Finally
            serial.Close()
        End Try
    End Function


    Private Function oldGetChan(ByVal SerialPort As Short, ByVal ignoreErr As Boolean) As Short
        Dim getChan(2) As Byte
        getChan(0) = &HFA
        getChan(1) = &H7
        Try
            If Not Rs232.IsPortAvailable(SerialPort) Then
                Throw New Exception("Port in Use")
            End If
            With serial
                .Open(SerialPort, 9600, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 6)
                .Write(getChan)
                System.Threading.Thread.Sleep(100)
                ' The old reply is four bytes long, and the channel comes from bytes 1 and 2 as in
                ' newGetChan.
                .Read(4)

                If oldValidGet(.InputStream, True) Then
                    oldGetChan = CShort(.InputStream(1) * 256 + .InputStream(2))
                    .ClearInputBuffer()
                Else
                    oldGetChan = -1
                End If
            End With
        Catch ex As Exception
            oldGetChan = -1
            TextBox1.AppendText(getTime() & ": " & ex.ToString & System.Environment.NewLine)
        Finally
            serial.Close()
        End Try
    End Function

    ''' <summary>
    ''' Uses the command set chosen by chkNew, like changeChannel, so detection and tuning always
    ''' use the same command set.
    ''' </summary>
    Private Function getChannel(ByVal SerialPort As Short, Optional ByVal ignoreErr As Boolean = False) As Short
        If chkNew.Checked Then
            Return newGetChan(SerialPort, ignoreErr)
        Else
            Return oldGetChan(SerialPort, ignoreErr)
        End If
    End Function

    Private Sub test()
        Try
        Catch ex As Exception

        End Try

    End Sub

    Private Sub chkAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAuto.CheckedChanged


    End Sub


    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' The first tick only counts, which delays the first window check by one Timer2 interval.
        If loadCount = 0 Then
            loadCount += 1
        Else
            Dim mchwnd As Long
            ' FindWindow returns 0 when no window has this class and title.
            mchwnd = FindWindow("eHome Render Window", "Media Center")
            If mchwnd = 0 Then
                TextBox1.AppendText(getTime() & ": Media Center not yet loaded")
                ' loadCount reaches 5 after the fifth tick, so the sixth tick gives up. Failed
                ' checks run on ticks 2 through 6, five checks in all.
                If loadCount < loadRetry Then
                    loadCount += 1
                Else
                    Timer2.Enabled = False
                    MsgBox("Media Center not loaded")
                End If
                ' Run is enabled again after every failed check, so the user can start by hand
                ' while retries go on. A successful start by hand ends them.
                butRun.Enabled = True

            Else
                ' Timer2 is stopped before runTracker, so a slow start cannot be run a second
                ' time.
                Timer2.Enabled = False
                runTracker()
            End If
        End If


    End Sub

End Class
