Imports System.IO
Imports Crisis.Geometry


''' <summary>
''' ModTopo is a class that represents a group of grids
''' </summary>
<CLSCompliant(True)> Public Class ModTopo
  ''' <summary>
  ''' Grid arrays are 1-based: slot 0 of mvarMallas is allocated but never used, and tile numbers
  ''' run from 1 to mvarNumeroDeArchivos.
  ''' </summary>
  Private mvarNumeroDeArchivos As Integer
  Private mvarTipo As Enumeraciones.TipoVariable
  Private mvarCabeza As New GridHeader()
  Private mvarArchivo As String
  Private mvarMallas() As ModGRN
  ''' <summary>
  ''' 0 means no tile has been loaded into mvarCurrentGrid yet.
  ''' </summary>
  Private mvarCurrentGridNumber As Integer = 0
  Private mvarCurrentGrid As ModGRN
  ''' <summary>
  ''' Counts how many times a tile has been read from disk into mvarCurrentGrid.
  ''' </summary>
  Dim NumLecturas As Integer
  Public ReadOnly Property TipoVar As Enumeraciones.TipoVariable
    Get
      Return mvarTipo
    End Get
  End Property
  Public ReadOnly Property GeneralHeader As GridHeader
    Get
      Return mvarCabeza
    End Get
  End Property
  Public ReadOnly Property NumMallas As Integer
    Get
      Return mvarNumeroDeArchivos
    End Get
  End Property
  Public ReadOnly Property Limites As BoundingBox
    Get
      Return mvarCabeza.ToBoundingBox
    End Get
  End Property
  Default Public ReadOnly Property GridHeader(ByVal index As Integer) As GridHeader
    Get
      ' Valid indexes are 1 through NumMallas, matching the 1-based tile numbering.
      If index > 0 And index <= mvarNumeroDeArchivos Then
        Return mvarMallas(index).MyGridHeader
      Else
        Throw New IndexOutOfRangeException("An attempt has been made to retrieve an unexistent grid header")
      End If
    End Get
  End Property


  ''' <summary>
  ''' Inicializa la topografía en el ámbito de generación: lee de disco el
  '''   la cabecera general de la topografía y busca las cabeceras individuales 
  '''   de las mallas
  ''' </summary>
  ''' <returns>ArrayList con los mensajes de error que puedan haberse 
  ''' producido 
  ''' </returns>
  Public Function IniciaTopo(ByVal Arch As String) As ArrayList
    Dim errores As New ArrayList
    If Arch = "" Or LCase(Arch) = "empty" Then
      errores.Add("Es necesario especificar un nombre de archivo para modTopo")
      Return errores
    End If
    If Not File.Exists(Arch) Then
      errores.Add("No existe el archivo modTopo " & Arch)
      Return errores
    End If
    ' Relative tile paths in the list file are resolved against the folder of the list file
    ' itself.
    Dim ruta As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(Arch)) + "\"
    Dim unit As Integer = FreeFile()
    Try
      Dim alguno As Boolean = False
      Dim infoVal, dz As Short
      Dim numMalla, tipoMalla As Integer
      Dim dx, dy, xMin, yMin As Double
      ' Expected layout: tile count, variable type, dx, dy, infoVal, xMin, yMin, dz, then one tile
      ' file name per tile, in tile-number order.
      FileOpen(unit, Arch, OpenMode.Input)
      Input(unit, numMalla)
      Input(unit, tipoMalla)
      mvarNumeroDeArchivos = numMalla
      mvarTipo = CType(tipoMalla, Enumeraciones.TipoVariable)
      Select Case mvarTipo
        Case Enumeraciones.TipoVariable.TipoByte, Enumeraciones.TipoVariable.TipoDouble, _
          Enumeraciones.TipoVariable.TipoEntero, Enumeraciones.TipoVariable.TipoInteger, _
          Enumeraciones.TipoVariable.TipoLong, Enumeraciones.TipoVariable.TipoShort
          Exit Select
        Case Else
          ' Sólo se pueden convertiraquellos tipos de grid que tienen un 
          '   equivalente en Surfer7. No pueden incluirse las mallas ASCII.
          mvarTipo = Enumeraciones.TipoVariable.TipoVacio
          FileClose(unit)
          errores.Add("No se reconoce el siguiente tipo de variable: " & CStr(tipoMalla))
          Return errores
      End Select

      ReDim mvarMallas(mvarNumeroDeArchivos)
      Input(unit, dx)
      Input(unit, dy)
      Input(unit, infoVal)
      Input(unit, xMin)
      Input(unit, yMin)
      Input(unit, dz)
      mvarCabeza = New GridHeader(infoVal, dz, dx, dy, xMin, yMin, 0.0, 0.0)
      mvarArchivo = Arch

      Dim Archivo As String = ""
      Dim i As Integer
      Dim indiceMallaInicial As Integer = 0
      For i = 1 To mvarNumeroDeArchivos
        ' Every slot gets an object even when its file is missing, so later lookups can test
        ' Archivo instead of Nothing.
        mvarMallas(i) = New ModGRN(mvarTipo)
        Input(unit, Archivo)
        If Path.IsPathRooted(Archivo) Then
        Else
          Archivo = ruta & Archivo
        End If
        If File.Exists(Archivo) Then
          Dim Header As GridHeader
          Dim stFile As FileStream = New FileStream(Archivo, FileMode.Open, FileAccess.Read)
          Try
            Header = Global.WELTEZO.FileTypes.GridHeader.Read(stFile)
          Finally
            stFile.Close()
          End Try
          ' CorrigeEncabezado rewrites the version of custom binary headers to the group's type
          ' before the size check below reads it.
          Dim resultados As ArrayList = CorrigeEncabezado(Header, Archivo)
          If resultados.Count = 0 Then
            mvarMallas(i) = New ModGRN(mvarTipo, Header)
            mvarMallas(i).SetFile(Archivo)
            Select Case mvarMallas(i).MyGridHeader.Version
              Case VersionesGRNSoportadas.NoSoportada, VersionesGRNSoportadas.Surfer6ASCII, _
                VersionesGRNSoportadas.Surfer7Binario, VersionesGRNSoportadas.Colombia
              Case Else
                ' Only custom grids are size-checked: header plus Nx*Ny cells. For Nx=200, Ny=150
                ' and 2 bytes per cell that is the header length plus 60000 bytes. CLng keeps the
                ' product from overflowing Integer.
                Dim expectedLength As Long = ModGRN.Surfer6HeaderLength + CLng(mvarMallas(i).Nx) * CLng(mvarMallas(i).Ny) * ModGRN.NumBytes(mvarTipo)
                Dim gridFileInfo As New FileInfo(Archivo)
                Dim actualLength As Long = gridFileInfo.Length
                If Not expectedLength = actualLength Then
                  errores.Add("El archivo " & Archivo & " no tiene el tamaño correcto")
                End If
            End Select
            alguno = True
            If indiceMallaInicial = 0 Then
              indiceMallaInicial = i
            End If
          Else
            errores.AddRange(resultados)
          End If
        Else
          ' A missing tile is not an error; an empty file name marks it so lookups inside it
          ' return NaN and SacaSubMalla skips it.
          mvarMallas(i).SetFile("")
        End If
      Next i
      ' The first usable tile is loaded only when every tile passed; any error leaves no tile
      ' loaded. An empty returned list means success.
      If alguno And errores.Count = 0 Then
        CargaMalla(indiceMallaInicial)
        Return errores
      Else
        errores.Add("No existe ningún archivo de malla de topografía en el archivo " & Arch)
        Return errores
      End If
    Catch ex As Exception
      errores.Add(ex.Message)
      Return errores
    Finally
      FileClose(unit)
    End Try
  End Function


  ''' <summary>
  ''' Tiles are numbered row by row from the lower-left corner, with the general header's Nx and Ny
  ''' as tile counts per axis. Example: Xlo=0, Xhi=1000, Nx=4 gives tiles 250 wide; x=600 gives
  ''' column 3, and in row 2 the tile number is (2-1)*4+3 = 7. A site on the right or upper edge
  ''' (x = Xhi or y = Yhi) falls in the last column or row. A site west or east of the tile set
  ''' gives 0; otherwise the result is not range-checked, and callers must test it.
  ''' </summary>
  Public Function SacaNumeroDeMalla(ByVal Sitio As PointType) As Integer
    ' 0. Saca cuadrículas cuadrícula
    Dim modx As Double
    Dim mody As Double
    modx = (mvarCabeza.Xhi - mvarCabeza.Xlo) / mvarCabeza.Nx
    mody = (mvarCabeza.Yhi - mvarCabeza.Ylo) / mvarCabeza.Ny
    ' 1. Saca cuadrícula de topografía donde cae el cálculo en x eje en el que cayó el cálculo
    Dim xPos As Integer = CInt(Int((Sitio.x - mvarCabeza.Xlo) / modx + 1))
    ' 2. Saca cuadrícula de topografía donde cae el cálculo en y eje en el que cayó el cálculo
    Dim yPos As Integer = CInt(Int((Sitio.y - mvarCabeza.Ylo) / mody + 1))
    If Sitio.x = mvarCabeza.Xhi Then xPos = mvarCabeza.Nx
    If Sitio.y = mvarCabeza.Yhi Then yPos = mvarCabeza.Ny
    If xPos < 1 Or xPos > mvarCabeza.Nx Then Return 0
    ' 3. Se calcula a qué malla corresponde esta cuadrícula
    Return (yPos - 1) * mvarCabeza.Nx + xPos
  End Function

  ''' <summary>
  ''' Saca una submalla del ModTopo
  ''' </summary>
  ''' <remarks>Los valores de z en las zonas en las que no hay topografía, 
  ''' en ningún archivo de la malla, tienen un valor 0</remarks>
  Public Function SacaSubMalla(ByVal subGridHeader As GridHeader, ByVal tipoV As Enumeraciones.TipoVariable) As ModGRN
    ' Cells covered by no tile are never written and keep the value the new grid starts with.
    Dim subModTopo As New ModGRN(tipoV, subGridHeader)
    Dim subGridBoundingBox As BoundingBox = subGridHeader.ToBoundingBox
    For i As Integer = 1 To NumMallas
      If Me.mvarMallas(i).Archivo = "" Then Continue For
      If subGridBoundingBox.Intersects(Me.mvarMallas(i).MyGridHeader.ToBoundingBox) Then
        Dim intersectionBBox As New BoundingBox
        intersectionBBox.Iguala(subGridBoundingBox)
        intersectionBBox.IntersectWith(Me.mvarMallas(i).MyGridHeader.ToBoundingBox)
        ' Sacamos, por su esquina inferior izquierda, los índices del área de intersección.
        Dim esquinaInf As New PointType(intersectionBBox.Xmin, intersectionBBox.Ymin, 0)
        ' In this case, this is the left index of the first cell to be treated
        Dim indiceInf As System.Drawing.Point = subGridHeader.SacaIndices(esquinaInf, TipoInterpolacion.LowerBounds)
        ' Ahora sacamos los índices de su esquina superior derecha
        Dim esquinaSup As New PointType(intersectionBBox.Xmax, intersectionBBox.Ymax, 0)
        Dim indiceSup As System.Drawing.Point = subGridHeader.SacaIndices(esquinaSup, TipoInterpolacion.LowerBounds)
        Dim indiceI As Integer = indiceInf.X
        ' One extra cell past the upper corner is scanned so cells straddling the tile's upper
        ' edges are included; points outside the tile are skipped by InsideGrid.
        Dim indiceFx As Integer = indiceSup.X + 1
        Dim indiceJ As Integer = indiceInf.Y
        Dim indiceFy As Integer = indiceSup.Y + 1
        ' Replaces the cached tile that SacaAltitudCargada relies on.
        Me.CargaMalla(i)
        For indiceX As Integer = indiceI To indiceFx
          For indiceY As Integer = indiceJ To indiceFy
            Dim puntoSubmalla As PointType = subModTopo.GetCoordinates(indiceX, indiceY)
            Dim valorZ As Double = 0
            If Me.mvarCurrentGrid.InsideGrid(puntoSubmalla) Then
              valorZ = Me.mvarCurrentGrid.GetZValue(puntoSubmalla, TipoInterpolacion.BiCuadratic)
              ' Where tiles overlap, the higher-numbered tile is read last and its values win.
              subModTopo.SetZValue(indiceX, indiceY, valorZ)
            End If
          Next indiceY
        Next indiceX
      End If
    Next i
    Return subModTopo
  End Function

  ''' <summary>
  ''' Reads the tile file on every call without touching the cached tile; returns NaN outside the
  ''' tile set or in a tile without file.
  ''' </summary>
  Public Function SacaAltitud(ByVal Sitio As PointType, ByVal Metodo As TipoInterpolacion) As Double
    Dim NumeroDeMalla As Integer = SacaNumeroDeMalla(Sitio)
    If NumeroDeMalla <= 0 Or NumeroDeMalla > mvarNumeroDeArchivos Then Return Double.NaN
    If mvarMallas(NumeroDeMalla).Archivo = "" Then Return Double.NaN
    Return mvarMallas(NumeroDeMalla).GetZValueFromBinary(Sitio, Metodo)
  End Function

  ''' <summary>
  ''' Keeps one tile in memory and reloads only when the point falls in another tile, so points
  ''' ordered by tile avoid repeated reads.
  ''' </summary>
  Public Function SacaAltitudCargada(ByVal Sitio As PointType, ByVal Metodo As TipoInterpolacion) As Double
    Dim NumeroDeMalla As Integer = Me.SacaNumeroDeMalla(Sitio)
    If NumeroDeMalla = Me.mvarCurrentGridNumber AndAlso NumeroDeMalla > 0 Then
    Else
      If NumeroDeMalla <= 0 Or NumeroDeMalla > mvarNumeroDeArchivos Then Return Double.NaN
      If mvarMallas(NumeroDeMalla).Archivo = "" Then Return Double.NaN
      CargaMalla(NumeroDeMalla)
    End If
    Return mvarCurrentGrid.GetZValue(Sitio, Metodo)
  End Function

  Private Sub CargaMalla(ByVal N As Integer)
    If N = Me.mvarCurrentGridNumber Then
    Else
      mvarCurrentGrid = New ModGRN(Me.mvarTipo)
      mvarCurrentGrid.ReadGRNFromFile(mvarMallas(N).Archivo)
      ' The freshly read header gets the same version correction as in IniciaTopo; the returned
      ' error list is not checked here.
      Me.CorrigeEncabezado(Me.mvarCurrentGrid.mvarHeader, Me.mvarMallas(N).Archivo)
      Me.mvarCurrentGridNumber = N
      NumLecturas += 1
    End If
  End Sub

  ''' <summary>
  ''' header is ByRef: for any version not listed, its version is overwritten with the one matching
  ''' the group's variable type. Surfer 7 binary passes unchanged; ASCII and unsupported versions
  ''' are rejected. An empty list means accepted.
  ''' </summary>
  Private Function CorrigeEncabezado(ByRef header As GridHeader, ByVal archivo As String) As ArrayList
    Dim errores As New ArrayList
    If header Is Nothing Then
      errores.Add("Error en la lectura del encabezado del archivo " & archivo)
      Return errores
    End If
    Select Case header.Version
      Case VersionesGRNSoportadas.Surfer7Binario
        ' Este es el tipo de grid binario de Surfer que se puede considerar
      Case VersionesGRNSoportadas.Surfer6ASCII, VersionesGRNSoportadas.Colombia
        errores.Add("Error en la malla " & archivo & ": las mallas ASCII no pueden ser parte de un modTopo")
        Return errores
      Case VersionesGRNSoportadas.NoSoportada
        errores.Add("Error en la malla " & archivo & ": versión modGRN no soportada")
        Return errores
      Case Else
        header.mvarVersion = ModGRN.TipoToVersion(mvarTipo)
    End Select
    Return errores
  End Function
End Class
