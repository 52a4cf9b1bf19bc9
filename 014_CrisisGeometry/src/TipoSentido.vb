' Orientation asked of a polygon: both names give counter-clockwise order (positive area).
Public Enum TipoSentido
  Positivo = 1
  Directo = 1
End Enum
