' ****************************************************************************
'    Nombre:		CHerramientas
'    Descripcion:	Clase donde se definen los metodos y funciones generales
'                   para el uso de todos los proyectos, COMPONENT TRACK 2005
' 
'    Fecha Creacion:	20/ENE/2005
'    Modificaciones:
'   	29/jul/2008	Version VB.NET(MIGRACION)
' ****************************************************************************

Public Class CHerramientas
    '*****************************************************************************
    ' Metodo:			NombreTablaCorrecto(ByVal PsNomTabla As String) As Boolean
    ' Proposito:        Verificar que el nombre de la tabla no contenga caracteres
    '                   espaciales
    ' Descripcion:      Valida que el nombre de la tabla no contenga caracteres
    '                   especiales. 
    '                   Caracteres Aceptados:
    '                    números, letras, punto(.), barra baja(_)
    ' Parametros:	    PsNomTabla = Nombre de la tabla 
    ' Responsabilidades:
    ' Retorno:			= TRUE; NombreTabla correcto
    '                   = FALSE; NombreTabla incorrecto
    Public Shared Function NombreTablaCorrecto(ByVal PsNomTabla As String) As Boolean
        ' Despite its name, this array lists rejected characters. Only letters, digits, dot and underscore pass,
        ' and an empty name returns True.
        Dim chaAceptados() As Char   ' Caracteres Aceptados en el nombre de la tabla
        Dim iPos As Integer
        Dim i As Integer

        Try
            'Definir arreglo de caracteres NO Aceptados
            chaAceptados = New Char() {""""c, "%"c, "="c, "/"c, _
                                       "@"c, "~"c, "*"c, "|"c, _
                                       "'"c, "#"c, "$"c, "%"c, _
                                       "&"c, "/"c, "("c, ")"c, _
                                       "?"c, "{"c, "}"c, "<"c, _
                                       ">"c, "-"c, "+"c, " "c}

            For i = 0 To chaAceptados.Length - 1
                iPos = PsNomTabla.IndexOf(chaAceptados(i))

                ' Stops at the first rejected character found.
                If iPos >= 0 Then
                    Return False
                End If
            Next

            For i = 0 To PsNomTabla.Length - 1
                If Not (Char.IsLetterOrDigit(PsNomTabla(i)) OrElse PsNomTabla(i) = "."c OrElse PsNomTabla(i) = "_"c) Then
                    Return False
                End If
            Next
        Catch exc As Exception
            ' A Nothing name makes IndexOf throw, and that ends here as False instead of
            ' propagating.
            Return False
        End Try
        Return True

    End Function

    '*****************************************************************************
    ' Metodo:			CrearTablaErroresEstructura()
    ' Proposito:        Crear el Estrucura (DataTable), para guardar 
    '                   Errores de Estructura
    '
    ' Parametros:	    NombreTabla : Nombre de la tabla en el dataset. 
    ' Retorno:			
    ' Modificaciones:	(13/Julio/2005)
    Public Shared Function CrearTablaErroresEstructura(ByVal NombreTabla As String) As DataTable
        ' Builds seven String columns and no rows. Callers must use the exact column names:
        ' "Nombre Tabla" contains a space, and the captions differ from the names.
        Dim TablaCreada As New DataTable(NombreTabla)
        Dim ColCreada As DataColumn
        '*************************************************
        ' Define Columnas
        '
        ' 1.- Columna "NumeroPoliza":	    Guarda el numero de la póliza
        ' 2.- Columna "NumeroRegistro":	    Guarda el número de registro
        ' 3.- Columna "Nombre Tabla":	    Guarda el nombre de la tabla
        ' 4.- Columna "DescripcionError":	Mensaje de error
        ' 5.- Columna "TipoError":	        Tipo de error
        ' 6.- Columna "ClaveError":	        Clave del error
        ' 7.- Columna "NumRegEliminado":	Registro eliminado
        '*****************************************************
        'NumeroPoliza
        ColCreada = New DataColumn()
        ColCreada.DataType = System.Type.GetType("System.String")
        ColCreada.ColumnName = "NumeroPoliza"
        ColCreada.AutoIncrement = False
        ColCreada.Caption = "Parent"
        ColCreada.Unique = False
        TablaCreada.Columns.Add(ColCreada)
        'NumRegistro
        ColCreada = New DataColumn()
        ColCreada.DataType = System.Type.GetType("System.String")
        ColCreada.ColumnName = "NumeroRegistro"
        ColCreada.AutoIncrement = False
        ColCreada.Caption = "ParentItem1"
        ColCreada.Unique = False
        TablaCreada.Columns.Add(ColCreada)
        'Nombre Tabla
        ColCreada = New DataColumn()
        ColCreada.DataType = System.Type.GetType("System.String")
        ColCreada.ColumnName = "Nombre Tabla"
        ColCreada.AutoIncrement = False
        ColCreada.Caption = "ParentItem2"
        ColCreada.Unique = False
        TablaCreada.Columns.Add(ColCreada)
        'DescripcionError
        ColCreada = New DataColumn()
        ColCreada.DataType = System.Type.GetType("System.String")
        ColCreada.ColumnName = "DescripcionError"
        ColCreada.AutoIncrement = False
        ColCreada.Caption = "ParentItem3"
        ColCreada.Unique = False
        TablaCreada.Columns.Add(ColCreada)
        'TipoError
        ColCreada = New DataColumn()
        ColCreada.DataType = System.Type.GetType("System.String")
        ColCreada.ColumnName = "TipoError"
        ColCreada.AutoIncrement = False
        ColCreada.Caption = "ParentItem4"
        ColCreada.Unique = False
        TablaCreada.Columns.Add(ColCreada)
        'ClaveError
        ColCreada = New DataColumn()
        ColCreada.DataType = System.Type.GetType("System.String")
        ColCreada.ColumnName = "ClaveError"
        ColCreada.AutoIncrement = False
        ColCreada.Caption = "Parent5"
        ColCreada.Unique = False
        TablaCreada.Columns.Add(ColCreada)
        'NumRegEliminado
        ColCreada = New DataColumn()
        ColCreada.DataType = System.Type.GetType("System.String")
        ColCreada.ColumnName = "NumRegEliminado"
        ColCreada.AutoIncrement = False
        ColCreada.Caption = "Parent6"
        ColCreada.Unique = False
        TablaCreada.Columns.Add(ColCreada)

        Return TablaCreada

    End Function

    ' Metodo:FechaToString
    ' Descripcion: Toma el resultado de un objeto fecha y lo convierte en un string tipo dd/mm/yyyy
    ' Parametros: fecha campo de tipo DateTime con la fecha a convertir
    ' Retorno: un string con la fecha en formato dd/mm/yyyy
    Public Shared Function FechaToString(ByVal fecha As Date) As String
        ' The numeric parts are padded, so the result does not depend on culture. Day 5, month 3
        ' and year 987 give "05/03/0987".
        Return Format(fecha.Day, "00") + "/" + Format(fecha.Month, "00") + "/" + Format(fecha.Year, "0000")
    End Function

    ' Metodo:Conversion de string a fecha
    Public Shared Function StringToDate(ByVal sVigencia As String) As DateTime
        Dim sDia As String
        Dim sMes As String
        Dim sAño As String
        Dim iDia As Integer
        Dim iMes As Integer
        Dim iAño As Integer

        Dim iPos As Integer

        Try
            ' Expects day/month/year split at the first two slashes. For example, "7/11/45"
            ' becomes day 7, month 11, year 45; the year is taken literally, with no two-digit
            ' expansion.
            iPos = sVigencia.IndexOf("/")
            ' With no slash, iPos is -1 and Substring throws, which ends in the catch below.
            sDia = sVigencia.Substring(0, iPos)
            iDia = CInt(sDia)
            iPos = iPos + 1
            sVigencia = sVigencia.Substring(iPos, sVigencia.Length - iPos)

            iPos = sVigencia.IndexOf("/")
            sMes = sVigencia.Substring(0, iPos)
            iMes = CInt(sMes)
            iPos = iPos + 1
            sVigencia = sVigencia.Substring(iPos, sVigencia.Length - iPos)

            ' Everything after the second slash is the year, so a further slash or a time part
            ' makes CInt fail.
            sAño = sVigencia
            iAño = CInt(sAño)

            Return New DateTime(iAño, iMes, iDia)

        Catch ex As Exception
            ' Any failure, including Nothing input or an invalid day such as 31/02, surfaces as
            ' Win32Exception. Its message is "9007 " plus the original message, and the original
            ' exception is not kept as the inner exception.
            Throw New System.ComponentModel.Win32Exception("9007 " + ex.Message)
        End Try

    End Function

End Class
