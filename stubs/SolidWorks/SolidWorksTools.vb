' Stand-in for SolidWorksTools, the helper library of SolidWorks add-ins: the attribute that describes an
' add-in for its registration, and the bitmap helper that AddCommandMgr names.
Namespace SolidWorksTools

    <AttributeUsage(AttributeTargets.Class)>
    Public Class SwAddinAttribute
        Inherits Attribute
        Public Property Description As String
        Public Property Title As String
        Public Property LoadAtStartup As Boolean
    End Class

End Namespace

Namespace SolidWorksTools.File

    Public Class BitmapHandler
        Public Sub Dispose()
        End Sub
    End Class

End Namespace
