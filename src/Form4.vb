' Lists the dimensions of the active SolidWorks model in a grid and writes edited values back to
' the model. On load it reads the window and column sizes from Setup.ini beside the executable. It
' then walks the feature list from FirstFeature and adds one row per dimension owned by each
' feature that CheckFeatType accepts, recording the original value in hItems at the index held in
' the row's hidden Sort column. Grid events check numeric input, highlight the clicked dimension
' in the model and save column widths. Button3 saves the layout, calls SetValue3 for changed rows
' in the active configuration, reports failures and rebuilds once; Button2 closes without changes.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Reflection
Imports System.ComponentModel

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Partial Public Class Form4

    '固定値変数の宣言
    Friend iniFile As String = Nothing
    ''' <summary>
    ''' Folder of the running assembly; Setup.ini is looked up here.
    ''' </summary>
    Friend AppPath As String = Nothing
    ''' <summary>
    ''' SolidWorks objects shared by Load, Button3_Click and the grid handlers; swFeat, swDispDim
    ''' and swDim are reused as loop cursors by each of them, so any call in between overwrites
    ''' them.
    ''' </summary>
    Friend swApp As SldWorks
    Friend swModel As ModelDoc2 = Nothing
    Friend oModelDocExt As ModelDocExtension = Nothing
    Friend myPart As PartDoc
    Friend swSelMgr As SelectionMgr
    Friend swFeat As Feature
    Friend swDispDim As DisplayDimension
    Friend swDim As Dimension
    ''' <summary>
    ''' Initial widths of the three visible grid columns, read from the ChgDimDefault section of
    ''' Setup.ini.
    ''' </summary>
    Friend ColumnHead1 As Integer
    Friend ColumnHead2 As Integer
    Friend ColumnHead3 As Integer
    ''' <summary>
    ''' Form position and size from Setup.ini, applied once in Load.
    ''' </summary>
    Friend Loc_X As Integer
    Friend Loc_Y As Integer
    Friend Loc_Width As Integer
    Friend Loc_Height As Integer
    'ArrayList
    Friend NItems As New ArrayList()
    ''' <summary>
    ''' hItems holds each listed dimension's original rounded value, and NItems and NameSel hold its
    ''' name. All three are appended together with each grid row, so index n in each list matches
    ''' the row whose Sort column is n, even after the grid is re-sorted.
    ''' </summary>
    Friend hItems As New ArrayList()
    Friend NameSel As New ArrayList()
    '関数から返す変数
    Friend FeatTypes As String = Nothing
    ''' <summary>
    ''' Character positions used to cut the owning feature name out of a dimension FullName; see the
    ''' worked example in Load.
    ''' </summary>
    Friend FirstPos As Integer
    Friend SecPos As Integer
    Friend NewSecPos As Integer
    Friend FeatName As String = Nothing
    ''' <summary>
    ''' Return code of the last SetValue3 call, and the message CheckError chose for it.
    ''' </summary>
    Friend IntChgDimErr As Integer = Nothing
    Friend ReturnMsg As String = Nothing
    'セル値取得変数、フィーチャー操作用変数
    Friend DimNames As String = Nothing
    Friend FeatureNames As String = Nothing
    Friend DimValues As String = Nothing
    Friend FeatureTypes As String = Nothing
    Friend HoleWzdSketchName As String = Nothing
    Friend ForSelectDim As String = Nothing
    ''' <summary>
    ''' Cell value before the current edit, saved in CellValidating so CellValidated can put it back
    ''' when input is rejected.
    ''' </summary>
    Friend mojicheck As String = Nothing

    ' *** ダイナミックリンク宣言　この行から ***
    Public Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" _
       (ByVal lpAppName As String, ByVal lpKeyName As String, _
        ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, _
        ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Called with Integer arguments; under Option Strict Off they are converted to strings before
    ''' being written.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" _
        Alias "WritePrivateProfileString" _
        (ByVal lpAppName As String, _
         ByVal lpKeyName As String, _
         ByVal lpString As String, _
         ByVal lpFileName As String) As Integer

    Public Declare Auto Function GetPrivateProfileInt Lib "KERNEL32.DLL" _
    (ByVal lpAppName As String, ByVal lpKeyName As String, _
     ByVal nDefault As Integer, ByVal lpFileName As String) As Integer

    Public Declare Auto Function GetPrivateProfileSection Lib "KERNEL32.DLL" _
    (ByVal appName As String, ByVal returnedString As String, _
     ByVal bufferSize As Integer, ByVal fileName As String) As Integer
    ' *** この行まで ***


    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' 二重取得回避のためブロック
        Dim ProcCount As Integer = Process.ProcessCount("SLDWORKS")
        If ProcCount > 1 Or ProcCount <= 0 Then
            MessageBox.Show("このﾏｼﾝで複数 SolidWorksｾｸｼｮﾝが起動されています。" & ControlChars.NewLine & "SolidWorksｾｸｼｮﾝを確認してください。", _
                            "SolidWorksｾｸｼｮﾝ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Call Me.Close()
            Exit Sub
        End If

        ' iniファイルを検索する
        AppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' Setup.ini must sit in the same folder as the executable; without it the form closes at
        ' once.
        iniFile = AppPath & "\Setup.ini"
        If System.IO.File.Exists(iniFile) = False Then
            MessageBox.Show("iniファイルが見つかりません。ツールを再インストールして下さい", "モデル寸法一括編集", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Call Me.Close()
            Exit Sub
        End If

        '設定値の取得
        ColumnHead1 = GetPrivateProfileInt("ChgDimDefault", "Width1", 110, iniFile)
        ColumnHead2 = GetPrivateProfileInt("ChgDimDefault", "Width2", 110, iniFile)
        ColumnHead3 = GetPrivateProfileInt("ChgDimDefault", "Width3", 115, iniFile)
        Loc_X = GetPrivateProfileInt("ChgDimDefault", "Left", 50, iniFile)
        Loc_Y = GetPrivateProfileInt("ChgDimDefault", "Top", 50, iniFile)
        Loc_Width = GetPrivateProfileInt("ChgDimDefault", "frmWidth", 380, iniFile)
        Loc_Height = GetPrivateProfileInt("ChgDimDefault", "frmHeight", 400, iniFile)

        'フォームサイズの取得と最前面規定
        With Me
            ' Keeps the dialog above the SolidWorks window while the user edits values and clicks
            ' rows.
            .TopMost = True
            .MaximizeBox = False
            .MinimizeBox = False
            .Top = Loc_Y
            .Left = Loc_X
            .Width = Loc_Width
            .Height = Loc_Height
        End With

        ' DataGridViewにヘッダーセットする
        With DataGridView1
            ' Column order is fixed and every handler reads cells by index: 0 selection name, 1
            ' feature name, 2 value, 3 feature type, 4 hole sketch name or "-", 5 dimension name,
            ' 6 index into hItems. Only column 2 is editable and columns 3 to 6 are hidden.
            .Columns.Add("DimName", "寸法名")
            .Columns.Add("FeatureName", "フィーチャー名")
            .Columns.Add("DimValue", "値")
            .Columns.Add("FeatureType", "フィーチャータイプ")
            .Columns.Add("ForHoleWzdFeat", "穴用のスケッチ名")
            .Columns.Add("ForSelectDim", "選択用変更前の寸法名")
            .Columns.Add("Sort", "取得済みの順序")

            .Columns(0).ReadOnly = True
            .Columns(1).ReadOnly = True
            .Columns(3).Visible = False
            .Columns(4).Visible = False
            .Columns(5).Visible = False
            .Columns(6).Visible = False

            .RowHeadersVisible = False '行のヘッダーを消去
            .ColumnHeadersHeight = 25   '列のヘッダーの高さを設定
            .Columns(0).Width = ColumnHead1 ' 初期設定時のセルの幅（ドラッグまで）
            .Columns(1).Width = ColumnHead2 ' 初期設定時のセルの幅（ドラッグまで）
            .Columns(2).Width = ColumnHead3 ' 初期設定時のセルの幅（ドラッグまで）
        End With

        ' ColumnHeaderのダブルクリックソート許可
        Dim column As DataGridViewColumn
        ' Every column is given automatic sorting, which is why the hidden Sort column is needed
        ' to find each row's original value after a re-sort.
        For Each column In DataGridView1.Columns
            column.SortMode = DataGridViewColumnSortMode.Automatic
        Next column

        'モデルの寸法情報を取得し、一覧に表示する
        swApp = Ckit.swApplication
        ' swSelMgr is taken here once and reused later by DataGridView1_CellClick.
        swModel = swApp.ActiveDoc
        myPart = swModel
        swSelMgr = swModel.SelectionManager

        Try
            Dim FeatTypeName As String
            Dim DimFullName As String = Nothing
            Dim DimName As String = Nothing
            Dim DimValue As Double
            Dim DimSelname As String = Nothing
            ' Running row index, written into column 6 and kept in step with the lists, since it
            ' only grows where a value is added to hItems.
            Dim num As Long = 0

            swFeat = swModel.FirstFeature()

            ' Only top-level features from FirstFeature and GetNextFeature are visited. Types that
            ' CheckFeatType rejects are skipped without being selected.
            Do Until swFeat Is Nothing
                FeatTypeName = swFeat.GetTypeName2
                If CheckFeatType(FeatTypeName, FeatTypes) = True Then
                    '選択フィーチャを選択
                    swModel.ClearSelection()
                    ' Each accepted feature is selected by name with the type string CheckFeatType
                    ' put in FeatTypes, activated, read and then cleared at the loop end.
                    swModel.Extension.SelectByID2(swFeat.Name, FeatTypes, 0, 0, 0, False, 0, Nothing, 0)
                    swModel.ActivateSelectedFeature()
                    swDispDim = swFeat.GetFirstDisplayDimension

                    While Not swDispDim Is Nothing
                        '寸法値を取得
                        swDim = swDispDim.GetDimension

                        DimName = swDim.Name
                        ' Rounded to 5 decimals; this rounded value is what Button3 later compares
                        ' the edited cell against.
                        DimValue = Math.Round(swDim.Value, 5)
                        DimSelname = swDim.GetNameForSelection()
                        DimFullName = swDim.FullName 'Ref3@Name2

                        ' Cuts the second part out of FullName. For "D1@Sketch1@Part1", FirstPos =
                        ' 3 + 1 = 4, and Mid(…, 4, 12) = "Sketch1@Part" puts "@" at 8, so FeatName
                        ' = Mid(…, 4, 7) = "Sketch1". With no second "@", SecPos is 0 and Mid gets
                        ' a negative length; the resulting exception leaves the whole scan through
                        ' the outer Try.
                        FirstPos = InStr(DimFullName, "@") + 1
                        SecPos = InStr(Mid(DimFullName, FirstPos, Len(DimFullName) - FirstPos), "@")
                        FeatName = Mid(DimFullName, FirstPos, SecPos - 1)
                        ForSelectDim = swDim.Name

                        ' Keeps a dimension only when it belongs to the feature itself, or for any
                        ' hole-wizard feature. For those, FeatName is the hole's sketch name,
                        ' stored in column 4 so later selection can target the sketch.
                        If swFeat.Name = FeatName Or FeatTypeName = "HoleWzd" Then
                            If FeatTypeName = "HoleWzd" Then
                                DataGridView1.Rows.Add(New String() {DimSelname, swFeat.Name, DimValue, FeatTypeName, FeatName, ForSelectDim, num})
                                num += 1
                            Else
                                DataGridView1.Rows.Add(New String() {DimSelname, FeatName, DimValue, FeatTypeName, "-", ForSelectDim, num})
                                num += 1
                            End If

                            ' Added only for kept rows, so hItems(num) is this row's original
                            ' value.
                            hItems.Add(DimValue)
                            NItems.Add(DimName)
                            NameSel.Add(ForSelectDim)

                        End If
                        swDispDim = swFeat.GetNextDisplayDimension(swDispDim)
                    End While
                    swModel.ClearSelection()
                End If
                swFeat = swFeat.GetNextFeature
            Loop
        Catch ex As Exception
        End Try

        Try
            ' An empty hItems means no row was added, for example when no feature passed
            ' CheckFeatType, so the form closes.
            If hItems.Count = 0 Then
                MessageBox.Show("このモデルは寸法がありません。", _
                "モデルの寸法一括編集", MessageBoxButtons.OK, MessageBoxIcon.None)
                Call Me.Close()
                Exit Sub
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the grid to the model: saves the layout to Setup.ini, asks for confirmation, refuses
    ''' to run if any value cell is empty, then for each row whose value differs from its original
    ''' reselects the owner, finds the matching dimension and calls SetValue3. Errors are collected
    ''' into one message, and the model is rebuilt once before the form closes.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        'ini書き込み＆ダイアログ表示
        '変数セット
        Dim ChangeReportMsg As New ArrayList
        Dim TotalEmptyCnt As Long = 0
        Dim resp As Integer = Nothing
        Dim EmptyCellStr As String = Nothing
        Dim EmptyCellStrSort As String = Nothing
        Dim EmptyCollection As New ArrayList
        Dim EmptySolidMsg As String = Nothing
        Dim ReportMsgStr As String = Nothing

        'デフォルト設定値の書き込み
        WritePrivateProfileString("ChgDimDefault", "Width1", DataGridView1.Columns(0).Width, iniFile)
        WritePrivateProfileString("ChgDimDefault", "Width2", DataGridView1.Columns(1).Width, iniFile)
        WritePrivateProfileString("ChgDimDefault", "Width3", DataGridView1.Columns(2).Width, iniFile)
        WritePrivateProfileString("ChgDimDefault", "Left", Me.Left, iniFile)
        WritePrivateProfileString("ChgDimDefault", "Top", Me.Top, iniFile)
        WritePrivateProfileString("ChgDimDefault", "frmWidth", Me.Width, iniFile)
        WritePrivateProfileString("ChgDimDefault", "frmHeight", Me.Height, iniFile)

        ' The default button is No, so pressing Enter cancels.
        resp = MessageBox.Show("編集内容をモデルに反映しますか？", _
                                        "モデル寸法一括編集", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If resp = DialogResult.No Then
            Exit Sub
        End If

        '変更前値が無いものがあると警告
        Try
            Dim I As Integer = 0
            For I = 0 To DataGridView1.RowCount - 1
                ' Rows with an empty value cell are listed by their Sort index (column 6); any
                ' such row blocks the whole apply.
                EmptyCellStr = DataGridView1.Rows(I).Cells(2).Value
                If EmptyCellStr Is Nothing Or EmptyCellStr = "" Then
                    EmptyCollection.Add(DataGridView1.Rows(I).Cells(6).Value)
                    EmptySolidMsg = String.Join(vbCrLf, CType(EmptyCollection.ToArray(GetType(System.String)), String()))
                End If
            Next I

            If EmptySolidMsg IsNot Nothing Then
                MessageBox.Show(EmptySolidMsg & ControlChars.NewLine & "の寸法を入力していないので変更ができません。", _
                            "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        Dim DimeFeatureName As String = Nothing
        Dim DimeName As String = Nothing
        Dim FeatureType As String = Nothing
        Dim IsSelectFeat As Boolean = False

        ' 保存状態の寸法値変更
        ' configurationの決勝作成 単一構成を取得する方法 
        Dim swConfigMgr As ConfigurationManager = Nothing
        Dim swConfig As Configuration = Nothing
        Dim ConfigName As String = Nothing
        ' The active configuration's name is passed to SetValue3 with
        ' swSetValue_InThisConfiguration, so only that configuration receives the new values.
        swConfigMgr = swModel.ConfigurationManager
        swConfig = swConfigMgr.ActiveConfiguration
        ConfigName = swConfig.Name

        Dim ErrArray As New ArrayList
        Dim ErrMsgStr As String = Nothing
        Try
            Dim i As Integer = 0
            For i = 0 To DataGridView1.RowCount - 1
                ' Column 6 gives this row's index into hItems, which stays correct after the user
                ' re-sorts the grid.
                Dim ArrayCnt As Long = DataGridView1.Rows(i).Cells(6).Value
                Dim ChangeVal As String = DataGridView1.Rows(i).Cells(2).Value

                HoleWzdSketchName = DataGridView1.Rows(i).Cells(4).Value
                ForSelectDim = DataGridView1.Rows(i).Cells(5).Value

                ' Rows whose text still equals the original rounded value are skipped, so only
                ' edited dimensions are touched.
                If ChangeVal <> hItems(ArrayCnt) Then
                    DimeFeatureName = DataGridView1.Rows(i).Cells(1).Value
                    DimeName = DataGridView1.Rows(i).Cells(0).Value
                    FeatureType = DataGridView1.Rows(i).Cells(3).Value

                    ' Called here only to refresh the FeatTypes field with the selection type for
                    ' this row's feature type; the Boolean result is not used.
                    CheckFeatType(FeatureType, FeatTypes)
                    swModel.ClearSelection()

                    ' Hole-wizard rows are selected through the hole's sketch (column 4) as
                    ' "SKETCH", and all other rows through the feature name in column 1.
                    If FeatureType = "HoleWzd" Then
                        IsSelectFeat = swModel.Extension.SelectByID2(HoleWzdSketchName, FeatTypes, 0.0#, 0.0#, 0.0#, False, 0, Nothing, 0)
                    Else
                        IsSelectFeat = swModel.Extension.SelectByID2(DimeFeatureName, FeatTypes, 0.0#, 0.0#, 0.0#, False, 0, Nothing, 0)
                    End If
                    swSelMgr = swModel.SelectionManager

                    If IsSelectFeat Then
                        'DotNETで選択フィーチャを処理
                        swFeat = swSelMgr.GetSelectedObject6(1, -1)
                        swModel.ActivateSelectedFeature()

                        '該当フィーチャの寸法表示をすべて取得
                        swDispDim = swFeat.GetFirstDisplayDimension

                        '寸法の数だけループ
                        While Not swDispDim Is Nothing
                            '寸法ごとに寸法値を取得
                            swDim = swDispDim.GetDimension
                            ' Keeps FullName up to just before its second "@". For
                            ' "D1@Sketch1@Part1" this gives Mid(…, 1, 3 + 7) = "D1@Sketch1",
                            ' matching ForSelectDim & "@" & the owner name.
                            FirstPos = InStr(swDim.FullName, "@") + 1
                            SecPos = InStr(Mid(swDim.FullName, FirstPos, Len(swDim.FullName) - FirstPos), "@")
                            FeatName = Mid(swDim.FullName, 1, FirstPos - 1 + SecPos - 1)

                            If FeatName = ForSelectDim & "@" & HoleWzdSketchName Or FeatName = ForSelectDim & "@" & DimeFeatureName Then
                                ChangeReportMsg.Add(FeatName & " = " & hItems(TotalEmptyCnt) & "  ⇒  " & ChangeVal)
                                ReportMsgStr = String.Join(vbCrLf, CType(ChangeReportMsg.ToArray(GetType(System.String)), String()))
                                ' ChangeVal is text and is converted to a number under Option
                                ' Strict Off; the grid validation is meant to keep it numeric.
                                IntChgDimErr = swDim.SetValue3(ChangeVal, swSetValueInConfiguration_e.swSetValue_InThisConfiguration, ConfigName)

                                ' CheckError returns True only for code 0. On success or failure,
                                ' the loop ends after the first dimension that matches.
                                If CheckError(IntChgDimErr, ReturnMsg) = True Then
                                    Exit While
                                Else
                                    If FeatureType = "HoleWzd" Then

                                        ErrArray.Add( _
                                        "寸法名：" & DimeName & _
                                        vbCrLf & _
                                        "フィーチャー名：" & HoleWzdSketchName & " = " & ChangeVal & _
                                        vbCrLf & _
                                        "エラー：" & ReturnMsg)
                                    Else

                                        ErrArray.Add( _
                                        "寸法名：" & DimeName & _
                                        vbCrLf & _
                                        "フィーチャー名：" & DimeFeatureName & " = " & ChangeVal & _
                                        vbCrLf & _
                                        " エラー：" & ReturnMsg)

                                    End If

                                    ' The error text is rebuilt after each failure so it always
                                    ' lists every failed row so far.
                                    ErrMsgStr = String.Join(vbCrLf, CType(ErrArray.ToArray(GetType(System.String)), String()))

                                End If
                                Exit While

                            End If

                            '次の寸法がある場合、ループを継続
                            swDispDim = swFeat.GetNextDisplayDimension(swDispDim)
                        End While
                    End If

                    swModel.ClearSelection()
                End If
                swModel.ClearSelection()
            Next i

            If ErrMsgStr IsNot Nothing Then
                MessageBox.Show(ErrMsgStr, "モデル寸法一括編集", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' An exception stops the remaining rows, but the rebuild and close below still run
            ' because they lie outside the Try.
            MessageBox.Show(ex.Message, "モデル寸法一括編集", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        ' One rebuild after all values are set, instead of one per dimension.
        swModel.EditRebuild3()
        swModel.ClearSelection()
        Call Me.Close()

    End Sub

    ''' <summary>
    ''' Cancel: clears any selection left by row clicks and closes without saving the layout or
    ''' changing the model.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        swModel.ClearSelection()
        Call Me.Close()
    End Sub

    ''' <summary>
    ''' Maps a GetTypeName2 feature type to whether its dimensions are listed, and writes the
    ''' SelectByID2 type string into FeatTypes. Body and sheet-metal features give "BODYFEATURE";
    ''' HoleWzd and the sketch-like types give "SKETCH"; any other type returns False with
    ''' "Unknown". Both outputs are reset first, so a caller never keeps a value from an earlier
    ''' call.
    ''' </summary>
    Function CheckFeatType(ByVal FeatType As String, ByRef FeatTypes As String) As Boolean

        CheckFeatType = False
        FeatTypes = "Unknown"

        Select Case FeatType
            Case "BaseBody" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Blend" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "BlendCut" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Boss" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "BossThin" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Cavity" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Chamfer" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "CirPattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "CombineBodies" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "CosmeticThread" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "CurvePattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Cut" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "CutThin" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Deform" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "DeleteBody" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "DelFace" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "DerivedCirPattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "DerivedLPattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Dome" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Draft" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Emboss" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Extrusion" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Fillet" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Helix" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            ' HoleWzd is the only body-style feature mapped to "SKETCH", because its rows are
            ' selected through the hole's sketch name.
            Case "HoleWzd" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "Imported" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "ICE" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "LocalCirPattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "LocalLPattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "LPattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "MirrorPattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "MirrorSolid" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "MoveCopyBody" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "ReplaceFace" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "RevCut" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Revolution" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "RevolutionThin" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Shape" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Shell" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Split" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Stock" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Sweep" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "SweepCut" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "TablePattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Thicken" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "ThickenCut" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "VarFillet" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "VolSweep" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "VolSweepCut" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "MirrorStock" : CheckFeatType = True : FeatTypes = "BODYFEATURE"

                '板金フィーチャ
            Case "SMBaseFlange" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Bending" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "BreakCorner" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "CornerTrim" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "CrossBreak" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "EdgeFlange" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "FlatPattern" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "FlattenBends" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Fold" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "FormToolInstance" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "Hem" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "LoftedBend" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "OneBend" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "ProcessBends" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "SheetMetal" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "SketchBend" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "SM3dBend" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "SMBaseFlange" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "SMMiteredFlange" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "ToroidalBend" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "UiBend" : CheckFeatType = True : FeatTypes = "BODYFEATURE"
            Case "UnFold" : CheckFeatType = True : FeatTypes = "BODYFEATURE"

                ' sketch　スケッチそのものの寸法　本数なし　
            Case "3DProfileFeature" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "3DSplineCurve" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "CompositeCurve" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "LayoutProfileFeature" : CheckFeatType = True : FeatTypes = "SKETCH"  ' n/a to end user
            Case "PLine" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "ProfileFeature" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "RefCurve" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "RefPoint" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "SketchBlockDef" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "SketchHole" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "SketchPattern" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case "SketchBitmap" : CheckFeatType = True : FeatTypes = "SKETCH"
            Case Else : CheckFeatType = False : FeatTypes = "Unknown"
        End Select

    End Function

    ''' <summary>
    ''' Reports whether the shared swFeat field has a first sub-feature. The argument is only used
    ''' as a local and does not change the result. Any error from the call gives False.
    ''' </summary>
    Function CheckSubFeat(ByVal FeatSubExist As Feature) As Boolean

        On Error Resume Next
        FeatSubExist = swFeat.GetFirstSubFeature

        If Err.Number Then
            On Error GoTo 0
            CheckSubFeat = False
            Exit Function
        End If

        If FeatSubExist Is Nothing Then
            CheckSubFeat = False
        Else
            CheckSubFeat = True
        End If

    End Function

    ''' <summary>
    ''' Returns True only for the twelve sketch-like type names that CheckFeatType also maps to
    ''' "SKETCH".
    ''' </summary>
    Function CheckSketchType(ByVal swSubFeat As Feature) As Boolean

        'サブフィーチャーがスケッチとしてとりうる種類を確認する
        CheckSketchType = False   ' 既定値

        Dim SubFeatype As String = swSubFeat.GetTypeName2()

        Select Case SubFeatype
            Case "3DProfileFeature" : CheckSketchType = True
            Case "3DSplineCurve" : CheckSketchType = True
            Case "CompositeCurve" : CheckSketchType = True
            Case "LayoutProfileFeature" : CheckSketchType = True  ' n/a to end user
            Case "PLine" : CheckSketchType = True
            Case "ProfileFeature" : CheckSketchType = True
            Case "RefCurve" : CheckSketchType = True
            Case "RefPoint" : CheckSketchType = True
            Case "SketchBlockDef" : CheckSketchType = True
            Case "SketchHole" : CheckSketchType = True
            Case "SketchPattern" : CheckSketchType = True
            Case "SketchBitmap" : CheckSketchType = True
            Case Else : CheckSketchType = False
        End Select

    End Function

    ''' <summary>
    ''' Gives the SelectByID2 type for a stored feature type: "SKETCH" for the sketch-like names and
    ''' HoleWzd, and "BODYFEATURE" for every other value, including Nothing.
    ''' </summary>
    Function CheckSelectType(ByVal FeatureTypes As String) As String

        CheckSelectType = ""

        Select Case FeatureTypes
            Case "3DProfileFeature" : CheckSelectType = "SKETCH"
            Case "3DSplineCurve" : CheckSelectType = "SKETCH"
            Case "CompositeCurve" : CheckSelectType = "SKETCH"
            Case "LayoutProfileFeature" : CheckSelectType = "SKETCH"  ' n/a to end user
            Case "PLine" : CheckSelectType = "SKETCH"
            Case "ProfileFeature" : CheckSelectType = "SKETCH"
            Case "RefCurve" : CheckSelectType = "SKETCH"
            Case "RefPoint" : CheckSelectType = "SKETCH"
            Case "SketchBlockDef" : CheckSelectType = "SKETCH"
            Case "SketchHole" : CheckSelectType = "SKETCH"
            Case "SketchPattern" : CheckSelectType = "SKETCH"
            Case "SketchBitmap" : CheckSelectType = "SKETCH"
            Case "HoleWzd" : CheckSelectType = "SKETCH"
            Case Else : CheckSelectType = "BODYFEATURE"
        End Select
    End Function

    ''' <summary>
    ''' Turns a SetValue3 return code into a Japanese message in ReturnMsg. Only 0 counts as success
    ''' (True); 1 to 5 have their own messages and any other code gets a generic one.
    ''' </summary>
    Function CheckError(ByVal IntChgDimErr As Integer, ByRef ReturnMsg As String) As Boolean
        CheckError = False

        Select Case IntChgDimErr
            Case 0 : CheckError = True : ReturnMsg = "寸法変更成功"
            Case 1 : CheckError = False : ReturnMsg = "理由不明で寸法変更に失敗しました。"
            Case 2 : CheckError = False : ReturnMsg = "パラメータ変更には有効な値ではありません。"
            Case 3 : CheckError = False : ReturnMsg = "ジオメトリで駆動された寸法上には設定できません。"
            Case 4 : CheckError = False : ReturnMsg = "この寸法を設定するにはモデルを読み込まなければなりません。"
            Case 5 : CheckError = False : ReturnMsg = "所有寸法はフリーズな状態で寸法変更に失敗しました。"
            Case Else : CheckError = False : ReturnMsg = "理由原因不明で失敗しました。"

        End Select
    End Function

    ''' <summary>
    ''' Highlights the clicked row's dimension in the model. It selects and activates the owning
    ''' feature (or the hole's sketch), then walks its display dimensions and selects the one whose
    ''' Name equals column 5, by its FullName as "DIMENSION". Header clicks (row index below 0) are
    ''' ignored, and any exception is swallowed.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Try
            ' The header height is set back to 25 on every click, as it is when column widths
            ' change.
            DataGridView1.ColumnHeadersHeight = 25

            If e.RowIndex < 0 Then
                Exit Sub
            End If

            '選択行のセル情報取得
            DimNames = DataGridView1.Rows(e.RowIndex).Cells(0).Value
            FeatureNames = DataGridView1.Rows(e.RowIndex).Cells(1).Value
            DimValues = DataGridView1.Rows(e.RowIndex).Cells(2).Value
            FeatureTypes = DataGridView1.Rows(e.RowIndex).Cells(3).Value
            HoleWzdSketchName = DataGridView1.Rows(e.RowIndex).Cells(4).Value
            ForSelectDim = DataGridView1.Rows(e.RowIndex).Cells(5).Value

            '選択行の寸法@フィーチャー名セット
            Dim FeatureDimeName As String = Nothing
            Dim SelectFeatureTypes As String = CheckSelectType(FeatureTypes)

            '全寸法選択解除
            If SelectFeatureTypes = "" Then
                Exit Sub
            End If

            swModel.ClearSelection()

            If FeatureTypes = "HoleWzd" Then
                swModel.Extension.SelectByID2(HoleWzdSketchName, SelectFeatureTypes, 0.0#, 0.0#, 0.0#, False, 0, Nothing, 0)
            Else
                swModel.Extension.SelectByID2(FeatureNames, SelectFeatureTypes, 0.0#, 0.0#, 0.0#, False, 0, Nothing, 0)
            End If

            ' Uses the selection manager taken in Load; with nothing selected, the next line
            ' throws and the Catch ends the handler.
            swFeat = swSelMgr.GetSelectedObject6(1, 0)
            swModel.ActivateSelectedFeature()

            swDispDim = swFeat.GetFirstDisplayDimension

            If swDispDim Is Nothing Then Exit Sub

            '寸法の数だけループ
            While Not swDispDim Is Nothing
                '寸法ごとに寸法値を取得
                swDim = swDispDim.GetDimension
                ' Column 5 holds the dimension's short Name, which is unique only within one
                ' feature; this is why the feature is selected first.
                If swDim.Name = ForSelectDim Then
                    FeatureDimeName = swDim.FullName
                    Call swModel.Extension.SelectByID2(FeatureDimeName, "DIMENSION", 0.0#, 0.0#, 0.0#, False, 0, Nothing, 0)
                    Exit Sub
                End If
                '次の寸法がある場合、ループを継続
                swDispDim = swFeat.GetNextDisplayDimension(swDispDim)
            End While

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sorts by the current cell's column, toggling to descending when that column is already
    ''' sorted ascending. Load sets every column to Automatic, so this branch runs only for a column
    ''' whose SortMode is something else.
    ''' </summary>
    Private Sub DataGridView1_ColumnHeaderMouseClick(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseClick
        Try
            Dim clickedColumn As DataGridViewColumn = DataGridView1.Columns(e.ColumnIndex)

            ' 自動ソートの場合、動作しない
            If clickedColumn.SortMode <> DataGridViewColumnSortMode.Automatic Then
                'ソート実行
                If DataGridView1.CurrentCell Is Nothing Then
                    Exit Sub
                End If

                Dim newCol As DataGridViewColumn = DataGridView1.CurrentCell.OwningColumn
                Dim lsd As ListSortDirection = ListSortDirection.Ascending
                If (Not DataGridView1.SortedColumn Is Nothing) AndAlso DataGridView1.SortedColumn.Equals(newCol) Then
                    lsd = CType(IIf(DataGridView1.SortOrder = SortOrder.Ascending, ListSortDirection.Descending, ListSortDirection.Ascending), ListSortDirection)
                End If

                DataGridView1.Sort(newCol, lsd)

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the three visible column widths to Setup.ini whenever any column width changes, so the
    ''' next Load restores them.
    ''' </summary>
    Private Sub DataGridView1_ColumnWidthChanged(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged
        Try
            DataGridView1.ColumnHeadersHeight = 25

            WritePrivateProfileString("ChgDimDefault", "Width1", DataGridView1.Columns(0).Width, iniFile)
            WritePrivateProfileString("ChgDimDefault", "Width2", DataGridView1.Columns(1).Width, iniFile)
            WritePrivateProfileString("ChgDimDefault", "Width3", DataGridView1.Columns(2).Width, iniFile)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The cell's Value is not yet committed while validating, so this keeps the previous text for
    ''' CellValidated to restore.
    ''' </summary>
    Private Sub DataGridView1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating
        Dim dgv As DataGridView = CType(sender, DataGridView)

        '編集前の値を保持する
        mojicheck = dgv.CurrentCell.Value
    End Sub


    ''' <summary>
    ''' Also bound to CellEndEdit, so it can run twice per edit. It checks only the DimValue column
    ''' and counts characters outside 0–9 that also fail the "." and "-" checks. Any such count, or
    ''' an empty cell, "-", "--" or ".", cancels the edit and restores mojicheck. For example, "12a"
    ''' gives a count of 1 and is reverted, while "1.5" is kept.
    ''' </summary>
    Private Sub DataGridView1_CellValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellValidated, DataGridView1.CellEndEdit
        Try
            Dim dgv As DataGridView = CType(sender, DataGridView)

            Dim strLen As Long = Len(dgv.CurrentCell.Value)

            Dim ChkStr As String = dgv.CurrentCell.Value

            Dim NumCount As Long = 0

            If dgv.Columns(e.ColumnIndex).Name = "DimValue" Then
                Dim sa As Long
                For sa = 1 To strLen
                    If Mid(ChkStr, sa, 1) < "0" OrElse "9" < Mid(ChkStr, sa, 1) Then
                        If Mid(ChkStr, sa, 1) <> "." Then
                            If Mid(ChkStr, sa, sa) <> "-" Then
                                NumCount = NumCount + 1
                            End If
                        End If
                    End If
                Next
                If NumCount >= 1 Or dgv.CurrentCell.Value = "" Or dgv.CurrentCell.Value = "-" Or dgv.CurrentCell.Value = "--" Or dgv.CurrentCell.Value = "." Then
                    dgv.CancelEdit()
                    dgv.CurrentCell.Value = mojicheck
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hooks key filtering onto the editing TextBox. For the value column, the handler is removed
    ''' before it is added so that a reused editing control gets at most one copy.
    ''' </summary>
    Private Sub DataGridView1_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles DataGridView1.EditingControlShowing

        If DataGridView1.CurrentCell.ColumnIndex = 2 And Not e.Control Is Nothing Then
            Dim tb As TextBox = CType(e.Control, TextBox)
            RemoveHandler tb.KeyPress, AddressOf TextBoxValue_KeyPress
            AddHandler tb.KeyPress, AddressOf TextBoxValue_KeyPress
        End If

        If DataGridView1.CurrentCell.ColumnIndex = 0 And Not e.Control Is Nothing Then
            Dim tb As TextBox = CType(e.Control, TextBox)
            AddHandler tb.KeyPress, AddressOf TextBoxName_KeyPress
        End If

    End Sub
    ''' <summary>
    ''' Blocks "." as the first character and any second "."; for example, with "1.2" already typed,
    ''' another "." is ignored. Other characters are left to CellValidated.
    ''' </summary>
    Private Sub TextBoxValue_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If CType(sender, TextBox).Text = String.Empty And e.KeyChar = "."c Then
            e.Handled = True
            Exit Sub
        End If

        If CType(sender, TextBox).Text.Contains(".") And e.KeyChar = "."c Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Swallows every key while the box is empty and every "@", since "@" separates the parts of a
    ''' dimension's full name.
    ''' </summary>
    Private Sub TextBoxName_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If CType(sender, TextBox).Text = String.Empty Or e.KeyChar = "@"c Then
            e.Handled = True
            Exit Sub
        End If

        If CType(sender, TextBox).Text.Contains("@") And e.KeyChar = "@"c Then
            e.Handled = True
            Exit Sub
        End If

    End Sub

End Class
