' Stand-in for TutorCLASS.AnimeOBJs (Windows-only tutor helper): finds controls of a form by name or path and tells where they stand on screen.
Public Class AnimeOBJs
    Public Event FinalizaAnimacion()

    Private mVentana As Form
    Private ReadOnly mNombres As New List(Of String)
    Private ReadOnly mAreas As New List(Of Rectangle)

    Public Property Ventana() As Form
        Get
            Return mVentana
        End Get
        Set(ByVal value As Form)
            mVentana = value
        End Set
    End Property

    Public Sub AddControl(ByVal Nombre As String)
        mNombres.Add(Nombre)
    End Sub

    Public Sub ClearControl()
        mNombres.Clear()
        mAreas.Clear()
    End Sub

    Public Sub Cancel()
        RaiseEvent FinalizaAnimacion()
    End Sub

    ' Screen rectangles of the added controls; False when a control is not found or not visible.
    Public Function ActualAreas() As Boolean
        mAreas.Clear()
        If mVentana Is Nothing Then Return False
        For Each nombre In mNombres
            Dim ctl As Control = BuscarControl(nombre)
            If ctl Is Nothing OrElse Not ctl.Visible Then Return False
            mAreas.Add(If(ctl.Parent Is Nothing, ctl.Bounds, ctl.Parent.RectangleToScreen(ctl.Bounds)))
        Next
        Return True
    End Function

    Public Function CentroControl(ByVal i As Integer) As Point
        Dim r As Rectangle = mAreas(i)
        Return New Point(r.Left + r.Width \ 2, r.Top + r.Height \ 2)
    End Function

    ' Path of names, joined by ".", from the window down to the control under the mouse pointer.
    Public Function PathControl() As String
        Dim ruta As New List(Of String)
        Dim ctl As Control = mVentana
        Do While ctl IsNot Nothing
            Dim hijo As Control = ctl.GetChildAtPoint(ctl.PointToClient(Cursor.Position), GetChildAtPointSkip.Invisible)
            If hijo Is Nothing Then Exit Do
            ruta.Add(hijo.Name)
            ctl = hijo
        Loop
        Return String.Join(".", ruta)
    End Function

    Private Function BuscarControl(ByVal nombre As String) As Control
        If Not nombre.Contains(".") Then
            Dim hallados() As Control = mVentana.Controls.Find(nombre, True)
            Return If(hallados.Length = 0, Nothing, hallados(0))
        End If
        Dim ctl As Control = mVentana
        For Each parte In nombre.Split("."c)
            ctl = ctl.Controls.Cast(Of Control)().FirstOrDefault(Function(c) String.Equals(c.Name, parte, StringComparison.OrdinalIgnoreCase))
            If ctl Is Nothing Then Return Nothing
        Next
        Return ctl
    End Function
End Class
