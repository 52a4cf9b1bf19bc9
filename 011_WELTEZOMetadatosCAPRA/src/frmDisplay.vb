' Dialog that shows and edits the fields of a MetaDatosCAPRA, built in code (no designer file).
Public Class frmDisplay
    Inherits Form

    ''' <summary>
    ''' The form edits this object rather than the one passed to mostrarDatosFormulario; btOK_Click
    ''' writes the accepted values into it.
    ''' </summary>
    Public locMetaDatos As MetaDatosCAPRA

    ''' <summary>
    ''' campos and cajas are parallel lists: index i of each refers to the same MetaDatosCAPRA field
    ''' and its editor, which is how both methods pair values with controls.
    ''' </summary>
    Private ReadOnly campos As New List(Of Reflection.FieldInfo)
    Private ReadOnly cajas As New List(Of Control)
    Private ReadOnly dgvIntensidades As New DataGridView
    Private ReadOnly btOK As New Button
    Private ReadOnly btCancelar As New Button

    Public Sub New()
        Dim tabla As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
        tabla.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150))
        tabla.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Each public field gets a label and an editor, except MDVersion, NumInt and array fields;
        ' the intensities array is edited in the grid instead.
        For Each f As Reflection.FieldInfo In GetType(MetaDatosCAPRA).GetFields()
            If f.Name = "MDVersion" Or f.Name = "NumInt" Or f.FieldType.IsArray Then Continue For
            Dim caja As Control
            ' Date fields get a picker that shows seconds; every other type gets a text box, which
            ' is multiline and taller only for Abstract.
            If f.FieldType Is GetType(Date) Then
                caja = New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm:ss"}
            Else
                caja = New TextBox With {.Multiline = (f.Name = "Abstract"), .Height = If(f.Name = "Abstract", 60, 20)}
            End If
            caja.Name = f.Name
            caja.Dock = DockStyle.Fill
            ' The two-column table fills row by row, so adding the label and then the editor puts
            ' each name in the 150-pixel column beside its box.
            tabla.Controls.Add(New Label With {.Text = f.Name, .AutoSize = True})
            tabla.Controls.Add(caja)
            campos.Add(f)
            cajas.Add(caja)
        Next
        dgvIntensidades.Name = "Intensidades"
        dgvIntensidades.Dock = DockStyle.Fill
        dgvIntensidades.Height = 120
        dgvIntensidades.Columns.Add("Descripcion", "Descripcion")
        dgvIntensidades.Columns.Add("Unidades", "Unidades")
        tabla.Controls.Add(New Label With {.Text = "Intensidades", .AutoSize = True})
        tabla.Controls.Add(dgvIntensidades)

        Dim botones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 35}
        btCancelar.Text = "Cancel"
        btCancelar.DialogResult = DialogResult.Cancel
        btOK.Text = "OK"
        ' OK has no DialogResult of its own, so the form stays open until btOK_Click has parsed
        ' every field and sets DialogResult itself; Cancel closes directly.
        AddHandler btOK.Click, AddressOf btOK_Click
        botones.Controls.Add(btCancelar)
        botones.Controls.Add(btOK)

        Text = "Metadata"
        Size = New Drawing.Size(520, 720)
        StartPosition = FormStartPosition.CenterParent
        AcceptButton = btOK
        CancelButton = btCancelar
        Controls.Add(tabla)
        Controls.Add(botones)
    End Sub

    ''' <summary>
    ''' Text boxes are made read-only and other editors disabled; the grid also stops offering its
    ''' blank new row.
    ''' </summary>
    Public Sub desHabilitarControles()
        For Each caja As Control In cajas
            If TypeOf caja Is TextBox Then DirectCast(caja, TextBox).ReadOnly = True Else caja.Enabled = False
        Next
        dgvIntensidades.ReadOnly = True
        dgvIntensidades.AllowUserToAddRows = False
    End Sub

    Public Sub mostrarDatosFormulario(ByVal md As MetaDatosCAPRA)
        ' Values shown and later written come from the result of md.SuperClon, not from md itself.
        locMetaDatos = md.SuperClon()
        For i As Integer = 0 To campos.Count - 1
            Dim valor As Object = campos(i).GetValue(locMetaDatos)
            If TypeOf cajas(i) Is DateTimePicker Then
                DirectCast(cajas(i), DateTimePicker).Value = CDate(valor)
            ElseIf TypeOf valor Is Double Then
                ' Doubles use the round-trip "R" format in the invariant culture, so 0.1 appears
                ' as "0.1" with a point whatever the system culture, matching the invariant parse
                ' in btOK_Click.
                cajas(i).Text = CDbl(valor).ToString("R", Globalization.CultureInfo.InvariantCulture)
            Else
                cajas(i).Text = CStr(valor)
            End If
        Next
        dgvIntensidades.Rows.Clear()
        ' Rows come from entries 0 to NumInt - 1 of mvarIntensidades, so NumInt must not exceed
        ' that array's length.
        For i As Integer = 0 To locMetaDatos.NumInt - 1
            dgvIntensidades.Rows.Add(locMetaDatos.mvarIntensidades(i).Descripcion, locMetaDatos.mvarIntensidades(i).Unidades)
        Next
    End Sub

    Private Sub btOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim d As Double
        ' Fields are written in order; a Double that fails to parse shows its name and text,
        ' focuses its box and returns, leaving the earlier fields already written and the dialog
        ' open.
        For i As Integer = 0 To campos.Count - 1
            If TypeOf cajas(i) Is DateTimePicker Then
                campos(i).SetValue(locMetaDatos, DirectCast(cajas(i), DateTimePicker).Value)
            ElseIf campos(i).FieldType Is GetType(Double) Then
                If Not Double.TryParse(cajas(i).Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
                    MessageBox.Show(Me, campos(i).Name & ": " & cajas(i).Text, Text)
                    cajas(i).Focus()
                    Return
                End If
                campos(i).SetValue(locMetaDatos, d)
            Else
                campos(i).SetValue(locMetaDatos, cajas(i).Text)
            End If
        Next
        ' The grid's uncommitted new row is skipped; each kept row gets an id equal to its
        ' position, e.g. three rows get 0, 1 and 2, and NumInt is set to the count so it matches
        ' the array.
        Dim filas As New List(Of MDIntensidades)
        For Each fila As DataGridViewRow In dgvIntensidades.Rows
            If fila.IsNewRow Then Continue For
            filas.Add(New MDIntensidades With {.Descripcion = Convert.ToString(fila.Cells(0).Value), .Unidades = Convert.ToString(fila.Cells(1).Value), .id = filas.Count})
        Next
        locMetaDatos.mvarIntensidades = filas.ToArray()
        locMetaDatos.NumInt = filas.Count
        DialogResult = DialogResult.OK
    End Sub
End Class
