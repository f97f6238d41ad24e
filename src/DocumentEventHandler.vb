Imports SolidWorks.Interop.sldworks

''' <summary>
''' Follows one open document for the add-in. When the host closes the document, the handler detaches
''' itself and the document leaves the add-in's OpenDocumentsTable.
''' </summary>
Public MustInherit Class DocumentEventHandler
    Protected userAddin As SwAddin
    Protected document As ModelDoc2

    ''' <param name="app">the host application; the handlers need only the document</param>
    Public Sub Init(ByVal app As SldWorks, ByVal addin As SwAddin, ByVal model As ModelDoc2)
        userAddin = addin
        document = model
    End Sub

    ''' <summary>Attaches to the document's own events.</summary>
    Public MustOverride Function AttachEventHandlers() As Boolean

    ''' <summary>Detaches from the document's events.</summary>
    Protected MustOverride Sub DetachDocumentEvents()

    ''' <summary>Detaches from the document and removes it from the add-in's table.</summary>
    Public Function DetachEventHandlers() As Boolean
        DetachDocumentEvents()
        userAddin.DetachModelEventHandler(document)
        Return True
    End Function

    ''' <summary>The add-in handles no model view events, so there is no view to connect.</summary>
    Public Sub ConnectModelViews()
    End Sub

End Class

Public Class PartEventHandler
    Inherits DocumentEventHandler
    Private WithEvents iPart As PartDoc

    Public Overrides Function AttachEventHandlers() As Boolean
        iPart = CType(document, PartDoc)
        Return True
    End Function

    Protected Overrides Sub DetachDocumentEvents()
        iPart = Nothing
    End Sub

    Function PartDoc_DestroyNotify2(ByVal destroyType As Integer) As Integer Handles iPart.DestroyNotify2
        DetachEventHandlers()
        Return 0
    End Function
End Class

Public Class AssemblyEventHandler
    Inherits DocumentEventHandler
    Private WithEvents iAssembly As AssemblyDoc

    Public Overrides Function AttachEventHandlers() As Boolean
        iAssembly = CType(document, AssemblyDoc)
        Return True
    End Function

    Protected Overrides Sub DetachDocumentEvents()
        iAssembly = Nothing
    End Sub

    Function AssemblyDoc_DestroyNotify2(ByVal destroyType As Integer) As Integer Handles iAssembly.DestroyNotify2
        DetachEventHandlers()
        Return 0
    End Function
End Class

Public Class DrawingEventHandler
    Inherits DocumentEventHandler
    Private WithEvents iDrawing As DrawingDoc

    Public Overrides Function AttachEventHandlers() As Boolean
        iDrawing = CType(document, DrawingDoc)
        Return True
    End Function

    Protected Overrides Sub DetachDocumentEvents()
        iDrawing = Nothing
    End Sub

    Function DrawingDoc_DestroyNotify2(ByVal destroyType As Integer) As Integer Handles iDrawing.DestroyNotify2
        DetachEventHandlers()
        Return 0
    End Function
End Class
