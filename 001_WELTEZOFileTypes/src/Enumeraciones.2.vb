<Serializable(), System.CLSCompliant(True)> _
Public Enum TipoInterpolacion
      LowerBounds = 1
      [Closest] = 2
      BiCuadratic = 3
      Bicubica = 1
      NearestNeightbor = 1
      nepVecino = 1
      UpperBounds = 2
      VecinoMasCercano = 2
      MinCurvVoronoi = 2
      PromInv = 2
      LinInterp = 3
      Bilineal = 3
      BiLinear = 3
      BILINEAL_CANTO_VIVO = 3
      Exacta = 4
End Enum
  ''' <summary>
  ''' Values are the shapefile shape type codes; the gaps belong to that numbering, so do not
  ''' renumber.
  ''' </summary>
  <Serializable(), System.CLSCompliant(True)> _
  Public Enum TiposShape
      [NullShape] = 0
      [Point] = 1
      Punto = 1
      [PolyLine] = 3
      [Polygon] = 5
      [MultiPoint] = 8
      [PointZ] = 11
      [PolyLineZ] = 13
      [PolygonZ] = 15
      [MultiPointZ] = 18
      [PointM] = 21
      [PolyLineM] = 23
      [PolygonM] = 25
      [MultiPointM] = 28
      [MultiPatch] = 31
  End Enum

''' <summary>
''' Indicates if the version number is an accepted version
''' </summary>
<System.CLSCompliant(True)> Public Enum VersionesGRNSoportadas
  ''' <remarks>This is not a true, valid version</remarks>
  NoSoportada = 0
  ''' <remarks>Surfer 6, binary</remarks>
  Surfer6Binario = 1
  ''' <remarks>Surfer 6, ASCII</remarks>
  Surfer6ASCII = 2
  ''' <remarks>Surfer 7, binary</remarks>
  Surfer7Binario = 3
  ''' <summary>
  ''' Rejected together with Surfer6ASCII as an ASCII grid when building a ModTopo.
  ''' </summary>
  Colombia = 5
  ''' <remarks>Custom grid, byte format</remarks>
  GRNByte = 6
  ''' <remarks>Custom grid, short format</remarks>
  GRNShort = 7
  ''' <remarks>Custom grid, integer format</remarks>
  GRNInteger = 8
  ''' <remarks>Custom grid, double format</remarks>
  GRNDouble = 9
  ''' <remarks>Custom grid, long format</remarks>
  GRNLong = 10
  BinarioByte = 6
  BinarioShort = 7
  BinarioInteger = 8
  BinarioDouble = 9
  BinarioLong = 10
  Surfer_6 = 1
  Surfer6Bin = 1
  GRN2 = 1
  AMEParametrico = 1
End Enum
