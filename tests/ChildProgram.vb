''' <summary>
''' The tests' own program: the tests start it as "mono SerialController.Tests.exe /h" so that
''' frmMain sees /h as the program's first argument. Five times a second it prints what the form
''' shows; a line "exit" on its input clicks the tray menu's Exit.
''' </summary>
Module ChildProgram
    Sub Main()
        Dim form As New frmMain
        Dim commands As New Concurrent.BlockingCollection(Of String)
        Dim report As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler report.Tick,
            Sub()
                Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                Console.WriteLine("state={0} taskbar={1} tray={2} run={3} tuner1={4} message={5} log={6}", form.WindowState, form.ShowInTaskbar,
                                  form.TrayIcon.Visible, form.butRun.Enabled, form.lblT0C.Text, If(box Is Nothing, "", FormDriver.MessageText(box)),
                                  form.TextBox1.Text.Replace(Environment.NewLine, "|"))
                If commands.TryTake(Nothing) Then form.MenuExit.PerformClick()
            End Sub
        Dim reader As New Threading.Thread(Sub() commands.Add(Console.ReadLine())) With {.IsBackground = True}
        reader.Start()
        Application.Run(form)
    End Sub
End Module
