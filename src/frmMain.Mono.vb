' Under Mono, a change of ShowInTaskbar makes the window's handle anew; these keep the form
' behaving there as it does on Windows.
Partial Class frmMain
    Private loaded As Boolean

    ''' <summary>Mono raises Load again for each new handle; Windows raises it once.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If loaded Then Return
        loaded = True
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Mono shows a new handle in the normal state; a form that minimize() took out of the
    ''' taskbar is minimized again, as it stays on Windows.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        If Not ShowInTaskbar Then BeginInvoke(New MethodInvoker(Sub() WindowState = FormWindowState.Minimized))
    End Sub
End Class
