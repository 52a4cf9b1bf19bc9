' Stand-in for the third-party XPanderControl library's XPander: a panel with a caption bar that collapses to the bar and expands back.
Imports System.ComponentModel

Public Class XPander
    Inherits Panel

    Public Event XPanderCollapsed(ByVal x As XPander)
    Public Event XPanderExpanded(ByVal x As XPander)

    Public Const CaptionHeight As Integer = 25
    Private mExpanded As Boolean = True
    Private mAltoExpandido As Integer
    Private mResaltado As Boolean
    Private mCaptionColor As Color = SystemColors.ActiveCaption
    Private mCaptionFont As Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)
    Private mCaptionTextColor As Color = SystemColors.ActiveCaptionText
    Private mCaptionTextHighlightColor As Color = SystemColors.HotTrack

    Public Sub New()
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    Public Property CaptionColor() As Color
        Get
            Return mCaptionColor
        End Get
        Set(ByVal value As Color)
            mCaptionColor = value
            Invalidate()
        End Set
    End Property

    Public Property CaptionFont() As Font
        Get
            Return mCaptionFont
        End Get
        Set(ByVal value As Font)
            mCaptionFont = value
            Invalidate()
        End Set
    End Property

    Public Property CaptionTextColor() As Color
        Get
            Return mCaptionTextColor
        End Get
        Set(ByVal value As Color)
            mCaptionTextColor = value
            Invalidate()
        End Set
    End Property

    Public Property CaptionTextHighlightColor() As Color
        Get
            Return mCaptionTextHighlightColor
        End Get
        Set(ByVal value As Color)
            mCaptionTextHighlightColor = value
            Invalidate()
        End Set
    End Property

    <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            Invalidate()
        End Set
    End Property

    Public ReadOnly Property IsExpanded() As Boolean
        Get
            Return mExpanded
        End Get
    End Property

    Public Sub Collapse()
        If Not mExpanded Then Return
        mAltoExpandido = Height
        mExpanded = False
        Height = CaptionHeight
        RaiseEvent XPanderCollapsed(Me)
    End Sub

    Public Sub Expand()
        If mExpanded Then Return
        mExpanded = True
        Height = mAltoExpandido
        RaiseEvent XPanderExpanded(Me)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using b As New SolidBrush(mCaptionColor)
            e.Graphics.FillRectangle(b, 0, 0, Width, CaptionHeight)
        End Using
        Dim colorTexto As Color = If(mResaltado, mCaptionTextHighlightColor, mCaptionTextColor)
        TextRenderer.DrawText(e.Graphics, Text, mCaptionFont, New Rectangle(6, 0, Width - 12, CaptionHeight), colorTexto, _
                              TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim sobre As Boolean = e.Y < CaptionHeight
        If sobre <> mResaltado Then
            mResaltado = sobre
            Invalidate(New Rectangle(0, 0, Width, CaptionHeight))
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        If mResaltado Then
            mResaltado = False
            Invalidate(New Rectangle(0, 0, Width, CaptionHeight))
        End If
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        If e.Button <> MouseButtons.Left OrElse e.Y >= CaptionHeight OrElse Not Enabled Then Return
        If mExpanded Then Collapse() Else Expand()
    End Sub
End Class
