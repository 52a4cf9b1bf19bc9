' Stand-in for the third-party XPanderControl library's XPanderList: a scrolling panel that keeps its XPanders stacked when one collapses or expands.
Public Class XPanderList
    Inherits Panel

    Public Const Separacion As Integer = 5
    Private mBackColorDark As Color = SystemColors.ControlDark
    Private mBackColorLight As Color = SystemColors.ControlLight

    Public Sub New()
        AutoScroll = True
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property BackColorDark() As Color
        Get
            Return mBackColorDark
        End Get
        Set(ByVal value As Color)
            mBackColorDark = value
            Invalidate()
        End Set
    End Property

    Public Property BackColorLight() As Color
        Get
            Return mBackColorLight
        End Get
        Set(ByVal value As Color)
            mBackColorLight = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        If ClientRectangle.Width = 0 OrElse ClientRectangle.Height = 0 Then Return
        Using b As New Drawing2D.LinearGradientBrush(ClientRectangle, mBackColorLight, mBackColorDark, Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(b, ClientRectangle)
        End Using
    End Sub

    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        Dim xp = TryCast(e.Control, XPander)
        If xp Is Nothing Then Return
        AddHandler xp.XPanderCollapsed, AddressOf Apilar
        AddHandler xp.XPanderExpanded, AddressOf Apilar
    End Sub

    Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
        MyBase.OnControlRemoved(e)
        Dim xp = TryCast(e.Control, XPander)
        If xp Is Nothing Then Return
        RemoveHandler xp.XPanderCollapsed, AddressOf Apilar
        RemoveHandler xp.XPanderExpanded, AddressOf Apilar
    End Sub

    ' Keeps the panels in their top-to-bottom order, each one Separacion pixels below the one above.
    Private Sub Apilar(ByVal x As XPander)
        Dim paneles = Controls.OfType(Of XPander)().OrderBy(Function(p) p.Top).ToList()
        For i = 1 To paneles.Count - 1
            paneles(i).Top = paneles(i - 1).Bottom + Separacion
        Next
    End Sub
End Class
