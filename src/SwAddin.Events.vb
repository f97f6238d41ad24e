Imports SolidWorks.Interop.sldworks

Partial Public Class SwAddin

    ''' <summary>
    ''' The host application as the source of the SldWorks_* handlers: setting it attaches them to its
    ''' events of the same names, clearing it detaches them.
    ''' </summary>
    Private WithEvents swEvents As SldWorks

    Sub AttachSWEvents()
        swEvents = SwEventPtr
    End Sub

    Sub DetachSWEvents()
        swEvents = Nothing
    End Sub

End Class
