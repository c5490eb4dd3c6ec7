' Restores a plate from a flat array of saved records and derives the coordinate frames its
' machining features are exported in. SetFromSaveData reads three header records into the plate
' frame, thickness, display flags and colour. It then walks the remaining records, grouping a
' start record and its following Kenn 0 vertex records into a polyline that becomes the outline, a
' hole, a polygon pocket or a milling line; drills, rectangular pockets and saw cuts each come
' from a single record. Mirroring and scaling are applied to each feature as it is built, and a
' shifted outline moves the plate origin and the offset used by later features. The GetKoordinaten
' functions all place a frame on one face of the plate through GetKoordinatenEbene or
' GetLocalKoordinatenEbene, and some also return a point along the feature's direction in that
' frame.
Partial Public Class AS_Plate
    Inherits AS_Object3D

#Region " Constructors, Properties"

''' <summary>
''' Returns False when fewer than five records are given; otherwise fills the plate from
''' pData(pDataStartIndex) onwards and returns True after rebuilding tessellation and bounding box.
''' Records are processed in array order, and that order matters: the origin shift caused by the
''' outline reaches only the features that come after it. pInversX mirrors the X axis, and pFaktorX
''' and pFaktorY are the factors handed to every feature transform.
''' </summary>
Public Function SetFromSaveData(ByVal pDescription As String, _
                                ByRef pData() As AS_Panel.AS_SaveData, _
                                ByVal pDataStartIndex As Integer, _
                                ByVal pCapacity As Integer, _
                                ByVal pInversX As Boolean, _
                                ByVal pFaktorX As Double, _
                                ByVal pFaktorY As Double, _
                                ByVal pPolygonClipOben As AS_PolygonClip, _
                                ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean

    ' The description is stored before the capacity check, so it is kept even when the call
    ' returns False.
    Me.Description = pDescription

    ' The first three records are the header and the features follow them; fewer than five records
    ' are rejected before any geometry is read.
    If pCapacity < 5 Then
        Return False
    End If

    '13.05.2007
    'StartPoint: Left Corner Lower Site at the ZY Plane 
    'Vektor: To Right Lower Site  
    Me.Koordinaten.Origin.X = pData(pDataStartIndex).X1
    Me.Koordinaten.Origin.Y = pData(pDataStartIndex).Y1
    Me.Koordinaten.Origin.Z = pData(pDataStartIndex).Z1
    ' Record 0 carries the plate origin in X1..Z1 and the X axis in X2..Z2. A mirrored plate gets
    ' the negated axis, e.g. a saved (1, 0, 0) becomes (-1, 0, 0).
    If pInversX Then
        Me.Koordinaten.VektorX.X = -pData(pDataStartIndex).X2 '13.05.2007
        Me.Koordinaten.VektorX.Y = -pData(pDataStartIndex).Y2 '13.05.2007
        Me.Koordinaten.VektorX.Z = -pData(pDataStartIndex).Z2 '13.05.2007
    Else
        Me.Koordinaten.VektorX.X = pData(pDataStartIndex).X2
        Me.Koordinaten.VektorX.Y = pData(pDataStartIndex).Y2
        Me.Koordinaten.VektorX.Z = pData(pDataStartIndex).Z2
    End If

    ' The other fields of record 0 are reused for thickness, position number and the entity's
    ' visibility, line width, colour and storey. An entity must already exist under Me.ID in
    ' AS_ModelSpace.Entities.
    Me._Staerke = pData(pDataStartIndex).Wnkl
    AS_ModelSpace.Entities(Me.ID).IsVisible = pData(pDataStartIndex).Sicht
    AS_ModelSpace.Entities(Me.ID).LineWidth = pData(pDataStartIndex).Nr1_spnr
    AS_ModelSpace.Entities(Me.ID).LineQbColor = pData(pDataStartIndex).Layer
    Me.PosNr = pData(pDataStartIndex).St_art
    AS_ModelSpace.Entities(Me.ID).Geschoss = pData(pDataStartIndex).Farb

    'StartPoint:    pointtext
    'Vektor:        PositionsNr.Text 
    Me.Koordinaten.VektorY.X = pData(pDataStartIndex + 1).X1
    ' Record 1 holds the plate's Y axis in X1..Z1 and its Z axis in X2..Z2. Its other fields carry
    ' the dimension and position-number visibility flags, the assembly number and the entity
    ' layer.
    Me.Koordinaten.VektorY.Y = pData(pDataStartIndex + 1).Y1
    Me.Koordinaten.VektorY.Z = pData(pDataStartIndex + 1).Z1
    Me.Koordinaten.VektorZ.X = pData(pDataStartIndex + 1).X2
    Me.Koordinaten.VektorZ.Y = pData(pDataStartIndex + 1).Y2
    Me.Koordinaten.VektorZ.Z = pData(pDataStartIndex + 1).Z2
    Me.IsVisDim = pData(pDataStartIndex + 1).Sicht
    Me.IsVisDim2 = pData(pDataStartIndex + 1).Nr1_spnr
    Me.IsVisPosNr = pData(pDataStartIndex + 1).Layer
    Me.BaugruppeNr = pData(pDataStartIndex + 1).St_art
    AS_ModelSpace.Entities(Me.ID).Layer = pData(pDataStartIndex + 1).Farb

    'StartPoint:   FileTextureindex
    'Vektor:       Red, Green, Blue, Alpha Pointtext2, First four digits of the string
    Me.IsVisBaugruppeNr = pData(pDataStartIndex + 2).Sicht
    ' Record 2 holds the texture index, the RGBA colour and the CNC type. CByte rounds fractional
    ' values and throws an OverflowException for anything outside 0 to 255, which aborts the whole
    ' restore.
    Me.TextureIndex = pData(pDataStartIndex + 2).Nr11
    Me.Red = CByte(pData(pDataStartIndex + 2).Farb)
    Me.Green = CByte(pData(pDataStartIndex + 2).Layer)
    Me.Blue = CByte(pData(pDataStartIndex + 2).St_art)
    Me.Alpha = CByte(pData(pDataStartIndex + 2).X1)
    Me.CncTyp = CByte(pData(pDataStartIndex + 2).Y1)

    'Daten auswerten
    Dim lPolyTasche As New AS_PolyTasche
    ' These working objects carry state across records: a start record creates them, and the
    ' following Kenn 0 records and the finishing step still refer to the same instances.
    Dim lFraesLinie As New AS_FraesLinie
    Dim lBisetPolyline As New AS_BisetPolyline(True)

    Dim lKenn As Integer
    Dim lIsClosed, lIsData, lIsVersetzt As Boolean
    Dim lVersatzX, lVersatzY As Double
    Dim lRechteckTasche As AS_RechteckTasche
    Dim lBohrung As AS_Bohrung
    Dim lSchnitt As AS_SaegeSchnitt
    ' lKenn selects how a finished polyline is stored, and lIsData marks that a polyline is still
    ' pending. lVersatzX and lVersatzY are the offsets handed to every Move call and stay 0 until
    ' an outline shifts the origin.
    lIsClosed = False
    lIsData = False
    lKenn = 0
    lIsVersetzt = False
    lVersatzX = 0
    lVersatzY = 0
    ' A transform is needed when the plate is mirrored or either factor differs from 1 by more
    ' than the tolerance. The factors are reduced to magnitudes and the mirror is carried only by
    ' the sign of pFaktorX, so pInversX with pFaktorX = 2 or -2 both give -2, and pFaktorY = -1
    ' becomes 1.
    If pInversX OrElse Math.Abs(pFaktorX - 1) > AS_Static.IdentischToleranz OrElse _
       (Math.Abs(pFaktorY - 1) > AS_Static.IdentischToleranz) Then
        lIsVersetzt = True

        pFaktorX = Math.Abs(pFaktorX)
        If pInversX Then
            pFaktorX = -pFaktorX
        End If
        pFaktorY = Math.Abs(pFaktorY)
    End If

    ' Feature records start after the three header records. Each pass first handles the current
    ' record, then decides whether the pending polyline is complete.
    For lIndex As Integer = pDataStartIndex + 3 To pDataStartIndex + pCapacity - 1
        Select Case pData(lIndex).Kenn
            ' Kenn 10 and 11 start the outline: closed for 10, open for 11.
            Case 10, 11
                lBisetPolyline = New AS_BisetPolyline(True)
                lBisetPolyline.Add(lIndex, pData)
                lIsData = True
                If pData(lIndex).Kenn = 10 Then
                    lIsClosed = True
                Else
                    lIsClosed = False
                End If
                lKenn = 10

            ' Kenn 20 and 21 start a hole in the outline, closed for 20.
            Case 20, 21
                lBisetPolyline = New AS_BisetPolyline(True)
                lBisetPolyline.Add(lIndex, pData)
                lIsData = True
                If pData(lIndex).Kenn = 20 Then
                    lIsClosed = True
                Else
                    lIsClosed = False
                End If
                lKenn = 20

            ' A Kenn 29 record creates the polygon pocket and switches lKenn to 30, so the
            ' polyline started by the following 30/31 record is attached to this pocket.
            Case 29
                lPolyTasche = New AS_PolyTasche(lIndex, pData)
                lKenn = 30

            ' lKenn is not set here; the record relies on a preceding 29 record for both the
            ' pocket and the storage mode.
            Case 30, 31
                lBisetPolyline = New AS_BisetPolyline(True)
                lBisetPolyline.Add(lIndex, pData)
                lIsData = True
                If pData(lIndex).Kenn = 30 Then
                    lIsClosed = True
                Else
                    lIsClosed = False
                End If

            ' A Kenn 39 record creates the milling line and sets lKenn to 40 for the polyline that
            ' follows in a 40/41 record.
            Case 39
                lFraesLinie = New AS_FraesLinie(lIndex, pData)
                lKenn = 40

            ' As with 30/31, the storage mode comes from the preceding 39 record.
            Case 40, 41
                lBisetPolyline = New AS_BisetPolyline(True)
                lBisetPolyline.Add(lIndex, pData)
                lIsData = True
                If pData(lIndex).Kenn = 40 Then
                    lIsClosed = True
                Else
                    lIsClosed = False
                End If

            ' Single-record features are built, transformed with the current offset and stored
            ' right away. They reset lIsData and lKenn, so they never reach the polyline finishing
            ' step.
            Case 50
                lRechteckTasche = New AS_RechteckTasche(lIndex, pData)
                If lIsVersetzt Then
                    lRechteckTasche.Move(lVersatzX, pFaktorX, lVersatzY, pFaktorY)
                End If
                Me._RechteckTaschen.Add(lRechteckTasche)
                lIsData = False
                lKenn = 0

            ' Drills follow the same single-record pattern as rectangular pockets.
            Case 60
                lBohrung = New AS_Bohrung(lIndex, pData)
                If lIsVersetzt Then
                    lBohrung.Move(lVersatzX, pFaktorX, lVersatzY, pFaktorY)
                End If
                Me._Bohrungen.Add(lBohrung)
                lIsData = False
                lKenn = 0

            ' Saw cuts follow the same single-record pattern.
            Case 70
                lSchnitt = New AS_SaegeSchnitt(lIndex, pData)
                If lIsVersetzt Then
                    lSchnitt.Move(lVersatzX, pFaktorX, lVersatzY, pFaktorY)
                End If
                Me._Saegeschnitte.Add(lSchnitt)
                lIsData = False
                lKenn = 0

            ' Kenn 0 records are vertices appended to whichever polyline was started last.
            Case 0
                lBisetPolyline.Add(lIndex, pData)
        End Select

        ' While the next record is a vertex, the polyline is still growing. The bound check keeps
        ' the look-ahead inside the given range, so the last record always goes on to the
        ' finishing checks.
        If (lIndex <> pDataStartIndex + pCapacity - 1) AndAlso _
           (pData(lIndex + 1).Kenn = 0) Then Continue For

        ' Nothing is pending after a single-record feature or a 29/39 record, so finishing is
        ' skipped. Otherwise the flag is cleared, so each polyline is finished once.
        If lIsData = False Then Continue For
        lIsData = False

        ' Closed polylines (Kenn 10, 20, 30, 40) are closed before any transform and rebuild.
        If lIsClosed Then
            lBisetPolyline.Close(False)
        End If

        ' Only outlines and holes are transformed at vertex level here; pockets and milling lines
        ' get the transform through their own Move after the polyline is attached.
        If lIsVersetzt Then
            Select Case lKenn
                Case 10, 20
                    lBisetPolyline.MoveVertexes(lVersatzX, pFaktorX, lVersatzY, pFaktorY)
            End Select
        End If

        ' Rebuilds the polyline after the vertex changes; the MinX read below comes from this
        ' rebuilt polyline.
        lBisetPolyline.Createpolyline(False, False)

        Select Case lKenn
            Case 10
                If lIsVersetzt Then
                    ' If the transformed outline no longer starts at local X = 0, the plate origin
                    ' is moved along its X axis by MinX and the outline is moved by lVersatzX =
                    ' -MinX. For MinX = 25 with VektorX = (1, 0, 0), the origin gains 25 in X and
                    ' lVersatzX becomes -25, which every later feature receives in its Move call;
                    ' features read before the outline keep an offset of 0.
                    If Math.Abs(lBisetPolyline.MinX) > AS_Static.IdentischToleranz Then
                        'Wenn der Umriss versetzt wird, bezieht sich der MoveVersatz immer auf die X - Achse der Platte! Oder?
                        Me.Koordinaten.Origin.X += lBisetPolyline.MinX * Me.Koordinaten.VektorX.X
                        Me.Koordinaten.Origin.Y += lBisetPolyline.MinX * Me.Koordinaten.VektorX.Y
                        Me.Koordinaten.Origin.Z += lBisetPolyline.MinX * Me.Koordinaten.VektorX.Z
                        lVersatzX = -lBisetPolyline.MinX

                        lBisetPolyline.MoveVertexes(lVersatzX, 1, 0, 1)
                        lBisetPolyline.Createpolyline(False, False)
                    End If
                End If


                ' A later outline record replaces any earlier one.
                Me._Umriss = lBisetPolyline
                Me.SetIsGeneigt(Me._Umriss, Me._IsGeneigt, Me._NeigungsLines3d)

            ' SetIsGeneigt receives the hole's outline and its IsGeneigt and NeigungsLines3d
            ' members, just as it does for the plate outline.
            Case 20 'UmrissHole anlegen
                Dim lHole As New AS_Hole(lBisetPolyline)
                Me.SetIsGeneigt(lHole.Umriss, lHole.IsGeneigt, lHole.NeigungsLines3d)
                _UmrissHoles.Add(lHole)

            ' The pocket created by the 29 record gets the finished polyline, then the current
            ' offset and factors.
            Case 30
                lPolyTasche.Polyline = lBisetPolyline
                If lIsVersetzt Then
                    lPolyTasche.Move(lVersatzX, pFaktorX, lVersatzY, pFaktorY)
                End If
                Me._Polytaschen.Add(lPolyTasche)

            ' The milling line created by the 39 record gets the polyline and the transform the
            ' same way.
            Case 40
                lFraesLinie.Polyline = lBisetPolyline
                If lIsVersetzt Then
                    lFraesLinie.Move(lVersatzX, pFaktorX, lVersatzY, pFaktorY)
                End If
                Me._Fraesungen.Add(lFraesLinie)

        End Select
    Next

    ' Tessellation is rebuilt with the clip polygons only after all features are in place, then
    ' the bounding box follows.
    Me.UpdateTessilation(pPolygonClipOben, pPolygonClipUnten)
    Me.UpdateBoundingBox()
    Return True
End Function

#End Region

#Region " AS_Panel.KdExportPlattenDLL Functions "

    '#Function Name: GetDrawProperties 
    '#Start: 22.03.2005 
    '#Last: 22.03.2005
    '#Descripion: Draw Properties

    Public Sub GetDrawProperties(ByRef pProp As AS_Panel.AS_ExportObjectProperties, _
                                 ByRef pDescription As String)
        ' Passes both ByRef arguments straight to GetPropertiesEx.
        Me.GetPropertiesEx(pProp, pDescription)
    End Sub

    ''' <summary>
    ''' Drill frame: the world frame of the drill's plane, moved to the drill position in that
    ''' plane.
    ''' </summary>
    Public Function GetKoordinatenBohrung(ByVal pBohrung As AS_Bohrung) As AS_Panel.AS_ExportKoordinatenSystem

        Dim lKoordinaten As AS_CoordinatenSystem
        lKoordinaten = Me.GetKoordinatenEbene(pBohrung.Ebene, pBohrung.Position)
        GetKoordinatenBohrung = lKoordinaten.GetKoordinaten()

    End Function

    ''' <summary>
    ''' A saw cut is exported with the frame at its plane's own origin, with no position offset.
    ''' </summary>
    Public Function GetKoordinatenSaegeschnitt(ByVal pSaegeschnitt As AS_SaegeSchnitt) As AS_Panel.AS_ExportKoordinatenSystem

        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetKoordinatenEbene(pSaegeschnitt.Ebene, New AS_Point2d(0, 0))
        lReturnKoordinaten = lKoordinaten.GetKoordinaten()

        Return lReturnKoordinaten

    End Function

    ''' <summary>
    ''' Returns the saw-cut plane frame moved to the mean Y of start and end point, with X staying
    ''' 0. pVektorpoint is set to that origin plus the cut direction, expressed in the frame's X and
    ''' Y axes.
    ''' </summary>
    Public Function GetKoordinatenMitteSaegeschnitt(ByVal pSaegeschnitt As AS_SaegeSchnitt, _
                                                    ByRef pVektorpoint As AS_Point3d) As AS_Panel.AS_ExportKoordinatenSystem

        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetKoordinatenEbene(pSaegeschnitt.Ebene, New AS_Point2d(0, (pSaegeschnitt.StartPoint.Y + pSaegeschnitt.EndPoint.Y) / 2))
        lReturnKoordinaten = lKoordinaten.GetKoordinaten()

        Dim lVektorX, lVektorY As Double

        lVektorX = 1
        lVektorY = 0

        Dim lResX, lResY As Double
        lResX = lVektorX
        lResY = lVektorY

        ' When VektorLaengs2d returns True, its output replaces the default (1, 0); otherwise
        ' pVektorpoint lies one unit along the frame's X axis.
        If Mathe.VektorLaengs2d(pSaegeschnitt.StartPoint.X, pSaegeschnitt.StartPoint.Y, _
                                pSaegeschnitt.EndPoint.X, pSaegeschnitt.EndPoint.Y, _
                                lVektorX, lVektorY) Then

            lResX = lVektorX
            lResY = lVektorY
        End If

        ' Maps local (lResX, lResY) to world as origin + lResX times the X axis + lResY times the
        ' Y axis; for (0, 1) the point is the origin plus the Y axis.
        pVektorpoint = New AS_Point3d( _
                      lReturnKoordinaten.Origin_X + (lResX * lReturnKoordinaten.VektorX_X + lResY * lReturnKoordinaten.VektorY_X), _
                      lReturnKoordinaten.Origin_Y + (lResX * lReturnKoordinaten.VektorX_Y + lResY * lReturnKoordinaten.VektorY_Y), _
                      lReturnKoordinaten.Origin_Z + (lResX * lReturnKoordinaten.VektorX_Z + lResY * lReturnKoordinaten.VektorY_Z))

        Return lReturnKoordinaten
    End Function

    ''' <summary>
    ''' Rectangular pocket frame at the pocket position on its plane; the overload below also
    ''' returns a direction point.
    ''' </summary>
    Public Function GetKoordinatenRechteckTasche(ByVal pTasche As AS_RechteckTasche) As AS_Panel.AS_ExportKoordinatenSystem

        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetKoordinatenEbene(pTasche.Ebene, pTasche.Position)
        GetKoordinatenRechteckTasche = lKoordinaten.GetKoordinaten()

    End Function

    Public Function GetKoordinatenRechteckTasche(ByVal pTasche As AS_RechteckTasche, _
                                                   ByRef pVektorpoint As AS_Point3d) As AS_Panel.AS_ExportKoordinatenSystem


        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetKoordinatenEbene(pTasche.Ebene, pTasche.Position)

        Dim lVektorX, lVektorY As Double
        ' The pocket's WinkelVektor is read as a local 2D direction.
        lVektorX = pTasche.WinkelVektor.X
        lVektorY = pTasche.WinkelVektor.Y

        lReturnKoordinaten = lKoordinaten.GetKoordinaten()

        ' The point lies one WinkelVektor away from the pocket origin, mapped into world with the
        ' frame's X and Y axes as for saw cuts.
        pVektorpoint = New AS_Point3d( _
                            lReturnKoordinaten.Origin_X + (lVektorX * lReturnKoordinaten.VektorX_X + lVektorY * lReturnKoordinaten.VektorY_X), _
                            lReturnKoordinaten.Origin_Y + (lVektorX * lReturnKoordinaten.VektorX_Y + lVektorY * lReturnKoordinaten.VektorY_Y), _
                            lReturnKoordinaten.Origin_Z + (lVektorX * lReturnKoordinaten.VektorX_Z + lVektorY * lReturnKoordinaten.VektorY_Z))

        Return lReturnKoordinaten

    End Function

    ''' <summary>
    ''' Tenon frames match the rectangular pocket functions: the plane frame at the tenon position,
    ''' optionally with a point along WinkelVektor.
    ''' </summary>
    Public Function GetKoordinatenZapfen(ByVal pZapfen As AS_Zapfen) As AS_Panel.AS_ExportKoordinatenSystem

        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetKoordinatenEbene(pZapfen.Ebene, pZapfen.Position)
        GetKoordinatenZapfen = lKoordinaten.GetKoordinaten()

    End Function

    Public Function GetKoordinatenZapfen(ByVal pZapfen As AS_Zapfen, _
                                         ByRef pVektorpoint As AS_Point3d) As AS_Panel.AS_ExportKoordinatenSystem


        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetKoordinatenEbene(pZapfen.Ebene, pZapfen.Position)

        Dim lVektorX, lVektorY As Double
        lVektorX = pZapfen.WinkelVektor.X
        lVektorY = pZapfen.WinkelVektor.Y

        lReturnKoordinaten = lKoordinaten.GetKoordinaten()

        pVektorpoint = New AS_Point3d( _
                            lReturnKoordinaten.Origin_X + (lVektorX * lReturnKoordinaten.VektorX_X + lVektorY * lReturnKoordinaten.VektorY_X), _
                            lReturnKoordinaten.Origin_Y + (lVektorX * lReturnKoordinaten.VektorX_Y + lVektorY * lReturnKoordinaten.VektorY_Y), _
                            lReturnKoordinaten.Origin_Z + (lVektorX * lReturnKoordinaten.VektorX_Z + lVektorY * lReturnKoordinaten.VektorY_Z))

        Return lReturnKoordinaten

    End Function

    ''' <summary>
    ''' Same frame as GetKoordinatenZapfen, but in plate-local coordinates and independent of the
    ''' plate's world placement.
    ''' </summary>
    Public Function GetLocalKoordinatenZapfen(ByVal pZapfen As AS_Zapfen) As AS_Panel.AS_ExportKoordinatenSystem

        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetLocalKoordinatenEbene(pZapfen.Ebene, pZapfen.Position)
        GetLocalKoordinatenZapfen = lKoordinaten.GetKoordinaten()

    End Function

    ''' <summary>
    ''' Builds a face frame in the plate's own system, with the top face at z = 0 and the bottom
    ''' face at z = -_Staerke. Each frame is then offset by pPosition along its own axes.
    ''' </summary>
    Public Function GetLocalKoordinatenEbene(ByVal pEbene As AS_PlattenEbene, _
                                                ByVal pPosition As AS_Point2d) As AS_CoordinatenSystem

        Dim lKoordinaten As New AS_CoordinatenSystem


        Select Case pEbene.Typ

            Case AS_PlattenEbene.AS_EbenenTyp.Oben
                lKoordinaten = New AS_CoordinatenSystem(New AS_Point3d(0, 0, 0), _
                                                        New AS_Vector3d(1, 0, 0), _
                                                        New AS_Vector3d(0, 1, 0))

            ' Bottom face keeps the X axis and reverses Y, which turns the face normal to -Z.
            Case AS_PlattenEbene.AS_EbenenTyp.Unten
                Dim lStartPoint As New AS_Point3d(0, 0, -Me._Staerke)

                lKoordinaten = New AS_CoordinatenSystem(lStartPoint, _
                                                        New AS_Vector3d(1, 0, 0), _
                                                        New AS_Vector3d(0, -1, 0))

            ' Side faces start at the plane position on the top face, and their Y axis is +Z.
            ' Their X axis is the result of GetNormalVektor for the plane direction and +Z; if
            ' that call does not return 0, the X axis stays (0, 0, 1).
            Case AS_PlattenEbene.AS_EbenenTyp.Rechts, AS_PlattenEbene.AS_EbenenTyp.Links, AS_PlattenEbene.AS_EbenenTyp.Vorne
                Dim lStartPoint As AS_Point3d
                Dim lTempVektor As AS_Vector3d
                lStartPoint = New AS_Point3d(pEbene.Position.X, pEbene.Position.Y, 0)

                Dim lPVX, lPVY As Double, lPVZ As Integer
                lPVX = pEbene.Vektor.X
                lPVY = pEbene.Vektor.Y
                lPVZ = 0

                lTempVektor = New AS_Vector3d(0, 0, 1)
                Dim lResX, lResY, lResZ As Double

                If Mathe.GetNormalVektor(lPVX, lPVY, lPVZ, _
                                         0, 0, 1, _
                                         0, 0, 0, _
                                         lResX, lResY, lResZ, AS_Static.IdentischToleranz) = 0 Then
                    lTempVektor = New AS_Vector3d(lResX, lResY, lResZ)
                End If

                lKoordinaten = New AS_CoordinatenSystem(lStartPoint, lTempVektor, New AS_Vector3d(0, 0, 1))
        End Select

        ' Offsets by pPosition in the face's own axes, e.g. pPosition (10, 5) on the bottom face
        ' moves the origin by (10, -5, 0).
        With lKoordinaten
            .Origin.X += pPosition.X * .VektorX.X + _
                         pPosition.Y * .VektorY.X
            .Origin.Y += pPosition.X * .VektorX.Y + _
                         pPosition.Y * .VektorY.Y
            .Origin.Z += pPosition.X * .VektorX.Z + _
                         pPosition.Y * .VektorY.Z
        End With
        Return lKoordinaten

    End Function

    ''' <summary>
    ''' Polygon pocket frame at the plane origin, without a position offset.
    ''' </summary>
    Public Function GetKoordinatenPolyTasche(ByVal pTasche As AS_PolyTasche) As AS_Panel.AS_ExportKoordinatenSystem

        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetKoordinatenEbene(pTasche.Ebene, New AS_Point2d(0, 0))
        GetKoordinatenPolyTasche = lKoordinaten.GetKoordinaten()

    End Function

    ''' <summary>
    ''' Milling frame at the plane origin, without a position offset.
    ''' </summary>
    Public Function GetKoordinatenFraesung(ByVal pFraesLinie As AS_FraesLinie) As AS_Panel.AS_ExportKoordinatenSystem

        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetKoordinatenEbene(pFraesLinie.Ebene, New AS_Point2d(0, 0))
        GetKoordinatenFraesung = lKoordinaten.GetKoordinaten()

    End Function

    ''' <summary>
    ''' Works like the saw-cut variant, but the direction comes from the polyline's first and last
    ''' knot. Fewer than two knots, a failed knot read or False from VektorLaengs2d leave the frame
    ''' at the plane origin and the point one unit along its X axis.
    ''' </summary>
    Public Function GetKoordinatenMitteFraesung(ByVal pFraesLinie As AS_FraesLinie, _
                                                ByRef pVektorpoint As AS_Point3d) As AS_Panel.AS_ExportKoordinatenSystem


        Dim lKoordinaten As AS_CoordinatenSystem
        Dim lReturnKoordinaten As New AS_Panel.AS_ExportKoordinatenSystem

        lKoordinaten = Me.GetKoordinatenEbene(pFraesLinie.Ebene, New AS_Point2d(0, 0))

        Dim lVektorX, lVektorY As Double


        lVektorX = 1
        lVektorY = 0

        Dim lResX, lResY As Double
        lResX = lVektorX
        lResY = lVektorY

        Dim lStartPointXFraesung, lStartPointYFraesung, _
            lEndPointXFraesung, lEndPointYFraesung As Double


        If pFraesLinie.Polyline.Count > 1 Then
            If pFraesLinie.Polyline.GetStartKnot(lStartPointXFraesung, lStartPointYFraesung, 0, 0) AndAlso _
               pFraesLinie.Polyline.GetEndKnot(lEndPointXFraesung, lEndPointYFraesung, 0, 0) Then

                If Mathe.VektorLaengs2d(lStartPointXFraesung, lStartPointYFraesung, _
                                        lEndPointXFraesung, lEndPointYFraesung, _
                                        lVektorX, lVektorY) Then

                    ' Only on success is the frame rebuilt at the mean Y of first and last knot,
                    ' with X staying 0.
                    lResX = lVektorX
                    lResY = lVektorY

                    'Koordinaten Neu belegen
                    lKoordinaten = Me.GetKoordinatenEbene(pFraesLinie.Ebene, New AS_Point2d( _
                                                                                        0, _
                                                                                        (lStartPointYFraesung + lEndPointYFraesung) / 2))

                End If
            End If
        End If

        lReturnKoordinaten = lKoordinaten.GetKoordinaten()

        pVektorpoint = New AS_Point3d( _
                             lReturnKoordinaten.Origin_X + (lResX * lReturnKoordinaten.VektorX_X + lResY * lReturnKoordinaten.VektorY_X), _
                             lReturnKoordinaten.Origin_Y + (lResX * lReturnKoordinaten.VektorX_Y + lResY * lReturnKoordinaten.VektorY_Y), _
                             lReturnKoordinaten.Origin_Z + (lResX * lReturnKoordinaten.VektorX_Z + lResY * lReturnKoordinaten.VektorY_Z))

        Return lReturnKoordinaten

    End Function

    ''' <summary>
    ''' World frame of one plate face, built from the plate's Koordinaten and thickness, then offset
    ''' by pPosition along that face's X and Y axes. The world export functions above all obtain
    ''' their frame here.
    ''' </summary>
    Public Function GetKoordinatenEbene(ByVal pEbene As AS_PlattenEbene, _
                                        ByVal pPosition As AS_Point2d) As AS_CoordinatenSystem

        Dim lKoordinaten As New AS_CoordinatenSystem

        ' Only Oben, Unten, Rechts, Links and Vorne are handled. Any other type returns the default-constructed
        ' system, which is then offset by pPosition.
        Select Case pEbene.Typ

            ' Top face is the plate frame itself. With origin (0, 0, 0) and unit axes, pPosition
            ' (100, 50) gives origin (100, 50, 0).
            Case AS_PlattenEbene.AS_EbenenTyp.Oben
                lKoordinaten = New AS_CoordinatenSystem(Me.Koordinaten.Origin, _
                                                        Me.Koordinaten.VektorX, _
                                                        Me.Koordinaten.VektorY)

            ' Bottom face: the origin moves by the thickness against VektorZ, the X axis is kept
            ' and the Y axis is reversed. For thickness 19 and VektorZ (0, 0, 1), the origin drops
            ' by 19 in Z.
            Case AS_PlattenEbene.AS_EbenenTyp.Unten
                Dim lStartPoint As New AS_Point3d(Me.Koordinaten.Origin.X - Me._Staerke * Me.Koordinaten.VektorZ.X, _
                                                  Me.Koordinaten.Origin.Y - Me._Staerke * Me.Koordinaten.VektorZ.Y, _
                                                  Me.Koordinaten.Origin.Z - Me._Staerke * Me.Koordinaten.VektorZ.Z)
                Dim lTempVektor As New AS_Vector3d(-Me.Koordinaten.VektorY.X, -Me.Koordinaten.VektorY.Y, -Me.Koordinaten.VektorY.Z)
                lKoordinaten = New AS_CoordinatenSystem(lStartPoint, Me.Koordinaten.VektorX, lTempVektor)

            ' The plane's 2D position is given in plate X/Y and becomes a world start point
            ' through the plate origin, VektorX and VektorY.
            Case AS_PlattenEbene.AS_EbenenTyp.Rechts, AS_PlattenEbene.AS_EbenenTyp.Links, AS_PlattenEbene.AS_EbenenTyp.Vorne
                '13.05.2007 Koordinaten ab hier neu berechnen
                'Lokale Koord. in Weltkoord umrechnen

                Dim lStartPoint As New AS_Point3d( _
                Me.Koordinaten.Origin.X + pEbene.Position.X * Me.Koordinaten.VektorX.X + _
                                            pEbene.Position.Y * Me.Koordinaten.VektorY.X, _
                Me.Koordinaten.Origin.Y + pEbene.Position.X * Me.Koordinaten.VektorX.Y + _
                                            pEbene.Position.Y * Me.Koordinaten.VektorY.Y, _
                Me.Koordinaten.Origin.Z + pEbene.Position.X * Me.Koordinaten.VektorX.Z + _
                                          pEbene.Position.Y * Me.Koordinaten.VektorY.Z)

                ' The plane direction is mapped to world the same way, but without the origin
                ' because it is a direction.
                Dim lPVX, lPVY, lPVZ As Double
                lPVX = pEbene.Vektor.X * Me.Koordinaten.VektorX.X + _
                       pEbene.Vektor.Y * Me.Koordinaten.VektorY.X
                lPVY = pEbene.Vektor.X * Me.Koordinaten.VektorX.Y + _
                       pEbene.Vektor.Y * Me.Koordinaten.VektorY.Y
                lPVZ = pEbene.Vektor.X * Me.Koordinaten.VektorX.Z + _
                       pEbene.Vektor.Y * Me.Koordinaten.VektorY.Z

                Dim lTempVektor As New AS_Vector3d(0, 0, 1)
                Dim lResX, lResY, lResZ As Double

                ' GetNormalVektor of the mapped direction and the plate's VektorZ becomes the face
                ' X axis when it returns 0; otherwise (0, 0, 1) is kept.
                If Mathe.GetNormalVektor(lPVX, lPVY, lPVZ, _
                                         Me.Koordinaten.VektorZ.X, Me.Koordinaten.VektorZ.Y, Me.Koordinaten.VektorZ.Z, _
                                         0, 0, 0, _
                                         lResX, lResY, lResZ, AS_Static.IdentischToleranz) = 0 Then
                    lTempVektor = New AS_Vector3d(lResX, lResY, lResZ)
                End If


                ' The face Y axis is the plate's VektorZ.
                lKoordinaten = New AS_CoordinatenSystem( _
                                        lStartPoint, _
                                        lTempVektor, _
                                        Me.Koordinaten.VektorZ)
        End Select

        ' The offset uses the face axes just chosen, so the same pPosition moves the origin
        ' differently on each face.
        With lKoordinaten
            .Origin.X += pPosition.X * .VektorX.X + _
                         pPosition.Y * .VektorY.X
            .Origin.Y += pPosition.X * .VektorX.Y + _
                         pPosition.Y * .VektorY.Y
            .Origin.Z += pPosition.X * .VektorX.Z + _
                         pPosition.Y * .VektorY.Z
        End With

        Return lKoordinaten

    End Function

#End Region


End Class
