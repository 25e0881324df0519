' Stand-in for the SolidWorks interop assemblies (SolidWorks.Interop.sldworks). SolidWorks itself
' is not rebuilt: this holds only the members that the add-in calls, enough for one part document
' with 2D and 3D sketches of lines, a selection and the relations added to a sketch.

Namespace SolidWorks.Interop.sldworks
    Public Class SldWorks
        Private ActiveModel As ModelDoc2
        Private Callbacks As Object
        ' Each menu item added: document type, text and callback name.
        Private ReadOnly MenuItems As New List(Of Tuple(Of Integer, String, String))

        Public ReadOnly Property ActiveDoc As Object
            Get
                Return ActiveModel
            End Get
        End Property

        ''' <summary>Makes a new part document the active document.</summary>
        Public Function NewPart() As Object
            ActiveModel = New ModelDoc2(swDocumentTypes_e.swDocPART)
            Return ActiveModel
        End Function

        Public Function SetAddinCallbackInfo2(ByVal ModuleHandle As Long, ByVal AddinCallbacks As Object, ByVal Cookie As Integer) As Boolean
            Callbacks = AddinCallbacks
            Return True
        End Function

        Public Function AddMenuItem5(ByVal DocumentType As Integer, ByVal Cookie As Integer, ByVal MenuItem As String, ByVal Position As Integer, _
                                     ByVal MenuCallback As String, ByVal MenuEnableMethod As String, ByVal HintString As String, ByVal ImageList As Object) As Integer
            MenuItems.Add(Tuple.Create(DocumentType, MenuItem, MenuCallback))
            Return MenuItems.Count - 1
        End Function

        Public Function RemoveMenu(ByVal DocType As Integer, ByVal MenuItemString As String, ByVal CallbackFcnAndModule As String) As Boolean
            Return MenuItems.RemoveAll(Function(m) m.Item1 = DocType AndAlso m.Item2 = MenuItemString) > 0
        End Function

        ''' <summary>
        ''' The host's part when the user picks a menu item: the callback that the item names for
        ''' the active document's type is called on the registered callback object.
        ''' </summary>
        Public Sub PickMenuItem(ByVal MenuItem As String)
            For Each m In MenuItems.FindAll(Function(i) i.Item1 = ActiveModel.GetType() AndAlso i.Item2 = MenuItem)
                CallByName(Callbacks, m.Item3, CallType.Method)
            Next
        End Sub
    End Class

    Public Class ModelDoc2
        Private ReadOnly DocType As Integer
        Private EditedSketch As Sketch
        Friend ReadOnly Selection As New List(Of Object)
        Public ReadOnly SelectionManager As Object
        Public ReadOnly SketchManager As SketchManager

        Friend Sub New(ByVal DocType As Integer)
            Me.DocType = DocType
            SelectionManager = New SelectionMgr(Me)
            SketchManager = New SketchManager(Me)
        End Sub

        Public Shadows Function [GetType]() As Integer
            Return DocType
        End Function

        ''' <summary>The sketch being edited, or Nothing.</summary>
        Public Function GetActiveSketch2() As Sketch
            Return EditedSketch
        End Function

        ''' <summary>Opens a new sketch for editing, or closes the one being edited.</summary>
        Friend Sub ToggleSketch(ByVal Is3D As Boolean)
            EditedSketch = If(EditedSketch Is Nothing, New Sketch(Me, Is3D), Nothing)
        End Sub

        Public Function CreateLine2(ByVal X1 As Double, ByVal Y1 As Double, ByVal Z1 As Double, _
                                    ByVal X2 As Double, ByVal Y2 As Double, ByVal Z2 As Double) As SketchSegment
            If EditedSketch Is Nothing Then Return Nothing
            Dim line As New SketchLine(EditedSketch, X1, Y1, X2, Y2)
            EditedSketch.Segments.Add(line)
            Return line
        End Function

        ''' <summary>
        ''' Adds the relation to the sketch being edited among the selected entities. A symmetric
        ''' relation needs a centerline, so nothing is added unless a construction line is selected.
        ''' </summary>
        Public Sub SketchAddConstraints(ByVal IdStr As String)
            If EditedSketch Is Nothing Then Exit Sub
            If Not Selection.Exists(Function(o) TypeOf o Is SketchSegment AndAlso CType(o, SketchSegment).ConstructionGeometry) Then Exit Sub
            EditedSketch.Relations.Add(Tuple.Create(IdStr, Selection.ToArray()))
        End Sub

        Friend Function SelectEntity(ByVal Entity As Object, ByVal Append As Boolean) As Boolean
            If Not Append Then Selection.Clear()
            Selection.Add(Entity)
            Return True
        End Function
    End Class

    Public Class SketchManager
        Private ReadOnly Doc As ModelDoc2

        Friend Sub New(ByVal Doc As ModelDoc2)
            Me.Doc = Doc
        End Sub

        Public Sub InsertSketch(ByVal UpdateEditRebuild As Boolean)
            Doc.ToggleSketch(False)
        End Sub

        Public Sub Insert3DSketch(ByVal UpdateEditRebuild As Boolean)
            Doc.ToggleSketch(True)
        End Sub
    End Class

    Public Class Sketch
        Friend ReadOnly Doc As ModelDoc2
        Private ReadOnly ThreeD As Boolean
        Friend ReadOnly Segments As New List(Of SketchSegment)
        ''' <summary>Each relation added: its name and the entities it holds.</summary>
        Public ReadOnly Relations As New List(Of Tuple(Of String, Object()))

        Friend Sub New(ByVal Doc As ModelDoc2, ByVal ThreeD As Boolean)
            Me.Doc = Doc
            Me.ThreeD = ThreeD
        End Sub

        Public Function Is3D() As Boolean
            Return ThreeD
        End Function

        Public Function GetSketchSegments() As SketchSegment()
            Return Segments.ToArray()
        End Function
    End Class

    Public Class SelectionMgr
        Private ReadOnly Doc As ModelDoc2

        Friend Sub New(ByVal Doc As ModelDoc2)
            Me.Doc = Doc
        End Sub

        Public Function GetSelectedObjectCount() As Integer
            Return Doc.Selection.Count
        End Function

        ''' <summary>1-based. A segment counts as external when it is not in the sketch being edited.</summary>
        Public Function GetSelectedObjectType2(ByVal Index As Integer) As Integer
            Dim entity As Object = Doc.Selection(Index - 1)
            If TypeOf entity Is SketchPoint Then Return swSelectType_e.swSelSKETCHPOINTS
            If CType(entity, SketchSegment).Sketch Is Doc.GetActiveSketch2() Then Return swSelectType_e.swSelSKETCHSEGS
            Return swSelectType_e.swSelEXTSKETCHSEGS
        End Function

        Public Function GetSelectedObject5(ByVal Index As Integer) As Object
            Return Doc.Selection(Index - 1)
        End Function
    End Class

    Public Class SelectData
    End Class

    Public MustInherit Class SketchSegment
        Friend ReadOnly Sketch As Sketch
        Public ConstructionGeometry As Boolean

        Protected Sub New(ByVal Sketch As Sketch)
            Me.Sketch = Sketch
        End Sub

        ''' <summary>A swSketchSegments_e value.</summary>
        Public Shadows MustOverride Function [GetType]() As Integer

        Public Function Select4(ByVal Append As Boolean, ByVal Data As SelectData) As Boolean
            Return Sketch.Doc.SelectEntity(Me, Append)
        End Function
    End Class

    Public Class SketchLine
        Inherits SketchSegment
        Private ReadOnly StartPoint As SketchPoint
        Private ReadOnly EndPoint As SketchPoint

        Friend Sub New(ByVal Sketch As Sketch, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double)
            MyBase.New(Sketch)
            StartPoint = New SketchPoint(Sketch, X1, Y1)
            EndPoint = New SketchPoint(Sketch, X2, Y2)
        End Sub

        Public Overrides Function [GetType]() As Integer
            Return swSketchSegments_e.swSketchLINE
        End Function

        Public Function GetStartPoint2() As SketchPoint
            Return StartPoint
        End Function

        Public Function GetEndPoint2() As SketchPoint
            Return EndPoint
        End Function
    End Class

    Public Class SketchPoint
        Private ReadOnly Sketch As Sketch
        Public ReadOnly X As Double
        Public ReadOnly Y As Double

        Friend Sub New(ByVal Sketch As Sketch, ByVal X As Double, ByVal Y As Double)
            Me.Sketch = Sketch
            Me.X = X
            Me.Y = Y
        End Sub

        Public Function Select4(ByVal Append As Boolean, ByVal Data As SelectData) As Boolean
            Return Sketch.Doc.SelectEntity(Me, Append)
        End Function
    End Class
End Namespace
