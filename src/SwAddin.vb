' Connects a SolidWorks add-in that adds one part-only menu and toolbar command for bulk dimension
' editing. When no other component supplies them, it also adds two licence menu items under a
' separate menu. ConnectToSW stores the application, registers this object for callbacks and
' attaches per-document event handlers kept in openDocs. It then refuses to load, returning False
' after detaching those handlers, on an unsupported revision, a suspected double start or a failed
' licence check. Menu and command items name methods of this class, such as ChangeDim and
' ChangeDimEnable, which SolidWorks calls by name on the callback object. DisconnectFromSW removes
' the same menus, rechecks whether the licence menus are this add-in's to remove, then detaches
' every handler; a shared HKCU key holds a last-start timestamp in value "99" and folder entries
' in "23" and "06".
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports SolidWorksTools.File
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' SWアドインハンドラ
''' </summary>
<Guid("443a5187-a262-4700-8ea5-88a72f0e456d"), ComVisible(True)> _
<SwAddin(
    Description:="モデル寸法一括編集ツール",
    Title:="EvriLin",
    LoadAtStartup:=True
    )> _
Partial Public Class SwAddin
    Implements SolidWorks.Interop.swpublished.SwAddin
#Region "Local Variables"
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below can bind application events; set in
    ''' ConnectToSW and cleared in DisconnectFromSW.
    ''' </summary>
    Private WithEvents iSwApp As SldWorks
    Private iCmdMgr As ICommandManager
    Private addinID As Integer
    ''' <summary>
    ''' Maps each ModelDoc2 object to its DocumentEventHandler, so a document gets a handler once
    ''' and its views can be reconnected later; created in ConnectToSW before any handler is
    ''' attached.
    ''' </summary>
    Private openDocs As Hashtable
    ''' <summary>
    ''' Holds the same application reference assigned in ConnectToSW.
    ''' </summary>
    Private SwEventPtr As SldWorks
#End Region

#Region "Addin Information"
    ''' <summary>
    ''' Used both to create the command group and to look up its stored item IDs, so the two must
    ''' stay the same.
    ''' </summary>
    Public Const mainCmdGroupID As Integer = 0
    ''' <summary>
    ''' The only entry in the known ID list that is compared against the IDs stored in the registry.
    ''' </summary>
    Public Const mainItemID1 As Integer = 0
    Public Const flyoutGroupID As Integer = 91

    Private ppage As UserPMPage

#End Region

