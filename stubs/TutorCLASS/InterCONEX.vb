' Stand-in for TutorCLASS.InterCONEX (Windows-only COM running-object-table helper): with no COM on Mono no active object is found.
Public Class InterCONEX
    Public Function GetActivo(ByVal ProgId As String) As Object
        Return Nothing
    End Function
End Class
