' Stand-in for Interaction.GetObject, which on Mono cannot reach a running program when the path is
' left out. It lies in the global namespace, so Visual Basic binds Textwork's
' GetObject(, "AutoCAD.Application") to it before the one of the imported Microsoft.VisualBasic, and
' hands the class name on to CreateObject, which finds the stand-in's class by its ProgId.
Public Module AutoCADGetObject
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        Return Interaction.CreateObject([Class])
    End Function
End Module
