' The calculation method of one vulnerability curve and the values of its parameters.
Public Class ParameterGroup
    Public Property Method As TipoMetodoVul
    Public Property Parameters As New List(Of Parameter)
End Class
