''' <summary>
''' Exercises the geometry routines directly on Point2Class segments in meters, with no host
''' involved. PresetLine sorts a pair of lines into a pattern number and returns the lines to work
''' on, and Getbisector turns those lines, the same Point3DClass and that pattern into the bisector
''' segments, so Bisect always calls the two in that order. CheckSmallLine2 and Interp_lin_lin are
''' checked on their own, the latter through the retint code it sets.
''' </summary>
Public Class BisectorTests
    Private Shared Function Line(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Point2Class
        Return New Point2Class With {.x1 = x1, .y1 = y1, .x2 = x2, .y2 = y2}
    End Function

    Private Shared Function Num(ByVal v As Double) As String
        ' Adding 0.0 turns a rounded -0 into 0.
        Return (Math.Round(v, 4) + 0.0).ToString("0.####", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Each segment as (x1,y1)-(x2,y2) to 4 decimals, joined with a space.</summary>
    Private Shared Function Ends(ByVal segs() As Point2Class) As String
        Return String.Join(" ", segs.Select(Function(s) "(" & Num(s.x1) & "," & Num(s.y1) & ")-(" & Num(s.x2) & "," & Num(s.y2) & ")"))
    End Function

    Private Shared Function Bisect(ByVal l1 As Point2Class, ByVal l2 As Point2Class) As String
        Dim intp As New Point3DClass
        Dim pattern As Integer
        Dim lines() As Point2Class = PresetLine(l1, l2, intp, pattern)
        Return Ends(Getbisector(lines(0), lines(1), intp, pattern))
    End Function

    ''' <summary>
    ''' Rows in order: two pieces of one line, a shared end, parallel lines, a cross through both
    ''' midpoints, lines whose extensions meet at the origin, an end touching the other line's
    ''' interior, and an extension meeting the other's interior.
    ''' </summary>
    <Theory>
    <InlineData(0, 0, 1, 0, 2, 0, 3, 0, 0)>
    <InlineData(0, 0, 2, 0, 0, 0, 0, 1, 1)>
    <InlineData(0, 0, 1, 0, 0, 0.2, 1, 0.2, 2)>
    <InlineData(-1, 0, 1, 0, 0, -1, 0, 1, 3)>
    <InlineData(1, 0, 2, 0, 0, 1, 0, 2, 4)>
    <InlineData(0, 0, 0, 0.1, -0.1, 0, 0.2, 0, 5)>
    <InlineData(0, 0.05, 0, 0.2, -0.1, 0, 0.1, 0, 6)>
    Public Sub PresetLineClassifiesThePair(ByVal ax1 As Double, ByVal ay1 As Double, ByVal ax2 As Double, ByVal ay2 As Double,
                                           ByVal bx1 As Double, ByVal by1 As Double, ByVal bx2 As Double, ByVal by2 As Double,
                                           ByVal expected As Integer)
        Dim intp As New Point3DClass
        ' Starting at -1 proves that PresetLine writes the pattern, since the default 0 would let
        ' the first row pass untouched.
        Dim pattern As Integer = -1
        Dim lines() As Point2Class = PresetLine(Line(ax1, ay1, ax2, ay2), Line(bx1, by1, bx2, by2), intp, pattern)
        Assert.Equal(expected, pattern)
        ' Only the first row's pair gets no lines back.
        Assert.Equal(expected = 0, lines Is Nothing)
    End Sub

    ''' <summary>
    ''' One segment comes back for the shared end, the two parallel pairs and the separate ends, two
    ''' for a T and four for a crossing, each T or crossing starting where the lines meet; the
    ''' parallel pair y=0 and y=0.2 gives the midline y=0.1 from x 0 to 1.
    ''' </summary>
    <Theory>
    <InlineData(0, 0, 2, 0, 0, 0, 0, 1, "(0,0)-(0.6667,0.6667)")>
    <InlineData(0, 0, 1, 0, 0, 0.2, 1, 0.2, "(0,0.1)-(1,0.1)")>
    <InlineData(-0.01, -0.01, -0.02, 0, -0.02, -0.02, -0.01, -0.03, "(-0.01,-0.02)-(-0.02,-0.01)")>
    <InlineData(1, 0, 2, 0, 0, 1, 0, 2, "(0.5,0.5)-(1,1)")>
    <InlineData(1, 0, 2, 0, 0, -1, 0, -2, "(0.5,-0.5)-(1,-1)")>
    <InlineData(0, 0, 0, 0.1, -0.1, 0, 0.2, 0, "(0,0)-(0.0667,0.0667) (0,0)-(-0.05,0.05)")>
    <InlineData(0, 0.05, 0, 0.2, -0.1, 0, 0.1, 0, "(0,0)-(0.0667,0.0667) (0,0)-(-0.0667,0.0667)")>
    <InlineData(-1, 0, 2, 0, -1, -1, 1, 1, "(0,0)-(-1,-0.4142) (0,0)-(1.4142,0.5858) (0,0)-(0.2426,-0.5858) (0,0)-(-0.1716,0.4142)")>
    <InlineData(-1, 0, 1, 0, 0, -1, 0, 1, "(0,0)-(-0.5,-0.5) (0,0)-(0.5,0.5) (0,0)-(0.5,-0.5) (0,0)-(-0.5,0.5)")>
    <InlineData(0, 0, 0.2, 0.1, 0, 0.1, 0.2, 0, "(0.1,0.05)-(0,0.05) (0.1,0.05)-(0.2,0.05) (0.1,0.05)-(0.1,0.1) (0.1,0.05)-(0.1,0)")>
    <InlineData(0.04, -0.02, -0.01, 0.03, 0.02, 0.02, -0.02, -0.02, "(0.01,0.01)-(0.01,-0.02) (0.01,0.01)-(0.01,0.0233) (0.01,0.01)-(-0.014,0.01) (0.01,0.01)-(0.025,0.01)")>
    Public Sub GetbisectorBuildsTheSegmentsOfEachPattern(ByVal ax1 As Double, ByVal ay1 As Double, ByVal ax2 As Double, ByVal ay2 As Double,
                                                         ByVal bx1 As Double, ByVal by1 As Double, ByVal bx2 As Double, ByVal by2 As Double,
                                                         ByVal expected As String)
        Assert.Equal(expected, Bisect(Line(ax1, ay1, ax2, ay2), Line(bx1, by1, bx2, by2)))
    End Sub

    <Fact>
    Public Sub CheckSmallLine2LengthensShortSegmentsTo5mm()
        ' A 2 mm line comes back 5 mm long with its start kept.
        Assert.Equal("(0,0)-(0.005,0)", Ends(CheckSmallLine2({Line(0, 0, 0.002, 0)})))
    End Sub

    ''' <summary>
    ''' Crossing pairs give code 0 and the meeting point, e.g. (0,0)-(2,1) meets x=1 at y=0.5; the
    ''' parallel pair gives -4 and the collinear pair -5, each with x and y of 0.
    ''' </summary>
    <Theory>
    <InlineData(0, 0, 1, 1, 0, 2, 1, 1, 0, 1, 1)>
    <InlineData(0, 0, 1, 0, 0, 1, 1, 1, -4, 0, 0)>
    <InlineData(0, 0, 1, 1, 2, 2, 3, 3, -5, 0, 0)>
    <InlineData(0, 0, 2, 1, 1, -5, 1, 5, 0, 1, 0.5)>
    Public Sub Interp_lin_linIntersectsOrGivesItsCode(ByVal ax1 As Double, ByVal ay1 As Double, ByVal ax2 As Double, ByVal ay2 As Double,
                                                      ByVal bx1 As Double, ByVal by1 As Double, ByVal bx2 As Double, ByVal by2 As Double,
                                                      ByVal code As Integer, ByVal x As Double, ByVal y As Double)
        Dim p As Point3DClass = Interp_lin_lin(Line(ax1, ay1, ax2, ay2), Line(bx1, by1, bx2, by2))
        Assert.Equal(code, p.retint)
        Assert.Equal(x, p.x, 9)
        Assert.Equal(y, p.y, 9)
    End Sub
End Class
