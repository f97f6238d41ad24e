''' <summary>
''' Running processes of this machine.
''' </summary>
Public Module Process

    ''' <summary>
    ''' Returns how many processes of that name are running, such as SLDWORKS for the host.
    ''' </summary>
    Public Function ProcessCount(ByVal name As String) As Integer
        Return System.Diagnostics.Process.GetProcessesByName(name).Length
    End Function

End Module
