Imports System.IO
Imports System.Reflection
Imports SolidWorks.Interop.sldworks

''' <summary>
''' The dimension batch editor, opened as ChangeDim opens it behind the licence check, on the host's part.
''' </summary>
Public Class Form4Tests
    Implements IDisposable

    ''' <summary>
    ''' Setup.ini in the output folder; the constructor writes it, one test deletes and then empties
    ''' it, and other tests read it back to see what the editor saved.
    ''' </summary>
    Private ReadOnly setupFile As String = Path.Combine(OutputFolder, "Setup.ini")
    ''' <summary>
    ''' Every process with the host's name that a test starts, so that Dispose can kill those still
    ''' running.
    ''' </summary>
    Private ReadOnly hosts As New List(Of Diagnostics.Process)
    ''' <summary>
    ''' Field initializers run before the constructor body, so the part is already open when
    ''' Ckit.swApplication is set to it.
    ''' </summary>
    Private app As SldWorks = OpenPart()

    Public Sub New()
        ' Gives widths for the first and third columns and a left and top position;
        ' ListsTheDimensionsOfListedFeatures expects 120 and 90 back, 110 for the second column,
        ' and the form at (60, 70).
        File.WriteAllText(setupFile, "[ChgDimDefault]" & vbLf & "Width1=120" & vbLf & "Width3=90" & vbLf & "Left=60" & vbLf & "Top=70" & vbLf)
        ' The editor works on whatever part this names, so a test that replaces app must set it
        ' again, as the refusal test does.
        Ckit.swApplication = app
        ' One running process with the host's name is the normal state; starting another gives the
        ' editor two.
        StartHostProcess()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only processes still running are killed, since the refusal test kills and waits for its
        ' own.
        For Each host As Diagnostics.Process In hosts.Where(Function(p) Not p.HasExited)
            host.Kill()
        Next
        SwAddin.Instance4.Dispose()
    End Sub

    ''' <summary>Starts a process named SLDWORKS, as the host's is.</summary>
    Private Sub StartHostProcess()
        ' No extension is added, so the started process's name is SLDWORKS, matching the host's.
        Dim program As String = Path.Combine(Path.GetTempPath(), "SLDWORKS")
        ' The sleep program is copied once and reused; with the argument 60 each process lives up
        ' to a minute unless killed.
        If Not File.Exists(program) Then File.Copy("/bin/sleep", program)
        hosts.Add(Diagnostics.Process.Start(program, "60"))
    End Sub

    Private Function ShowEditor() As Form4
        ' Every test reaches the editor through SwAddin.Instance4; showing it runs its checks and
        ' fills the grid.
        Dim editor As Form4 = SwAddin.Instance4
        editor.Show()
        Return editor
    End Function

    ''' <summary>Opens the editor, which must give one message and close.</summary>
    Private Function Refusal() As String
        Dim editor As Form4 = Nothing
        ' editor is assigned inside the lambda because Answering runs the action itself and
        ' answers the box, which lets Show return.
        Dim texts As List(Of String) = Answering(Sub() editor = ShowEditor())
        ' A refused editor must have closed itself, and exactly one message must have appeared.
        Assert.False(editor.Visible)
        Return Assert.Single(texts)
    End Function

    ''' <summary>Raises a control's event through its protected On method, as the control does.</summary>
    Private Shared Sub Raise(ByVal control As Control, ByVal method As String, ByVal e As EventArgs)
        ' Looks up the non-public instance method by name on the control's runtime type and passes
        ' e as its one argument, so handlers attached to the event run.
        control.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {e})
    End Sub

    ''' <summary>Clicks a cell of that row, as the user does.</summary>
    Private Shared Sub ClickRow(ByVal editor As Form4, ByVal row As Integer)
        ' Column 0 is passed; the tests only check which row's dimension becomes selected.
        Raise(editor.DataGridView1, "OnCellClick", New DataGridViewCellEventArgs(0, row))
    End Sub

    ''' <summary>The full names of the dimensions selected in the part.</summary>
    Private Function Selected() As String()
        Dim selection As SelectionMgr = app.ActiveDoc.SelectionManager
        ' Selection indices start at 1 and the mark -1 takes any mark, so the range covers every
        ' selected object; each must be a DisplayDimension for the cast to work.
        Return (From i In Enumerable.Range(1, selection.GetSelectedObjectCount2(-1))
                Select CType(selection.GetSelectedObject6(i, -1), DisplayDimension).GetDimension().FullName).ToArray()
    End Function

    ''' <summary>The value of the part's dimension of that full name.</summary>
    Private Function ValueOf(ByVal fullName As String) As Double
        ' Append is False, so this replaces the selection and item 1 is the named dimension.
        app.ActiveDoc.Extension.SelectByID2(fullName, "DIMENSION", 0, 0, 0, False, 0, Nothing, 0)
        Return CType(app.ActiveDoc.SelectionManager.GetSelectedObject6(1, -1), DisplayDimension).GetDimension().Value
    End Function

    Private Shared Function Rows(ByVal editor As Form4) As String()
        ' Joins each row's cells with "|", e.g.
        ' "D1@Sketch1@Part1|Sketch1|50|ProfileFeature|-|D1|0"; a cell holding Nothing becomes an
        ' empty field.
        Return (From r As DataGridViewRow In editor.DataGridView1.Rows
                Select String.Join("|", From c As DataGridViewCell In r.Cells Select CStr(c.Value))).ToArray()
    End Function

    <Fact>
    Public Sub ListsTheDimensionsOfListedFeatures()
        Dim editor As Form4 = ShowEditor()
        ' The fifth field is Sketch3 only for the two hole rows, whose full names name Sketch3
        ' while their feature field names the hole, and "-" elsewhere; the last field counts rows
        ' from 0.
        Assert.Equal({"D1@Sketch1@Part1|Sketch1|50|ProfileFeature|-|D1|0",
                      "D2@Sketch1@Part1|Sketch1|30|ProfileFeature|-|D2|1",
                      "D1@Boss-Extrude1@Part1|Boss-Extrude1|10|Extrusion|-|D1|2",
                      "D1@Sketch3@Part1|M5 Clearance Hole1|12.5|HoleWzd|Sketch3|D1|3",
                      "D2@Sketch3@Part1|M5 Clearance Hole1|8|HoleWzd|Sketch3|D2|4",
                      "D1@Fillet1@Part1|Fillet1|2|Fillet|-|D1|5"}, Rows(editor))
        Assert.Equal({120, 110, 90}, {editor.DataGridView1.Columns(0).Width, editor.DataGridView1.Columns(1).Width, editor.DataGridView1.Columns(2).Width})
        ' Left and top come from Setup.ini; the width of 380 and height of 400 are not in the
        ' file.
        Assert.Equal(New Rectangle(60, 70, 380, 400), editor.Bounds)
    End Sub

    <Fact>
    Public Sub RefusesWithoutOneHostOrSettingsOrDimensions()
        ' The same message is expected both when two host processes run and when none does.
        Dim hostMessage As String = "このﾏｼﾝで複数 SolidWorksｾｸｼｮﾝが起動されています。" & vbCrLf & "SolidWorksｾｸｼｮﾝを確認してください。"
        ' With the constructor's process this makes two.
        StartHostProcess()
        Assert.Equal(hostMessage, Refusal())
        ' Each is killed and waited for, so no host process is left when the editor checks again.
        For Each host As Diagnostics.Process In hosts
            host.Kill()
            host.WaitForExit()
        Next
        Assert.Equal(hostMessage, Refusal())

        ' Back to one host, so the check reached next is the one for the settings file.
        StartHostProcess()
        File.Delete(setupFile)
        ' The missing file is reported before any check on dimensions.
        Assert.Equal("iniファイルが見つかりません。ツールを再インストールして下さい", Refusal())

        ' An empty file still exists, so the editor gets past that check to the one for
        ' dimensions.
        File.WriteAllText(setupFile, "")
        Dim bare As String = Path.Combine(Path.GetTempPath(), "Bare.SLDPRT")
        ' This part lists one extrusion feature and no dimensions.
        File.WriteAllText(bare, "feature Extrusion Boss-Extrude1")
        app = New SldWorks("32.1.0")
        app.OpenDoc6(bare, 1, 0, "", 0, 0)
        ' Set again so the editor sees the bare part rather than the constructor's.
        Ckit.swApplication = app
        Assert.Equal("このモデルは寸法がありません。", Refusal())
    End Sub

    <Fact>
    Public Sub ClickingARowSelectsItsDimension()
        Dim editor As Form4 = ShowEditor()
        ClickRow(editor, 3)
        Assert.Equal({"D1@Sketch3@Part1"}, Selected())
        ClickRow(editor, 2)
        ' Only one name after the second click shows that each click replaces the selection
        ' instead of adding to it.
        Assert.Equal({"D1@Boss-Extrude1@Part1"}, Selected())
    End Sub

    ''' <summary>Types text into the value cell of that row and ends the edit.</summary>
    Private Shared Sub Enter(ByVal editor As Form4, ByVal row As Integer, ByVal text As String)
        Dim grid As DataGridView = editor.DataGridView1
        ' Column 2 holds the value.
        grid.CurrentCell = grid.Rows(row).Cells(2)
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        ' Ending the edit commits or rejects the text: "1a" is rejected and the cell keeps 10,
        ' while "-7.25" is kept.
        grid.EndEdit()
    End Sub

    <Fact>
    Public Sub ValueCellTakesOnlyNumbers()
        Dim editor As Form4 = ShowEditor()
        Enter(editor, 2, "1a")
        Enter(editor, 3, "-7.25")
        Assert.Equal({"10", "-7.25"}, {editor.DataGridView1.Rows(2).Cells(2).Value, editor.DataGridView1.Rows(3).Cells(2).Value})
    End Sub

    <Fact>
    Public Sub ValueKeysAllowOneDecimalPointAfterADigit()
        Dim editor As Form4 = ShowEditor()
        Dim grid As DataGridView = editor.DataGridView1
        grid.CurrentCell = grid.Rows(2).Cells(2)
        grid.BeginEdit(True)
        Dim box As TextBox = grid.EditingControl
        ' Sets the box's text, raises a "." key press on it and reports whether the handler marked
        ' it Handled.
        Dim blocked = Function(text As String)
                          box.Text = text
                          Dim press As New KeyPressEventArgs("."c)
                          Raise(box, "OnKeyPress", press)
                          Return press.Handled
                      End Function
        ' The point is blocked on empty text, allowed after "1", and blocked once "1.5" already
        ' has one.
        Assert.Equal({True, False, True}, {blocked(""), blocked("1"), blocked("1.5")})
    End Sub

    ''' <summary>Presses 適用 and answers its question and messages with answer.</summary>
    Private Shared Function Apply(ByVal editor As Form4, ByVal answer As DialogResult) As List(Of String)
        ' Button3 is clicked inside Answering so the confirmation and every later message get the
        ' same answer.
        Return Answering(AddressOf editor.Button3.PerformClick, answer)
    End Function

    <Fact>
    Public Sub ApplySetsTheChangedValuesAndRebuildsOnce()
        Dim editor As Form4 = ShowEditor()
        editor.DataGridView1.Rows(2).Cells(2).Value = "20"
        editor.DataGridView1.Rows(3).Cells(2).Value = "6"
        ' Moving the form lets the test check that applying saves Left.
        editor.Left = 80

        ' Only the confirmation appears, so a fully successful apply shows no further message.
        Assert.Equal({"編集内容をモデルに反映しますか？"}, Apply(editor, DialogResult.Yes))
        Assert.Equal({50, 30, 20, 6, 8, 2}, {ValueOf("D1@Sketch1@Part1"), ValueOf("D2@Sketch1@Part1"), ValueOf("D1@Boss-Extrude1@Part1"),
                                              ValueOf("D1@Sketch3@Part1"), ValueOf("D2@Sketch3@Part1"), ValueOf("D1@Fillet1@Part1")})
        ' 0 means the model was rebuilt after the values were set.
        Assert.Equal(0, app.ActiveDoc.Extension.NeedsRebuild2)
        Assert.False(editor.Visible)
        Assert.Contains("Left=80", File.ReadAllLines(setupFile))
    End Sub

    <Fact>
    Public Sub ApplyReportsFailedValuesTogether()
        Dim editor As Form4 = ShowEditor()
        editor.DataGridView1.Rows(1).Cells(2).Value = "35"
        editor.DataGridView1.Rows(5).Cells(2).Value = "-1"
        editor.DataGridView1.Rows(2).Cells(2).Value = "20"

        Dim texts As List(Of String) = Apply(editor, DialogResult.Yes)
        ' texts(1) follows the confirmation at texts(0); both failures share one message in row
        ' order, each with its name, feature, value and error.
        Assert.Equal("寸法名：D2@Sketch1@Part1" & vbCrLf & "フィーチャー名：Sketch1 = 35" & vbCrLf & " エラー：ジオメトリで駆動された寸法上には設定できません。" & vbCrLf &
                     "寸法名：D1@Fillet1@Part1" & vbCrLf & "フィーチャー名：Fillet1 = -1" & vbCrLf & " エラー：パラメータ変更には有効な値ではありません。", texts(1))
        ' The failed dimensions keep 30 and 2 while row 2 still takes 20.
        Assert.Equal({30, 2, 20}, {ValueOf("D2@Sketch1@Part1"), ValueOf("D1@Fillet1@Part1"), ValueOf("D1@Boss-Extrude1@Part1")})
        Assert.Equal(0, app.ActiveDoc.Extension.NeedsRebuild2)
        Assert.False(editor.Visible)
    End Sub

    <Fact>
    Public Sub ApplyChangesNothingOnAnEmptyValueOrNo()
        Dim editor As Form4 = ShowEditor()
        editor.DataGridView1.Rows(2).Cells(2).Value = "20"
        ' Answering No leaves the model unchanged and the editor open.
        Assert.Equal({"編集内容をモデルに反映しますか？"}, Apply(editor, DialogResult.No))

        editor.DataGridView1.Rows(4).Cells(2).Value = ""
        Dim texts As List(Of String) = Apply(editor, DialogResult.Yes)
        ' The message names 4, the index of the empty row; nothing is applied, row 2's 20
        ' included, and the editor stays open.
        Assert.Equal("4" & vbCrLf & "の寸法を入力していないので変更ができません。", texts(1))
        Assert.Equal(10, ValueOf("D1@Boss-Extrude1@Part1"))
        Assert.True(editor.Visible)
    End Sub

    <Fact>
    Public Sub CloseClearsTheSelection()
        Dim editor As Form4 = ShowEditor()
        ' A dimension is selected first so that its clearing can be seen.
        ClickRow(editor, 0)
        editor.Button2.PerformClick()
        Assert.Empty(Selected())
        Assert.False(editor.Visible)
    End Sub

    <Fact>
    Public Sub ColumnWidthsTheUserSetAreSaved()
        Dim editor As Form4 = ShowEditor()
        ' A width set in code saves Width2 at once, without the editor being closed.
        editor.DataGridView1.Columns(1).Width = 150
        Assert.Contains("Width2=150", File.ReadAllLines(setupFile))
    End Sub

End Class
