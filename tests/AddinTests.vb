''' <summary>Runs the add-in as SolidWorks would, on the stand-in.</summary>
Public Class AddinTests
    ''' <summary>Connects the add-in to a new host and opens a new part document.</summary>
    Private Shared Function NewPart(ByRef sw As SldWorks) As ModelDoc2
        sw = New SldWorks
        ' ConnectToSW stores this host and adds the menu item for part, assembly and drawing
        ' documents, so that PickMenuItem on the part made next finds an item for the part type
        ' and calls OnCreateBisector.
        Call New SWBisectorAddin().ConnectToSW(sw, 1)
        Return sw.NewPart()
    End Function

    ''' <summary>Selects two lines sharing the end (0,0) in a 2D sketch and picks the menu item.</summary>
    Private Shared Function BisectTwoLines() As Sketch
        ' The host comes back through NewPart's ByRef argument because the menu pick has to go
        ' through the same SldWorks object that holds the menu items and the callback object.
        Dim sw As SldWorks = Nothing
        Dim doc As ModelDoc2 = NewPart(sw)
        doc.SketchManager.InsertSketch(True)
        doc.CreateLine2(0, 0, 0, 0.02, 0, 0).Select4(False, Nothing)
        doc.CreateLine2(0, 0, 0, 0, 0.01, 0).Select4(True, Nothing)
        sw.PickMenuItem("二等分線作成")
        Return doc.GetActiveSketch2()
    End Function

    <Fact>
    Public Sub MenuPickDrawsTheBisectorWithASymmetricRelation()
        Dim sketch As Sketch = BisectTwoLines()
        Dim segs() As SketchSegment = sketch.GetSketchSegments()
        ' The two drawn lines come first in the segment list, so the bisector is the third; its
        ' far end lies at 0.02/3 m, about 6.667 mm, on the 45 degree line between them.
        Assert.Equal(3, segs.Length)
        Dim bisector As SketchLine = segs(2)
        Assert.Equal(0, bisector.GetStartPoint2().X, 9)
        Assert.Equal(0, bisector.GetStartPoint2().Y, 9)
        Assert.Equal(0.02 / 3, bisector.GetEndPoint2().X, 9)
        Assert.Equal(0.02 / 3, bisector.GetEndPoint2().Y, 9)
        Assert.False(bisector.ConstructionGeometry)
        ' SketchAddConstraints adds a relation only while a construction line is selected, so this
        ' single relation shows that a selected segment was construction at that moment, while the
        ' bisector is ordinary geometry by the end; the relation lists the bisector before the two
        ' lines.
        Dim relation = Assert.Single(sketch.Relations)
        Assert.Equal("sgSYMMETRIC", relation.Item1)
        Assert.Equal(New Object() {segs(2), segs(0), segs(1)}, relation.Item2)
    End Sub

    ' de-DE formats numbers with a decimal comma; the rows must still use a decimal point.
    <Theory>
    <InlineData("1", True, "")>
    <InlineData("1", True, "de-DE")>
    <InlineData("0", False, "")>
    Public Sub DebugSettingWritesTheDrawnSegmentsInMillimeters(ByVal debug As String, ByVal written As Boolean, ByVal culture As String)
        Dim csv As String = IO.Path.GetTempPath() & "Pririmex_SWBisector.csv"
        Dim userCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        IO.File.Delete(csv)
        ' The Debug value goes to Visual Basic's per-user application settings; the rows with "1"
        ' expect the CSV and the row with "0" expects none.
        SaveSetting("Pririmex_SWBisector", "settings", "Debug", debug)
        ' An empty culture name gives the invariant culture; the Finally puts the user's culture
        ' back even if the menu pick throws, so de-DE can't leak into later tests.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(culture)
        Try
            BisectTwoLines()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = userCulture
        End Try
        Assert.Equal(written, IO.File.Exists(csv))
        If Not written Then Exit Sub
        Dim row As String = Assert.Single(IO.File.ReadAllLines(csv))
        Dim mm() As Double = row.Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
        ' The bisector's end at 0.02/3 m is 6.667 mm after rounding to 3 places; with a decimal
        ' comma, the row would split into more than four fields and fail this comparison.
        Assert.Equal({0, 0, 6.667, 6.667}, mm.Select(Function(v) Math.Round(v, 3)))
    End Sub

    <Theory>
    <InlineData("nothing selected", "図形が選択されていません")>
    <InlineData("one line", "現在の選択要素では二等分線が作成できません")>
    <InlineData("three lines", "現在の選択要素では二等分線が作成できません")>
    <InlineData("no sketch being edited", "スケッチ編集状態で実行してください")>
    <InlineData("3D sketch", "3Dスケッチでは二等分線が作成できません")>
    <InlineData("a point", "選択された要素に点が含まれています")>
    <InlineData("a line of another sketch", "編集中のスケッチではない図形が含まれています ")>
    Public Sub GetSketchLinesRefusesBadSelections(ByVal selection As String, ByVal expected As String)
        Dim sw As SldWorks = Nothing
        Dim doc As ModelDoc2 = NewPart(sw)
        If selection = "3D sketch" Then doc.SketchManager.Insert3DSketch(True) Else doc.SketchManager.InsertSketch(True)
        Dim a As SketchLine = doc.CreateLine2(0, 0, 0, 0.02, 0, 0)
        Dim b As SketchLine = doc.CreateLine2(0, 0, 0, 0, 0.01, 0)
        Select Case selection
            Case "one line"
                a.Select4(False, Nothing)
            Case "three lines"
                a.Select4(False, Nothing)
                b.Select4(True, Nothing)
                doc.CreateLine2(0, 0, 0, 0.01, 0.01, 0).Select4(True, Nothing)
            Case "a point"
                a.Select4(False, Nothing)
                b.GetEndPoint2().Select4(True, Nothing)
            Case "a line of another sketch"
                a.Select4(False, Nothing)
                ' The first call closes the open sketch and the second opens a fresh one, so line
                ' a belongs to a sketch no longer being edited and GetSelectedObjectType2 reports
                ' it as an external segment.
                doc.SketchManager.InsertSketch(True)
                doc.SketchManager.InsertSketch(True)
                doc.CreateLine2(0, 0, 0, 0, 0.01, 0).Select4(True, Nothing)
            Case "no sketch being edited", "3D sketch"
                a.Select4(False, Nothing)
                b.Select4(True, Nothing)
                ' Closing the sketch after selecting keeps the selection but makes
                ' GetActiveSketch2 return Nothing.
                If selection = "no sketch being edited" Then doc.SketchManager.InsertSketch(True)
        End Select
        Dim selMgr As SelectionMgr = doc.SelectionManager
        Dim segs() As SketchSegment = Nothing
        Dim errMsg As String = ""
        ' segs and errMsg are filled through the arguments; each row expects a refusal, so only
        ' the message is checked.
        GetSketchLines(selMgr, selMgr.GetSelectedObjectCount(), doc.GetType(), segs, errMsg)
        Assert.Equal(expected, errMsg)
    End Sub
End Class
