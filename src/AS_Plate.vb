' Keeps a plate entity: a closed outline polyline with holes, plus lists of machining features
' (polygon pockets, rectangle pockets, tenons, milling lines, drillings, saw cuts). Both
' constructors register the entity under its ID in AS_ModelSpace.Entities as a visible, undeleted
' plate. Holes arrive as knot arrays in an import coordinate system, are cloned into the plate's
' own system, and after each change UpdateTessilation rebuilds the top and bottom rectangle
' tessellations through the two polygon clippers the caller passes in. GetPolygone flattens the
' outline, holes and features into one knot array with a parallel indexer, and SetPolygone writes
' one edited polyline back using that indexer's KennNr and ObjectIndex. With Option Strict Off,
' ArrayList items are read into typed variables without explicit casts.
Option Strict Off
Option Explicit On
Imports Tao.OpenGl.Gl
Imports Tao.OpenGl.Glu

Partial Public Class AS_Plate
    Inherits AS_Object3D
    '-- Umrisse und Taschen  ---
    Private _Umriss As AS_BisetPolyline
    Private _Umfassungslinie As AS_Polyline
    Private _UmfassungsBox As New AS_BoundingBox2d
    ''' <summary>
    ''' AS_Hole items in list order; ChangeHole's move and replace paths and SetPolygone address
    ''' holes by their position here, while ChangeHole's delete path matches AS_Hole.Index instead.
    ''' </summary>
    Private _UmrissHoles As New ArrayList
    ''' <summary>
    ''' AS_PolyTasche items; SetPolygone case 30 also appends rectangle pockets here once they have
    ''' been turned into polygon pockets.
    ''' </summary>
    Private _Polytaschen As New ArrayList
    Private _RechteckTaschen As New ArrayList
    Private _Zapfen As New ArrayList
    Private _Fraesungen As New ArrayList
    Private _Bohrungen As New ArrayList
    Private _Saegeschnitte As New ArrayList

    Private _Length As Double
    Private _Width As Double
    Private _Staerke As Double
    Private _WasChanged As Boolean = False

    'for geneigte platten
    Private _IsGeneigt As Boolean = False
    ''' <summary>
    ''' Filled by SetIsGeneigt for the outline; UpdateTessilation reads its items as
    ''' AS_ExportBisetVertex3d, taking X/Y for the top edge and UntenX/UntenY for the bottom edge.
    ''' </summary>
    Private _NeigungsLines3d As New ArrayList
    Private _NeigungsLines3dHoles As New ArrayList


    ''' <summary>
    ''' Results of UpdateTessilation; both lists are emptied at its start and then replaced by the
    ''' lists the clippers fill.
    ''' </summary>
    Private _TessilationRechteckeOben As New List(Of AS_Panel.AS_ExportRechteck)
    Private _TessilationRechteckeUnten As New List(Of AS_Panel.AS_ExportRechteck)

    Public Property WasChanged() As Boolean
        Get
            Return _WasChanged
        End Get
        Set(value As Boolean)
            _WasChanged = value
        End Set
    End Property
    Public ReadOnly Property Width() As Double
        Get
            Return _Width
        End Get
    End Property
    Public ReadOnly Property Length() As Double
        Get
            Return _Length
        End Get
    End Property
    Public ReadOnly Property Staerke() As Double
        Get
            Return _Staerke
        End Get
    End Property


    ''' <summary>
    ''' Builds an empty plate with fresh coordinate system, bounding box and bounding beam and zero
    ''' dimensions; the Entities entry for pID must already exist, because it is written to without
    ''' a check.
    ''' </summary>
    Public Sub New(ByVal pID As Integer)
        MyBase.New()
        ID = pID
        AS_ModelSpace.Entities(ID).EntityTyp = AS_ModelSpace.AS_EntityType.Plate
        AS_ModelSpace.Entities(pID).IsDeleted = False
        AS_ModelSpace.Entities(pID).IsVisible = True

        _Umriss = New AS_BisetPolyline

        Me.Koordinaten = New AS_CoordinatenSystem
        Me.BoundingBox = New AS_BoundingBox
        Me.BoundingBeam = New AS_BoundingBeam

        _Length = 0
        _Width = 0
        _Staerke = 0

    End Sub

    ''' <summary>
    ''' The outline is taken as given, with no clone, so the caller's polyline object becomes the
    ''' plate's outline.
    ''' </summary>
    Public Sub New(ByVal pID As Integer, ByVal pKoordinaten As AS_CoordinatenSystem, ByVal pPolyline As AS_BisetPolyline, ByVal pStaerke As Double, ByRef pProp As AS_Panel.AS_ExportObjectProperties, ByVal pDescription As String, ByVal pUpdate_glModel As Boolean)
        ID = pID
        SetPropertiesEx(pProp, pDescription)
        Me.Koordinaten = pKoordinaten
        BoundingBox = New AS_BoundingBox
        BoundingBeam = New AS_BoundingBeam
        AS_ModelSpace.Entities(ID).EntityTyp = AS_ModelSpace.AS_EntityType.Plate
        AS_ModelSpace.Entities(pID).IsDeleted = False
        AS_ModelSpace.Entities(pID).IsVisible = True

        _Staerke = pStaerke
        _Umriss = pPolyline
        ' Tilt state and the 3D tilt vertices are derived from the outline before anything is
        ' drawn or measured.
        SetIsGeneigt(_Umriss, _IsGeneigt, _NeigungsLines3d)

        ' Either the GL draw lines are built or, when that is not wanted, only the bounding box is
        ' refreshed.
        If pUpdate_glModel Then
            Me.AddTo_glDrawLines(0, True)
        Else
            UpdateBoundingBox()
        End If
    End Sub

    ''' <summary>
    ''' Returns False and leaves the hole list unchanged when the knots are rejected by SetKnots; on
    ''' success the new hole goes to the end of the list, so its position equals the old hole count.
    ''' </summary>
    Public Function AddHole(ByRef pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pData() As AS_Panel.AS_ExportBisetKnot, ByVal pCount As Integer, ByVal pPolygonClipOben As AS_PolygonClip, ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean
        Dim pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem
        pCurrKoordinaten = Me.Koordinaten.GetKoordinaten
        Dim pPolyline As New AS_BisetPolyline(True)
        If pPolyline.SetKnots(pData, pCount, True) Then
            Dim pClone As AS_BisetPolyline
            pClone = pPolyline.Clone(pImportKoordinaten, pCurrKoordinaten, New AS_Vector2d(1, 0), 90) '-- Winkel 90 für y <-> z vertauscht
            Dim pHole As AS_Hole = New AS_Hole(pClone)
            _UmrissHoles.Add(pHole)
            ' Tessellation is rebuilt at once because the new hole changes the clipped top and
            ' bottom areas.
            UpdateTessilation(pPolygonClipOben, pPolygonClipUnten)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Three modes: delete when pDelete is set, move when the move vector is longer than
    ''' IdentischToleranz, otherwise replace the hole at position pHoleIndex with new knots. Each
    ''' mode ends by rebuilding the tessellation when it changes something.
    ''' </summary>
    Public Function ChangeHole(ByVal pHoleIndex As Integer, ByRef pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pData() As AS_Panel.AS_ExportBisetKnot, ByVal pCount As Integer, ByVal pMoveX As Double, ByVal pMoveY As Double, ByVal pDelete As Boolean, ByVal pPolygonClipOben As AS_PolygonClip, ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean
        Dim pHole As AS_Hole = Nothing
        ' Deletion may pass an index at or beyond the list size, because it searches for the
        ' hole's Index value rather than using the position.
        If pHoleIndex > -1 AndAlso (pHoleIndex < _UmrissHoles.Count OrElse pDelete) Then
            If pDelete Then
                ' The search starts at Min(pHoleIndex, Count - 1) and walks down, so a hole is
                ' found only if it sits at a position not above its Index; e.g. with Index values
                ' 0, 2, 5 at positions 0..2, deleting 5 starts at position 2 and matches. No match
                ' falls through to the final Return False.
                For i As Integer = Math.Min(pHoleIndex, _UmrissHoles.Count - 1) To 0 Step -1
                    pHole = _UmrissHoles(i)
                    If pHole.Index = pHoleIndex Then
                        _UmrissHoles.RemoveAt(i)
                        UpdateTessilation(pPolygonClipOben, pPolygonClipUnten)
                        Return True
                    End If
                Next
            Else
                If Mathe.Distance(0, 0, pMoveX, pMoveY) > AS_Static.IdentischToleranz Then
                    '-- Bewegen eines Loches mit MouseMove
                    Dim pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem = Me.Koordinaten.GetKoordinaten

                    Dim pVektor As AS_Vector3d
                    Dim pVektorNew As AS_Vector3d
                    Dim pPunkt As AS_Point3d
                    Dim pStartX As Double
                    Dim pStartY As Double
                    Dim pSchnittPunkt As AS_Point3d
                    Dim pStartPunkt As AS_Point3d

                    pVektor = New AS_Vector3d(pImportKoordinaten.VektorZ_X, pImportKoordinaten.VektorZ_Y, pImportKoordinaten.VektorZ_Z)
                    pVektorNew = New AS_Vector3d(pCurrKoordinaten.VektorZ_X, pCurrKoordinaten.VektorZ_Y, pCurrKoordinaten.VektorZ_Z)
                    pPunkt = New AS_Point3d(0, 0, 0)
                    pStartX = 0
                    pStartY = 0
                    pSchnittPunkt = New AS_Point3d(0, 0, 0)
                    ' Turns the 2D move in the import system into a world vector: pMoveX times the
                    ' import X axis plus pMoveY times the import Y axis; e.g. a move of (10, 0)
                    ' along an import X axis of (0, 1, 0) gives (0, 10, 0).
                    pStartPunkt = New AS_Point3d(pMoveX * pImportKoordinaten.VektorX_X + pMoveY * pImportKoordinaten.VektorY_X, pMoveX * pImportKoordinaten.VektorX_Y + pMoveY * pImportKoordinaten.VektorY_Y, pMoveX * pImportKoordinaten.VektorX_Z + pMoveY * pImportKoordinaten.VektorY_Z)

                    ' When Mathe.VektorenRechtwinklig holds for the plate and import Z axes, the
                    ' world vector is projected onto the plate's X and Y axes by plain dot
                    ' products.
                    If Mathe.VektorenRechtwinklig(pVektorNew, pVektor) Then
                        pStartX = pStartPunkt.X * pCurrKoordinaten.VektorX_X + pStartPunkt.Y * pCurrKoordinaten.VektorX_Y + pStartPunkt.Z * pCurrKoordinaten.VektorX_Z
                        pStartY = pStartPunkt.X * pCurrKoordinaten.VektorY_X + pStartPunkt.Y * pCurrKoordinaten.VektorY_Y + pStartPunkt.Z * pCurrKoordinaten.VektorY_Z
                    Else
                        ' Otherwise the moved point with the import Z direction and the origin
                        ' with the plate Z axis are handed to KreuzungsPunktEbene; if it yields a
                        ' point, that point is projected onto the plate axes the same way.
                        If Mathe.KreuzungsPunktEbene(pStartPunkt, pVektor, pPunkt, pVektorNew, pSchnittPunkt) Then
                            pStartX = pSchnittPunkt.X * pCurrKoordinaten.VektorX_X + pSchnittPunkt.Y * pCurrKoordinaten.VektorX_Y + pSchnittPunkt.Z * pCurrKoordinaten.VektorX_Z
                            pStartY = pSchnittPunkt.X * pCurrKoordinaten.VektorY_X + pSchnittPunkt.Y * pCurrKoordinaten.VektorY_Y + pSchnittPunkt.Z * pCurrKoordinaten.VektorY_Z
                        Else
                            ' If neither projection applies, the raw import move is used unchanged
                            ' as plate coordinates.
                            pStartX = pMoveX
                            pStartY = pMoveY
                        End If
                    End If
                    ' The projected move can fall below tolerance even when the raw move did not,
                    ' e.g. a world move that lies along the plate's Z axis; then nothing is moved
                    ' and False is returned.
                    If Mathe.Distance(0, 0, pStartX, pStartY) > AS_Static.IdentischToleranz Then
                        ' Unlike deletion, the move takes the hole at list position pHoleIndex.
                        pHole = _UmrissHoles(pHoleIndex)
                        pHole.Umriss.MoveVertexes(pStartX, 1, pStartY, 1)
                        ' After shifting the vertices the polyline and its tilt data are rebuilt,
                        ' so the tessellation below sees the moved shape.
                        pHole.Umriss.Createpolyline(False, False)
                        SetIsGeneigt(pHole.Umriss, pHole.IsGeneigt, pHole.NeigungsLines3d)
                        UpdateTessilation(pPolygonClipOben, pPolygonClipUnten)
                        Return True
                    End If
                Else
                    ' Replacement path: the new knots are cloned into plate coordinates exactly as
                    ' in AddHole and overwrite the hole at position pHoleIndex.
                    Dim pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem
                    pCurrKoordinaten = Me.Koordinaten.GetKoordinaten
                    Dim pPolyline As New AS_BisetPolyline(True)
                    If pPolyline.SetKnots(pData, pCount, True) Then
                        Dim pClone As AS_BisetPolyline
                        pClone = pPolyline.Clone(pImportKoordinaten, pCurrKoordinaten, New AS_Vector2d(1, 0), 90) '-- Winkel 90 für y <-> z vertauscht
                        pHole = New AS_Hole(pClone)
                        _UmrissHoles(pHoleIndex) = pHole
                        UpdateTessilation(pPolygonClipOben, pPolygonClipUnten)
                        Return True
                    End If
                End If
                Return False

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tessellates the plate's top (MaxZ) and bottom (MinZ) faces by feeding the outline and every
    ''' hole to the two clippers and collecting the rectangles they produce.
    ''' </summary>
    Public Sub UpdateTessilation(ByVal pPolygonClipOben As AS_PolygonClip, ByVal pPolygonClipUnten As AS_PolygonClip)
        Dim pFertig As Boolean
        _TessilationRechteckeOben.Clear()
        _TessilationRechteckeUnten.Clear()
        ' The lists stay empty when there is no outline, the outline has fewer than 2 lines, or
        ' there are no holes; rectangles are produced only when at least one hole exists.
        If Not _Umriss Is Nothing AndAlso _Umriss.LinesCount >= 2 Then
            pFertig = False
            If _UmrissHoles.Count = 0 Then
                pFertig = True
            End If
        Else
            pFertig = True
        End If

        If pFertig = False Then
            Dim pPolyLine As AS_Panel.AS_ExportVertex2D() '-- Oberkannte (MaxZ)
            Dim pPolyLineUnten As AS_Panel.AS_ExportVertex2D() '-- Unterkannte (MinZ)
            Dim pX As Double = 0
            Dim pY As Double = 0
            Dim pHole As AS_Hole = Nothing
            Dim pFirstVertexValid As Boolean = False
            Dim pCount As Integer = -1
            Dim pIsGeneigtCheck As Boolean = _IsGeneigt
            Dim pPolygonUmriss As AS_BisetPolyline = _Umriss
            Dim pNeigungsLines3d As ArrayList = _NeigungsLines3d

            ' The clippers are cleared only on the path that uses them, so leftovers from an
            ' earlier call never mix into this one.
            pPolygonClipOben.Clear()
            pPolygonClipUnten.Clear()
            Dim pRechtecke As List(Of AS_Panel.AS_ExportRechteck)
            ' The loop runs Count + 1 times: pass 0 uses the outline and its tilt data, pass i
            ' uses hole i - 1 with that hole's own tilt flag and 3D vertices.
            For i = 0 To _UmrissHoles.Count
                If i > 0 Then
                    pHole = _UmrissHoles(i - 1) ' i = 0; is the polyline of the plate, i > 0 are the holes
                    pIsGeneigtCheck = pHole.IsGeneigt
                    pPolygonUmriss = pHole.Umriss
                    pNeigungsLines3d = pHole.NeigungsLines3d
                End If
                ' Arrays hold LinesCount + 1 entries so the first vertex can be repeated at the
                ' end to close the ring; the tilted branch writes NeigungsLines3d.Count + 1
                ' entries into them, which must therefore not exceed LinesCount.
                ReDim pPolyLine(0 To pPolygonUmriss.LinesCount)
                ReDim pPolyLineUnten(0 To pPolygonUmriss.LinesCount)
                pFirstVertexValid = True
                pCount = -1
                ' The tilted path needs the tilt flag and more than two 3D vertices; otherwise the
                ' flat path copies the same XY into the top and bottom rings, since both faces
                ' coincide in plan.
                If pIsGeneigtCheck AndAlso pNeigungsLines3d.Count > 2 Then
                    '-- Plate geneigt
                    Dim i1 As Integer
                    Dim pVertex3d As AS_Panel.AS_ExportBisetVertex3d
                    ' Runs one step past the end and wraps to item 0; with 4 vertices the ring is
                    ' 0, 1, 2, 3, 0.
                    For i1 = 0 To pNeigungsLines3d.Count
                        If i1 = pNeigungsLines3d.Count Then
                            pVertex3d = pNeigungsLines3d.Item(0)
                        Else
                            pVertex3d = pNeigungsLines3d.Item(i1)
                        End If
                        pX = pVertex3d.X
                        pY = pVertex3d.Y

                        pCount = pCount + 1
                        pPolyLine(pCount).X = pX
                        pPolyLine(pCount).Y = pY
                        pX = pVertex3d.UntenX
                        pY = pVertex3d.UntenY
                        pPolyLineUnten(pCount).X = pX
                        pPolyLineUnten(pCount).Y = pY
                    Next
                Else
                    '-- Plate rechtwinklig
                    Dim pVertex As AS_Vertex2d
                    For i1 = 0 To pPolygonUmriss.LinesCount
                        If i1 = pPolygonUmriss.LinesCount Then
                            pVertex = pPolygonUmriss.PolylineVertex(0)
                        Else
                            pVertex = pPolygonUmriss.PolylineVertex(i1)
                        End If
                        pX = pVertex.X
                        pY = pVertex.Y
                        pCount = pCount + 1
                        pPolyLine(pCount).X = pX
                        pPolyLine(pCount).Y = pY
                        pPolyLineUnten(pCount).X = pX
                        pPolyLineUnten(pCount).Y = pY
                    Next
                End If
                pPolygonClipOben.AddPolygon(pPolyLine, False)
                pPolygonClipUnten.AddPolygon(pPolyLineUnten, False)
            Next
            '-- Ausschnittsbehandlung yoben
            pRechtecke = New List(Of AS_Panel.AS_ExportRechteck)
            ' Each clipper fills a new list, and that list replaces the field instead of being
            ' copied into the old one.
            pPolygonClipOben.Execute(pRechtecke)
            _TessilationRechteckeOben = pRechtecke
            '-- Ausschnittsbehandlung yunten
            pRechtecke = New List(Of AS_Panel.AS_ExportRechteck)
            pPolygonClipUnten.Execute(pRechtecke)
            _TessilationRechteckeUnten = pRechtecke
        End If
    End Sub

    ''' <summary>
    ''' Returns False and leaves pKoordinaten untouched when the plate has no coordinate system.
    ''' </summary>
    Public Function GetKoordinaten(ByRef pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem) As Boolean
        If Not Me.Koordinaten Is Nothing Then
            pKoordinaten = Me.Koordinaten.GetKoordinaten
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' SetNullPunkt runs after the assignment so it works with the new system.
    ''' </summary>
    Public Sub SetKoordinaten(ByVal pKoordinaten As AS_CoordinatenSystem)
        Me.Koordinaten = pKoordinaten
        Me.SetNullPunkt()
    End Sub
    '-- es wird immer die hauptPolyline übernommen
    Public Function GetPolygone(ByRef pDataIndexer() As AS_Panel.AS_ExportDataIndexer, ByVal pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pKoordinaten() As AS_Panel.AS_ExportKoordinatenSystem, ByRef pData() As AS_Panel.AS_ExportBisetKnot) As Boolean
        ' An outline with fewer than three knots exports nothing and returns False, leaving all
        ' output arrays unchanged.
        If _Umriss Is Nothing OrElse _Umriss.Count < 3 Then
            Return False
        End If

        ' All knots are converted into this target system, built from the caller's coordinates.
        Dim pNew As AS_CoordinatenSystem = New AS_CoordinatenSystem(pCurrKoordinaten)
        Dim pAnzahlKnots As Integer
        Dim pAnzahlPolygone As Integer
        Dim pStartIndex As Integer
        Dim pDimIndexer As Integer
        Dim pDimKoordinaten As Integer

        ' One indexer slot per polygon: the outline, each hole, polygon pocket, milling line,
        ' rectangle pocket, saw cut and tenon; drillings are not counted.
        pDimIndexer = 1 'Umriss
        pDimIndexer = pDimIndexer + _UmrissHoles.Count
        pDimIndexer = pDimIndexer + _Polytaschen.Count
        pDimIndexer = pDimIndexer + _Fraesungen.Count
        pDimIndexer = pDimIndexer + _RechteckTaschen.Count
        pDimIndexer = pDimIndexer + _Saegeschnitte.Count
        pDimIndexer = pDimIndexer + _Zapfen.Count

        ' Sized to pDimIndexer + 2 entries so the terminator after the last polygon always has a
        ' slot; e.g. outline + 2 holes + 1 saw cut gives 4 polygons at 0..3 and the terminator at
        ' 4, in an array of indices 0..5.
        ReDim pDataIndexer(pDimIndexer + 1)
        pDimKoordinaten = pDimIndexer
        ReDim pKoordinaten(pDimKoordinaten)

        ' Knot total: outline and polygon knots counted exactly, rectangle pockets and tenons 4
        ' each, saw cuts 2 each; e.g. a 5-knot outline plus one 4-knot hole and one saw cut gives
        ' 11, and pData gets indices 0..11.
        pAnzahlKnots = _Umriss.Count
        Dim pHole As AS_Hole
        Dim pPolyline As AS_BisetPolyline
        For i As Integer = 0 To _UmrissHoles.Count - 1
            pHole = _UmrissHoles.Item(i)
            pPolyline = pHole.Umriss
            pAnzahlKnots = pAnzahlKnots + pPolyline.Count
        Next
        Dim pPolytasche As AS_PolyTasche
        For i As Integer = 0 To _Polytaschen.Count - 1
            pPolytasche = _Polytaschen.Item(i)
            pAnzahlKnots = pAnzahlKnots + pPolytasche.Polyline.Count
        Next
        Dim pFraesLinie As AS_FraesLinie
        For i As Integer = 0 To _Fraesungen.Count - 1
            pFraesLinie = _Fraesungen.Item(i)
            pAnzahlKnots = pAnzahlKnots + pFraesLinie.Polyline.Count
        Next
        '-- 4 Vertexes pro Rechtecktasche
        For i As Integer = 0 To _RechteckTaschen.Count - 1
            pAnzahlKnots = pAnzahlKnots + 4
        Next
        '-- 2 Vertexes pro Sägeschnitt
        For i As Integer = 0 To _Saegeschnitte.Count - 1
            pAnzahlKnots = pAnzahlKnots + 2
        Next
        '-- 4 Vertexes pro Zapfen
        For i As Integer = 0 To _Zapfen.Count - 1
            pAnzahlKnots = pAnzahlKnots + 4
        Next
        ReDim pData(pAnzahlKnots)
        pStartIndex = 0

        pAnzahlPolygone = 0
        ' The single pHoleCount variable, starting at -1, is handed to every GetKnots call in
        ' turn, across all polygon kinds.
        Dim pHoleCount As Integer = -1
        Dim pFraesung As AS_FraesLinie
        Dim pRechtecktasche As AS_RechteckTasche
        Dim pSaegeschnitt As AS_SaegeSchnitt
        Dim pZapfen As AS_Zapfen

        ' Outline and holes are exported from the plate's own system with the same (1, 0) axis and
        ' angle 90 that AddHole uses on import, so a round trip through SetPolygone lands in the
        ' same place.
        pKoordinaten(pAnzahlPolygone) = Me.Koordinaten.GetKoordinaten
        If _Umriss.GetKnots(pData, pHoleCount, pKoordinaten(pAnzahlPolygone), pNew, New AS_Vector2d(1, 0), 90) Then
            ' KennNr codes: 0 outline, 1 hole, 10 polygon pocket, 20 milling line, 30 rectangle
            ' pocket, 40 saw cut, 80 tenon, 100 end marker; SetPolygone switches on the same
            ' codes.
            pDataIndexer(pAnzahlPolygone).KennNr = 0 'Umriss
            pDataIndexer(pAnzahlPolygone).ObjectIndex = 0
            pDataIndexer(pAnzahlPolygone).StartIndex = pStartIndex
            ' StartIndex and the polygon counter advance only when GetKnots succeeds, so a failed
            ' polygon leaves no gap and its slot goes to the next one.
            pStartIndex = pStartIndex + _Umriss.Count
            pAnzahlPolygone = pAnzahlPolygone + 1
        End If

        For i As Integer = 0 To _UmrissHoles.Count - 1
            pHole = _UmrissHoles.Item(i)
            pPolyline = pHole.Umriss
            pKoordinaten(pAnzahlPolygone) = Me.Koordinaten.GetKoordinaten
            If pPolyline.GetKnots(pData, pHoleCount, pKoordinaten(pAnzahlPolygone), pNew, New AS_Vector2d(1, 0), 90) Then
                pDataIndexer(pAnzahlPolygone).KennNr = 1 'UmrissHoles
                pDataIndexer(pAnzahlPolygone).ObjectIndex = i
                pDataIndexer(pAnzahlPolygone).StartIndex = pStartIndex
                pStartIndex = pStartIndex + pPolyline.Count
                pAnzahlPolygone = pAnzahlPolygone + 1
            End If
        Next
        For i As Integer = 0 To _Polytaschen.Count - 1
            pPolytasche = _Polytaschen.Item(i)
            ' Pockets and milling lines are exported in their own coordinate systems using their
            ' own angle vector and Neigung instead of the plate's.
            pKoordinaten(pAnzahlPolygone) = GetKoordinatenPolyTasche(pPolytasche)
            If pPolytasche.Polyline.GetKnots(pData, pHoleCount, pKoordinaten(pAnzahlPolygone), pNew, pPolytasche.WinkelVektor, pPolytasche.Neigung) Then
                pDataIndexer(pAnzahlPolygone).KennNr = 10 'Polytaschen
                pDataIndexer(pAnzahlPolygone).ObjectIndex = i
                pDataIndexer(pAnzahlPolygone).StartIndex = pStartIndex
                pStartIndex = pStartIndex + pPolytasche.Polyline.Count
                pAnzahlPolygone = pAnzahlPolygone + 1
            End If
        Next
        For i As Integer = 0 To _Fraesungen.Count - 1
            pFraesung = _Fraesungen.Item(i)
            pKoordinaten(pAnzahlPolygone) = GetKoordinatenFraesung(pFraesung)
            If pFraesung.Polyline.GetKnots(pData, pHoleCount, pKoordinaten(pAnzahlPolygone), pNew, pFraesung.WinkelVektor, pFraesung.Neigung) Then
                pDataIndexer(pAnzahlPolygone).KennNr = 20 'Fraesungen
                pDataIndexer(pAnzahlPolygone).ObjectIndex = i
                pDataIndexer(pAnzahlPolygone).StartIndex = pStartIndex
                pStartIndex = pStartIndex + pFraesung.Polyline.Count
                pAnzahlPolygone = pAnzahlPolygone + 1
            End If
        Next


        '-- Ausfräsen von Rechtecktaschen wird unterstützt
        For i As Integer = 0 To _RechteckTaschen.Count - 1
            pRechtecktasche = _RechteckTaschen.Item(i)
            pKoordinaten(pAnzahlPolygone) = GetKoordinatenRechteckTasche(pRechtecktasche)
            If pRechtecktasche.GetKnots(pData, pHoleCount, pKoordinaten(pAnzahlPolygone), pNew) Then
                pDataIndexer(pAnzahlPolygone).KennNr = 30 'Rechtecktasche
                pDataIndexer(pAnzahlPolygone).ObjectIndex = i
                pDataIndexer(pAnzahlPolygone).StartIndex = pStartIndex
                pStartIndex = pStartIndex + 4
                pAnzahlPolygone = pAnzahlPolygone + 1
            End If
        Next
        '-- Ausfräsen von Sägeschnitten wird unterstützt
        For i As Integer = 0 To _Saegeschnitte.Count - 1
            pSaegeschnitt = _Saegeschnitte.Item(i)
            pKoordinaten(pAnzahlPolygone) = GetKoordinatenSaegeschnitt(pSaegeschnitt)
            If pSaegeschnitt.GetKnots(pData, pHoleCount, pKoordinaten(pAnzahlPolygone), pNew) Then
                pDataIndexer(pAnzahlPolygone).KennNr = 40 'Saegeschnitt
                pDataIndexer(pAnzahlPolygone).ObjectIndex = i
                pDataIndexer(pAnzahlPolygone).StartIndex = pStartIndex
                pStartIndex = pStartIndex + 2
                pAnzahlPolygone = pAnzahlPolygone + 1
            End If
        Next
        '-- Ausfräsen von Zapfen wird unterstützt
        For i As Integer = 0 To _Zapfen.Count - 1
            pZapfen = _Zapfen.Item(i)
            pKoordinaten(pAnzahlPolygone) = GetKoordinatenZapfen(pZapfen)
            If pZapfen.GetKnots(pData, pHoleCount, pKoordinaten(pAnzahlPolygone), pNew) Then
                pDataIndexer(pAnzahlPolygone).KennNr = 80 'Zapfen
                pDataIndexer(pAnzahlPolygone).ObjectIndex = i
                pDataIndexer(pAnzahlPolygone).StartIndex = pStartIndex
                pStartIndex = pStartIndex + 4
                pAnzahlPolygone = pAnzahlPolygone + 1
            End If
        Next

        ' The end marker's StartIndex equals the total knots written, so polygon k has
        ' StartIndex(k + 1) - StartIndex(k) knots; e.g. outline 5 and one hole of 4 give
        ' StartIndex 0, 5 and an end marker at 9.
        pDataIndexer(pAnzahlPolygone).KennNr = 100 '-- Keine Daten mehr
        pDataIndexer(pAnzahlPolygone).StartIndex = pStartIndex
        Return True
    End Function


    ''' <summary>
    ''' Writes back one polygon described by a single indexer entry from GetPolygone, cloning
    ''' pBisetPolyline from the import system into the target's coordinates. Returns False for an
    ''' out-of-range ObjectIndex or an unhandled KennNr such as 80 or 100.
    ''' </summary>
    Public Function SetPolygone(ByRef pDataIndexer As AS_Panel.AS_ExportDataIndexer, ByVal pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pBisetPolyline As AS_BisetPolyline, ByVal pPolygonClipOben As AS_PolygonClip, ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean
        Dim pPolygonIndex As Integer
        Dim pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem
        Dim pClone As AS_BisetPolyline
        Dim pPolyTasche As AS_PolyTasche
        Dim pRechtecktasche As AS_RechteckTasche
        Dim pSaegeschnitt As AS_SaegeSchnitt
        Dim pHole As AS_Hole
        Dim pX As Double
        Dim pY As Double
        Dim pStartX As Double
        Dim pStartY As Double
        Dim pUntenX As Double
        Dim pUntenY As Double
        Dim pEndUntenX As Double
        Dim pEndUntenY As Double
        Dim pFraesung As AS_FraesLinie
        Dim pNeuePolyTasche As AS_PolyTasche

        pPolygonIndex = pDataIndexer.ObjectIndex

        Select Case pDataIndexer.KennNr
            ' Replacing the outline refreshes tilt, zero point, tessellation, bounding box and
            ' enclosing line in that order, so the tessellation and box use the new shape.
            Case 0 'Umriss
                pKoordinaten = Me.Koordinaten.GetKoordinaten
                pClone = pBisetPolyline.Clone(pImportKoordinaten, pKoordinaten, New AS_Vector2d(1, 0), 90)
                _Umriss = pClone
                SetIsGeneigt(_Umriss, _IsGeneigt, _NeigungsLines3d)
                Me.SetNullPunkt()
                UpdateTessilation(pPolygonClipOben, pPolygonClipUnten)
                UpdateBoundingBox()
                UpdateUmfassungslinie()
                Return True
            ' Hole replacement is by position; tilt data is recomputed for the new hole before the
            ' tessellation uses it.
            Case 1 '-- UmrissHoles
                If pPolygonIndex > -1 AndAlso pPolygonIndex < _UmrissHoles.Count Then
                    pKoordinaten = Me.Koordinaten.GetKoordinaten
                    pClone = pBisetPolyline.Clone(pImportKoordinaten, pKoordinaten, New AS_Vector2d(1, 0), 90)
                    pHole = New AS_Hole(pClone)
                    SetIsGeneigt(pHole.Umriss, pHole.IsGeneigt, pHole.NeigungsLines3d)
                    _UmrissHoles(pPolygonIndex) = pHole
                    UpdateTessilation(pPolygonClipOben, pPolygonClipUnten)
                    Return True
                End If
            ' Polygon pocket: cloned with the pocket's own coordinates, angle vector and Neigung,
            ' rebuilt and closed before it replaces the old polyline; the tessellation is not
            ' touched.
            Case 10
                If pPolygonIndex > -1 AndAlso pPolygonIndex < _Polytaschen.Count Then
                    pPolyTasche = _Polytaschen.Item(pPolygonIndex)
                    pKoordinaten = GetKoordinatenPolyTasche(pPolyTasche)
                    pClone = pBisetPolyline.Clone(pImportKoordinaten, pKoordinaten, pPolyTasche.WinkelVektor, pPolyTasche.Neigung)
                    pClone.Createpolyline(False, False)
                    pClone.PolylineClose()
                    pPolyTasche.Polyline = pClone
                    Return True
                End If
            ' Milling line: rebuilt but left open, then its outline points are regenerated from
            ' the new polyline.
            Case 20
                If pPolygonIndex > -1 AndAlso pPolygonIndex < _Fraesungen.Count Then
                    pFraesung = _Fraesungen.Item(pPolygonIndex)
                    pKoordinaten = GetKoordinatenFraesung(pFraesung)
                    pClone = pBisetPolyline.Clone(pImportKoordinaten, pKoordinaten, pFraesung.WinkelVektor, pFraesung.Neigung)
                    pClone.Createpolyline(False, False)
                    pFraesung.Polyline = pClone
                    pFraesung.CreateUmrissPoints()
                    Return True
                End If
            ' A rectangle pocket becomes a polygon pocket appended to _Polytaschen and is removed
            ' from _RechteckTaschen, so later rectangle pockets move down one position and earlier
            ' indexer entries for them no longer match; True is returned even when ClonePolyTasche
            ' gives Nothing and nothing changes.
            Case 30
                If pPolygonIndex > -1 AndAlso pPolygonIndex < _RechteckTaschen.Count Then
                    pRechtecktasche = _RechteckTaschen.Item(pPolygonIndex)
                    pKoordinaten = GetKoordinatenRechteckTasche(pRechtecktasche)
                    pClone = pBisetPolyline.Clone(pImportKoordinaten, pKoordinaten, pRechtecktasche.WinkelVektor, pRechtecktasche.Neigung)
                    pNeuePolyTasche = pRechtecktasche.ClonePolyTasche(pClone)
                    If Not pNeuePolyTasche Is Nothing Then
                        _Polytaschen.Add(pNeuePolyTasche)
                        _RechteckTaschen.RemoveAt(pPolygonIndex)
                    End If
                    Return True
                End If
            ' Only the start and end knots of the polyline are used to place the saw cut; True is
            ' returned even when either knot cannot be read and the cut stays where it was.
            Case 40
                If pPolygonIndex > -1 AndAlso pPolygonIndex < _Saegeschnitte.Count Then
                    pSaegeschnitt = _Saegeschnitte.Item(pPolygonIndex)
                    pKoordinaten = GetKoordinatenSaegeschnitt(pSaegeschnitt)
                    pX = 0
                    pY = 0
                    pStartX = 0
                    pStartY = 0
                    pUntenX = 0
                    pUntenY = 0
                    pEndUntenX = 0
                    pEndUntenY = 0
                    If pBisetPolyline.GetStartKnot(pX, pY, pUntenX, pUntenY) AndAlso pBisetPolyline.GetEndKnot(pStartX, pStartY, pEndUntenX, pEndUntenY) Then
                        pSaegeschnitt.SetPosition(pX, pY, pStartX, pStartY, pImportKoordinaten, pKoordinaten)
                    End If
                    Return True
                End If
        End Select

        Return False

    End Function


End Class
