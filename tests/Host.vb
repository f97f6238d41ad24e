Imports System.IO
Imports System.Reflection
Imports SolidWorks.Interop.sldworks

''' <summary>
''' Plays the host's and the user's part for the tests.
''' </summary>
Public Module Host

    Public ReadOnly OutputFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Public Const CkitKey As String = "Software\CKIT\BTKIT0010100SWCK2010"

    ''' <summary>The host application at that revision, with stubs/Part1.SLDPRT open as the active part.</summary>
    Public Function OpenPart(Optional ByVal revision As String = "32.1.0") As SldWorks
        Dim app As New SldWorks(revision)
        app.OpenDoc6(Path.Combine(OutputFolder, "Part1.SLDPRT"), 1, 0, "", 0, 0)
        Return app
    End Function

    ''' <summary>Runs action, answering each message box that it shows with answer as a user would, and
    ''' returns the boxes' texts.</summary>
    Public Function Answering(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim texts As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 20}
            AddHandler timer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If box.GetType().Name = "MessageBoxForm" AndAlso answered.Add(box) Then
                            texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                            box.DialogResult = answer
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

End Module
