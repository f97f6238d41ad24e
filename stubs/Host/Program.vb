' Stand-in for the host program, SLDWORKS.exe, which is not to be had here. It does the host's part in
' loading an add-in and no more: it opens a document as the active one, loads the add-in class from its
' dll, connects it, says whether it loaded, and disconnects it before ending.
'   SLDWORKS.exe <add-in dll> <document file> [RevisionNumber, 32.1.0 when not given]
' The document's kind comes from its extension: .SLDASM assembly, .SLDDRW drawing, otherwise part.
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished

Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: SLDWORKS.exe <add-in dll> <document file> [RevisionNumber]")
            Return 1
        End If
        Dim app As New SldWorks(If(args.Length > 2, args(2), "32.1.0"))
        Dim kind As Integer = Array.IndexOf({".SLDASM", ".SLDDRW"}, Path.GetExtension(args(1)).ToUpperInvariant()) + 2
        Dim errors, warnings As Integer
        If app.OpenDoc6(Path.GetFullPath(args(1)), kind, 0, "", errors, warnings) Is Nothing Then
            Console.WriteLine("cannot open " & args(1) & " (error " & errors & ")")
            Return 1
        End If

        Dim addinType As Type = Assembly.LoadFrom(args(0)).GetTypes().First(Function(t) GetType(SwAddin).IsAssignableFrom(t))
        Dim addin As SwAddin = CType(Activator.CreateInstance(addinType), SwAddin)
        If addin.ConnectToSW(app, 1) Then
            Console.WriteLine(addinType.FullName & " loaded")
            addin.DisconnectFromSW()
        Else
            Console.WriteLine(addinType.FullName & " did not load")
        End If
        Return 0
    End Function

End Module
