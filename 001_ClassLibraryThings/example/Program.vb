''' <summary>
''' Fills Calculation2D's shared outline with a 10 by 10 square, then prints its area, two
''' point-in-outline checks and where the square's two diagonals cross.
''' </summary>
Module Program
    Sub Main()
        Dim calc As New Calculation2D
        Dim xs() As Double = {0, 10, 10, 0}
        Dim ys() As Double = {0, 0, 10, 10}
        ' A 10 by 10 square: segment i runs from corner i to corner i + 1.
        Calculation2D.LineBoundary(3)
        For i = 0 To 3
            calc.BoundX1(i) = xs(i)
            calc.BoundY1(i) = ys(i)
            ' Mod 4 wraps the end of segment 3 back to corner 0, which closes the square.
            calc.BoundX2(i) = xs((i + 1) Mod 4)
            calc.BoundY2(i) = ys((i + 1) Mod 4)
        Next
        Console.WriteLine("Area: " & calc.AreaCal())
        Console.WriteLine("(5, 5) inside: " & calc.JdgPntInPoly(5, 5))
        Console.WriteLine("(15, 5) inside: " & calc.JdgPntInPoly(15, 5))
        Dim p = calc.LineIntSecC(0, 0, 10, 10, 0, 10, 10, 0)
        Console.WriteLine("(0, 0)-(10, 10) crosses (0, 10)-(10, 0) at (" & p.ptX & ", " & p.ptY & ")")
    End Sub
End Module