#Region "Property Manager Variables"
    ''' <summary>
    ''' Created lazily in AddCommandMgr and disposed in RemoveCommandMgr.
    ''' </summary>
    Private iBmp As BitmapHandler
#End Region

#Region "Properties"
    ''' <summary>
    ''' ＳＷアプリケーション
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SwApp() As SldWorks
        Get
            Return Me.iSwApp
        End Get
    End Property
    ''' <summary>
    ''' command manager
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CmdMgr() As ICommandManager
        Get
            Return iCmdMgr
        End Get
    End Property
    ''' <summary>
    ''' list of open documents
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OpenDocumentsTable() As Hashtable
        Get
            Return openDocs
        End Get
    End Property
#End Region

#Region " SolidWorks Registration "

    ''' <summary>
    ''' Runs during COM registration and writes the SolidWorks add-in keys named by the class GUID.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        Dim sIDString As String
        Dim subkey As RegistryKey
        Dim attribute() As Object
        Dim SWattr As SwAddinAttribute = Nothing

        ' Get Custom Attribute: SwAddinAttribute
        attribute = System.Attribute.GetCustomAttributes(GetType(SwAddin), GetType(SwAddinAttribute))
        ' With no SwAddin attribute, SWattr stays Nothing, and the Description write further down
        ' throws a NullReferenceException that the first Catch reports.
        If attribute.Length > 0 Then
            SWattr = CType(attribute(0), SwAddinAttribute)
        End If
        Try
            Dim hklm As RegistryKey = Microsoft.Win32.Registry.LocalMachine
            Dim hkcu As RegistryKey = Microsoft.Win32.Registry.CurrentUser

            sIDString = "SOFTWARE\SolidWorks\Addins\{" & t.GUID.ToString() & "}"
            ' The HKLM key is created before SWattr is read, so it can remain with only its
            ' default value if the attribute is missing.
            subkey = hklm.CreateSubKey(sIDString)

            ' Default value 1 under the Addins key lists the add-in in SolidWorks.
            subkey.SetValue(Nothing, 1) ' Register Add-in with COM
            subkey.SetValue("Description", SWattr.Description)
            subkey.SetValue("Title", SWattr.Title)

            ' Set the HKCU startup flag
            sIDString = "Software\SolidWorks\AddInsStartup\{" & t.GUID.ToString() & "}"
            subkey = hkcu.CreateSubKey(sIDString)
            ' A DWORD 1 under AddInsStartup makes SolidWorks load the add-in at startup for the
            ' current user.
            subkey.SetValue("", 1, RegistryValueKind.DWord)


        Catch e As NullReferenceException
            Console.WriteLine("There was a problem registering this dll: SWattr is null.\n " & e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: SWattr is null.\n" & e.Message)
        Catch e As Exception
            Console.WriteLine("There was a problem registering this dll: " & e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: " & e.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reverses RegisterFunction. DeleteSubKey throws when a key is absent, so a missing HKLM key
    ''' also skips the HKCU delete, and the general Catch reports the error.
    ''' </summary>
    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        Dim sIDString As String
        Try
            Dim hklm As RegistryKey = Microsoft.Win32.Registry.LocalMachine
            Dim hkcu As RegistryKey = Microsoft.Win32.Registry.CurrentUser

            sIDString = "SOFTWARE\SolidWorks\Addins\{" & t.GUID.ToString() & "}"
            hklm.DeleteSubKey(sIDString)

            sIDString = "Software\SolidWorks\AddInsStartup\{" & t.GUID.ToString() & "}"
            hkcu.DeleteSubKey(sIDString)

        Catch ex As NullReferenceException
            Console.WriteLine("There was a problem unregistering this dll: SWattr is null.\n " & ex.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: SWattr is null.\n" & ex.Message)
        Catch ex As Exception
            Console.WriteLine("There was a problem unregistering this dll: " & ex.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: " & ex.Message)
        End Try
    End Sub

#End Region

#Region "SolidWorks Add-in Callbacks"

    ''' <summary>
    ''' Returns True only after the revision, double-start and licence checks pass. Every refusal
    ''' path detaches the handlers attached earlier in this method before returning False.
    ''' </summary>
    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.ConnectToSW

        ' Overwritten from the registry before it is read inside the revision branch.
        Dim dKitDate As Date = CDate("2010/03/01")

        Ckit.swApplication = ThisSW
        iSwApp = CType(ThisSW, SldWorks)
        addinID = Cookie

        'Setup callbacks
        iSwApp.SetAddinCallbackInfo(0, Me, addinID)

        SwEventPtr = iSwApp

        'Setup the Event Handlers
        openDocs = New Hashtable
        ' Handlers are attached before the checks below, which is why each early Return calls
        ' DetachEventHandlers first.
        AttachEventHandlers()

        '*************************************************
        'SW2019バージョン対応      2019/07/04
        '*************************************************
        Dim SWVerstr As String
        Dim SWVerNum As Double
        SWVerstr = iSwApp.RevisionNumber

        ' Takes the first two characters of the revision string. For example, a revision of
        ' "31.2.0" gives 31, which lies in the accepted range 30 to 32 and skips the refusal
        ' branch.
        SWVerNum = Val(Microsoft.VisualBasic.Left(SWVerstr, 2))

        '*************************************************
        'SW2020バージョン対応      2020/04/07
        '*************************************************
        If SWVerNum < 30 Or SWVerNum > 32 Then

            Dim Regkey As Microsoft.Win32.RegistryKey
            Dim sDateCuu As String
            Dim sDatemin As System.TimeSpan

            Dim PririmexRegKey As String
            PririmexRegKey = "Software\CKIT\BTKIT0010100SWCK2010"

            Regkey = Registry.CurrentUser.OpenSubKey(PririmexRegKey, True)
            If Not Regkey Is Nothing Then
                '起動した最終日付を取得
                sDateCuu = Regkey.GetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                dKitDate = CDate(sDateCuu)
                ' Both times are formatted to whole seconds, so the difference is a whole number
                ' of seconds. A stored time 10 seconds ago gives 10, which falls in the window and
                ' makes the add-in refuse silently; a difference of 0 does not.
                sDatemin = CDate(Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")) - dKitDate
                '２重起動とみなす
                If sDatemin.TotalSeconds >= 0.5 And sDatemin.TotalSeconds <= 30 Then
                    Regkey.Close()
                    DetachEventHandlers()
                    Return False
                End If
            End If
            Dim strMsg As String
            ' Reached when the revision is outside 30 to 32 and no recent start was recorded; the
            ' add-in shows a message and declines to load.
            strMsg = "現在、使用中のツールはSolidWorks2024対応版です。" & Chr(13) & Chr(13)
            If SWVerNum = 33 Then
                strMsg = strMsg & "SolidWorks2025は、未対応バージョンのため、組込を中止します。"
            Else
                strMsg = strMsg & "未対応バージョンのため、組込を中止します。"
            End If


            MsgBox(strMsg, MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
            ' Recording the current time in "99" means a second load attempt within 30 seconds is
            ' refused without a second message.
            If Not Regkey Is Nothing Then
                '２重起動ケアメッセージを表示しないようにレジストリにセット
                Regkey.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                Regkey.Close()
            Else
                '２重起動ケアメッセージを表示しないようにレジストリにセット
                Dim key As Microsoft.Win32.RegistryKey
                key = Registry.CurrentUser.CreateSubKey(PririmexRegKey)
                key.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                key.Close()
            End If
            DetachEventHandlers()
            Return False
        End If


        ' A failed licence check also declines the connection, after the revision check has
        ' passed.
        If MTimeCheck.LicCheck(True) = False Then
            DetachEventHandlers()
            Return False
        End If

        'Pririmex-モデル寸法一括編集 2019/7/4
        iSwApp.AddMenuItem3(swDocumentTypes_e.swDocPART, addinID, "モデル寸法一括編集@ﾕｰﾃｨﾘﾃｨ", 0, "ChangeDim", "ChangeDimEnable", "モデル寸法一括編集", "")
        '************************************************************************************************
        'Pririmex-モデル寸法一括編集 2019/07/04
        '************************************************************************************************
        Dim WoDir As String
        Dim Regkey1 As Microsoft.Win32.RegistryKey
        Dim digname As String
        Regkey1 = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
        ' Value "23" holds the menu label and this DLL's path joined by a comma; it is rewritten
        ' only when it differs.
        WoDir = Regkey1.GetValue("23", "")
        digname = "モデル寸法一括編集," & My.Application.Info.DirectoryPath & "\EvriLin.dll"
        If WoDir <> digname Then
            Regkey1.SetValue("23", digname)
        End If

        ' A value of 1 means this add-in adds and later removes the licence menus. It is set
        ' to 0 when an existing "ライセンス返却" submenu or PririmexSWCKit.dll in the folder from
        ' value "06" already provides them.
        Ckit.g_AddinMenuSW = 1

        Dim GetSubMenuCount As Integer
        Dim i As Integer
        Dim SubMenus As Object
        ' Scans the existing submenus of that menu. Finding a "ライセンス返却" entry clears the flag so
        ' this add-in neither adds nor later removes the licence items.
        GetSubMenuCount = iSwApp.Frame.GetSubMenuCount(swDocumentTypes_e.swDocNONE, "ｺﾚｸｼｮﾝｷｯﾄ")
        If GetSubMenuCount > 0 Then
            SubMenus = iSwApp.Frame.GetSubMenus(swDocumentTypes_e.swDocNONE, "ｺﾚｸｼｮﾝｷｯﾄ")
            For i = 0 To GetSubMenuCount - 1
                If SubMenus(i) = "ライセンス返却" Then
                    Ckit.g_AddinMenuSW = 0
                    Exit For
                End If
            Next
        End If

        If Ckit.g_AddinMenuSW = 1 Then
            WoDir = Regkey1.GetValue("06", "")
            ' With no folder in "06", nothing else can provide the licence items, so both are
            ' added here. With a folder, they are added only when PririmexSWCKit.dll is absent
            ' from it.
            If WoDir = "" Then
                iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "ライセンス返却@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLHenkyaku", "", "コレクションキットツール", "")
                iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "残期間表示@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLkcheck", "", "コレクションキットツール", "")
            Else
                If Dir(WoDir & "\PririmexSWCKit.dll") = "" Then
                    iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "ライセンス返却@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLHenkyaku", "", "コレクションキットツール", "")
                    iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "残期間表示@ｺﾚｸｼｮﾝｷｯﾄ", -1, "PririmexLkcheck", "", "コレクションキットツール", "")
                Else
                    Ckit.g_AddinMenuSW = 0
                End If
            End If
        End If
        Regkey1.Close()

        Return True
    End Function

    Public Function DisconnectFromSW() As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.DisconnectFromSW
        ' Removes the part menu item added in ConnectToSW.
        iSwApp.RemoveMenu(swDocumentTypes_e.swDocPART, "モデル寸法一括編集@ﾕｰﾃｨﾘﾃｨ", "")

        If Ckit.g_AddinMenuSW = 1 Then
            Dim WoDir As String
            Dim Regkey1 As Microsoft.Win32.RegistryKey
            Regkey1 = Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
            WoDir = Regkey1.GetValue("06", "")
            Regkey1.Close()
            ' Repeats the folder check from ConnectToSW. If PririmexSWCKit.dll is now present, the
            ' licence items are left in place for it rather than removed here.
            If WoDir <> "" Then
                If Dir(WoDir & "\PririmexSWCKit.dll") <> "" Then
                    Ckit.g_AddinMenuSW = 0
                End If
            End If
            If Ckit.g_AddinMenuSW = 1 Then
                iSwApp.RemoveMenu(swDocumentTypes_e.swDocNONE, "ライセンス返却@ｺﾚｸｼｮﾝｷｯﾄ", "")
                iSwApp.RemoveMenu(swDocumentTypes_e.swDocNONE, "残期間表示@ｺﾚｸｼｮﾝｷｯﾄ", "")
            End If
        End If

        ' Releases per-document handlers before the application reference is dropped.
        DetachEventHandlers()

        iSwApp = Nothing
        ' Forces a collection so objects still holding the released application reference can be
        ' finalized before the add-in unloads.
        GC.Collect()

        Return True
    End Function

#End Region

#Region "UI Methods"
    ''' <summary>
    ''' Builds a single-command group shown on both the menu and the toolbar. It reuses the group's
    ''' stored registry layout unless the stored item IDs differ from the known ones.
    ''' </summary>
    Public Sub AddCommandMgr()

        Dim iCmdGroup As ICommandGroup
        If iBmp Is Nothing Then iBmp = New BitmapHandler

        Dim Title As String = "EvriLin"
        Dim ToolTip As String = "EvriLin"

        Dim docTypes() As Integer = New Integer() {swDocumentTypes_e.swDocASSEMBLY, swDocumentTypes_e.swDocDRAWING, swDocumentTypes_e.swDocPART}

        Dim addinAssembly As System.Reflection.Assembly
        addinAssembly = System.Reflection.[Assembly].GetAssembly(Me.GetType())

        Dim cmdIndex0 As Integer
        Dim menuToolbarOption As Integer

        Dim cmdGroupErr As Integer = 0
        Dim ignorePrevious As Boolean = False

        Dim registryIDs As Object = Nothing
        ' registryIDs receives the item IDs SolidWorks last saved for this group; getDataResult is
        ' False when nothing was saved.
        Dim getDataResult As Boolean = iCmdMgr.GetGroupDataFromRegistry(mainCmdGroupID, registryIDs)

        Dim knownIDs(0) As Integer
        knownIDs(0) = mainItemID1

        If getDataResult Then
            ' A mismatch sets ignorePrevious, so CreateCommandGroup2 discards the saved layout and
            ' the group is rebuilt from the items added below.
            If Not CompareIDs(registryIDs, knownIDs) Then
                ' if the IDs don't match, reset the commandGroup
                ignorePrevious = True

            End If
        End If

        iCmdGroup = iCmdMgr.CreateCommandGroup2(mainCmdGroupID, Title, ToolTip, "", -1, ignorePrevious, cmdGroupErr)

        ' Stops setup with an exception if group creation failed or the assembly could not be
        ' found.
        If iCmdGroup Is Nothing Or addinAssembly Is Nothing Then
            Throw New NullReferenceException()
        End If

        Dim assemblyPath As String = System.IO.Path.GetDirectoryName(addinAssembly.Location)


        ' The four icon bitmaps are expected in the same folder as the add-in DLL.
        iCmdGroup.LargeIconList = assemblyPath & "\ToolbarLarge.bmp"
        iCmdGroup.SmallIconList = assemblyPath & "\ToolbarSmall.bmp"
        iCmdGroup.LargeMainIcon = assemblyPath & "\MainIconLarge.bmp"
        iCmdGroup.SmallMainIcon = assemblyPath & "\MainIconSmall.bmp"


        menuToolbarOption = swCommandItemType_e.swMenuItem Or swCommandItemType_e.swToolbarItem
        ' Uses the same callback names as the part menu item, so both routes run ChangeDim and are
        ' enabled by ChangeDimEnable.
        cmdIndex0 = iCmdGroup.AddCommandItem2("モデル寸法一括編集", -1, "パーツ内の寸法を一括編集します。", "モデル寸法一括編集", -1, "ChangeDim", "ChangeDimEnable", 0, menuToolbarOption)

        iCmdGroup.HasToolbar = True
        iCmdGroup.HasMenu = True
        ' Activate must come after the items and the HasToolbar and HasMenu flags are set for them
        ' to appear.
        iCmdGroup.Activate()
        addinAssembly = Nothing

    End Sub

    ''' <summary>
    ''' Exceptions are swallowed. If disposing the bitmap handler throws, the command group is not
    ''' removed.
    ''' </summary>
    Public Sub RemoveCommandMgr()

        Try
            iBmp.Dispose()
            iCmdMgr.RemoveCommandGroup(mainCmdGroupID)
        Catch e As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Compares two ID sets regardless of order by sorting copies. For example, {0} against {0}
    ''' gives True, while {0,1} against {0} gives False on the count.
    ''' </summary>
    Public Function CompareIDs(ByVal storedIDs() As Integer, ByVal addinIDs() As Integer) As Boolean
        Dim storedList As List(Of Integer) = New List(Of Integer)(storedIDs)
        Dim addinList As List(Of Integer) = New List(Of Integer)(addinIDs)

        addinList.Sort()
        storedList.Sort()

        If Not addinList.Count = storedList.Count Then
            Return False
        End If

        For i = 0 To (addinList.Count - 1)
            If Not addinList(i) = storedList(i) Then
                Return False
            End If
        Next i

        Return True
    End Function

#End Region

#Region "UI Callbacks"


#End Region

#Region "Event Methods"
    ''' <summary>
    ''' Application events first, then a handler for each document already open.
    ''' </summary>
    Public Sub AttachEventHandlers()
        AttachSWEvents()
        'Listen for events on all currently open docs
        AttachEventsToAllDocuments()
    End Sub

    ''' <summary>
    ''' Detaches application events and then each document handler, leaving the openDocs entries in
    ''' the table.
    ''' </summary>
    Public Sub DetachEventHandlers()
        DetachSWEvents()

        'Close events on all currently open docs
        Dim doc As DocumentEventHandler
        Dim modDoc As ModelDoc2
        Dim nKey As Integer = openDocs.Count

        If nKey > 0 Then
            ' Iterates over a copied key array rather than the live table, so changes to openDocs
            ' during the loop do not break enumeration.
            Dim key(nKey - 1) As Object
            openDocs.Keys.CopyTo(key, 0)

            For Each modDoc In key
                doc = CType(openDocs(modDoc), DocumentEventHandler)
                doc.DetachEventHandlers()
                doc = Nothing
                modDoc = Nothing
            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks the open-document list with GetFirstDocument and GetNext. New documents get a handler,
    ''' and documents already in openDocs have their model views reconnected.
    ''' </summary>
    Public Sub AttachEventsToAllDocuments()
        Dim modDoc As ModelDoc2 = CType(iSwApp.GetFirstDocument(), ModelDoc2)
        While Not modDoc Is Nothing
            If Not openDocs.Contains(modDoc) Then
                AttachModelDocEventHandler(modDoc)
            Else
                Dim docHandler As DocumentEventHandler = CType(openDocs(modDoc), DocumentEventHandler)
                If Not docHandler Is Nothing Then
                    docHandler.ConnectModelViews()
                End If
            End If
            modDoc = CType(modDoc.GetNext(), ModelDoc2)
        End While
    End Sub

    ''' <summary>
    ''' Creates a handler only for documents not yet in openDocs. The handler class is chosen by
    ''' document type, then initialised, attached and stored under the document.
    ''' </summary>
    Public Function AttachModelDocEventHandler(ByVal modDoc As ModelDoc2) As Boolean

        If modDoc Is Nothing Then Return False
        AttachModelDocEventHandler = Nothing
        Dim docHandler As DocumentEventHandler = Nothing

        If Not openDocs.Contains(modDoc) Then
            Select Case modDoc.GetType
                Case swDocumentTypes_e.swDocPART
                    docHandler = New PartEventHandler()
                Case swDocumentTypes_e.swDocASSEMBLY
                    docHandler = New AssemblyEventHandler()
                Case swDocumentTypes_e.swDocDRAWING
                    docHandler = New DrawingEventHandler()
            End Select
            docHandler.Init(iSwApp, Me, modDoc)
            docHandler.AttachEventHandlers()
            openDocs.Add(modDoc, docHandler)
        End If
    End Function

    ''' <summary>
    ''' Only drops the table entry for the document; the handler's own events are not detached here.
    ''' </summary>
    Public Sub DetachModelEventHandler(ByVal modDoc As ModelDoc2)
        Dim docHandler As DocumentEventHandler = CType(openDocs(modDoc), DocumentEventHandler)
        openDocs.Remove(modDoc)
        modDoc = Nothing
        docHandler = Nothing
    End Sub

    ''' <summary>
    ''' Handlers with empty bodies return 0 and take no action.
    ''' </summary>
    Public Function SldWorks_ActiveDocChangeNotify() As Integer Handles swEvents.ActiveDocChangeNotify
    End Function
    Public Function SldWorks_DocumentLoadNotify2(ByVal docTitle As String, ByVal docPath As String) As Integer Handles swEvents.DocumentLoadNotify2
    End Function
    ''' <summary>
    ''' A new document is picked up by rescanning all open documents rather than by using newDoc
    ''' directly.
    ''' </summary>
    Public Function SldWorks_FileNewNotify2(ByVal newDoc As Object, ByVal doctype As Integer, ByVal templateName As String) As Integer Handles swEvents.FileNewNotify2
        AttachEventsToAllDocuments()
    End Function
    Public Function SldWorks_ActiveModelDocChangeNotify() As Integer Handles swEvents.ActiveModelDocChangeNotify
    End Function
    ''' <summary>
    ''' Rescanning also attaches handlers to any other documents loaded with the opened file.
    ''' </summary>
    Public Function SldWorks_FileOpenPostNotify(ByVal FileName As String) As Integer Handles swEvents.FileOpenPostNotify
        AttachEventsToAllDocuments()
    End Function

#End Region

    'Pririmex-モデル寸法一括編集 2019/07/04======================================================
    '*** Form4のインスタンスの生成 ***

    'Pririmex-モデル寸法一括編集 2019/07/04
    Private Shared _instance4 As Form4 = Nothing

    ''' <summary>
    ''' Returns one shared Form4 and recreates it once the previous one has been closed and
    ''' disposed, so repeated commands reuse the open form instead of creating another.
    ''' </summary>
    Public Shared ReadOnly Property Instance4() As Form4
        Get
            If _instance4 Is Nothing OrElse _instance4.IsDisposed Then
                _instance4 = New Form4()

            End If

            Return _instance4
        End Get
    End Property


    'Pririmex-モデル寸法一括編集 2019/07/04
    Public Sub ChangeDim()
        '*** ライセンスがない場合はエラー ***
        If MTimeCheck.LicCheck(False) = False Then
            ' The command stops with a message when the licence check fails, even though the
            ' add-in connected earlier.
            MsgBox("ライセンスの取得ができないため実行できません。", MsgBoxStyle.Exclamation, "ＣＡＤ便利ツール")
            Exit Sub
        End If
        '*** ライセンスがある場合 ***
        Instance4.Show()
    End Sub

    'Pririmex-モデル寸法一括編集 2019/07/04
    Function ChangeDimEnable() As Integer
        ' Pririmex-モデル寸法一括編集
        Dim model As ModelDoc2
        ' SolidWorks calls this to enable or grey out the command. It returns 1 only when the
        ' active document is a part, and 0 when no document is active or the document is of
        ' another type.
        Dim ModelType As Integer

        '現在のドキュメントを取得
        model = CType(iSwApp.ActiveDoc, ModelDoc2)
        If model Is Nothing Then
            ChangeDimEnable = 0
        Else
            'ドキュメントタイプを取得
            ModelType = model.GetType
            Select Case ModelType
                Case swDocumentTypes_e.swDocPART
                    'パーツドキュメントの場合有効にする。
                    ChangeDimEnable = 1
                Case Else
                    '他のドキュメントの場合は無効とする。
                    ChangeDimEnable = 0
            End Select
        End If

    End Function

    ''' <summary>
    ''' Callback named by the "残期間表示" menu item; the work is passed to Ckit.Lkcheck.
    ''' </summary>
    Public Sub PririmexLkcheck()
        Ckit.Lkcheck()
    End Sub

    ''' <summary>
    ''' Callback named by the "ライセンス返却" menu item; the work is passed to Ckit.Henkyaku.
    ''' </summary>
    Public Sub PririmexLHenkyaku()
        Ckit.Henkyaku()
    End Sub

End Class
