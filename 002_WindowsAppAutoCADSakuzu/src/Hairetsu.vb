''' <summary>
''' The arrays that Textwork.GetMain fills from the picked objects, and the file it writes them to.
''' </summary>
Public Module Hairetsu

    Public Structure PointXY
        Public ptX As Double
        Public ptY As Double
    End Structure

    Public Structure LineXY
        Public stPoint As PointXY
        Public enPoint As PointXY
    End Structure

    Public stLine() As LineXY
    Public stPolyline() As PointXY
    Public stPolylineRng() As PointXY
    Public stPolylineRng2() As PointXY
    Public sArrayD_A() As String
    ''' <summary>
    ''' D_A.txt in the program's own folder.
    ''' </summary>
    Public sFilePathD_A As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "D_A.txt")

End Module
