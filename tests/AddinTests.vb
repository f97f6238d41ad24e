Imports System.IO
Imports Microsoft.Win32
Imports SolidWorks.Interop.sldworks

''' <summary>
''' The add-in's life with the host, and the licence check and menus.
''' </summary>
Public Class AddinTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test and disposes it afterwards, so each test starts
    ''' without the key and with the menu flag at 0; passing False lets the delete pass quietly when
    ''' a test wrote no key.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(CkitKey, False)
        Ckit.g_AddinMenuSW = 0
    End Sub

    <Fact>
    Public Sub RegistrationWritesAndRemovesTheAddinKeys()
        Dim addinKey As String = "SOFTWARE\SolidWorks\Addins\{" & GetType(SwAddin).GUID.ToString() & "}"
        Dim startupKey As String = "Software\SolidWorks\AddInsStartup\{" & GetType(SwAddin).GUID.ToString() & "}"

        SwAddin.RegisterFunction(GetType(SwAddin))
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(addinKey)
            ' The default value and both names are compared as one array, so a failure shows all
            ' three values together.
            Assert.Equal({1, "モデル寸法一括編集ツール", "EvriLin"}, {key.GetValue(Nothing), key.GetValue("Description"), key.GetValue("Title")})
        End Using
        Assert.Equal(1, Registry.CurrentUser.OpenSubKey(startupKey).GetValue(""))

        ' Unregistering must remove both keys, the machine-wide one and the per-user startup one.
        SwAddin.UnregisterFunction(GetType(SwAddin))
        Assert.Null(Registry.LocalMachine.OpenSubKey(addinKey))
        Assert.Null(Registry.CurrentUser.OpenSubKey(startupKey))
    End Sub

    <Fact>
    Public Sub VersionGateStopsUnsupportedVersionsAndSecondStarts()
        Dim texts As List(Of String) = Answering(Sub() Assert.False(New SwAddin().ConnectToSW(OpenPart("33.0.0"), 1)))
        Assert.Contains("SolidWorks2025は、未対応バージョンのため、組込を中止します。", Assert.Single(texts))

        ' The time of that message is in the registry: another unsupported start within 30 seconds is silent.
        Registry.CurrentUser.OpenSubKey(CkitKey, True).SetValue("99", Format(Now.AddSeconds(-5), "yyyy'/'MM'/'dd HH':'mm':'ss"))
        Assert.Empty(Answering(Sub() Assert.False(New SwAddin().ConnectToSW(OpenPart("29.0.0"), 1))))

        ' At 31 seconds the window has passed; the message for 29.0.0 comes back, and this time it
        ' ends with two carriage returns before the refusal text.
        Registry.CurrentUser.OpenSubKey(CkitKey, True).SetValue("99", Format(Now.AddSeconds(-31), "yyyy'/'MM'/'dd HH':'mm':'ss"))
        texts = Answering(Sub() Assert.False(New SwAddin().ConnectToSW(OpenPart("29.0.0"), 1)))
        Assert.EndsWith(vbCr & vbCr & "未対応バージョンのため、組込を中止します。", Assert.Single(texts))
    End Sub

    <Fact>
    Public Sub StartUpLicenceCheckRefusesAfterTellingTheUser()
        Dim app As SldWorks = OpenPart("30.0.0")
        Dim texts As List(Of String) = Answering(Sub() Assert.False(New SwAddin().ConnectToSW(app, 1)))
        Assert.Equal("ライセンスが確認できないため、ツールを組み込みません。", Assert.Single(texts))
        ' The host is kept even on refusal, because it is stored before the licence check runs.
        Assert.Same(app, Ckit.swApplication)
        ' No utility menu was added for parts, document type 1.
        Assert.Equal(0, app.Frame.GetSubMenuCount(1, "ﾕｰﾃｨﾘﾃｨ"))
    End Sub

    <Fact>
    Public Sub MenuCommandsAnswerWithTheLicenceServersRefusal()
        Dim addin As New SwAddin()
        Assert.Equal({"ライセンスの取得ができないため実行できません。"}, Answering(AddressOf addin.ChangeDim))
        ' A refused ChangeDim must leave no Form4 visible.
        Assert.DoesNotContain(Application.OpenForms.OfType(Of Form4)(), Function(f) f.Visible)
        Assert.Equal({"ライセンスがないため、残期間はありません。"}, Answering(AddressOf addin.PririmexLkcheck))
        Assert.Equal({"返却するライセンスがありません。"}, Answering(AddressOf addin.PririmexLHenkyaku))
    End Sub

    ''' <summary>The host loads the add-in and its licence check refuses; behind the check, the events are
    ''' attached as a licensed connection leaves them.</summary>
    Private Function Connect(ByVal app As SldWorks) As SwAddin
        Dim addin As New SwAddin()
        ' Its return value is ignored because the refusal is expected; Answering only absorbs the
        ' message box.
        Answering(Sub() addin.ConnectToSW(app, 1))
        addin.AttachEventHandlers()
        Return addin
    End Function

    <Fact>
    Public Sub DocumentsAreTrackedUntilTheHostClosesThem()
        Dim app As SldWorks = OpenPart()
        Dim addin As SwAddin = Connect(app)
        Dim part As Object = app.ActiveDoc
        Assert.Equal({part}, addin.OpenDocumentsTable.Keys.Cast(Of Object)())

        Dim drawing As ModelDoc2 = app.OpenDoc6(Path.Combine(OutputFolder, "Part1.SLDPRT"), 3, 0, "", 0, 0)
        Assert.IsType(Of DrawingEventHandler)(addin.OpenDocumentsTable(drawing))
        Assert.IsType(Of PartEventHandler)(addin.OpenDocumentsTable(part))

        ' Both documents are titled Part1, and CloseDoc takes the first match, the part; its
        ' DestroyNotify2 makes the handler drop it from the table.
        app.CloseDoc("Part1")
        Assert.Equal({drawing}, addin.OpenDocumentsTable.Keys.Cast(Of Object)())
    End Sub

    <Fact>
    Public Sub ChangeDimIsEnabledOnlyForAPart()
        Dim app As SldWorks = OpenPart()
        Dim addin As SwAddin = Connect(app)
        Assert.Equal(1, addin.ChangeDimEnable())
        ' The assembly, opened last, becomes the active document, so the command is disabled.
        app.OpenDoc6(Path.Combine(OutputFolder, "Part1.SLDPRT"), 2, 0, "", 0, 0)
        Assert.Equal(0, addin.ChangeDimEnable())
        ' The first call closes the part and the second the assembly; with no document open the
        ' answer stays 0.
        app.CloseDoc("Part1")
        app.CloseDoc("Part1")
        Assert.Equal(0, addin.ChangeDimEnable())
    End Sub

    <Fact>
    Public Sub DisconnectRemovesItsMenusAndDetachesFromTheHost()
        Dim app As SldWorks = OpenPart()
        Dim addin As SwAddin = Connect(app)
        ' The menus as ConnectToSW adds them behind the licence check, with the key that it reads.
        Registry.CurrentUser.CreateSubKey(CkitKey).Close()
        app.AddMenuItem3(1, 1, "モデル寸法一括編集@ﾕｰﾃｨﾘﾃｨ", 0, "ChangeDim", "ChangeDimEnable", "モデル寸法一括編集", "")
        app.AddMenuItem3(0, 1, "ライセンス返却@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLHenkyaku", "", "コレクションキットツール", "")
        app.AddMenuItem3(0, 1, "残期間表示@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLkcheck", "", "コレクションキットツール", "")
        ' The flag tells DisconnectFromSW that these menus were added and must be removed.
        Ckit.g_AddinMenuSW = 1

        Assert.True(addin.DisconnectFromSW())
        ' A sum of 0 shows that the utility item and both licence items are gone.
        Assert.Equal(0, app.Frame.GetSubMenuCount(1, "ﾕｰﾃｨﾘﾃｨ") + app.Frame.GetSubMenuCount(0, "ｺﾚｸｼｮﾝｷｯﾄ"))
        Assert.Empty(addin.OpenDocumentsTable)
        ' Detached: documents opened later are not followed.
        app.OpenDoc6(Path.Combine(OutputFolder, "Part1.SLDPRT"), 1, 0, "", 0, 0)
        ' OpenDoc6 still raises FileOpenPostNotify, but no handler is attached any more, so
        ' nothing new is tracked.
        Assert.Empty(addin.OpenDocumentsTable)
    End Sub

End Class
