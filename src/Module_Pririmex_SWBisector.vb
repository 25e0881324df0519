Imports System.Text
Imports System.IO
Imports SldWorks = SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Module Module_Pririmex_SWBisector
    '２直線に挟まれた領域の動径ベクトル(bisector)(表示用角度範囲1度)を作る

    '共通の定数
    Public Const DST1 As Double = 0.000001
    Public Const DST2 As Double = 0.00000001     ' この距離以下は同じ点とみなす
    Public Const DST_CreateLine As Double = 0.0001  'm
    Public Const Minimum_Length As Double = 5     '５mm

    Friend DlgTitle As String = ""

    ''' <summary>
    ''' Runs one bisector job on swModel. After the selection manager is found, every early exit
    ''' shows its reason in a message box, except when Getbisector returns Nothing. Segments are
    ''' created and constrained one at a time, so a failure part-way through leaves the earlier
    ''' segments in the sketch. The Finally block runs on every exit path, including Exit Sub inside
    ''' the inner Try blocks.
    ''' </summary>
    Sub CreateBisector(ByVal swModel As SldWorks.ModelDoc2)
        Dim swSelMgr As SolidWorks.Interop.sldworks.SelectionMgr = Nothing
        Dim swSketchMgr As SldWorks.SketchManager = Nothing
        Dim selCount As Integer
        Dim swSketchSeg2 As SldWorks.SketchSegment = Nothing
        Dim selArray() As SldWorks.SketchSegment = Nothing
        Dim docType As Integer
        'LではじまるSketchオブジェクトは選択要素その全てを格納する配列。
        Dim Lsketchlines() As SldWorks.SketchLine
        Dim errMsg As String = ""
        Dim swSketchLine As SldWorks.SketchLine
        ' There is one slot per selected line. When GetSketchLines leaves errMsg empty it has
        ' returned exactly two lines, because it rejects any selection count other than two before
        ' it collects anything.
        Dim LswStapts(1) As SldWorks.SketchPoint
        Dim LswEndPts(1) As SldWorks.SketchPoint
        Dim Pattern As Integer
        Dim Rlines() As Point2Class
        Dim Line_1 As New Point2Class
        Dim Line_2 As New Point2Class
        Dim intp As New Point3DClass

        Try
            docType = swModel.GetType

            swSelMgr = TryCast(swModel.SelectionManager, SolidWorks.Interop.sldworks.SelectionMgr)

            ' With no selection manager there is nothing to read, and the sub ends without a
            ' message.
            If swSelMgr Is Nothing Then Exit Sub

            selCount = swSelMgr.GetSelectedObjectCount
            ' Through the ByRef selArray, GetSketchLines also returns the same selections as
            ' SketchSegment objects, in matching order. selArray is needed later to reselect the
            ' two lines for the symmetric relation.
            Lsketchlines = GetSketchLines(swSelMgr, selCount, docType, selArray, errMsg)

            ' A non-empty message means the selection was rejected. The returned array is ignored
            ' in that case, because it can hold fewer than two lines.
            If errMsg <> "" Then
                MessageBox.Show(errMsg, DlgTitle, MessageBoxButtons.OK)
                Exit Sub
            End If

            For i As Integer = 0 To Lsketchlines.Length - 1
                swSketchLine = Lsketchlines(i)
                LswStapts(i) = swSketchLine.GetStartPoint2
                LswEndPts(i) = swSketchLine.GetEndPoint2
            Next i

            Dim Rline_1 As Point2Class = Nothing
            Dim Rline_2 As Point2Class = Nothing
            Dim BiVector() As Point2Class = Nothing
            ' Only X and Y are copied. Z is dropped, which is safe to do because GetSketchLines
            ' refuses 3D sketches. Values stay in the sketch's meter units throughout the geometry
            ' code.
            Line_1.x1 = LswStapts(0).X
            Line_1.y1 = LswStapts(0).Y
            Line_1.x2 = LswEndPts(0).X
            Line_1.y2 = LswEndPts(0).Y
            Line_2.x1 = LswStapts(1).X
            Line_2.y1 = LswStapts(1).Y
            Line_2.x2 = LswEndPts(1).X
            Line_2.y2 = LswEndPts(1).Y

            ' PresetLine returns reordered copies of the two lines and sets intp (the intersection
            ' of their infinite lines) and Pattern through ByRef. It returns Nothing only when
            ' Interp_lin_lin2 reports -5, meaning both lie on one line, which is the collinear
            ' case reported here.
            Rlines = PresetLine(Line_1, Line_2, intp, Pattern)
            If Rlines Is Nothing Then
                MessageBox.Show("選択した2直線が同一直線上にあります", DlgTitle, MessageBoxButtons.OK)
                Exit Sub
            End If

            Rline_1 = New Point2Class
            Rline_2 = New Point2Class
            Rline_1.x1 = Rlines(0).x1
            Rline_1.y1 = Rlines(0).y1
            Rline_1.x2 = Rlines(0).x2
            Rline_1.y2 = Rlines(0).y2
            Rline_2.x1 = Rlines(1).x1
            Rline_2.y1 = Rlines(1).y1
            Rline_2.x2 = Rlines(1).x2
            Rline_2.y2 = Rlines(1).y2

            ' Nothing here means no pattern routine produced a segment, and the run ends without a
            ' message.
            BiVector = Getbisector(Rline_1, Rline_2, intp, Pattern)
            If BiVector Is Nothing Then
                Exit Sub
            End If
            ' When the debug setting is on, the segments are written before any sketch change, so
            ' the file shows the computed geometry even if creation fails afterwards.
            WriteTempFile(BiVector)
            swSketchMgr = swModel.SketchManager
            For i As Integer = 0 To BiVector.Length - 1

                Try
                    ' ModelDoc2.CreateLine2 adds the line to the active sketch, here at z = 0. An
                    ' exception and a Nothing result both end the run with the same message.
                    swSketchSeg2 = swModel.CreateLine2(BiVector(i).x1, BiVector(i).y1, 0.0#, BiVector(i).x2, BiVector(i).y2, 0.0#)
                Catch ex As Exception
                    MessageBox.Show("二等分線作成ツールに失敗しました", DlgTitle, MessageBoxButtons.OK)
                    Exit Sub
                End Try
                If swSketchSeg2 Is Nothing Then
                    MessageBox.Show("二等分線作成ツールに失敗しました", DlgTitle, MessageBoxButtons.OK)
                    Exit Sub
                End If
                If swSketchSeg2 IsNot Nothing Then
                    Try
                        ' A symmetric relation in a SolidWorks sketch is taken about a centerline,
                        ' so the new segment is made construction geometry first. If that fails,
                        ' the run stops before any relation is attempted.
                        swSketchSeg2.ConstructionGeometry = True
                    Catch ex As Exception
                        MessageBox.Show("作図線に変更に失敗しました", DlgTitle, MessageBoxButtons.OK)
                        Exit Sub
                    End Try
                    Dim selData As SldWorks.SelectData = Nothing
                    ' Select4 with Append False clears the selection and picks the new segment.
                    ' The two original segments are then appended, giving the centerline plus two
                    ' entities that sgSYMMETRIC needs. selData stays Nothing.
                    swSketchSeg2.Select4(False, selData)
                    selArray(0).Select4(True, selData)
                    selArray(1).Select4(True, selData)
                    Try
                        ' A failed relation only shows a message. The loop goes on, and the
                        ' segment is still switched back to a normal line below.
                        swModel.SketchAddConstraints("sgSYMMETRIC")
                    Catch ex As Exception
                        MessageBox.Show("対称拘束を付けるのに失敗しました", DlgTitle, MessageBoxButtons.OK)
                    End Try
                    Try
                        ' With the relation in place, the segment becomes an ordinary sketch line
                        ' again. A failure here shows the exception text and stops the loop.
                        swSketchSeg2.ConstructionGeometry = False
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, DlgTitle, MessageBoxButtons.OK)
                        Exit Sub
                    End Try
                End If
            Next

        Finally
            ' Each held reference is checked with IsComObject before ReleaseComObject, so Nothing
            ' and plain .NET objects are skipped. selArray entries are set to Nothing after
            ' release.
            If swSketchSeg2 IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(swSketchSeg2) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(swSketchSeg2)
                swSketchSeg2 = Nothing
            End If
            If selArray IsNot Nothing Then
                For i As Integer = 0 To selArray.Length - 1
                    If selArray(i) IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(selArray(i)) Then
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(selArray(i))
                        selArray(i) = Nothing
                    End If
                Next i
            End If
            If swSketchMgr IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(swSketchMgr) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(swSketchMgr)
                swSketchMgr = Nothing
            End If
            If swSelMgr IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(swSelMgr) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(swSelMgr)
                swSelMgr = Nothing
            End If
        End Try
    End Sub

    '選択された直線群から二等分線を作る。
    Public Function Getbisector(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class, ByVal pa1 As Point3DClass, ByVal Pattern As Integer) As Point2Class()
        Dim C1 As Point2Class = Nothing
        Dim BiPoint() As Point2Class

        ' Patterns 1, 2 and 4 give one segment, wrapped here in a one-element array. Patterns 3, 5
        ' and 6 return arrays of four, two and two segments. Any other value, including 0, gives
        ' Nothing, which CheckSmallLine2 hands back unchanged.
        Select Case Pattern
            Case 1
                C1 = Getbisector_1(lin1, lin2, pa1)
                ReDim BiPoint(0)
                BiPoint(0) = C1
            Case 2
                C1 = Getbisector_2(lin1, lin2)
                ReDim BiPoint(0)
                BiPoint(0) = C1
            Case 3
                BiPoint = Getbisector_3(lin1, lin2, pa1)
            Case 4
                C1 = Getbisector_4(lin1, lin2, pa1)
                ReDim BiPoint(0)
                BiPoint(0) = C1
            Case 5
                BiPoint = Getbisector_5(lin1, lin2, pa1)
            Case 6
                BiPoint = Getbisector_6(lin1, lin2, pa1)
            Case Else
                BiPoint = Nothing
        End Select


        ' The length check is applied the same way to every pattern and returns a new array, from
        ' which Nothing elements are dropped.
        BiPoint = CheckSmallLine2(BiPoint)

        Return BiPoint

    End Function

    ''' <summary>
    ''' Returns a new array in input order, with one entry per element that is not Nothing. Long
    ''' segments pass through as the same objects, while short ones are replaced by new objects, so
    ''' the inputs are not changed. If every element is Nothing, the result is Nothing.
    ''' </summary>
    Public Function CheckSmallLine2(ByVal PTArray() As Point2Class) As Point2Class()
        Dim S_num As Integer = -1
        Dim ret() As Point2Class = Nothing
        Dim K2L As New Point3DClass
        Dim LE As New Point3DClass
        Dim UVEC As Point3DClass

        If PTArray Is Nothing Then Return Nothing

        For i As Integer = 0 To PTArray.Length - 1
            If PTArray(i) Is Nothing Then Continue For
            ' Sketch coordinates are meters, so Minimum_Length × 0.001 is 0.005 m. A segment of
            ' 5 mm or less, including exactly 5 mm, is rebuilt from its start point to 5 mm in the
            ' same direction. Example: (0,0)-(0.002,0) becomes (0,0)-(0.005,0).
            If Math.Sqrt((PTArray(i).x1 - PTArray(i).x2) ^ 2 + (PTArray(i).y1 - PTArray(i).y2) ^ 2) <= Minimum_Length * 0.001 Then
                '短い
                K2L.x = PTArray(i).x2 - PTArray(i).x1
                K2L.y = PTArray(i).y2 - PTArray(i).y1
                ' UnitVec returns (0,0) for a segment shorter than DST1, so such a segment stays a
                ' single point instead of being stretched to 5 mm.
                UVEC = UnitVec(K2L)
                LE.x = PTArray(i).x1 + UVEC.x * Minimum_Length * 0.001
                LE.y = PTArray(i).y1 + UVEC.y * Minimum_Length * 0.001
                Dim SA As New Point2Class
                SA.x1 = PTArray(i).x1
                SA.y1 = PTArray(i).y1
                SA.x2 = LE.x
                SA.y2 = LE.y

                S_num += 1
                ReDim Preserve ret(S_num)
                ret(S_num) = SA
                SA = Nothing
            Else
                S_num += 1
                ReDim Preserve ret(S_num)
                ret(S_num) = PTArray(i)
            End If
        Next

        If S_num = -1 Then ret = Nothing
        Return ret

    End Function

    ''' <summary>
    ''' Pattern 1: both lines start at the shared point pa1, and x2 is each far end. The vector to
    ''' lin1's far end is turned by half the angle toward lin2, and the line through pa1 in that
    ''' direction is cut with the chord joining the far ends. Example: pa1 (0,0), far ends (1,0) and
    ''' (0,1). The angle is π/2 and the cross product is 1 &gt; 0, so the turn is +π/4, giving
    ''' direction (0.707,0.707). That line meets the chord y = 1 − x at (0.5,0.5), so the result is
    ''' (0,0)-(0.5,0.5).
    ''' </summary>
    Public Function Getbisector_1(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class, ByVal pa1 As Point3DClass) As Point2Class
        '共通の起点同士
        '求める角度範囲の動径ベクトルを描く

        '内積求めるangle求めるdegree
        Dim dot_p As Double
        Dim lin1_va As Double
        Dim lin1_vb As Double
        Dim lin2_va As Double
        Dim lin2_vb As Double
        Dim lin1_vnorm As Double
        Dim lin2_vnorm As Double
        Dim angleBA As Double
        Dim degBA As Double
        Dim angle As Double
        Dim deg As Double
        Dim cross_p As Double

        lin1_va = lin1.x2 - pa1.x
        lin1_vb = lin1.y2 - pa1.y
        lin2_va = lin2.x2 - pa1.x
        lin2_vb = lin2.y2 - pa1.y
        dot_p = GetDot_product(lin1_va, lin1_vb, lin2_va, lin2_vb)
        lin1_vnorm = Math.Sqrt(lin1_va ^ 2 + lin1_vb ^ 2)
        lin2_vnorm = Math.Sqrt(lin2_va ^ 2 + lin2_vb ^ 2)
        ' Acos gives the unsigned angle from 0 to π, and the sign of the cross product below sets
        ' the turning sense. Positive means lin2's arm is counterclockwise of lin1's, so the turn
        ' is +half; otherwise it is −half. When the arms are opposite (cross product 0, angle π),
        ' the −π/2 turn is still perpendicular to both.
        angleBA = Math.Acos(dot_p / (lin1_vnorm * lin2_vnorm))
        degBA = angleBA / Math.PI
        '外積
        cross_p = GetCross_Product(lin1_va, lin1_vb, lin2_va, lin2_vb)
        '外積が正の場合lin2がlin1の反時計回り。負の時lin1->lin2で時計回り、外積が0の時はlin1とlin2が平行。
        If cross_p > 0 Then
            angle = angleBA * 0.5
            deg = angle / Math.PI
        Else
            angle = angleBA * (-0.5)
            deg = angle / Math.PI
        End If

        Dim x As Double
        Dim y As Double
        ' This is the standard 2D rotation of lin1's arm vector by angle. Adding pa1 moves the tip
        ' back into sketch coordinates. The tip only fixes a second point on the bisector line.
        x = lin1_va * Math.Cos(angle) - lin1_vb * Math.Sin(angle)
        y = lin1_va * Math.Sin(angle) + lin1_vb * Math.Cos(angle)
        Dim rot_x As Double = x + pa1.x
        Dim rot_y As Double = y + pa1.y

        Dim rot_line As New Point2Class
        rot_line.x1 = pa1.x
        rot_line.y1 = pa1.y
        rot_line.x2 = rot_x
        rot_line.y2 = rot_y
        ' The chord joining the two far ends sets where the bisector stops, so the segment stays
        ' inside the region between the lines.
        Dim seiten As Point2Class = New Point2Class
        seiten.x1 = lin1.x2
        seiten.y1 = lin1.y2
        seiten.x2 = lin2.x2
        seiten.y2 = lin2.y2
        ' Interp_lin_lin intersects whole lines, so the result is where the bisector line crosses
        ' the chord, even though the turned tip is not on the chord.
        Dim INTP As Point3DClass = Interp_lin_lin(rot_line, seiten)

        Dim bise As New Point2Class
        bise.x1 = pa1.x
        bise.y1 = pa1.y
        bise.x2 = INTP.x
        bise.y2 = INTP.y

        Getbisector_1 = bise

    End Function

    ''' <summary>
    ''' Used for Pattern 2, which PresetLine sets only when the two directions are equal or opposite
    ''' within DST1. No intersection point is needed here.
    ''' </summary>
    Public Function Getbisector_2(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class) As Point2Class
        Dim lin1_P1(1) As Double
        Dim lin2_P2(1) As Double
        '平行の時つくる
        ' The result joins the midpoint of the two starts to the midpoint of the two ends. It
        ' therefore needs lin2's start to face lin1's start. Example: (0,0)-(1,0) and
        ' (0,0.2)-(1,0.2) give (0,0.1)-(1,0.1).
        lin1_P1(0) = (lin1.x1 + lin2.x1) / 2
        lin1_P1(1) = (lin1.y1 + lin2.y1) / 2
        lin2_P2(0) = (lin1.x2 + lin2.x2) / 2
        lin2_P2(1) = (lin1.y2 + lin2.y2) / 2
        Getbisector_2 = New Point2Class
        Getbisector_2.x1 = lin1_P1(0)
        Getbisector_2.y1 = lin1_P1(1)
        Getbisector_2.x2 = lin2_P2(0)
        Getbisector_2.y2 = lin2_P2(1)

    End Function

    ''' <summary>
    ''' Pattern 4: pa1, the lines' intersection, lies outside both segments, so the result does not
    ''' start there. Arms run to each line's end farther from pa1, and the bisector line is built as
    ''' in Getbisector_1. It is then cut by the near-end chord (x1 to x1) and the far-end chord (x2
    ''' to x2); PresetLine puts near ends first. Example: pa1 (0,0), lin1 (1,0)-(3,0), lin2
    ''' (0,1)-(0,3). The line y = x meets the chords at (0.5,0.5) and (1.5,1.5), and those points
    ''' form the segment.
    ''' </summary>
    Public Function Getbisector_4(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class, ByVal pa1 As Point3DClass) As Point2Class
        '共通端点
        '求める角度範囲の動径ベクトルを描く

        '内積求めるangle求めるdegree
        Dim dot_p As Double
        Dim lin1_va As Double
        Dim lin1_vb As Double
        Dim lin1_vnorm As Double
        Dim lin2_va As Double
        Dim lin2_vb As Double
        Dim lin2_vnorm As Double
        Dim angleBA As Double
        Dim degBA As Double
        Dim angle As Double
        Dim deg As Double
        Dim cross_p As Double
        Dim p_kyori1 As Double
        Dim p_kyori2 As Double
        Dim p_kyori1x As Double
        Dim p_kyori1y As Double
        Dim p_kyori2x As Double
        Dim p_kyori2y As Double

        ' For each line, the end farther from pa1 defines the arm. On equal distances the x2 end
        ' is used.
        p_kyori1x = lin1.x1 - pa1.x
        p_kyori1y = lin1.y1 - pa1.y
        p_kyori1 = Math.Sqrt(p_kyori1x ^ 2 + p_kyori1y ^ 2)
        p_kyori2x = lin1.x2 - pa1.x
        p_kyori2y = lin1.y2 - pa1.y
        p_kyori2 = Math.Sqrt(p_kyori2x ^ 2 + p_kyori2y ^ 2)
        If p_kyori1 > p_kyori2 Then
            lin1_va = p_kyori1x
            lin1_vb = p_kyori1y
        Else
            lin1_va = p_kyori2x
            lin1_vb = p_kyori2y
        End If

        p_kyori1x = lin2.x1 - pa1.x
        p_kyori1y = lin2.y1 - pa1.y
        p_kyori1 = Math.Sqrt(p_kyori1x ^ 2 + p_kyori1y ^ 2)
        p_kyori2x = lin2.x2 - pa1.x
        p_kyori2y = lin2.y2 - pa1.y
        p_kyori2 = Math.Sqrt(p_kyori2x ^ 2 + p_kyori2y ^ 2)
        If p_kyori1 > p_kyori2 Then
            lin2_va = p_kyori1x
            lin2_vb = p_kyori1y
        Else
            lin2_va = p_kyori2x
            lin2_vb = p_kyori2y
        End If
        dot_p = GetDot_product(lin1_va, lin1_vb, lin2_va, lin2_vb)

        lin1_vnorm = Math.Sqrt(lin1_va ^ 2 + lin1_vb ^ 2)
        lin2_vnorm = Math.Sqrt(lin2_va ^ 2 + lin2_vb ^ 2)
        angleBA = Math.Acos(dot_p / (lin1_vnorm * lin2_vnorm))
        degBA = angleBA / Math.PI
        '外積
        cross_p = GetCross_Product(lin1_va, lin1_vb, lin2_va, lin2_vb)
        '外積が正の場合lin2がlin1の反時計回り。負の時lin1->lin2で時計回り、外積が0の時はlin1とlin2が平行。
        If cross_p > 0 Then
            angle = angleBA * 0.5
            deg = angle / Math.PI
        Else
            angle = angleBA * (-0.5)
            deg = angle / Math.PI
        End If

        Dim x As Double
        Dim y As Double
        x = lin1_va * Math.Cos(angle) - lin1_vb * Math.Sin(angle)
        y = lin1_va * Math.Sin(angle) + lin1_vb * Math.Cos(angle)
        Dim rot_x As Double = x + pa1.x
        Dim rot_y As Double = y + pa1.y

        Dim rot_line As New Point2Class
        rot_line.x1 = pa1.x
        rot_line.y1 = pa1.y
        rot_line.x2 = rot_x
        rot_line.y2 = rot_y

        Dim seiten1 As New Point2Class
        seiten1.x1 = lin1.x1
        seiten1.y1 = lin1.y1
        seiten1.x2 = lin2.x1
        seiten1.y2 = lin2.y1
        Dim seiten2 As New Point2Class
        seiten2.x1 = lin1.x2
        seiten2.y1 = lin1.y2
        seiten2.x2 = lin2.x2
        seiten2.y2 = lin2.y2
        Dim INTP1 As Point3DClass = Interp_lin_lin(rot_line, seiten1)
        Dim INTP2 As Point3DClass = Interp_lin_lin(rot_line, seiten2)

        Dim bise As New Point2Class
        bise.x1 = INTP1.x
        bise.y1 = INTP1.y
        bise.x2 = INTP2.x
        bise.y2 = INTP2.y

        Getbisector_4 = bise

    End Function


    ''' <summary>
    ''' Pattern 3: the segments cross strictly inside both. Flag0 picks one of the two bisector
    ''' lines through the crossing: 0 for the angle between the far arms, 1 for its supplement.
    ''' Flag1 picks the start-side or end-side chord, giving two half-lines on each bisector.
    ''' Example: lin1 (-1,0)-(2,0), lin2 (0,-1)-(0,2), pa1 (0,0). The four calls give
    ''' (0,0)-(-0.5,-0.5), (0,0)-(1,1), (0,0)-(0.667,-0.667) and (0,0)-(-0.667,0.667).
    ''' </summary>
    Public Function Getbisector_3(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class, ByVal pa1 As Point3DClass) As Point2Class()
        Dim biseA() As Point2Class = {Getbisector_30(lin1, lin2, pa1, 0, 0), _
                                        Getbisector_30(lin1, lin2, pa1, 0, 1), _
                                        Getbisector_30(lin1, lin2, pa1, 1, 0), _
                                        Getbisector_30(lin1, lin2, pa1, 1, 1)}

        Getbisector_3 = biseA
    End Function

    ''' <summary>
    ''' Pattern 5: lin1 ends at pa1, which lies strictly inside lin2. Flag0 0 bisects the angle
    ''' between lin1 and lin2's x1 arm, which PresetLine makes the arm to the end farther from pa1.
    ''' Flag0 1 bisects the angle with the other arm. Example: lin1 (0,0)-(0,1), lin2 (-2,0)-(1,0),
    ''' pa1 (0,0). The results are (0,0)-(-0.667,0.667) and (0,0)-(0.5,0.5).
    ''' </summary>
    Public Function Getbisector_5(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class, ByVal pa1 As Point3DClass) As Point2Class()

        Dim biseA() As Point2Class = {Getbisector_51(lin1, lin2, pa1, 0), _
                                        Getbisector_51(lin1, lin2, pa1, 1)}

        Getbisector_5 = biseA
    End Function

    ''' <summary>
    ''' Pattern 6: pa1 lies strictly inside lin2 and outside lin1, and lin1's x2 is its end farther
    ''' from lin2. The two results bisect the angles between lin1's arm and each arm of lin2.
    ''' Example: lin1 (0,1)-(0,3), lin2 (-2,0)-(1,0), pa1 (0,0). The results are (0,0)-(0.75,0.75)
    ''' and (0,0)-(-1.2,1.2).
    ''' </summary>
    Public Function Getbisector_6(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class, ByVal pa1 As Point3DClass) As Point2Class()
        Dim biseA() As Point2Class = {Getbisector_61(lin1, lin2, pa1, 0), _
                                        Getbisector_61(lin1, lin2, pa1, 1)}

        Getbisector_6 = biseA
    End Function

    ''' <summary>
    ''' Both arms start at pa1 and run to the x2 ends. For Flag0 1, lin2's other arm is reached
    ''' through the supplementary angle rather than through a second vector.
    ''' </summary>
    Public Function Getbisector_61(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class, ByVal pa1 As Point3DClass, ByVal Flag0 As Integer) As Point2Class
        '終点の点同士
        '求める角度範囲の動径ベクトルを描く

        '内積求めるangle求めるdegree
        Dim dot_p As Double
        Dim lin1_va As Double
        Dim lin1_vb As Double
        Dim lin1_vnorm As Double
        Dim lin2_va As Double
        Dim lin2_vb As Double
        Dim lin2_vnorm As Double
        Dim angleBA As Double
        Dim degBA As Double
        Dim angle As Double
        Dim deg As Double
        Dim cross_p As Double
        Dim coslin1lin2 As Double

        lin1_va = lin1.x2 - pa1.x
        lin1_vb = lin1.y2 - pa1.y
        lin2_va = lin2.x2 - pa1.x
        lin2_vb = lin2.y2 - pa1.y


        dot_p = GetDot_product(lin1_va, lin1_vb, lin2_va, lin2_vb)
        lin1_vnorm = Math.Sqrt(lin1_va ^ 2 + lin1_vb ^ 2)
        lin2_vnorm = Math.Sqrt(lin2_va ^ 2 + lin2_vb ^ 2)
        coslin1lin2 = dot_p / (lin1_vnorm * lin2_vnorm)

        angleBA = Math.Acos(coslin1lin2)
        degBA = angleBA / Math.PI
        '外積
        cross_p = GetCross_Product(lin1_va, lin1_vb, lin2_va, lin2_vb)
        ' For Flag0 1 the angle is π minus the arm angle, which is the angle between lin1's arm
        ' and lin2's x1 arm. Turning by π minus its half points the ray the opposite way along
        ' that bisector's line. Because Interp_lin_lin uses whole lines, the chord intersection is
        ' unchanged. Example: arms (0,3) and (1,0) have cross product −3, so the angle is π + π/4
        ' and the direction is (0.707,−0.707). That line meets the chord (0,3)-(-2,0) at
        ' (−1.2,1.2).
        If Flag0 = 1 Then
            angleBA = Math.PI - Math.Acos(coslin1lin2)
            degBA = angleBA / Math.PI
            '外積が正の場合lin2がlin1の反時計回り。負の時lin1->lin2で時計回り、外積が0の時はlin1とlin2が平行。
            If cross_p > 0 Then
                angle = angleBA * 0.5
                angle = Math.PI - angle
                deg = angle / Math.PI
            Else
                angle = angleBA * (-0.5)
                angle = Math.PI - angle
                deg = angle / Math.PI

            End If
        Else
            '外積が正の場合lin2がlin1の反時計回り。負の時lin1->lin2で時計回り、外積が0の時はlin1とlin2が平行。
            If cross_p > 0 Then
                angle = angleBA * 0.5
                deg = angle / Math.PI
            Else
                angle = angleBA * (-0.5)
                deg = angle / Math.PI
            End If
        End If
        Dim x As Double
        Dim y As Double
        x = lin1_va * Math.Cos(angle) - lin1_vb * Math.Sin(angle)
        y = lin1_va * Math.Sin(angle) + lin1_vb * Math.Cos(angle)
        Dim rot_x As Double = x + pa1.x
        Dim rot_y As Double = y + pa1.y

        Dim rot_line As New Point2Class
        rot_line.x1 = pa1.x
        rot_line.y1 = pa1.y
        rot_line.x2 = rot_x
        rot_line.y2 = rot_y

        ' seiten1 closes the Flag0 0 angle at lin2's x2 end, and seiten2 closes the Flag0 1 angle
        ' at lin2's x1 end. Both start from lin1's far end.
        Dim seiten1 As New Point2Class
        seiten1.x1 = lin1.x2
        seiten1.y1 = lin1.y2
        seiten1.x2 = lin2.x2
        seiten1.y2 = lin2.y2

        Dim seiten2 As New Point2Class
        seiten2.x1 = lin1.x2
        seiten2.y1 = lin1.y2
        seiten2.x2 = lin2.x1
        seiten2.y2 = lin2.y1

        Dim INTP As Point3DClass
        If Flag0 = 0 Then
            INTP = Interp_lin_lin(rot_line, seiten1)
        Else
            INTP = Interp_lin_lin(rot_line, seiten2)
        End If
        Dim bise As New Point2Class
        bise.x1 = pa1.x
        bise.y1 = pa1.y
        bise.x2 = INTP.x
        bise.y2 = INTP.y

        Getbisector_61 = bise
    End Function

    ''' <summary>
    ''' Pattern 5 helper. lin1's arm runs from pa1 to its x2 end, and lin2's arm runs to its x1 end.
    ''' For Flag0 1 the supplementary angle toward lin2's x2 arm is bisected, so the turning sense
    ''' is reversed: when lin2's x1 arm lies counterclockwise of lin1, the turn is clockwise by half
    ''' the supplement.
    ''' </summary>
    Public Function Getbisector_51(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class, ByVal pa1 As Point3DClass, _
                                   ByVal Flag0 As Integer) As Point2Class
        '終点の点と始点の点を求める角度範囲の動径ベクトルを描く

        '内積求めるangle求めるdegree
        Dim dot_p As Double
        Dim lin1_va As Double
        Dim lin1_vb As Double
        Dim lin1_vnorm As Double
        Dim lin2_va As Double
        Dim lin2_vb As Double
        Dim lin2_vnorm As Double
        Dim angleBA As Double
        Dim degBA As Double
        Dim angle As Double
        Dim deg As Double
        Dim cross_p As Double

        lin1_va = lin1.x2 - pa1.x
        lin1_vb = lin1.y2 - pa1.y
        lin2_va = lin2.x1 - pa1.x
        lin2_vb = lin2.y1 - pa1.y
        dot_p = GetDot_product(lin1_va, lin1_vb, lin2_va, lin2_vb)
        lin1_vnorm = Math.Sqrt(lin1_va ^ 2 + lin1_vb ^ 2)
        lin2_vnorm = Math.Sqrt(lin2_va ^ 2 + lin2_vb ^ 2)
        angleBA = Math.Acos(dot_p / (lin1_vnorm * lin2_vnorm))
        degBA = angleBA / Math.PI
        If Flag0 = 1 Then
            angleBA = Math.PI - angleBA
            degBA = angleBA / Math.PI
        End If

        '外積
        cross_p = GetCross_Product(lin1_va, lin1_vb, lin2_va, lin2_vb)
        If Flag0 = 0 Then
            '外積が正の場合lin2がlin1の反時計回り。負の時lin1->lin2で時計回り、外積が0の時はlin1とlin2が平行。
            If cross_p > 0 Then
                angle = angleBA * 0.5
                deg = angle / Math.PI
            Else
                angle = angleBA * (-0.5)
                deg = angle / Math.PI
            End If
        Else 'Flag0=1の時は、右回転
            '外積が正の場合lin2がlin1の反時計回り。負の時lin1->lin2で時計回り、外積が0の時はlin1とlin2が平行。
            If cross_p < 0 Then
                angle = angleBA * 0.5
                deg = angle / Math.PI
            Else
                angle = angleBA * (-0.5)
                deg = angle / Math.PI
            End If
        End If
        Dim x As Double
        Dim y As Double
        x = lin1_va * Math.Cos(angle) - lin1_vb * Math.Sin(angle)
        y = lin1_va * Math.Sin(angle) + lin1_vb * Math.Cos(angle)

        Dim rot_x As Double = x + pa1.x
        Dim rot_y As Double = y + pa1.y

        Dim rot_line As New Point2Class
        rot_line.x1 = pa1.x
        rot_line.y1 = pa1.y
        rot_line.x2 = rot_x
        rot_line.y2 = rot_y

        Dim INTP As New Point3DClass
        Dim seiten1 As New Point2Class
        seiten1.x1 = lin1.x2
        seiten1.y1 = lin1.y2
        seiten1.x2 = lin2.x1
        seiten1.y2 = lin2.y1
        Dim seiten2 As New Point2Class
        seiten2.x1 = lin1.x2
        seiten2.y1 = lin1.y2
        seiten2.x2 = lin2.x2
        seiten2.y2 = lin2.y2
        ' Each bisector is cut with the chord that closes its own angle: from lin1's far end to
        ' lin2's x1 for Flag0 0, and to lin2's x2 for Flag0 1.
        If Flag0 = 0 Then
            INTP = Interp_lin_lin(rot_line, seiten1)
        Else
            INTP = Interp_lin_lin(rot_line, seiten2)
        End If

        Dim bise As New Point2Class
        bise.x1 = pa1.x
        bise.y1 = pa1.y
        bise.x2 = INTP.x
        bise.y2 = INTP.y

        Getbisector_51 = bise
    End Function

    ''' <summary>
    ''' Here pa1 lies strictly inside both lines, so each line has arms on both sides of it. The two
    ''' far arms give the base angle.
    ''' </summary>
    Public Function Getbisector_30(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class, ByVal pa1 As Point3DClass, ByVal Flag0 As Integer, ByVal Flag1 As Integer) As Point2Class
        Dim LinMutch As Point2Class = Nothing
        Dim LinUnmutch As Point2Class = Nothing
        '終点の点同士
        '求める角度範囲の動径ベクトルを描く

        '内積求めるangle求めるdegree
        Dim dot_p As Double
        Dim lin1_va As Double
        Dim lin1_vb As Double
        Dim lin1_vnorm As Double
        Dim lin2_va As Double
        Dim lin2_vb As Double
        Dim lin2_vnorm As Double
        Dim angleBA As Double
        Dim degBA As Double
        Dim angle As Double
        Dim deg As Double
        Dim cross_p As Double
        Dim p_kyori1 As Double
        Dim p_kyori2 As Double
        Dim p_kyori1x As Double
        Dim p_kyori1y As Double
        Dim p_kyori2x As Double
        Dim p_kyori2y As Double
        Dim FarEnd As Integer
        ' FarEnd records which end of lin1 gave the far arm (1 for x1, 2 for x2), so the Flag0 1
        ' branch can switch to the other end. On equal distances, x2 is used.
        p_kyori1x = lin1.x1 - pa1.x
        p_kyori1y = lin1.y1 - pa1.y
        p_kyori1 = Math.Sqrt(p_kyori1x ^ 2 + p_kyori1y ^ 2)
        p_kyori2x = lin1.x2 - pa1.x
        p_kyori2y = lin1.y2 - pa1.y
        p_kyori2 = Math.Sqrt(p_kyori2x ^ 2 + p_kyori2y ^ 2)
        If p_kyori1 > p_kyori2 Then
            lin1_va = p_kyori1x
            lin1_vb = p_kyori1y
            FarEnd = 1
        Else
            lin1_va = p_kyori2x
            lin1_vb = p_kyori2y
            FarEnd = 2
        End If

        p_kyori1x = lin2.x1 - pa1.x
        p_kyori1y = lin2.y1 - pa1.y
        p_kyori1 = Math.Sqrt(p_kyori1x ^ 2 + p_kyori1y ^ 2)
        p_kyori2x = lin2.x2 - pa1.x
        p_kyori2y = lin2.y2 - pa1.y
        p_kyori2 = Math.Sqrt(p_kyori2x ^ 2 + p_kyori2y ^ 2)
        If p_kyori1 > p_kyori2 Then
            lin2_va = p_kyori1x
            lin2_vb = p_kyori1y
        Else
            lin2_va = p_kyori2x
            lin2_vb = p_kyori2y
        End If


        dot_p = GetDot_product(lin1_va, lin1_vb, lin2_va, lin2_vb)
        lin1_vnorm = Math.Sqrt(lin1_va ^ 2 + lin1_vb ^ 2)
        lin2_vnorm = Math.Sqrt(lin2_va ^ 2 + lin2_vb ^ 2)
        angleBA = Math.Acos(dot_p / (lin1_vnorm * lin2_vnorm))
        degBA = angleBA / Math.PI
        ' Flag0 1 bisects the supplementary angle, bounded by lin1's near arm and lin2's far arm.
        ' Because pa1 is inside lin1, the near end points the opposite way from the far end. The
        ' cross product is taken after the switch, so the turning sense follows the new arm.
        If Flag0 = 1 Then
            angleBA = Math.PI - angleBA
            If FarEnd = 1 Then
                lin1_va = lin1.x2 - pa1.x
                lin1_vb = lin1.y2 - pa1.y
            Else
                lin1_va = lin1.x1 - pa1.x
                lin1_vb = lin1.y1 - pa1.y
            End If
        End If
        degBA = angleBA / Math.PI
        '外積
        cross_p = GetCross_Product(lin1_va, lin1_vb, lin2_va, lin2_vb)

        '外積が正の場合lin2がlin1の反時計回り。負の時lin1->lin2で時計回り、外積が0の時はlin1とlin2が平行。
        If cross_p > 0 Then
            angle = angleBA * 0.5
            deg = angle / Math.PI
        Else
            angle = angleBA * (-0.5)
            deg = angle / Math.PI
        End If
        Dim x As Double
        Dim y As Double
        x = lin1_va * Math.Cos(angle) - lin1_vb * Math.Sin(angle)
        y = lin1_va * Math.Sin(angle) + lin1_vb * Math.Cos(angle)
        Dim rot_x As Double = x + pa1.x
        Dim rot_y As Double = y + pa1.y

        Dim rot_line As New Point2Class
        rot_line.x1 = pa1.x
        rot_line.y1 = pa1.y
        rot_line.x2 = rot_x
        rot_line.y2 = rot_y

        Dim seiten1 As New Point2Class
        seiten1.x1 = lin1.x1
        seiten1.y1 = lin1.y1
        seiten1.x2 = lin2.x1
        seiten1.y2 = lin2.y1
        Dim seiten2 As New Point2Class
        seiten2.x1 = lin1.x2
        seiten2.y1 = lin1.y2
        seiten2.x2 = lin2.x2
        seiten2.y2 = lin2.y2
        Dim INTP1 As Point3DClass = Interp_lin_lin(rot_line, seiten1)
        ' If the ray misses the start chord between its ends, or runs parallel to it and gives no
        ' point, lin1 is reversed and both chords are rebuilt.
        If INTP1.retint <> 0 Or IsInnerPT(INTP1, seiten1) = False Then
            ' The swap works on a copy, so the caller's line and Getbisector_3's later calls keep
            ' the ends as given.
            lin1 = New Point2Class With {.x1 = lin1.x1, .y1 = lin1.y1, .x2 = lin1.x2, .y2 = lin1.y2}
            Dim xw As Double = lin1.x1
            Dim yw As Double = lin1.y1
            lin1.x1 = lin1.x2
            lin1.y1 = lin1.y2
            lin1.x2 = xw
            lin1.y2 = yw
            seiten1 = New Point2Class
            seiten1.x1 = lin1.x1
            seiten1.y1 = lin1.y1
            seiten1.x2 = lin2.x1
            seiten1.y2 = lin2.y1
            seiten2 = New Point2Class
            seiten2.x1 = lin1.x2
            seiten2.y1 = lin1.y2
            seiten2.x2 = lin2.x2
            seiten2.y2 = lin2.y2
            INTP1 = Interp_lin_lin(rot_line, seiten1)
        End If

        Dim INTP2 As Point3DClass = Interp_lin_lin(rot_line, seiten2)
        LinMutch = New Point2Class
        LinMutch.x1 = pa1.x
        LinMutch.y1 = pa1.y

        LinMutch.x2 = INTP1.x
        LinMutch.y2 = INTP1.y
        LinUnmutch = New Point2Class
        LinUnmutch.x1 = pa1.x
        LinUnmutch.y1 = pa1.y
        LinUnmutch.x2 = INTP2.x
        LinUnmutch.y2 = INTP2.y

        ' INTP2 uses seiten2 as it stands after any swap, so it always joins the pair of ends
        ' opposite seiten1. Flag1 0 returns the segment to the start-side chord, and 1 returns the
        ' segment to the end-side chord.
        If Flag1 = 0 Then
            Getbisector_30 = LinMutch
        Else
            Getbisector_30 = LinUnmutch
        End If

    End Function

    Public Function Getdistance2D(ByVal p1 As Point3DClass, ByVal p2 As Point3DClass) As Double
        Return Math.Sqrt((p2.x - p1.x) ^ 2 + (p2.y - p1.y) ^ 2)
    End Function

    ''' <summary>
    ''' Z component of the 2D cross product. It is positive when the second vector lies
    ''' counterclockwise of the first within half a turn, negative when clockwise, and 0 when
    ''' parallel. Example: (1,0) then (0,1) gives 1; swapped, −1.
    ''' </summary>
    Public Function GetCross_Product(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Return x1 * y2 - x2 * y1
    End Function


    Public Function GetDot_product(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Return x1 * x2 + y1 * y2
    End Function

    '点が直線上にあるかを調べる、0で無関係、1でLine_1内、2で端点と一致
    Public Function IsInnerP2(ByVal intp As Point3DClass, ByVal lin As Point2Class, ByVal retBool As Boolean) As Integer
        ' An endpoint match uses a DST1 box on each axis. With retBool True, a match returns 2 at
        ' once. With retBool False, the tests continue and IsInnerPT sets the final value; for a
        ' point exactly on an endpoint, UnitVec gives a zero vector, the dot product is 0, and the
        ' result is 0.
        If Math.Abs(lin.x1 - intp.x) < DST1 And Math.Abs(lin.y1 - intp.y) < DST1 Then
            IsInnerP2 = 2
            If retBool Then Exit Function
        End If
        If Math.Abs(lin.x2 - intp.x) < DST1 And Math.Abs(lin.y2 - intp.y) < DST1 Then
            IsInnerP2 = 2
            If retBool Then Exit Function
        End If
        If IsInnerPT(intp, lin) Then
            IsInnerP2 = 1
        Else : IsInnerP2 = 0
        End If
    End Function

    ''' <summary>
    ''' Classifies how two segments meet, using their infinite-line intersection. -5 (same line) is
    ''' passed through. Any other code becomes 1 when the point lies strictly between the ends of
    ''' both segments, and -1 otherwise. x and y are kept as Interp_lin_lin set them, so PresetLine
    ''' can still use the point when the result is -1.
    ''' </summary>
    Public Function Interp_lin_lin2(ByVal lin1 As Point2Class, ByVal lin2 As Point2Class) As Point3DClass
        Dim INTP As Point3DClass = Interp_lin_lin(lin1, lin2)
        If INTP.retint = -5 Then
            Return INTP
        End If
        Dim lin1J As Boolean = IsInnerPT(INTP, lin1)
        Dim lin2J As Boolean = IsInnerPT(INTP, lin2)
        If lin1J And lin2J Then
            INTP.retint = 1
            Return INTP
        End If

        INTP.retint = -1
        Return INTP

    End Function

    '点が線分の両端点の間にあるかを調べる
    Public Function IsInnerPT(ByVal intp As Point3DClass, ByVal lin As Point2Class) As Boolean
        ' Decides betweenness by direction only: the unit vectors from the point to the two ends
        ' have a negative dot product. A point on an end gives a zero vector and a dot product of
        ' 0, so ends are excluded. Collinearity is not checked. Any point from which the ends make
        ' an obtuse angle passes, for example (1,0.5) against (0,0)-(2,0).
        Dim subvec1 As New Point3DClass
        Dim subvec2 As New Point3DClass
        Dim UV1 As New Point3DClass
        Dim UV2 As New Point3DClass
        subvec1.x = lin.x1 - intp.x
        subvec1.y = lin.y1 - intp.y
        subvec2.x = lin.x2 - intp.x
        subvec2.y = lin.y2 - intp.y
        UV1 = UnitVec(subvec1)
        UV2 = UnitVec(subvec2)
        Dim dot1 As Double = GetDot_product(UV1.x, UV1.y, UV2.x, UV2.y)
        If dot1 < 0 Then   '逆向きならtrue
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Intersects the infinite lines through p1 and p2 in slope-intercept form, and treats lines
    ''' whose x change is within DST1 as vertical. retint is 0 when a point was found, -4 for
    ''' distinct parallel lines, -5 for one common line, and -1 otherwise. Example: (0,0)-(2,2) and
    ''' (0,2)-(2,0) give m1 1, n1 0, m2 −1, n2 2, and the point (1,1).
    ''' </summary>
    Public Function Interp_lin_lin(ByVal p1 As Point2Class, ByVal p2 As Point2Class) As Point3DClass

        Dim pattern_case As Integer
        Dim INTP As New Point3DClass

        ' A segment whose ends coincide within DST1 also gets s = 1 below, so the vertical
        ' branches settle its case.
        If Math.Abs(p1.x1 - p1.x2) < DST1 And Math.Abs(p1.y1 - p1.y2) < DST1 Then
            pattern_case = 4
        End If
        If Math.Abs(p2.x1 - p2.x2) < DST1 And Math.Abs(p2.y1 - p2.y2) < DST1 Then
            pattern_case = 4
        End If
        '縦方向に平行な場合等を検討する

        'p1
        Dim m1 As Double
        Dim m2 As Double

        Dim n1 As Double
        Dim n2 As Double
        Dim s1 As Integer
        Dim s2 As Integer
        ' m is the slope and n the y-intercept. s = 1 marks a vertical line, for which m and n are
        ' not computed.
        If Math.Abs(p1.x1 - p1.x2) > DST1 Then
            m1 = (p1.y2 - p1.y1) / (p1.x2 - p1.x1)
            n1 = p1.y1 - m1 * p1.x1
            s1 = 0
        Else
            s1 = 1
        End If
        'p2
        If Math.Abs(p2.x1 - p2.x2) > DST1 Then
            m2 = (p2.y2 - p2.y1) / (p2.x2 - p2.x1)
            n2 = p2.y1 - m2 * p2.x1
            s2 = 0
        Else
            s2 = 1
        End If
        '平行の時,s1=s2=0&m1=m2で-4
        If s1 = 0 And s2 = 0 Then
            ' Slopes within DST1 of each other count as parallel. Whether the two lines are the
            ' same line is decided below by their intercepts.
            If Math.Abs(m2 - m1) < DST1 Then
                pattern_case = 4
            End If
        End If
        'p2が縦方向
        If s1 = 0 And s2 = 1 Then
            pattern_case = 1
        End If

        'p1が縦方向
        If s1 = 1 And s2 = 0 Then
            pattern_case = 2
        End If
        '両方縦で座標が等しければ-5、等しくなければ-4
        If s1 = 1 And s2 = 1 Then

            ' With both lines vertical, the same x within DST1 means one line (-5); otherwise they
            ' are parallel (-4).
            If Math.Abs(p1.x1 - p2.x1) < DST1 Then
                INTP.retint = -5

                Return INTP
            Else
                INTP.retint = -4

                Return INTP
            End If
        End If
        ' Equal slopes together with intercepts equal within DST1 mean one line, -5; equal slopes
        ' alone mean parallel, -4.
        If pattern_case = 4 Then
            If Math.Abs(n2 - n1) < DST1 And Math.Abs(m2 - m1) < DST1 Then
                INTP.retint = -5
                Return INTP
            Else
                INTP.retint = -4
                Return INTP
            End If
        End If

        '縦方向に平行な場合でない。
        Select Case pattern_case
            Case 0
                If m1 <> m2 Then
                    ' Setting m1·x + n1 equal to m2·x + n2 gives x = (n2 − n1)/(m1 − m2).
                    INTP.x = (n2 - n1) / (m1 - m2)
                    INTP.y = m1 * INTP.x + n1
                    INTP.retint = 0
                Else
                    INTP.retint = -1
                End If
            Case 1
                ' p2 is vertical, so x comes from p2's end and y from p1's equation. Example: p1
                ' (0,0)-(2,1) and p2 (1,-5)-(1,5) give (1,0.5).
                INTP.y = m1 * p2.x2 + n1
                INTP.x = p2.x2
                INTP.retint = 0
            Case 2
                ' p1 is vertical: this mirrors the case above, with x taken from p1's start and y
                ' from p2's equation.
                INTP.y = m2 * p1.x1 + n2
                INTP.x = p1.x1
                INTP.retint = 0
            Case Else
                INTP.retint = -1
        End Select

        Return INTP


    End Function

    '線分上における垂線
    'p1:点
    'p2:点
    'p3:点
    Public Function Perp_point(ByVal p1 As Point3DClass, ByVal p2 As Point3DClass, ByVal p3 As Point3DClass) As Point3DClass


        Dim dx As Double
        Dim dy As Double

        Dim L1 As New Point3DClass
        Dim L2 As New Point3DClass
        Dim PerpLine As New Point2Class
        Dim BaseLine As New Point2Class

        dx = p3.x - p2.x
        dy = p3.y - p2.y
        ' Turning (dx, dy) by π/2 gives (−dy, dx), up to the rounding of cos(π/2). The line
        ' through p1 in that direction is perpendicular to p2-p3, so its intersection with that
        ' line is the foot of the perpendicular from p1. Example: p1 (1,1) and base (0,0)-(2,0)
        ' give (1,0). The result carries Interp_lin_lin's retint.
        L1.x = Math.Cos(Math.PI / 2) * dx - Math.Sin(Math.PI / 2) * dy
        L1.y = Math.Cos(Math.PI / 2) * dy + Math.Sin(Math.PI / 2) * dx
        L2.x = p1.x + L1.x
        L2.y = p1.y + L1.y
        PerpLine.x1 = p1.x
        PerpLine.y1 = p1.y
        PerpLine.x2 = L2.x
        PerpLine.y2 = L2.y
        BaseLine.x1 = p2.x
        BaseLine.y1 = p2.y
        BaseLine.x2 = p3.x
        BaseLine.y2 = p3.y
        Perp_point = Interp_lin_lin(PerpLine, BaseLine)
    End Function


    Public Function GetSketchLines(ByVal swSelMgr As SolidWorks.Interop.sldworks.SelectionMgr, _
                                    ByVal SelCount As Integer, _
                                    ByVal DocType As Integer, _
                                    ByRef swSketchSegs() As SldWorks.SketchSegment, _
                                    ByRef errMsg As String) As SldWorks.SketchLine()
        ' Validates the selection for a bisector run. The array is valid only when errMsg comes
        ' back empty, which happens exactly when two sketch lines were collected. swSketchSegs
        ' receives the same selections as SketchSegment objects at the same indices, and it can be
        ' partly filled when an error is reported. Count checks come before the sketch checks, so
        ' a wrong count is the message shown even without an active sketch. The sketch is read
        ' from the active document through Ckit.swApplication, not from swSelMgr.
        Dim selIndex As Integer
        Dim selType As Integer
        Dim tmpArr() As SldWorks.SketchLine = Nothing
        Dim sketchlineIndex As Integer = -1
        Dim swSketchSeg As SldWorks.SketchSegment
        Dim swSketchline As SldWorks.SketchLine
        'Change for Ver2
        Dim swSketch As SldWorks.Sketch = CType(Ckit.swApplication.ActiveDoc, SldWorks.ModelDoc2).GetActiveSketch2

        '図形が選択されていてもスケッチ編集状態になければ処理は行わない。
        '選択要素数選択以外は制約取得しない
        'スケッチ編集状態でなければ制約選択不能なので実行されない
        If SelCount = 1 Or SelCount > 2 Then
            errMsg = "現在の選択要素では二等分線が作成できません"
            Return Nothing
        ElseIf SelCount = 0 Then
            errMsg = "図形が選択されていません"
            Return Nothing
        ElseIf swSketch Is Nothing Then
            errMsg = "スケッチ編集状態で実行してください"
            Return Nothing
        ElseIf swSketch.Is3D Then
            errMsg = "3Dスケッチでは二等分線が作成できません"
            Return Nothing
        End If

        ' SelectionMgr indices start at 1. A sketch segment that is not a line sets a message and
        ' the scan continues. Every other selection type sets its own message and stops the scan.
        For selIndex = 1 To SelCount
            selType = swSelMgr.GetSelectedObjectType2(selIndex)
            '選択直線中にスケッチ外の選択があればエラーで返して実行を中止する
            Select Case selType
                Case swSelectType_e.swSelSKETCHSEGS
                    swSketchSeg = swSelMgr.GetSelectedObject5(selIndex)
                    If swSketchSeg.GetType = swSketchSegments_e.swSketchLINE Then
                        swSketchline = swSketchSeg
                        sketchlineIndex += 1

                        ReDim Preserve tmpArr(sketchlineIndex)
                        tmpArr(sketchlineIndex) = swSketchline

                        ReDim Preserve swSketchSegs(sketchlineIndex)
                        swSketchSegs(sketchlineIndex) = swSketchSeg
                    Else
                        errMsg = "選択された図形に直線以外が含まれています"
                    End If
                Case swSelectType_e.swSelEDGES
                    errMsg = "選択された要素にモデルビュー内エッジ要素が選択されています"
                    Exit For
                Case swSelectType_e.swSelDRAWINGVIEWS
                    errMsg = "選択された要素に図面ビューが選択されています"
                    Exit For
                Case swSelectType_e.swSelEXTSKETCHSEGS
                    errMsg = "編集中のスケッチではない図形が含まれています "
                    Exit For
                Case swSelectType_e.swSelDIMENSIONS
                    errMsg = "選択された要素に寸法が含まれています"
                    Exit For
                Case swSelectType_e.swSelSKETCHPOINTS
                    errMsg = "選択された要素に点が含まれています"
                    Exit For
                Case Else
                    errMsg = "選択された要素にスケッチ直線以外が含まれています"
                    Exit For
            End Select
        Next

        ' With the count fixed at two, at most two lines can be collected. Exactly two clears
        ' errMsg. Fewer keeps any message set during the scan, or gets the generic one if none was
        ' set.
        If sketchlineIndex > 1 Then errMsg = "３直線以上が選択されています"
        If Not (sketchlineIndex >= 1) AndAlso errMsg = "" Then errMsg = "選択直線が２つ以下です"
        If sketchlineIndex = 1 Then errMsg = ""

        Return tmpArr
    End Function
    Public Function GetSketchLines_old(ByVal swSelMgr As SolidWorks.Interop.sldworks.SelectionMgr, _
                                    ByVal SelCount As Integer, _
                                    ByVal DocType As Integer, _
                                    ByRef swSketchSegs() As SldWorks.SketchSegment, _
                                    ByRef errMsg As String) As SldWorks.SketchLine()
        ' Checks differ from GetSketchLines. Any count of two or more passes, the active sketch is
        ' not examined, and a non-sketch selection sets its message and moves on to the next one,
        ' so the last such message is kept. The final rules match: three or more lines give the
        ' three-lines message, and exactly two lines clear errMsg even if other selections set
        ' one.
        Dim selIndex As Integer
        Dim selType As Integer
        Dim tmpArr() As SldWorks.SketchLine = Nothing
        Dim sketchlineIndex As Integer = -1

        '選択要素数選択以外は制約取得しない
        If SelCount = 1 Then
            errMsg = "現在の選択要素では二等分線が作成できません"
            Return Nothing
        ElseIf SelCount = 0 Then
            errMsg = "図形が選択されていません"
            Return Nothing
        End If

        For selIndex = 1 To SelCount
            selType = swSelMgr.GetSelectedObjectType2(selIndex)
            '選択直線中にスケッチ外の選択があればエラーで返して実行を中止する
            Select Case selType
                Case swSelectType_e.swSelSKETCHSEGS
                    Dim swSketchSeg As SldWorks.SketchSegment
                    Dim swSketchline As SldWorks.SketchLine
                    swSketchSeg = swSelMgr.GetSelectedObject5(selIndex)
                    If swSketchSeg.GetType = swSketchSegments_e.swSketchLINE Then
                        swSketchline = swSketchSeg
                        sketchlineIndex += 1

                        ReDim Preserve tmpArr(sketchlineIndex)
                        tmpArr(sketchlineIndex) = swSketchline

                        ReDim Preserve swSketchSegs(sketchlineIndex)
                        swSketchSegs(sketchlineIndex) = swSketchSeg
                    Else
                        errMsg = "選択された図形に直線以外が含まれています"
                    End If
                Case swSelectType_e.swSelEDGES
                    errMsg = "選択された要素にモデルビュー内エッジ要素が選択されています"
                    Continue For
                Case swSelectType_e.swSelDRAWINGVIEWS
                    errMsg = "選択された要素に図面ビューが選択されています"
                    Continue For
                Case swSelectType_e.swSelEXTSKETCHSEGS
                    errMsg = "編集中のスケッチではない図形が含まれています "
                    Continue For
                Case swSelectType_e.swSelDIMENSIONS
                    errMsg = "選択された要素に寸法が含まれています"
                    Continue For
                Case swSelectType_e.swSelSKETCHPOINTS
                    errMsg = "選択された要素に点が含まれています"
                    Continue For
                Case Else
                    errMsg = "選択された要素にスケッチ直線以外が含まれています"
            End Select
        Next

        If sketchlineIndex > 1 Then errMsg = "３直線以上が選択されています"
        If Not (sketchlineIndex >= 1) AndAlso errMsg = "" Then errMsg = "選択直線が２つ以下です"
        If sketchlineIndex = 1 Then errMsg = ""

        Return tmpArr
    End Function
    ''' <summary>
    ''' 直線、選択している直線図形を返す。
    ''' </summary>
    ''' <param name="Line_1"> [in] 選択された直線１</param>
    ''' <param name="Line_2"> [in] 選択された直線２</param>
    ''' <returns>Point2Class型の２点（４点)の配列</returns>
    ''' <remarks></remarks>
    Function PresetLine(ByVal Line_1 As Point2Class, ByVal Line_2 As Point2Class, ByRef intp As Point3DClass, ByRef Pattern As Integer) As Point2Class()

        ' Classifies the pair and returns copies of the two lines, reordered for the chosen
        ' Getbisector routine. intp is set to the intersection of their infinite lines, and
        ' Pattern to the case code. Tests run in this order: same line (Nothing, Pattern 0);
        ' shared endpoint (1); an end of one line strictly inside the other (5); then, through
        ' sign tests, parallel (2), crossing inside both (3), or meeting outside both (4) or
        ' inside only one (6).
        Dim L1ST As New Point3DClass
        Dim L1ED As New Point3DClass
        Dim L2ST As New Point3DClass
        Dim L2ED As New Point3DClass

        Dim r1 As New Point3DClass

        Dim tmpP1 As New Point3DClass
        Dim tmpP2 As New Point3DClass
        Dim tmpP3 As New Point3DClass
        Dim tmpP4 As New Point3DClass

        Dim LineArray(1) As Point2Class
        Dim line1 As New Point2Class
        Dim line2 As New Point2Class

        Dim dir1 As New Point3DClass
        Dim dir2 As New Point3DClass

        Dim v1 As New Point3DClass
        Dim v2 As New Point3DClass
        Dim r2 As New Point3DClass
        Dim rev1 As New Point3DClass

        Dim parallel As Boolean = False


        '直線の交点を検索、（重なっている場合がある）
        '重なっている場合
        ' -5 :平行の時方向が等しければ重なっている-5。
        L1ST.x = Line_1.x1
        L1ST.y = Line_1.y1
        L1ED.x = Line_1.x2
        L1ED.y = Line_1.y2
        L2ST.x = Line_2.x1
        L2ST.y = Line_2.y1
        L2ED.x = Line_2.x2
        L2ED.y = Line_2.y2

        intp = Interp_lin_lin2(Line_1, Line_2)

        If intp.retint = -5 Then
            Pattern = 0
            Return Nothing
        End If

        ' Directions are compared as unit vectors within DST1 per axis, so parallel covers both
        ' equal and opposite directions. It is used only in the sign-test branch below.
        dir1 = UnitVec(SubstVec(L1ED, L1ST))
        dir2 = UnitVec(SubstVec(L2ED, L2ST))

        '逆向き

        rev1 = ReverseVec(dir2)

        If IsSameVec(dir1, dir2) = True Or IsSameVec(dir1, rev1) Then
            parallel = True
        End If

        '２直線の始点または終点が一致する場合,２直線に挟まれた領域の動径を作る
        '領域の動径はこの２点の一致した点が始点
        '1 S==S 2 S==E 3 E==S 4 E==E 

        If IsSameVec(L1ST, L2ST) Then
            ' Pattern 1: whichever ends coincide, both lines are rebuilt to start at the shared
            ' point, so Getbisector_1 can treat x2 as each far end. The pairs are tested S–S, S–E,
            ' E–S, E–E, and the first match wins.
            line1.x1 = L1ST.x
            line1.y1 = L1ST.y
            line1.x2 = L1ED.x
            line1.y2 = L1ED.y
            line2.x1 = L2ST.x
            line2.y1 = L2ST.y
            line2.x2 = L2ED.x
            line2.y2 = L2ED.y
            LineArray(0) = line1
            LineArray(1) = line2
            Pattern = 1
            Return LineArray

        ElseIf IsSameVec(L1ST, L2ED) Then
            line1.x1 = L1ST.x
            line1.y1 = L1ST.y
            line1.x2 = L1ED.x
            line1.y2 = L1ED.y
            line2.x1 = L2ED.x
            line2.y1 = L2ED.y
            line2.x2 = L2ST.x
            line2.y2 = L2ST.y
            LineArray(0) = line1
            LineArray(1) = line2
            Pattern = 1
            Return LineArray
        ElseIf IsSameVec(L1ED, L2ST) Then
            line1.x1 = L1ED.x
            line1.y1 = L1ED.y
            line1.x2 = L1ST.x
            line1.y2 = L1ST.y
            line2.x1 = L2ST.x
            line2.y1 = L2ST.y
            line2.x2 = L2ED.x
            line2.y2 = L2ED.y
            LineArray(0) = line1
            LineArray(1) = line2
            Pattern = 1
            Return LineArray
        ElseIf IsSameVec(L1ED, L2ED) Then
            line1.x1 = L1ED.x
            line1.y1 = L1ED.y
            line1.x2 = L1ST.x
            line1.y2 = L1ST.y
            line2.x1 = L2ED.x
            line2.y1 = L2ED.y
            line2.x2 = L2ST.x
            line2.y2 = L2ST.y
            LineArray(0) = line1
            LineArray(1) = line2
            Pattern = 1
            Return LineArray
            '両始点、両終点が一致しない場合　垂線がくだせるか
        Else

            '２直線の始点または終点に直線をおろす事ができる場合、２直線に挟まれた領域の動径を作る
            '領域の動径は交点と始点または終点を通る

            tmpP1 = Perp_point(L1ST, L2ST, L2ED)
            ' These are the feet of perpendiculars from each end of one line onto the other line's
            ' infinite line. A foot equal to its own end means that end lies on the other line.
            ' IsInnerPT then requires it to be strictly between that line's ends, which is a
            ' T-shaped contact.
            tmpP2 = Perp_point(L1ED, L2ST, L2ED)
            tmpP3 = Perp_point(L2ST, L1ST, L1ED)
            tmpP4 = Perp_point(L2ED, L1ST, L1ED)

            Dim d1 As Double
            Dim d2 As Double
            Dim tmp As Double
            'L1STの垂線がL2上にある
            If IsSameVec(tmpP1, L1ST) AndAlso IsInnerPT(tmpP1, Line_2) Then
                ' Pattern 5: line1 is rebuilt to start at the contact end. line2, the line being
                ' touched, is flipped when needed so that its x1 is the end at least as far from
                ' intp, which here is the contact point. For the last two tests, the roles of the
                ' two lines are exchanged.
                line1.x1 = L1ST.x
                line1.y1 = L1ST.y
                line1.x2 = L1ED.x
                line1.y2 = L1ED.y
                line2.x1 = L2ST.x
                line2.y1 = L2ST.y
                line2.x2 = L2ED.x
                line2.y2 = L2ED.y

                d1 = LengPT(line2.x1, line2.y1, intp.x, intp.y)
                d2 = LengPT(line2.x2, line2.y2, intp.x, intp.y)
                If d2 > d1 Then
                    tmp = line2.x1
                    line2.x1 = line2.x2
                    line2.x2 = tmp
                    tmp = line2.y1
                    line2.y1 = line2.y2
                    line2.y2 = tmp
                End If


                LineArray(0) = line1
                LineArray(1) = line2
                Pattern = 5
                Return LineArray
                'L1EDの垂線がL2上にある
            ElseIf IsSameVec(tmpP2, L1ED) AndAlso IsInnerPT(tmpP2, Line_2) = True Then
                line1.x1 = L1ED.x
                line1.y1 = L1ED.y
                line1.x2 = L1ST.x
                line1.y2 = L1ST.y
                line2.x1 = L2ST.x
                line2.y1 = L2ST.y
                line2.x2 = L2ED.x
                line2.y2 = L2ED.y

                d1 = LengPT(line2.x1, line2.y1, intp.x, intp.y)
                d2 = LengPT(line2.x2, line2.y2, intp.x, intp.y)
                If d2 > d1 Then
                    tmp = line2.x1
                    line2.x1 = line2.x2
                    line2.x2 = tmp
                    tmp = line2.y1
                    line2.y1 = line2.y2
                    line2.y2 = tmp
                End If
                LineArray(0) = line1
                LineArray(1) = line2
                Pattern = 5
                Return LineArray
                'L2STの垂線がL1上にある
            ElseIf IsSameVec(tmpP3, L2ST) AndAlso IsInnerPT(tmpP3, Line_1) = True Then
                line1.x1 = L2ST.x
                line1.y1 = L2ST.y
                line1.x2 = L2ED.x
                line1.y2 = L2ED.y

                line2.x1 = L1ST.x
                line2.y1 = L1ST.y
                line2.x2 = L1ED.x
                line2.y2 = L1ED.y

                d1 = LengPT(line2.x1, line2.y1, intp.x, intp.y)
                d2 = LengPT(line2.x2, line2.y2, intp.x, intp.y)
                If d2 > d1 Then
                    tmp = line2.x1
                    line2.x1 = line2.x2
                    line2.x2 = tmp
                    tmp = line2.y1
                    line2.y1 = line2.y2
                    line2.y2 = tmp
                End If
                LineArray(0) = line1
                LineArray(1) = line2
                Pattern = 5
                Return LineArray

                'L2EDの垂線がL1上にある
            ElseIf IsSameVec(tmpP4, L2ED) AndAlso IsInnerPT(tmpP4, Line_1) = True Then

                line1.x1 = L2ED.x
                line1.y1 = L2ED.y

                line1.x2 = L2ST.x
                line1.y2 = L2ST.y

                line2.x1 = L1ST.x
                line2.y1 = L1ST.y
                line2.x2 = L1ED.x
                line2.y2 = L1ED.y


                d1 = LengPT(line2.x1, line2.y1, intp.x, intp.y)
                d2 = LengPT(line2.x2, line2.y2, intp.x, intp.y)
                If d2 > d1 Then
                    tmp = line2.x1
                    line2.x1 = line2.x2
                    line2.x2 = tmp
                    tmp = line2.y1
                    line2.y1 = line2.y2
                    line2.y2 = tmp
                End If
                LineArray(0) = line1
                LineArray(1) = line2
                Pattern = 5
                Return LineArray

            Else
                v1.x = L1ST.x - tmpP1.x
                v1.y = L1ST.y - tmpP1.y

                v2.x = L1ED.x - tmpP1.x
                v2.y = L1ED.y - tmpP1.y

                r1.x = L2ST.x - tmpP1.x
                r1.y = L2ST.y - tmpP1.y

                r2.x = L2ED.x - tmpP1.x
                r2.y = L2ED.y - tmpP1.y
                Dim v1xv2 As Double = GetCross_Product(v1.x, v1.y, v2.x, v2.y)
                Dim v1xr1 As Double = GetCross_Product(v1.x, v1.y, r1.x, r1.y)
                '外積 ax1*bx2-bx1*ax2
                Dim v1xr2 As Double = GetCross_Product(v1.x, v1.y, r2.x, r2.y)

                Dim subv As Point3DClass = SubstVec(r1, r2)

                Dim dot As Double = GetDot_product(r1.x, r1.y, subv.x, subv.y)
                ' With the foot at L2ST, within DST1, v1xr1 and dot hold only rounding error and are
                ' taken as 0. line2 then runs against line1 when v1xr2 and v1xv2 differ in sign.
                If IsZeroVec(r1) Then
                    v1xr1 = 0
                    dot = 0
                End If

                '二直線の交点が一致していて垂線がおろせないとき
                '又、両直線が重なっていないとき
                '１　L1ST
                '2 L1ED
                '3 L2ST
                '4 L2ED

                '１左回り２右回り
                '始点同士交点同士片方ずつに分かれる　
                '終点同士交点同士片方ずつに分かれる
                If (v1xv2 > 0 And v1xr1 > 0) Or (v1xv2 < 0 And v1xr1 < 0) Then
                    '左1 or右-1,左2 or右-2,左3 or右-3,左4 or右-4
                    If dot > 0 Then
                        ' 左3 or 右-3,左4 or右-4
                        line1.x1 = L1ST.x
                        line1.y1 = L1ST.y
                        line1.x2 = L1ED.x
                        line1.y2 = L1ED.y

                        line2.x1 = L2ED.x
                        line2.y1 = L2ED.y
                        line2.x2 = L2ST.x
                        line2.y2 = L2ST.y

                        LineArray(0) = line1
                        LineArray(1) = line2

                        If parallel Then
                            Pattern = 2
                            Return LineArray
                        Else
                            If intp.retint = 1 Then
                                Pattern = 3
                                Return LineArray
                            End If
                        End If
                    Else
                        '左1 or右-1,左2 or右-2
                        line1.x1 = L1ST.x
                        line1.y1 = L1ST.y
                        line1.x2 = L1ED.x
                        line1.y2 = L1ED.y

                        line2.x1 = L2ST.x
                        line2.y1 = L2ST.y
                        line2.x2 = L2ED.x
                        line2.y2 = L2ED.y

                        LineArray(0) = line1
                        LineArray(1) = line2

                        If parallel Then
                            Pattern = 2
                            Return LineArray
                        Else
                            If intp.retint = 1 Then
                                Pattern = 3
                                Return LineArray
                            End If
                        End If
                    End If
                    '始点同士交点同士交係
                    '終点同士交点同士交係
                Else
                    If dot < 0 Or (dot = 0 And v1xv2 * v1xr2 < 0) Then
                        line1.x1 = L1ST.x
                        line1.y1 = L1ST.y
                        line1.x2 = L1ED.x
                        line1.y2 = L1ED.y

                        line2.x1 = L2ED.x
                        line2.y1 = L2ED.y
                        line2.x2 = L2ST.x
                        line2.y2 = L2ST.y

                        Pattern = 4
                        LineArray(0) = line1
                        LineArray(1) = line2

                        If parallel Then
                            Pattern = 2
                            Return LineArray
                        Else
                            If intp.retint = 1 Then
                                Pattern = 3
                                Return LineArray
                            End If
                        End If
                    Else
                        '交点同士
                        line1.x1 = L1ST.x
                        line1.y1 = L1ST.y
                        line1.x2 = L1ED.x
                        line1.y2 = L1ED.y

                        line2.x1 = L2ST.x
                        line2.y1 = L2ST.y
                        line2.x2 = L2ED.x
                        line2.y2 = L2ED.y

                        LineArray(0) = line1
                        LineArray(1) = line2
                        If parallel Then
                            Pattern = 2
                            Return LineArray
                        Else
                            If intp.retint = 1 Then
                                Pattern = 3
                                Return LineArray
                            End If
                        End If

                    End If


                End If

                ' This is reached only when the lines are not parallel and intp is not strictly
                ' inside both, because every other path above returns. IsInnerPT then tells
                ' whether intp lies inside exactly one line (Pattern 6) or inside neither (Pattern
                ' 4).
                Dim bl1 As Boolean
                Dim bl2 As Boolean
                bl1 = IsInnerPT(intp, Line_1)
                bl2 = IsInnerPT(intp, Line_2)
                '２直線が交差しているか確認する
                Dim Cross1 As New Point3DClass
                Dim Cross2 As New Point3DClass
                Dim PP1 As New Point3DClass
                Dim PP2 As New Point3DClass
                Dim PP3 As New Point3DClass
                Dim PP4 As New Point3DClass

                If bl1 = False And bl2 = False Then
                    Pattern = 4

                Else
                    Pattern = 6
                    ' For Pattern 6, the line that contains intp becomes line2. line1 is therefore
                    ' the one whose extension reaches intp, as Getbisector_61 expects.
                    If bl1 = True Then
                        Dim tmpL As New Point2Class
                        tmpL = line1
                        line1 = line2
                        line2 = tmpL
                    End If
                End If
                PP1.x = line1.x1
                PP1.y = line1.y1
                PP2.x = line1.x2
                PP2.y = line1.y2
                PP3.x = line2.x1
                PP3.y = line2.y1
                PP4.x = line2.x2
                PP4.y = line2.y2

                Cross1 = Perp_point(PP1, PP3, PP4)
                Cross2 = Perp_point(PP2, PP3, PP4)

                d1 = LengPT(line1.x1, line1.y1, Cross1.x, Cross1.y)
                d2 = LengPT(line1.x2, line1.y2, Cross2.x, Cross2.y)

                '直線として扱いやすいよう２直線に挟まれた領域の端点の内遠い方が２点目になるようにする。
                '２直線に挟まれた領域とはこの場合、Line_1の延長内の２直線挟み込み内側領域
                If d1 > d2 Then
                    tmp = line1.x1
                    line1.x1 = line1.x2
                    line1.x2 = tmp
                    tmp = line1.y1
                    line1.y1 = line1.y2
                    line1.y2 = tmp
                End If
                ' In Pattern 6 line2 is reversed with line1, so its start stays paired with line1's.
                ' In Pattern 4 its own end farther from the intersection becomes x2, so that the
                ' start-to-start and end-to-end chords in Getbisector_4 join the near ends and the far
                ' ends on whichever sides of the intersection the lines lie.
                If (Pattern = 6 And d1 > d2) Or _
                   (Pattern = 4 And LengPT(line2.x1, line2.y1, intp.x, intp.y) > LengPT(line2.x2, line2.y2, intp.x, intp.y)) Then
                    tmp = line2.x1
                    line2.x1 = line2.x2
                    line2.x2 = tmp
                    tmp = line2.y1
                    line2.y1 = line2.y2
                    line2.y2 = tmp

                End If

                LineArray(0) = line1
                LineArray(1) = line2

                Return LineArray

            End If
        End If

        Return Nothing

    End Function
    Function ReverseVec(ByVal vec As Point3DClass) As Point3DClass
        Dim rev As New Point3DClass
        rev.x = vec.x * (-1)
        rev.y = vec.y * (-1)
        Return rev
    End Function

    Function IsZeroVec(ByVal vec As Point3DClass) As Boolean
        If Math.Abs(vec.x) < DST1 And Math.Abs(vec.y) < DST1 Then
            Return True
        Else : Return False
        End If

    End Function

    ''' <summary>
    ''' Compares the two values coordinate by coordinate within DST1, a square tolerance rather than
    ''' a distance. It is used both for points and for unit directions.
    ''' </summary>
    Public Function IsSameVec(ByVal vec1 As Point3DClass, ByVal vec2 As Point3DClass) As Boolean

        If Math.Abs(vec1.x - vec2.x) < DST1 And Math.Abs(vec1.y - vec2.y) < DST1 Then
            Return True
        Else : Return False
        End If

    End Function

    Function LengVec(ByVal vec As Point3DClass) As Double

        Return Math.Sqrt(vec.x ^ 2 + vec.y ^ 2)

    End Function

    Function LengPT(ByVal p1x As Double, ByVal p1y As Double, ByVal p2x As Double, ByVal p2y As Double) As Double

        Return Math.Sqrt((p2x - p1x) ^ 2 + (p2y - p1y) ^ 2)
    End Function

    Function AddVec(ByVal vec1 As Point3DClass, ByVal vec2 As Point3DClass) As Point3DClass
        Dim vec As New Point3DClass
        vec.x = vec1.x + vec2.x
        vec.y = vec1.y + vec2.y

        Return vec
    End Function

    Function SubstVec(ByVal vec1 As Point3DClass, ByVal vec2 As Point3DClass) As Point3DClass
        Dim vec As New Point3DClass

        vec.x = vec1.x - vec2.x
        vec.y = vec1.y - vec2.y

        Return vec
    End Function

    ''' <summary>
    ''' A vector shorter than DST1 returns (0,0) instead of being divided by a near-zero length.
    ''' IsInnerPT's endpoint handling and CheckSmallLine2's handling of point-like segments depend
    ''' on that zero result.
    ''' </summary>
    Function UnitVec(ByVal vec As Point3DClass) As Point3DClass
        Dim vec1 As New Point3DClass

        Dim W1 As Double = Math.Sqrt(vec.x ^ 2 + vec.y ^ 2)
        If W1 < DST1 Then
            vec1.x = 0
            vec1.y = 0
            Return vec1
        End If
        vec1.x = vec.x / W1
        vec1.y = vec.y / W1

        Return vec1


    End Function

    Public Sub WriteTempFile(ByVal bisevec() As Point2Class)
        If bisevec Is Nothing Then Exit Sub
        ' Writes only when the Debug setting is "1"; any other value, or none, is reset to "0".
        ' Each segment is one CSV row with coordinates × 1000, giving millimeters, with a decimal
        ' point in any culture. The temp file is overwritten, and write errors are ignored.
        Dim deb As String = GetSetting("Pririmex_SWBisector", "settings", "Debug", "")
        If deb = "1" Then
            Dim p1 As Point2Class
            Dim str As String
            Dim filename As String = System.IO.Path.GetTempPath() & "Pririmex_SWBisector.csv"
            Try
                Dim sw As New System.IO.StreamWriter(filename, False, System.Text.Encoding.GetEncoding("shift-jis"))
                For i As Integer = 0 To bisevec.Length - 1

                    p1 = bisevec(i)
                    str = (p1.x1 * 1000).ToString(CultureInfo.InvariantCulture) & "," & (p1.y1 * 1000).ToString(CultureInfo.InvariantCulture) & "," & (p1.x2 * 1000).ToString(CultureInfo.InvariantCulture) & "," & (p1.y2 * 1000).ToString(CultureInfo.InvariantCulture)
                    sw.WriteLine(str)
                Next
                '閉じる
                sw.Close()

            Catch ex As Exception
            End Try
        Else
            Try
                ' SaveSetting writes to the Visual Basic settings area of the current user's
                ' registry, so once this branch has run the Debug entry reads 0.
                SaveSetting("Pririmex_SWBisector", "settings", "Debug", "0")
            Catch ex As Exception
            End Try
        End If


    End Sub


End Module
