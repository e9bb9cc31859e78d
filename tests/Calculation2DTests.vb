' Calculation2D, job by job (L1 to L22 of jobs.md). Every expected value is worked out from the
' geometry in the comment beside it. The shared outline (LineBoundary) is one for the process, so
' every test here stays in this one class, which xunit runs one test at a time.
Public Class Calculation2DTests

    Private ReadOnly calc As New Calculation2D
    Private Shared ReadOnly PI As Double = Math.PI

    Private Shared Sub Near(expected As Double(), actual As Double())
        Assert.Equal(expected.Length, actual.Length)
        For i = 0 To expected.Length - 1
            Assert.Equal(expected(i), actual(i), 0.0001)
        Next
    End Sub

    Private Shared Function XY(p As Calculation2D.PointType) As Double()
        Return {p.ptX, p.ptY}
    End Function

    Private Shared Function XY(v As Calculation2D.VectorType) As Double()
        Return {v.amtX, v.amtY}
    End Function

    Private Shared Function Vec(x As Double, y As Double) As Calculation2D.VectorType
        Return New Calculation2D.VectorType With {.amtX = x, .amtY = y}
    End Function

    ' Sets the shared outline, four values (x1, y1, x2, y2) a segment.
    Private Sub SetOutline(ParamArray seg() As Double)
        Calculation2D.LineBoundary(seg.Length \ 4 - 1)
        For i = 0 To seg.Length \ 4 - 1
            calc.BoundX1(i) = seg(4 * i)
            calc.BoundY1(i) = seg(4 * i + 1)
            calc.BoundX2(i) = seg(4 * i + 2)
            calc.BoundY2(i) = seg(4 * i + 3)
        Next
    End Sub

    ' L1. (1,2)-(4,6) is the 3-4-5 vector (3,4); its unit is (0.6,0.8); right normal (y,-x), left (-y,x).
    <Fact>
    Public Sub L1_Vectors()
        Near({3, 4}, calc.AxisToVector(1, 2, 4, 6))
        Near({3, 4}, XY(calc.AxisToVectorC(1, 2, 4, 6)))
        Near({0.6, 0.8}, calc.AxisToUnit(1, 2, 4, 6))
        Near({0.6, 0.8}, XY(calc.AxisToUnitC(1, 2, 4, 6)))
        Near({0.6, 0.8}, calc.VectorToUnit(3, 4))
        Near({0.6, 0.8}, XY(calc.VectorToUnitC(Vec(3, 4))))
        Near({4, -3}, calc.NormalVectorR(3, 4))
        Near({-4, 3}, calc.NormalVectorL(3, 4))
        Near({4, -3}, XY(calc.NormalVectorRC(Vec(3, 4))))
        Near({-4, 3}, XY(calc.NormalVectorLC(Vec(3, 4))))
        ' (3,4)·(3,0) = 9; (1,0)×(0,1) = 1, and -1 the other way round.
        Assert.Equal(9, calc.DotProduct(0, 0, 3, 4, 3, 0), 0.0001)
        Assert.Equal(1, calc.CrossProduct(0, 0, 1, 0, 0, 1), 0.0001)
        Assert.Equal(-1, calc.CrossProduct(0, 0, 0, 1, 1, 0), 0.0001)
    End Sub

    ' The axis branches of the normals, and a zero-length input, which gives (0,0) instead of a division by zero.
    <Fact>
    Public Sub L1_NormalsOnTheAxesAndZeroLength()
        Near({2, 0}, calc.NormalVectorR(0, 2))
        Near({0, -2}, calc.NormalVectorR(2, 0))
        Near({-2, 0}, XY(calc.NormalVectorLC(Vec(0, 2))))
        Near({0, 2}, calc.NormalVectorL(2, 0))
        Near({0, 0}, calc.NormalVectorR(0, 0))
        Near({0, 0}, calc.AxisToUnit(2, 2, 2, 2))
        Near({0, 0}, XY(calc.VectorToUnitC(Vec(0, 0))))
    End Sub

    ' L2. A quarter turn: (1,0) goes to (0,1) counter-clockwise and (0,-1) clockwise.
    <Fact>
    Public Sub L2_Rotations()
        Near({0, 1}, calc.VctRotation(1, 0, PI / 2))
        Near({0, -1}, calc.VctRotationW(1, 0, PI / 2))
        Near({0, 1}, XY(calc.VctRotationC(Vec(1, 0), PI / 2)))
        Near({0, -1}, XY(calc.VctRotationWC(Vec(1, 0), PI / 2)))
        Near({0, 1}, calc.PntVctRttnOrgnC(1, 0, PI / 2))
        Near({0, -1}, calc.PntVctRttnOrgnWC(1, 0, PI / 2))
        ' (cos, sin) = (0, 1) is the same quarter turn.
        Near({0, 1}, XY(calc.PntVctRttnOrgnC(1, 0, 0, 1)))
        ' The 5-argument forms turn about the origin and then add AnyPnt (5,5).
        calc.AnyPnt = New Calculation2D.PointType With {.ptX = 5, .ptY = 5}
        Near({5, 6}, calc.PntVctRttnOrgnC(1, 0, 99, 99, PI / 2))
        Near({5, 4}, calc.PntVctRttnOrgnWC(1, 0, 99, 99, PI / 2))
        ' About AnyPnt (1,1): (2,1) is one to its right, and a quarter turn puts it one above: (1,2).
        calc.AnyPnt = New Calculation2D.PointType With {.ptX = 1, .ptY = 1}
        Near({1, 2}, XY(calc.PntVctRttnAnyC(2, 1, 99, 99, 0, 1)))
    End Sub

    ' L3. 12°30'36" = 12 + 30/60 + 36/3600 = 12.51; acos 0.5 = π/3, asin 0.5 = π/6.
    <Fact>
    Public Sub L3_AngleUnits()
        Assert.Equal(PI, calc.DegToRad(180), 0.0001)
        Assert.Equal(90, calc.RadToDeg(PI / 2), 0.0001)
        Assert.Equal(12.51, calc.Deg6to10(12, 30, 36), 0.0001)
        Near({12, 30, 0}, calc.Deg10to6(12.5))
        ' Floor on a negative: -2° + 30' = -1.5°.
        Near({-2, 30, 0}, calc.Deg10to6(-1.5))
        Assert.Equal(PI / 3, calc.GetAcos(0.5), 0.0001)
        Assert.Equal(PI / 6, calc.GetAsin(0.5), 0.0001)
    End Sub

    ' L4. Directions counter-clockwise from +X, one a quadrant and axis.
    <Fact>
    Public Sub L4_DirectionsAndAngles()
        Assert.Equal(PI / 4, calc.SegAngfrmOrgn(0, 0, 1, 1), 0.0001)
        Assert.Equal(3 * PI / 4, calc.SegAngfrmOrgn(0, 0, -1, 1), 0.0001)
        Assert.Equal(5 * PI / 4, calc.SegAngfrmOrgn(0, 0, -1, -1), 0.0001)
        Assert.Equal(7 * PI / 4, calc.SegAngfrmOrgn(0, 0, 1, -1), 0.0001)
        Assert.Equal(PI / 2, calc.SegAngfrmOrgn(3, 3, 3, 5), 0.0001)
        Assert.Equal(PI, calc.SegAngfrmOrgn(3, 3, 1, 3), 0.0001)
        Assert.Equal(3 * PI / 4, calc.VctAngfrmOrgnC(Vec(-1, 1)), 0.0001)
        ' SegAngle turns counter-clockwise from the way back along segment 1 to segment 2:
        ' straight on is π, a left turn 3π/2, a right turn π/2.
        Assert.Equal(PI, calc.SegAngle(0, 0, 10, 0, 10, 0, 20, 0), 0.0001)
        Assert.Equal(3 * PI / 2, calc.SegAngle(0, 0, 10, 0, 10, 0, 10, 10), 0.0001)
        Assert.Equal(PI / 2, calc.SegAngle(10, 0, 0, 0, 0, 0, 0, 10), 0.0001)
        Assert.Equal(1.0F, calc.VecDirection(0, 0, 1, 1))
        Assert.Equal(2.5F, calc.VecDirection(0, 0, -1, 0))
        Assert.Equal(3.5F, calc.VecDirection(0, 0, 0, -1))
        Assert.Equal(0F, calc.VecDirection(2, 2, 2, 2))
        Assert.True(calc.JdgSameAngle(0.5, 0.5 + PI))
        Assert.True(calc.JdgSameAngle(0.1 + 2 * PI, 0.1))
        Assert.False(calc.JdgSameAngle(0.5, 1))
    End Sub

    ' L5. x² - 3x + 2 = (x - 1)(x - 2); x² + 1 has no real root, which gives 0.
    <Fact>
    Public Sub L5_QuadraticRoots()
        Assert.Equal(2, calc.PlsSolution(1, -3, 2), 0.0001)
        Assert.Equal(1, calc.MnsSolution(1, -3, 2), 0.0001)
        Assert.Equal(0, calc.PlsSolution(1, 0, 1))
        Assert.Equal(0, calc.MnsSolution(1, 0, 1))
    End Sub

    ' L6. Along (0,0)-(3,4), whose unit is (0.6,0.8): 5 from the start is (3,4), 5 past the end (6,8).
    <Fact>
    Public Sub L6_PointsAlongASegment()
        Near({3, 4}, calc.AdjustLineSegEdg(0, 0, 3, 4, 5))
        Near({3, 4}, XY(calc.AdjustLineSegEdgC(0, 0, 3, 4, 5)))
        Near({6, 8}, calc.AdjustLineSegEdg2(0, 0, 3, 4, 5))
        Near({6, 8}, XY(calc.AdjustLineSegEdg2C(0, 0, 3, 4, 5)))
        Near({6, 8}, calc.LineSegExtend(0, 0, 3, 4, 5))
        ' Length 4 about the midpoint (5,0) of (0,0)-(10,0).
        Near({7, 0, 3, 0}, calc.AdjustLineSegCnt(0, 0, 10, 0, 4))
        ' A zero-length segment has no direction: the start point comes back.
        Near({2, 2}, calc.AdjustLineSegEdg(2, 2, 2, 2, 5))
    End Sub

    ' L7. The foot from (0,10) on the diagonal (0,0)-(10,10) is (5,5), at distance √50.
    <Fact>
    Public Sub L7_PerpendicularFootAndDistance()
        Near({5, 5}, calc.NormalPntToSegLine(0, 10, 0, 0, 10, 10))
        Near({5, 5}, XY(calc.NormalPntToSegLineC(0, 10, 0, 0, 10, 10)))
        Near({3, 0}, calc.NormalPntToSegLine(3, 5, 0, 0, 10, 0))
        Assert.Equal(Sqrt(50), calc.LineSegDst(0, 10, 0, 0, 10, 10), 0.0001)
        ' A segment of no length measures to its start: (3,4) is 5 from (0,0).
        Assert.Equal(5, calc.LineSegDst(3, 4, 0, 0, 0, 0), 0.0001)
    End Sub

    ' L8. The triangle (0,0),(4,0),(0,3) has area 4·3/2 = 6, positive counter-clockwise and
    ' negative clockwise; the 10 by 10 outline has 100.
    <Fact>
    Public Sub L8_PolygonArea()
        Dim tri As New Calculation2D.LineType2(2)
        tri.X1 = {0, 4, 0}
        tri.Y1 = {0, 0, 3}
        Assert.Equal(6, calc.AreaCalC(tri, 2), 0.0001)
        tri.X1 = {0, 0, 4}
        tri.Y1 = {0, 3, 0}
        Assert.Equal(-6, calc.AreaCalC(tri, 2), 0.0001)
        SetOutline(0, 0, 10, 0, 10, 0, 10, 10, 10, 10, 0, 10, 0, 10, 0, 0)
        Assert.Equal(100, calc.AreaCal(), 0.0001)
    End Sub

    ' L9. Ascending order, duplicates kept.
    <Fact>
    Public Sub L9_Sorting()
        Assert.Equal({1.0, 2.0, 2.0, 3.0}, calc.RowChngLine({2, 3, 1, 2}))
    End Sub

    ' The seven crossing tests of L10 on one pair of segments (x1, y1, x2, y2, x3, y3, x4, y4).
    Private Function EveryCrossingTest(c() As Double) As Boolean()
        Return {calc.JdgLineIntSec(c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7)),
                calc.JdgLineIntSecS(c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7)),
                calc.JdgLineIntSec2(c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7)),
                calc.JdgLineIntSec2S(c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7)),
                calc.JdgLineIntSec2L(c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7)),
                calc.JdgLineIntSec3(c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7)),
                calc.JdgLineIntSec3L(c(0), c(1), c(2), c(3), c(4), c(5), c(6), c(7))}
    End Function

    ' L10. The diagonals of a 10 by 10 square cross at their midpoints, which every test accepts.
    ' Segments that are apart, or parallel on two lines, meet in none.
    <Fact>
    Public Sub L10_CrossingSeparateAndParallelSegments()
        Assert.All(EveryCrossingTest({0, 0, 10, 10, 0, 10, 10, 0}), Sub(r) Assert.True(r))
        Assert.All(EveryCrossingTest({0, 0, 1, 0, 5, 5, 6, 6}), Sub(r) Assert.False(r))
        Assert.All(EveryCrossingTest({0, 0, 10, 0, 0, 5, 10, 5}), Sub(r) Assert.False(r))
    End Sub

    ' Where the tests differ: touching ends, near ends, overlapping on one line, zero length.
    <Fact>
    Public Sub L10_TouchesOverlapsAndToleranceDecideBetweenTheTests()
        ' (5,0)-(5,10) stands on the middle of (0,0)-(10,0): a touch, not a crossing.
        Assert.False(calc.JdgLineIntSec(0, 0, 10, 0, 5, 0, 5, 10))
        Assert.False(calc.JdgLineIntSecS(0, 0, 10, 0, 5, 0, 5, 10))
        Assert.True(calc.JdgLineIntSec2(0, 0, 10, 0, 5, 0, 5, 10))
        ' A shared end point counts for JdgLineIntSec2S.
        Assert.True(calc.JdgLineIntSec2S(0, 0, 10, 0, 10, 0, 10, 10))
        ' An end 0.05 away meets only within the 0.1 of JdgLineIntSec2L; 0.005 within the 0.01 of JdgLineIntSec3L.
        Assert.False(calc.JdgLineIntSec2(0, 0, 10, 0, 10.05, 0, 10.05, 10))
        Assert.True(calc.JdgLineIntSec2L(0, 0, 10, 0, 10.05, 0, 10.05, 10))
        Assert.False(calc.JdgLineIntSec3(0, 0, 10, 0, 10.005, 0, 10.005, 10))
        Assert.True(calc.JdgLineIntSec3L(0, 0, 10, 0, 10.005, 0, 10.005, 10))
        ' (0,0)-(10,10) and (5,5)-(15,15) overlap on one line: only the JdgLineIntSec3 pair sees it.
        Assert.False(calc.JdgLineIntSec2(0, 0, 10, 10, 5, 5, 15, 15))
        Assert.True(calc.JdgLineIntSec3(0, 0, 10, 10, 5, 5, 15, 15))
        Assert.True(calc.JdgLineIntSec3L(0, 0, 10, 10, 5, 5, 15, 15))
        ' A segment of no length crosses nothing.
        Assert.False(calc.JdgLineIntSec(5, 5, 5, 5, 0, 10, 10, 0))
        Assert.False(calc.JdgLineIntSec2(5, 5, 5, 5, 0, 10, 10, 0))
    End Sub

    ' The ray from (-5,5) through (-3,5) goes on to meet (0,0)-(0,10) at (0,5); the ray the other way, and a parallel one, do not.
    <Fact>
    Public Sub L10_ExtendedEnd()
        Assert.True(calc.JdgLineExtendEnd(0, 0, 0, 10, -5, 5, -3, 5))
        Assert.False(calc.JdgLineExtendEnd(0, 0, 0, 10, -3, 5, -5, 5))
        Assert.False(calc.JdgLineExtendEnd(0, 0, 0, 10, -5, 0, -5, 10))
    End Sub

    ' L11. (0,0)-(10,0) and (5,0)-(15,0) overlap on y = 0; y = 0 and y = 5 are parallel but apart, in either order.
    <Fact>
    Public Sub L11_OverlapOnOneLine()
        Assert.True(calc.JdgLineHolizon(0, 0, 10, 0, 5, 0, 15, 0))
        Assert.True(calc.JdgLineHolizon(5, 0, 5, 10, 5, 3, 5, 20))
        Assert.False(calc.JdgLineHolizon(0, 0, 10, 0, 0, 5, 10, 5))
        Assert.False(calc.JdgLineHolizon(0, 5, 10, 5, 0, 0, 10, 0))
        ' x = 5 upwards and x = 7 downwards are two lines.
        Assert.False(calc.JdgLineHolizon(5, 0, 5, 10, 7, 10, 7, 0))
        Assert.True(calc.JdgLineIncruding(0, 0, 10, 0, 5, 0, 15, 0))
        Assert.True(calc.JdgLineIncrudingN(0, 0, 10, 0, 5, 0, 15, 0))
        ' Parallel 0.5 apart: the ends lie within 1 unit of the other segment, but on another line.
        Assert.False(calc.JdgLineIncruding(0, 0, 10, 0, 0, 0.5, 10, 0.5))
        Assert.False(calc.JdgLineIncrudingN(0, 0, 10, 0, 2, 0.5, 8, 0.5))
        ' The same segment run backwards is an exact match.
        Assert.True(calc.JdgLineIncrudingN(0, 0, 10, 0, 10, 0, 0, 0))
        ' Joined end to end: included within 1 unit, but the N form wants an end well inside the other.
        Assert.True(calc.JdgLineIncruding(0, 0, 10, 0, 10, 0, 20, 0))
        Assert.False(calc.JdgLineIncrudingN(0, 0, 10, 0, 10, 0, 20, 0))
    End Sub

    ' Points near (0,0)-(10,0): 1 unit for JdgLineSegPoint, inside by 1 for the N form, 10 for the L form.
    <Fact>
    Public Sub L11_PointOnSegment()
        Assert.True(calc.JdgLineSegPoint(5, 0.5, 0, 0, 10, 0))
        Assert.False(calc.JdgLineSegPoint(5, 1.5, 0, 0, 10, 0))
        Assert.False(calc.JdgLineSegPoint(11.5, 0, 0, 0, 10, 0))
        Assert.True(calc.JdgLineSegPointN(5, 0, 0, 0, 10, 0))
        Assert.False(calc.JdgLineSegPointN(0.5, 0, 0, 0, 10, 0))
        Assert.True(calc.JdgLineSegPointL(15, 5, 0, 0, 10, 0))
        Assert.False(calc.JdgLineSegPointL(25, 0, 0, 0, 10, 0))
        Assert.False(calc.JdgLineSegPoint(0, 0, 3, 3, 3, 3))
    End Sub

    ' L12. y = x and y = 10 - x meet at (5,5); x = 4 and y = 2x + 1 at (4,9).
    <Fact>
    Public Sub L12_IntersectionPoints()
        Near({5, 5, 5, 5}, calc.LineIntSec(0, 0, 10, 10, 0, 10, 10, 0))
        Near({5, 5, 5, 5}, calc.LineIntSecL(0, 0, 10, 10, 0, 10, 10, 0))
        Near({5, 5}, XY(calc.LineIntSecC(0, 0, 10, 10, 0, 10, 10, 0)))
        Near({4, 9}, XY(calc.LineIntSecC(4, 0, 4, 1, 0, 1, 1, 3)))
        Near({4, 9}, XY(calc.LineIntSecC(0, 1, 1, 3, 4, 0, 4, 1)))
        Dim l1 = New Calculation2D.LineType
        Dim l2 = New Calculation2D.LineType
        l1.StPoint.ptX = 0 : l1.StPoint.ptY = 0 : l1.EnPoint.ptX = 10 : l1.EnPoint.ptY = 10
        l2.StPoint.ptX = 0 : l2.StPoint.ptY = 10 : l2.EnPoint.ptX = 10 : l2.EnPoint.ptY = 0
        Near({5, 5}, XY(calc.LineIntSecCC(l1, l2)))
        ' Parallel lines have no single point: the end of line 1 and the start of line 2 come back.
        Near({10, 0, 0, 5}, calc.LineIntSec(0, 0, 10, 0, 0, 5, 10, 5))
    End Sub

    ' L13. The arrow tip is (10,0) on (0,0)-(10,0); a barb of length 2 at angle a runs back to
    ' (10 - 2·cos a, ±2·sin a): minus for the counter-clockwise turn, plus for the clockwise one.
    <Fact>
    Public Sub L13_Arrowheads()
        Dim barb = Function(deg As Double, sign As Double) New Double() {10 - 2 * Cos(deg * PI / 180), sign * 2 * Sin(deg * PI / 180)}
        Dim tip() As Double = {10, 0}
        Near(tip.Concat(barb(30, -1)).Concat(barb(30, 1)).ToArray(), calc.MakeArrow30B(0, 0, 10, 0, 2))
        Near(tip.Concat(barb(23, -1)).Concat(barb(23, 1)).ToArray(), calc.MakeArrow23B(0, 0, 10, 0, 2))
        Near(tip.Concat(barb(15, -1)).Concat(barb(15, 1)).ToArray(), calc.MakeArrow15B(0, 0, 10, 0, 2))
        Near(tip.Concat(barb(30, 1)).ToArray(), calc.MakeArrow30PW(0, 0, 10, 0, 2))
        Near(tip.Concat(barb(30, -1)).ToArray(), calc.MakeArrow30PA(0, 0, 10, 0, 2))
        Near(tip.Concat(barb(15, 1)).ToArray(), calc.MakeArrow15PW(0, 0, 10, 0, 2))
        Near(tip.Concat(barb(15, -1)).ToArray(), calc.MakeArrow15PA(0, 0, 10, 0, 2))
        ' MakeArrow15P takes the clockwise barb when X1 < X2, the counter-clockwise one otherwise:
        ' on (20,0)-(10,0) that is (10 + 2·cos 15°, 2·sin 15°).
        Near(tip.Concat(barb(15, 1)).ToArray(), calc.MakeArrow15P(0, 0, 10, 0, 2))
        Near({10, 0, 10 + 2 * Cos(PI / 12), 2 * Sin(PI / 12)}, calc.MakeArrow15P(20, 0, 10, 0, 2))
    End Sub

    ' L14. D = 4 about the midpoint (5,0): along by ±4·√3/4 and ±4·√3/8, across by 2 (left, then right).
    <Fact>
    Public Sub L14_LightningMark()
        Dim a = Sqrt(3), b = Sqrt(3) / 2
        Near({5 - a, 0, 5 - b, 2, 5 + b, -2, 5 + a, 0}, calc.MakeInazuma(0, 0, 10, 0, 4))
    End Sub

    ' L15. Moving (0,0)-(3,4) by 2 to its right adds 2·(0.8,-0.6) = (1.6,-1.2); to its left, (-1.6,1.2).
    <Fact>
    Public Sub L15_ParallelOffset()
        Near({1.6, -1.2, 4.6, 2.8}, calc.VecParaMoveRight(0, 0, 3, 4, 2))
        Near({-1.6, 1.2, 1.4, 5.2}, calc.VecParaMoveLeft(0, 0, 3, 4, 2))
        calc.MakeLine(0, 0, 3, 4)
        Dim r = calc.VecParaMoveRightC(2)
        Near({1.6, -1.2, 4.6, 2.8}, {r.StPoint.ptX, r.StPoint.ptY, r.EnPoint.ptX, r.EnPoint.ptY})
        Dim l = calc.VecParaMoveLeftC(2)
        Near({-1.6, 1.2, 1.4, 5.2}, {l.StPoint.ptX, l.StPoint.ptY, l.EnPoint.ptX, l.EnPoint.ptY})
        ' A segment of no length stays where it is.
        Near({1, 1, 1, 1}, calc.VecParaMoveRight(1, 1, 1, 1, 2))
    End Sub

    ' Each of the eight directions moves by L times the unit right normal (dy,-dx)/|d|, or its opposite to the left.
    <Fact>
    Public Sub L15_EveryDirectionMovesToItsSide()
        Dim d(,) As Double = {{3, 0}, {3, 4}, {0, 4}, {-3, 4}, {-3, 0}, {-3, -4}, {0, -4}, {3, -4}}
        For i = 0 To 7
            Dim dx = d(i, 0), dy = d(i, 1), len = Sqrt(dx ^ 2 + dy ^ 2)
            Dim nx = 2 * dy / len, ny = -2 * dx / len
            Near({1 + nx, 1 + ny, 1 + dx + nx, 1 + dy + ny}, calc.VecParaMoveRight(1, 1, 1 + dx, 1 + dy, 2))
            Near({1 - nx, 1 - ny, 1 + dx - nx, 1 + dy - ny}, calc.VecParaMoveLeft(1, 1, 1 + dx, 1 + dy, 2))
            calc.MakeLine(1, 1, 1 + dx, 1 + dy)
            Dim r = calc.VecParaMoveRightC(2)
            Near({1 + nx, 1 + ny, 1 + dx + nx, 1 + dy + ny}, {r.StPoint.ptX, r.StPoint.ptY, r.EnPoint.ptX, r.EnPoint.ptY})
            Dim l = calc.VecParaMoveLeftC(2)
            Near({1 - nx, 1 - ny, 1 + dx - nx, 1 + dy - ny}, {l.StPoint.ptX, l.StPoint.ptY, l.EnPoint.ptX, l.EnPoint.ptY})
        Next
    End Sub

    ' L16. The corner (0,0)-(10,0)-(10,10) with radius 2: the left offsets y = 2 and x = 8 meet
    ' at the centre (8,2), which touches the sides at (8,0) and (10,2); the right offsets y = -2
    ' and x = 12 meet at (12,-2), touching at (12,0) and (10,-2).
    <Fact>
    Public Sub L16_CornerRounding()
        Near({8, 2, 8, 0, 10, 2}, calc.LineIntRoundL(0, 0, 10, 0, 10, 0, 10, 10, 2))
        Near({12, -2, 12, 0, 10, -2}, calc.LineIntRoundR(0, 0, 10, 0, 10, 0, 10, 10, 2))
    End Sub

    ' L17. Radius 5 about (0,0) and radius 5 about (3,4): 6x + 8y = 25 and x² - 3x - 9.75 = 0,
    ' so x = (3 ± √48) / 2 and y = (25 - 6x) / 8. The point nearer (5,0) comes first.
    <Fact>
    Public Sub L17_CircleAndCircle()
        Dim xa = (3 + Sqrt(48)) / 2, xb = (3 - Sqrt(48)) / 2
        Near({xa, (25 - 6 * xa) / 8, xa, (25 - 6 * xa) / 8}, calc.ArcIntSec(5, 0, 0, 0, 0, 0, 0, 0, 5, 5, 3, 4))
        Near({xa, (25 - 6 * xa) / 8, xb, (25 - 6 * xb) / 8}, calc.ArcIntSec2(5, 0, 0, 0, 0, 0, 0, 0, 5, 5, 3, 4))
        Near({xb, (25 - 6 * xb) / 8, xa, (25 - 6 * xa) / 8}, calc.ArcIntSec2(-5, 5, 0, 0, 0, 0, 0, 0, 5, 5, 3, 4))
    End Sub

    ' Circles that do not meet give zeros, off the X axis and on it; a centre on the X axis puts the chord at
    ' x = (rd1² - rd2² + X0²) / 2·X0, which for radii 5 and 3 and centre (6,0) is 52/12, y = ±√(25 - x²).
    <Fact>
    Public Sub L17_ApartAndOnTheAxis()
        Near({0, 0, 0, 0}, calc.ArcIntSec(3, 3, 0, 0, 0, 0, 0, 0, 1, 1, 0, 5))
        Near({0, 0, 0, 0}, calc.ArcIntSec2(3, 3, 0, 0, 0, 0, 0, 0, 1, 1, 0, 5))
        Near({0, 0, 0, 0}, calc.ArcIntSec(3, 3, 0, 0, 0, 0, 0, 0, 1, 1, 5, 0))
        Near({0, 0, 0, 0}, calc.ArcIntSec2(3, 3, 0, 0, 0, 0, 0, 0, 1, 1, 5, 0))
        Dim x = 52 / 12, y = Sqrt(25 - x ^ 2)
        Near({x, y, x, y}, calc.ArcIntSec(4, 10, 0, 0, 0, 0, 0, 0, 5, 3, 6, 0))
        Near({x, y, x, -y}, calc.ArcIntSec2(4, 10, 0, 0, 0, 0, 0, 0, 5, 3, 6, 0))
    End Sub

    ' L18. Radius 5 about the origin and the line y = x meet at ±(√12.5, √12.5). (0,4)-(4,0)
    ' crosses the radius to the first point and picks it; (0,-4)-(-4,0) picks the other.
    <Fact>
    Public Sub L18_CircleAndLine()
        Dim r = Sqrt(12.5)
        Near({r, r, r, r}, calc.ArcSegIntSec(0, 4, 4, 0, -10, -10, 10, 10, 5))
        Near({-r, -r, -r, -r}, calc.ArcSegIntSec(0, -4, -4, 0, -10, -10, 10, 10, 5))
        Near({r, r, r, r}, calc.ArcSegIntSec2(0, 4, 4, 0, -10, -10, 10, 10, 5))
    End Sub

    ' The axis-parallel branches: y = 3 meets the circle at (±4,3), x = 3 at (3,±4); x = 10 misses it.
    ' An end of the picking segment on an end of the line is returned as it is.
    <Fact>
    Public Sub L18_AxisLinesMissesAndSharedEnds()
        Near({4, 3, 4, 3}, calc.ArcSegIntSec(2, 0, 2, 5, -10, 3, 10, 3, 5))
        Near({3, -4, 3, -4}, calc.ArcSegIntSec(0, -2, 5, -2, 3, -10, 3, 10, 5))
        Near({0, 0, 0, 0}, calc.ArcSegIntSec(0, 0, 1, 1, 10, -10, 10, 10, 5))
        Near({10, 3, 10, 3}, calc.ArcSegIntSec(10, 3, 0, 0, -10, 3, 10, 3, 5))
        Near({10.05, 3, 10.05, 3}, calc.ArcSegIntSec2(10.05, 3, 0, 0, -10, 3, 10, 3, 5))
    End Sub

    ' L19. The 10 by 10 square: (5,5) is inside, (15,5) outside, (10.5,5) within 1 unit of the edge.
    <Fact>
    Public Sub L19_PointInOutline()
        SetOutline(0, 0, 10, 0, 10, 0, 10, 10, 10, 10, 0, 10, 0, 10, 0, 0)
        Assert.True(calc.JdgPntInPoly(5, 5))
        Assert.False(calc.JdgPntInPoly(15, 5))
        Assert.True(calc.JdgPntInPoly(10.5, 5))
        Assert.True(calc.JdgPntInPoly2(5, 5))
        Assert.False(calc.JdgPntInPoly2(15, 5))
        Assert.True(calc.JdgPntInPoly3(5, 5))
        Assert.False(calc.JdgPntInPoly3(15, 5))
        Assert.False(calc.JdgPntInPoly3(10.5, 5))
    End Sub

    ' The same square with its corners cut away: its sides' lines still close it, so (5,8.5) is
    ' inside, but the raw sides leave the gap by (10,8.5) open to JdgPntInPoly2's ray.
    <Fact>
    Public Sub L19_OutlineWithGapsIsClosedAtTheCorners()
        SetOutline(0, 0, 7, 0, 10, 3, 10, 7, 7, 10, 3, 10, 0, 7, 0, 3)
        Assert.True(calc.JdgPntInPoly(5, 8.5))
        Assert.True(calc.JdgPntInPoly3(5, 8.5))
        Assert.False(calc.JdgPntInPoly2(5, 8.5))
    End Sub

    ' L20. Slopes 0 and 0.01 are parallel only within JdgParallelL's 0.02; vertical matches vertical only.
    <Fact>
    Public Sub L20_Parallel()
        Assert.True(calc.JdgParallel(0, 0, 10, 0, 0, 5, 10, 5))
        Assert.False(calc.JdgParallel(0, 0, 10, 0, 0, 5, 10, 5.1))
        Assert.True(calc.JdgParallelL(0, 0, 10, 0, 0, 5, 10, 5.1))
        Assert.False(calc.JdgParallelL(0, 0, 10, 0, 0, 5, 10, 5.5))
        Assert.True(calc.JdgParallel(3, 0, 3, 10, 7, 10, 7, 0))
        Assert.False(calc.JdgParallel(3, 0, 3, 10, 0, 0, 10, 10))
        Assert.False(calc.JdgParallelL(0, 0, 10, 10, 3, 0, 3, 10))
    End Sub

    ' L21. Between +X and +Y from (0,0) the middle line runs along the bisector (1,1)/√2, half of
    ' the π/2 angle off each; between +X and -Y along (1,-1)/√2. Two parallel lines y = 0 and y = 4
    ' give the line y = 2.
    <Fact>
    Public Sub L21_MiddleLine()
        Dim h = 10 / Sqrt(2)
        Near({0, 0, h, h, PI / 4}, calc.MidLineMake(0, 0, 10, 0, 0, 0, 0, 10, 10))
        Near({0, 0, h, -h, PI / 4}, calc.MidLineMake(0, 0, 10, 0, 0, 0, 0, -10, 10))
        Near({0, 2, 10, 2, PI}, calc.MidLineMake(0, 0, 10, 0, 0, 4, 10, 4, 10))
        ' Opposite directions from one start point: a line of length 10 across it, along the normal.
        Near({0, 5, 0, -5, 2 * PI}, calc.MidLineMake(0, 0, 10, 0, 0, 0, -10, 0, 10))
    End Sub

    ' L22. A clockwise 1000 square offset 200 inwards becomes 600 by 600: smaller, and not empty.
    ' Run counter-clockwise the offset goes outwards; an offset of 500 leaves nothing.
    <Fact>
    Public Sub L22_OutlineOffsetCheck()
        SetOutline(0, 0, 0, 1000, 0, 1000, 1000, 1000, 1000, 1000, 1000, 0, 1000, 0, 0, 0)
        Assert.True(calc.ChckLine())
        calc.LengthDft = 500
        Assert.False(calc.ChckLine())
        calc.LengthDft = 0
        SetOutline(0, 0, 1000, 0, 1000, 0, 1000, 1000, 1000, 1000, 0, 1000, 0, 1000, 0, 0)
        Assert.False(calc.ChckLine())
    End Sub

End Class
