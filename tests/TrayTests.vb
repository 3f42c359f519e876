''' <summary>
''' Checks the tray: minimizing takes the window out of the taskbar and shows the tray icon, and
''' Open or a double-click undoes both. A /h start begins in the tray, and the menu's Exit ends the
''' program.
''' </summary>
Public Class TrayTests
    <Fact>
    Public Sub MinimizingHidesTheWindowInTheTrayAndOpenOrADoubleClickBringsItBack()
        Using driver As New FormDriver
            Dim form As frmMain = driver.Start()
            ' OnDoubleClick is protected, so reflection raises the tray icon's double-click as a
            ' user's would.
            Dim doubleClick As MethodInfo = GetType(NotifyIcon).GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic)
            For Each bringBack As Action In {Sub() form.MenuOpen.PerformClick(), Sub() doubleClick.Invoke(form.TrayIcon, {EventArgs.Empty})}
                form.WindowState = FormWindowState.Minimized
                driver.Expect(True, Function() form.TrayIcon.Visible)
                Assert.False(form.ShowInTaskbar)
                bringBack()
                driver.Expect(FormWindowState.Normal, Function() form.WindowState)
                Assert.True(form.ShowInTaskbar)
                Assert.False(form.TrayIcon.Visible)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StartingWithSlashHStartsInTheTrayAndExitEndsTheProgram()
        Using driver As New FormDriver
            Dim program As StandIn = driver.StartProgram("/h")
            program.WaitForLine(Function(line) line.StartsWith("state=Minimized taskbar=False tray=True "))
            ' ChildProgram clicks the tray menu's Exit on any input line, and the program must
            ' then end within five seconds.
            program.Process.StandardInput.WriteLine("exit")
            Assert.True(program.Process.WaitForExit(5000))
        End Using
    End Sub
End Class
