' Stand-in for the AutoCAD host program, which is not rebuilt here: only the members of its type
' library that Textwork.GetMain calls. The open drawing is the text file named by the environment
' variable ACAD_DRAWING, one entity a line, "LINE x1 y1 x2 y2" or "LWPOLYLINE x1 y1 x2 y2 ... xn yn".
' There is no screen, so SelectOnScreen picks every entity of the drawing in file order.
Namespace AutoCAD

    <ProgId("AutoCAD.Application")>
    Public Class AcadApplication
        ''' <summary>
        ''' Visible only keeps the value set here; in AutoCAD, setting it shows or hides the
        ''' application window.
        ''' </summary>
        Public Property Visible As Boolean
        Public ReadOnly Property ActiveDocument As New AcadDocument
    End Class

    Public Class AcadDocument
        Public ReadOnly Property ModelSpace As AcadModelSpace
        Public ReadOnly Property SelectionSets As AcadSelectionSets

        Public Sub New()
            ModelSpace = New AcadModelSpace(Me)
            SelectionSets = New AcadSelectionSets(ModelSpace)
        End Sub
    End Class

    Public Class AcadModelSpace
        Friend ReadOnly Entities As New List(Of Object)
        Public ReadOnly Property Document As AcadDocument

        Friend Sub New(doc As AcadDocument)
            Document = doc
            Dim path As String = Environment.GetEnvironmentVariable("ACAD_DRAWING")
            If String.IsNullOrEmpty(path) OrElse Not IO.File.Exists(path) Then Return
            For Each row In IO.File.ReadAllLines(path)
                Dim words = row.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If words.Length = 0 Then Continue For
                Dim values = words.Skip(1).Select(Function(w) Double.Parse(w, CultureInfo.InvariantCulture)).ToArray()
                If words(0) = "LINE" Then
                    Entities.Add(New AcadLine(values))
                ElseIf words(0) = "LWPOLYLINE" Then
                    Entities.Add(New AcadLWPolyline(values))
                End If
            Next
        End Sub
    End Class

    Public Class AcadSelectionSets
        Private ReadOnly Sets As New Dictionary(Of String, AcadSelectionSet)
        Friend ReadOnly ModelSpace As AcadModelSpace

        Friend Sub New(drawing As AcadModelSpace)
            ModelSpace = drawing
        End Sub

        Public Function Add(Name As String) As AcadSelectionSet
            Dim selection As New AcadSelectionSet(Name, Me)
            Sets.Add(Name, selection)
            Return selection
        End Function

        Friend Sub Remove(Name As String)
            Sets.Remove(Name)
        End Sub
    End Class

    Public Class AcadSelectionSet
        Implements IEnumerable

        Private ReadOnly Owner As AcadSelectionSets
        Private ReadOnly Picked As New List(Of Object)
        Private ReadOnly Name As String

        Friend Sub New(setName As String, sets As AcadSelectionSets)
            Name = setName
            Owner = sets
        End Sub

        ''' <summary>
        ''' In AutoCAD this prompts the user to pick objects on screen; here nothing waits for
        ''' input, and each call appends every entity again.
        ''' </summary>
        Public Sub SelectOnScreen()
            Picked.AddRange(Owner.ModelSpace.Entities)
        End Sub

        Public Sub Delete()
            Owner.Remove(Name)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Picked.GetEnumerator()
        End Function
    End Class

    Public Class AcadLine
        Private ReadOnly Values As Double()

        Friend Sub New(xyxy As Double())
            Values = xyxy
        End Sub

        Public ReadOnly Property ObjectName As String = "AcDbLine"

        Public ReadOnly Property StartPoint As Object
            Get
                Return New Double() {Values(0), Values(1), 0}
            End Get
        End Property

        Public ReadOnly Property EndPoint As Object
            Get
                Return New Double() {Values(2), Values(3), 0}
            End Get
        End Property
    End Class

    Public Class AcadLWPolyline
        Private ReadOnly Values As Double()

        Friend Sub New(xys As Double())
            Values = xys
        End Sub

        Public ReadOnly Property ObjectName As String = "AcDbPolyline"

        Public ReadOnly Property Coordinates As Object
            Get
                Return Values.Clone()
            End Get
        End Property
    End Class

End Namespace
