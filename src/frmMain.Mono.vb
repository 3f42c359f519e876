' Under Mono, a change of ShowInTaskbar makes the window's handle anew; these keep the form
' behaving there as it does on Windows.
Partial Class frmMain
    Private loaded As Boolean
    Private WithEvents minimizeAgain As New Timer With {.Interval = 100}

    ''' <summary>Mono raises Load again for each new handle; Windows raises it once.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If loaded Then Return
        loaded = True
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Mono shows a new handle in the normal state; a form that minimize() took out of the
    ''' taskbar is minimized again, as it stays on Windows, once the window manager has it.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        minimizeAgain.Enabled = Not ShowInTaskbar
    End Sub

    Private Sub minimizeAgain_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles minimizeAgain.Tick
        If ShowInTaskbar Or WindowState = FormWindowState.Minimized Then
            minimizeAgain.Enabled = False
        Else
            WindowState = FormWindowState.Minimized
        End If
    End Sub
End Class
