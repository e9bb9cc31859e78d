Imports System.Math

Public Class Calculation2D

    Public Class PointType
        Public Property ptX() As Double
        Public Property ptY() As Double
    End Class

    ''' <summary>
    ''' Line given by two end points; the constructor creates both PointType objects so callers can
    ''' assign ptX/ptY straight away, which is how MakeLine, VecParaMoveRightC/LeftC and
    ''' LineIntSecCC read and write it.
    ''' </summary>
    Public Class LineType
        Public Sub New()
            StPoint = New PointType
            EnPoint = New PointType
        End Sub

        Public Property StPoint() As PointType
        Public Property EnPoint() As PointType
    End Class

    Public Class PolygonType
        Public Sub New()
            StPoint = New PointType
            EnPoint = New PointType
        End Sub

        Public Property StPoint() As PointType
        Public Property EnPoint() As PointType
        Public Property inAngle() As Double
    End Class

    Public Class VectorType
        Public Property amtX() As Double
        Public Property amtY() As Double
    End Class

    ''' <summary>
    ''' Parallel coordinate arrays sized by point_nm as an upper bound, because VB ReDim takes the
    ''' last index: point_nm 3 gives four slots, indices 0 to 3.
    ''' </summary>
    Public Class PointType2
        Public PointNm As Integer
        Public ptX() As Double
        Public ptY() As Double

        Public Sub New(point_nm As Integer)
            PointNm = point_nm
            ReDim ptX(PointNm)
            ReDim ptY(PointNm)
        End Sub

        ''' <summary>
        ''' Default indexer, so p(i) reads ptX(i). The property is typed Integer, so a read converts
        ''' the stored Double with round-half-to-even (2.5 gives 2, 3.5 gives 4), and a Double
        ''' passed to the setter is rounded the same way before being stored.
        ''' </summary>
        Default Public Property XVal(ByVal ix As Integer) As Integer
            Get
                XVal = ptX(ix)
            End Get
            Set(ByVal value As Integer)
                ptX(ix) = value
            End Set
        End Property

        Public Property YVal(ByVal ix As Integer) As Integer
            Get
                YVal = ptY(ix)
            End Get
            Set(ByVal value As Integer)
                ptY(ix) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Chain of segments stored as four parallel arrays, segment n running from (X1(n),Y1(n)) to
    ''' (X2(n),Y2(n)); AreaCalC, AreaCal and ChckLine build and read it through the arrays, not
    ''' through StPoint/EnPoint.
    ''' </summary>
    Public Class LineType2
        Public i As Integer
        Public PointNm As Integer
        Public X1() As Double, Y1() As Double
        Public X2() As Double, Y2() As Double
        Public StPoint As PointType2
        Public EnPoint As PointType2
        Public Sub New(point_nm As Integer)
            PointNm = point_nm
            StPoint = New PointType2(PointNm)
            EnPoint = New PointType2(PointNm)
            ReDim X1(PointNm)
            ReDim Y1(PointNm)
            ReDim X2(PointNm)
            ReDim Y2(PointNm)
        End Sub

        ''' <summary>
        ''' Setting this changes PointNm alone; the arrays keep the size chosen in the constructor,
        ''' so a larger value does not make more slots available.
        ''' </summary>
        Public Property GetPointNm() As Integer
            Get
                GetPointNm = PointNm
            End Get
            Set(ByVal value As Integer)
                PointNm = value
            End Set
        End Property

        ''' <summary>
        ''' Default indexer over X1; like the other accessors in this class it is typed Integer, so
        ''' reads and writes round to whole numbers with ties to even.
        ''' </summary>
        Default Public Property X1Val(ByVal ix As Integer) As Integer
            Get
                X1Val = X1(ix)
            End Get
            Set(ByVal value As Integer)
                X1(ix) = value
            End Set
        End Property
        Public Property Y1Val(ByVal ix As Integer) As Integer
            Get
                Y1Val = Y1(ix)
            End Get
            Set(ByVal value As Integer)
                Y1(ix) = value
            End Set
        End Property

        Public Property X2Val(ByVal ix As Integer) As Integer
            Get
                X2Val = X2(ix)
            End Get
            Set(ByVal value As Integer)
                X2(ix) = value
            End Set
        End Property
        Public Property Y2Val(ByVal ix As Integer) As Integer
            Get
                Y2Val = Y2(ix)
            End Get
            Set(ByVal value As Integer)
                Y2(ix) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Offset distance used by ChckLine; the initial 0 makes ChckLine fall back to 200.
    ''' </summary>
    Private _LengthDft As Integer = 0
    ''' <summary>
    ''' Highest index of the shared boundary arrays, so the chain holds BoundNm+1 segments; it and
    ''' the four arrays below are Shared and set together by LineBoundary.
    ''' </summary>
    Public Shared BoundNm As Integer
    Public Shared stLineX1() As Double
    Public Shared stLineY1() As Double
    Public Shared stLineX2() As Double
    Public Shared stLineY2() As Double
    Private _Point As PointType = New PointType
    ''' <summary>
    ''' Pivot point added back by the five-argument PntVctRttnOrgnC/WC overloads and by
    ''' PntVctRttnAnyC, so it must be set through AnyPnt before those calls.
    ''' </summary>
    Private _AnyPnt As PointType = New PointType
    Private _Line As LineType = New LineType
    Private _Vector As VectorType = New VectorType
    Private _Polygon As PolygonType = New PolygonType
    ''' <summary>
    ''' Scratch segment: MakeLine and LineIntRoundR/L write it, VecParaMoveRightC/LeftC read it, so
    ''' a write must come before each read; the AreaCalC parameter and the AreaCal local of the same
    ''' name hide it.
    ''' </summary>
    Private stLine As LineType = New LineType


    Public Property Point() As PointType
        Get
            Point = _Point
        End Get
        Set(ByVal value As PointType)
            _Point = value
        End Set
    End Property


    Public Property AnyPnt() As PointType
        Get
            AnyPnt = _AnyPnt
        End Get
        Set(ByVal value As PointType)
            _AnyPnt = value
        End Set
    End Property


    Public Property Line() As LineType
        Get
            Line = _Line
        End Get
        Set(ByVal value As LineType)
            _Line = value
        End Set
    End Property


    ''' <summary>
    ''' MidLineMake writes this property as scratch when it builds its ray, so any value a caller
    ''' stored here is overwritten by that call.
    ''' </summary>
    Public Property Vector() As VectorType
        Get
            Vector = _Vector
        End Get
        Set(ByVal value As VectorType)
            _Vector = value
        End Set
    End Property


    Public Property Polygon() As PolygonType
        Get
            Polygon = _Polygon
        End Get
        Set(ByVal value As PolygonType)
            _Polygon = value
        End Set
    End Property

    Public Property LengthDft As Integer
        Get
            LengthDft = _LengthDft
        End Get
        Set(value As Integer)
            _LengthDft = value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer of the class itself: calc(i) reads or writes stLineX1(i). The arrays are
    ''' Shared, so the instance used makes no difference, and LineBoundary must have sized them
    ''' first or the access fails on a null or too-short array.
    ''' </summary>
    Default Public Property BoundX1(ByVal ix As Integer) As Double
        Get
            BoundX1 = stLineX1(ix)
        End Get
        Set(ByVal value As Double)
            stLineX1(ix) = value
        End Set
    End Property

    Public Property BoundY1(ByVal ix As Integer) As Double
        Get
            BoundY1 = stLineY1(ix)
        End Get
        Set(ByVal value As Double)
            stLineY1(ix) = value
        End Set
    End Property

    Public Property BoundX2(ByVal ix As Integer) As Double
        Get
            BoundX2 = stLineX2(ix)
        End Get
        Set(ByVal value As Double)
            stLineX2(ix) = value
        End Set
    End Property

    Public Property BoundY2(ByVal ix As Integer) As Double
        Get
            BoundY2 = stLineY2(ix)
        End Get
        Set(ByVal value As Double)
            stLineY2(ix) = value
        End Set
    End Property

    ''' <summary>
    ''' ReDim without Preserve reallocates all four arrays with upper bound int, giving int+1 zeroed
    ''' entries and discarding any earlier boundary; LineBoundary(3) prepares a four-segment chain.
    ''' </summary>
    Public Shared Sub LineBoundary(int As Integer)
        BoundNm = int
        ReDim stLineX1(int)
        ReDim stLineY1(int)
        ReDim stLineX2(int)
        ReDim stLineY2(int)
    End Sub

    ''' <summary>
    ''' Loads the four coordinates into the private stLine scratch segment so that VecParaMoveRightC
    ''' or VecParaMoveLeftC, which take no coordinates, can offset it next.
    ''' </summary>
    Function MakeLine(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As LineType
        stLine.StPoint.ptX = X1
        stLine.StPoint.ptY = Y1
        stLine.EnPoint.ptX = X2
        stLine.EnPoint.ptY = Y2
    End Function

    ''' <summary>
    ''' Atan(1)*4 is 4·(π/4) = π, so 90 gives 1.5708 and 180 gives π.
    ''' </summary>
    Function DegToRad(deg As Double) As Double
        Dim pi As Double = Atan(1) * 4
        DegToRad = deg * pi / 180
    End Function

    Function RadToDeg(rad As Double) As Double
        Dim pi As Double = Atan(1) * 4
        RadToDeg = rad * 180 / pi
    End Function

    ''' <summary>
    ''' Uses tan θ = √(1−c²)/c written as √(1/c² − 1); c = 0.5 gives √3 and Atan returns 1.0472 rad
    ''' (60°). Because c is squared, c and −c give the same value and results stay in [0, π/2]; c =
    ''' 0 makes 1/c² infinite and Atan returns π/2, while |c| &gt; 1 makes the Sqrt argument
    ''' negative and the result NaN.
    ''' </summary>
    Public Function GetAcos(c As Double) As Double
        Dim d As Double
        d = Atan(Sqrt(1 / (c ^ 2) - 1))
        GetAcos = d
    End Function

    ''' <summary>
    ''' Uses tan θ = s/√(1−s²) squared as 1/(1−s²) − 1; s = 0.5 gives √(1/3) ≈ 0.577 and Atan
    ''' returns 0.5236 rad (30°). The sign of s is lost by squaring, and s = ±1 divides by zero,
    ''' giving infinity and hence π/2.
    ''' </summary>
    Public Function GetAsin(s As Double) As Double
        Dim d As Double
        d = Atan(Sqrt(1 / (1 - s ^ 2) - 1))
        GetAsin = d
    End Function

    ''' <summary>
    ''' Displacement P1→P2 as the two-element array {dx, dy}; DotProduct, CrossProduct, the
    ''' AdjustLineSeg methods and LineSegExtend copy it element by element with For Each into
    ''' indices 0 and 1.
    ''' </summary>
    Function AxisToVector(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Double()
        Dim Vct(1) As Double
        Vct(0) = X2 - X1
        Vct(1) = Y2 - Y1
        AxisToVector = Vct
    End Function

    Function AxisToVectorC(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As VectorType
        Dim vctxy As VectorType = New VectorType
        vctxy.amtX = X2 - X1
        vctxy.amtY = Y2 - Y1
        AxisToVectorC = vctxy
    End Function


    ''' <summary>
    ''' Divides P1→P2 by its length; (0,0)-(3,4) has length 5 and gives (0.6, 0.8). A zero-length
    ''' input skips the division and returns (0,0) instead of NaN, so anything scaled by the result
    ''' is moved by nothing.
    ''' </summary>
    Function AxisToUnit(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Double()
        Dim vctxy(1) As Double
        Dim unitxy(1) As Double
        Dim VctSize As Double
        vctxy(0) = X2 - X1
        vctxy(1) = Y2 - Y1
        VctSize = Sqrt(vctxy(0) ^ 2 + vctxy(1) ^ 2)
        If VctSize > 0 Then
            unitxy(0) = vctxy(0) / VctSize
            unitxy(1) = vctxy(1) / VctSize
        End If
        AxisToUnit = unitxy
    End Function

    ''' <summary>
    ''' Same normalisation as AxisToUnit returned as a VectorType; MakeInazuma and MidLineMake take
    ''' their unit directions from it.
    ''' </summary>
    Function AxisToUnitC(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As VectorType
        Dim vctxy(1) As Double
        Dim VctSize As Double
        Dim UnitVct As VectorType = New VectorType
        vctxy(0) = X2 - X1
        vctxy(1) = Y2 - Y1
        VctSize = Sqrt(vctxy(0) ^ 2 + vctxy(1) ^ 2)
        If VctSize > 0 Then
            UnitVct.amtX = vctxy(0) / VctSize
            UnitVct.amtY = vctxy(1) / VctSize
        End If
        AxisToUnitC = UnitVct
    End Function

    ''' <summary>
    ''' Normalises a vector given by components; (0,0) returns (0,0). The AdjustLineSeg methods and
    ''' LineSegExtend use this after AxisToVector.
    ''' </summary>
    Function VectorToUnit(X As Double, Y As Double) As Double()
        Dim vctxy(1) As Double
        Dim VctSize As Double
        VctSize = Sqrt(X ^ 2 + Y ^ 2)
        If VctSize > 0 Then
            vctxy(0) = X / VctSize
            vctxy(1) = Y / VctSize
        End If
        VectorToUnit = vctxy
    End Function

    ''' <summary>
    ''' VectorType form of VectorToUnit; the arrow builders pass it the back vector from P2 to P1.
    ''' </summary>
    Function VectorToUnitC(Vct As VectorType) As VectorType
        Dim VctSize As Double
        Dim UnitVct As VectorType = New VectorType
        VctSize = Sqrt(Vct.amtX ^ 2 + Vct.amtY ^ 2)
        If VctSize > 0 Then
            UnitVct.amtX = Vct.amtX / VctSize
            UnitVct.amtY = Vct.amtY / VctSize
        End If
        VectorToUnitC = UnitVct
    End Function

    ''' <summary>
    ''' Counterclockwise rotation by R radians in a y-up frame using the standard 2×2 matrix; (1,0)
    ''' rotated by π/2 gives (0,1) up to rounding.
    ''' </summary>
    Function VctRotation(X As Double, Y As Double, R As Double) As Double()
        Dim vctxy(1) As Double
        vctxy(0) = X * Cos(R) - Y * Sin(R)
        vctxy(1) = X * Sin(R) + Y * Cos(R)
        VctRotation = vctxy
    End Function

    ''' <summary>
    ''' Negates R and applies the same matrix, which rotates clockwise; (1,0) by π/2 gives (0,−1). R
    ''' is passed ByVal, so the caller's angle is unchanged.
    ''' </summary>
    Function VctRotationW(X As Double, Y As Double, R As Double) As Double()
        Dim vctxy(1) As Double
        R = -1 * R
        vctxy(0) = X * Cos(R) - Y * Sin(R)
        vctxy(1) = X * Sin(R) + Y * Cos(R)
        VctRotationW = vctxy
    End Function

    ''' <summary>
    ''' VectorType form of VctRotation; returns a new object and leaves Vct unchanged.
    ''' </summary>
    Function VctRotationC(Vct As VectorType, R As Double) As VectorType
        Dim vct1 As VectorType = New VectorType
        vct1.amtX = Vct.amtX * Cos(R) - Vct.amtY * Sin(R)
        vct1.amtY = Vct.amtX * Sin(R) + Vct.amtY * Cos(R)
        VctRotationC = vct1
    End Function
    ''' <summary>
    ''' Clockwise VectorType rotation; the arrow builders and MidLineMake pair it with VctRotationC
    ''' to get mirror-image directions.
    ''' </summary>
    Function VctRotationWC(Vct As VectorType, R As Double) As VectorType
        Dim vct1 As VectorType = New VectorType
        R = -1 * R
        vct1.amtX = Vct.amtX * Cos(R) - Vct.amtY * Sin(R)
        vct1.amtY = Vct.amtX * Sin(R) + Vct.amtY * Cos(R)
        VctRotationWC = vct1
    End Function

    ''' <summary>
    ''' Rotates the point about the origin counterclockwise; same formula and result as VctRotation.
    ''' </summary>
    Function PntVctRttnOrgnC(X1 As Double, Y1 As Double, R As Double) As Double()
        Dim vct(1) As Double
        vct(0) = X1 * Cos(R) - Y1 * Sin(R)
        vct(1) = X1 * Sin(R) + Y1 * Cos(R)
        PntVctRttnOrgnC = vct
    End Function

    ''' <summary>
    ''' Clockwise rotation about the origin via the negated angle.
    ''' </summary>
    Function PntVctRttnOrgnWC(X1 As Double, Y1 As Double, R As Double) As Double()
        Dim vct(1) As Double
        R = -1 * R
        vct(0) = X1 * Cos(R) - Y1 * Sin(R)
        vct(1) = X1 * Sin(R) + Y1 * Cos(R)
        PntVctRttnOrgnWC = vct
    End Function

    ''' <summary>
    ''' Rotation about the origin driven by a cosine/sine pair (vctX = cos, vctY = sin) instead of
    ''' an angle, so a unit vector can be passed directly; (2,0) with (0,1) gives (0,2). A vector
    ''' that is not unit length also scales the point by its length.
    ''' </summary>
    Function PntVctRttnOrgnC(X1 As Double, Y1 As Double, vctX As Double, vctY As Double) As PointType
        Dim Pnt1 As PointType = New PointType
        Pnt1.ptX = X1 * vctX - Y1 * vctY
        Pnt1.ptY = X1 * vctY + Y1 * vctX
        PntVctRttnOrgnC = Pnt1
    End Function


    ''' <summary>
    ''' Rotates (X1,Y1) about the origin, then adds the AnyPnt property's coordinates, so AnyPnt
    ''' must hold the intended translation beforehand.
    ''' </summary>
    Function PntVctRttnOrgnC(X1 As Double, Y1 As Double, AnyX As Double, AnyY As Double, R As Double) As Double()
        Dim vct(1) As Double
        vct(0) = X1 * Cos(R) - Y1 * Sin(R) + AnyPnt.ptX
        vct(1) = X1 * Sin(R) + Y1 * Cos(R) + AnyPnt.ptY
        PntVctRttnOrgnC = vct
    End Function

    ''' <summary>
    ''' Clockwise counterpart: the angle is negated before the same rotate-then-translate by AnyPnt.
    ''' </summary>
    Function PntVctRttnOrgnWC(X1 As Double, Y1 As Double, AnyX As Double, AnyY As Double, R As Double) As Double()
        Dim vct(1) As Double
        R = -1 * R
        vct(0) = X1 * Cos(R) - Y1 * Sin(R) + AnyPnt.ptX
        vct(1) = X1 * Sin(R) + Y1 * Cos(R) + AnyPnt.ptY
        PntVctRttnOrgnWC = vct
    End Function

    ''' <summary>
    ''' Rotation about the pivot in AnyPnt: the point is shifted so the pivot sits at the origin,
    ''' turned by the cosine/sine pair, and shifted back. With AnyPnt (1,1), point (2,1) and (vctX,
    ''' vctY) = (0,1): offset (1,0) becomes (0,1), giving (1,2).
    ''' </summary>
    Function PntVctRttnAnyC(X1 As Double, Y1 As Double, AnyX As Double, AnyY As Double, vctX As Double, vctY As Double) As PointType
        Dim Pnt1 As PointType = New PointType
        Dim b1 As Double, b2 As Double
        b1 = X1 - AnyPnt.ptX
        b2 = Y1 - AnyPnt.ptY
        Pnt1.ptX = b1 * vctX - b2 * vctY + AnyPnt.ptX
        Pnt1.ptY = b1 * vctY + b2 * vctX + AnyPnt.ptY
        PntVctRttnAnyC = Pnt1
    End Function

    ''' <summary>
    ''' Classifies P1→P2 by the signs of dx and dy: 1 to 4 for the open quadrants counterclockwise
    ''' from upper right, 0.5, 1.5, 2.5 and 3.5 for the right, up, left and down axis directions,
    ''' and 0 for no movement. Comparisons are exact, so dx = 1e-12 counts as positive.
    ''' VecParaMoveRight/Left and their C forms branch on these codes.
    ''' </summary>
    Function VecDirection(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Single
        Dim tempX As Double, tempY As Double
        Dim RtnDir As Single
        tempX = X2 - X1
        tempY = Y2 - Y1
        If tempX > 0 And tempY > 0 Then
            RtnDir = 1    '右上
        ElseIf tempX < 0 And tempY > 0 Then
            RtnDir = 2    '左上
        ElseIf tempX < 0 And tempY < 0 Then
            RtnDir = 3    '左下
        ElseIf tempX > 0 And tempY < 0 Then
            RtnDir = 4    '右下
        ElseIf tempX = 0 And tempY = 0 Then
            RtnDir = 0    '＊停止
        ElseIf tempX > 0 And tempY = 0 Then
            RtnDir = 0.5  '→
        ElseIf tempX < 0 And tempY = 0 Then
            RtnDir = 2.5  '←
        ElseIf tempX = 0 And tempY > 0 Then
            RtnDir = 1.5  '↑
        ElseIf tempX = 0 And tempY < 0 Then
            RtnDir = 3.5  '↓
        End If
        VecDirection = RtnDir
    End Function

    ''' <summary>
    ''' Degrees plus minutes/60 plus seconds/3600; 35, 15, 36 gives 35 + 0.25 + 0.01 = 35.26. The
    ''' inputs are Single, so their precision is limited before the sum.
    ''' </summary>
    Function Deg6to10(a As Single, b As Single, c As Single) As Double
        Dim s As Double
        s = a + b / 60 + c / 3600
        Deg6to10 = s
    End Function

    ''' <summary>
    ''' Splits by repeated Floor: 12.5 gives {12, 30, 0}. Floor rounds toward negative infinity, so
    ''' −1.5 gives {−2, 30, 0}, and seconds are truncated rather than rounded.
    ''' </summary>
    Function Deg10to6(K As Double) As Double()
        Dim s(2) As Double
        Dim X As Double, Y As Double, Z As Double
        X = Math.Floor(K)
        Y = Math.Floor((K - X) * 60)
        Z = Math.Floor(((K - X) * 60 - Y) * 60)
        s(0) = X
        s(1) = Y
        s(2) = Z
        Deg10to6 = s
    End Function

    ''' <summary>
    ''' The (−b + √D)/(2a) root of ax² + bx + c = 0; a = 1, b = −3, c = 2 gives D = 1 and root 2.
    ''' When D &lt; 0 nothing is assigned and 0 is returned; a = 0 divides by zero.
    ''' </summary>
    Function PlsSolution(a As Double, b As Double, c As Double) As Double
        Dim re As Double, pr As Double
        If (b ^ 2 - 4 * a * c) >= 0 Then
            pr = (-1 * b + Sqrt(b ^ 2 - 4 * a * c)) / (2 * a)
            re = pr
        End If
        PlsSolution = re
    End Function

    ''' <summary>
    ''' The (−b − √D)/(2a) root; a = 1, b = −3, c = 2 gives 1, and D &lt; 0 returns 0 as in
    ''' PlsSolution.
    ''' </summary>
    Function MnsSolution(a As Double, b As Double, c As Double) As Double
        Dim re As Double, pr As Double
        If (b ^ 2 - 4 * a * c) >= 0 Then
            pr = (-1 * b - Sqrt(b ^ 2 - 4 * a * c)) / (2 * a)
            re = pr
        End If
        MnsSolution = re
    End Function

    '内積計算
    Function DotProduct(X0 As Double, Y0 As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Double
        ' Dot product of P0→P1 and P0→P2, with P0 as the shared start of both vectors; P0 (0,0),
        ' P1 (1,0), P2 (0,1) gives 0, and a negative result means the angle at P0 exceeds 90°. The
        ' For Each loops only move AxisToVector's two elements into tmpxy.
        Dim re As Double
        Dim tmpxy(1) As Double, i As Integer, tmpx As Double, tmpy As Double, tmpz As Double, tmpw As Double
        Dim Ar() As Double = AxisToVector(X0, Y0, X1, Y1)
        i = 0
        For Each nn In Ar
            tmpxy(i) = nn
            i += 1
        Next
        tmpx = tmpxy(0)
        tmpy = tmpxy(1)
        i = 0
        Ar = AxisToVector(X0, Y0, X2, Y2)
        For Each nn In Ar
            tmpxy(i) = nn
            i += 1
        Next
        tmpz = tmpxy(0)
        tmpw = tmpxy(1)
        re = tmpx * tmpz + tmpy * tmpw
        DotProduct = re
    End Function

    '外積の計算
    Function CrossProduct(X0 As Double, Y0 As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Double
        ' z-component of (P0→P1) × (P0→P2): positive when P2 lies counterclockwise of P1 as seen
        ' from P0 in a y-up frame, zero when the three points are collinear. P0 (0,0), P1 (1,0),
        ' P2 (0,1) gives 1. Its absolute value is twice the triangle's area, which LineSegDst
        ' divides by the base length.
        Dim re As Double
        Dim tmpxy(1) As Double, i As Integer, tmpx As Double, tmpy As Double, tmpz As Double, tmpw As Double
        Dim Ar() As Double = AxisToVector(X0, Y0, X1, Y1)
        i = 0
        For Each nn In Ar
            tmpxy(i) = nn
            i += 1
        Next
        tmpx = tmpxy(0)
        tmpy = tmpxy(1)
        i = 0
        Ar = AxisToVector(X0, Y0, X2, Y2)
        For Each nn In Ar
            tmpxy(i) = nn
            i += 1
        Next
        tmpz = tmpxy(0)
        tmpw = tmpxy(1)
        re = tmpx * tmpw - tmpy * tmpz
        CrossProduct = re
    End Function

    '法線ベクトルの計算
    Function NormalVectorRC(Vct As VectorType) As VectorType
        ' Every branch yields (y, −x), the vector turned 90° clockwise in a y-up frame with its
        ' length kept; (1,0) gives (0,−1) and (0,0) stays (0,0). This is the side of travel that
        ' VecParaMoveRight offsets toward and that NormalPntToSegLine uses to build its
        ' perpendicular.
        Dim Nvct As VectorType = New VectorType
        If Vct.amtX = 0 And Vct.amtY = 0 Then
            Nvct.amtX = 0
            Nvct.amtY = 0
        ElseIf Vct.amtX = 0 Then
            Nvct.amtX = Vct.amtY
            Nvct.amtY = 0
        ElseIf Vct.amtY = 0 Then
            Nvct.amtX = 0
            Nvct.amtY = Vct.amtX * -1
        Else
            Nvct.amtX = Vct.amtY
            Nvct.amtY = Vct.amtX * -1
        End If
        NormalVectorRC = Nvct
    End Function

    '法線ベクトルの計算
    Function NormalVectorR(X As Double, Y As Double) As Double()
        ' Array form of NormalVectorRC: (X, Y) becomes (Y, −X), so (3,4) gives (4,−3).
        Dim vctxy(1) As Double
        If X = 0 And Y = 0 Then
            vctxy(0) = 0
            vctxy(1) = 0
        ElseIf X = 0 Then
            vctxy(0) = Y
            vctxy(1) = 0
        ElseIf Y = 0 Then
            vctxy(0) = 0
            vctxy(1) = X * -1
        Else
            vctxy(0) = Y
            vctxy(1) = X * -1
        End If
        NormalVectorR = vctxy
    End Function

    ''' <summary>
    ''' Every branch yields (−y, x), the counterclockwise normal with the same length; (1,0) gives
    ''' (0,1). It always points opposite to NormalVectorRC, which is how MakeInazuma puts its two
    ''' middle vertices on opposite sides of the line.
    ''' </summary>
    Function NormalVectorLC(Vct As VectorType) As VectorType
        Dim Nvct As VectorType = New VectorType
        If Vct.amtX = 0 And Vct.amtY = 0 Then
            Nvct.amtX = 0
            Nvct.amtY = 0
        ElseIf Vct.amtX = 0 Then
            Nvct.amtX = Vct.amtY * -1
            Nvct.amtY = 0
        ElseIf Vct.amtY = 0 Then
            Nvct.amtX = 0
            Nvct.amtY = Vct.amtX
        Else
            Nvct.amtX = Vct.amtY * -1
            Nvct.amtY = Vct.amtX
        End If
        NormalVectorLC = Nvct
    End Function

    '法線ベクトルの計算
    Function NormalVectorL(X As Double, Y As Double) As Double()
        ' Array form of NormalVectorLC: (3,4) gives (−4,3).
        Dim vctxy(1) As Double
        If X = 0 And Y = 0 Then
            vctxy(0) = 0
            vctxy(1) = 0
        ElseIf X = 0 Then
            vctxy(0) = Y * -1
            vctxy(1) = 0
        ElseIf Y = 0 Then
            vctxy(0) = 0
            vctxy(1) = X
        Else
            vctxy(0) = Y * -1
            vctxy(1) = X
        End If
        NormalVectorL = vctxy
    End Function

    ''' <summary>
    ''' Point at distance L from P1 in the direction of P2; (0,0)-(3,4) with L = 2 gives (1.2, 1.6)
    ''' and L = 5 gives (3,4). A negative L goes back past P1, and a zero-length segment returns P1
    ''' because VectorToUnit yields (0,0).
    ''' </summary>
    Function AdjustLineSegEdg(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim vctxy(1) As Double, vctxy0(1) As Double
        Dim Ar() As Double, j As Integer
        Dim VectorX As Double, VectorY As Double
        j = 0
        Ar = AxisToVector(X1, Y1, X2, Y2)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        VectorX = vctxy(0)
        VectorY = vctxy(1)
        j = 0
        Ar = VectorToUnit(VectorX, VectorY)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        vctxy0(0) = X1 + L * vctxy(0)
        vctxy0(1) = Y1 + L * vctxy(1)
        AdjustLineSegEdg = vctxy0
    End Function

    ''' <summary>
    ''' Same construction as AdjustLineSegEdg, returned as a PointType.
    ''' </summary>
    Function AdjustLineSegEdgC(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As PointType
        Dim vctxy(1) As Double
        Dim Ar() As Double, j As Integer
        Dim VectorX As Double, VectorY As Double
        Dim ptn As PointType = New PointType
        j = 0
        Ar = AxisToVector(X1, Y1, X2, Y2)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        VectorX = vctxy(0)
        VectorY = vctxy(1)
        j = 0
        Ar = VectorToUnit(VectorX, VectorY)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        ptn.ptX = X1 + L * vctxy(0)
        ptn.ptY = Y1 + L * vctxy(1)
        AdjustLineSegEdgC = ptn
    End Function

    ''' <summary>
    ''' Same construction anchored at P2, so a positive L extends the segment beyond P2: (0,0)-(3,4)
    ''' with L = 5 gives (6,8).
    ''' </summary>
    Function AdjustLineSegEdg2(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim vctxy(1) As Double, vctxy0(1) As Double
        Dim Ar() As Double, j As Integer
        Dim VectorX As Double, VectorY As Double
        j = 0
        Ar = AxisToVector(X1, Y1, X2, Y2)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        VectorX = vctxy(0)
        VectorY = vctxy(1)
        j = 0
        Ar = VectorToUnit(VectorX, VectorY)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        vctxy0(0) = X2 + L * vctxy(0)
        vctxy0(1) = Y2 + L * vctxy(1)
        AdjustLineSegEdg2 = vctxy0
    End Function

    ''' <summary>
    ''' PointType form of AdjustLineSegEdg2.
    ''' </summary>
    Function AdjustLineSegEdg2C(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As PointType
        Dim vctxy(1) As Double
        Dim Ar() As Double, j As Integer
        Dim VectorX As Double, VectorY As Double
        Dim ptn As PointType = New PointType
        j = 0
        Ar = AxisToVector(X1, Y1, X2, Y2)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        VectorX = vctxy(0)
        VectorY = vctxy(1)
        j = 0
        Ar = VectorToUnit(VectorX, VectorY)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        ptn.ptX = X2 + L * vctxy(0)
        ptn.ptY = Y2 + L * vctxy(1)
        AdjustLineSegEdg2C = ptn
    End Function

    ''' <summary>
    ''' Returns {x1, y1, x2, y2} of a segment of length L lying along P1–P2 and centred on its
    ''' midpoint; (0,0)-(4,0) with L = 2 gives (3,0) then (1,0), the first point being on the P2
    ''' side. A zero-length input returns the midpoint twice.
    ''' </summary>
    Function AdjustLineSegCnt(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim vctxy(1) As Double
        Dim Ar() As Double, j As Integer
        Dim Xc As Double, Yc As Double
        Dim VectorX As Double, VectorY As Double
        Dim ptn1(3) As Double
        Xc = (X1 + X2) / 2
        Yc = (Y1 + Y2) / 2
        j = 0
        Ar = AxisToVector(X1, Y1, X2, Y2)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        VectorX = vctxy(0)
        VectorY = vctxy(1)
        j = 0
        Ar = VectorToUnit(VectorX, VectorY)
        For Each nn In Ar
            vctxy(j) = nn
            j += 1
        Next
        ptn1(0) = Xc + L / 2 * vctxy(0)
        ptn1(1) = Yc + L / 2 * vctxy(1)
        ptn1(2) = Xc + L / 2 * vctxy(0) * -1
        ptn1(3) = Yc + L / 2 * vctxy(1) * -1
        AdjustLineSegCnt = ptn1
    End Function

    ''' <summary>
    ''' Foot of the perpendicular from (pX1, pY1) to the infinite line through the segment: a second
    ''' point is made by adding the segment's right-hand normal to the given point, and LineIntSec
    ''' crosses that perpendicular with the segment's line. The foot can lie outside the segment.
    ''' Segment (0,0)-(10,0) and point (4,3): normal (0,−10), second point (4,−7), result (4,0).
    ''' </summary>
    Function NormalPntToSegLine(pX1 As Double, pY1 As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Double()
        Dim vctxy(3) As Double
        Dim unit1(1) As Double, sumx As Double, sumy As Double
        Dim i As Integer
        Dim dX As Double, dY As Double
        dX = NormalVectorRC(AxisToVectorC(X1, Y1, X2, Y2)).amtX
        dY = NormalVectorRC(AxisToVectorC(X1, Y1, X2, Y2)).amtY
        sumx = pX1 + dX
        sumy = pY1 + dY
        i = 0
        ' LineIntSec returns four values; after a computed intersection both pairs hold the same
        ' point, so the first two are kept.
        For Each tmp In LineIntSec(X1, Y1, X2, Y2, pX1, pY1, sumx, sumy)
            vctxy(i) = tmp
            i += 1
        Next
        unit1(0) = vctxy(0)
        unit1(1) = vctxy(1)
        NormalPntToSegLine = unit1
    End Function

    ''' <summary>
    ''' PointType form of NormalPntToSegLine; LineIntRoundR/L use it to find where a fillet arc
    ''' touches each original line.
    ''' </summary>
    Function NormalPntToSegLineC(pX1 As Double, pY1 As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As PointType
        Dim sumx As Double, sumy As Double
        Dim dX As Double, dY As Double
        Dim pnt1 As PointType = New PointType
        dX = NormalVectorRC(AxisToVectorC(X1, Y1, X2, Y2)).amtX
        dY = NormalVectorRC(AxisToVectorC(X1, Y1, X2, Y2)).amtY
        sumx = pX1 + dX
        sumy = pY1 + dY
        pnt1.ptX = LineIntSecC(X1, Y1, X2, Y2, pX1, pY1, sumx, sumy).ptX
        pnt1.ptY = LineIntSecC(X1, Y1, X2, Y2, pX1, pY1, sumx, sumy).ptY
        NormalPntToSegLineC = pnt1
    End Function


    ''' <summary>
    ''' Distance from the point to the infinite line through X1,Y1–X2,Y2, computed as |cross
    ''' product| / base length. Point (0,1) with segment (0,0)-(2,0): cross product 2, base 2,
    ''' distance 1. Points beyond the segment's ends are measured to the extended line, not to the
    ''' nearer endpoint.
    ''' </summary>
    Function LineSegDst(pX1 As Double, pY1 As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Double
        Dim teibun As Double, teibun2 As Double
        teibun2 = Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
        ' Segments no longer than 0.0001 are treated as a single point and the plain distance to
        ' P1 is returned, which avoids dividing by a near-zero length.
        If teibun2 <= 0.0001 Then
            teibun = Sqrt((pX1 - X1) ^ 2 + (pY1 - Y1) ^ 2)
            Return teibun
        Else
            LineSegDst = Abs(CrossProduct(pX1, pY1, X1, Y1, X2, Y2)) / teibun2
        End If
    End Function

    '多角形の面積を求める(Calculation2D)
    Public Function AreaCalC(stLine As LineType2, PointNm As Integer) As Double
        ' Signed area by the shoelace formula in the form Σ xᵢ(yᵢ₊₁ − yᵢ₋₁) / 2 over the segment
        ' start points X1/Y1; the end points X2/Y2 are not read. PointNm is the last index and
        ' must be at least 1. The unit square (0,0),(1,0),(1,1),(0,1) with PointNm 3 gives terms
        ' 0, 1, 1, 0 and area 1; counterclockwise order in a y-up frame is positive, clockwise
        ' negative.
        Dim re As Double, Area As Double
        Dim LX1 As Double, LY1 As Double, LY3 As Double
        Area = 0
        For i = 0 To PointNm
            ' The first and last vertices take their missing neighbour from the other end of the
            ' array, which closes the polygon without a repeated vertex.
            If i = 0 Then
                LX1 = stLine.X1(i)
                LY1 = stLine.Y1(PointNm)
                LY3 = stLine.Y1(i + 1)
            ElseIf i < PointNm Then
                LX1 = stLine.X1(i)
                LY1 = stLine.Y1(i - 1)
                LY3 = stLine.Y1(i + 1)
            Else
                LX1 = stLine.X1(PointNm)
                LY1 = stLine.Y1(PointNm - 1)
                LY3 = stLine.Y1(0)
            End If
            Area = Area + LX1 * (LY3 - LY1)
        Next
        re = Area / 2
        AreaCalC = re
    End Function

    ''' <summary>
    ''' Copies the shared boundary into a LineType2 and applies the same shoelace sum as AreaCalC
    ''' with PointNm = BoundNm; the sign follows the vertex order in the same way.
    ''' </summary>
    Public Function AreaCal() As Double
        Dim re As Double, Area As Double
        Dim LX1 As Double, LY1 As Double, LY3 As Double
        Dim i As Integer, PointNm As Integer
        Dim stLine As LineType2 = New LineType2(BoundNm)
        For i = 0 To BoundNm
            stLine.X1(i) = stLineX1(i)
            stLine.Y1(i) = stLineY1(i)
            stLine.X2(i) = stLineX2(i)
            stLine.Y2(i) = stLineY2(i)
        Next
        Area = 0
        PointNm = BoundNm
        For i = 0 To PointNm
            If i = 0 Then
                LX1 = stLine.X1(i)
                LY1 = stLine.Y1(PointNm)
                LY3 = stLine.Y1(i + 1)
            ElseIf i < PointNm Then
                LX1 = stLine.X1(i)
                LY1 = stLine.Y1(i - 1)
                LY3 = stLine.Y1(i + 1)
            Else
                LX1 = stLine.X1(PointNm)
                LY1 = stLine.Y1(PointNm - 1)
                LY3 = stLine.Y1(0)
            End If
            Area = Area + LX1 * (LY3 - LY1)
        Next
        re = Area / 2
        AreaCal = re
    End Function
    ''線分が原点となす角度
    Public Function SegAngfrmOrgn(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Double
        ' Direction of P1→P2 as an angle in [0, 2π) measured counterclockwise from +x in a y-up
        ' frame. Axis-aligned cases are settled before Atan so Y/x never divides by zero. (1,−1)
        ' gives a reference angle π/4 and then 2π − π/4 = 7π/4; a zero-length segment lands in the
        ' x = 0, Y ≤ 0 branch and gives 3π/2.
        Dim re As Double
        Dim rad As Double
        Dim x As Double, Y As Double
        Dim pi As Double
        pi = Atan(1) * 4
        x = X2 - X1
        Y = Y2 - Y1
        rad = 0
        If Abs(x) = 0 Then
            If Y > 0 Then
                rad = pi * 0.5
            Else
                rad = pi * 1.5
            End If
        ElseIf Abs(Y) = 0 Then
            If x > 0 Then
                rad = 0
            Else
                rad = pi
            End If
        Else
            ' Abs(Atan(Y/x)) is the reference angle in (0, π/2); since x and Y are both non-zero
            ' here, the branches below place it in the quadrant given by their signs.
            rad = Abs(Atan(Y / x))
            If x < 0 And Y >= 0 Then
                rad = pi - rad
            ElseIf x >= 0 And Y < 0 Then
                rad = 2 * pi - rad
            ElseIf x < 0 And Y < 0 Then
                rad = rad + pi
            Else
                rad = rad      'x > 0 And Y > 0
            End If
        End If
        re = rad
        SegAngfrmOrgn = re
    End Function

    ''線分が原点となす角度
    Public Function VctAngfrmOrgnC(Vct As VectorType) As Double
        ' Same angle computation as SegAngfrmOrgn with the components taken from a VectorType;
        ' (0,−3) gives 3π/2 and (−1,0) gives π.
        Dim rad As Double
        Dim x As Double, Y As Double
        Dim pi As Double
        pi = Atan(1) * 4
        x = Vct.amtX
        Y = Vct.amtY
        rad = 0
        If Abs(x) = 0 Then
            If Y > 0 Then
                rad = pi * 0.5
            Else
                rad = pi * 1.5
            End If
        ElseIf Abs(Y) = 0 Then
            If x > 0 Then
                rad = 0
            Else
                rad = pi
            End If
        Else
            rad = Abs(Atan(Y / x))
            If x < 0 And Y >= 0 Then
                rad = pi - rad
            ElseIf x >= 0 And Y < 0 Then
                rad = 2 * pi - rad
            ElseIf x < 0 And Y < 0 Then
                rad = rad + pi
            Else
                rad = rad      'x > 0 And Y > 0
            End If
        End If
        VctAngfrmOrgnC = rad
    End Function


    ''' <summary>
    ''' Returns a new array sorted ascending by repeated selection: each pass takes the smallest
    ''' value whose index is not yet in lst. {3,1,2} gives {1,2,3}, and an empty input gives an
    ''' empty array because ValNm is −1 and the loop does not run. Each pass starts from 100000, so
    ''' the ordering holds for inputs below that value. Work grows with the square of the length.
    ''' </summary>
    Function RowChngLine(Val As Double()) As Double()
        Dim i As Integer, j As Integer, MinVal As Double, MinNm As Integer, MinVal1 As Double
        Dim ValNm As Integer, count As Integer = Val.Count
        Dim MinRow As Double(), lst As New List(Of Integer)
        ValNm = count - 1
        ReDim MinRow(ValNm)
        '順に小さい値の配列番号をListに追加
        For i = 0 To ValNm
            MinVal = 100000
            For j = 0 To ValNm
                If lst.Contains(j) = False Then
                    If Val(j) < MinVal Then
                        MinVal = Val(j)
                        MinNm = j
                        MinVal1 = Val(j)
                    End If
                End If
            Next
            ' Recording indices rather than values is what lets equal values each be taken once,
            ' so {2,2,1} gives {1,2,2}.
            lst.Add(MinNm)
            '----順に小さい値が格納された配列に代入-------
            MinRow(i) = MinVal1
        Next
        lst.Clear()
        RowChngLine = MinRow
    End Function


    ''' <summary>
    ''' Strict crossing test from P1 + t(P2−P1) = P3 + u(P4−P3): t and u are Cramer's-rule ratios
    ''' sharing the cross product of the two directions as denominator. Zero-length and
    ''' near-parallel segments give False, collinear overlaps included. (0,0)-(2,2) against
    ''' (0,2)-(2,0): denominator −8, t = u = 0.5, True. Segments that meet only at an endpoint give
    ''' False because the window excludes the ends.
    ''' </summary>
    Public Function JdgLineIntSec(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        ''線分の交差判定
        JdgLineIntSec = False
        If Abs(X2 - X1) < 0.0001 And Abs(Y2 - Y1) < 0.0001 Or Abs(X4 - X3) < 0.0001 And Abs(Y4 - Y3) < 0.0001 Then
            JdgLineIntSec = False       '位置ベクトルが重複
            Exit Function
        ElseIf Abs((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3)) < 0.0001 Then
            JdgLineIntSec = False       '位置ベクトルの外積が平行判定
            Exit Function
        End If
        Dim pnt00, pnt01 As Double
        ' pnt00 is t along the first segment and pnt01 is u along the second; each is 0 at its
        ' segment's start and 1 at its end.
        pnt00 = ((Y4 - Y3) * (X3 - X1) - (X4 - X3) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
        pnt01 = ((Y2 - Y1) * (X3 - X1) - (X2 - X1) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
        ' The lower bound for u is 0.0001 while t uses 0.000001, so a crossing near the start of
        ' the second segment is rejected over a wider margin than one near the start of the first.
        If 0.000001 < pnt00 And pnt00 < 0.999999 And 0.0001 < pnt01 And pnt01 < 0.999999 Then  '0<pnt00<1 and 0<pnt01<1
            JdgLineIntSec = True        '交差
        End If
    End Function

    ''' <summary>
    ''' Same parametric test with an exact-zero parallel check and the open window 0 &lt; t, u &lt;
    ''' 1, so any hit exactly at an endpoint counts as no crossing; the JdgPntInPoly methods count
    ''' ray crossings with it.
    ''' </summary>
    Public Function JdgLineIntSecS(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        ''線分の交差判定（平行、端点が重なる場合はfalse）
        JdgLineIntSecS = False
        If Abs(X2 - X1) < 0.0001 And Abs(Y2 - Y1) < 0.0001 Or Abs(X4 - X3) < 0.0001 And Abs(Y4 - Y3) < 0.0001 Then
            JdgLineIntSecS = False      '位置ベクトルが重複
            Exit Function
        ElseIf (X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3) = 0 Then
            JdgLineIntSecS = False      '位置ベクトルの外積が平行判定
            Exit Function
        End If
        Dim pnt00, pnt01 As Double
        pnt00 = ((Y4 - Y3) * (X3 - X1) - (X4 - X3) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
        pnt01 = ((Y2 - Y1) * (X3 - X1) - (X2 - X1) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
        If 0 < pnt00 And pnt00 < 1 And 0 < pnt01 And pnt01 < 1 Then     '0<pnt00<1 and 0<pnt01<1
            JdgLineIntSecS = True       '交差
        End If
    End Function

    ''' <summary>
    ''' Touch-or-cross test: any pair of endpoints within 0.0001 in both axes gives True; otherwise
    ''' the parametric test is repeated with each segment taken in both directions so that endpoint
    ''' contacts count.
    ''' </summary>
    Public Function JdgLineIntSec2(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        ''線分の交差判定（端点が接する又は交差する場合はtrue,離れている場合はfalse）
        Dim pnt00 As Double, pnt01 As Double, pnt10 As Double, pnt11 As Double
        Dim pnt20 As Double, pnt21 As Double, pnt30 As Double, pnt31 As Double
        JdgLineIntSec2 = False
        ' These matches set True without leaving; the code below only ever assigns True, so the
        ' result stays True.
        If Abs(X1 - X3) < 0.0001 And Abs(Y1 - Y3) < 0.0001 Or Abs(X1 - X4) < 0.0001 And Abs(Y1 - Y4) < 0.0001 Or Abs(X2 - X3) < 0.0001 And Abs(Y2 - Y3) < 0.0001 Or Abs(X2 - X4) < 0.0001 And Abs(Y2 - Y4) < 0.0001 Then
            JdgLineIntSec2 = True
        ElseIf Abs(X2 - X1) < 0.0001 And Abs(Y2 - Y1) < 0.0001 Or Abs(X4 - X3) < 0.0001 And Abs(Y4 - Y3) < 0.0001 Then
            JdgLineIntSec2 = False       '位置ベクトルが重複
            Exit Function
        End If
        ' Each later block reverses one or both segments: pnt10/11 measure from P2, pnt30/31 from
        ' P4, pnt20/21 from both. A reversed parameter is 1 minus the forward one, so accepting 0
        ' < value < 1.0001 in some orientation admits hits from the very start to just past the
        ' end. A parameter whose denominator is exactly zero stays 0 and fails.
        If (X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3) <> 0 Then
            pnt00 = ((Y4 - Y3) * (X3 - X1) - (X4 - X3) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
            pnt01 = ((Y2 - Y1) * (X3 - X1) - (X2 - X1) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
        End If
        If (X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3) <> 0 Then
            pnt10 = ((Y4 - Y3) * (X3 - X2) - (X4 - X3) * (Y3 - Y2)) / ((X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3))
            pnt11 = ((Y1 - Y2) * (X3 - X2) - (X1 - X2) * (Y3 - Y2)) / ((X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3))
        End If
        If (X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4) <> 0 Then
            pnt20 = ((Y3 - Y4) * (X4 - X2) - (X3 - X4) * (Y4 - Y2)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
            pnt21 = ((Y1 - Y2) * (X4 - X2) - (X1 - X2) * (Y4 - Y2)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
        End If
        If (X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4) <> 0 Then
            pnt30 = ((Y3 - Y4) * (X4 - X1) - (X3 - X4) * (Y4 - Y1)) / ((X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4))
            pnt31 = ((Y2 - Y1) * (X4 - X1) - (X2 - X1) * (Y4 - Y1)) / ((X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4))
        End If
        ' T-junction (0,0)-(2,0) with (1,0)-(1,2): forward t = 0.5 but u = 0 fails 0 < u; with the
        ' second segment reversed pnt30 = 0.5 and pnt31 = 1, which passes, so the result is True.
        If 0 < pnt00 And pnt00 < (1 + 0.0001) And 0 < pnt01 And pnt01 < (1 + 0.0001) Or
            0 < pnt20 And pnt20 < (1 + 0.0001) And 0 < pnt21 And pnt21 < (1 + 0.0001) Or
            0 < pnt10 And pnt10 < (1 + 0.0001) And 0 < pnt11 And pnt11 < (1 + 0.0001) Or
            0 < pnt30 And pnt30 < (1 + 0.0001) And 0 < pnt31 And pnt31 < (1 + 0.0001) Then     '0<pnt00<1 and 0<pnt01<1
            JdgLineIntSec2 = True       '交差（端点が接する場合も含む）
        End If
    End Function

    ''' <summary>
    ''' Endpoint coincidence within 0.0001 gives True; otherwise this behaves like JdgLineIntSecS,
    ''' so a T-junction whose endpoint lies inside the other segment gives False.
    ''' </summary>
    Public Function JdgLineIntSec2S(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        JdgLineIntSec2S = False
        If Abs(X1 - X3) < 0.0001 And Abs(Y1 - Y3) < 0.0001 Or Abs(X1 - X4) < 0.0001 And Abs(Y1 - Y4) < 0.0001 Or
           Abs(X2 - X3) < 0.0001 And Abs(Y2 - Y3) < 0.0001 Or Abs(X2 - X4) < 0.0001 And Abs(Y2 - Y4) < 0.0001 Then
            JdgLineIntSec2S = True
        Else
            If Abs(X2 - X1) < 0.0001 And Abs(Y2 - Y1) < 0.0001 Or Abs(X4 - X3) < 0.0001 And Abs(Y4 - Y3) < 0.0001 Then
                JdgLineIntSec2S = False      '位置ベクトルが重複
            ElseIf (X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3) = 0 Then
                JdgLineIntSec2S = False      '位置ベクトルの外積が平行判定
            Else
                Dim pnt00, pnt01 As Double
                pnt00 = ((Y4 - Y3) * (X3 - X1) - (X4 - X3) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
                pnt01 = ((Y2 - Y1) * (X3 - X1) - (X2 - X1) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
                If 0 < pnt00 And pnt00 < 1 And 0 < pnt01 And pnt01 < 1 Then     '0<pnt00<1 and 0<pnt01<1
                    JdgLineIntSec2S = True       '交差
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same as JdgLineIntSec2 except that endpoints count as coincident within 0.1 in each axis and
    ''' a segment under 0.1 in both axes is treated as degenerate; the parameter window still ends
    ''' at 1.0001.
    ''' </summary>
    Public Function JdgLineIntSec2L(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        ''線分の交差判定（端点が接する又は交差する場合はtrue,離れている場合はfalse）
        Dim pnt00 As Double, pnt01 As Double, pnt10 As Double, pnt11 As Double
        Dim pnt20 As Double, pnt21 As Double, pnt30 As Double, pnt31 As Double
        JdgLineIntSec2L = False
        If Abs(X1 - X3) < 0.1 And Abs(Y1 - Y3) < 0.1 Or Abs(X1 - X4) < 0.1 And Abs(Y1 - Y4) < 0.1 Or Abs(X2 - X3) < 0.1 And Abs(Y2 - Y3) < 0.1 Or Abs(X2 - X4) < 0.1 And Abs(Y2 - Y4) < 0.1 Then
            JdgLineIntSec2L = True
        ElseIf Abs(X2 - X1) < 0.1 And Abs(Y2 - Y1) < 0.1 Or Abs(X4 - X3) < 0.1 And Abs(Y4 - Y3) < 0.1 Then
            JdgLineIntSec2L = False       '位置ベクトルが重複
            Exit Function
        End If
        If (X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3) <> 0 Then
            pnt00 = ((Y4 - Y3) * (X3 - X1) - (X4 - X3) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
            pnt01 = ((Y2 - Y1) * (X3 - X1) - (X2 - X1) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
        End If
        If (X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3) <> 0 Then
            pnt10 = ((Y4 - Y3) * (X3 - X2) - (X4 - X3) * (Y3 - Y2)) / ((X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3))
            pnt11 = ((Y1 - Y2) * (X3 - X2) - (X1 - X2) * (Y3 - Y2)) / ((X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3))
        End If
        If (X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4) <> 0 Then
            pnt20 = ((Y3 - Y4) * (X4 - X2) - (X3 - X4) * (Y4 - Y2)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
            pnt21 = ((Y1 - Y2) * (X4 - X2) - (X1 - X2) * (Y4 - Y2)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
        End If
        If (X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4) <> 0 Then
            pnt30 = ((Y3 - Y4) * (X4 - X1) - (X3 - X4) * (Y4 - Y1)) / ((X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4))
            pnt31 = ((Y2 - Y1) * (X4 - X1) - (X2 - X1) * (Y4 - Y1)) / ((X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4))
        End If
        If 0 < pnt00 And pnt00 < (1 + 0.0001) And 0 < pnt01 And pnt01 < (1 + 0.0001) Or
            0 < pnt20 And pnt20 < (1 + 0.0001) And 0 < pnt21 And pnt21 < (1 + 0.0001) Or
            0 < pnt10 And pnt10 < (1 + 0.0001) And 0 < pnt11 And pnt11 < (1 + 0.0001) Or
            0 < pnt30 And pnt30 < (1 + 0.0001) And 0 < pnt31 And pnt31 < (1 + 0.0001) Then     '0<pnt00<1 and 0<pnt01<1
            JdgLineIntSec2L = True       '交差（端点が接する場合も含む）
        End If
    End Function

    ''' <summary>
    ''' Touch, cross or collinear-overlap test. A distance screen exits first, then endpoint
    ''' coincidence, zero-length segments, a shared vertical or horizontal line and near-parallel
    ''' lines with equal intercepts are settled, and any remaining case goes through the same
    ''' four-orientation parametric check as JdgLineIntSec2.
    ''' </summary>
    Public Function JdgLineIntSec3(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        Dim bx1 As Double, bx2 As Double, bx3 As Double, bx4 As Double, bx5 As Double, bx6 As Double
        Dim by1 As Double, by2 As Double, by3 As Double, by4 As Double, by5 As Double, by6 As Double
        JdgLineIntSec3 = False
        Dim tei1 As Double, tei2 As Double, tei3 As Double       '1と3の辺の長さ、2と4の辺の長さを比べ
        Dim d1, d2, d3, d4 As Double        '1と3、1と4、2と3、2と4、の長さ
        tei1 = Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)        '1と3の辺の長さ
        tei2 = Sqrt((X4 - X3) ^ 2 + (Y4 - Y3) ^ 2)        '2と4の辺の長さ、
        tei3 = tei1 + tei2
        d1 = Sqrt((X3 - X1) ^ 2 + (Y3 - Y1) ^ 2)
        d2 = Sqrt((X4 - X1) ^ 2 + (Y4 - Y1) ^ 2)
        d3 = Sqrt((X3 - X2) ^ 2 + (Y3 - Y2) ^ 2)
        d4 = Sqrt((X4 - X2) ^ 2 + (Y4 - Y2) ^ 2)
        ' If any endpoint of one segment is farther from an endpoint of the other than the two
        ' lengths combined, the segments cannot share a point; (0,0)-(1,0) and (5,0)-(6,0) have
        ' combined length 2 and d1 = 5, so the result is False.
        If d1 > tei3 Or d2 > tei3 Or d3 > tei3 Or d4 > tei3 Then      '外接スクウェア完全に離れている場合　Exit
            Exit Function
        ElseIf Abs(X1 - X3) < 0.0001 And Abs(Y1 - Y3) < 0.0001 Or Abs(X1 - X4) < 0.0001 And Abs(Y1 - Y4) < 0.0001 Or Abs(X2 - X3) < 0.0001 And Abs(Y2 - Y3) < 0.0001 Or Abs(X2 - X4) < 0.0001 And Abs(Y2 - Y4) < 0.0001 Then
            JdgLineIntSec3 = True
        ElseIf Abs(X2 - X1) < 0.0001 And Abs(Y2 - Y1) < 0.0001 Or Abs(X4 - X3) < 0.0001 And Abs(Y4 - Y3) < 0.0001 Then
            JdgLineIntSec3 = False       '位置ベクトルが重複
            Exit Function
        ElseIf Abs(X2 - X1) < 0.0001 And Abs(X4 - X3) < 0.0001 And Abs(X3 - X1) < 0.0001 Then
            ' Both segments vertical within 0.0001 on the same x give True without comparing their
            ' y ranges; the distance screen above is what limits how far apart they may be.
            JdgLineIntSec3 = True       'X軸上の垂線
            Exit Function
        ElseIf Abs(Y2 - Y1) < 0.0001 And Abs(Y4 - Y3) < 0.0001 And Abs(Y3 - Y1) < 0.0001 Then
            JdgLineIntSec3 = True       'Y軸上の垂線
            Exit Function
        ElseIf Abs((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3)) < 0.0001 Then      'Y=ax+bの形に変換して判定
            ' Near-parallel lines are compared as y = a·x + b: equal intercepts within 0.0001 mean
            ' both lie on one line and give True, while different intercepts fall through to the
            ' parametric check.
            bx1 = (Y2 - Y1) / (X2 - X1)
            bx2 = (Y4 - Y3) / (X4 - X3)
            bx3 = Y1 - bx1 * X1
            bx4 = Y3 - bx2 * X3
            If Abs(bx3 - bx4) < 0.0001 Then       '位置ベクトルの外積が平行判定、切片が等しければ重複する
                JdgLineIntSec3 = True
                Exit Function
            End If
        End If
        If (X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3) <> 0 Then
            by1 = ((Y4 - Y3) * (X3 - X1) - (X4 - X3) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
            by2 = ((Y2 - Y1) * (X3 - X1) - (X2 - X1) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
        End If
        If (X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3) <> 0 Then
            by3 = ((Y4 - Y3) * (X3 - X2) - (X4 - X3) * (Y3 - Y2)) / ((X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3))
            by4 = ((Y1 - Y2) * (X3 - X2) - (X1 - X2) * (Y3 - Y2)) / ((X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3))
        End If
        If (X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4) <> 0 Then
            by5 = ((Y3 - Y4) * (X4 - X2) - (X3 - X4) * (Y4 - Y2)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
            by6 = ((Y1 - Y2) * (X4 - X2) - (X1 - X2) * (Y4 - Y2)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
        End If
        If (X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4) <> 0 Then
            bx5 = ((Y3 - Y4) * (X4 - X1) - (X3 - X4) * (Y4 - Y1)) / ((X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4))
            bx6 = ((Y2 - Y1) * (X4 - X1) - (X2 - X1) * (Y4 - Y1)) / ((X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4))
        End If
        ' Same four-orientation window as JdgLineIntSec2, reached when none of the shortcuts above
        ' decided the result.
        If 0 < by1 And by1 < (1 + 0.0001) And 0 < by2 And by2 < (1 + 0.0001) Or
                0 < by5 And by5 < (1 + 0.0001) And 0 < by6 And by6 < (1 + 0.0001) Or
                0 < by3 And by3 < (1 + 0.0001) And 0 < by4 And by4 < (1 + 0.0001) Or
                0 < bx5 And bx5 < (1 + 0.0001) And 0 < bx6 And bx6 < (1 + 0.0001) Then     '平行線が逆方向に同一線上存在
            JdgLineIntSec3 = True       '交差（端点が接する場合も含む）
        End If
    End Function

    ''' <summary>
    ''' JdgLineIntSec3 with every 0.0001 tolerance widened to 0.01, including the upper end of the
    ''' parameter window, which becomes 1.01.
    ''' </summary>
    Public Function JdgLineIntSec3L(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        Dim bx1 As Double, bx2 As Double, bx3 As Double, bx4 As Double, bx5 As Double, bx6 As Double
        Dim by1 As Double, by2 As Double, by3 As Double, by4 As Double, by5 As Double, by6 As Double
        JdgLineIntSec3L = False
        Dim tei1 As Double, tei2 As Double, tei3 As Double       '1と3の辺の長さ、2と4の辺の長さを比べ
        Dim d1, d2, d3, d4 As Double        '1と3、1と4、2と3、2と4、の長さ
        tei1 = Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)        '1と3の辺の長さ
        tei2 = Sqrt((X4 - X3) ^ 2 + (Y4 - Y3) ^ 2)        '2と4の辺の長さ、
        tei3 = tei1 + tei2
        d1 = Sqrt((X3 - X1) ^ 2 + (Y3 - Y1) ^ 2)
        d2 = Sqrt((X4 - X1) ^ 2 + (Y4 - Y1) ^ 2)
        d3 = Sqrt((X3 - X2) ^ 2 + (Y3 - Y2) ^ 2)
        d4 = Sqrt((X4 - X2) ^ 2 + (Y4 - Y2) ^ 2)
        If d1 > tei3 Or d2 > tei3 Or d3 > tei3 Or d4 > tei3 Then      '外接スクウェア完全に離れている場合　Exit
            Exit Function
        ElseIf Abs(X1 - X3) < 0.01 And Abs(Y1 - Y3) < 0.01 Or Abs(X1 - X4) < 0.01 And Abs(Y1 - Y4) < 0.01 Or Abs(X2 - X3) < 0.01 And Abs(Y2 - Y3) < 0.01 Or Abs(X2 - X4) < 0.01 And Abs(Y2 - Y4) < 0.01 Then
            JdgLineIntSec3L = True
        ElseIf Abs(X2 - X1) < 0.01 And Abs(Y2 - Y1) < 0.01 Or Abs(X4 - X3) < 0.01 And Abs(Y4 - Y3) < 0.01 Then
            JdgLineIntSec3L = False       '位置ベクトルが重複
            Exit Function
        ElseIf Abs(X2 - X1) < 0.01 And Abs(X4 - X3) < 0.01 And Abs(X3 - X1) < 0.01 Then
            JdgLineIntSec3L = True       'X軸上の垂線
            Exit Function
        ElseIf Abs(Y2 - Y1) < 0.01 And Abs(Y4 - Y3) < 0.01 And Abs(Y3 - Y1) < 0.01 Then
            JdgLineIntSec3L = True       'Y軸上の垂線
            Exit Function
        ElseIf Abs((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3)) < 0.01 Then      'Y=ax+bの形に変換して判定
            bx1 = (Y2 - Y1) / (X2 - X1)
            bx2 = (Y4 - Y3) / (X4 - X3)
            bx3 = Y1 - bx1 * X1
            bx4 = Y3 - bx2 * X3
            If Abs(bx3 - bx4) < 0.01 Then       '位置ベクトルの外積が平行判定、切片が等しければ重複する
                JdgLineIntSec3L = True
                Exit Function
            End If
        End If
        If (X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3) <> 0 Then
            by1 = ((Y4 - Y3) * (X3 - X1) - (X4 - X3) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
            by2 = ((Y2 - Y1) * (X3 - X1) - (X2 - X1) * (Y3 - Y1)) / ((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3))
        End If
        If (X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3) <> 0 Then
            by3 = ((Y4 - Y3) * (X3 - X2) - (X4 - X3) * (Y3 - Y2)) / ((X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3))
            by4 = ((Y1 - Y2) * (X3 - X2) - (X1 - X2) * (Y3 - Y2)) / ((X1 - X2) * (Y4 - Y3) - (Y1 - Y2) * (X4 - X3))
        End If
        If (X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4) <> 0 Then
            by5 = ((Y3 - Y4) * (X4 - X2) - (X3 - X4) * (Y4 - Y2)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
            by6 = ((Y1 - Y2) * (X4 - X2) - (X1 - X2) * (Y4 - Y2)) / ((X1 - X2) * (Y3 - Y4) - (Y1 - Y2) * (X3 - X4))
        End If
        If (X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4) <> 0 Then
            bx5 = ((Y3 - Y4) * (X4 - X1) - (X3 - X4) * (Y4 - Y1)) / ((X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4))
            bx6 = ((Y2 - Y1) * (X4 - X1) - (X2 - X1) * (Y4 - Y1)) / ((X2 - X1) * (Y3 - Y4) - (Y2 - Y1) * (X3 - X4))
        End If
        If 0 < by1 And by1 < (1 + 0.01) And 0 < by2 And by2 < (1 + 0.01) Or
                0 < by5 And by5 < (1 + 0.01) And 0 < by6 And by6 < (1 + 0.01) Or
                0 < by3 And by3 < (1 + 0.01) And 0 < by4 And by4 < (1 + 0.01) Or
                0 < bx5 And bx5 < (1 + 0.01) And 0 < bx6 And bx6 < (1 + 0.01) Then     '平行線が逆方向に同一線上存在
            JdgLineIntSec3L = True       '交差（端点が接する場合も含む）
        End If
    End Function

    '水平で重複する線かを判定する
    Public Function JdgLineHolizon(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        ' Tests whether both segments lie on one common line, whatever their direction or overlap:
        ' True for two vertical segments on the same x within 0.0001, or for near-parallel
        ' segments whose y-intercepts agree within 0.0001. (0,0)-(1,1) and (5,5)-(6,6) give True
        ' although they are far apart. Zero-length input gives False.
        Dim bx1, bx2, bx3, bx4 As Double
        JdgLineHolizon = False
        If Abs(X2 - X1) < 0.0001 And Abs(Y2 - Y1) < 0.0001 Or Abs(X4 - X3) < 0.0001 And Abs(Y4 - Y3) < 0.0001 Then
            JdgLineHolizon = False       '位置ベクトルが重複
            Exit Function
        ElseIf Abs(X2 - X1) < 0.0001 And Abs(X4 - X3) < 0.0001 And Abs(X3 - X1) < 0.0001 Then
            JdgLineHolizon = True        'X軸上の垂線
            Exit Function
        ElseIf Abs((X2 - X1) * (Y4 - Y3) - (Y2 - Y1) * (X4 - X3)) < 0.0001 Then
            bx1 = (Y2 - Y1) / (X2 - X1)
            bx2 = (Y4 - Y3) / (X4 - X3)
            bx3 = Y1 - bx1 * X1
            bx4 = Y3 - bx2 * X3
            If Abs(bx3 - bx4) < 0.0001 Then      '位置ベクトルの外積が平行判定
                JdgLineHolizon = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Point-on-segment test with an absolute tolerance of 1 unit: the point must be within 1 of
    ''' the extended line (LineSegDst) and less than the length plus 1 from each endpoint, which
    ''' confines it to the segment lengthened by about 1 at each end. For (0,0)-(10,0), (5, 0.5) and
    ''' (10.5, 0) are True; (12,0) is False because 12 is not below 11.
    ''' </summary>
    Public Function JdgLineSegPoint(pX1 As Double, pY1 As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Boolean
        If Abs(X2 - X1) < 0.0001 And Abs(Y2 - Y1) < 0.0001 Then
            JdgLineSegPoint = False      '位置ベクトルが重複
            Exit Function
        End If
        JdgLineSegPoint = False
        Dim dist1 As Double
        Dim pnt0_1 As Double, pnt0_2 As Double
        dist1 = Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
        pnt0_1 = Sqrt((X1 - pX1) ^ 2 + (Y1 - pY1) ^ 2)
        pnt0_2 = Sqrt((X2 - pX1) ^ 2 + (Y2 - pY1) ^ 2)
        ' LineSegDst measures to the extended line, so the two endpoint distances below are what
        ' keep the point near the segment itself.
        If LineSegDst(pX1, pY1, X1, Y1, X2, Y2) < 1 Then
            If pnt0_1 < dist1 + 1 And pnt0_2 < dist1 + 1 Then     '線上点存在
                JdgLineSegPoint = True       '交差（端点が接する場合も含む）
            End If
        End If
    End Function

    ''' <summary>
    ''' Stricter variant: both endpoint distances must be below length − 1, which excludes points
    ''' within about 1 unit of either end. For (0,0)-(10,0), (5,0) is True but (0.5,0) is False
    ''' since 9.5 is not below 9. Segments of length 2 or less never pass, because two distances
    ''' under length − 1 cannot sum to the length.
    ''' </summary>
    Public Function JdgLineSegPointN(pX1 As Double, pY1 As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Boolean
        If Abs(X2 - X1) < 0.0001 And Abs(Y2 - Y1) < 0.0001 Then
            JdgLineSegPointN = False      '位置ベクトルが重複
            Exit Function
        End If
        JdgLineSegPointN = False
        Dim dist1 As Double
        Dim pnt0_1 As Double, pnt0_2 As Double
        dist1 = Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
        pnt0_1 = Sqrt((X1 - pX1) ^ 2 + (Y1 - pY1) ^ 2)
        pnt0_2 = Sqrt((X2 - pX1) ^ 2 + (Y2 - pY1) ^ 2)
        If LineSegDst(pX1, pY1, X1, Y1, X2, Y2) < 1 Then
            If pnt0_1 < dist1 - 1 And pnt0_2 < dist1 - 1 Then     '線上点存在
                JdgLineSegPointN = True       '交差（端点が接する場合も含む）
            End If
        End If
    End Function

    ''' <summary>
    ''' Same as JdgLineSegPoint with the tolerance widened to 10 and inclusive endpoint bounds;
    ''' ChckLine uses it to decide whether two collinear boundary pieces meet end to start.
    ''' </summary>
    Public Function JdgLineSegPointL(pX1 As Double, pY1 As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Boolean
        If Abs(X2 - X1) < 0.0001 And Abs(Y2 - Y1) < 0.0001 Then
            JdgLineSegPointL = False      '位置ベクトルが重複
            Exit Function
        End If
        JdgLineSegPointL = False
        Dim dist1 As Double
        Dim pnt0_1 As Double, pnt0_2 As Double
        dist1 = Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
        pnt0_1 = Sqrt((X1 - pX1) ^ 2 + (Y1 - pY1) ^ 2)
        pnt0_2 = Sqrt((X2 - pX1) ^ 2 + (Y2 - pY1) ^ 2)
        If LineSegDst(pX1, pY1, X1, Y1, X2, Y2) < 10 Then
            If pnt0_1 <= dist1 + 10 And pnt0_2 <= dist1 + 10 Then     '線上点存在
                JdgLineSegPointL = True       '交差（端点が接する場合も含む）
            End If
        End If
    End Function

    ''' <summary>
    ''' True when the segments are collinear (JdgLineHolizon) and at least one endpoint of either
    ''' lies on the other within JdgLineSegPoint's 1-unit tolerance, so pieces that overlap or just
    ''' touch along a shared line both qualify.
    ''' </summary>
    Public Function JdgLineIncruding(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        JdgLineIncruding = False
        If JdgLineHolizon(X1, Y1, X2, Y2, X3, Y3, X4, Y4) Then     '平行な線分
            If JdgLineSegPoint(X3, Y3, X1, Y1, X2, Y2) Or JdgLineSegPoint(X4, Y4, X1, Y1, X2, Y2) Or
                JdgLineSegPoint(X1, Y1, X3, Y3, X4, Y4) Or JdgLineSegPoint(X2, Y2, X3, Y3, X4, Y4) Then     '存Segに点Dst1有
                JdgLineIncruding = True        '包含
            End If
        End If
    End Function

    ''' <summary>
    ''' Identical segments in either direction give True at once; otherwise collinear segments
    ''' qualify when an endpoint sits inside the other with JdgLineSegPointN's 1-unit margin, so
    ''' pieces that merely touch end to end give False.
    ''' </summary>
    Public Function JdgLineIncrudingN(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        JdgLineIncrudingN = False
        If Abs(X3 - X1) < 0.0001 And Abs(Y3 - Y1) < 0.0001 And Abs(X4 - X2) < 0.0001 And Abs(Y4 - Y2) < 0.0001 Then     '完全一致
            JdgLineIncrudingN = True
        ElseIf Abs(X4 - X1) < 0.0001 And Abs(Y4 - Y1) < 0.0001 And Abs(X3 - X2) < 0.0001 And Abs(Y3 - Y2) < 0.0001 Then     '完全一致２
            JdgLineIncrudingN = True
        ElseIf JdgLineHolizon(X1, Y1, X2, Y2, X3, Y3, X4, Y4) Then     '平行な線分
            If JdgLineSegPointN(X3, Y3, X1, Y1, X2, Y2) Or JdgLineSegPointN(X4, Y4, X1, Y1, X2, Y2) Or
                JdgLineSegPointN(X1, Y1, X3, Y3, X4, Y4) Or JdgLineSegPointN(X2, Y2, X3, Y3, X4, Y4) Then     '存SegにDst1以内の点有
                JdgLineIncrudingN = True        '包含
            End If
        End If
    End Function

    ''' <summary>
    ''' Tests whether the ray that starts at (pX1,pY1) and passes through (pX2,pY2) hits the first
    ''' segment: t must lie in (0, 1.0001) while u only needs to be positive, so hits beyond
    ''' (pX2,pY2) count. Parallel input leaves both parameters 0 and gives False. Segment
    ''' (0,0)-(0,10) with a ray from (5,5) through (4,5): t = 0.5, u = 5, True.
    ''' </summary>
    Public Function JdgLineExtendEnd(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, pX1 As Double, pY1 As Double, pX2 As Double, pY2 As Double) As Boolean
        JdgLineExtendEnd = False
        Dim pnt00, pnt01 As Double
        If Abs(X2 - X1) < 0.000001 And Abs(Y2 - Y1) < 0.000001 Or Abs(pX2 - pX1) < 0.000001 And Abs(pY2 - pY1) < 0.000001 Then       '位置ベクトルが重複
            pnt00 = 0
            pnt01 = 0
        End If
        If (X2 - X1) * (pY2 - pY1) - (Y2 - Y1) * (pX2 - pX1) = 0 Then       '位置ベクトルの外積が平行判定
            pnt00 = 0
            pnt01 = 0
        Else
            pnt00 = ((pY2 - pY1) * (pX1 - X1) - (pX2 - pX1) * (pY1 - Y1)) / ((X2 - X1) * (pY2 - pY1) - (Y2 - Y1) * (pX2 - pX1))
            pnt01 = ((Y2 - Y1) * (pX1 - X1) - (X2 - X1) * (pY1 - Y1)) / ((X2 - X1) * (pY2 - pY1) - (Y2 - Y1) * (pX2 - pX1))
        End If
        If 0 < pnt00 And pnt00 < (1 + 0.0001) And pnt01 > 0 Then     '0<pnt00<1 and 0<pnt01<1
            JdgLineExtendEnd = True       '交差（端点が接する場合も含む）
        End If
    End Function


    ''' <summary>
    ''' Crossing of the two infinite lines through P1–P2 and P3–P4, returned as {x, y, x, y}. Each
    ''' line is written y = a·x + b and the crossing is x = (b₂ − b₁)/(a₁ − a₂), y = (a₁b₂ −
    ''' a₂b₁)/(a₁ − a₂). (0,0)-(2,2) with (0,2)-(2,0): a₁ = 1, b₁ = 0, a₂ = −1, b₂ = 2, giving
    ''' (1,1).
    ''' </summary>
    Function LineIntSec(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Double()
        Dim vct(3) As Double
        Dim a1 As Double, b1 As Double
        Dim aa As Double, bb As Double
        ' When the first segment's end meets the second's start within 1e-6, that shared point is
        ' returned without any slope arithmetic.
        If Abs(X2 - X3) < 0.000001 And Abs(Y2 - Y3) < 0.000001 Then             '２点一致
            vct(0) = X2
            vct(1) = Y2
            vct(2) = X3
            vct(3) = Y3
        Else
            ' Both lines near-vertical or both near-horizontal (within 1e-5): no crossing is
            ' computed and the result holds P2 and P3 as given.
            If Abs(X4 - X3) < 0.00001 And Abs(X2 - X1) < 0.00001 Or
                Abs(Y4 - Y3) < 0.00001 And Abs(Y2 - Y1) < 0.00001 Then    '平行
            Else
                ' A vertical first line has no slope, so the crossing is read off the second line
                ' at x = X1; the next branch mirrors this for a vertical second line at x = X4.
                If X2 - X1 = 0 And X4 - X3 <> 0 Then        '線分１垂直
                    aa = (Y4 - Y3) / (X4 - X3)
                    ' b is the mean of Y3 − a·X3 and Y4 − a·X4, two values that agree in exact
                    ' arithmetic.
                    bb = (Y3 + Y4 - aa * (X3 + X4)) / 2
                    ' X2, Y2, X3 and Y3 are ByVal copies reused as the output slots, so the
                    ' caller's variables are untouched.
                    X2 = X1
                    X3 = X1
                    Y2 = aa * X1 + bb
                    Y3 = aa * X1 + bb
                ElseIf X4 - X3 = 0 And X2 - X1 <> 0 Then   '線分２垂直
                    a1 = (Y2 - Y1) / (X2 - X1)
                    b1 = (Y1 + Y2 - a1 * (X1 + X2)) / 2
                    X2 = X4
                    X3 = X4
                    Y2 = a1 * X3 + b1
                    Y3 = a1 * X3 + b1
                Else            '傾き２直線
                    If Abs(Y4 - Y3) < 0.00001 And Abs(Y2 - Y1) < 0.00001 Then   'X軸上線分
                    Else
                        a1 = (Y2 - Y1) / (X2 - X1)
                        b1 = (Y1 + Y2 - a1 * (X1 + X2)) / 2
                        aa = (Y4 - Y3) / (X4 - X3)
                        bb = (Y3 + Y4 - aa * (X3 + X4)) / 2
                        ' Exactly equal slopes skip the division, leaving P2 and P3 in the result
                        ' as in the parallel case.
                        If Abs(a1 - aa) > 0 Then
                            X2 = (bb - b1) / (a1 - aa)
                            X3 = (bb - b1) / (a1 - aa)
                            Y2 = (a1 * bb - aa * b1) / (a1 - aa)
                            Y3 = (a1 * bb - aa * b1) / (a1 - aa)
                        End If
                    End If
                End If
            End If
            vct(0) = X2
            vct(1) = Y2
            vct(2) = X3
            vct(3) = Y3
        End If
        LineIntSec = vct
    End Function

    ''' <summary>
    ''' LineIntSec with 0.001 tolerances and one more shortcut; ChckLine uses it to join consecutive
    ''' offset edges.
    ''' </summary>
    Function LineIntSecL(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Double()
        Dim vct(3) As Double
        Dim a1 As Double, b1 As Double
        Dim aa As Double, bb As Double
        If Abs(X2 - X3) < 0.001 And Abs(Y2 - Y3) < 0.001 Then             '２点一致
            vct(0) = X2
            vct(1) = Y2
            vct(2) = X3
            vct(3) = Y3
        ElseIf Abs(X1 - X4) < 0.001 And Abs(Y1 - Y4) < 0.001 Then             '1の終端と3の始端が一致
            ' When the first segment's start meets the second's end, that shared point is
            ' returned, covering pieces passed in the opposite order.
            vct(0) = X1
            vct(1) = Y1
            vct(2) = X4
            vct(3) = Y4
        Else
            If Abs(X4 - X3) < 0.001 And Abs(X2 - X1) < 0.001 Or
                Abs(Y4 - Y3) < 0.001 And Abs(Y2 - Y1) < 0.001 Then    '平行
            Else
                If X2 - X1 = 0 And X4 - X3 <> 0 Then        '線分１垂直
                    aa = (Y4 - Y3) / (X4 - X3)
                    bb = (Y3 + Y4 - aa * (X3 + X4)) / 2
                    X2 = X1
                    X3 = X1
                    Y2 = aa * X1 + bb
                    Y3 = aa * X1 + bb
                ElseIf X4 - X3 = 0 And X2 - X1 <> 0 Then   '線分２垂直
                    a1 = (Y2 - Y1) / (X2 - X1)
                    b1 = (Y1 + Y2 - a1 * (X1 + X2)) / 2
                    X2 = X4
                    X3 = X4
                    Y2 = a1 * X3 + b1
                    Y3 = a1 * X3 + b1
                Else            '傾き２直線
                    If Abs(Y4 - Y3) < 0.001 And Abs(Y2 - Y1) < 0.001 Then   'X軸上線分
                    Else
                        a1 = (Y2 - Y1) / (X2 - X1)
                        b1 = (Y1 + Y2 - a1 * (X1 + X2)) / 2
                        aa = (Y4 - Y3) / (X4 - X3)
                        bb = (Y3 + Y4 - aa * (X3 + X4)) / 2
                        If Abs(a1 - aa) > 0 Then
                            X2 = (bb - b1) / (a1 - aa)
                            X3 = (bb - b1) / (a1 - aa)
                            Y2 = (a1 * bb - aa * b1) / (a1 - aa)
                            Y3 = (a1 * bb - aa * b1) / (a1 - aa)
                        End If
                    End If
                End If
            End If
            vct(0) = X2
            vct(1) = Y2
            vct(2) = X3
            vct(3) = Y3
        End If
        LineIntSecL = vct
    End Function

    ''' <summary>
    ''' Same computation as LineIntSec, returning only the crossing point as a PointType; when no
    ''' crossing is computed the result is P2.
    ''' </summary>
    Function LineIntSecC(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As PointType
        Dim a1 As Double, b1 As Double
        Dim aa As Double, bb As Double
        Dim pnt As PointType = New PointType
        If Abs(X2 - X3) < 0.000001 And Abs(Y2 - Y3) < 0.000001 Then             '２点一致
            pnt.ptX = X2
            pnt.ptY = Y2
        Else
            If Abs(X4 - X3) < 0.00001 And Abs(X2 - X1) < 0.00001 Or
                Abs(Y4 - Y3) < 0.00001 And Abs(Y2 - Y1) < 0.00001 Then    '平行
            Else
                If X2 - X1 = 0 And X4 - X3 <> 0 Then        '線分１垂直
                    aa = (Y4 - Y3) / (X4 - X3)
                    bb = (Y3 + Y4 - aa * (X3 + X4)) / 2
                    X2 = X1
                    X3 = X1
                    Y2 = aa * X1 + bb
                    Y3 = aa * X1 + bb
                ElseIf X4 - X3 = 0 And X2 - X1 <> 0 Then   '線分２垂直
                    a1 = (Y2 - Y1) / (X2 - X1)
                    b1 = (Y1 + Y2 - a1 * (X1 + X2)) / 2
                    X2 = X4
                    X3 = X4
                    Y2 = a1 * X3 + b1
                    Y3 = a1 * X3 + b1
                Else            '傾き２直線
                    If Abs(Y4 - Y3) < 0.00001 And Abs(Y2 - Y1) < 0.00001 Then   'X軸上線分
                    Else
                        a1 = (Y2 - Y1) / (X2 - X1)
                        b1 = (Y1 + Y2 - a1 * (X1 + X2)) / 2
                        aa = (Y4 - Y3) / (X4 - X3)
                        bb = (Y3 + Y4 - aa * (X3 + X4)) / 2
                        If Abs(a1 - aa) > 0 Then
                            X2 = (bb - b1) / (a1 - aa)
                            X3 = (bb - b1) / (a1 - aa)
                            Y2 = (a1 * bb - aa * b1) / (a1 - aa)
                            Y3 = (a1 * bb - aa * b1) / (a1 - aa)
                        End If
                    End If
                End If
            End If
            pnt.ptX = X2
            pnt.ptY = Y2
        End If
        LineIntSecC = pnt
    End Function

    ''' <summary>
    ''' LineIntSecC taking the lines as LineType objects, the form VecParaMoveRightC/LeftC produce
    ''' for LineIntRoundR/L.
    ''' </summary>
    Function LineIntSecCC(Line1 As LineType, Line2 As LineType) As PointType
        Dim X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double
        Dim a1 As Double, b1 As Double
        Dim aa As Double, bb As Double
        Dim pnt As PointType = New PointType
        X1 = Line1.StPoint.ptX
        Y1 = Line1.StPoint.ptY
        X2 = Line1.EnPoint.ptX
        Y2 = Line1.EnPoint.ptY
        X3 = Line2.StPoint.ptX
        Y3 = Line2.StPoint.ptY
        X4 = Line2.EnPoint.ptX
        Y4 = Line2.EnPoint.ptY
        If Abs(X2 - X3) < 0.000001 And Abs(Y2 - Y3) < 0.000001 Then             '２点一致
            pnt.ptX = X2
            pnt.ptY = Y2
        Else
            If Abs(X4 - X3) < 0.00001 And Abs(X2 - X1) < 0.00001 Or
                Abs(Y4 - Y3) < 0.00001 And Abs(Y2 - Y1) < 0.00001 Then    '平行
            Else
                If X2 - X1 = 0 And X4 - X3 <> 0 Then        '線分１垂直
                    aa = (Y4 - Y3) / (X4 - X3)
                    bb = (Y3 + Y4 - aa * (X3 + X4)) / 2
                    X2 = X1
                    X3 = X1
                    Y2 = aa * X1 + bb
                    Y3 = aa * X1 + bb
                ElseIf X4 - X3 = 0 And X2 - X1 <> 0 Then   '線分２垂直
                    a1 = (Y2 - Y1) / (X2 - X1)
                    b1 = (Y1 + Y2 - a1 * (X1 + X2)) / 2
                    X2 = X4
                    X3 = X4
                    Y2 = a1 * X3 + b1
                    Y3 = a1 * X3 + b1
                Else            '傾き２直線
                    If Abs(Y4 - Y3) < 0.00001 And Abs(Y2 - Y1) < 0.00001 Then   'X軸上線分
                    Else
                        a1 = (Y2 - Y1) / (X2 - X1)
                        b1 = (Y1 + Y2 - a1 * (X1 + X2)) / 2
                        aa = (Y4 - Y3) / (X4 - X3)
                        bb = (Y3 + Y4 - aa * (X3 + X4)) / 2
                        If Abs(a1 - aa) > 0 Then
                            X2 = (bb - b1) / (a1 - aa)
                            X3 = (bb - b1) / (a1 - aa)
                            Y2 = (a1 * bb - aa * b1) / (a1 - aa)
                            Y3 = (a1 * bb - aa * b1) / (a1 - aa)
                        End If
                    End If
                End If
            End If
            pnt.ptX = X2
            pnt.ptY = Y2
        End If
        LineIntSecCC = pnt
    End Function

    ''' <summary>
    ''' Angle at the joint between two segments: the first segment's direction is reversed by adding
    ''' π, and the result is the counterclockwise sweep from that reversed direction to the second
    ''' segment's direction, in (0, 2π]. (0,0)-(1,0) then (1,0)-(1,1): reversed first π, second π/2,
    ''' difference −π/2, plus 2π gives 3π/2.
    ''' </summary>
    Public Function SegAngle(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Double
        Dim angl As Double
        Dim pi As Double
        Dim rad1 As Double, rad2 As Double
        pi = Atan(1) * 4
        rad1 = SegAngfrmOrgn(X1, Y1, X2, Y2)
        rad2 = SegAngfrmOrgn(X3, Y3, X4, Y4)
        ' The reversed angle ends up in [0, 2π]; rad1 = π maps to exactly 2π because the test is
        ' strict, and the +4π branch below then handles a difference of exactly −2π.
        If rad1 + pi > pi * 2 Then
            rad1 = rad1 + pi - pi * 2
        Else
            rad1 = rad1 + pi
        End If
        ' A zero difference, meaning both directions coincide, is not greater than 0 and so yields
        ' 2π rather than 0.
        If rad2 - rad1 > 0 Then
            angl = rad2 - rad1
        ElseIf rad2 - rad1 > pi * -2 Then
            angl = rad2 - rad1 + pi * 2
        Else
            angl = rad2 - rad1 + pi * 4
        End If
        SegAngle = angl
    End Function

    ''' <summary>
    ''' Arrowhead at P2 for a line from P1: the unit vector from P2 back toward P1 is rotated ±30°
    ''' and scaled by L, giving {tip, counterclockwise barb, clockwise barb}. P1 (0,0), P2 (10,0), L
    ''' = 1: back vector (−1,0), barbs (9.134, −0.5) and (9.134, 0.5). A zero-length line puts both
    ''' barbs on the tip.
    ''' </summary>
    Function MakeArrow30B(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(5) As Double
        Dim Rlt As Single = 30
        mtrx(0) = X2
        mtrx(1) = Y2
        mtrx(2) = X2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(3) = Y2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        mtrx(4) = X2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(5) = Y2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        MakeArrow30B = mtrx
    End Function

    ''' <summary>
    ''' MakeArrow30B with a 23° half-angle.
    ''' </summary>
    Function MakeArrow23B(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(5) As Double
        Dim Rlt As Single = 23
        mtrx(0) = X2
        mtrx(1) = Y2
        mtrx(2) = X2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(3) = Y2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        mtrx(4) = X2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(5) = Y2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        MakeArrow23B = mtrx
    End Function

    ''' <summary>
    ''' MakeArrow30B with a 15° half-angle.
    ''' </summary>
    Function MakeArrow15B(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(5) As Double
        Dim Rlt As Single = 15
        mtrx(0) = X2
        mtrx(1) = Y2
        mtrx(2) = X2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(3) = Y2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        mtrx(4) = X2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(5) = Y2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        MakeArrow15B = mtrx
    End Function

    ''' <summary>
    ''' Single 15° barb returned as {tip, barb}; the side depends on the x order of the ends.
    ''' </summary>
    Function MakeArrow15P(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(3) As Double
        Dim Rlt As Single = 15
        mtrx(0) = X2
        mtrx(1) = Y2
        ' When P1 is at or right of P2 the back vector is turned counterclockwise, otherwise
        ' clockwise.
        If X1 >= X2 Then
            mtrx(2) = X2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
            mtrx(3) = Y2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        Else
            mtrx(2) = X2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
            mtrx(3) = Y2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        End If
        MakeArrow15P = mtrx
    End Function

    ''' <summary>
    ''' One 30° barb from the clockwise rotation of the back vector; for a line pointing along +x in
    ''' a y-up frame it lies above the shaft.
    ''' </summary>
    Function MakeArrow30PW(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(3) As Double
        Dim Rlt As Single = 30
        mtrx(0) = X2
        mtrx(1) = Y2
        mtrx(2) = X2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(3) = Y2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        MakeArrow30PW = mtrx
    End Function
    ''' <summary>
    ''' Counterclockwise partner of MakeArrow30PW; for a line pointing along +x the barb lies below
    ''' the shaft.
    ''' </summary>
    Function MakeArrow30PA(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(3) As Double, Rlt As Single = 30
        mtrx(0) = X2
        mtrx(1) = Y2
        mtrx(2) = X2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(3) = Y2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        MakeArrow30PA = mtrx
    End Function
    ''' <summary>
    ''' 15° version of MakeArrow30PW.
    ''' </summary>
    Function MakeArrow15PW(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(3) As Double
        Dim Rlt As Single = 15
        mtrx(0) = X2
        mtrx(1) = Y2
        mtrx(2) = X2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(3) = Y2 + VctRotationWC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        MakeArrow15PW = mtrx
    End Function
    ''' <summary>
    ''' 15° version of MakeArrow30PA.
    ''' </summary>
    Function MakeArrow15PA(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(3) As Double, Rlt As Single = 15
        mtrx(0) = X2
        mtrx(1) = Y2
        mtrx(2) = X2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtX * L
        mtrx(3) = Y2 + VctRotationC(VectorToUnitC(AxisToVectorC(X2, Y2, X1, Y1)), (DegToRad(Rlt))).amtY * L
        MakeArrow15PA = mtrx
    End Function

    ''' <summary>
    ''' Four-point zigzag centred on the midpoint C of P1–P2, with h = D·√3/2: the ends are C ∓ h/2
    ''' along the line, and the middle vertices sit at C ∓ h/4 shifted D/2 to the left and to the
    ''' right of the line. P1 (0,0), P2 (4,0), D = 2: h ≈ 1.732, points (1.134,0), (1.567,1),
    ''' (2.433,−1), (2.866,0), returned as x,y pairs in that order.
    ''' </summary>
    Function MakeInazuma(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, D As Single) As Double()
        Dim unitX As Double, unitY As Double
        Dim XX As Double, YY As Double, MagX As Double, MagY As Double
        Dim NrmX As Double, NrmY As Double, NrmBx As Double, NrmBy As Double
        Dim mtrx(7) As Double
        Dim Xc As Double = (X1 + X2) / 2
        Dim Yc As Double = (Y1 + Y2) / 2
        unitX = AxisToUnitC(X1, Y1, X2, Y2).amtX
        unitY = AxisToUnitC(X1, Y1, X2, Y2).amtY
        NrmBx = NormalVectorLC(AxisToUnitC(X1, Y1, X2, Y2)).amtX
        NrmBy = NormalVectorLC(AxisToUnitC(X1, Y1, X2, Y2)).amtY
        NrmX = NormalVectorRC(AxisToUnitC(X1, Y1, X2, Y2)).amtX
        NrmY = NormalVectorRC(AxisToUnitC(X1, Y1, X2, Y2)).amtY
        ' The left-normal offset goes on the vertex nearer P1 and the right-normal offset on the
        ' one nearer P2, so the middle leg crosses the line.
        mtrx(0) = Xc - ((unitX * D * (Sqrt(3)) / 2) / 2)
        mtrx(1) = Yc - ((unitY * D * (Sqrt(3)) / 2) / 2)
        MagX = Xc - ((unitX * D * (Sqrt(3)) / 2) / 2 / 2)
        MagY = Yc - ((unitY * D * (Sqrt(3)) / 2) / 2 / 2)
        mtrx(2) = MagX + (NrmBx * D / 2)
        mtrx(3) = MagY + (NrmBy * D / 2)
        XX = Xc + ((unitX * D * (Sqrt(3)) / 2) / 2 / 2)
        YY = Yc + ((unitY * D * (Sqrt(3)) / 2) / 2 / 2)
        mtrx(4) = XX + (NrmX * D / 2)
        mtrx(5) = YY + (NrmY * D / 2)
        mtrx(6) = Xc + ((unitX * D * (Sqrt(3)) / 2) / 2)
        mtrx(7) = Yc + ((unitY * D * (Sqrt(3)) / 2) / 2)
        MakeInazuma = mtrx
    End Function

    ''' <summary>
    ''' Point L beyond P2 along P1→P2, the same result as AdjustLineSegEdg2; (0,0)-(3,4) with L = 5
    ''' gives (6,8). ptx1 first holds the raw vector and is then overwritten with its unit form.
    ''' </summary>
    Function LineSegExtend(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim ptn(1) As Double
        Dim ptx1(1) As Double
        Dim j As Integer

        Dim ptnx As Double

        j = 0
        For Each ptnx In AxisToVector(X1, Y1, X2, Y2)
            ptx1(j) = ptnx
            j += 1
        Next

        j = 0

        For Each ptnx In VectorToUnit(ptx1(0), ptx1(1))
            ptx1(j) = ptnx
            j += 1
        Next

        ptn(0) = X2 + ptx1(0) * L
        ptn(1) = Y2 + ptx1(1) * L

        LineSegExtend = ptn
    End Function

    ''' <summary>
    ''' Shifts the whole segment by distance L to the right of its direction of travel in a y-up
    ''' frame and returns {x1, y1, x2, y2}. LX and LY are the magnitudes of the perpendicular offset
    ''' and VecDirection's code picks their signs. (0,0)-(3,4), L = 5: LX = 4, LY = 3, code 1,
    ''' result (4,−3)-(7,1). A zero-length segment has code 0, matches no branch and comes back
    ''' unchanged.
    ''' </summary>
    Function VecParaMoveRight(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(3) As Double
        Dim chgX As Double, chgY As Double
        Dim R As Single, umarg As Double
        Dim LX As Double, LY As Double
        ' Horizontal segments would divide by zero in the angle, so the offset is purely vertical
        ' and the direction code decides whether it goes up or down.
        If Y2 - Y1 = 0 Then
            LX = 0
            LY = L
        Else
            ' umarg is the angle of the perpendicular, whose tangent is −dx/dy; |cos umarg| =
            ' |dy|/length and |sin umarg| = |dx|/length, so LX = L·|dy|/length and LY =
            ' L·|dx|/length.
            umarg = Atan(-(X2 - X1) / (Y2 - Y1))
            LX = Abs(L * Cos(umarg))
            LY = Abs(L * Sin(umarg))
        End If
        R = VecDirection(X1, Y1, X2, Y2)
        ' Each branch applies the right-hand normal (dy, −dx): a rightward segment moves down,
        ' upward moves to +x, leftward moves up, downward moves to −x, and the diagonal codes
        ' combine the two.
        If R = 0.5 Then  '→
            chgX = X1
            chgY = Y1 - LY
            X1 = chgX
            Y1 = chgY
            chgX = X2
            chgY = Y2 - LY
            X2 = chgX
            Y2 = chgY
        ElseIf R = 1 Then  '↗
            chgX = X1 + LX
            chgY = Y1 - LY
            X1 = chgX
            Y1 = chgY
            chgX = X2 + LX
            chgY = Y2 - LY
            X2 = chgX
            Y2 = chgY
        ElseIf R = 1.5 Then  '↑
            chgX = X1 + LX
            chgY = Y1
            X1 = chgX
            Y1 = chgY
            chgX = X2 + LX
            chgY = Y2
            X2 = chgX
            Y2 = chgY
        ElseIf R = 2 Then  '↖
            chgX = X1 + LX
            chgY = Y1 + LY
            X1 = chgX
            Y1 = chgY
            chgX = X2 + LX
            chgY = Y2 + LY
            X2 = chgX
            Y2 = chgY
        ElseIf R = 2.5 Then  '←
            chgX = X1
            chgY = Y1 + LY
            X1 = chgX
            Y1 = chgY
            chgX = X2
            chgY = Y2 + LY
            X2 = chgX
            Y2 = chgY
        ElseIf R = 3 Then  '↙
            chgX = X1 - LX
            chgY = Y1 + LY
            X1 = chgX
            Y1 = chgY
            chgX = X2 - LX
            chgY = Y2 + LY
            X2 = chgX
            Y2 = chgY
        ElseIf R = 3.5 Then  '↓
            chgX = X1 - LX
            chgY = Y1
            X1 = chgX
            Y1 = chgY
            chgX = X2 - LX
            chgY = Y2
            X2 = chgX
            Y2 = chgY
        ElseIf R = 4 Then  '↘
            chgX = X1 - LX
            chgY = Y1 - LY
            X1 = chgX
            Y1 = chgY
            chgX = X2 - LX
            chgY = Y2 - LY
            X2 = chgX
            Y2 = chgY
        End If
        mtrx(0) = X1
        mtrx(1) = Y1
        mtrx(2) = X2
        mtrx(3) = Y2
        VecParaMoveRight = mtrx
    End Function


    ''' <summary>
    ''' Same right-hand offset as VecParaMoveRight with the segment read from the private stLine, so
    ''' MakeLine or the setup in LineIntRoundR must run first; the result is a new LineType and
    ''' stLine itself is left as it was.
    ''' </summary>
    Function VecParaMoveRightC(L As Double) As LineType
        Dim l1 As LineType = New LineType
        Dim R As Single, umarg As Double
        Dim LX As Double, LY As Double
        Dim LX1 As Double, LY1 As Double, LX2 As Double, LY2 As Double
        LX1 = stLine.StPoint.ptX
        LY1 = stLine.StPoint.ptY
        LX2 = stLine.EnPoint.ptX
        LY2 = stLine.EnPoint.ptY
        If LY2 - LY1 = 0 Then
            LX = 0
            LY = L
        Else
            umarg = Atan(-(LX2 - LX1) / (LY2 - LY1))
            LX = Abs(L * Cos(umarg))
            LY = Abs(L * Sin(umarg))
        End If
        R = VecDirection(LX1, LY1, LX2, LY2)
        If R = 0.5 Then  '→
            LX1 = LX1
            LY1 = LY1 - LY
            LX2 = LX2
            LY2 = LY2 - LY
        ElseIf R = 1 Then  '↗
            LX1 = LX1 + LX
            LY1 = LY1 - LY
            LX2 = LX2 + LX
            LY2 = LY2 - LY
        ElseIf R = 1.5 Then  '↑
            LX1 = LX1 + LX
            LY1 = LY1
            LX2 = LX2 + LX
            LY2 = LY2
        ElseIf R = 2 Then  '↖
            LX1 = LX1 + LX
            LY1 = LY1 + LY
            LX2 = LX2 + LX
            LY2 = LY2 + LY
        ElseIf R = 2.5 Then  '←
            LX1 = LX1
            LY1 = LY1 + LY
            LX2 = LX2
            LY2 = LY2 + LY
        ElseIf R = 3 Then  '↙
            LX1 = LX1 - LX
            LY1 = LY1 + LY
            LX2 = LX2 - LX
            LY2 = LY2 + LY
        ElseIf R = 3.5 Then  '↓
            LX1 = LX1 - LX
            LY1 = LY1
            LX2 = LX2 - LX
            LY2 = LY2
        ElseIf R = 4 Then  '↘
            LX1 = LX1 - LX
            LY1 = LY1 - LY
            LX2 = LX2 - LX
            LY2 = LY2 - LY
        End If
        l1.StPoint.ptX = LX1
        l1.StPoint.ptY = LY1
        l1.EnPoint.ptX = LX2
        l1.EnPoint.ptY = LY2

        VecParaMoveRightC = l1

    End Function

    ''' <summary>
    ''' Mirror of VecParaMoveRight: every offset is multiplied by −1, moving the segment to the left
    ''' of travel. (0,0)-(10,0) with L = 2 gives (0,2)-(10,2).
    ''' </summary>
    Function VecParaMoveLeft(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, L As Double) As Double()
        Dim mtrx(3) As Double
        Dim chgX As Double, chgY As Double
        Dim R As Single, umarg As Double
        Dim LX As Double, LY As Double
        If Y2 - Y1 = 0 Then
            LX = 0
            LY = L
        Else
            umarg = Atan(-(X2 - X1) / (Y2 - Y1))
            LX = Abs(L * Cos(umarg))
            LY = Abs(L * Sin(umarg))
        End If
        R = VecDirection(X1, Y1, X2, Y2)
        If R = 0.5 Then  '→
            chgX = X1
            chgY = Y1 - LY * -1
            X1 = chgX
            Y1 = chgY
            chgX = X2
            chgY = Y2 - LY * -1
            X2 = chgX
            Y2 = chgY
        ElseIf R = 1 Then  '↗
            chgX = X1 + LX * -1
            chgY = (Y1 - LY * -1)
            X1 = chgX
            Y1 = chgY
            chgX = (X2 + LX * -1)
            chgY = Y2 - LY * -1
            X2 = chgX
            Y2 = chgY
        ElseIf R = 1.5 Then  '↑
            chgX = X1 + LX * -1
            chgY = Y1
            X1 = chgX
            Y1 = chgY
            chgX = X2 + LX * -1
            chgY = Y2
            X2 = chgX
            Y2 = chgY
        ElseIf R = 2 Then  '↖
            chgX = X1 + LX * -1
            chgY = Y1 + LY * -1
            X1 = chgX
            Y1 = chgY
            chgX = X2 + LX * -1
            chgY = Y2 + LY * -1
            X2 = chgX
            Y2 = chgY
        ElseIf R = 2.5 Then  '←
            chgX = X1
            chgY = Y1 + LY * -1
            X1 = chgX
            Y1 = chgY
            chgX = X2
            chgY = Y2 + LY * -1
            X2 = chgX
            Y2 = chgY
        ElseIf R = 3 Then  '↙
            chgX = X1 - LX * -1
            chgY = Y1 + LY * -1
            X1 = chgX
            Y1 = chgY
            chgX = X2 - LX * -1
            chgY = Y2 + LY * -1
            X2 = chgX
            Y2 = chgY
        ElseIf R = 3.5 Then  '↓
            chgX = X1 - LX * -1
            chgY = Y1
            X1 = chgX
            Y1 = chgY
            chgX = X2 - LX * -1
            chgY = Y2
            X2 = chgX
            Y2 = chgY
        ElseIf R = 4 Then  '↘
            chgX = X1 - LX * -1
            chgY = Y1 - LY * -1
            X1 = chgX
            Y1 = chgY
            chgX = X2 - LX * -1
            chgY = Y2 - LY * -1
            X2 = chgX
            Y2 = chgY
        End If
        mtrx(0) = X1
        mtrx(1) = Y1
        mtrx(2) = X2
        mtrx(3) = Y2
        VecParaMoveLeft = mtrx
    End Function

    ''' <summary>
    ''' Left-hand offset of the stLine segment, used after MakeLine or from LineIntRoundL in the
    ''' same way VecParaMoveRightC is.
    ''' </summary>
    Function VecParaMoveLeftC(L As Double) As LineType
        Dim l1 As LineType = New LineType
        Dim R As Single, umarg As Double
        Dim LX As Double, LY As Double
        Dim LX1 As Double, LY1 As Double, LX2 As Double, LY2 As Double

        LX1 = stLine.StPoint.ptX
        LY1 = stLine.StPoint.ptY
        LX2 = stLine.EnPoint.ptX
        LY2 = stLine.EnPoint.ptY
        If LY2 - LY1 = 0 Then
            LX = 0
            LY = L
        Else
            umarg = Atan(-(LX2 - LX1) / (LY2 - LY1))
            LX = Abs(L * Cos(umarg))
            LY = Abs(L * Sin(umarg))
        End If
        R = VecDirection(LX1, LY1, LX2, LY2)
        If R = 0.5 Then  '→
            LX1 = LX1
            LY1 = LY1 - LY * -1
            LX2 = LX2
            LY2 = LY2 - LY * -1
        ElseIf R = 1 Then  '↗
            LX1 = LX1 + LX * -1
            LY1 = (LY1 - LY * -1)
            LX2 = (LX2 + LX * -1)
            LY2 = LY2 - LY * -1
        ElseIf R = 1.5 Then  '↑
            LX1 = LX1 + LX * -1
            LY1 = LY1
            LX2 = LX2 + LX * -1
            LY2 = LY2
        ElseIf R = 2 Then  '↖
            LX1 = LX1 + LX * -1
            LY1 = LY1 + LY * -1
            LX2 = LX2 + LX * -1
            LY2 = LY2 + LY * -1
        ElseIf R = 2.5 Then  '←
            LX1 = LX1
            LY1 = LY1 + LY * -1
            LX2 = LX2
            LY2 = LY2 + LY * -1
        ElseIf R = 3 Then  '↙
            LX1 = LX1 - LX * -1
            LY1 = LY1 + LY * -1
            LX2 = LX2 - LX * -1
            LY2 = LY2 + LY * -1
        ElseIf R = 3.5 Then  '↓
            LX1 = LX1 - LX * -1
            LY1 = LY1
            LX2 = LX2 - LX * -1
            LY2 = LY2
        ElseIf R = 4 Then  '↘
            LX1 = LX1 - LX * -1
            LY1 = LY1 - LY * -1
            LX2 = LX2 - LX * -1
            LY2 = LY2 - LY * -1
        End If
        l1.StPoint.ptX = LX1
        l1.StPoint.ptY = LY1
        l1.EnPoint.ptX = LX2
        l1.EnPoint.ptY = LY2

        VecParaMoveLeftC = l1
    End Function

    Function LineIntRoundR(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double, R As Double) As Double()
        Dim line1 As LineType = New LineType
        Dim line2 As LineType = New LineType
        Dim mtrx(5) As Double
        Dim Ptx As Double, Pty As Double
        ' stLine must be loaded before each VecParaMoveRightC call because that method reads no
        ' coordinates of its own.
        stLine.StPoint.ptX = X1
        stLine.StPoint.ptY = Y1
        stLine.EnPoint.ptX = X2
        stLine.EnPoint.ptY = Y2
        line1 = VecParaMoveRightC(R)
        stLine.StPoint.ptX = X3
        stLine.StPoint.ptY = Y3
        stLine.EnPoint.ptX = X4
        stLine.EnPoint.ptY = Y4
        line2 = VecParaMoveRightC(R)
        ' The offset lines are separated by R from the originals, so their crossing is at distance
        ' R from both, which is what makes it the arc centre.
        Ptx = LineIntSecCC(line1, line2).ptX
        Pty = LineIntSecCC(line1, line2).ptY
        mtrx(0) = Ptx
        mtrx(1) = Pty
        '１の線分
        mtrx(2) = NormalPntToSegLineC(Ptx, Pty, X1, Y1, X2, Y2).ptX
        ' Perpendicular foot on the first original line, where the arc of radius R touches it.
        mtrx(3) = NormalPntToSegLineC(Ptx, Pty, X1, Y1, X2, Y2).ptY
        '２の線分
        mtrx(4) = NormalPntToSegLineC(Ptx, Pty, X3, Y3, X4, Y4).ptX
        mtrx(5) = NormalPntToSegLineC(Ptx, Pty, X3, Y3, X4, Y4).ptY
        LineIntRoundR = mtrx
    End Function

    ''' <summary>
    ''' Left-hand counterpart of LineIntRoundR. (0,0)-(10,0) then (10,0)-(10,10) with R = 2: offsets
    ''' (0,2)-(10,2) and (8,0)-(8,10) meet at the centre (8,2), with tangent points (8,0) and
    ''' (10,2).
    ''' </summary>
    Function LineIntRoundL(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double, R As Double) As Double()
        Dim line1 As LineType = New LineType
        Dim line2 As LineType = New LineType
        Dim mtrx(5) As Double
        Dim Ptx As Double, Pty As Double
        stLine.StPoint.ptX = X1
        stLine.StPoint.ptY = Y1
        stLine.EnPoint.ptX = X2
        stLine.EnPoint.ptY = Y2
        line1 = VecParaMoveLeftC(R)
        stLine.StPoint.ptX = X3
        stLine.StPoint.ptY = Y3
        stLine.EnPoint.ptX = X4
        stLine.EnPoint.ptY = Y4
        line2 = VecParaMoveLeftC(R)
        Ptx = LineIntSecCC(line1, line2).ptX
        Pty = LineIntSecCC(line1, line2).ptY
        mtrx(0) = Ptx
        mtrx(1) = Pty
        '１の線分
        mtrx(2) = NormalPntToSegLineC(Ptx, Pty, X1, Y1, X2, Y2).ptX
        mtrx(3) = NormalPntToSegLineC(Ptx, Pty, X1, Y1, X2, Y2).ptY
        '２の線分
        mtrx(4) = NormalPntToSegLineC(Ptx, Pty, X3, Y3, X4, Y4).ptX
        mtrx(5) = NormalPntToSegLineC(Ptx, Pty, X3, Y3, X4, Y4).ptY
        LineIntRoundL = mtrx
    End Function

    ''' <summary>
    ''' Intersection of the circle of radius rd1 about the origin with the circle of radius rd2
    ''' about (X0,Y0). Subtracting the two circle equations gives a straight line; with Y0 = 0 it is
    ''' x = (rd1² − rd2² + X0²)/(2·X0), otherwise y = cx − (X0/Y0)·x is substituted into x² + y² =
    ''' rd1² to give a quadratic in x. The intersection nearer (X1,Y1) fills both halves of the
    ''' result, and no intersection gives zeros.
    ''' </summary>
    Function ArcIntSec(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double, rd1 As Double, rd2 As Double, X0 As Double, Y0 As Double) As Double()
        '   (rd1,X0,Y0);rd2,X1,Y1;rd1,X2,Y2)  交点2点ある場合の座標
        Dim ax As Double, bx As Double, by1, by2 As Double, cx As Double
        Dim d1 As Double, d2 As Double, d3 As Double, d4 As Double
        Dim RelPnt As Integer
        Dim VctPnt(3) As Double
        If Y0 = 0 Then
            ' Example rd1 = rd2 = 5, X0 = 6: x = 36/12 = 3 and y = ±4, giving (3,4) and (3,−4).
            d1 = (rd1 ^ 2 - rd2 ^ 2 + X0 ^ 2) / (2 * X0)
            d2 = (rd1 ^ 2 - rd2 ^ 2 + X0 ^ 2) / (2 * X0)
            ' A negative value here means the circles do not meet; the array is returned still
            ' zeroed.
            If rd1 ^ 2 - d1 ^ 2 < 0 Then
                Return VctPnt
            End If
            d3 = Sqrt(rd1 ^ 2 - d1 ^ 2)
            d4 = Sqrt(rd1 ^ 2 - d1 ^ 2) * -1
        Else
            ' cx is the y-intercept of the line through both intersections, (rd1² − rd2² + X0² +
            ' Y0²)/(2·Y0), written as separate terms.
            cx = (rd1 ^ 2) / (2 * Y0) - (rd2 ^ 2) / (2 * Y0) + X0 ^ 2 / (2 * Y0) + Y0 / 2
            ' ax, bx and by2 are the coefficients of (1 + X0²/Y0²)x² − 2·cx·(X0/Y0)·x + cx² − rd1²
            ' = 0; by2 is reused further down as a distance.
            ax = 1 + X0 ^ 2 / Y0 ^ 2   'x2
            bx = -2 * cx * X0 / Y0     'x
            by2 = cx ^ 2 - rd1 ^ 2   '定数
            If (bx ^ 2 - 4 * ax * by2) < 0 Then
                VctPnt(0) = 0
                VctPnt(1) = 0
                VctPnt(2) = 0
                VctPnt(3) = 0
                Return VctPnt
            End If
            d1 = PlsSolution(ax, bx, by2)
            d2 = MnsSolution(ax, bx, by2)
            ' Sqrt gives only the non-negative y, so each y is kept positive if that point
            ' satisfies the second circle's equation within 0.01 and negated otherwise.
            d3 = Sqrt(rd1 ^ 2 - d1 ^ 2)
            If Abs((d1 - X0) ^ 2 + (d3 - Y0) ^ 2 - rd2 ^ 2) < 0.01 Then      '交点算出(+)
                d3 = d3 * 1
            Else
                d3 = d3 * -1
            End If
            d4 = Sqrt(rd1 ^ 2 - d2 ^ 2)
            If Abs((d2 - X0) ^ 2 + (d4 - Y0) ^ 2 - rd2 ^ 2) < 0.01 Then       '交点算出(+)
                d4 = d4 * 1
            Else
                d4 = d4 * -1
            End If
        End If
        '表示箇所の選択1以上の近似
        by1 = Sqrt((d1 - X1) ^ 2 + (d3 - Y1) ^ 2)
        ' by1 and by2 are the distances from (X1,Y1) to the two candidates, and the nearer one
        ' wins. In the example above with (X1,Y1) = (3,5), by1 = 1 and by2 = 9, so (3,4) is
        ' returned.
        by2 = Sqrt((d2 - X1) ^ 2 + (d4 - Y1) ^ 2)
        RelPnt = 1
        ' Candidates equally far (within 0.01) are separated by how P1, P2 and P4 line up: with X1
        ' = X4 the x of the result depends on whether P2 is above or below P1, with Y1 = Y4 the y
        ' depends on whether P2 is right or left of P1; any other arrangement keeps the first
        ' candidate.
        If Abs(by1 - by2) < 0.01 Then
            If X1 = X4 And Y2 < Y1 Then     '始点と終点が同一ライン上の場合
                If d1 > d2 Then
                    RelPnt = 2
                End If
            ElseIf X1 = X4 And Y1 < Y2 Then
                If d1 < d2 Then
                    RelPnt = 2
                End If
            ElseIf Y1 = Y4 And X2 > X1 Then
                If d3 < d4 Then
                    RelPnt = 2
                End If
            ElseIf Y1 = Y4 And X1 > X2 Then
                If d3 > d4 Then
                    RelPnt = 2
                End If
            End If
        ElseIf by1 > by2 Then
            RelPnt = 2
        End If
        If RelPnt = 1 Then
            VctPnt(0) = d1
            VctPnt(1) = d3
            VctPnt(2) = d1     '第1近似円
            VctPnt(3) = d3
        ElseIf RelPnt = 2 Then
            VctPnt(0) = d2
            VctPnt(1) = d4
            VctPnt(2) = d2     '第1近似円
            VctPnt(3) = d4
        End If
        ArcIntSec = VctPnt
    End Function

    ''' <summary>
    ''' Same circle-circle intersection as ArcIntSec, but the second half of the result holds the
    ''' other intersection instead of repeating the chosen one, so callers get {preferred point,
    ''' other point}.
    ''' </summary>
    Function ArcIntSec2(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double, rd1 As Double, rd2 As Double, X0 As Double, Y0 As Double) As Double()
        '   (rd1,X0,Y0);rd2,X1,Y1;rd1,X2,Y2)  交点2点ある場合の座標
        Dim ax As Double, bx As Double, by1, by2 As Double, cx As Double
        Dim d1 As Double, d2 As Double, d3 As Double, d4 As Double
        Dim RelPnt As Integer
        Dim VctPnt(3) As Double
        If Y0 = 0 Then
            d1 = (rd1 ^ 2 - rd2 ^ 2 + X0 ^ 2) / (2 * X0)
            d2 = (rd1 ^ 2 - rd2 ^ 2 + X0 ^ 2) / (2 * X0)
            If rd1 ^ 2 - d1 ^ 2 < 0 Then
                Return VctPnt
            End If
            d3 = Sqrt(rd1 ^ 2 - d1 ^ 2)
            d4 = -Sqrt(rd1 ^ 2 - d1 ^ 2)
        Else
            cx = (rd1 ^ 2) / (2 * Y0) - (rd2 ^ 2) / (2 * Y0) + X0 ^ 2 / (2 * Y0) + Y0 / 2
            ax = 1 + X0 ^ 2 / Y0 ^ 2   'x2
            bx = -2 * cx * X0 / Y0     'x
            by2 = cx ^ 2 - rd1 ^ 2   '定数
            If (bx ^ 2 - 4 * ax * by2) < 0 Then
                VctPnt(0) = 0
                VctPnt(1) = 0
                VctPnt(2) = 0
                VctPnt(3) = 0
                Return VctPnt
            End If
            d1 = PlsSolution(ax, bx, by2)
            d2 = MnsSolution(ax, bx, by2)
            d3 = Sqrt(rd1 ^ 2 - d1 ^ 2)
            If Abs((d1 - X0) ^ 2 + (d3 - Y0) ^ 2 - rd2 ^ 2) < 0.01 Then       '交点算出(+)
                d3 = d3 * 1
            Else
                d3 = d3 * -1
            End If
            d4 = Sqrt(rd1 ^ 2 - d2 ^ 2)
            If Abs((d2 - X0) ^ 2 + (d4 - Y0) ^ 2 - rd2 ^ 2) < 0.01 Then       '交点算出(+)
                d4 = d4 * 1
            Else
                d4 = d4 * -1
            End If
        End If
        '表示箇所の選択1以上の近似
        by1 = Sqrt((d1 - X1) ^ 2 + (d3 - Y1) ^ 2)
        by2 = Sqrt((d2 - X1) ^ 2 + (d4 - Y1) ^ 2)
        RelPnt = 1
        If Abs(by1 - by2) < 0.01 Then
            If X1 = X4 And Y2 < Y1 Then     '始点と終点が同一ライン上の場合
                If d1 > d2 Then
                    RelPnt = 2
                End If
            ElseIf X1 = X4 And Y1 < Y2 Then
                If d1 < d2 Then
                    RelPnt = 2
                End If
            ElseIf Y1 = Y4 And X2 > X1 Then
                If d3 < d4 Then
                    RelPnt = 2
                End If
            ElseIf Y1 = Y4 And X1 > X2 Then
                If d3 > d4 Then
                    RelPnt = 2
                End If
            End If
        ElseIf by1 > by2 Then
            RelPnt = 2
        End If
        ' Unlike ArcIntSec, both candidates are returned here, the preferred one first.
        If RelPnt = 1 Then
            VctPnt(0) = d1
            VctPnt(1) = d3
            VctPnt(2) = d2     '第1近似円
            VctPnt(3) = d4
        ElseIf RelPnt = 2 Then
            VctPnt(0) = d2
            VctPnt(1) = d4
            VctPnt(2) = d1     '第1近似円
            VctPnt(3) = d3
        End If
        ArcIntSec2 = VctPnt
    End Function

    ''' <summary>
    ''' Intersection of the circle of radius rd1 about the origin with segment P3–P4, using P1 and
    ''' P2 to choose between the two candidates. An end of the segment within Am of P1 or P2 is
    ''' returned directly; vertical and horizontal segments are solved straight from x² + y² = rd1²;
    ''' other segments go through a quadratic. A candidate is preferred when the segment from the
    ''' origin to it crosses P1–P2 (JdgLineIntSec). The chosen point fills both halves of the
    ''' result.
    ''' </summary>
    Function ArcSegIntSec(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double, rd1 As Double) As Double()
        '円弧と線分の交点座標
        ' 線1(X3,Y3,X4,Y4)
        ' 円弧中心(0,0)
        Dim ax As Double, bx As Double, by1, by2 As Double, cx As Double
        Dim d1 As Double, d2 As Double, d3 As Double, d4 As Double, RelPnt As Integer
        Dim VctPnt(3) As Double
        ' Tolerance for endpoint coincidence, distance margins and the discriminant allowance;
        ' ArcSegIntSec2 differs only in using 0.1.
        Dim Am As Double = 0.001
        ' If either end of the segment is within Am of P1, P1 is returned; the next branch does
        ' the same for P2.
        If Abs(X1 - X3) < Am And Abs(Y1 - Y3) < Am Or Abs(X1 - X4) < Am And Abs(Y1 - Y4) < Am Then        '線1と円弧が２点以上交わる
            VctPnt(0) = X1
            VctPnt(1) = Y1
            VctPnt(2) = X1
            VctPnt(3) = Y1
        ElseIf Abs(X2 - X3) < Am And Abs(Y2 - Y3) < Am Or Abs(X2 - X4) < Am And Abs(Y2 - Y4) < Am Then        '線1と円弧が２点以上交わる
            VctPnt(0) = X2
            VctPnt(1) = Y2
            VctPnt(2) = X2
            VctPnt(3) = Y2
        ElseIf X4 = X3 And Abs(X3) > rd1 + Am Then       '×？
            ' Vertical segment entirely left or right of the circle: no intersection, so zeros.
            VctPnt(0) = 0
            VctPnt(1) = 0
            VctPnt(2) = 0
            VctPnt(3) = 0
        ElseIf X4 = X3 And Abs(X3) < rd1 + Am And (Sqrt(X3 ^ 2 + Y3 ^ 2) < rd1 And Sqrt(X4 ^ 2 + Y4 ^ 2) < rd1) Then        '×？
            ' Both ends strictly inside the circle, so the segment cannot reach it: zeros.
            VctPnt(0) = 0
            VctPnt(1) = 0
            VctPnt(2) = 0
            VctPnt(3) = 0
        ElseIf X4 = X3 And Abs(X3) <= rd1 + Am And (Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1) Then        '〇の中に線1が納まる
            ' Both ends on or outside the circle: the line x = X3 meets it at y = ±√(rd1² − X3²),
            ' with Abs keeping Sqrt real inside the Am margin; the sign comes from the origin-ray
            ' test against P1–P2, and a near-tangent line gives y = 0.
            VctPnt(0) = X3        '１点の場合
            VctPnt(2) = X3
            d3 = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
            d4 = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
            If Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) < Am Then
                VctPnt(1) = 0
                VctPnt(3) = 0
            Else
                If JdgLineIntSec(X1, Y1, X2, Y2, 0, 0, X3, d3) Then      '交点算出(+)
                    VctPnt(1) = d3
                    VctPnt(3) = d3
                Else
                    VctPnt(1) = d4
                    VctPnt(3) = d4
                End If
            End If
        ElseIf X4 = X3 And Abs(X3) <= rd1 + Am Then                          '線１交点2点以上
            ' One end inside and one outside: the outside end decides the sign of y, positive when
            ' that end is on or above the x-axis.
            VctPnt(0) = X3
            VctPnt(2) = X3
            If Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And Y3 >= 0 Then     '線１交点2点以上（円の上方にあるX軸に対し垂直な線）
                VctPnt(1) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
                VctPnt(3) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
            ElseIf Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And Y3 <= 0 Then     '線１交点2点以上（円の下方にあるX軸に対し垂直な線）
                VctPnt(1) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
                VctPnt(3) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
            ElseIf Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1 And Y4 >= 0 Then     '線１交点2点以上（円の上方にあるX軸に対し垂直な線）
                VctPnt(1) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
                VctPnt(3) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
            ElseIf Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1 And Y4 <= 0 Then     '線１交点2点以上（円の下方にあるX軸に対し垂直な線）
                VctPnt(1) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
                VctPnt(3) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
            End If
        ElseIf Y4 = Y3 And Abs(Y3) > rd1 + Am Then       'X軸上にない線分で線１線分更に遠い
            ' Horizontal segments repeat the vertical logic with x and y swapped, starting with
            ' the miss when the line lies beyond rd1 + Am.
            VctPnt(0) = 0
            VctPnt(1) = 0
            VctPnt(2) = 0
            VctPnt(3) = 0
        ElseIf Y4 = Y3 And Abs(Y3) < rd1 + Am And (Sqrt(X3 ^ 2 + Y3 ^ 2) < rd1 And Sqrt(X4 ^ 2 + Y4 ^ 2) < rd1) Then   '×？
            VctPnt(0) = 0
            VctPnt(1) = 0
            VctPnt(2) = 0
            VctPnt(3) = 0
        ElseIf Y4 = Y3 And Abs(Y3) <= rd1 + Am And (Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And Sqrt(X4 ^ 2 + Y4 ^ 2) > rd1) Then    '〇の中に線１交点１
            VctPnt(1) = Y3     'X軸上にない線分で線１線分上にある
            VctPnt(3) = Y3     'X軸上にない線分で線１線分上にある
            d1 = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
            d2 = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
            If Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) < Am Then
                VctPnt(0) = 0
                VctPnt(2) = 0
            Else
                If JdgLineIntSec(X1, Y1, X2, Y2, 0, 0, d1, Y3) Then      '交点算出(+)
                    VctPnt(0) = d1
                    VctPnt(2) = d1
                Else
                    VctPnt(0) = d2
                    VctPnt(2) = d2
                End If
            End If
        ElseIf Y4 = Y3 And Abs(Y3) <= rd1 Then           'X軸上にない線分で線１線分上にある
            VctPnt(1) = Y3       'X軸上にない線分で線１線分上にある
            VctPnt(3) = Y3       'X軸上にない線分で線１線分上にある
            If Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And X3 >= 0 Then        'X軸上にない線分で線１線分上にある
                VctPnt(0) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
                VctPnt(2) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
            ElseIf Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And X3 <= 0 Then        'X軸上にない線分で線１線分上にある
                VctPnt(0) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
                VctPnt(2) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
            ElseIf Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1 And X4 >= 0 Then        'X軸上にない線分で線１線分上にある
                VctPnt(0) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
                VctPnt(2) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
            ElseIf Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1 And X4 <= 0 Then        'X軸上にない線分で線１線分上にある
                VctPnt(0) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
                VctPnt(2) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
            End If
        Else
            ' General case: y = ax·x + bx substituted into x² + y² = rd1² gives (1 + ax²)x² +
            ' 2·ax·bx·x + bx² − rd1² = 0. Segment (−5,−5)-(5,5) with rd1 = 5: ax = 1, bx = 0,
            ' roots x = ±3.536 on y = x.
            ax = (Y4 - Y3) / (X4 - X3)
            bx = Y3 - ((Y4 - Y3) / (X4 - X3) * X3)
            by1 = 1 + ax ^ 2
            by2 = 2 * ax * bx
            cx = bx ^ 2 - rd1 ^ 2
            ' Am is added to the discriminant, so only a value below −Am counts as a miss and
            ' gives zeros.
            If (by2 ^ 2 - 4 * by1 * cx + Am) < 0 Then
                d1 = 0
                d3 = 0
                d2 = 0
                d4 = 0
            Else
                d1 = PlsSolution(by1, by2, cx)
                d2 = MnsSolution(by1, by2, cx)
                d3 = ax * d1 + bx
                d4 = ax * d2 + bx
            End If
            ' d1 is kept unless its x lies outside the segment's x-range or its origin ray fails
            ' to cross P1–P2, in which case d2 is used without further checks.
            RelPnt = 1
            If X3 < d1 And X4 < d1 Then            '交点は線１外
                RelPnt = 2
            ElseIf X3 > d1 And X4 > d1 Then        '交点は線１外
                RelPnt = 2
            ElseIf Not JdgLineIntSec(X1, Y1, X2, Y2, 0, 0, d1, d3) Then
                RelPnt = 2
            End If
            If RelPnt = 1 Then
                VctPnt(0) = d1
                VctPnt(1) = d3
                VctPnt(2) = d1
                VctPnt(3) = d3
            End If
            If RelPnt = 2 Then
                VctPnt(0) = d2
                VctPnt(1) = d4
                VctPnt(2) = d2
                VctPnt(3) = d4
            End If
        End If
        ArcSegIntSec = VctPnt
    End Function

    ''' <summary>
    ''' Identical to ArcSegIntSec except that Am is 0.1, so endpoint coincidence, distance margins
    ''' and the discriminant allowance are all a hundred times looser.
    ''' </summary>
    Function ArcSegIntSec2(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double, rd1 As Double) As Double()
        '円弧と線分の交点座標
        ' 線1(X3,Y3,X4,Y4)
        ' 円弧中心(0,0)
        Dim ax As Double, bx As Double, by1, by2 As Double, cx As Double
        Dim d1 As Double, d2 As Double, d3 As Double, d4 As Double, RelPnt As Integer
        Dim VctPnt(3) As Double
        Dim Am As Double = 0.1
        If Abs(X1 - X3) < Am And Abs(Y1 - Y3) < Am Or Abs(X1 - X4) < Am And Abs(Y1 - Y4) < Am Then        '線1と円弧が２点以上交わる
            VctPnt(0) = X1
            VctPnt(1) = Y1
            VctPnt(2) = X1
            VctPnt(3) = Y1
        ElseIf Abs(X2 - X3) < Am And Abs(Y2 - Y3) < Am Or Abs(X2 - X4) < Am And Abs(Y2 - Y4) < Am Then        '線1と円弧が２点以上交わる
            VctPnt(0) = X2
            VctPnt(1) = Y2
            VctPnt(2) = X2
            VctPnt(3) = Y2
        ElseIf X4 = X3 And Abs(X3) > rd1 + Am Then       '×？
            VctPnt(0) = 0
            VctPnt(1) = 0
            VctPnt(2) = 0
            VctPnt(3) = 0
        ElseIf X4 = X3 And Abs(X3) < rd1 + Am And (Sqrt(X3 ^ 2 + Y3 ^ 2) < rd1 And Sqrt(X4 ^ 2 + Y4 ^ 2) < rd1) Then        '×？
            VctPnt(0) = 0
            VctPnt(1) = 0
            VctPnt(2) = 0
            VctPnt(3) = 0
        ElseIf X4 = X3 And Abs(X3) <= rd1 + Am And (Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1) Then        '〇の中に線1が納まる
            VctPnt(0) = X3        '１点の場合
            VctPnt(2) = X3
            d3 = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
            d4 = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
            If Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) < Am Then
                VctPnt(1) = 0
                VctPnt(3) = 0
            Else
                If JdgLineIntSec(X1, Y1, X2, Y2, 0, 0, X3, d3) Then      '交点算出(+)
                    VctPnt(1) = d3
                    VctPnt(3) = d3
                Else
                    VctPnt(1) = d4
                    VctPnt(3) = d4
                End If
            End If
        ElseIf X4 = X3 And Abs(X3) <= rd1 + Am Then                          '線１交点2点以上
            VctPnt(0) = X3
            VctPnt(2) = X3
            If Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And Y3 >= 0 Then     '線１交点2点以上（円の上方にあるX軸に対し垂直な線）
                VctPnt(1) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
                VctPnt(3) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
            ElseIf Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And Y3 <= 0 Then     '線１交点2点以上（円の下方にあるX軸に対し垂直な線）
                VctPnt(1) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
                VctPnt(3) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
            ElseIf Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1 And Y4 >= 0 Then     '線１交点2点以上（円の上方にあるX軸に対し垂直な線）
                VctPnt(1) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
                VctPnt(3) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2))
            ElseIf Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1 And Y4 <= 0 Then     '線１交点2点以上（円の下方にあるX軸に対し垂直な線）
                VctPnt(1) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
                VctPnt(3) = Sqrt(Abs(rd1 ^ 2 - X3 ^ 2)) * -1
            End If
        ElseIf Y4 = Y3 And Abs(Y3) > rd1 + Am Then       'X軸上にない線分で線１線分更に遠い
            VctPnt(0) = 0
            VctPnt(1) = 0
            VctPnt(2) = 0
            VctPnt(3) = 0
        ElseIf Y4 = Y3 And Abs(Y3) < rd1 + Am And (Sqrt(X3 ^ 2 + Y3 ^ 2) < rd1 And Sqrt(X4 ^ 2 + Y4 ^ 2) < rd1) Then   '×？
            VctPnt(0) = 0
            VctPnt(1) = 0
            VctPnt(2) = 0
            VctPnt(3) = 0
        ElseIf Y4 = Y3 And Abs(Y3) <= rd1 + Am And (Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And Sqrt(X4 ^ 2 + Y4 ^ 2) > rd1) Then    '〇の中に線１交点１
            VctPnt(1) = Y3     'X軸上にない線分で線１線分上にある
            VctPnt(3) = Y3     'X軸上にない線分で線１線分上にある
            d1 = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
            d2 = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
            If Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) < Am Then
                VctPnt(0) = 0
                VctPnt(2) = 0
            Else
                If JdgLineIntSec(X1, Y1, X2, Y2, 0, 0, d1, Y3) Then      '交点算出(+)
                    VctPnt(0) = d1
                    VctPnt(2) = d1
                Else
                    VctPnt(0) = d2
                    VctPnt(2) = d2
                End If
            End If
        ElseIf Y4 = Y3 And Abs(Y3) <= rd1 Then           'X軸上にない線分で線１線分上にある
            VctPnt(1) = Y3       'X軸上にない線分で線１線分上にある
            VctPnt(3) = Y3       'X軸上にない線分で線１線分上にある
            If Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And X3 >= 0 Then        'X軸上にない線分で線１線分上にある
                VctPnt(0) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
                VctPnt(2) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
            ElseIf Sqrt(X3 ^ 2 + Y3 ^ 2) >= rd1 And X3 <= 0 Then        'X軸上にない線分で線１線分上にある
                VctPnt(0) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
                VctPnt(2) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
            ElseIf Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1 And X4 >= 0 Then        'X軸上にない線分で線１線分上にある
                VctPnt(0) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
                VctPnt(2) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2))
            ElseIf Sqrt(X4 ^ 2 + Y4 ^ 2) >= rd1 And X4 <= 0 Then        'X軸上にない線分で線１線分上にある
                VctPnt(0) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
                VctPnt(2) = Sqrt(Abs(rd1 ^ 2 - Y3 ^ 2)) * -1
            End If
        Else
            ax = (Y4 - Y3) / (X4 - X3)
            bx = Y3 - ((Y4 - Y3) / (X4 - X3) * X3)
            by1 = 1 + ax ^ 2
            by2 = 2 * ax * bx
            cx = bx ^ 2 - rd1 ^ 2
            If (by2 ^ 2 - 4 * by1 * cx + Am) < 0 Then
                d1 = 0
                d3 = 0
                d2 = 0
                d4 = 0
            Else
                d1 = PlsSolution(by1, by2, cx)
                d2 = MnsSolution(by1, by2, cx)
                d3 = ax * d1 + bx
                d4 = ax * d2 + bx
            End If
            RelPnt = 1
            If X3 < d1 And X4 < d1 Then            '交点は線１外
                RelPnt = 2
            ElseIf X3 > d1 And X4 > d1 Then        '交点は線１外
                RelPnt = 2
            ElseIf Not JdgLineIntSec(X1, Y1, X2, Y2, 0, 0, d1, d3) Then
                RelPnt = 2
            End If
            If RelPnt = 1 Then
                VctPnt(0) = d1
                VctPnt(1) = d3
                VctPnt(2) = d1
                VctPnt(3) = d3
            End If
            If RelPnt = 2 Then
                VctPnt(0) = d2
                VctPnt(1) = d4
                VctPnt(2) = d2
                VctPnt(3) = d4
            End If
        End If
        ArcSegIntSec2 = VctPnt
    End Function

    ''' <summary>
    ''' Point-in-polygon test over the shared boundary segments. The corners are first rebuilt from
    ''' the segment chain; a point within JdgLineSegPoint's 1-unit tolerance of any rebuilt edge
    ''' counts as inside, and otherwise a ray from the point is tested against every edge and an odd
    ''' number of crossings means inside.
    ''' </summary>
    Function JdgPntInPoly(X1 As Double, Y1 As Double) As Boolean
        Dim x3 As Double, y3 As Double, x4 As Double, y4 As Double, x5 As Double, y5 As Double, x6 As Double, y6 As Double
        Dim i As Integer, cnt1 As Integer
        Dim j As Integer, x9 As Double, x10 As Double, y9 As Double, y10 As Double
        Dim k As Integer, x11() As Double, x12() As Double, y11() As Double, y12() As Double
        Dim cnt2 As Integer, pnt2(3) As Double
        JdgPntInPoly = False        '多角形外
        k = BoundNm
        ReDim x11(k)
        ReDim y11(k)
        ReDim x12(k)
        ReDim y12(k)
        ' For each consecutive pair the corner is the shared point when the first segment's end
        ' equals the next one's start exactly, and otherwise the crossing of the two lines; it
        ' becomes the end of edge i (x11, y11) and the start of edge i+1 (x12, y12), which closes
        ' gaps or overshoots between stored pieces.
        For i = 0 To k - 1
            x3 = stLineX1(i)
            y3 = stLineY1(i)
            x4 = stLineX2(i)
            y4 = stLineY2(i)
            x5 = stLineX1(i + 1)
            y5 = stLineY1(i + 1)
            x6 = stLineX2(i + 1)
            y6 = stLineY2(i + 1)
            If x4 = x5 And y4 = y5 Then
                x11(i) = x4
                y11(i) = y4
                x12(i + 1) = x5
                y12(i + 1) = y5
            Else
                j = 0
                For Each tmp In LineIntSec(x3, y3, x4, y4, x5, y5, x6, y6)
                    pnt2(j) = tmp
                    j += 1
                Next
                x11(i) = pnt2(0)
                y11(i) = pnt2(1)
                x12(i + 1) = pnt2(0)
                y12(i + 1) = pnt2(1)
            End If
        Next
        ' The last segment and segment 0 are joined the same way, closing the polygon and giving
        ' edge 0 its start.
        i = k
        x3 = stLineX1(k)
        y3 = stLineY1(k)
        x4 = stLineX2(k)
        y4 = stLineY2(k)
        x5 = stLineX1(0)
        y5 = stLineY1(0)
        x6 = stLineX2(0)
        y6 = stLineY2(0)
        If x4 = x5 And y4 = y5 Then
            x11(k) = x4
            y11(k) = y4
            x12(0) = x5
            y12(0) = y5
        Else
            j = 0
            For Each tmp In LineIntSec(x3, y3, x4, y4, x5, y5, x6, y6)
                pnt2(j) = tmp
                j += 1
            Next
            x11(k) = pnt2(0)
            y11(k) = pnt2(1)
            x12(0) = pnt2(0)
            y12(0) = pnt2(1)
        End If
        ' The test ray is a finite segment from the point to a far point at the fixed offsets set
        ' here; JdgLineIntSecS counts only interior crossings, so a ray passing exactly through a
        ' corner counts neither edge there.
        x9 = 1000000
        x10 = X1 + x9
        y9 = Y1 + 3787
        y10 = y9
        cnt1 = 0
        ' A boundary hit sets True and also sets cnt1, which skips the crossing count below.
        For i = 0 To k
            x3 = x12(i)
            y3 = y12(i)
            x4 = x11(i)
            y4 = y11(i)
            If JdgLineSegPoint(X1, Y1, x3, y3, x4, y4) Then     '多角形上の点
                JdgPntInPoly = True
                cnt1 = 1
            End If
        Next
        cnt2 = 0
        If cnt1 = 0 Then
            For i = 0 To k
                x3 = x12(i)
                y3 = y12(i)
                x4 = x11(i)
                y4 = y11(i)
                If JdgLineIntSecS(X1, Y1, x10, y10, x3, y3, x4, y4) Then
                    cnt2 = cnt2 + 1
                End If
            Next
            ' Square (0,0)-(10,10) and point (5,5): the ray leaves through the right edge near y =
            ' 5.02 and passes far to the right of the top edge's x-range, so the count is 1 and
            ' the point is inside.
            If cnt2 Mod 2 <> 0 Then     '交点奇数ならば多角形内
                JdgPntInPoly = True
            End If
        End If
    End Function


    ''' <summary>
    ''' Plain crossing count over the stored segments as they are: no corner rebuilding and no
    ''' on-boundary check, so gaps between pieces and points lying on an edge are decided by the
    ''' crossing count alone.
    ''' </summary>
    Function JdgPntInPoly2(X1 As Double, Y1 As Double) As Boolean
        Dim x3 As Double, y3 As Double, x4 As Double, y4 As Double
        Dim i As Integer
        Dim x9 As Double, x10 As Double, y9 As Double, y10 As Double
        Dim k As Integer
        Dim cnt2 As Integer
        JdgPntInPoly2 = False        '多角形外
        k = BoundNm
        x9 = 1000000
        x10 = X1 + x9
        y9 = Y1 + 3787
        y10 = y9
        cnt2 = 0
        For i = 0 To k
            x3 = stLineX1(i)
            y3 = stLineY1(i)
            x4 = stLineX2(i)
            y4 = stLineY2(i)
            If JdgLineIntSecS(X1, Y1, x10, y10, x3, y3, x4, y4) Then
                cnt2 = cnt2 + 1
            End If
        Next
        If cnt2 Mod 2 <> 0 Then     '交点奇数ならば多角形内
            JdgPntInPoly2 = True
        End If
    End Function

    ''' <summary>
    ''' Same as JdgPntInPoly except that a point on the boundary gives False, so only strictly
    ''' interior points pass.
    ''' </summary>
    Function JdgPntInPoly3(X1 As Double, Y1 As Double) As Boolean
        Dim x3 As Double, y3 As Double, x4 As Double, y4 As Double, x5 As Double, y5 As Double, x6 As Double, y6 As Double
        Dim i As Integer, cnt1 As Integer
        Dim j As Integer, x9 As Double, x10 As Double, y9 As Double, y10 As Double
        Dim k As Integer, x11() As Double, x12() As Double, y11() As Double, y12() As Double
        Dim cnt2 As Integer, pnt2(3) As Double
        JdgPntInPoly3 = False        '多角形外
        k = BoundNm
        ReDim x11(k)
        ReDim y11(k)
        ReDim x12(k)
        ReDim y12(k)
        For i = 0 To k - 1
            x3 = stLineX1(i)
            y3 = stLineY1(i)
            x4 = stLineX2(i)
            y4 = stLineY2(i)
            x5 = stLineX1(i + 1)
            y5 = stLineY1(i + 1)
            x6 = stLineX2(i + 1)
            y6 = stLineY2(i + 1)
            If x4 = x5 And y4 = y5 Then
                x11(i) = x4
                y11(i) = y4
                x12(i + 1) = x5
                y12(i + 1) = y5
            Else
                j = 0
                For Each tmp In LineIntSec(x3, y3, x4, y4, x5, y5, x6, y6)
                    pnt2(j) = tmp
                    j += 1
                Next
                x11(i) = pnt2(0)
                y11(i) = pnt2(1)
                x12(i + 1) = pnt2(0)
                y12(i + 1) = pnt2(1)
            End If
        Next
        i = k
        x3 = stLineX1(k)
        y3 = stLineY1(k)
        x4 = stLineX2(k)
        y4 = stLineY2(k)
        x5 = stLineX1(0)
        y5 = stLineY1(0)
        x6 = stLineX2(0)
        y6 = stLineY2(0)
        If x4 = x5 And y4 = y5 Then
            x11(k) = x4
            y11(k) = y4
            x12(0) = x5
            y12(0) = y5
        Else
            j = 0
            For Each tmp In LineIntSec(x3, y3, x4, y4, x5, y5, x6, y6)
                pnt2(j) = tmp
                j += 1
            Next
            x11(k) = pnt2(0)
            y11(k) = pnt2(1)
            x12(0) = pnt2(0)
            y12(0) = pnt2(1)
        End If
        x9 = 1000000
        x10 = X1 + x9
        y9 = Y1 + 3787
        y10 = y9
        cnt1 = 0
        For i = 0 To k
            x3 = x12(i)
            y3 = y12(i)
            x4 = x11(i)
            y4 = y11(i)
            If JdgLineSegPoint(X1, Y1, x3, y3, x4, y4) Then     '多角形上の点
                JdgPntInPoly3 = False
                cnt1 = 1
            End If
        Next
        cnt2 = 0
        If cnt1 = 0 Then
            For i = 0 To k
                x3 = x12(i)
                y3 = y12(i)
                x4 = x11(i)
                y4 = y11(i)
                If JdgLineIntSecS(X1, Y1, x10, y10, x3, y3, x4, y4) Then
                    cnt2 = cnt2 + 1
                End If
            Next
            If cnt2 Mod 2 <> 0 Then     '交点奇数ならば多角形内
                JdgPntInPoly3 = True
            End If
        End If
    End Function


    ''' <summary>
    ''' True when r1 and r2 differ by 0, ±π or ±2π within 0.0001, meaning the two directions are the
    ''' same or opposite; the nine tests reduce to those five differences. r1 = 0.1 and r2 = 0.1 + π
    ''' give True.
    ''' </summary>
    Function JdgSameAngle(r1 As Double, r2 As Double) As Boolean
        Dim pi As Double
        pi = Atan(1) * 4
        JdgSameAngle = False
        If Abs(r1 - r2) < 0.0001 Then     '重複
            JdgSameAngle = True
        ElseIf Abs(r1 - r2 + pi) < 0.0001 Then     '重複
            JdgSameAngle = True
        ElseIf Abs(r1 - r2 - pi) < 0.0001 Then     '重複
            JdgSameAngle = True
        ElseIf Abs(r1 + pi - r2) < 0.0001 Then     '重複
            JdgSameAngle = True
        ElseIf Abs(r1 - pi - r2) < 0.0001 Then     '重複
            JdgSameAngle = True
        ElseIf Abs(r1 + pi - r2 + pi) < 0.0001 Then     '重複
            JdgSameAngle = True
        ElseIf Abs(r1 + pi - r2 - pi) < 0.0001 Then     '重複
            JdgSameAngle = True
        ElseIf Abs(r1 - pi - r2 + pi) < 0.0001 Then     '重複
            JdgSameAngle = True
        ElseIf Abs(r1 - pi - r2 - pi) < 0.0001 Then     '重複
            JdgSameAngle = True
        End If
    End Function

    ''' <summary>
    ''' Parallel test on slopes: an exactly vertical segment is parallel only to another exactly
    ''' vertical one; otherwise the slopes may differ by at most 0.02. The tolerance applies to
    ''' slope, not angle, so slopes 1 and 1.01 pass while slopes 50 and 51, about 0.02° apart, do
    ''' not.
    ''' </summary>
    Function JdgParallelL(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        Dim angl1 As Double, angl2 As Double
        If X2 - X1 = 0 Then      '線分１平行
            If X4 - X3 = 0 Then
                JdgParallelL = True
            Else
                JdgParallelL = False
            End If
        ElseIf X4 - X3 = 0 Then      '線分２平行
            If X2 - X1 = 0 Then
                JdgParallelL = True
            Else
                JdgParallelL = False
            End If
        Else            '傾き２直線
            angl1 = (Y2 - Y1) / (X2 - X1)
            angl2 = (Y4 - Y3) / (X4 - X3)
            If Abs(angl1 - angl2) <= 0.02 Then
                JdgParallelL = True
            Else
                JdgParallelL = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Same test with a 0.0001 slope tolerance; slopes 1 and 1.01 are not parallel here.
    ''' </summary>
    Function JdgParallel(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double) As Boolean
        Dim angl1 As Double, angl2 As Double
        If X2 - X1 = 0 Then      '線分１平行
            If X4 - X3 = 0 Then
                JdgParallel = True
            Else
                JdgParallel = False
            End If
        ElseIf X4 - X3 = 0 Then      '線分２平行
            If X2 - X1 = 0 Then
                JdgParallel = True
            Else
                JdgParallel = False
            End If
        Else            '傾き２直線
            angl1 = (Y2 - Y1) / (X2 - X1)
            angl2 = (Y4 - Y3) / (X4 - X3)
            If Abs(angl1 - angl2) <= 0.0001 Then
                JdgParallel = True
            Else
                JdgParallel = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a line of length Lng between two lines, returned as {x1, y1, x2, y2, angle}. Parallel
    ''' lines pointing the same way give a line from the midpoint of their starts along that
    ''' direction (angle slot π); parallel lines that start at the same point without sharing a
    ''' direction give a segment of length Lng across that point along the normal (angle slot 2π);
    ''' other parallel pairs leave zeros. Non-parallel lines give a half-angle ray from their
    ''' crossing.
    ''' </summary>
    Function MidLineMake(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double, Lng As Double) As Double()
        '２つ平行な線(X1,Y1,X2,Y2,X3,Y3,X4,Y4)の間に線を作成(中間の線を作成)
        Dim Xp As Double, Yp As Double, angl1 As Double, angl2 As Double, j2 As Boolean
        Dim p1 As PointType = New PointType
        Dim p2 As PointType = New PointType
        Dim amtxy(4) As Double
        Dim pi As Double = Atan(1) * 4
        ''平行判定
        If X2 - X1 = 0 Then      '線分１平行
            If X4 - X3 = 0 Then
                j2 = True
            Else
                j2 = False
            End If
        ElseIf X4 - X3 = 0 Then      '線分２平行
            If X2 - X1 = 0 Then
                j2 = True
            Else
                j2 = False
            End If
        Else            '傾き２直線
            angl1 = (Y2 - Y1) / (X2 - X1)
            angl2 = (Y4 - Y3) / (X4 - X3)
            If Abs(angl1 - angl2) <= 0.0001 Then
                j2 = True
            Else
                j2 = False
            End If
        End If
        ' Unit directions of both lines, compared below to tell same-direction parallels from the
        ' rest.
        p1.ptX = AxisToUnitC(X1, Y1, X2, Y2).amtX
        p1.ptY = AxisToUnitC(X1, Y1, X2, Y2).amtY
        p2.ptX = AxisToUnitC(X3, Y3, X4, Y4).amtX
        p2.ptY = AxisToUnitC(X3, Y3, X4, Y4).amtY
        ' j2 is the same slope test as JdgParallel, repeated inline.
        If j2 Then
            If Abs(p1.ptX - p2.ptX) < 0.0001 And Abs(p1.ptY - p2.ptY) < 0.0001 Then '重なる
                amtxy(0) = (X1 + X3) / 2
                amtxy(1) = (Y1 + Y3) / 2
                amtxy(2) = (X1 + X3) / 2 + Lng * p1.ptX
                amtxy(3) = (Y1 + Y3) / 2 + Lng * p1.ptY
                amtxy(4) = pi
            ElseIf Abs(X1 - X3) < 0.0001 And Abs(Y1 - Y3) < 0.0001 Then '重なる
                amtxy(0) = X1 + (Lng / 2 * NormalVectorRC(AxisToUnitC(X1, Y1, X2, Y2)).amtX) * -1
                amtxy(1) = Y1 + (Lng / 2 * NormalVectorRC(AxisToUnitC(X1, Y1, X2, Y2)).amtY) * -1
                amtxy(2) = X1 + Lng / 2 * NormalVectorRC(AxisToUnitC(X1, Y1, X2, Y2)).amtX
                amtxy(3) = Y1 + Lng / 2 * NormalVectorRC(AxisToUnitC(X1, Y1, X2, Y2)).amtY
                amtxy(4) = pi * 2
            End If
        Else
            ' The ray starts at the crossing and its direction is the first line's unit direction
            ' turned by half of the angle's difference from π, as given by SegAngle. (0,0)-(1,0)
            ' with (0,0)-(0,1): SegAngle 3π/2, turn counterclockwise by π/4, direction (0.707,
            ' 0.707), the bisector. The instance's Vector property is overwritten as scratch.
            Xp = LineIntSecC(X1, Y1, X2, Y2, X3, Y3, X4, Y4).ptX
            Yp = LineIntSecC(X1, Y1, X2, Y2, X3, Y3, X4, Y4).ptY
            Dim AngleL As Double, AngleL2 As Double
            AngleL = SegAngle(X1, Y1, X2, Y2, X3, Y3, X4, Y4)
            ' Below π the turn is clockwise by (π − AngleL)/2, above π counterclockwise by (AngleL
            ' − π)/2; the fifth slot records that half-angle.
            If AngleL < pi Then  '角度が180ド未満(外角と内角)
                AngleL2 = (pi - AngleL) / 2
                Vector.amtX = p1.ptX
                Vector.amtY = p1.ptY
                amtxy(0) = Xp
                amtxy(1) = Yp
                amtxy(2) = Xp + Lng * VctRotationWC(Vector, AngleL2).amtX
                amtxy(3) = Yp + Lng * VctRotationWC(Vector, AngleL2).amtY
                amtxy(4) = AngleL2
            ElseIf AngleL > pi Then
                AngleL2 = (AngleL - pi) / 2
                Vector.amtX = p1.ptX
                Vector.amtY = p1.ptY
                amtxy(0) = Xp
                amtxy(1) = Yp
                amtxy(2) = Xp + Lng * VctRotationC(Vector, AngleL2).amtX
                amtxy(3) = Yp + Lng * VctRotationC(Vector, AngleL2).amtY
                amtxy(4) = AngleL2
            End If
        End If
        MidLineMake = amtxy
    End Function

    ''' <summary>
    ''' Merges collinear adjoining pieces of the shared boundary, offsets every merged edge to its
    ''' right by LengthDft (200 when LengthDft is 0), and returns True when that offset polygon has
    ''' non-zero area smaller than the merged one.
    ''' </summary>
    Public Function ChckLine() As Boolean
        Dim X1 As Double, X2 As Double, X3 As Double, X4 As Double, X5 As Double, X6 As Double, X7 As Double, X8 As Double
        Dim Y1 As Double, Y2 As Double, Y3 As Double, Y4 As Double, Y5 As Double, Y6 As Double, Y7 As Double, Y8 As Double
        Dim i As Integer, j As Integer, k As Integer, L As Integer, PointNm As Integer, PointNm2 As Integer, Cnt As Integer
        Dim HsnRad As Single, LimitSng As Double
        Dim Area1 As Double, Area2 As Double
        If Me.LengthDft = 0 Then
            LimitSng = 200
        Else
            LimitSng = Me.LengthDft
        End If
        ' Works on a copy, so the shared boundary arrays are not changed by the merging below.
        Dim stLine3 As LineType2 = New LineType2(BoundNm)
        For i = 0 To BoundNm
            stLine3.X1(i) = stLineX1(i)
            stLine3.Y1(i) = stLineY1(i)
            stLine3.X2(i) = stLineX2(i)
            stLine3.Y2(i) = stLineY2(i)
        Next
        j = 0
        ' Twenty-one merge passes run whether or not a pass changed anything; each pass compacts
        ' stLine3 in place, writing at Cnt, which never exceeds i.
        Do
            If j = 0 Then
                PointNm = BoundNm
            Else
                PointNm = PointNm2
            End If
            Cnt = 0
            For i = 0 To PointNm
                X1 = stLine3.X1(i)
                Y1 = stLine3.Y1(i)
                X2 = stLine3.X2(i)
                Y2 = stLine3.Y2(i)
                k = 0
                For l = 0 To PointNm
                    X3 = stLine3.X1(l)
                    Y3 = stLine3.Y1(l)
                    X4 = stLine3.X2(l)
                    Y4 = stLine3.Y2(l)
                    ' For segment i, the first other segment that is collinear and touching ends
                    ' the inner search. If i's end also lies on it and its start lies on i
                    ' (10-unit tolerance), one segment from i's start to its end replaces both;
                    ' otherwise i is copied unchanged.
                    If i <> l And JdgLineIncruding(X1, Y1, X2, Y2, X3, Y3, X4, Y4) Then
                        If JdgLineSegPointL(X2, Y2, X3, Y3, X4, Y4) And JdgLineSegPointL(X3, Y3, X1, Y1, X2, Y2) Then  '線上にある
                            k = 1
                            stLine3.X1(Cnt) = X1
                            stLine3.Y1(Cnt) = Y1
                            stLine3.X2(Cnt) = X4
                            stLine3.Y2(Cnt) = Y4
                            Cnt = Cnt + 1
                            ' Incrementing the For variable also skips the segment after i; the
                            ' guard keeps i at PointNm at most so Next can end the loop.
                            If i < PointNm Then
                                i = i + 1
                            End If
                        End If
                        Exit For
                    End If
                Next
                If k = 0 Then
                    stLine3.X1(Cnt) = X1
                    stLine3.Y1(Cnt) = Y1
                    stLine3.X2(Cnt) = X2
                    stLine3.Y2(Cnt) = Y2
                    Cnt = Cnt + 1
                End If
            Next
            ' Trims the arrays to the Cnt segments kept; PointNm2 becomes the last index for the
            ' next pass.
            ReDim Preserve stLine3.X1(Cnt - 1)
            ReDim Preserve stLine3.Y1(Cnt - 1)
            ReDim Preserve stLine3.X2(Cnt - 1)
            ReDim Preserve stLine3.Y2(Cnt - 1)
            PointNm2 = Cnt - 1
            j = j + 1
        Loop While j <= 20
        ' After the passes the last and first segments are tested once more across the
        ' wrap-around; if they qualify, the last segment is made to end at the first segment's
        ' start.
        X1 = stLine3.X1(PointNm2)
        Y1 = stLine3.Y1(PointNm2)
        X2 = stLine3.X2(PointNm2)
        Y2 = stLine3.Y2(PointNm2)
        X3 = stLine3.X1(0)
        Y3 = stLine3.Y1(0)
        X4 = stLine3.X2(0)
        Y4 = stLine3.Y2(0)
        If i <> l And JdgLineIncruding(X1, Y1, X2, Y2, X3, Y3, X4, Y4) Then
            If JdgLineSegPointL(X2, Y2, X3, Y3, X4, Y4) And JdgLineSegPointL(X3, Y3, X1, Y1, X2, Y2) Then  '線上にある
                stLine3.X1(PointNm2) = X1
                stLine3.Y1(PointNm2) = Y1
                stLine3.X2(PointNm2) = X3
                stLine3.Y2(PointNm2) = Y3
            End If
        End If
        ' Both areas are divided by the same 1000000, so that factor does not change the final
        ' comparison.
        Area2 = Abs(AreaCalC(stLine3, PointNm2) / 1000000)
        PointNm2 = PointNm2 + 1
        ' Room for twice the edge count is allocated, but indices 0 to count−1 are the ones
        ' written below; the rest keep (0,0) starts.
        Dim stLine2_2 As LineType2 = New LineType2(PointNm2 * 2 - 1)
        Dim stLine3_3(3) As Double, stLine4_4(3) As Double, Aryx() As Double, Arx As Object, i2 As Integer
        ' For edge j−1 and its successor (edge 0 after the last), both are offset right and the
        ' corner is where the offsets meet: their shared point when the first's end already
        ' matches the second's start within 0.001, otherwise LineIntSecL. That corner ends offset
        ' edge j−1 and starts offset edge j.
        For j = 1 To PointNm2
            X1 = stLine3.X1(j - 1)
            Y1 = stLine3.Y1(j - 1)
            X2 = stLine3.X2(j - 1)
            Y2 = stLine3.Y2(j - 1)
            ' HsnRad is Single, so the offset distance is rounded to single precision before use.
            HsnRad = LimitSng
            i2 = 0
            Aryx = VecParaMoveRight(X1, Y1, X2, Y2, HsnRad)
            For Each Arx In Aryx
                stLine3_3(i2) = Arx
                i2 = i2 + 1
            Next
            X3 = stLine3_3(0)
            Y3 = stLine3_3(1)
            X4 = stLine3_3(2)
            Y4 = stLine3_3(3)
            If j <> PointNm2 Then
                X5 = stLine3.X1(j)
                Y5 = stLine3.Y1(j)
                X6 = stLine3.X2(j)
                Y6 = stLine3.Y2(j)
                i = 0
                ReDim stLine3_3(3)
                Aryx = VecParaMoveRight(X5, Y5, X6, Y6, HsnRad)
                For Each Arx In Aryx
                    stLine3_3(i) = Arx
                    i = i + 1
                Next
                X7 = stLine3_3(0)
                Y7 = stLine3_3(1)
                X8 = stLine3_3(2)
                Y8 = stLine3_3(3)
                If Abs(X4 - X7) < 0.001 And Abs(Y4 - Y7) < 0.001 Then
                    stLine2_2.X2(j - 1) = X4
                    stLine2_2.Y2(j - 1) = Y4
                    stLine2_2.X1(j) = X4
                    stLine2_2.Y1(j) = Y4
                Else
                    k = 0
                    For Each Arx In LineIntSecL(X3, Y3, X4, Y4, X7, Y7, X8, Y8)
                        stLine4_4(k) = Arx
                        k = k + 1
                    Next
                    stLine2_2.X2(j - 1) = stLine4_4(0)
                    stLine2_2.Y2(j - 1) = stLine4_4(1)
                    stLine2_2.X1(j) = stLine4_4(0)
                    stLine2_2.Y1(j) = stLine4_4(1)
                End If
            ElseIf j = PointNm2 Then
                X5 = stLine3.X1(0)
                Y5 = stLine3.Y1(0)
                X6 = stLine3.X2(0)
                Y6 = stLine3.Y2(0)
                i = 0
                ReDim stLine3_3(3)
                Aryx = VecParaMoveRight(X5, Y5, X6, Y6, HsnRad)
                For Each Arx In Aryx
                    stLine3_3(i) = Arx
                    i = i + 1
                Next
                X7 = stLine3_3(0)
                Y7 = stLine3_3(1)
                X8 = stLine3_3(2)
                Y8 = stLine3_3(3)
                If Abs(X4 - X7) < 0.001 And Abs(Y4 - Y7) < 0.001 Then
                    stLine2_2.X2(j - 1) = X4
                    stLine2_2.Y2(j - 1) = Y4
                    stLine2_2.X1(0) = X4
                    stLine2_2.Y1(0) = Y4
                Else
                    k = 0
                    For Each Arx In LineIntSecL(X3, Y3, X4, Y4, X7, Y7, X8, Y8)
                        stLine4_4(k) = Arx
                        k = k + 1
                    Next
                    stLine2_2.X2(j - 1) = stLine4_4(0)
                    stLine2_2.Y2(j - 1) = stLine4_4(1)
                    stLine2_2.X1(0) = stLine4_4(0)
                    stLine2_2.Y1(0) = stLine4_4(1)
                End If
            End If
        Next
        ' Counts entries whose start is exactly (0,0), which covers the unwritten upper half, and
        ' trims that many from the end before the offset area is computed.
        k = 0
        PointNm2 = PointNm2 * 2 - 1
        For j = 0 To PointNm2
            If stLine2_2.X1(j) = 0 And stLine2_2.Y1(j) = 0 Then
                k = k + 1
            End If
        Next
        ' If nothing would remain, the arrays are cut to a single zeroed entry, whose area is 0
        ' and so makes the result False.
        If PointNm2 - k > 0 Then
            ReDim Preserve stLine2_2.X1(PointNm2 - k)
            ReDim Preserve stLine2_2.Y1(PointNm2 - k)
            ReDim Preserve stLine2_2.X2(PointNm2 - k)
            ReDim Preserve stLine2_2.Y2(PointNm2 - k)
        Else
            ReDim Preserve stLine2_2.X1(0)
            ReDim Preserve stLine2_2.Y1(0)
            ReDim Preserve stLine2_2.X2(0)
            ReDim Preserve stLine2_2.Y2(0)
        End If
        Area1 = Abs(AreaCalC(stLine2_2, PointNm2 - k)) / 1000000
        ' A right offset that enlarges the polygon, or one that collapses it to zero area, gives
        ' False.
        If Area1 > 0 And Area2 > Area1 Then
            ChckLine = True
        Else
            ChckLine = False
        End If
    End Function


End Class
