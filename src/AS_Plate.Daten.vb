' Reorients a plate's geometry to a new coordinate system and flattens the plate into flat record
' arrays for export and for saving. RotateDirection turns the outline and its holes, then rebuilds
' tessellation from two clip polygons. GetAS_DataCount sizes a buffer, and GetAS_Data or
' GetSave_Data fills it with three header records followed by the outline and feature records.
' SaveAS_Data and Save_Data call that pair in order, write their own fixed header block into the
' caller's array and then copy the buffered records after it, skipping the buffer's own three
' headers.
Imports Tao.OpenGl
Imports CyviNor.Mathe
Imports CyviNor.Helper
Imports CyviNor.AS_Panel

Partial Public Class AS_Plate
    Inherits AS_Object3D

#Region "Öffentliche Variablen"

#End Region

#Region "Private Variablen"

#End Region

    ''' <summary>
    ''' Returns False and changes nothing when there is no outline or it has fewer than three
    ''' vertices; otherwise it rotates the outline and the hole outlines and rebuilds the
    ''' tessellation. It returns True on that path.
    ''' </summary>
    Public Function RotateDirection(ByVal pNewKoordinaten As AS_ExportKoordinatenSystem,
                               ByVal pPolygonClipOben As AS_PolygonClip,
                               ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean
        ' A polygon needs at least three vertices, so a shorter outline counts as having no plate
        ' geometry.
        If _Umriss Is Nothing OrElse _Umriss.Count < 3 Then Return False

        Dim i As Integer = 0
        Dim Bohrung As AS_Bohrung
        Dim Fraesung As AS_FraesLinie
        Dim UmrissHoles As AS_Hole
        Dim PolyLine As AS_BisetPolyline
        Dim Polytasche As AS_PolyTasche
        Dim RechteckTasche As AS_RechteckTasche
        Dim Saegeschnitt As AS_SaegeSchnitt

        Dim StepIndex As Integer = 0

        '----------------------------------------------------
        'Neuen Koordinden System aufbauen
        '----------------------------------------------------
        Dim Angle1 As Double = TransformBy(New AS_Point3d(0, 0, 0),
                                   New AS_Vector3d(
                                        Koordinaten.VektorX.X,
                                        Koordinaten.VektorX.Y,
                                        Koordinaten.VektorX.Z),
                                   New AS_Point3d(
                                        pNewKoordinaten.VektorX_X,
                                        pNewKoordinaten.VektorX_Y,
                                        pNewKoordinaten.VektorX_Z))
        ' Angle1 above and Angle2 here both call TransformBy from the world origin, with the
        ' current X axis and the current Y axis respectively, against the point made from the
        ' X-vector components of pNewKoordinaten; both angles are then passed together to
        ' RotateVertexes.
        Dim Angle2 As Double = TransformBy(New AS_Point3d(0, 0, 0),
                                   New AS_Vector3d(
                                        Koordinaten.VektorY.X,
                                        Koordinaten.VektorY.Y,
                                        Koordinaten.VektorY.Z),
                                   New AS_Point3d(
                                        pNewKoordinaten.VektorX_X,
                                        pNewKoordinaten.VektorX_Y,
                                        pNewKoordinaten.VektorX_Z))

        i = 0

        'Begrenzung Drehen
        PolyLine = _Umriss
        ' The vertices are rotated first, Createpolyline then runs on the rotated vertices, and
        ' only after that is the tilt state worked out, so SetIsGeneigt sees the new positions.
        PolyLine.RotateVertexes(Angle1, Angle2, False)
        PolyLine.Createpolyline(False, False)
        ' _IsGeneigt and _NeigungsLines3d are handed over together with the freshly rotated
        ' outline.
        SetIsGeneigt(_Umriss, _IsGeneigt, _NeigungsLines3d)

        'Umriss Löcher drehen
        StepIndex = 20
        ' Each hole outline gets the same Angle1/Angle2 pair as the outer outline, so holes keep
        ' their position relative to it.
        For i = 0 To _UmrissHoles.Count - 1
            UmrissHoles = _UmrissHoles(i)
            PolyLine = UmrissHoles.Umriss
            PolyLine.RotateVertexes(Angle1, Angle2, False)
            PolyLine.Createpolyline(False, False)
            SetIsGeneigt(_Umriss, _IsGeneigt, _NeigungsLines3d)
        Next

        'Polytaschen
        StepIndex = 30
        For i = 0 To _Polytaschen.Count - 1
            Polytasche = _Polytaschen.Item(i)
        Next

        'Fraesungen
        StepIndex = 40
        For i = 0 To _Fraesungen.Count - 1
            Fraesung = _Fraesungen.Item(i)
        Next

        'RechteckTaschen
        For i = 0 To _RechteckTaschen.Count - 1
            RechteckTasche = _RechteckTaschen.Item(i)
        Next

        'Bohrungen
        For i = 0 To _Bohrungen.Count - 1
            Bohrung = _Bohrungen.Item(i)
        Next

        'Schnittlinien
        For i = 0 To _Saegeschnitte.Count - 1
            Saegeschnitt = _Saegeschnitte.Item(i)
        Next

        ' Tessellation is rebuilt only after all rotation steps, using the upper and lower clip
        ' polygons supplied by the caller.
        UpdateTessilation(pPolygonClipOben, pPolygonClipUnten)
        Return True
    End Function

    ''' <summary>
    ''' Fills the property block and returns the coordinate system. The result is boxed as Object:
    ''' True when a coordinate system exists and the outline has more than two vertices, otherwise
    ''' False. The array parameters are not written here.
    ''' </summary>
    Public Function GetData(ByRef pProp As AS_ExportObjectProperties, pDescription As String, ByRef pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pUmriss() As AS_Panel.AS_ExportBisetKnot, ByRef pPolyTaschen() As AS_Panel.AS_ExportBisetKnot, ByRef pPolyTaschenData() As AS_Panel.AS_ExportBisetKnot, ByRef pRechteckTaschen() As AS_Panel.AS_ExportBisetKnot, ByRef pSaegeschnitte() As AS_Panel.AS_ExportBisetKnot, pBohrungen() As AS_Panel.AS_ExportBisetKnot) As Object

        ' This runs before the validity check, so pProp is filled even when the function returns
        ' False.
        GetPropertiesEx(pProp, pDescription)

        ' pKoordinaten is assigned only on this branch; on False the caller's value is left as it
        ' was.
        If Koordinaten IsNot Nothing AndAlso _Umriss.Count > 2 Then
            pKoordinaten = Koordinaten.GetKoordinaten
            Return True
        End If

        Dim a = _Umriss.Count
        Return False

    End Function

    ''' <summary>
    ''' Computes how many records GetAS_Data and GetSave_Data need: 0 for a missing or degenerate
    ''' outline, else 3 + outline vertices + hole vertices + pocket and milling polyline vertices +
    ''' 2 per pocket, milling, rectangular pocket, bore and saw cut. Example: a 4-vertex outline,
    ''' one 4-vertex hole and two bores give 3 + 4 + 4 + 2*2 = 15.
    ''' </summary>
    Public Function GetAS_DataCount() As Integer
        If _Umriss Is Nothing OrElse _Umriss.Count < 3 Then Return 0

        Dim Fraesung As AS_FraesLinie
        Dim UmrissHoles As AS_Hole
        Dim PolyLine As AS_BisetPolyline
        Dim Polytasche As AS_PolyTasche
        Dim i, I2 As Integer

        ' Three slots are reserved for the header records with kenn 1, 2 and 3.
        Dim Count As Integer = 3
        'Begrenzung
        Count += _Umriss.Count
        'Umriss Löcher 
        For I2 = 0 To _UmrissHoles.Count - 1
            UmrissHoles = _UmrissHoles(I2)
            PolyLine = UmrissHoles.Umriss
            Count += PolyLine.Count
        Next

        'Polytaschen
        For i = 0 To _Polytaschen.Count - 1
            Polytasche = _Polytaschen.Item(i)
            Count += Polytasche.Polyline.Count
        Next

        'Fraesungen
        For i = 0 To _Fraesungen.Count - 1
            Fraesung = _Fraesungen.Item(i)
            Count += Fraesung.Polyline.Count
        Next

        ' Every feature in the five collections adds two slots, whether or not it also has a
        ' polyline.
        Count += _Polytaschen.Count * 2
        Count += _Fraesungen.Count * 2
        Count += _RechteckTaschen.Count * 2
        Count += _Bohrungen.Count * 2
        Count += _Saegeschnitte.Count * 2

        Return Count
    End Function

    ''' <summary>
    ''' Writes the plate into pData as export records, pre-incrementing pDataIndex before each one,
    ''' so passing -1 puts the first header at index 0. It returns False before writing anything
    ''' when the outline has fewer than three vertices.
    ''' </summary>
    Public Function GetAS_Data(ByRef pDataIndex As Integer, pDescription As String, ByRef pData() As AS_ExportData) As Boolean
        Dim Bohrung As AS_Bohrung
        Dim Fraesung As AS_FraesLinie
        Dim UmrissHoles As AS_Hole
        Dim PolyLine As AS_BisetPolyline
        Dim Polytasche As AS_PolyTasche
        Dim RechteckTasche As AS_RechteckTasche
        Dim Saegeschnitt As AS_SaegeSchnitt
        Dim I2 As Integer
        Dim i As Integer
        pDescription = Description

        If _Umriss Is Nothing OrElse _Umriss.Count < 3 Then Return False

        Dim Count As Integer = 0

        'Hauptdaten
        pDataIndex += 1
        ' Header record 1 holds the origin in w1/h1/t1 and the X axis in w2/h2/t2, the thickness
        ' in wnkl_sp, and display attributes read from the model-space entity with this ID.
        pData(pDataIndex).kenn_sp = 1
        pData(pDataIndex).w1_sp = Koordinaten.Origin.X
        pData(pDataIndex).h1_sp = Koordinaten.Origin.Y
        pData(pDataIndex).t1_sp = Koordinaten.Origin.Z
        pData(pDataIndex).w2_sp = Koordinaten.VektorX.X
        pData(pDataIndex).h2_sp = Koordinaten.VektorX.Y
        pData(pDataIndex).t2_sp = Koordinaten.VektorX.Z
        pData(pDataIndex).wnkl_sp = _Staerke
        ' CInt on a Visual Basic Boolean yields -1 for True and 0 for False, so this field holds
        ' -1 or 0.
        pData(pDataIndex).sicht_sp = CInt(AS_ModelSpace.Entities(ID).IsVisible)
        pData(pDataIndex).nr1_spnr_sp = AS_ModelSpace.Entities(ID).LineWidth
        pData(pDataIndex).layer_sp = AS_ModelSpace.Entities(ID).LineQbColor
        pData(pDataIndex).st_art_sp = PosNr
        pData(pDataIndex).farb_sp = AS_ModelSpace.Entities(ID).Geschoss

        pDataIndex += 1
        ' Header record 2 holds the Y axis in w1/h1/t1 and the Z axis in w2/h2/t2. Together with
        ' record 1 this gives the full coordinate frame.
        pData(pDataIndex).kenn_sp = 2
        pData(pDataIndex).w1_sp = Koordinaten.VektorY.X
        pData(pDataIndex).h1_sp = Koordinaten.VektorY.Y
        pData(pDataIndex).t1_sp = Koordinaten.VektorY.Z
        pData(pDataIndex).w2_sp = Koordinaten.VektorZ.X
        pData(pDataIndex).h2_sp = Koordinaten.VektorZ.Y
        pData(pDataIndex).t2_sp = Koordinaten.VektorZ.Z
        pData(pDataIndex).sicht_sp = CInt(IsVisDim)
        pData(pDataIndex).nr1_spnr_sp = CInt(IsVisDim2)
        pData(pDataIndex).layer_sp = CInt(IsVisPosNr)
        pData(pDataIndex).st_art_sp = BaugruppeNr
        pData(pDataIndex).farb_sp = AS_ModelSpace.Entities(ID).Layer

        pDataIndex += 1
        ' Header record 3 carries only the assembly-number visibility flag.
        pData(pDataIndex).kenn_sp = 3
        pData(pDataIndex).sicht_sp = CInt(IsVisBaugruppeNr)


        '--------------------------------------------------
        'Polygon Umriss
        '--------------------------------------------------
        Count = 10
        ' Count is set to a group code before each group: 10 for the outline, 20 for holes, 30 for
        ' pocket polylines and 40 for milling polylines. The polyline writer receives it along
        ' with the running index.
        _Umriss.GetASData(pDataIndex, Count, pData)

        '--------------------------------------------------
        'Polygon Karten
        '--------------------------------------------------

        'Umriss Löcher 
        Count = 20
        For I2 = 0 To _UmrissHoles.Count - 1
            UmrissHoles = _UmrissHoles(I2)
            PolyLine = UmrissHoles.Umriss
            ' All hole outlines share group code 20 and follow one another directly after the
            ' outer outline records.
            PolyLine.GetASData(pDataIndex, Count, pData)
        Next

        '--------------------------------------------------
        'Polygon Taschen
        '--------------------------------------------------
        Count = 30
        For i = 0 To _Polytaschen.Count - 1
            Polytasche = _Polytaschen.Item(i)
            ' Each pocket is written as a record from the pocket itself with code 29, followed by
            ' its polyline with code 30. The pairs follow one another in list order.
            Polytasche.GetData(pDataIndex, 29, pData)
            Polytasche.Polyline.GetASData(pDataIndex, Count, pData)
        Next


        '--------------------------------------------------
        'Polygon Fraesungen
        '--------------------------------------------------
        Count = 40
        For i = 0 To _Fraesungen.Count - 1
            Fraesung = _Fraesungen.Item(i)
            ' Millings follow the same pattern as pockets: own data with code 39, then the path
            ' polyline with code 40.
            Fraesung.GetData(pDataIndex, 39, pData)
            Fraesung.Polyline.GetASData(pDataIndex, Count, pData)
        Next
        '--------------------------------------------------
        'RechteckTaschen
        '--------------------------------------------------
        For i = 0 To _RechteckTaschen.Count - 1
            RechteckTasche = _RechteckTaschen.Item(i)
            ' Rectangular pockets have no polyline here and write only their own data with code
            ' 50.
            RechteckTasche.GetData(pDataIndex, 50, pData)
        Next

        '--------------------------------------------------
        'Bohrungen
        '--------------------------------------------------
        For i = 0 To _Bohrungen.Count - 1
            Bohrung = _Bohrungen.Item(i)
            ' Bores write only their own data with code 60.
            Bohrung.GetData(pDataIndex, 60, pData)
        Next

        '--------------------------------------------------
        'Schnittlinien
        '--------------------------------------------------
        For i = 0 To _Saegeschnitte.Count - 1
            Saegeschnitt = _Saegeschnitte.Item(i)
            ' Saw cuts write only their own data with code 70; they are the last group, so the
            ' buffer ends with them.
            Saegeschnitt.GetData(pDataIndex, 70, pData)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Save-format counterpart of GetAS_Data: same order and group codes, but it writes AS_SaveData
    ''' records and calls the GetSaveData writers. pDataCount is stored in the third header.
    ''' </summary>
    Public Function GetSave_Data(ByRef pDataIndex As Integer, ByRef pDataCount As Integer, pDescription As String, ByRef pData() As AS_SaveData) As Boolean
        Dim Bohrung As AS_Bohrung
        Dim Fraesung As AS_FraesLinie
        Dim UmrissHoles As AS_Hole
        Dim PolyLine As AS_BisetPolyline
        Dim Polytasche As AS_PolyTasche
        Dim RechteckTasche As AS_RechteckTasche
        Dim Saegeschnitt As AS_SaegeSchnitt
        Dim I2 As Integer
        Dim i As Integer
        pDescription = Description

        If _Umriss Is Nothing OrElse _Umriss.Count < 3 Then Return False

        Dim Count As Integer = 0

        'Hauptdaten
        pDataIndex += 1
        ' The first header uses Kenn 113 here, where the export variant uses 1.
        pData(pDataIndex).Kenn = 113
        pData(pDataIndex).X1 = Koordinaten.Origin.X
        pData(pDataIndex).Y1 = Koordinaten.Origin.Y
        pData(pDataIndex).Z1 = Koordinaten.Origin.Z
        pData(pDataIndex).X2 = Koordinaten.VektorX.X
        pData(pDataIndex).Y2 = Koordinaten.VektorX.Y
        pData(pDataIndex).Z2 = Koordinaten.VektorX.Z
        pData(pDataIndex).Wnkl = _Staerke
        pData(pDataIndex).Sicht = CInt(AS_ModelSpace.Entities(ID).IsVisible)
        pData(pDataIndex).Nr1_spnr = AS_ModelSpace.Entities(ID).LineWidth
        pData(pDataIndex).Layer = AS_ModelSpace.Entities(ID).LineQbColor
        pData(pDataIndex).St_art = PosNr
        pData(pDataIndex).Farb = AS_ModelSpace.Entities(ID).Geschoss

        pDataIndex += 1
        pData(pDataIndex).Kenn = 2
        pData(pDataIndex).X1 = Koordinaten.VektorY.X
        pData(pDataIndex).Y1 = Koordinaten.VektorY.Y
        pData(pDataIndex).Z1 = Koordinaten.VektorY.Z
        pData(pDataIndex).X2 = Koordinaten.VektorZ.X
        pData(pDataIndex).Y2 = Koordinaten.VektorZ.Y
        pData(pDataIndex).Z2 = Koordinaten.VektorZ.Z
        pData(pDataIndex).Sicht = CInt(IsVisDim)
        pData(pDataIndex).Nr1_spnr = CInt(IsVisDim2)
        pData(pDataIndex).Layer = CInt(IsVisPosNr)
        pData(pDataIndex).St_art = BaugruppeNr
        pData(pDataIndex).Farb = AS_ModelSpace.Entities(ID).Layer

        pDataIndex += 1
        pData(pDataIndex).Kenn = 3
        pData(pDataIndex).Sicht = CInt(IsVisBaugruppeNr)
        ' The third header additionally stores pDataCount, the texture index, the RGBA colour
        ' split across Farb/Layer/St_art/X1, and the CNC type in Y1.
        pData(pDataIndex).Nr1_spnr = pDataCount
        pData(pDataIndex).Nr11 = TextureIndex
        pData(pDataIndex).Farb = Red
        pData(pDataIndex).Layer = Green
        pData(pDataIndex).St_art = Blue
        pData(pDataIndex).X1 = Alpha
        pData(pDataIndex).Y1 = CncTyp


        '--------------------------------------------------
        'Polygon Umriss
        '--------------------------------------------------
        Count = 10
        ' The group codes 10/20/29-30/39-40/50/60/70 match GetAS_Data, so both buffers have the
        ' same layout after the headers.
        _Umriss.GetSaveData(pDataIndex, Count, pData)

        '--------------------------------------------------
        'Polygon Karten
        '--------------------------------------------------

        'Umriss Löcher 
        Count = 20
        For I2 = 0 To _UmrissHoles.Count - 1
            UmrissHoles = _UmrissHoles(I2)
            PolyLine = UmrissHoles.Umriss
            PolyLine.GetSaveData(pDataIndex, Count, pData)
        Next

        '--------------------------------------------------
        'Polygon Taschen
        '--------------------------------------------------
        Count = 30
        For i = 0 To _Polytaschen.Count - 1
            Polytasche = _Polytaschen.Item(i)
            Polytasche.GetSaveData(pDataIndex, 29, pData)
            Polytasche.Polyline.GetSaveData(pDataIndex, Count, pData)
        Next


        '--------------------------------------------------
        'Polygon Fraesungen
        '--------------------------------------------------
        Count = 40
        For i = 0 To _Fraesungen.Count - 1
            Fraesung = _Fraesungen.Item(i)
            Fraesung.GetSaveData(pDataIndex, 39, pData)
            Fraesung.Polyline.GetSaveData(pDataIndex, Count, pData)
        Next
        '--------------------------------------------------
        'RechteckTaschen
        '--------------------------------------------------
        For i = 0 To _RechteckTaschen.Count - 1
            RechteckTasche = _RechteckTaschen.Item(i)
            RechteckTasche.GetSaveData(pDataIndex, 50, pData)
        Next

        '--------------------------------------------------
        'Bohrungen
        '--------------------------------------------------
        For i = 0 To _Bohrungen.Count - 1
            Bohrung = _Bohrungen.Item(i)
            Bohrung.GetSaveData(pDataIndex, 60, pData)
        Next

        '--------------------------------------------------
        'Schnittlinien
        '--------------------------------------------------
        For i = 0 To _Saegeschnitte.Count - 1
            Saegeschnitt = _Saegeschnitte.Item(i)
            Saegeschnitt.GetSaveData(pDataIndex, 70, pData)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Builds the plate in a private buffer sized by GetAS_DataCount and writes a nine-record
    ''' header into pData. It then appends buffer records 3 to ct-1. pData needs room for ct + 6
    ''' records after the incoming pDataIndex.
    ''' </summary>
    Public Function SaveAS_Data(ByRef pDataIndex As Integer, pDescription As String, ByRef pData() As AS_ExportData) As Boolean

        ' Visual Basic array bounds are upper bounds, so ASData(ct) has ct + 1 slots, indices 0 to
        ' ct.
        Dim ct As Integer = GetAS_DataCount()
        Dim ASData(ct) As AS_ExportData

        Dim start As Integer
        Dim i As Integer

        ' The literal -1 is passed to a ByRef parameter, so the buffer is filled from index 0 and
        ' this function keeps no running index. On False, pData and pDataIndex are left untouched.
        If Not GetAS_Data(-1, pDescription, ASData) Then Return False

        '-------------------------------------------------------------
        'ab geht es in die pData 
        '------------------------------------------------------------
        pDataIndex += 1
        ' The header block is three 255 records, one 248, one 247, three 272 and one 280. Each of
        ' them has sicht_sp set to -3.
        pData(pDataIndex).kenn_sp = 255
        pData(pDataIndex).sicht_sp = -3

        pDataIndex += 1
        pData(pDataIndex).kenn_sp = 255
        pData(pDataIndex).sicht_sp = -3

        pDataIndex += 1
        pData(pDataIndex).kenn_sp = 255
        pData(pDataIndex).sicht_sp = -3

        pDataIndex += 1
        pData(pDataIndex).kenn_sp = 248
        pData(pDataIndex).sicht_sp = -3

        pDataIndex += 1
        pData(pDataIndex).kenn_sp = 247
        pData(pDataIndex).sicht_sp = -3

        pDataIndex += 1
        pData(pDataIndex).kenn_sp = 272
        pData(pDataIndex).sicht_sp = -3

        pDataIndex += 1
        pData(pDataIndex).kenn_sp = 272
        pData(pDataIndex).sicht_sp = -3
        ' The second 272 record holds the origin and X axis, the colour, the storey value and the
        ' CNC type. This is a different field layout from header record 1 of the buffer.
        pData(pDataIndex).w1_sp = Koordinaten.Origin.X
        pData(pDataIndex).h1_sp = Koordinaten.Origin.Y
        pData(pDataIndex).t1_sp = Koordinaten.Origin.Z
        pData(pDataIndex).w2_sp = Koordinaten.VektorX.X
        pData(pDataIndex).h2_sp = Koordinaten.VektorX.Y
        pData(pDataIndex).t2_sp = Koordinaten.VektorX.Z
        pData(pDataIndex).farb_sp = AS_ModelSpace.Entities(ID).LineQbColor
        pData(pDataIndex).layer_sp = AS_ModelSpace.Entities(ID).Geschoss
        pData(pDataIndex).st_art_sp = CncTyp

        pDataIndex += 1
        pData(pDataIndex).kenn_sp = 272
        pData(pDataIndex).sicht_sp = -3
        ' The third 272 record holds the texture index in w1_sp and the RGBA components.
        pData(pDataIndex).w1_sp = TextureIndex
        pData(pDataIndex).farb_sp = Red
        pData(pDataIndex).layer_sp = Green
        pData(pDataIndex).st_art_sp = Blue
        pData(pDataIndex).nr1_spnr_sp = Alpha


        pDataIndex += 1
        ' The 280 record holds the Y and Z axes, thickness, line width and layer. It also receives
        ' the record count below.
        pData(pDataIndex).kenn_sp = 280
        pData(pDataIndex).sicht_sp = -3
        pData(pDataIndex).w1_sp = Koordinaten.VektorY.X
        pData(pDataIndex).h1_sp = Koordinaten.VektorY.Y
        pData(pDataIndex).t1_sp = Koordinaten.VektorY.Z
        pData(pDataIndex).w2_sp = Koordinaten.VektorZ.X
        pData(pDataIndex).h2_sp = Koordinaten.VektorZ.Y
        pData(pDataIndex).t2_sp = Koordinaten.VektorZ.Z
        pData(pDataIndex).wnkl_sp = _Staerke
        pData(pDataIndex).st_art_sp = AS_ModelSpace.Entities(ID).LineWidth
        pData(pDataIndex).layer_sp = AS_ModelSpace.Entities(ID).Layer
        ' Here visibility is stored as 1 or 0, not as the -1/0 that CInt produced in the buffer
        ' headers.
        If AS_ModelSpace.Entities(ID).IsVisible Then
            pData(pDataIndex).farb_sp = 1
        Else
            pData(pDataIndex).farb_sp = 0
        End If
        ' ct is the full buffer count including the three skipped headers; the loop below appends
        ' ct - 3 records.
        pData(pDataIndex).nr11_sp = ct

        '----------------------------------------------------------
        'Alle Liniensegmnte von Umriss einsetzen
        '----------------------------------------------------------
        start = pDataIndex
        ' Buffer indices 0 to 2 are the headers from GetAS_Data and are replaced by the block
        ' above, so copying starts at 3. Example: with pDataIndex = -1 on entry, the 280 record
        ' lands at 8 and buffer entry 3 lands at 9.
        For i = 3 To ct - 1
            pDataIndex += 1
            pData(pDataIndex).SchnittIndex = -1
            ' start always trails pDataIndex by one, so start + 1 equals the slot being written.
            pData(pDataIndex).vorig_sp = start + 1

            If i > 3 Then
                ' From the second copied record on, the previous slot's nr11_sp is overwritten. In
                ' the example, slot 9 first gets 10 and then 11 when slot 10 is written, and slot
                ' 10 gets 11.
                pData(start).nr11_sp = pDataIndex + 1
            End If
            pData(pDataIndex).nr11_sp = pDataIndex + 1

            pData(pDataIndex).kenn_sp = ASData(i).kenn_sp
            pData(pDataIndex).w1_sp = ASData(i).w1_sp
            pData(pDataIndex).h1_sp = ASData(i).h1_sp
            pData(pDataIndex).t1_sp = ASData(i).t1_sp
            pData(pDataIndex).w2_sp = ASData(i).w2_sp
            pData(pDataIndex).h2_sp = ASData(i).h2_sp
            pData(pDataIndex).t2_sp = ASData(i).t2_sp
            pData(pDataIndex).wnkl_sp = ASData(i).wnkl_sp
            pData(pDataIndex).sicht_sp = ASData(i).sicht_sp
            pData(pDataIndex).nr1_spnr_sp = ASData(i).nr1_spnr_sp
            pData(pDataIndex).layer_sp = ASData(i).layer_sp
            pData(pDataIndex).st_art_sp = ASData(i).st_art_sp
            pData(pDataIndex).farb_sp = ASData(i).farb_sp
            ' Advancing start here is what keeps the back link and the patch above pointing at the
            ' record just written.
            start = pDataIndex
        Next

        Return True
    End Function

    ''' <summary>
    ''' Save-format counterpart of SaveAS_Data. It uses the same nine-record header, the same skip
    ''' of the three buffer headers and the same linking, but writes AS_SaveData fields.
    ''' </summary>
    Public Function Save_Data(ByRef pDataIndex As Integer, pDescription As String, ByRef pData() As AS_SaveData) As Boolean

        Dim ct As Integer = GetAS_DataCount()
        Dim ASData(ct) As AS_SaveData

        Dim start As Integer
        Dim i As Integer

        ' pDataCount is passed as 0. It only lands in buffer header 3, which the copy loop skips.
        If Not GetSave_Data(-1, 0, pDescription, ASData) Then Return False

        '-------------------------------------------------------------
        'ab geht es in die pData 
        '------------------------------------------------------------
        pDataIndex += 1
        pData(pDataIndex).Kenn = 255
        pData(pDataIndex).Sicht = -3

        pDataIndex += 1
        pData(pDataIndex).Kenn = 255
        pData(pDataIndex).Sicht = -3

        pDataIndex += 1
        pData(pDataIndex).Kenn = 255
        pData(pDataIndex).Sicht = -3

        pDataIndex += 1
        pData(pDataIndex).Kenn = 248
        pData(pDataIndex).Sicht = -3

        pDataIndex += 1
        pData(pDataIndex).Kenn = 247
        pData(pDataIndex).Sicht = -3

        pDataIndex += 1
        pData(pDataIndex).Kenn = 272
        pData(pDataIndex).Sicht = -3

        pDataIndex += 1
        pData(pDataIndex).Kenn = 272
        pData(pDataIndex).Sicht = -3
        pData(pDataIndex).X1 = Koordinaten.Origin.X
        pData(pDataIndex).Y1 = Koordinaten.Origin.Y
        pData(pDataIndex).Z1 = Koordinaten.Origin.Z
        pData(pDataIndex).X2 = Koordinaten.VektorX.X
        pData(pDataIndex).Y2 = Koordinaten.VektorX.Y
        pData(pDataIndex).Z2 = Koordinaten.VektorX.Z
        pData(pDataIndex).Farb = AS_ModelSpace.Entities(ID).LineQbColor
        pData(pDataIndex).Layer = AS_ModelSpace.Entities(ID).Geschoss
        pData(pDataIndex).St_art = CncTyp

        pDataIndex += 1
        pData(pDataIndex).Kenn = 272
        pData(pDataIndex).Sicht = -3
        pData(pDataIndex).X1 = TextureIndex
        pData(pDataIndex).Farb = Red
        pData(pDataIndex).Layer = Green
        pData(pDataIndex).St_art = Blue
        pData(pDataIndex).Nr1_spnr = Alpha


        pDataIndex += 1
        pData(pDataIndex).Kenn = 280
        pData(pDataIndex).Sicht = -3
        pData(pDataIndex).X1 = Koordinaten.VektorY.X
        pData(pDataIndex).Y1 = Koordinaten.VektorY.Y
        pData(pDataIndex).Z1 = Koordinaten.VektorY.Z
        pData(pDataIndex).X2 = Koordinaten.VektorZ.X
        pData(pDataIndex).Y2 = Koordinaten.VektorZ.Y
        pData(pDataIndex).Z2 = Koordinaten.VektorZ.Z
        pData(pDataIndex).Wnkl = _Staerke
        ' This slot takes the entity's line stipple, where SaveAS_Data stores the line width.
        pData(pDataIndex).St_art = AS_ModelSpace.Entities(ID).LineStiple
        pData(pDataIndex).Layer = AS_ModelSpace.Entities(ID).Layer
        If AS_ModelSpace.Entities(ID).IsVisible Then
            pData(pDataIndex).Farb = 1
        Else
            pData(pDataIndex).Farb = 0
        End If
        pData(pDataIndex).Nr11 = ct

        '----------------------------------------------------------
        'Alle Liniensegmnte von Umriss einsetzen
        '----------------------------------------------------------
        start = pDataIndex
        ' Same copy-and-link loop as in SaveAS_Data: records 3 to ct-1, with Vorig set to the slot
        ' itself and Nr11 patched on the previous slot.
        For i = 3 To ct - 1
            pDataIndex += 1
            pData(pDataIndex).SchnittIndex = -1
            pData(pDataIndex).Vorig = start + 1

            If i > 3 Then
                pData(start).Nr11 = pDataIndex + 1
            End If
            pData(pDataIndex).Nr11 = pDataIndex + 1

            pData(pDataIndex).Kenn = ASData(i).Kenn
            pData(pDataIndex).X1 = ASData(i).X1
            pData(pDataIndex).Y1 = ASData(i).Y1
            pData(pDataIndex).Z1 = ASData(i).Z1
            pData(pDataIndex).X2 = ASData(i).X2
            pData(pDataIndex).Y2 = ASData(i).Y2
            pData(pDataIndex).Z2 = ASData(i).Z2
            pData(pDataIndex).Wnkl = ASData(i).Wnkl
            pData(pDataIndex).Sicht = ASData(i).Sicht
            pData(pDataIndex).Nr1_spnr = ASData(i).Nr1_spnr
            pData(pDataIndex).Layer = ASData(i).Layer
            pData(pDataIndex).St_art = ASData(i).St_art
            pData(pDataIndex).Farb = ASData(i).Farb
            start = pDataIndex
        Next

        ' True means the full header block and all copied records were written.
        Return True
    End Function

End Class
