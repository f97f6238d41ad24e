' Stand-in for SolidWorks.Interop.sldworks, the API of the SolidWorks CAD system, which is not to be had
' here. It holds the documents that the host program opens, with only the types and members that EvriLin
' and the host program use, named as in the real API.
'
' A document is read from a text file, one entry a line; blank lines and lines that start with # are
' passed over. The document's title is the file's name without its extension.
'   config <name>            the active configuration (Default when no line names one)
'   feature <type> <name>    a feature of the tree, with its type name (Extrusion, ProfileFeature, ...)
'   sub <type> <name>        a sub-feature of the last feature line
'   dim <value> <name>       a dimension of the last feature or sub-feature
'   driven <value> <name>    a driven dimension, whose value cannot be set
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Linq

Namespace SolidWorks.Interop.sldworks

    ''' <summary>The host application.</summary>
    Public Class SldWorks
        Public Event ActiveDocChangeNotify()
        Public Event DocumentLoadNotify2(ByVal docTitle As String, ByVal docPath As String)
        Public Event FileNewNotify2(ByVal NewDoc As Object, ByVal DocType As Integer, ByVal TemplateName As String)
        Public Event ActiveModelDocChangeNotify()
        Public Event FileOpenPostNotify(ByVal FileName As String)

        Private ReadOnly revision As String
        Private ReadOnly menuFrame As New Frame()
        Friend ReadOnly Documents As New List(Of ModelDoc2)

        ''' <param name="revision">what RevisionNumber answers, such as "32.1.0" for SolidWorks 2024</param>
        Public Sub New(ByVal revision As String)
            Me.revision = revision
        End Sub

        Public Function RevisionNumber() As String
            Return revision
        End Function

        ''' <summary>The document opened last of those still open.</summary>
        Public ReadOnly Property ActiveDoc As Object
            Get
                Return Documents.LastOrDefault()
            End Get
        End Property

        Public Function GetFirstDocument() As Object
            Return Documents.FirstOrDefault()
        End Function

        Public Function Frame() As Object
            Return menuFrame
        End Function

        ''' <summary>No menu item is clicked in the stand-in, so the callbacks object is not kept.</summary>
        Public Function SetAddinCallbackInfo(ByVal ModuleHandle As Integer, ByVal AddinCallbacks As Object, ByVal Cookie As Integer) As Boolean
            Return True
        End Function

        ''' <param name="MenuItem">"item@menu": the item is added at the end of that menu</param>
        Public Function AddMenuItem3(ByVal DocType As Integer, ByVal Cookie As Integer, ByVal MenuItem As String, ByVal Position As Integer,
                                     ByVal MenuCallback As String, ByVal MenuEnableMethod As String, ByVal HintString As String, ByVal BitmapFileName As String) As Integer
            Return menuFrame.Add(DocType, MenuItem)
        End Function

        Public Function RemoveMenu(ByVal DocType As Integer, ByVal MenuItemString As String, ByVal CallbackFcnAndModule As String) As Boolean
            Return menuFrame.Remove(DocType, MenuItemString)
        End Function

        ''' <param name="Type">swDocumentTypes_e: part, assembly or drawing</param>
        ''' <param name="Errors">2 when the file is missing, 1 for another kind of document</param>
        Public Function OpenDoc6(ByVal FileName As String, ByVal Type As Integer, ByVal Options As Integer, ByVal Configuration As String,
                                 ByRef Errors As Integer, ByRef Warnings As Integer) As ModelDoc2
            Dim doc As ModelDoc2
            Select Case Type
                Case 1 : doc = New PartDoc()
                Case 2 : doc = New AssemblyDoc()
                Case 3 : doc = New DrawingDoc()
                Case Else
                    Errors = 1
                    Return Nothing
            End Select
            If Not File.Exists(FileName) Then
                Errors = 2
                Return Nothing
            End If
            doc.Load(Me, FileName, Type)
            Documents.Add(doc)
            RaiseEvent FileOpenPostNotify(FileName)
            Return doc
        End Function

        ''' <summary>Closes the open document of that title, which then raises DestroyNotify2.</summary>
        Public Sub CloseDoc(ByVal Name As String)
            Dim doc As ModelDoc2 = Documents.FirstOrDefault(Function(d) d.GetTitle() = Name)
            If doc Is Nothing Then Return
            Documents.Remove(doc)
            doc.RaiseDestroyNotify2()
        End Sub
    End Class

    ''' <summary>The menus that add-ins added, each as "item@menu" for a kind of document.</summary>
    Public Class Frame
        Private ReadOnly items As New List(Of KeyValuePair(Of Integer, String))

        Friend Function Add(ByVal docType As Integer, ByVal menuItem As String) As Integer
            items.Add(New KeyValuePair(Of Integer, String)(docType, menuItem))
            Return GetSubMenuCount(docType, menuItem.Substring(menuItem.IndexOf("@"c) + 1)) - 1
        End Function

        Friend Function Remove(ByVal docType As Integer, ByVal menuItem As String) As Boolean
            Return items.Remove(New KeyValuePair(Of Integer, String)(docType, menuItem))
        End Function

        Public Function GetSubMenus(ByVal DocType As Integer, ByVal FullMenuName As String) As Object
            Return (From i In items Where i.Key = DocType AndAlso i.Value.Substring(i.Value.IndexOf("@"c) + 1) = FullMenuName
                    Select i.Value.Split("@"c)(0)).ToArray()
        End Function

        Public Function GetSubMenuCount(ByVal DocType As Integer, ByVal FullMenuName As String) As Integer
            Return CType(GetSubMenus(DocType, FullMenuName), String()).Length
        End Function
    End Class

    ''' <summary>An open document, read from its file.</summary>
    Public MustInherit Class ModelDoc2
        Private app As SldWorks
        Private kind As Integer
        Private title As String
        Private configName As String = "Default"
        Private ReadOnly features As New List(Of Feature)
        Private ReadOnly selections As New SelectionMgr()
        Friend NeedsRebuild As Boolean

        Friend Sub Load(ByVal app As SldWorks, ByVal fileName As String, ByVal kind As Integer)
            Me.app = app
            Me.kind = kind
            title = Path.GetFileNameWithoutExtension(fileName)
            Dim top As Feature = Nothing
            Dim owner As Feature = Nothing
            For Each line As String In File.ReadAllLines(fileName)
                Dim parts() As String = line.Trim().Split(New Char() {" "c}, 3)
                If parts(0) = "" OrElse parts(0).StartsWith("#") Then Continue For
                Dim name As String = If(parts.Length > 2, parts(2), "")
                Select Case parts(0)
                    Case "config" : configName = parts(1)
                    Case "feature" : top = New Feature(Me, parts(1), name, features) : owner = top
                    Case "sub" : owner = New Feature(Me, parts(1), name, top.SubFeatures)
                    Case "dim", "driven"
                        owner.Dimensions.Add(New DisplayDimension(New Dimension(owner, name, Double.Parse(parts(1), CultureInfo.InvariantCulture), parts(0) = "driven")))
                    Case Else : Throw New InvalidDataException(fileName & ": " & line)
                End Select
            Next
        End Sub

        ''' <summary>Every feature of the tree, sub-features after their feature.</summary>
        Friend Function AllFeatures() As IEnumerable(Of Feature)
            Return features.SelectMany(Function(f) {f}.Concat(f.SubFeatures))
        End Function

        Public Shadows Function [GetType]() As Integer
            Return kind
        End Function

        Public Function GetTitle() As String
            Return title
        End Function

        Public Function GetNext() As Object
            Dim i As Integer = app.Documents.IndexOf(Me) + 1
            Return If(i > 0 AndAlso i < app.Documents.Count, app.Documents(i), Nothing)
        End Function

        Public Function FirstFeature() As Object
            Return features.FirstOrDefault()
        End Function

        Public ReadOnly Property SelectionManager As Object
            Get
                Return selections
            End Get
        End Property

        Public ReadOnly Property Extension As ModelDocExtension
            Get
                Return New ModelDocExtension(Me, selections)
            End Get
        End Property

        Public ReadOnly Property ConfigurationManager As ConfigurationManager
            Get
                Return New ConfigurationManager(New Configuration(configName))
            End Get
        End Property

        Public Sub ClearSelection()
            selections.Clear()
        End Sub

        ''' <summary>The stand-in shows no feature for editing: there is nothing to activate.</summary>
        Public Sub ActivateSelectedFeature()
        End Sub

        Public Function EditRebuild3() As Boolean
            NeedsRebuild = False
            Return True
        End Function

        Friend MustOverride Sub RaiseDestroyNotify2()
    End Class

    Public Class PartDoc
        Inherits ModelDoc2
        Public Event DestroyNotify2(ByVal DestroyType As Integer)

        Friend Overrides Sub RaiseDestroyNotify2()
            RaiseEvent DestroyNotify2(0)
        End Sub
    End Class

    Public Class AssemblyDoc
        Inherits ModelDoc2
        Public Event DestroyNotify2(ByVal DestroyType As Integer)

        Friend Overrides Sub RaiseDestroyNotify2()
            RaiseEvent DestroyNotify2(0)
        End Sub
    End Class

    Public Class DrawingDoc
        Inherits ModelDoc2
        Public Event DestroyNotify2(ByVal DestroyType As Integer)

        Friend Overrides Sub RaiseDestroyNotify2()
            RaiseEvent DestroyNotify2(0)
        End Sub
    End Class

    Public Class ModelDocExtension
        Private ReadOnly doc As ModelDoc2
        Private ReadOnly selections As SelectionMgr

        Friend Sub New(ByVal doc As ModelDoc2, ByVal selections As SelectionMgr)
            Me.doc = doc
            Me.selections = selections
        End Sub

        ''' <param name="Type">BODYFEATURE or SKETCH: a feature or sub-feature of that name and kind;
        ''' DIMENSION: a dimension of that full name</param>
        Public Function SelectByID2(ByVal Name As String, ByVal Type As String, ByVal X As Double, ByVal Y As Double, ByVal Z As Double,
                                    ByVal Append As Boolean, ByVal Mark As Integer, ByVal Callout As Object, ByVal SelectOption As Integer) As Boolean
            Dim found As Object = Nothing
            Select Case Type
                Case "DIMENSION"
                    found = doc.AllFeatures().SelectMany(Function(f) f.Dimensions).FirstOrDefault(Function(d) d.GetDimension().FullName = Name)
                Case "BODYFEATURE", "SKETCH"
                    found = doc.AllFeatures().FirstOrDefault(Function(f) f.Name = Name AndAlso f.IsSketch = (Type = "SKETCH"))
            End Select
            If found Is Nothing Then Return False
            selections.Add(found, Mark, Append)
            Return True
        End Function

        ''' <summary>0 when the document is rebuilt, 2 when a changed dimension waits for a rebuild.</summary>
        Public ReadOnly Property NeedsRebuild2 As Integer
            Get
                Return If(doc.NeedsRebuild, 2, 0)
            End Get
        End Property
    End Class

    Public Class SelectionMgr
        Private ReadOnly items As New List(Of KeyValuePair(Of Object, Integer))

        Friend Sub Add(ByVal item As Object, ByVal mark As Integer, ByVal append As Boolean)
            If Not append Then items.Clear()
            items.Add(New KeyValuePair(Of Object, Integer)(item, mark))
        End Sub

        Friend Sub Clear()
            items.Clear()
        End Sub

        ''' <summary>The selected objects of that mark, or all of them for mark -1.</summary>
        Private Function Marked(ByVal mark As Integer) As List(Of Object)
            Return (From i In items Where mark = -1 OrElse i.Value = mark Select i.Key).ToList()
        End Function

        ''' <param name="Index">1 for the first selected object</param>
        Public Function GetSelectedObject6(ByVal Index As Integer, ByVal Mark As Integer) As Object
            Dim list As List(Of Object) = Marked(Mark)
            Return If(Index >= 1 AndAlso Index <= list.Count, list(Index - 1), Nothing)
        End Function

        Public Function GetSelectedObjectCount2(ByVal Mark As Integer) As Integer
            Return Marked(Mark).Count
        End Function
    End Class

    Public Class Feature
        Friend ReadOnly Doc As ModelDoc2
        Private ReadOnly typeName As String
        Private ReadOnly siblings As List(Of Feature)
        Friend ReadOnly SubFeatures As New List(Of Feature)
        Friend ReadOnly Dimensions As New List(Of DisplayDimension)
        Public Property Name As String

        Friend Sub New(ByVal doc As ModelDoc2, ByVal typeName As String, ByVal name As String, ByVal siblings As List(Of Feature))
            Me.Doc = doc
            Me.typeName = typeName
            Me.Name = name
            Me.siblings = siblings
            siblings.Add(Me)
        End Sub

        ''' <summary>Sketch type names end in ProfileFeature (ProfileFeature, 3DProfileFeature).</summary>
        Friend ReadOnly Property IsSketch As Boolean
            Get
                Return typeName.EndsWith("ProfileFeature")
            End Get
        End Property

        Public Function GetTypeName2() As String
            Return typeName
        End Function

        Public Function GetNextFeature() As Object
            Dim i As Integer = siblings.IndexOf(Me) + 1
            Return If(i < siblings.Count, siblings(i), Nothing)
        End Function

        Public Function GetFirstSubFeature() As Object
            Return SubFeatures.FirstOrDefault()
        End Function

        ''' <summary>A feature shows its own dimensions, then those of its sub-features.</summary>
        Private Function DisplayDimensions() As List(Of DisplayDimension)
            Return Dimensions.Concat(SubFeatures.SelectMany(Function(f) f.DisplayDimensions())).ToList()
        End Function

        Public Function GetFirstDisplayDimension() As Object
            Return DisplayDimensions().FirstOrDefault()
        End Function

        Public Function GetNextDisplayDimension(ByVal displayDim As Object) As Object
            Dim all As List(Of DisplayDimension) = DisplayDimensions()
            Dim i As Integer = all.IndexOf(displayDim) + 1
            Return If(i > 0 AndAlso i < all.Count, all(i), Nothing)
        End Function
    End Class

    Public Class DisplayDimension
        Private ReadOnly dimension As Dimension

        Friend Sub New(ByVal dimension As Dimension)
            Me.dimension = dimension
        End Sub

        Public Function GetDimension() As Dimension
            Return dimension
        End Function
    End Class

    Public Class Dimension
        Private ReadOnly owner As Feature
        Private ReadOnly driven As Boolean
        Public Property Name As String
        Public Property Value As Double

        Friend Sub New(ByVal owner As Feature, ByVal name As String, ByVal value As Double, ByVal driven As Boolean)
            Me.owner = owner
            Me.Name = name
            Me.Value = value
            Me.driven = driven
        End Sub

        ''' <summary>name@feature@document, such as D1@Boss-Extrude1@Part1.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return Name & "@" & owner.Name & "@" & owner.Doc.GetTitle()
            End Get
        End Property

        Public Function GetNameForSelection() As String
            Return FullName
        End Function

        ''' <summary>A stand-in document holds one configuration, so the value is set there whichever
        ''' configurations are named. Answers as swSetValueReturnStatus_e: 0 when set, 2 for a value that is
        ''' not above zero, 3 for a driven dimension.</summary>
        Public Function SetValue3(ByVal NewValue As Double, ByVal WhichConfigurations As Integer, ByVal Config_names As Object) As Integer
            If driven Then Return 3
            If NewValue <= 0 Then Return 2
            Value = NewValue
            owner.Doc.NeedsRebuild = True
            Return 0
        End Function
    End Class

    Public Class ConfigurationManager
        Public ReadOnly Property ActiveConfiguration As Configuration

        Friend Sub New(ByVal active As Configuration)
            ActiveConfiguration = active
        End Sub
    End Class

    Public Class Configuration
        Public ReadOnly Property Name As String

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>Command groups: AddCommandMgr names them, and nothing starts it.</summary>
    Public Interface ICommandManager
        Function GetGroupDataFromRegistry(ByVal UserID As Integer, ByRef IDs As Object) As Boolean
        Function CreateCommandGroup2(ByVal UserID As Integer, ByVal Title As String, ByVal ToolTip As String, ByVal Hint As String,
                                     ByVal Position As Integer, ByVal IgnorePreviousVersion As Boolean, ByRef Errors As Integer) As ICommandGroup
        Function RemoveCommandGroup(ByVal UserID As Integer) As Boolean
    End Interface

    Public Interface ICommandGroup
        Property LargeIconList As Object
        Property SmallIconList As Object
        Property LargeMainIcon As Object
        Property SmallMainIcon As Object
        Property HasToolbar As Boolean
        Property HasMenu As Boolean
        Function AddCommandItem2(ByVal Name As String, ByVal Position As Integer, ByVal HintString As String, ByVal ToolTip As String, ByVal ImageListIndex As Integer,
                                 ByVal CallbackFunction As String, ByVal EnableMethod As String, ByVal UserID As Integer, ByVal MenuTBOption As Integer) As Integer
        Function Activate() As Boolean
    End Interface

End Namespace
