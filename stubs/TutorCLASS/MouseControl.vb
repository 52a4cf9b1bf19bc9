' Stand-in for TutorCLASS.MouseControl (Windows-only tutor helper): moves the pointer step by step and clicks the control under it.
Imports System.Reflection

Public Class MouseControl
    Public Enum BotonMouse
        Izquierdo
        Derecho
        Centro
    End Enum

    Public ReadOnly Property MousePos() As Point
        Get
            Return Cursor.Position
        End Get
    End Property

    ' Vel is the distance in pixels of each 10 ms step; zero or less jumps at once.
    Public Function MouseMove(ByVal Destino As Point, ByVal Vel As Single) As Boolean
        Dim inicio As Point = Cursor.Position
        Dim dx As Integer = Destino.X - inicio.X
        Dim dy As Integer = Destino.Y - inicio.Y
        Dim pasos As Integer = 1
        If Vel > 0 Then pasos = Math.Max(1, CInt(Math.Ceiling(Math.Sqrt(dx * dx + dy * dy) / Vel)))
        For i = 1 To pasos
            Cursor.Position = New Point(inicio.X + CInt(dx * i / pasos), inicio.Y + CInt(dy * i / pasos))
            If i < pasos Then Threading.Thread.Sleep(10)
        Next
        Return Cursor.Position = Destino
    End Function

    ' Raises on the control under the pointer the mouse events a real click would.
    Public Sub MouseClick(ByVal Boton As BotonMouse)
        Dim pos As Point = Cursor.Position
        Dim ctl As Control = Nothing
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.Bounds.Contains(pos) AndAlso (ctl Is Nothing OrElse f Is Form.ActiveForm) Then ctl = f
        Next
        If ctl Is Nothing Then Return
        Do
            Dim hijo As Control = ctl.GetChildAtPoint(ctl.PointToClient(pos), GetChildAtPointSkip.Invisible)
            If hijo Is Nothing Then Exit Do
            ctl = hijo
        Loop
        Dim botones() As MouseButtons = {MouseButtons.Left, MouseButtons.Right, MouseButtons.Middle}
        Dim p As Point = ctl.PointToClient(pos)
        Dim args As New MouseEventArgs(botones(Boton), 1, p.X, p.Y, 0)
        Invocar(ctl, "OnMouseDown", args)
        Invocar(ctl, "OnMouseUp", args)
        If Boton = BotonMouse.Izquierdo Then Invocar(ctl, "OnClick", EventArgs.Empty)
        Invocar(ctl, "OnMouseClick", args)
    End Sub

    Private Shared Sub Invocar(ByVal ctl As Control, ByVal metodo As String, ByVal args As EventArgs)
        Dim m As MethodInfo = GetType(Control).GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing)
        m.Invoke(ctl, {args})
    End Sub
End Class
