Module SerialPorts
    ''' <summary>The numbers of the COM ports that are there and free to open now.</summary>
    Public Function GetAvailablePorts() As Short()
        Dim ports As New List(Of Short)
        For port As Short = 1 To 255
            If Rs232.IsPortAvailable(port) Then ports.Add(port)
        Next
        Return ports.ToArray()
    End Function
End Module
