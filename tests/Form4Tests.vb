Imports System.IO
Imports System.Reflection
Imports SolidWorks.Interop.sldworks

''' <summary>
''' The dimension batch editor, opened as ChangeDim opens it behind the licence check, on the host's part.
''' </summary>
Public Class Form4Tests
    Implements IDisposable

    Private ReadOnly setupFile As String = Path.Combine(OutputFolder, "Setup.ini")
    Private ReadOnly app As SldWorks = OpenPart()
    Private ReadOnly host As Diagnostics.Process = StartHostProcess()

    Public Sub New()
        File.WriteAllText(setupFile, "[ChgDimDefault]" & vbLf & "Width1=120" & vbLf & "Width3=90" & vbLf & "Left=60" & vbLf & "Top=70" & vbLf)
        Ckit.swApplication = app
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        host.Kill()
        If Not SwAddin.Instance4.IsDisposed Then SwAddin.Instance4.Dispose()
    End Sub

    ''' <summary>A process named SLDWORKS, as the host's is.</summary>
    Private Shared Function StartHostProcess() As Diagnostics.Process
        Dim program As String = Path.Combine(Path.GetTempPath(), "SLDWORKS")
        If Not File.Exists(program) Then File.Copy("/bin/sleep", program)
        Return Diagnostics.Process.Start(program, "60")
    End Function

    Private Function ShowEditor() As Form4
        Dim editor As Form4 = SwAddin.Instance4
        editor.Show()
        Return editor
    End Function

    Private Shared Function Rows(ByVal editor As Form4) As String()
        Return (From r As DataGridViewRow In editor.DataGridView1.Rows
                Select String.Join("|", From c As DataGridViewCell In r.Cells Select CStr(c.Value))).ToArray()
    End Function

    <Fact>
    Public Sub ListsTheDimensionsOfListedFeatures()
        Dim editor As Form4 = ShowEditor()
        Assert.Equal({"D1@Sketch1@Part1|Sketch1|50|ProfileFeature|-|D1|0",
                      "D2@Sketch1@Part1|Sketch1|30|ProfileFeature|-|D2|1",
                      "D1@Boss-Extrude1@Part1|Boss-Extrude1|10|Extrusion|-|D1|2",
                      "D1@Sketch3@Part1|M5 Clearance Hole1|12.5|HoleWzd|Sketch3|D1|3",
                      "D2@Sketch3@Part1|M5 Clearance Hole1|8|HoleWzd|Sketch3|D2|4",
                      "D1@Fillet1@Part1|Fillet1|2|Fillet|-|D1|5"}, Rows(editor))
        Assert.Equal({120, 110, 90}, {editor.DataGridView1.Columns(0).Width, editor.DataGridView1.Columns(1).Width, editor.DataGridView1.Columns(2).Width})
        Assert.Equal(New Rectangle(60, 70, 380, 400), editor.Bounds)
    End Sub

End Class
