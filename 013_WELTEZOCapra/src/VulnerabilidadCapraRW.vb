' Turns a read/write vulnerability description into a VulnerabilidadCAPRA by loading each
' structural item's vulnerability file and registering it under the item's name with its intensity
' measure. Relative file names are resolved against the folder of archivoRW. Files that cannot be
' read add a message to errores and are skipped, so the result can hold fewer items than
' StructuralSystems.
Imports WELTEZO.HazardGrid

Public Class VulnerabilidadCapraRW
    Public [Abstract] As String = String.Empty
    Public HazardType As WELTEZO.HazardGrid.TipoAmenaza = TipoAmenaza.Vacia
    Public StructuralSystems As New List(Of StructuralItem)

    Public Function ToVulnerabilidadCapra(ByVal archivoRW As String, ByRef errores As ArrayList) As WELTEZO.Capra.VulnerabilidadCAPRA
        ' A new list is made on each call, so errores holds only the problems from this
        ' conversion.
        errores = New ArrayList

        Dim vulCapra As New VulnerabilidadCAPRA
        vulCapra.SetFileName(archivoRW)
        vulCapra.Abstract = Me.Abstract
        vulCapra.HazardType = Me.HazardType

        For Each strItem As StructuralItem In StructuralSystems
            Dim file As String = strItem.FileName
            If Not System.IO.Path.IsPathRooted(file) Then
                ' If GetDirectionName returns Nothing, the If supplies an empty folder, which
                ' leaves the relative name as given.
                file = System.IO.Path.Combine(If(System.IO.Path.GetDirectoryName(archivoRW), String.Empty), file)
            End If
            Dim vulnerabilidades As Capra.VulnerabilityItem = Capra.VulnerabilityItem.LeeFVU(file)
            If vulnerabilidades Is Nothing Then
                errores.Add("Imposible leer archivo de vulnerabilidad " & file)
                Continue For
            End If

            vulnerabilidades.IntensityMeasure = strItem.IntensityMeasure
            vulCapra.AddVulnerabilityElement(strItem.Name, vulnerabilidades)
        Next

        Return vulCapra
    End Function

End Class
