' Builds one ISO 19115 metadata record for each risk map of a CAPRA project and writes it as XML
' beside that map. The constructor first creates the parts every record shares: language,
' character set, creation date, responsible party, keywords and reference system. Then, for each
' map that opens as a shape, it fills the class field with a new record whose abstract and
' supplemental text come from the project's temporalities, hazards and exposure files. writeXML
' serializes whatever that field holds, so inside the loop it must run after the record is
' complete and before the next pass replaces it.
Imports WELTEZO.FileTypes
Imports System.Xml.Serialization
Imports System.Text
Imports WELTEZO.MetadatosCAPRA
Imports System.IO


Public Class MetadatosCPR


    ''' <summary>
    ''' Holds the record being built. A new instance is assigned at the start of each pass, even
    ''' when the map then fails to open. After construction it therefore holds the last pass's
    ''' record, which stays unfilled if that last map could not be read.
    ''' </summary>
    Dim _Metadatos_ISO19115 As MD_Metadata

    ''' <summary>
    ''' Does all the work at construction time; there is no separate build call. If
    ''' cpr.NumArchivosRiesgo is 0, the loop never runs, no file is written and the field stays
    ''' Nothing. A later writeXML call then only prints the NullReferenceException to debug output.
    ''' </summary>
    Public Sub New(ByVal cpr As ClaseProyectoCapra)
        Dim CharSet() As gmd_Code
        Dim Idioma() As Language
        Dim FechaCreacion() As CI_Date
        Dim Keywords() As MD_KeyWords_List
        Dim contacto() As CI_Contact
        Dim rsp As CI_ResponsibleParty
        Dim palabraRole() As gmd_Code
        Dim ContactoMetadatos As MD_Contact
        Dim FechaMetadatos As gco_Date


        ' Each ReDim (0) makes a one-element array, because the serializable types model ISO
        ' elements as arrays even when only one occurrence is written.
        ReDim Idioma(0)
        ReDim CharSet(0)
        Idioma(0) = New Language
        Idioma(0).CharacterString = "Spanish"
        CharSet(0) = New gmd_Code
        CharSet(0).Value = "UTF-8"
        CharSet(0).codeListValue = "utf8"
        ' The creation date is computed once, here, so every record written by this constructor
        ' carries the same creation date.
        ReDim FechaCreacion(0)
        FechaCreacion(0) = New CI_Date
        FechaCreacion(0).ddate = New gco_Date
        ' The date is written as year-month-day with the invariant culture, so the text is the same
        ' in every locale.
        FechaCreacion(0).ddate.Date = Date.Now.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
        ' A one-element array literal built in place; its element is then filled through index 0.
        FechaCreacion(0).dateType = {New gmd_Code}
        FechaCreacion(0).dateType(0).Value = "creation"
        FechaCreacion(0).dateType(0).codeListValue = "creation"
        ReDim palabraRole(0)
        palabraRole(0) = New gmd_Code
        palabraRole(0).Value = "publisher"
        palabraRole(0).codeListValue = "publisher"

        ' The contact fields are set to empty strings rather than left as Nothing. XmlSerializer
        ' omits null members by default, so this way each element appears in the output, empty.
        ReDim contacto(0)
        contacto(0) = New CI_Contact
        With contacto(0)
            .phone = {New CI_ContactPhone}
            .phone(0).voice = {New gco_CharacterString}
            .phone(0).voice(0).CharacterString = ""
            .phone(0).facsimile = {New gco_CharacterString}
            .phone(0).facsimile(0).CharacterString = ""
            .address = {New CI_ContactAddress}
            .address(0).deliveryPoint = {New gco_CharacterString}
            .address(0).deliveryPoint(0).CharacterString = ""
            .address(0).country = {New gco_CharacterString}
            .address(0).country(0).CharacterString = ""
            .address(0).city = {New gco_CharacterString}
            .address(0).city(0).CharacterString = ""
            .address(0).administrativeArea = {New gco_CharacterString}
            .address(0).administrativeArea(0).CharacterString = ""
            .address(0).postalCode = {New gco_CharacterString}
            .address(0).postalCode(0).CharacterString = ""
            .address(0).electronicMailAddress = {New gco_CharacterString}
            .address(0).electronicMailAddress(0).CharacterString = ""
        End With
        ' A single responsible party object is referenced by the citation, by pointOfContact and
        ' by the metadata contact of every record. Changing it here changes all of them.
        rsp = New CI_ResponsibleParty
        With rsp
            .individualName = New gco_CharacterString
            ' Environment.UserName is the account running the program. It is used both as the
            ' person and as the organisation name.
            .individualName.CharacterString = Environment.UserName.ToString
            .organisationName = New gco_CharacterString
            .organisationName.CharacterString = Environment.UserName.ToString
            .positionName = New gco_CharacterString
            .positionName.CharacterString = "Responsable"
            .role = palabraRole
            .contactInfo = contacto
        End With


        ' Four keyword groups follow, each holding one fixed word and its ISO keyword type. Región
        ' and País are typed place, Riesgo theme and Planeación discipline.
        Dim keyword_reg As gco_CharacterString
        keyword_reg = New gco_CharacterString
        keyword_reg.CharacterString = "Región"
        Dim keyword_reg_type As gmd_Code
        keyword_reg_type = New gmd_Code
        keyword_reg_type.codeListValue = "place"
        keyword_reg_type.Value = "place"
        Dim keywords_reg As MD_Keywords
        keywords_reg = New MD_Keywords
        keywords_reg.keyword = {keyword_reg}
        keywords_reg.type = {keyword_reg_type}

        Dim keyword_pais As gco_CharacterString
        keyword_pais = New gco_CharacterString
        keyword_pais.CharacterString = "País"
        Dim keyword_pais_type As gmd_Code
        keyword_pais_type = New gmd_Code
        keyword_pais_type.codeListValue = "place"
        keyword_pais_type.Value = "place"
        Dim keywords_pais As MD_Keywords
        keywords_pais = New MD_Keywords
        keywords_pais.keyword = {keyword_pais}
        keywords_pais.type = {keyword_pais_type}

        Dim keyword_riesgo As gco_CharacterString
        keyword_riesgo = New gco_CharacterString
        keyword_riesgo.CharacterString = "Riesgo"
        Dim keyword_riesgo_type As gmd_Code
        keyword_riesgo_type = New gmd_Code
        keyword_riesgo_type.codeListValue = "theme"
        keyword_riesgo_type.Value = "theme"
        Dim keywords_riesgo As MD_Keywords
        keywords_riesgo = New MD_Keywords
        keywords_riesgo.keyword = {keyword_riesgo}
        keywords_riesgo.type = {keyword_riesgo_type}

        Dim keyword_uda As gco_CharacterString
        keyword_uda = New gco_CharacterString
        keyword_uda.CharacterString = "Planeación"
        Dim keyword_uda_type As gmd_Code
        keyword_uda_type = New gmd_Code
        keyword_uda_type.codeListValue = "discipline"
        keyword_uda_type.Value = "discipline"
        Dim keywords_uda As MD_Keywords
        keywords_uda = New MD_Keywords
        keywords_uda.keyword = {keyword_uda}
        keywords_uda.type = {keyword_uda_type}


        ' ReDim (3) gives four slots, 0 to 3, in the order region, country, risk, planning. Each
        ' list wraps exactly one keyword group.
        ReDim Keywords(3)
        Keywords(0) = New MD_KeyWords_List
        Keywords(0).MD_Keywords = {keywords_reg}
        Keywords(1) = New MD_KeyWords_List
        Keywords(1).MD_Keywords = {keywords_pais}
        Keywords(2) = New MD_KeyWords_List
        Keywords(2).MD_Keywords = {keywords_riesgo}
        Keywords(3) = New MD_KeyWords_List
        Keywords(3).MD_Keywords = {keywords_uda}


        Dim ReferenceSystem As MD_ReferenceSystemInfo
        Dim ReferenceName As gco_CharacterString_NF
        ReferenceSystem = New MD_ReferenceSystemInfo
        ReferenceName = New gco_CharacterString_NF
        ReferenceName.CharacterString = "EPSG:4326 - WGS84"

        ' The single name is nested inside three one-element array literals to match the jagged
        ' array type of the property. The same ReferenceSystem instance goes into every record.
        ReferenceSystem.MD_ReferenceSystem = {({({ReferenceName})})}


        Dim nArchivos As Integer
        Dim Salida As String
        Dim PalabraClave As String

        ' Map indexes start at 1, so MapasRiesgo is read from 1 up to NumArchivosRiesgo inclusive.
        For nArchivos = 1 To cpr.NumArchivosRiesgo
            Dim dataId As MD_IdentificationInfo
            Dim shp As Shape
            _Metadatos_ISO19115 = New MD_Metadata
            shp = New Shape

            ' A map that OpenRead cannot read is skipped silently: nothing is logged and no XML is
            ' produced for it.
            If shp.OpenRead(cpr.MapasRiesgo(nArchivos)) Then


                _Metadatos_ISO19115.metadataStandardName = New gco_CharacterString
                _Metadatos_ISO19115.metadataStandardName.CharacterString = "ISO 19115 Geographic information - Metadata"
                _Metadatos_ISO19115.metadataStandardVersion = New gco_CharacterString
                _Metadatos_ISO19115.metadataStandardVersion.CharacterString = "2003"
                _Metadatos_ISO19115.fileIdentifier = New gco_CharacterString
                ' The identifier is whatever FileName the opened shape reports, so it matches the
                ' base of the output file name.
                _Metadatos_ISO19115.fileIdentifier.CharacterString = shp.FileName
                _Metadatos_ISO19115.language = Idioma
                _Metadatos_ISO19115.characterSet = New MD_CharacterSet
                _Metadatos_ISO19115.characterSet.MD_CharacterSetCode = CharSet

                Dim cita As CI_Citation
                cita = New CI_Citation
                ReDim cita.citedResponsibleParty(0)
                cita.citedResponsibleParty(0) = New CI_citedResponsibleParty
                ReDim cita.citedResponsibleParty(0).CI_ResponsibleParty(0)
                cita.citedResponsibleParty(0).CI_ResponsibleParty(0) = rsp
                cita.date = FechaCreacion
                cita.edition = New gco_CharacterString
                cita.edition.CharacterString = "1.0"
                cita.title = New gco_CharacterString
                cita.title.CharacterString = "Evaluación de Riesgo"

                ' The abstract is rebuilt on every pass, but nothing in it depends on the current
                ' map, so every record gets the same abstract text.
                PalabraClave = vbNewLine
                PalabraClave = PalabraClave & "Archivo de análisis de riesgo obtenido mediante el uso de CAPRA-GIS" & vbNewLine
                PalabraClave = PalabraClave & "Tipo de análisis: " & cpr.mvarTipoAnalisis & vbNewLine & vbNewLine
                PalabraClave = PalabraClave & vbNewLine & "los archivos empleados se listan en la información suplementaria" & vbNewLine & vbNewLine

                For nTemporalidad = 1 To cpr.NumTemporalidades
                    PalabraClave = PalabraClave & "Temporalidad " & nTemporalidad & vbNewLine
                    ' {0,-64} left-aligns and pads to 64 characters. "Archivo" (7 characters) is
                    ' followed by 57 spaces. Longer values are not cut, so a file name over 64
                    ' characters pushes the hazard column right.
                    PalabraClave = PalabraClave & String.Format("{0,-64}", "Archivo") & String.Format("{0,-20}", "Amenaza") & vbNewLine
                    For na = 1 To cpr.NumAmenazas
                        ' Temporalidades is indexed hazard first, then temporality. A hazard is
                        ' listed under a temporality only if it is flagged for it and also active.
                        ' VB's And evaluates both sides.
                        If cpr.Temporalidades(na)(nTemporalidad) And cpr.Peligro(na).Active Then
                            PalabraClave = PalabraClave & String.Format("{0,-64}", Path.GetFileName(cpr.Peligro(na).FileName)) _
                                              & String.Format("{0,-20}", cpr.Peligro(na).HazardType) & vbNewLine
                        End If
                    Next
                    ' PadRight(100, "-"c) on a one-character string yields exactly 100 dashes.
                    ' That is wider than the 84 characters of the two columns above.
                    PalabraClave = PalabraClave & "-".PadRight(100, "-"c) & vbNewLine & vbNewLine
                Next
                ' Salida becomes the supplemental information. Like the abstract, its content is
                ' the same for every map.
                Salida = vbNewLine
                Salida = Salida & String.Format("{0,-64}", "Exposición") & String.Format("{0,-20}", "NRegistros") & String.Format("{0,-20}", "NCampos") & vbNewLine
                Salida = Salida & "=".PadRight(100, "="c) & vbNewLine
                ' Exposure files are reopened on every pass over the maps. Files that fail to open
                ' are left out of the table without any notice.
                For na = 1 To cpr.NumArchivosExpo
                    Dim archShp As Shape
                    archShp = New Shape
                    If archShp.OpenRead(cpr.Exposicion(na)) Then
                        Salida = Salida & String.Format("{0,-64}", Path.GetFileName(archShp.FileName)) & String.Format("{0,-20}", archShp.NumRecords) & String.Format("{0,-20}", archShp.NumCampos) & vbNewLine
                    End If
                Next
                Salida = Salida & "-".PadRight(100, "-"c) & vbNewLine & vbNewLine

                ' metadatos de amenaza
                Salida = Salida & String.Format("{0,-64}", "Archivo") & String.Format("{0,-20}", "Amenaza") & String.Format("{0,-20}", "Escenarios") & String.Format("{0,-20}", "Organización") & vbNewLine
                Salida = Salida & "=".PadRight(100, "="c) & vbNewLine
                ' Unlike the abstract, this section lists every hazard from 1 to NumAmenazas,
                ' whether active or not. After the row it adds each hazard's free-text constraints
                ' and abstract.
                For na = 1 To cpr.NumAmenazas

                    Salida = Salida & String.Format("{0,-64}", Path.GetFileName(cpr.Peligro(na).FileName)) _
                                    & String.Format("{0,-20}", cpr.Peligro(na).HazardType) _
                                    & String.Format("{0,-20}", cpr.Peligro(na).NumScenarios) _
                                    & String.Format("{0,-20}", cpr.Peligro(na).Metadata.Organization) & vbNewLine & vbNewLine
                    Salida = Salida & "AccessConstrains:" & vbNewLine & cpr.Peligro(na).Metadata.AccessConstrains & vbNewLine & vbNewLine
                    Salida = Salida & "UseConstrains:" & vbNewLine & cpr.Peligro(na).Metadata.UseConstrains & vbNewLine & vbNewLine
                    Salida = Salida & "Abstract:" & vbNewLine & cpr.Peligro(na).Metadata.Abstract & vbNewLine & vbNewLine
                    Salida = Salida & "-".PadRight(100, "-"c) & vbNewLine & vbNewLine

                Next
                ' para la visualización en el arcgis


                Dim ConstraintsAmenaza As MD_LegalConstraints
                ' The record's legal constraints are fixed: both access and use are coded
                ' "restricted". The hazards' own constraint texts appear only as free text in
                ' Salida.
                Dim ConstraintsAmenaza1 As gmd_Code
                Dim ConstraintsAmenaza2 As gmd_Code
                ConstraintsAmenaza = New MD_LegalConstraints
                ConstraintsAmenaza1 = New gmd_Code
                ConstraintsAmenaza2 = New gmd_Code
                ConstraintsAmenaza1.Value = "restricted"
                ConstraintsAmenaza1.codeListValue = "restricted"
                ConstraintsAmenaza2.Value = "restricted"
                ConstraintsAmenaza2.codeListValue = "restricted"
                ConstraintsAmenaza.accessConstraints = {ConstraintsAmenaza1}
                ConstraintsAmenaza.useConstraints = {ConstraintsAmenaza2}
                ConstraintsAmenaza.otherConstraints = New gco_StringNil
                ConstraintsAmenaza.otherConstraints.CharacterString = "Definir o especificar otras restricciones"


                dataId = New MD_IdentificationInfo
                ' One identification block per record ties together the shared language, charset,
                ' citation, contact and keywords with the per-map extent and the composed texts.
                dataId.MD_DataIdentification = {New MD_DataIdentification}
                With dataId.MD_DataIdentification(0)
                    .language = Idioma
                    .characterSet = New MD_CharacterSet
                    .characterSet.MD_CharacterSetCode = CharSet

                    .citation = {cita}
                    .abstract = New gco_CharacterString
                    .abstract.CharacterString = PalabraClave

                    .pointOfContact = {rsp}

                    .extent = {New EX_Extent}
                    .extent(0).geographicElement = {New EX_GeographicBoundingBox}
                    .purpose = New gco_CharacterString
                    ' The purpose comes straight from the project. Nothing here checks it for
                    ' Nothing or empty.
                    .purpose.CharacterString = cpr.mvarProposito

                    ' The bounds are written as they come from the shape, with no reprojection.
                    ' They are taken as longitude and latitude because the record declares
                    ' EPSG:4326. ToString uses the invariant culture, so the decimal separator
                    ' is always a point.
                    With .extent(0).geographicElement(0)
                        .eastBoundLongitude = New gco_Decimal
                        .eastBoundLongitude.Decimal = shp.Bounds.Xmax.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        .westBoundLongitude = New gco_Decimal
                        .westBoundLongitude.Decimal = shp.Bounds.Xmin.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        .northBoundLatitude = New gco_Decimal
                        .northBoundLatitude.Decimal = shp.Bounds.Ymax.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        .southBoundLatitude = New gco_Decimal
                        .southBoundLatitude.Decimal = shp.Bounds.Ymin.ToString(System.Globalization.CultureInfo.InvariantCulture)

                    End With

                    ' The same keyword array instance is attached to every record.
                    .descriptiveKeywords = Keywords
                    .supplementalInformation = New gco_CharacterString
                    .supplementalInformation.CharacterString = Salida
                    .resourceConstraints = {ConstraintsAmenaza}
                End With

                ' Items gets four slots, filled in the order contact, date stamp, reference
                ' system, identification. The serializer writes array members in this order.
                ReDim _Metadatos_ISO19115.Items(3)
                With _Metadatos_ISO19115
                    ContactoMetadatos = New MD_Contact
                    ContactoMetadatos.CI_ResponsibleParty = rsp
                    FechaMetadatos = New gco_Date
                    ' The date stamp is taken again on each pass. A run crossing midnight can
                    ' therefore stamp a later date than the shared creation date.
                    FechaMetadatos.Date = Date.Now.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                    .Items(0) = ContactoMetadatos
                    .Items(1) = FechaMetadatos
                    .Items(2) = ReferenceSystem
                    .Items(3) = dataId
                End With


                ' This runs only when OpenRead succeeded, so a map that fails to open gets no
                ' file. The name swaps the extension, so
                ' "C:\p\mapa.shp" gives "C:\p\mapa.xml".
                writeXML(Path.ChangeExtension(shp.FileName, "xml"))
            End If
        Next
    End Sub

    'Escribe el archivo con la información de metadatos.
    Public Sub writeXML(ByVal filename As String)
        Try
            Dim s As System.Xml.Serialization.XmlSerializer
            Dim w As System.IO.StreamWriter
            ' A fresh namespace collection is created on every call, so repeated calls do not pile
            ' up prefixes. The four prefixes map to the ISO and GML namespaces used by the
            ' serialized types.
            _Metadatos_ISO19115.xmlns = New XmlSerializerNamespaces()
            _Metadatos_ISO19115.xmlns.Add("gco", "http://www.isotc211.org/2005/gco")
            _Metadatos_ISO19115.xmlns.Add("gmd", "http://www.isotc211.org/2005/gmd")
            _Metadatos_ISO19115.xmlns.Add("gml", "http://www.opengis.net/gml")
            _Metadatos_ISO19115.xmlns.Add("gts", "http://www.isotc211.org/2005/gts")
            s = New System.Xml.Serialization.XmlSerializer(GetType(MD_Metadata))
            ' Passing False means an existing file is overwritten, not appended to. Encoding.UTF8
            ' matches the utf8 character set declared inside the record.
            w = New System.IO.StreamWriter(filename, False, System.Text.Encoding.UTF8)
            s.Serialize(w, _Metadatos_ISO19115)
            w.Close()
        Catch ex As System.Exception
            ' Any failure, such as a bad path, a locked file or a serialization error, goes only
            ' to debug output. The caller gets no exception and no return value.
            System.Diagnostics.Debug.Print(ex.Message)
        End Try
    End Sub
End Class
