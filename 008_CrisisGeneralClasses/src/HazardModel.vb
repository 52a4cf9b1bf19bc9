' Holds the full input of a seismic hazard run and turns it into scenarios. The seismic sources,
' attenuation models and spectral ordinates are kept in 1-based arrays whose slot 0 is unused, so
' each count is the array's UBound. LeeDatos reads the text file named by SetDataFile and fills
' those arrays through the Add methods, along with the control parameters, the site grid, the map
' and the city list. ValidarDatos then checks limits and consistency and writes its messages to a
' ListBox. The generator functions take each active source, split its magnitude range into bins
' and its geometry into sub-sources, and emit one EscenarioSismico per sub-source and bin, with an
' annual frequency.
Imports Crisis.Geometry
Imports Crisis.GeneralFunctions.Text
Imports Crisis.GeneralFunctions.Enumerations
Imports Crisis.Attenuation.Attenuation
Imports WELTEZO.FileTypes

Public Class HazardModel
    ''' <summary>
    ''' Shared, so the limits hold for every HazardModel; LeeDatos and ValidarDatos compare the
    ''' counts of models, ordinates and sources with MODMAX, NTMAX and NREGMAX.
    ''' </summary>
    Public Shared MODMAX As Short = 50                         'Max. number of attenuation models
    Public Shared NTMAX As Short = 40                          'Max. number of spectral ordinates
    Public Shared NREGMAX As Short = 400                       'Max. number of seismic sources
    Public Shared NMAXDIST As Integer = 4                      'Maximum number of pre-established magnitudes for de-ag.
    ''' <summary>
    ''' The scenario generators declare their own local NM, which hides this shared field inside
    ''' them.
    ''' </summary>
    Public Shared NM As Integer = 9                            'Numero de mag. para la desagregacion
    ''' <summary>
    ''' CalculaMallaDesagregacion uses NrDes as the number of distance nodes and NmDes as the number
    ''' of magnitude nodes. With RMAX = 500, the distance step is 500 / 99, about 5.05.
    ''' </summary>
    Public Shared NrDes As Integer = 100
    Public Shared NmDes As Integer = 20

    ''' <summary>
    ''' Sources live at indices 1..Nreg and slot 0 is never filled; AddRegion and DeleteRegion keep
    ''' the upper bound equal to the count.
    ''' </summary>
    Public Reg() As Clases.RegionSismo
    ''' <summary>
    ''' Elements are ModeloAtenuacion structures, so assigning one stores a copy; indices run from 1
    ''' to Nmod.
    ''' </summary>
    Public AttMod() As ModeloAtenuacion
    Public Ospec() As Ordenadas
    ''' <summary>
    ''' LeeDatos overwrites TR(1) to TR(5) from fields 4 to 8 of the control line; TR(0) keeps 0.0.
    ''' </summary>
    Public TR() As Double = {0.0, 50.0, 100.0, 500.0, 1000.0, 2500.0}
    Public FACT_MIN As Double = 5.0                            'Min. factor to asign weight to particular attenuation tables
    Public DIST_MIN As Double = 11.0                           'Min. dist. factor to asign weight to particular attenuation tables in areas near to sources
    ''' <summary>
    ''' Read from field 1 of the control line. ValidarDatos rejects 0.0, and
    ''' CalculaMallaDesagregacion uses it as the upper distance of the deaggregation grid.
    ''' </summary>
    Public RMAX As Double = 500.0
    ''' <summary>
    ''' Shared, so reading one data file changes this value for every instance. LeeDatos sets it
    ''' from field 9 of the control line, or back to epicentral distance when the line has fewer
    ''' fields.
    ''' </summary>
    Public Shared DIST_DES As TipoDistancia = TipoDistancia.DistanciaEpicentral
    Public MAPA As New Clases.Mapita                           'object to deal with the coast line map data
    Public MALLA As New Clases.MallaCalculo
    Public COORDCIUD As New Clases.Lista
    ''' <summary>
    ''' These output flags are replaced by LeeDatos from the second line of the data file; FILEDES,
    ''' FILESMX and FILEEPS fall back to 0 when their fields are missing.
    ''' </summary>
    Public FILEGRA As Short = 1
    Public FILEEPS As Short = 0
    Public FILEMAP As Short = 1
    Public FILEFUE As Short = 0
    Public FILERES As Short = 1
    Public FILEDES As Short = 0
    Public FILESMX As Short = 0

    Private mvarBatchFile As String = "" 'Nombre dcl archivo batch del que se leyeron los datos
    Private mvarTITGEN As String = "" 'Nombre de la corrida. ojo ver si se pueda eliminar
    Private mvarSFILE As String = ""
    ''' <summary>
    ''' The three name fields are derived from the data file path by SetDataFile and are emptied
    ''' when the path is empty.
    ''' </summary>
    Public NomSinPath As String = ""
    Public NomSinExt As String = ""
    Public NomSinPathNiExt As String = ""

    Public ReadOnly Property BatchFile() As String
        Get
            Return Me.mvarBatchFile
        End Get
    End Property
    Public ReadOnly Property SFILE() As String
        Get
            Return Me.mvarSFILE
        End Get
    End Property

    Public ReadOnly Property TitGen() As String
        Get
            Return Me.mvarTITGEN
        End Get
    End Property

    'Return the number of non-Poisson sources
    Public ReadOnly Property NumRegCaract() As Integer
        Get
            Dim Ncar, I As Integer
            Ncar = 0
            ' The loop starts at 1 because Reg(0) is never filled; sources of any other model type
            ' are not counted.
            For I = 1 To Me.Nreg
                If Me.Reg(I).Model = TipoProceso.Caracteristico Then Ncar += 1
            Next
            Return Ncar
        End Get
    End Property

    'Return the number of Poisson sources
    Public ReadOnly Property NumRegPoisson() As Integer
        Get
            Dim NPoiss, I As Integer
            NPoiss = 0
            For I = 1 To Me.Nreg
                If Me.Reg(I).Model = TipoProceso.Poisson Then NPoiss += 1
            Next
            Return NPoiss
        End Get
    End Property

    Public ReadOnly Property Nmod() As Integer
        Get
            ' Nothing means nothing has been added yet. Otherwise UBound equals the count because
            ' slot 0 is unused.
            If Me.AttMod Is Nothing Then
                Return 0
            Else
                Return UBound(Me.AttMod)
            End If
        End Get
    End Property

    Public ReadOnly Property Nreg() As Short
        Get
            If Me.Reg Is Nothing Then
                Return 0
            Else
                ' UBound is narrowed to Short here; NREGMAX keeps a valid count well inside that
                ' range.
                Return UBound(Me.Reg)
            End If
        End Get
    End Property

    Public ReadOnly Property NT() As Integer
        Get
            If Me.Ospec Is Nothing Then
                Return 0
            Else
                Return UBound(Me.Ospec)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Removes the source at index by shifting the later ones down and dropping the last slot. An
    ''' index above Nreg does nothing. For example, with 3 sources, DeleteRegion(2) applies
    ''' Reg(2).Iguala(Reg(3)) and then shrinks the array to 0..2.
    ''' </summary>
    Public Sub DeleteRegion(ByVal index As Integer)
        Dim NumReg As Short = Me.Nreg
        Dim I As Integer
        If index > NumReg Then Exit Sub
        For I = index To NumReg - 1
            ' The shift goes through Iguala on the existing object below, so the objects stay in
            ' place and only their contents move down.
            Me.Reg(I).Iguala(Me.Reg(I + 1))
        Next
        ' Deleting the only source leaves an array holding just slot 0, so Nreg becomes 0 while
        ' Reg is no longer Nothing.
        ReDim Preserve Me.Reg(NumReg - 1)
    End Sub

    Public Sub AddRegion(ByVal newRegion As Clases.RegionSismo)
        Dim I As Integer
        ' When Reg is Nothing, Nreg is 0, and ReDim Preserve creates the array 0..1 holding the
        ' first source at index 1.
        I = Me.Nreg
        'redimensiona a Reg y actualiza campos
        ReDim Preserve Me.Reg(I + 1)
        ' A new RegionSismo, sized from the incoming vertex and polygon counts, receives the data
        ' through Iguala. The stored object is therefore not newRegion itself, which lets LeeDatos
        ' build a fresh RF1 for each source.
        Me.Reg(I + 1) = New Clases.RegionSismo(newRegion.Vertices.Nver, newRegion.Npolate)
        Me.Reg(I + 1).Iguala(newRegion)
    End Sub

    Public Sub AddOspec(ByVal newOspec As Ordenadas)
        Dim I As Integer
        I = Me.NT
        'redimensiona a Ospec y actualiza campos
        ReDim Preserve Me.Ospec(I + 1)
        Ospec(I + 1).Iguala(newOspec)
    End Sub

    ''' <summary>
    ''' ModeloAtenuacion is a Structure, so this stores a copy of newAttmod. Its arrays are
    ''' shared with the copy until Initialize gives newAttmod new ones.
    ''' </summary>
    Public Sub AddAttMod(ByVal newAttmod As ModeloAtenuacion)
        Dim I As Integer
        I = Me.Nmod
        'redimensiona a AttMod y actualiza campos
        ReDim Preserve Me.AttMod(I + 1)
        Me.AttMod(I + 1) = newAttmod
    End Sub

    ''' <summary>
    ''' Replaces the model at a 1-based index by assignment; any index outside 1..Nmod raises
    ''' IndexOutOfRangeException and leaves the array unchanged.
    ''' </summary>
    Public Sub SetAttMod(ByVal index As Integer, ByVal newAttmod As ModeloAtenuacion)
        If index < 1 Or index > Me.Nmod Then
            Throw New System.IndexOutOfRangeException
        End If
        Me.AttMod(index) = newAttmod
    End Sub

    ''' <summary>
    ''' Same shifting scheme as DeleteRegion, but by plain assignment of structures. An index above
    ''' Nmod does nothing, and the last slot is dropped afterwards.
    ''' </summary>
    Public Sub DeleteAttMod(ByVal index As Integer)
        Dim NumAttMod As Integer = Me.Nmod
        Dim I As Integer
        If index > NumAttMod Then Exit Sub
        For I = index To NumAttMod - 1
            AttMod(I) = AttMod(I + 1)
        Next
        ReDim Preserve Me.AttMod(NumAttMod - 1)
    End Sub

    ''' <summary>
    ''' Stores the path that LeeDatos opens and derives the short names from it. For example,
    ''' "runs\site.dat" gives NomSinPath "site.dat" and NomSinPathNiExt "site". NomSinExt keeps the
    ''' directory and takes whatever QuitaExtension returns.
    ''' </summary>
    Public Sub SetDataFile(ByVal DataFile As String)
        Dim I As Integer
        Me.mvarSFILE = DataFile
        I = Len(mvarSFILE)
        If I = 0 Then
            Me.NomSinPath = ""
            Me.NomSinExt = ""
            Me.NomSinPathNiExt = ""
        Else
            Me.NomSinExt = GeneralFunctions.Text.QuitaExtension(mvarSFILE)
            Me.NomSinPath = System.IO.Path.GetFileName(mvarSFILE)
            ' Derived from NomSinPath, which already lacks the directory, so only the extension is
            ' removed here.
            Me.NomSinPathNiExt = System.IO.Path.GetFileNameWithoutExtension(Me.NomSinPath)
        End If
    End Sub

    Public Sub SetTitGen(ByVal Title As String)
        Me.mvarTITGEN = Title
    End Sub

    Public Sub SetBatchFile(ByVal ArchivoBatch As String)
        Me.mvarBatchFile = ArchivoBatch
    End Sub

    ''' <summary>
    ''' For each active source whose lower magnitude, raised to Mmin, is below its upper magnitude,
    ''' this places NMAG = 4 equally spaced magnitudes. It weights each one with the source's rate
    ''' density, splits the source into foci with SubRecursiva, and emits one scenario per focus and
    ''' magnitude.
    ''' </summary>
    Public Function GeneraEscenariosAntiguo(ByVal Mmin As Double) As Clases.EscenarioSismico()
        Dim ALF As Integer
        Dim M0 As Double
        Dim DELM As Double
        Dim MU As Double
        Dim E As Double
        Dim D As Double
        Dim F As Double
        Dim T0 As Double
        Dim BETA As Double
        Dim SIGMAMU As Double
        Dim FX1 As Double
        Dim FX2 As Double
        Dim M1 As Double
        Dim M2 As Double
        Dim mp As Double
        Dim DENS As Double
        Dim NMAG As Integer = 4
        Dim M(NMAG) As Double, FREC(NMAG) As Double, DELLAM(NMAG) As Double
        Dim NTRI1 As Integer
        Dim AREATOT As Double
        Dim PESO As Double
        Dim NESTRI As Integer
        Dim MTOT As Integer
        Dim EST(0) As Clases.EscenarioSismico
        Dim V1 As New PointType, Vs1 As New PointType
        Dim TRI(4) As Triangulo
        Dim S As New SubRecursiva
        Dim Z1 As Integer
        Dim I1, I2 As Integer

        NESTRI = 0
        MTOT = 0
        For ALF = 1 To Me.Nreg
            If Me.Reg(ALF).Model = TipoProceso.Poisson Then
                ' In the Poisson branch M0 holds the rate Lambda0 and E holds the minimum
                ' magnitude. DENS is Lambda0 times beta, divided by the truncation term of
                ' DatPoiss.Lambda, so DENS * Exp(-BETA * M) is the rate density at M.
                M0 = Me.Reg(ALF).DatPoiss.Lambda0
                E = Me.Reg(ALF).DatPoiss.M0
                MU = Me.Reg(ALF).DatPoiss.Emu
                BETA = Me.Reg(ALF).DatPoiss.EBeta
                DENS = M0 * BETA / (System.Math.Exp(-BETA * E) - System.Math.Exp(-BETA * MU))
            Else
                ' In the characteristic branch the rate is 1 / EMt, and magnitudes follow a normal
                ' law with mean mp = D + F·log10(T0) and deviation sMt. The law is truncated
                ' between M0 and Mu, so DENS divides by Φ(FX1) − Φ(FX2); Sqrt(6.283185308) is
                ' √(2π), the normal density constant.
                M0 = 1.0 / Me.Reg(ALF).DatCarac.EMt
                E = Me.Reg(ALF).DatCarac.M0
                MU = Me.Reg(ALF).DatCarac.Mu
                D = Me.Reg(ALF).DatCarac.D
                F = Me.Reg(ALF).DatCarac.F
                T0 = Me.Reg(ALF).DatCarac.T0
                mp = D + (F * System.Math.Log10(T0))
                SIGMAMU = Me.Reg(ALF).DatCarac.sMt
                FX1 = (MU - mp) / SIGMAMU
                FX2 = (E - mp) / SIGMAMU
                DENS = M0 / (WELTEZO.RandomFunctions.VariableAleatoria.FNorAc(FX1) - WELTEZO.RandomFunctions.VariableAleatoria.FNorAc(FX2)) / SIGMAMU / System.Math.Sqrt(6.283185308) / 2.0
            End If

            ' Raising E to Mmin can make E reach MU, in which case the If below skips the source
            ' and it contributes no scenarios.
            E = System.Math.Max(E, Mmin)
            If Me.Reg(ALF).Activa And E < MU Then
                ' Example: E = 5 and MU = 8 give DELM = 1 and magnitudes 5, 6, 7 and 8.
                DELM = (MU - E) / (NMAG - 1)
                For NTRI1 = 1 To NMAG
                    M(NTRI1) = E + (NTRI1 - 1) * DELM
                Next

                'estimate the magnitude frecuencies and spacings
                If Me.Reg(ALF).Model = TipoProceso.Poisson Then
                    M1 = M(1)
                    M2 = M(2)
                    DELM = M2 - M1
                    FREC(1) = DELM * DENS * System.Math.Exp(-BETA * M1)
                    M1 = M(NMAG - 1)
                    M2 = M(NMAG)
                    DELM = M2 - M1
                    FREC(NMAG) = DELM * DENS * System.Math.Exp(-BETA * M2)
                    For NTRI1 = 2 To NMAG - 1
                        M0 = M(NTRI1 - 1)
                        M1 = M(NTRI1)
                        M2 = M(NTRI1 + 1)
                        DELM = M2 - M0
                        FREC(NTRI1) = DELM * DENS * System.Math.Exp(-BETA * M1)
                    Next
                Else
                    ' The same end and interior weighting as the Poisson branch, but applied to
                    ' the unnormalised normal density exp(−½·((M − mp) / sMt)²) scaled by DENS.
                    M1 = M(1)
                    M2 = M(2)
                    DELM = M2 - M1
                    FX2 = (M1 - mp) / SIGMAMU
                    FREC(1) = DELM * DENS * System.Math.Exp(-0.5 * FX2 * FX2)
                    M1 = M(NMAG - 1)
                    M2 = M(NMAG)
                    DELM = M2 - M1
                    FX2 = (M2 - mp) / SIGMAMU
                    FREC(NMAG) = DELM * DENS * System.Math.Exp(-0.5 * FX2 * FX2)
                    For NTRI1 = 2 To NMAG - 1
                        M0 = M(NTRI1 - 1)
                        M1 = M(NTRI1)
                        M2 = M(NTRI1 + 1)
                        DELM = M2 - M0
                        FX2 = (M1 - mp) / SIGMAMU
                        FREC(NTRI1) = DELM * DENS * System.Math.Exp(-0.5 * FX2 * FX2)
                    Next
                End If
                DELM = (MU - E) / (NMAG - 1)
                For NTRI1 = 1 To NMAG
                    M1 = E + (NTRI1 - 1) * DELM
                    Select Case NTRI1
                        Case 1, NMAG
                            DELLAM(NTRI1) = DELM * DENS * System.Math.Exp(-(M1 - E) * BETA) / 2.0
                        Case Else
                            DELLAM(NTRI1) = DELM * DENS * System.Math.Exp(-(M1 - E) * BETA)
                    End Select
                Next

                'TRIANGULATE THE FAULT IN 4 PARTS AND ESTIMATE THE AREA OF THE TRIANGLES
                Me.Reg(ALF).Triangula()

                'Atempt to get the focii for source n
                V1.IgualaCon(Me.Reg(ALF).Vertices.Vertice(1))
                V1.z = 0.0
                Vs1 = V1.KiloNormaliza(Me.Reg(ALF).Vertices.Vertice(1))
                S.ObtieneFocos(Me.Reg(ALF), Vs1, 0.1E+21, 0.1E+21, 75.0)
                Z1 = S.NumFocos
                ' NESTRI keeps the running total of scenarios, so ReDim Preserve grows EST while
                ' keeping earlier sources' entries. EST(0) stays unused, and MTOT is the offset
                ' where this source's block begins.
                NESTRI = NESTRI + Z1 * NMAG
                ReDim Preserve EST(NESTRI)
                NTRI1 = 0
                AREATOT = Me.Reg(ALF).Area
                For I2 = 1 To Z1
                    For I1 = 1 To NMAG
                        NTRI1 = NTRI1 + 1
                        EST(MTOT + NTRI1).Initialize()
                        EST(MTOT + NTRI1).Foco = S.Focos(I2)
                        EST(MTOT + NTRI1).Magnitud = M(I1)
                        EST(MTOT + NTRI1).Nombre = Me.Reg(ALF).NombreReg + "_SF" + I2.ToString + "_M=" + Format(M(I1), "0.00")
                        ' Each focus's weight is divided by the source area. When the weights of
                        ' the foci add up to that area, the foci of one magnitude share FREC(I1)
                        ' in full.
                        PESO = S.Focos(I2).Peso / AREATOT
                        EST(MTOT + NTRI1).FrecuenciaAnual = FREC(I1) * PESO
                        EST(MTOT + NTRI1).RegionOrigen = ALF
                    Next
                Next
                MTOT += Z1 * NMAG
            End If
        Next

        Return EST
    End Function

    ''' <summary>
    ''' Like GeneraRegionesTriangulares, but the sub-sources come from geometry instead of
    ''' SubRecursiva. Area sources use each triangle split in four, line sources use each edge split
    ''' in four, and point sources use each vertex. Each scenario also carries RegTri, a copy of the
    ''' source cut down to its piece.
    ''' </summary>
    Public Function GeneraRegionesTriangularesNuevo(ByVal nMagCal As Integer) As Clases.EscenarioSismico()

        Dim IR As Integer, MU As Double, M0 As Double, AREATOT As Double, NM As Integer
        Dim NESTRI As Integer, NTOT As Integer
        Dim I1 As Integer, I2 As Integer, NTRI1 As Integer
        Dim EST(0) As Clases.EscenarioSismico

        Dim MH() As Double, FREC() As Double
        Dim nseg As Integer, segp As Segmento
        Dim npto As Integer, ptokn(0) As PointType, Mlow As Double, Mup As Double
        Dim pfrec() As Double, fmeh As Double, it As Integer
        Dim tris() As Triangulo, divTr() As Triangulo, ni As Integer
        Dim sg() As Segmento, sgDiv() As Segmento

        NTOT = 0
        NTRI1 = 0 'Iniciaciones
        For IR = 1 To Me.Nreg
            ' Triangulation runs for every source, including inactive ones and those whose
            ' magnitude range is empty.
            Me.Reg(IR).Triangula() 'Triangulate the fault in 4 parts and estimate the area of the triangles
            'Generates the magnitude bins
            If Me.Reg(IR).Model = TipoProceso.Poisson Then
                M0 = Me.Reg(IR).DatPoiss.M0
                MU = Me.Reg(IR).DatPoiss.Emu
            Else
                M0 = Me.Reg(IR).DatCarac.M0
                MU = Me.Reg(IR).DatCarac.Mu
            End If
            If Me.Reg(IR).Activa And M0 < MU Then

                ' The magnitude range is split into nMagCal bins whose centres are in MH. Example:
                ' M0 = 5, MU = 8 and nMagCal = 3 give fmeh = 1 and centres 5.5, 6.5 and 7.5, with
                ' pfrec taken over [5,6], [6,7] and [7,8].
                ReDim MH(0 To nMagCal)
                fmeh = (MU - M0) / nMagCal
                MH(1) = M0 + (fmeh / 2.0)
                For NM = 2 To nMagCal
                    MH(NM) = MH(NM - 1) + fmeh
                Next
                ReDim pfrec(0 To nMagCal)
                'Obtiene las frecuencias de los intervalos de magnitud
                For NM = 1 To nMagCal
                    Mlow = MH(NM) - (fmeh / 2.0)
                    Mup = MH(NM) + (fmeh / 2.0)
                    pfrec(NM) = Me.Reg(IR).GetPoissonLambda(Mlow, Mup)
                Next
                nseg = 0 : npto = 0
                ' The work arrays are reset for each source. If TipoFuente is none of the three
                ' handled kinds, npto stays 0 and the source adds no scenarios.
                ReDim tris(0) : ReDim sg(0) : ReDim ptokn(0) : ReDim FREC(0)
                AREATOT = Me.Reg(IR).Area
                Select Case Me.Reg(IR).TipoFuente
                    Case TipoSource.Area
                        ' A polygon with Nver vertices yields Nver − 2 triangles, and each is
                        ' split into 4. Five vertices, for instance, give 12 sub-triangles.
                        nseg = Me.Reg(IR).Vertices.Nver - 2
                        ReDim tris(0 To nseg * 4)
                        ReDim FREC(0 To nseg * 4)
                        it = 0
                        For I1 = 1 To nseg
                            divTr = Me.Reg(IR).Tri(I1).DivideEn4
                            For ni = 1 To 4
                                tris(it + ni) = New Triangulo
                                tris(it + ni).Iguala(divTr(ni))
                                ' Each sub-triangle's share is its area over the source area. The
                                ' shares sum to 1 when the triangle areas add up to AREATOT.
                                FREC(it + ni) = divTr(ni).Area(True) / AREATOT
                            Next
                            it += 4
                        Next

                        npto = nseg * 4
                    Case TipoSource.Linea
                        ' A line with Nver vertices has Nver − 1 segments. Each segment is rebuilt
                        ' from vertices 1 and 2 of the matching Tri entry and split into 4.
                        nseg = Me.Reg(IR).Vertices.Nver - 1
                        ReDim sg(0 To nseg * 4)
                        ReDim FREC(0 To nseg * 4)
                        it = 0
                        For I1 = 1 To nseg
                            segp = New Segmento(Me.Reg(IR).Tri(I1).Vertice(1), Me.Reg(IR).Tri(I1).Vertice(2))
                            sgDiv = Segmento.DivideEn4(segp)
                            For ni = 1 To 4
                                sg(it + ni).Iguala(sgDiv(ni))
                                FREC(it + ni) = sgDiv(ni).Length(True) / AREATOT
                            Next
                            it += 4
                        Next
                        npto = nseg * 4
                    Case TipoSource.Punto
                        npto = Me.Reg(IR).Vertices.Nver
                        ReDim ptokn(0 To npto)
                        ReDim FREC(0 To npto)
                        For I1 = 1 To npto
                            ptokn(I1) = Me.Reg(IR).TriKN(I1).Vertice(1)
                            ' Every point of a point source receives the same share, 1 / AREATOT.
                            FREC(I1) = 1 / AREATOT
                        Next

                End Select
                ' Growth is measured from the current upper bound, so each source appends npto ×
                ' nMagCal entries after those of earlier sources; NTOT marks where this source's
                ' block starts.
                NESTRI = UBound(EST) + (npto * nMagCal)
                ReDim Preserve EST(0 To NESTRI)
                NTRI1 = 0


                For I2 = 1 To npto
                    For NM = 1 To nMagCal
                        NTRI1 = NTRI1 + 1
                        EST(NTOT + NTRI1).Initialize()
                        EST(NTOT + NTRI1).Magnitud = MH(NM)
                        EST(NTOT + NTRI1).Nombre = Me.Reg(IR).NombreReg + "_SF" + I2.ToString + "_M=" + Format(MH(NM), "0.00")
                        EST(NTOT + NTRI1).FrecuenciaAnual = pfrec(NM) * FREC(I2)
                        EST(NTOT + NTRI1).RegionOrigen = IR
                        EST(NTOT + NTRI1).Active = True
                        ' RegTri starts as a full copy of the source, so it keeps its model and
                        ' attenuation data. Its vertices are then cleared, and Tri and TriKN are
                        ' cut to a single slot.
                        EST(NTOT + NTRI1).RegTri = New Clases.RegionSismo(3, 0)
                        EST(NTOT + NTRI1).RegTri.Iguala(Me.Reg(IR))
                        EST(NTOT + NTRI1).RegTri.Vertices.Clear()
                        ReDim Preserve EST(NTOT + NTRI1).RegTri.Tri(0 To 1)
                        ReDim Preserve EST(NTOT + NTRI1).RegTri.TriKN(0 To 1)
                        Select Case Me.Reg(IR).TipoFuente
                            Case TipoSource.Area
                                EST(NTOT + NTRI1).Foco.Centroide = tris(I2).Centroide
                                EST(NTOT + NTRI1).RegTri.Vertices.AddVertice(1, tris(I2).Vertice(1))
                                EST(NTOT + NTRI1).RegTri.Vertices.AddVertice(2, tris(I2).Vertice(2))
                                EST(NTOT + NTRI1).RegTri.Vertices.AddVertice(3, tris(I2).Vertice(3))
                            Case TipoSource.Linea
                                EST(NTOT + NTRI1).Foco.Centroide = sg(I2).Centroide
                                EST(NTOT + NTRI1).RegTri.Vertices.AddVertice(1, sg(I2).P1)
                                EST(NTOT + NTRI1).RegTri.Vertices.AddVertice(2, sg(I2).P2)
                            Case TipoSource.Punto
                                EST(NTOT + NTRI1).Foco.Centroide = ptokn(I2)
                                EST(NTOT + NTRI1).RegTri.Vertices.AddVertice(1, ptokn(I2))
                                ' One vertex only: a point gives one triangle, and RegTri.Tri holds one.
                        End Select
                        ' Re-triangulating rebuilds RegTri's geometry from the vertices just added
                        ' for this piece.
                        EST(NTOT + NTRI1).RegTri.Triangula()

                    Next
                Next

                NTOT = NTOT + (npto * nMagCal)
            End If
        Next


        Return EST

    End Function

    ''' <summary>
    ''' For each active source with M0 below its upper magnitude, this builds nmagcal centred
    ''' magnitude bins and gets each bin's rate from GetPoissonLambda. It splits the source into
    ''' foci with SubRecursiva and emits one scenario per focus and bin, with rate FREC × focus
    ''' weight.
    ''' </summary>
    Public Function GeneraRegionesTriangulares(ByVal nmagcal As Integer) As Clases.EscenarioSismico()
        ' MH and FREC are sized once and overwritten for each source, so nmagcal must be at least
        ' 1 for MH(1) to exist.
        Dim DELM As Double, IR As Integer, MLOW As Double, MUP As Double, FREC(0 To nmagcal) As Double
        Dim MH(0 To nmagcal) As Double
        Dim MU As Double, M0 As Double
        Dim NESTRI As Integer, NTOT As Integer, NM As Integer
        Dim I2 As Integer, NTRI1 As Integer
        Dim EST(0) As Clases.EscenarioSismico
        Dim V1 As PointType, Vs1 As PointType
        Dim TRI(4) As Triangulo
        Dim S As SubRecursiva
        Dim NFocos As Integer

        V1 = New PointType
        Vs1 = New PointType
        S = New SubRecursiva
        NTOT = 0
        NESTRI = 0 'Iniciaciones
        For IR = 1 To Me.Nreg
            If Me.Reg(IR).Model = TipoProceso.Poisson Then
                M0 = Me.Reg(IR).DatPoiss.M0
                MU = Me.Reg(IR).DatPoiss.Emu
            Else
                M0 = Me.Reg(IR).DatCarac.M0
                MU = Me.Reg(IR).DatCarac.Mu
            End If
            ' Unlike GeneraEventSet, no minimum magnitude is applied here; the whole range from M0
            ' to the upper magnitude is binned.
            If Me.Reg(IR).Activa And M0 < MU Then
                DELM = (MU - M0) / nmagcal
                MH(1) = M0 + (DELM / 2.0)
                For NM = 2 To nmagcal
                    MH(NM) = MH(NM - 1) + DELM
                Next
                'Obtiene las frecuencias de los intervalos de magnitud
                For NM = 1 To nmagcal
                    MLOW = MH(NM) - (DELM / 2.0)
                    MUP = MH(NM) + (DELM / 2.0)
                    FREC(NM) = Me.Reg(IR).GetPoissonLambda(MLOW, MUP)
                Next

                'Triangula la fuente en 4 partes y estima el area de los triangulos
                Me.Reg(IR).Triangula()

                'atempt to get the focii for source n
                V1.IgualaCon(Me.Reg(IR).Vertices.Vertice(1))
                V1.z = 0.0
                Vs1 = V1.KiloNormaliza(Me.Reg(IR).Vertices.Vertice(1))
                S.ObtieneFocos(Me.Reg(IR), Vs1, 0.1E+21, 0.1E+21, 0.1E+21)
                NFocos = S.NumFocos

                NESTRI = UBound(EST) + (NFocos * nmagcal)
                ReDim Preserve EST(0 To NESTRI)

                NTRI1 = 0
                For I2 = 1 To NFocos
                    For NM = 1 To nmagcal
                        NTRI1 = NTRI1 + 1
                        EST(NTOT + NTRI1).Initialize()
                        EST(NTOT + NTRI1).Foco = S.Focos(I2)
                        EST(NTOT + NTRI1).Magnitud = MH(NM)
                        EST(NTOT + NTRI1).Nombre = Me.Reg(IR).NombreReg + "_SF" + I2.ToString + "_M=" + Format(MH(NM), "0.00")
                        ' The focus weight multiplies the bin rate directly here, whereas
                        ' GeneraEscenariosAntiguo divides the weight by the source area first.
                        EST(NTOT + NTRI1).FrecuenciaAnual = FREC(NM) * S.Focos(I2).Peso
                        EST(NTOT + NTRI1).RegionOrigen = IR
                        EST(NTOT + NTRI1).Active = True
                        EST(NTOT + NTRI1).RegTri = New Clases.RegionSismo(0, 0)
                        EST(NTOT + NTRI1).RegTri.Iguala(Me.Reg(IR))
                        EST(NTOT + NTRI1).RegTri.Vertices.Clear()
                        ' The vertices come from the source's triangle with the same index as the
                        ' focus, so focus I2 is paired with Tri(I2).
                        EST(NTOT + NTRI1).RegTri.Vertices.AddVertice(1, Me.Reg(IR).Tri(I2).Vertice(1))
                        EST(NTOT + NTRI1).RegTri.Vertices.AddVertice(2, Me.Reg(IR).Tri(I2).Vertice(2))
                        EST(NTOT + NTRI1).RegTri.Vertices.AddVertice(3, Me.Reg(IR).Tri(I2).Vertice(3))
                        EST(NTOT + NTRI1).RegTri.Triangula()
                        ' TriKN(1) is filled after Triangula, from Tri(1) passed through
                        ' KiloNormalizaTriangulo against the original source's first vertex.
                        EST(NTOT + NTRI1).RegTri.TriKN(1) = EST(NTOT + NTRI1).RegTri.Tri(1).KiloNormalizaTriangulo(Me.Reg(IR).Vertices.Vertice(1))
                    Next
                Next
                NTOT = NTOT + (NFocos * nmagcal)
            End If

        Next
        Return EST
    End Function

    ''' <summary>
    ''' Builds the magnitude–distance grid used for deaggregation. Distances run from 0 to RMAX in
    ''' NrDes nodes, and magnitudes start at the smallest lower magnitude and use NmDes nodes.
    ''' </summary>
    Public Function CalculaMallaDesagregacion() As Clases.MallaCalculo
        Dim deltaM As Double, deltaR As Double
        ' mi ends as the largest upper magnitude over all sources, active or not, and ma ends as
        ' the smallest lower magnitude. If there are no sources they keep 0 and 1000, which makes
        ' deltaM (0 − 1000) / 19, about −52.6.
        Dim mi As Double = 0.0
        Dim ma As Double = 1000.0
        Dim ir As Integer
        Dim rmin As Double = 0, ri As Double = RMAX
        Dim mallaDes As New Clases.MallaCalculo

        For ir = 1 To Me.Nreg
            If Me.Reg(ir).Model = TipoProceso.Poisson Then
                If Me.Reg(ir).DatPoiss.Emu > mi Then mi = Me.Reg(ir).DatPoiss.Emu
                If Me.Reg(ir).DatPoiss.M0 < ma Then ma = Me.Reg(ir).DatPoiss.M0
            Else
                If Me.Reg(ir).DatCarac.Mu > mi Then mi = Me.Reg(ir).DatCarac.Mu
                If Me.Reg(ir).DatCarac.M0 < ma Then ma = Me.Reg(ir).DatCarac.M0
            End If
            If Me.Reg(ir).Model = TipoProceso.Poisson Then
                ' The magnitudes passed here are the extremes found so far, not the final
                ' ones. SacaConcentracionesMu takes them by value and builds the
                ' concentrations without them, so source order does not change the result.
                Me.Reg(ir).SacaConcentracionesMu(ma, mi)
                ' Only Poisson sources get their concentrations computed here; characteristic
                ' sources are only scanned for their magnitude limits.
                Me.Reg(ir).SacaConcentracionesBeta()
            End If
        Next
        ' Example: ma = 4.5, mi = 8.3 and NmDes = 20 give deltaM = 3.8 / 19 = 0.2, so the nodes
        ' run from 4.5 to 8.3.
        deltaM = (mi - ma) / (NmDes - 1)
        deltaR = (ri - rmin) / (NrDes - 1)
        ' The distance axis is passed as the grid's first coordinate and magnitude as its second.
        mallaDes.LlenaMalla(TipoSitios.Rejilla, rmin, ma, NrDes, NmDes, deltaR, deltaM, "")
        Return mallaDes
    End Function

    'Nueva funcion para generar el event set
    Public Function GeneraEventSet(ByVal Mmin As Double, ByVal NMagCal As Integer, ByVal TamMin As Double) As Clases.EscenarioSismico()
        Dim DELM As Double, IR As Integer, MLOW As Double, MUP As Double, FREC(0 To NMagCal) As Double
        Dim MH(0 To NMagCal) As Double
        Dim MU As Double, M0 As Double
        Dim NESTRI As Integer, NTOT As Integer, NM As Integer
        Dim I2 As Integer, NTRI1 As Integer
        Dim EST(0) As Clases.EscenarioSismico
        Dim V1 As PointType, Vs1 As PointType
        Dim TRI(4) As Triangulo
        Dim S As SubRecursiva
        Dim NFocos As Integer

        V1 = New PointType
        Vs1 = New PointType
        S = New SubRecursiva
        NTOT = 0
        NESTRI = 0 'Inicializaciones
        For IR = 1 To Me.Nreg
            If Me.Reg(IR).Model = TipoProceso.Poisson Then
                M0 = Me.Reg(IR).DatPoiss.M0
                MU = Me.Reg(IR).DatPoiss.Emu
            Else
                M0 = Me.Reg(IR).DatCarac.M0
                MU = Me.Reg(IR).DatCarac.Mu
            End If
            'Mmin es la magnitud minima. Si M0 es menor que Mmin, M0 debe valer Mmin
            M0 = System.Math.Max(M0, Mmin)
            ' Example: M0 = 4, Mmin = 5, MU = 8 and NMagCal = 6 give a lower bound of 5 and DELM =
            ' 0.5, so centres run from 5.25 to 7.75. If Mmin ≥ MU, the source is skipped.
            If Me.Reg(IR).Activa And M0 < MU Then
                DELM = (MU - M0) / NMagCal
                MH(1) = M0 + (DELM / 2.0) 'Determina Mh(1)
                For NM = 2 To NMagCal
                    MH(NM) = MH(NM - 1) + DELM 'Determina varios puntos de Mh
                Next
                'Obtiene las frecuencias de los intervalos de magnitud
                For NM = 1 To NMagCal
                    MLOW = MH(NM) - (DELM / 2.0)
                    MUP = MH(NM) + (DELM / 2.0)
                    FREC(NM) = Me.Reg(IR).GetPoissonLambda(MLOW, MUP)
                Next

                'Triangula la fuente en 4 partes y estima el area de los triangulos
                Me.Reg(IR).Triangula()
                'atempt to get the focii for source n
                V1.IgualaCon(Me.Reg(IR).Vertices.Vertice(1))
                V1.z = 0.0
                Vs1 = V1.KiloNormaliza(Me.Reg(IR).Vertices.Vertice(1))
                S.ObtieneFocos(Me.Reg(IR), Vs1, 0.1E+21, 0.1E+21, TamMin)
                NFocos = S.NumFocos

                ' Each source appends NFocos × NMagCal entries after the earlier ones; EST(0)
                ' stays an unused placeholder.
                NESTRI = UBound(EST) + (NFocos * NMagCal)
                ReDim Preserve EST(0 To NESTRI)

                NTRI1 = 0
                For I2 = 1 To NFocos
                    For NM = 1 To NMagCal
                        NTRI1 = NTRI1 + 1
                        EST(NTOT + NTRI1).Initialize()
                        EST(NTOT + NTRI1).Foco = S.Focos(I2)
                        EST(NTOT + NTRI1).Magnitud = MH(NM)
                        EST(NTOT + NTRI1).Nombre = Me.Reg(IR).NombreReg + "_SF" + I2.ToString + "_M=" + Format(MH(NM), "0.00")
                        EST(NTOT + NTRI1).FrecuenciaAnual = FREC(NM) * S.Focos(I2).Peso
                        EST(NTOT + NTRI1).RegionOrigen = IR
                        EST(NTOT + NTRI1).Active = True
                    Next
                Next
                NTOT = NTOT + (NFocos * NMagCal)
            End If

        Next


        Return EST
    End Function

    ''' <summary>
    ''' Writes selected area sources as PolygonZ records with their attributes to a shapefile named
    ''' baseName &amp; "_Areas". Returns "" on success or an error message otherwise; the shape is
    ''' closed on both paths.
    ''' </summary>
    Public Function ExportToShape(ByVal baseName As String) As String
        Dim campo() As DBFFieldDescriptor
        Dim nf As Integer, IR As Integer
        Dim shp As Shape
        Dim nombr As String

        If baseName = "" Then Return "Blank name given for the export file"
        'Define the field structure of the shape file
        nf = 9
        ' ReDim campo(9) gives slots 0..9; only 1..9 are filled. In DBF field types, "N" is
        ' numeric with width and decimals and "C" is character.
        ReDim campo(nf)
        campo(1) = New DBFFieldDescriptor("NF", "N"c, 5, 0)
        campo(2) = New DBFFieldDescriptor("NAME", "C"c, 25, 0)
        campo(3) = New DBFFieldDescriptor("L0", "N"c, 15, 7)
        campo(4) = New DBFFieldDescriptor("BETA", "N"c, 15, 7)
        campo(5) = New DBFFieldDescriptor("M0", "N"c, 15, 7)
        campo(6) = New DBFFieldDescriptor("MU", "N"c, 15, 7)
        campo(7) = New DBFFieldDescriptor("L0UA", "N"c, 15, 10)
        campo(8) = New DBFFieldDescriptor("L6UA", "N"c, 15, 10)
        campo(9) = New DBFFieldDescriptor("AREA", "N"c, 15, 3)

        nombr = baseName & "_Areas"
        shp = New Shape

        Try
            shp.OpenCreate(nombr, shptype.PolygonZ, campo)
            For IR = 1 To Me.Nreg
                If Me.Reg(IR).Seleccionada Then
                    Select Case Me.Reg(IR).TipoFuente
                        Case TipoSource.Area
                            'Genera shape data con poligonos para las fuentes areales
                            Dim ls As ArrayList

                            ' Triangula returns a list of messages, which ValidarDatos treats as
                            ' reasons the source cannot be triangulated. A record is written only
                            ' when that list is empty, so sources that fail triangulation are left
                            ' out of the file.
                            ls = Me.Reg(IR).Triangula()

                            Dim rg As ShapeRecord, rgdbf As DBFRecord
                            If ls.Count <= 0 Then
                                rg = Me.Reg(IR).GetShapeRecord
                                rgdbf = Me.Reg(IR).GetDBFRecord(IR)
                                shp.AddRecord(rgdbf, rg)
                            End If
                    End Select
                End If
            Next
            shp.Close()
            Return ""
        Catch ex As Exception
            ' shp is always assigned before the Try, so the close here also runs when creation or
            ' writing fails partway.
            If shp IsNot Nothing Then shp.Close()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Runs sixteen checks, each adding 1 to nerror when it passes, and then adds what
    ''' MALLA.RevisaMalla returns. The result is True only when all sixteen pass and RevisaMalla
    ''' returns 4, for a total of 20. Every failure adds its own message to List1, so nerror counts
    ''' passes rather than errors.
    ''' </summary>
    Public Function ValidarDatos(ByRef List1 As System.Windows.Forms.ListBox) As Boolean

        'Validates if there are errors in the parameters of the run created

        Dim ierror(3, 2) As Boolean, nerror As Integer = 0, R1 As Integer = 0
        Dim R2 As Short, R3 As String, S As String
        Dim Nva As Integer, I As Integer, A As Integer, J As Integer
        Dim S1 As Short, K As Integer
        Dim KC1 As Integer, cadena As String
        Dim nR As Integer, NA As Integer, NR3 As Integer, NTab As Integer = 0

        'Erase the content of listbox
        List1.Items.Clear()

        'Checks if there is a run name
        If Me.mvarTITGEN = "" Or Me.mvarTITGEN = " " Then
            S = " There is not name of the run. Check the grid of sites window"
            List1.Items.Add(S)
            R1 = 0
        Else
            R1 = 1
        End If
        nerror += R1

        'Checks if the number of sources exceeds the limit fixed in the program 
        If Me.Nreg > NREGMAX Then
            S = " Sources exceed the limit of" + CStr(NREGMAX) + "sources"
            List1.Items.Add(S)
            R1 = 0
        Else
            R1 = 1
        End If
        nerror += R1

        'Checks if there are zero sources in the run
        If Me.Nreg < 1 Then
            S = " There is not any seismic source"
            List1.Items.Add(S)
            R1 = 0
        Else
            R1 = 1
        End If
        nerror += R1

        'Checks if the number of attenuation models exceeds the limit fixed in the program 
        If Me.Nmod > MODMAX Then
            S = " The number of attenuation models exceeds the limit of " + CStr(MODMAX)
            List1.Items.Add(S)
            R1 = 0
        Else
            R1 = 1
        End If
        nerror += R1

        'Checks if there are zero attenuation models in the run
        If Me.Nmod < 1 Then
            S = " There is not an attenuation model"
            List1.Items.Add(S)
            R1 = 0
        Else
            R1 = 1
        End If
        nerror += R1

        'Checks if the number of spectral ordinates exceeds the limit fixed in the program
        If Me.NT > NTMAX Then
            S = "The number of spectral ordinates exceeds the limit of " + CStr(NTMAX)
            List1.Items.Add(S)
            R1 = 0
        Else
            R1 = 1
        End If
        nerror += R1

        'Checks if there are zero spectral ordinates
        If NT < 1 Then
            S = "The number of spectral ordinates must be at least one"
            List1.Items.Add(S)
            R1 = 0
        Else
            R1 = 1
        End If
        nerror += R1

        'Checks if the number of intensity levels per intensity model exceeds the limit fixed in the program
        If Ordenadas.NA > Ordenadas.NCMAX Then
            S = "The number of intensity levels exceeds its limit of " + CStr(Ordenadas.NCMAX)
            List1.Items.Add(S)
            R1 = 0
        Else
            R1 = 1
        End If
        nerror += R1

        'Checks if the number of levels of intensities in an intensity model are less than two
        If Ordenadas.NA < 2 Then
            S = "The number of levels of intensity for which seismic hazard will be computed, must be at least 2"
            List1.Items.Add(S)
            R1 = 0
        Else
            R1 = 1
        End If
        nerror += R1

        'Checks the vertex number of each source
        nR = 0 : A = 0
        For I = 1 To Me.Nreg
            If Me.Reg(I).Vertices.Nver = 0 Then
                A = 0
                S = "Wrong number of vertex or points in sources " + CStr(I)
                List1.Items.Add(S)
            Else
                A = 1
                If Me.Reg(I).TipoFuente = TipoSource.Area Then
                    'Lee los triangulos del itemN para todos los poligonos sismogenicos
                    Dim AN As ArrayList
                    AN = Me.Reg(I).Triangula()
                    If AN.Count > 0 Then
                        A = 0
                        S = "Impossible to triangulate source " + CStr(I) + ", " + Me.Reg(I).NombreReg + ", due to the following reasons: "
                        List1.Items.Add(S)

                        For J = 1 To AN.Count
                            List1.Items.Add(AN(J - 1).ToString)
                        Next
                    End If
                End If
            End If
            nR = nR + A
        Next
        If nR <> Me.Nreg Then
            R1 = 0
        Else
            R1 = 1
        End If
        nerror = nerror + R1

        'Checks if all the sources has a valid attenuation model assigned
        NA = 0 : Nva = 0
        For I = 1 To Me.Nreg
            ' Imo(0) holds the model index assigned to the whole source, read by LeeDatos from
            ' field 3 of the source line; zero means none.
            If Me.Reg(I).Imo(0) <> 0 Then
                Nva = 1
            Else
                Nva = 0
                S = "There is not an attenuation model assigned to source " + CStr(I)
                List1.Items.Add(S)
            End If
            NA = NA + Nva
        Next
        'No. De fuentes con modelo de ate valido
        If NA <> Me.Nreg Then
            R1 = 0
        Else
            R1 = 1
        End If
        nerror = nerror + R1

        'Check the consistence of particular attenuation zones in sources
        K = 0 : Nva = 0 : KC1 = 0
        ' Each special attenuation region must have at least 3 vertices and a positive model
        ' index. One region can add both messages, and K counts only the regions that pass both
        ' tests.
        For I = 1 To Me.Nreg
            If Me.Reg(I).Npolate > 0 Then
                For J = 1 To Me.Reg(I).Npolate
                    KC1 = KC1 + 1
                    If Me.Reg(I).PolAte(J).Nver < 3 Then
                        Nva = 0 'Not valid
                        S = "There are wrong number of vertex in the particular region of attenuation " + CStr(J) + _
                            ", from seismic source " + CStr(I)
                        List1.Items.Add(S)
                    Else : Nva = 1 'Valid
                    End If
                    If Me.Reg(I).Imo(J) <= 0 Then
                        Nva = 0 'Not valid
                        S = "No attenuation table has been assigned to particular attenuation region " + CStr(J) + _
                            ", from seismic source " + CStr(I)
                        List1.Items.Add(S)
                    End If
                    K = K + Nva
                Next
            End If
        Next
        'No.Polygons in sources
        If K <> KC1 Then
            R1 = 0
        Else
            R1 = 1
        End If
        nerror = nerror + R1

        'Check the consistence of each intensity model
        For J = 1 To Me.Nmod
            ' LeeTablaAtenuacion receives the spectral ordinates and returns "" when the model is
            ' consistent; any other string is added as the error.
            R3 = Me.AttMod(J).LeeTablaAtenuacion(Me.Ospec)
            If R3 <> "" Then
                List1.Items.Add(R3) 'Agrega el error encontrado
                NR3 = 0
            Else
                NR3 = 1
            End If
            NTab += NR3
        Next J
        If NTab = Me.Nmod Then 'Hace la revision de los mod. de atenuacion
            R1 = 1
        Else : R1 = 0
        End If
        nerror += R1

        'Check the consistence of the spectral ordinates
        S1 = 0
        For J = 1 To Me.NT
            If Me.Ospec(J).IsValid Then
                R2 = 1
            Else
                S = "There are invalid values in the spectral ordinate " + CStr(J)
                List1.Items.Add(S)
                R2 = 0
            End If
            S1 += R2
        Next
        If S1 = Me.NT Then
            R1 = 1
        Else : R1 = 0
        End If
        nerror += R1

        'check control parameters
        If Me.RMAX = 0.0 Then
            R1 = 0

            S = "The parameter controlling the spatial integration process, can´t be zero"
            List1.Items.Add(S)
        Else
            R1 = 1
        End If
        nerror += R1

        'Check the consistence of the attributes in seismic sources and attenuation models
        nR = 0 : A = 0
        For I = 1 To Me.Nreg
            If Me.Reg(I).Model = TipoProceso.Poisson Then
                nR = nR + Me.Reg(I).DatPoiss.Valida(List1, I)
            Else
                nR = nR + Me.Reg(I).DatCarac.Valida(List1, I)
            End If
        Next
        ' nR / 5 is floating-point division, so the check passes only when the total equals 5 ×
        ' Nreg, as when every source's Valida returns 5. For example, 14 from 3 sources gives 2.8
        ' and fails.
        If nR / 5 <> Me.Nreg Then
            R1 = 0
        Else : R1 = 1
        End If
        nerror += R1

        'Check the consistence of the data related to the grid
        cadena = ""
        nerror += Me.MALLA.RevisaMalla(List1, cadena)

        If nerror = 20 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the data file in a fixed order: a discarded first line, the option line, the title,
    ''' four counts, the spectral ordinates, the control line, the sites, the grid-reduction
    ''' polygons, the attenuation models, the sources, and finally the map and city file names.
    ''' Returns an error array whose slot 0 is unused, so a UBound of 0 means the read succeeded.
    ''' </summary>
    Public Function LeeDatos() As String()
        Dim M1 As String = ""
        Dim K As Integer, I As Integer, J As Integer, KK As Integer, I1 As Integer
        Dim da(100) As Object, Name As String = "", cadena As String = "", NC1 As String = ""
        Dim cadena3 As String = "", c As String = "", d As String = ""
        Dim N As Integer, NDAT As Integer
        Dim NRV As Integer, MODVA As Integer, NOCOR As Integer, NCOR As Integer, NP As Integer
        Dim XINIREJ As Double, YINIREJ As Double, DXM As Double, DYM As Double
        Dim NREJX As Short, NREJY As Short
        Dim NVER1 As Short, NovP As Short, NV1 As Short, NveR As Short
        Dim Vta As New Ordenadas, Modat As New ModeloAtenuacion
        Dim RF1 As Clases.RegionSismo
        Dim X As Double, Y As Double, Z As Double
        Dim P As New PointType
        Dim SErr() As String
        ReDim SErr(0)
        K = FreeFile()
        Name = Me.mvarSFILE
        ' A missing file is reported before any file number is opened, so nothing needs closing on
        ' this path.
        If Not My.Computer.FileSystem.FileExists(Name) Then
            AgregaError("Can't find file " + Name, SErr)
            Return SErr
        End If
        FileOpen(K, Name, OpenMode.Input)
        Try
            NC1 = LineInput(K) 'Lee titulo del run
            NC1 = LineInput(K) 'Lee opciones de graficacion, desagregacion
            ' Descifra splits the line into da starting at index 1 and returns how many fields it
            ' found; the optional trailing fields below are tested against that count.
            NDAT = Descifra(NC1, da)
            FILERES = CShort(da(1))
            FILEGRA = CShort(da(2))
            FILEMAP = CShort(da(3))
            FILEFUE = CShort(da(4))
            If (NDAT >= 5) Then
                FILEDES = CShort(da(5))
            Else
                FILEDES = 0
            End If
            If (NDAT >= 6) Then
                If CShort(da(6)) = 0 Then
                    Me.MALLA.PonTipoSitios(TipoSitios.Rejilla)
                Else
                    Me.MALLA.PonTipoSitios(TipoSitios.ArchivoSitios)
                End If
            Else
                Me.MALLA.PonTipoSitios(TipoSitios.Rejilla)
            End If
            If (NDAT >= 7) Then
                FILESMX = CShort(da(7))
            Else
                FILESMX = 0
            End If
            If (NDAT >= 8) Then
                FILEEPS = CShort(da(8))
            Else
                FILEEPS = 0
            End If
            SetTitGen(LineInput(K))
            Input(K, NRV)
            Input(K, MODVA)
            Input(K, NOCOR)
            Input(K, NCOR)

            'Checks the number of each data in the file against the bound limits
            If NRV > NREGMAX Then AgregaError("Number of sources exceeds the limit of " + CStr(NREGMAX), SErr)
            If MODVA > MODMAX Then AgregaError("Number of attenuation models exceeds the limit equal to " + CStr(MODMAX), SErr)
            If NOCOR > NTMAX Then AgregaError("Number of spectral ordinates exceeds the limit equal to " + CStr(NTMAX), SErr)
            If NCOR > Ordenadas.NCMAX Then AgregaError("Number of intensity levels exceeds the limit equal to " + CStr(Ordenadas.NCMAX), SErr)
            If UBound(SErr) > 0 Then
                FileClose(K) : Return SErr
            End If
            ' The number of intensity levels is shared by all Ordenadas; ValidarDatos checks this
            ' shared value rather than a per-ordinate count.
            Ordenadas.SetNA(NCOR)
            For I = 1 To NOCOR
                M1 = LineInput(K)
                Vta.Limpia()
                Vta = Ordenadas.DescifraLinea(M1)
                Call AddOspec(Vta)
            Next I

            'Reads and interprets the values of control parameters 
            M1 = LineInput(K)
            NDAT = Descifra(M1, da)
            ' The da entries are Objects and are converted implicitly to the field types on
            ' assignment.
            RMAX = da(1) 'Radio maximo de integracion
            FACT_MIN = da(2) 'Min. factor to asign weight to particular attenuation tables
            DIST_MIN = da(3) 'Max. dist in km con respecto a la fuente, hasta la cual de asigna peso a tablas part. de ate.
            TR(1) = da(4)
            TR(2) = da(5)
            TR(3) = da(6)
            TR(4) = da(7)
            TR(5) = da(8)
            If NDAT >= 9 Then
                DIST_DES = da(9)
            Else
                DIST_DES = TipoDistancia.DistanciaEpicentral
            End If

            ' Leer sitios 
            If (Me.MALLA.TipoSites = TipoSitios.Rejilla) Then ' lee rejilla
                ' A grid is read as origin x and y, spacing in x and y, then the node counts in x
                ' and y.
                Input(K, XINIREJ) : Input(K, YINIREJ) : Input(K, DXM) : Input(K, DYM) : Input(K, NREJX) : Input(K, NREJY)
                Me.MALLA.LlenaMalla(TipoSitios.Rejilla, XINIREJ, YINIREJ, NREJX, NREJY, DXM, DYM, "")
            Else ' lee archivo
                Input(K, d) : Me.MALLA.Site_List.LeeArchSitios(d)
            End If
            Input(K, NP)
            'Checks if the number of vertex in reduction polygons exceeds its limit higher
            If NP > Clases.MallaCalculo.Max_Poligonos Then
                AgregaError("Number of grid-reduction polygons exceeds the limit equal to " + CStr(Clases.MallaCalculo.Max_Poligonos), SErr)
                FileClose(K) : Return SErr
            End If
            ' Each polygon is added empty and then filled with NVER1 x,y pairs whose z is set to
            ' 0.0.
            For KK = 1 To NP
                Me.MALLA.AddPolygon()
                Input(K, NVER1)
                For I1 = 1 To NVER1
                    Input(K, P.x)
                    Input(K, P.y)
                    P.z = 0.0
                    Me.MALLA(KK).AddVertice(I1, P)
                Next
            Next
            'Lee los tipos de ate. 
            For I = 1 To MODVA
                ' Modat is reused for every model. Calling Initialize at the start of each pass
                ' gives it new arrays, so the copy stored by the previous AddAttMod keeps its own
                ' parameters.
                Modat.Initialize(0, 0, 0)
                Input(K, Modat.NombreModelo)
                ' A name starting with "BUILT-IN", in any letter case, marks a built-in model. The
                ' rest of the name is kept, and one extra line is read with the type, its
                ' parameters and two optional values. Any other name sets TipoBuiltIn to 0 and
                ' reads no extra line.
                d = UCase(Mid(Modat.NombreModelo, 1, 8))
                If d = "BUILT-IN" Then
                    Name = Mid(Modat.NombreModelo, 9)
                    Modat.NombreModelo = Name
                    M1 = LineInput(K)
                    NDAT = Descifra(M1, da)
                    Modat.TipoBuiltIn = CShort(da(1)) : ModeloAtenuacion.MODBI(Modat.TipoBuiltIn).Initialize(Modat.TipoBuiltIn) : N = ModeloAtenuacion.MODBI(Modat.TipoBuiltIn).NumParametros
                    For J = 1 To N
                        Modat.Parametros(J) = CDbl(da(J + 1))
                    Next
                    ' With N = 3 parameters, da(2) to da(4) are the parameters, da(5) is WAmaxBI
                    ' when NDAT > 4, and da(6) is CoefUnidades when NDAT > 5, which otherwise
                    ' defaults to 1.0.
                    If NDAT > N + 1 Then
                        Modat.WAmaxBI = da(N + 2)
                    Else
                        Modat.WAmaxBI = 0
                    End If
                    If NDAT > N + 2 Then Modat.CoefUnidades = da(N + 3) Else Modat.CoefUnidades = 1.0
                Else
                    Modat.TipoBuiltIn = 0
                End If
                Call AddAttMod(Modat)
            Next I

            'Lee fuentes sismicas.
            For I = 1 To NRV
                ' A new RegionSismo for each source, since AddRegion stores a separate object
                ' built from it.
                RF1 = New Clases.RegionSismo(0, 0)
                Input(K, RF1.NombreReg)
                M1 = LineInput(K)
                NDAT = Descifra(M1, da)
                ' A value of 1 selects Poisson and any other value selects characteristic. In the
                ' next Select, codes other than 0, 1 and 2 leave TipoFuente at its default.
                Select Case CInt(da(1))  'Modelo de fuente sismica
                    Case 1
                        RF1.Model = TipoProceso.Poisson
                    Case Else
                        RF1.Model = TipoProceso.Caracteristico
                End Select
                Select Case CInt(da(2)) 'Tipo de fuente
                    Case 0
                        RF1.TipoFuente = TipoSource.Area
                    Case 1
                        RF1.TipoFuente = TipoSource.Linea
                    Case 2
                        RF1.TipoFuente = TipoSource.Punto
                End Select

                RF1.Imo(0) = da(3) '% Tipo de ate. asignado inicialmente a la fuente sismica
                If NDAT >= 4 Then
                    RF1.Activa = da(4) 'Indicador de si la fuente se usara o no en el calculo de la PRE
                Else
                    RF1.Activa = True
                End If
                Select Case RF1.TipoFuente
                    Case TipoSource.Area
                        ' Area and line sources take Rrup_K1 and Rrup_K2 from fields 5 and 6, or
                        ' from fixed defaults when those fields are missing; point sources set
                        ' neither.
                        If NDAT >= 5 Then
                            RF1.Rrup_K1 = da(5)
                        Else
                            RF1.Rrup_K1 = 0.003809253798
                        End If
                        If NDAT >= 6 Then
                            RF1.Rrup_K2 = da(6)
                        Else
                            RF1.Rrup_K2 = 1.151292547
                        End If
                    Case TipoSource.Linea
                        If NDAT >= 5 Then
                            RF1.Rrup_K1 = da(5)
                        Else
                            RF1.Rrup_K1 = 0.0183
                        End If
                        If NDAT >= 6 Then
                            RF1.Rrup_K2 = da(6)
                        Else
                            RF1.Rrup_K2 = 1.0
                        End If
                End Select
                'Lee los vertices del poligono que describe la fuente
                Input(K, NovP)
                'Checks if the number of points of a source polygon (seismogenic source zone) exceeds its limit higher
                If NovP > Clases.RegionSismo.Max_Vertices Then
                    AgregaError("The number of vertex of a seismic source exceeds the limit equal to " + CStr(Clases.RegionSismo.Max_Vertices), SErr)
                    FileClose(K) : Return SErr
                End If

                ' RedimVertices sets Vertices.Nver, which bounds the vertex loop below, so each
                ' vertex is read as x, y and z.
                RF1.RedimVertices(NovP)

                For J = 1 To RF1.Vertices.Nver
                    Input(K, X) 'ejeX
                    Input(K, Y) 'ejeY
                    Input(K, Z) 'ejeZ
                    RF1.Vertices.AddVertice(J, New PointType(X, Y, Z))
                Next J

                'Lee parametros del modelo Poisson o caracteristico
                If RF1.Model = TipoProceso.Poisson Then
                    M1 = LineInput(K) 'linea que describe los parametros de la fuente
                    NDAT = Descifra(M1, da)
                    RF1.DatPoiss.Lambda0 = da(1)
                    RF1.DatPoiss.EBeta = da(2)
                    RF1.DatPoiss.cBeta = da(3)
                    RF1.DatPoiss.Emu = da(4)
                    RF1.DatPoiss.sMu = da(5)
                    RF1.DatPoiss.M1 = da(6)
                    RF1.DatPoiss.M0 = da(7)
                    If NDAT >= 8 Then RF1.DatPoiss.M2 = da(8) Else RF1.DatPoiss.M2 = RF1.DatPoiss.Emu + 5 * RF1.DatPoiss.sMu
                Else
                    Input(K, RF1.DatCarac.EMt)
                    Input(K, RF1.DatCarac.T0)
                    Input(K, RF1.DatCarac.D)
                    Input(K, RF1.DatCarac.F)
                    Input(K, RF1.DatCarac.sMt)
                    Input(K, RF1.DatCarac.M0)
                    Input(K, RF1.DatCarac.Mu)
                End If

                'Lee las regiones especiales de ate. en la fuente
                Input(K, NV1)
                'Checks the number of special attenuation regions in a source .
                If NV1 > Clases.RegionSismo.Max_RegEspAt Then
                    AgregaError("The number of special attenuation regions exceeds the limit equal to " + CStr(Clases.RegionSismo.Max_RegEspAt), SErr)
                    FileClose(K) : Return SErr
                End If

                Call RF1.RedimPoligonos(NV1)

                ' Each special region is read as a name, a vertex count, x,y pairs with z set to
                ' 0, and then the model index stored in Imo(J).
                For J = 1 To RF1.Npolate
                    RF1.PolAte(J) = New Crisis.Geometry.Poligono(0)
                    Input(K, c)
                    RF1.PolAte(J).Nombra(c)
                    Input(K, NveR)
                    For KK = 1 To NveR
                        Input(K, P.x)
                        Input(K, P.y)
                        P.z = 0.0
                        RF1.PolAte(J).AddVertice(KK, P)
                    Next
                    Input(K, RF1.Imo(J))
                Next

                Call AddRegion(RF1)
            Next I

            'Lee el mapa y ciudades
            Input(K, cadena) 'lee archivo con el mapa 
            Input(K, cadena3) 'lee archivo con las ciudades

            FileClose(K)

            ' The literal "Empty" means no map or city file; these files are read after the data
            ' file is closed.
            If cadena <> "Empty" Then
                MAPA.LeeMapaFile(cadena)
            End If
            If cadena3 <> "Empty" Then
                COORDCIUD.LeeArchSitios(cadena3)
            End If

        Catch ex As Exception
            'Error Handling in this sub
            AgregaError(ex.Message, SErr)
            FileClose(K)
            Return SErr
        End Try
        Return SErr
    End Function

    ''' <summary>
    ''' Appends newError at UBound + 1. Because callers start with ReDim S(0), the first error lands
    ''' at index 1 and slot 0 stays empty.
    ''' </summary>
    Public Sub AgregaError(ByVal newError As String, ByRef S() As String)
        Dim I As Integer
        I = UBound(S)
        ReDim Preserve S(I + 1)
        S(I + 1) = newError
    End Sub
End Class
