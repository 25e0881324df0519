''' <summary>
''' Plays the host on the SolidWorks stand-in: connects the add-in, draws and selects the lines
''' given as x1,y1,x2,y2 in meters in a new 2D sketch (a 3D sketch with --3d), picks the add-in's
''' menu item, then prints the sketch's segments and relations.
''' </summary>
Module Program
    Private Function Num(ByVal v As Double) As String
        Return (v + 0.0).ToString("0.######", CultureInfo.InvariantCulture)
    End Function

    Sub Main(ByVal args() As String)
        Dim sw As New SldWorks
        Dim addin As New SelvoFen.SWBisectorAddin
        addin.ConnectToSW(sw, 1)
        Dim doc As ModelDoc2 = sw.NewPart()
        If args.Contains("--3d") Then doc.SketchManager.Insert3DSketch(True) Else doc.SketchManager.InsertSketch(True)
        For Each arg As String In args.Where(Function(a) a <> "--3d")
            Dim v() As Double = arg.Split(","c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()
            doc.CreateLine2(v(0), v(1), 0, v(2), v(3), 0).Select4(True, Nothing)
        Next
        sw.PickMenuItem("二等分線作成")

        Dim sketch As Sketch = doc.GetActiveSketch2()
        Dim segs() As SketchSegment = sketch.GetSketchSegments()
        For i As Integer = 0 To segs.Length - 1
            Dim line As SketchLine = segs(i)
            Console.WriteLine("line {0}: ({1},{2})-({3},{4}){5}", i + 1, Num(line.GetStartPoint2().X), Num(line.GetStartPoint2().Y),
                              Num(line.GetEndPoint2().X), Num(line.GetEndPoint2().Y), If(line.ConstructionGeometry, " construction", ""))
        Next
        For Each relation In sketch.Relations
            Console.WriteLine("{0}: lines {1}", relation.Item1, String.Join(", ", relation.Item2.Select(Function(e) Array.IndexOf(segs, e) + 1)))
        Next
        addin.DisconnectFromSW()
    End Sub
End Module
