' Where a function in FunVuls came from, beside -1 (a local file) and the ID_fvu of the database.
Public Enum ORIGEN
    Virgen = -2
End Enum
