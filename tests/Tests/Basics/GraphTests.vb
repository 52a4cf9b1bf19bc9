Imports System.Drawing
Imports System.Windows.Forms
Imports Crisis.Graph

Public Class GraphTests
    <Fact>
    Public Sub GraphMos_Draws_Polyline_On_Bitmap()
        Dim P As New PictureBox With {.Width = 120, .Height = 80, .BackColor = Color.White}
        Dim G As New Graficas.GRAPH_MOS()
        ' Maps the world box 0..10 × 0..10 onto the box's 120 × 80 bitmap BM.
        G.ScaleMOS(P, 0, 0, 10, 10)
        ' The centre pixel is sampled before drawing, so any non-white pixel counted later comes
        ' from the polyline.
        Dim antes = G.BM.GetPixel(60, 40)
        ' The 1-based arrays with count 2 draw one segment from (0,0) to (10,10) in red, width 3.
        G.PolyLineaMOS(P, New Double() {0, 0, 10}, New Double() {0, 0, 10}, 2, Color.Red, 3)
        G.Muestra(P)
        Dim cambiados = 0
        For i = 0 To 119
            For j = 0 To 79
                If G.BM.GetPixel(i, j).ToArgb() <> Color.White.ToArgb() Then cambiados += 1
            Next
        Next
        Assert.Equal(Color.White.ToArgb(), antes.ToArgb())
        Assert.True(cambiados > 50)
    End Sub

    <Fact>
    Public Sub ScaleMOS_Without_PictureBox_Draws_On_Own_Bitmap()
        Dim G As New Graficas.GRAPH_MOS()
        ' With no PictureBox, the extra 60, 40 set the size of the bitmap.
        G.ScaleMOS(Nothing, 0, 0, 10, 10, 60, 40)
        G.PolyLineaMOS(Nothing, New Double() {0, 0, 10}, New Double() {0, 0, 10}, 2, Color.Red, 3)
        Assert.Equal({60, 40}, {G.BM.Width, G.BM.Height})
        ' The world midpoint (5,5) maps to the bitmap centre (30,20), which lies on the drawn
        ' diagonal.
        Assert.Equal(Color.Red.ToArgb(), G.BM.GetPixel(30, 20).ToArgb())
    End Sub
End Class
