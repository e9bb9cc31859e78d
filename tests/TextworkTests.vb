' Textwork.GetMain as the button runs it, on the AutoCAD stand-in, which picks every entity of the
' drawing named by ACAD_DRAWING. Expected values are worked out from each drawing.
Public Class TextworkTests

    Private Shared Function Export(ParamArray drawing() As String) As String()
        Dim path = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(path, drawing)
        Environment.SetEnvironmentVariable("ACAD_DRAWING", path)
        Dim tw As New Textwork
        tw.GetMain()
        IO.File.Delete(path)
        Return IO.File.ReadAllLines(Hairetsu.sFilePathD_A)
    End Function

    ' Eight values a segment, one a line: x1, y1, x2, y2 from stLine, then the same from stPolyline.
    Private Shared Function Rows(ParamArray seg() As Double) As String()
        Return Enumerable.Range(0, seg.Length \ 4).SelectMany(Function(i) seg.Skip(4 * i).Take(4).Concat(seg.Skip(4 * i).Take(4))).Select(Function(v) v.ToString()).ToArray()
    End Function

    Private Shared Function Points(ring As Hairetsu.PointXY()) As Double()
        Return ring.SelectMany(Function(p) {p.ptX, p.ptY}).ToArray()
    End Function

    ' A line, then a square polyline whose last vertex meets its first: five segments, and the square is the first ring.
    <Fact>
    Public Sub ExportWritesEverySegmentAndTheRing()
        Dim written = Export("LINE 0 0 100 0", "LWPOLYLINE 0 10 50 10 50 60 0 60 0 10")
        Assert.Equal(Rows(0, 0, 100, 0, 0, 10, 50, 10, 50, 10, 50, 60, 50, 60, 0, 60, 0, 60, 0, 10), written)
        Assert.Equal({0.0, 10, 50, 10, 50, 60, 0, 60, 0, 10}, Points(Hairetsu.stPolylineRng))
        Assert.Empty(Hairetsu.stPolylineRng2)
    End Sub

    ' Open polylines that lack only one axis-parallel side get it written as their last segment:
    ' a vertical one (first side horizontal), then a horizontal one (first side vertical). They are the two rings.
    <Fact>
    Public Sub OpenPolylinesGetTheirClosingSide()
        Dim written = Export("LWPOLYLINE 100 10 150 10 150 60 100 60", "LWPOLYLINE 0 0 0 50 50 50 50 0")
        Assert.Equal(Rows(100, 10, 150, 10, 150, 10, 150, 60, 150, 60, 100, 60, 100, 60, 100, 10,
                          0, 0, 0, 50, 0, 50, 50, 50, 50, 50, 50, 0, 50, 0, 0, 0), written)
        Assert.Equal({100.0, 10, 150, 10, 150, 60, 100, 60, 100, 10}, Points(Hairetsu.stPolylineRng))
        Assert.Equal({0.0, 0, 0, 50, 50, 50, 50, 0, 0, 0}, Points(Hairetsu.stPolylineRng2))
    End Sub

    ' A polyline that is no ring, after the first ring and after the second, leaves both rings in place.
    <Fact>
    Public Sub RingsStayAfterOpenPolylines()
        Dim written = Export("LWPOLYLINE 0 10 50 10 50 60 0 60 0 10", "LWPOLYLINE 0 0 10 0 5 5",
                             "LWPOLYLINE 100 0 150 0 150 50 100 0", "LWPOLYLINE 0 0 10 0 5 5")
        Assert.Equal(11 * 8, written.Length)
        Assert.Equal({0.0, 10, 50, 10, 50, 60, 0, 60, 0, 10}, Points(Hairetsu.stPolylineRng))
        Assert.Equal({100.0, 0, 150, 0, 150, 50, 100, 0}, Points(Hairetsu.stPolylineRng2))
    End Sub

    ' Nothing picked: the file is emptied, and what an earlier run wrote is gone.
    <Fact>
    Public Sub EmptyPickLeavesTheFileEmpty()
        IO.File.WriteAllText(Hairetsu.sFilePathD_A, "earlier run")
        Assert.Empty(Export())
        Assert.Equal(0, New IO.FileInfo(Hairetsu.sFilePathD_A).Length)
    End Sub

End Class
