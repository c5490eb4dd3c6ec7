' Places edge machining on the selected outline edges of a panel: horizontal side holes and
' rectangular side pockets. Both functions read `selectedLines` and `selectedLinesIsInvers` in
' parallel by index. For each edge they take the start knot and direction from `_Umriss` and build
' a list of distances along that edge. Each distance becomes a point, then a side plane, then the
' machining object. Results go either to the panel's `_Bohrungen` or `_RechteckTaschen`, or to a
' preview list owned by the caller. When a counterpart is requested, `CreateGegenBearbeitung` must
' succeed before the local machining is kept.
Imports Tao.OpenGl


Partial Public Class AS_Plate
    Inherits AS_Object3D


#Region "Private Function"

    ''' <summary>
    ''' Builds side holes for every selected edge and returns False only when the hole size is
    ''' unusable and no top/bottom holes are requested; otherwise it returns True even if no hole
    ''' fits. In preview mode holes are appended to `preViewBohrungen`; otherwise they go to
    ''' `_Bohrungen`.
    ''' </summary>
    Private Function BearbeitungSeiteBohrung(ByVal selectedLines As ArrayList, _
                                             ByVal selectedLinesIsInvers As ArrayList, _
                                             ByVal tranformX As Double, _
                                             ByVal tranformY As Double, _
                                             ByVal tranformX2 As Double, _
                                             ByVal tranformY2 As Double, _
                                             ByRef pBearbeitung As AS_Panel.AS_Bearb, _
                                             ByRef pBearbeitungGegen As AS_Panel.AS_Bearb, _
                                             ByRef pBearbeitungOben As AS_Panel.AS_Bearb, _
                                             ByRef pBearbeitungUnten As AS_Panel.AS_Bearb, _
                                             ByVal pModelSpace As AS_ModelSpace, _
                                             ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, _
                                             ByRef gegenplattenIDs As ArrayList, _
                                             ByVal pIsPreView As Boolean, _
                                             ByRef preViewBohrungen As ArrayList)
        Dim mBohrung As AS_Bohrung
        ' Diameter and depth are copied so the click mode below can replace zero values without
        ' touching `pBearbeitung`.
        Dim mDürchmesser As Double = pBearbeitung.Diameter
        Dim mTiefe As Double = pBearbeitung.Depth
        Dim mZ As Double
        ' In click mode a missing depth becomes the length of the clicked segment stored in
        ' `pBearbSeite`, and a missing diameter falls back to `pBearbeitung.OffsetX`.
        If pBearbeitung.IsInAnklickEinzelModus = True Then
            If mTiefe < IdentischToleranz Then mTiefe = Mathe.Distance(pBearbSeite.X, pBearbSeite.Y, pBearbSeite.X2, pBearbSeite.Y2)
            If mDürchmesser < IdentischToleranz Then mDürchmesser = pBearbeitung.OffsetX
        End If
        ' With a zero diameter or depth the function continues only when top/bottom holes are
        ' requested. Later, though, the per-position block still requires a usable side hole
        ' before anything, top/bottom included, is created.
        If mDürchmesser < IdentischToleranz OrElse _
           mTiefe < IdentischToleranz Then
            If pBearbSeite.IsWithObenUntenBohrung = False Then Return False
        End If
        Dim mFrontX As Double = 0
        Dim mFrontY As Double = 0
        Dim mGegenX As Double = 0
        Dim mGegenY As Double = 0
        Dim mGegenZ As Double = 0
        Dim mAnzahlStartX As Integer = 0
        Dim mAnzahlEndX As Integer = 0
        Dim mVecX As Double = 0
        Dim mVecY As Double = 0
        Dim mVLX As Double = 0
        Dim mVLY As Double = 0
        Dim mBogen As AS_BisetKnot
        Dim mBogen2 As AS_BisetKnot
        Dim mAbstand As Double
        Dim mAbstandStart As Double = 0
        Dim mAbstandEnd As Double = 0
        Dim mIstInversStart As Boolean = False
        Dim mIstInvers As Boolean = False
        Dim mStartAbstand1 As Double = 0
        Dim mEndAbstand1 As Double = 0
        Dim mStartEnd As Double = 0
        ' Holes must keep this distance from both ends of an edge. Every candidate distance below
        ' is tested against the open range from this value to the edge length minus this value.
        Dim mMinBohrungDistanceKanten As Double = BohrungWaagrechtEndSafetyDistance
        Dim mLinienIstGefunden As Boolean = False
        Dim mLinieIndex As Integer = 0
        ' `mLinienIstGefunden` is set to True just before it is tested, so every selected index is
        ' processed.
        For mLei = 0 To selectedLines.Count - 1
            mLinienIstGefunden = True
            If mLinienIstGefunden = True Then
                mLinieIndex = selectedLines.Item(mLei)
                ' This flag says the edge is measured from its far end. `selectedLinesIsInvers`
                ' must hold at least as many entries as `selectedLines`.
                mIstInvers = selectedLinesIsInvers.Item(mLei)
                mBogen = _Umriss.Knot(mLinieIndex)
                mBogen2 = _Umriss.KnotNext(mLinieIndex)
                ' The next knot must exist too, so an edge index without a successor is skipped
                ' silently.
                If mBogen IsNot Nothing AndAlso mBogen2 IsNot Nothing Then
                    mVecX = mBogen.nvX
                    mVecY = mBogen.nvY
                    ' By default the hole lies at mid thickness; without the middle flag the side
                    ' data's `OffsetZ` is used as the depth position instead.
                    mZ = _Staerke / 2
                    If pBearbSeite.IsMitteZ = False Then mZ = pBearbSeite.OffsetZ
                    Dim mLängeT As Double = mBogen.Laenge
                    mAbstandStart = 0
                    mAbstandEnd = 0
                    Dim All As New ArrayList
                    ' Single mode produces at most one position per edge. Pattern mode further
                    ' down builds start, end, repeat and fill positions.
                    If pBearbSeite.IsEinzelBearbeitung = True Then
                        If pBearbeitung.IsInAnklickEinzelModus = True Then
                            mAbstand = 0
                            All.Add(mAbstand)
                            ' In click mode the direction comes from the two clicked points
                            ' instead of the knot. The vector along the click, (x, y), is turned a
                            ' quarter turn into (y, -x), and the position is the click point
                            ' itself.
                            Mathe.VektorLaengs2d(tranformX, tranformY, tranformX2, tranformY2, mVLX, mVLY)
                            mVecX = mVLY
                            mVecY = -mVLX
                        Else
                            ' Only a click lying on this edge within `IdentischToleranz` produces
                            ' a hole. The projected result is used as the distance from the knot
                            ' along the edge.
                            Dim mAbstandPL As Double = Mathe.DistancePointToLine(mBogen.X, mBogen.Y, mBogen.nvX, mBogen.nvY, mBogen.Laenge, tranformX, tranformY)
                            If mAbstandPL < IdentischToleranz Then
                                mAbstand = Mathe.TransformBy(mBogen.X, mBogen.Y, mBogen.nvX, mBogen.nvY, tranformX, tranformY)
                                If mAbstand > mMinBohrungDistanceKanten AndAlso mAbstand < (mLängeT - mMinBohrungDistanceKanten) Then
                                    All.Add(mAbstand)
                                End If
                            End If
                        End If
                        ' A clicked position is already measured from the knot, so the reverse
                        ' flag must not mirror it again.
                        mIstInvers = False
                    Else
                        ' Pattern mode first places one hole at `StartOffset` from the start and
                        ' one at `EndOffset` before the end. Either is dropped if it falls inside
                        ' the end safety zone.
                        mAbstand = pBearbSeite.StartOffset
                        mAbstandStart = mAbstand
                        If mAbstand > mMinBohrungDistanceKanten AndAlso mAbstand < (mLängeT - mMinBohrungDistanceKanten) Then
                            All.Add(mAbstand)
                        End If
                        mAbstand = mLängeT - pBearbSeite.EndOffset
                        mAbstandEnd = mAbstand
                        If mAbstand > mMinBohrungDistanceKanten AndAlso mAbstand < (mLängeT - mMinBohrungDistanceKanten) Then
                            All.Add(mAbstand)
                        End If
                        ' Repeats and fill holes are only placed when two diameters plus two
                        ' minimum gaps fit between the current start and end holes. For example,
                        ' start 50, end 550, diameter 8 and gap 10 need 50 < 514.
                        If mAbstandStart < mAbstandEnd - 2 * pBearbeitung.Diameter - 2 * MinBohrungDistance Then
                            mAnzahlStartX = 0
                            ' A repeat step is only allowed when it exceeds one diameter plus the
                            ' minimum gap, so repeated holes cannot overlap.
                            If pBearbSeite.StartDistance > (pBearbeitung.Diameter + MinBohrungDistance) Then
                                mAnzahlStartX = Math.Max(0, pBearbSeite.StartDistanceRepeat)
                            End If
                            mAnzahlEndX = 0
                            If pBearbSeite.EndDistance > pBearbeitung.Diameter + MinBohrungDistance Then
                                mAnzahlEndX = Math.Max(0, pBearbSeite.EndDistanceRepeat)
                            End If
                            If mAnzahlStartX > 0 OrElse mAnzahlEndX > 0 Then
                                ' Start-side and end-side repeats alternate, each moving inward
                                ' from the last accepted hole. `mAbstandStart` and `mAbstandEnd`
                                ' therefore track the innermost holes, which the fill step uses as
                                ' its bounds.
                                For mStart = 0 To Math.Max(mAnzahlStartX, mAnzahlEndX) - 1
                                    If mAnzahlStartX > 0 Then
                                        mAnzahlStartX -= 1
                                        mAbstand = mAbstandStart + pBearbSeite.StartDistance
                                        mIstInversStart = False
                                        ' A start-side repeat must also stay one diameter plus gap
                                        ' short of the current end hole. `mIstInversStart` is
                                        ' reused here only as the "accepted" flag.
                                        If mAbstand > mMinBohrungDistanceKanten AndAlso mAbstand < (mLängeT - mMinBohrungDistanceKanten) AndAlso mAbstand < (mAbstandEnd - pBearbeitung.Diameter - MinBohrungDistance) Then
                                            All.Add(mAbstand)
                                            mIstInversStart = True
                                            mAbstandStart = mAbstand
                                        End If
                                        ' A rejected repeat ends that side's series; the loop
                                        ' exits once both sides are exhausted.
                                        If mIstInversStart = False Then mAnzahlStartX = 0
                                    End If
                                    If mAnzahlEndX > 0 Then
                                        mAnzahlEndX -= 1
                                        mAbstand = mAbstandEnd - pBearbSeite.EndDistance
                                        mIstInversStart = False
                                        ' An end-side repeat must stay one diameter plus gap
                                        ' beyond the current start hole, which may just have moved
                                        ' inward.
                                        If mAbstand > mMinBohrungDistanceKanten AndAlso mAbstand < (mLängeT - mMinBohrungDistanceKanten) AndAlso mAbstand > (mAbstandStart + pBearbeitung.Diameter + MinBohrungDistance) Then
                                            All.Add(mAbstand)
                                            mIstInversStart = True
                                            mAbstandEnd = mAbstand
                                        End If
                                        If mIstInversStart = False Then mAnzahlEndX = 0
                                    End If
                                    If mAnzahlStartX = 0 AndAlso mAnzahlEndX = 0 Then Exit For
                                Next
                            End If
                        End If
                        ' The gap left between the innermost start and end holes is filled either
                        ' with a fixed count or with a maximum spacing.
                        If mAbstandStart < mAbstandEnd - 2 * pBearbeitung.Diameter - 2 * MinBohrungDistance Then
                            If pBearbSeite.DistanceTypeIsCount = True Then
                                If pBearbSeite.Count > 0 Then
                                    ' Count holes divide the gap into Count + 1 equal steps. For
                                    ' example, start 32, end 432 and Count 3 give a step of 100
                                    ' and holes at 132, 232 and 332.
                                    Dim mSt As Double = pBearbSeite.Count + 1
                                    Dim mDT As Double = (mAbstandEnd - mAbstandStart) / mSt
                                    ' When the equal step would not clear one diameter plus the
                                    ' minimum gap, no fill holes are added at all.
                                    If mDT > (pBearbeitung.Diameter + MinBohrungDistance) Then
                                        For i As Integer = 1 To mSt - 1
                                            mAbstand = mAbstandStart + i * mDT
                                            If mAbstand > mMinBohrungDistanceKanten AndAlso mAbstand < (mLängeT - mMinBohrungDistanceKanten) Then
                                                All.Add(mAbstand)
                                            End If
                                        Next
                                    End If
                                End If
                            Else
                                If pBearbSeite.MaxDistance > (pBearbeitung.Diameter + MinBohrungDistance) Then
                                    Dim mDT As Double = 0
                                    ' `GetTeilung` returns a number of segments and writes the
                                    ' step into `mDT`. Only the interior points 1 to st - 1 become
                                    ' holes, because both ends are already occupied.
                                    Dim st As Double = Mathe.GetTeilung(mAbstandEnd - mAbstandStart, pBearbSeite.MaxDistance, mDT)
                                    For i As Integer = 1 To st - 1
                                        mAbstand = mAbstandStart + i * mDT
                                        If mAbstand > mMinBohrungDistanceKanten AndAlso mAbstand < (mLängeT - mMinBohrungDistanceKanten) Then
                                            All.Add(mAbstand)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                    ' Each collected distance is turned into a point on the edge. Duplicates in
                    ' `All` are not removed, so equal distances yield equal holes.
                    For mNr = 0 To All.Count - 1
                        If pBearbeitung.IsInAnklickEinzelModus = True Then
                            mFrontX = tranformX
                            mFrontY = tranformY
                        Else
                            mAbstand = All.Item(mNr)
                            ' For a reversed edge the distance is mirrored. For example, on a 600
                            ' edge a distance of 100 becomes 500 from the knot.
                            If mIstInvers = True Then mAbstand = mLängeT - All.Item(mNr)
                            mFrontX = mBogen.X + (mAbstand * mVecX)
                            mFrontY = mBogen.Y + (mAbstand * mVecY)
                        End If
                        ' The side plane sits at the edge point. Its direction (-vecY, vecX) is
                        ' the edge direction turned a quarter turn; the hole itself is described
                        ' in plane coordinates at (0, -mZ).
                        Dim mEbene As New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(mFrontX, mFrontY), New AS_Vector2d(-mVecY, mVecX), 90)
                        mEbene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                        ' Everything below, including the top and bottom holes, is created only
                        ' when the side hole has a usable diameter and depth.
                        If mDürchmesser > IdentischToleranz AndAlso mTiefe > IdentischToleranz Then
                            mBohrung = New AS_Bohrung(New AS_Point2d(0, -mZ), New AS_Vector2d(1, 0), mDürchmesser, mTiefe, 0, False, mEbene, pBearbeitung.Priority)
                            mBohrung.SetOffsetZ(pBearbSeite.OffsetZ)
                            Dim mBohrungHinzufügen As Boolean = True
                            Dim mDrillthrough As Double = 0
                            Dim mGegenMasse As Double = 0
                            Dim AbstandGegenLinie As Double = 0
                            ' With a counterpart requested, the local hole is kept only if the
                            ' counterpart machining is created successfully.
                            If pBearbSeite.IsWithGegenstueck = True Then
                                mBohrungHinzufügen = False
                                If pBearbeitungGegen.Diameter > IdentischToleranz AndAlso pBearbeitungGegen.Depth > IdentischToleranz Then
                                    Dim mKoorBearb As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenBohrung(mBohrung)
                                    ' The hole's export coordinates let `CreateGegenBearbeitung`
                                    ' place the matching machining on the other panels. It also
                                    ' returns the drill-through length and the distance to the
                                    ' counter line through its ByRef arguments.
                                    If CreateGegenBearbeitung(AS_Plate.AS_BearbeitungsType.Bohrung, mKoorBearb, Nothing, pBearbeitungGegen, gegenplattenIDs, pModelSpace, mDrillthrough, pIsPreView, pBearbSeite.IsWithSecondBohrung, AbstandGegenLinie) = True Then
                                        mBohrungHinzufügen = True
                                        If pIsPreView = True Then
                                            ' The preview of the counterpart is drawn on this
                                            ' panel: shifted by `AbstandGegenLinie` along the
                                            ' plane direction and pointing the opposite way.
                                            mEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(mFrontX + (AbstandGegenLinie * -mVecY), mFrontY + (AbstandGegenLinie * mVecX)), New AS_Vector2d(mVecY, -mVecX), 90)
                                            mEbene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                                            mGegenMasse = pBearbeitungGegen.Depth
                                            ' For drill-through counterparts the returned through
                                            ' length replaces the configured depth.
                                            If pBearbeitungGegen.IsDrillThrough = True Then mGegenMasse = mDrillthrough
                                            mBohrung = New AS_Bohrung(New AS_Point2d(0, -mZ), New AS_Vector2d(1, 0), pBearbeitungGegen.Diameter, mGegenMasse, 0, False, mEbene, pBearbeitungGegen.Priority)
                                            mBohrung.SetOffsetZ(pBearbSeite.OffsetZ)
                                            preViewBohrungen.Add(mBohrung)
                                            If pBearbSeite.IsWithSecondBohrung = True AndAlso pBearbeitungGegen.Diameter2 > IdentischToleranz AndAlso pBearbeitungGegen.Depth2 > IdentischToleranz Then
                                                mBohrung = New AS_Bohrung(New AS_Point2d(0, -mZ), New AS_Vector2d(1, 0), pBearbeitungGegen.Diameter2, pBearbeitungGegen.Depth2, 0, False, mEbene, pBearbeitungGegen.Priority)
                                                mBohrung.SetOffsetZ(pBearbSeite.OffsetZ)
                                                If pIsPreView = True Then
                                                    preViewBohrungen.Add(mBohrung)
                                                Else
                                                    _Bohrungen.Add(mBohrung)
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' This rebuilt hole with the original dimensions is replaced
                                    ' again below whenever `mBohrungHinzufügen` is True.
                                    mEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(mFrontX, mFrontY), New AS_Vector2d(-mVecY, mVecX), 90)
                                    mEbene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                                    mBohrung = New AS_Bohrung(New AS_Point2d(0, -mZ), New AS_Vector2d(1, 0), pBearbeitung.Diameter, pBearbeitung.Depth, 0, False, mEbene, pBearbeitung.Priority)
                                    mBohrung.SetOffsetZ(pBearbSeite.OffsetZ)
                                End If
                            End If
                            ' The plane and hole are rebuilt here because the counterpart preview
                            ' may have replaced `mEbene` and `mBohrung`.
                            If mBohrungHinzufügen = True Then
                                mEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(mFrontX, mFrontY), New AS_Vector2d(-mVecY, mVecX), 90)
                                mEbene.SetMitteUnten(pBearbSeite.IsMitteZ, pBearbeitung.FromBottom)
                                mBohrung = New AS_Bohrung(New AS_Point2d(0, -mZ), New AS_Vector2d(1, 0), mDürchmesser, mTiefe, 0, False, mEbene, pBearbeitung.Priority)
                                mBohrung.SetOffsetZ(pBearbSeite.OffsetZ)
                                If pIsPreView = True Then
                                    preViewBohrungen.Add(mBohrung)
                                Else
                                    _Bohrungen.Add(mBohrung)
                                End If
                                ' A second hole with `Diameter2` and `Depth2` reuses the same
                                ' plane, giving a stepped hole at the same position.
                                If pBearbSeite.IsWithSecondBohrung = True AndAlso pBearbeitung.Diameter2 > IdentischToleranz AndAlso pBearbeitung.Depth2 > IdentischToleranz Then
                                    mBohrung = New AS_Bohrung(New AS_Point2d(0, -mZ), New AS_Vector2d(1, 0), pBearbeitung.Diameter2, pBearbeitung.Depth2, 0, False, mEbene, pBearbeitung.Priority)
                                    mBohrung.SetOffsetZ(pBearbSeite.OffsetZ)
                                    If pIsPreView = True Then
                                        preViewBohrungen.Add(mBohrung)
                                    Else
                                        _Bohrungen.Add(mBohrung)
                                    End If
                                End If
                                ' Top and bottom holes sit next to the side hole, shifted by their
                                ' own `OffsetX` along the plane direction into the panel. Each
                                ' also has an optional second diameter and depth.
                                If pBearbSeite.IsWithObenUntenBohrung = True Then
                                    If pBearbeitungOben.Diameter > IdentischToleranz AndAlso pBearbeitungOben.Depth > IdentischToleranz Then
                                        mGegenX = mFrontX + (pBearbeitungOben.OffsetX * -mVecY)
                                        mGegenY = mFrontY + (pBearbeitungOben.OffsetX * mVecX)
                                        ' The face plane is anchored at the edge point, while the
                                        ' hole point carries the shifted coordinates.
                                        mEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonOben, New AS_Point2d(mFrontX, mFrontY), New AS_Vector2d(-mVecY, mVecX), 90)
                                        mBohrung = New AS_Bohrung(New AS_Point2d(mGegenX, mGegenY), New AS_Vector2d(1, 0), pBearbeitungOben.Diameter, pBearbeitungOben.Depth, 0, False, mEbene, pBearbeitungOben.Priority)
                                        If pIsPreView = True Then
                                            preViewBohrungen.Add(mBohrung)
                                        Else
                                            _Bohrungen.Add(mBohrung)
                                        End If
                                        If pBearbeitungOben.Diameter2 > IdentischToleranz AndAlso pBearbeitungOben.Depth2 > IdentischToleranz Then
                                            mBohrung = New AS_Bohrung(New AS_Point2d(mGegenX, mGegenY), New AS_Vector2d(1, 0), pBearbeitungOben.Diameter2, pBearbeitungOben.Depth2, 0, False, mEbene, pBearbeitungOben.Priority)
                                            If pIsPreView = True Then
                                                preViewBohrungen.Add(mBohrung)
                                            Else
                                                _Bohrungen.Add(mBohrung)
                                            End If
                                        End If
                                    End If
                                    If pBearbeitungUnten.Diameter > IdentischToleranz AndAlso pBearbeitungUnten.Depth > IdentischToleranz Then
                                        mGegenX = mFrontX + (pBearbeitungUnten.OffsetX * -mVecY)
                                        mGegenY = mFrontY + (pBearbeitungUnten.OffsetX * mVecX)
                                        mEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.VonUnten, New AS_Point2d(mFrontX, mFrontY), New AS_Vector2d(-mVecY, mVecX), 90)
                                        ' The bottom hole is passed with its Y coordinate negated,
                                        ' unlike the top hole.
                                        mBohrung = New AS_Bohrung(New AS_Point2d(mGegenX, -mGegenY), New AS_Vector2d(1, 0), pBearbeitungUnten.Diameter, pBearbeitungUnten.Depth, 0, False, mEbene, pBearbeitungUnten.Priority)
                                        If pIsPreView = True Then
                                            preViewBohrungen.Add(mBohrung)
                                        Else
                                            _Bohrungen.Add(mBohrung)
                                        End If
                                        If pBearbeitungUnten.Diameter2 > IdentischToleranz AndAlso pBearbeitungUnten.Depth2 > IdentischToleranz Then
                                            mBohrung = New AS_Bohrung(New AS_Point2d(mGegenX, -mGegenY), New AS_Vector2d(1, 0), pBearbeitungUnten.Diameter2, pBearbeitungUnten.Depth2, 0, False, mEbene, pBearbeitungUnten.Priority)
                                            If pIsPreView = True Then
                                                preViewBohrungen.Add(mBohrung)
                                            Else
                                                _Bohrungen.Add(mBohrung)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next
        ' True only means the input sizes were usable; callers cannot tell from it whether any
        ' hole was placed.
        Return True
    End Function

    ''' <summary>
    ''' Builds rectangular side pockets for the selected edges in the same way as the side holes. It
    ''' adds at most one pocket position per edge, goes to `preViewTaschen` or `_RechteckTaschen`,
    ''' and returns False only for an unusable width or depth.
    ''' </summary>
    Private Function BearbeitungSeiteTasche(ByVal selectedLines As ArrayList, _
                                             ByVal selectedLinesIsInvers As ArrayList, _
                                             ByVal tranformX As Double, _
                                             ByVal tranformY As Double, _
                                             ByVal tranformX2 As Double, _
                                             ByVal tranformY2 As Double, _
                                             ByRef pBearbeitung As AS_Panel.AS_Bearb, _
                                             ByRef pBearbeitungGegen As AS_Panel.AS_Bearb, _
                                             ByRef pBearbeitungOben As AS_Panel.AS_Bearb, _
                                             ByRef pBearbeitungUnten As AS_Panel.AS_Bearb, _
                                             ByVal pModelSpace As AS_ModelSpace, _
                                             ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, _
                                             ByRef gegenplattenIDs As ArrayList, _
                                             ByVal pIsPreView As Boolean, _
                                             ByRef preViewTaschen As ArrayList)
        Dim mRecht As AS_RechteckTasche
        ' The pocket width is held in `mDürchmesser`, and the guards below test it like the hole
        ' diameter.
        Dim mDürchmesser As Double = pBearbeitung.Width
        Dim mTiefe As Double = pBearbeitung.Depth
        Dim mLängeT As Double = pBearbeitung.Length
        ' In click mode a missing depth becomes the clicked segment length, and a missing length
        ' falls back to `OffsetX`.
        If pBearbeitung.IsInAnklickEinzelModus = True Then
            If mTiefe < IdentischToleranz Then mTiefe = Mathe.Distance(pBearbSeite.X, pBearbSeite.Y, pBearbSeite.X2, pBearbSeite.Y2)
            If mLängeT < IdentischToleranz Then mLängeT = pBearbeitung.OffsetX
        End If
        If mDürchmesser < IdentischToleranz OrElse _
           mTiefe < IdentischToleranz Then
            Return False
        End If
        Dim mFrontX As Double = 0
        Dim mFrontY As Double = 0
        Dim mGegenX As Double = 0
        Dim mGegenY As Double = 0
        Dim mGegenZ As Double = 0
        Dim mAnzahlStartX As Integer = 0
        Dim mAnzahlEndX As Integer = 0
        Dim mVecX As Double = 0
        Dim mVecY As Double = 0
        Dim mVLX As Double = 0
        Dim mVLY As Double = 0
        Dim mBogen As AS_BisetKnot
        Dim mBogen2 As AS_BisetKnot
        Dim mAbstand As Double
        Dim mIstInversStart As Boolean = False
        Dim mIstInvers As Boolean = False
        ' The end safety distance here is the minimum pocket length that must remain on the edge
        ' near a corner.
        Dim mMinBohrungDistanceKanten As Double = MinTaschenLengthAtEcke
        Dim mLinienIstGefunden As Boolean = False
        Dim mLinieIndex As Integer = 0
        For mLei = 0 To selectedLines.Count - 1
            mLinienIstGefunden = True
            If mLinienIstGefunden = True Then
                mLinieIndex = selectedLines.Item(mLei)
                mIstInvers = selectedLinesIsInvers.Item(mLei)
                mBogen = _Umriss.Knot(mLinieIndex)
                mBogen2 = _Umriss.KnotNext(mLinieIndex)
                If mBogen IsNot Nothing AndAlso mBogen2 IsNot Nothing Then
                    mVecX = mBogen.nvX
                    mVecY = mBogen.nvY
                    Dim mZ As Double = _Staerke / 2
                    ' `mZ` is the pocket's depth position across the thickness, and `mKorrektur`
                    ' records which side of that position the width lies on.
                    Dim mKorrektur As AS_RechteckTasche.AS_Korrektur = AS_RechteckTasche.AS_Korrektur.Middle
                    ' A rebate keeps the pocket flush with a face. Its centre sits half a width
                    ' below the top, or half a width above the bottom when `FromBottom` is set.
                    If pBearbSeite.IsFalz = True Then
                        mZ = pBearbeitung.Width / 2
                        If pBearbeitung.FromBottom = True Then mZ = _Staerke - pBearbeitung.Width / 2
                    Else
                        ' Without the middle flag the offset is taken from the top, or mirrored
                        ' from the bottom. For example, with thickness 19 and `OffsetZ` 5 from the
                        ' bottom, mZ becomes 14.
                        If pBearbSeite.IsMitteZ = False Then
                            mZ = pBearbSeite.OffsetZ
                            If pBearbeitung.FromBottom = True Then mZ = _Staerke - pBearbSeite.OffsetZ
                            ' The correction shifts the centre by half a width. For example,
                            ' `OffsetZ` 5, width 4 and right correction give mZ 7 and a
                            ' right-corrected pocket.
                            Select Case pBearbeitung.KorrekturTyp
                                Case AS_Panel.AS_BearbKorrekturTyp.Rechts
                                    mZ += pBearbeitung.Width / 2
                                    mKorrektur = AS_RechteckTasche.AS_Korrektur.Right
                                Case AS_Panel.AS_BearbKorrekturTyp.Links
                                    mZ -= pBearbeitung.Width / 2
                                    mKorrektur = AS_RechteckTasche.AS_Korrektur.Left
                            End Select
                        End If
                    End If
                    Dim mKantenLänge As Double = mBogen.Laenge
                    Dim mAbstandStart As Double = 0
                    Dim mAbstandEnd As Double = 0
                    Dim All As New ArrayList
                    If pBearbSeite.IsEinzelBearbeitung = True Then
                        If pBearbeitung.IsInAnklickEinzelModus = True Then
                            mAbstand = 0
                            All.Add(mAbstand)
                            Mathe.VektorLaengs2d(tranformX, tranformY, tranformX2, tranformY2, mVLX, mVLY)
                            mVecX = mVLY
                            mVecY = -mVLX
                        Else
                            Dim mAbstandPL As Double = Mathe.DistancePointToLine(mBogen.X, mBogen.Y, mBogen.nvX, mBogen.nvY, mBogen.Laenge, tranformX, tranformY)
                            If mAbstandPL < IdentischToleranz Then
                                mAbstand = Mathe.TransformBy(mBogen.X, mBogen.Y, mBogen.nvX, mBogen.nvY, tranformX, tranformY)
                                ' `DistanceType` 1 moves the position half a pocket length forward
                                ' and 2 half a length back. Other values leave it unchanged.
                                Select Case pBearbSeite.DistanceType
                                    Case 1
                                        mAbstand = mAbstand + pBearbeitung.Length / 2
                                    Case 2
                                        mAbstand = mAbstand - pBearbeitung.Length / 2
                                End Select
                                ' The pocket may overhang the edge ends. With length 100 the
                                ' accepted positions run from -50 + `MinTaschenLengthAtEcke` to
                                ' edge length + 50 - `MinTaschenLengthAtEcke`.
                                If mAbstand > (-pBearbeitung.Length / 2 + mMinBohrungDistanceKanten) AndAlso mAbstand < mKantenLänge + pBearbeitung.Length / 2 - mMinBohrungDistanceKanten Then
                                    All.Add(mAbstand)
                                End If
                            End If
                        End If
                        ' A clicked position is already measured from the knot, so it must not be
                        ' mirrored.
                        mIstInvers = False
                    Else
                        ' A fixed-length pocket is positioned by `StartDistance` from the start,
                        ' or by `EndDistance` from the end when `FromEnd` is set, and then shifted
                        ' by `DistanceType` as above.
                        If pBearbSeite.IsfixedLength = True Then
                            If pBearbSeite.FromEnd = True Then
                                mAbstand = mKantenLänge - pBearbSeite.EndDistance
                            Else
                                mAbstand = pBearbSeite.StartDistance
                            End If
                            Select Case pBearbSeite.DistanceType
                                Case 1
                                    mAbstand = mAbstand + pBearbeitung.Length / 2
                                Case 2
                                    mAbstand = mAbstand - pBearbeitung.Length / 2
                            End Select
                            mLängeT = pBearbeitung.Length
                            If mAbstand > (-pBearbeitung.Length / 2 + mMinBohrungDistanceKanten) AndAlso mAbstand < mKantenLänge + pBearbeitung.Length / 2 - mMinBohrungDistanceKanten Then
                                All.Add(mAbstand)
                            End If
                        Else
                            ' Without a fixed length, the pocket fills the edge between the two
                            ' offsets and is centred in that span. For example, edge 600 with
                            ' offsets 50 and 50 gives length 500 at distance 300; lengths up to
                            ' `MinTaschenLength` give no pocket.
                            mLängeT = mBogen.Laenge - pBearbSeite.EndOffset - pBearbSeite.StartOffset
                            If mLängeT > MinTaschenLength Then
                                mAbstand = pBearbSeite.StartOffset + (mLängeT / 2)
                                If mAbstand > (-pBearbeitung.Length / 2 + mMinBohrungDistanceKanten) AndAlso mAbstand < mKantenLänge + pBearbeitung.Length / 2 - mMinBohrungDistanceKanten Then
                                    All.Add(mAbstand)
                                End If
                            End If
                        End If
                    End If
                    For mNr = 0 To All.Count - 1
                        If pBearbeitung.IsInAnklickEinzelModus = True Then
                            mFrontX = tranformX
                            mFrontY = tranformY
                        Else
                            mAbstand = All.Item(mNr)
                            ' Reversed edges are measured from their far end, as with the holes.
                            If mIstInvers = True Then mAbstand = mKantenLänge - All.Item(mNr)
                            mFrontX = mBogen.X + (mAbstand * mVecX)
                            mFrontY = mBogen.Y + (mAbstand * mVecY)
                        End If
                        Dim mEbene As New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(mFrontX, mFrontY), New AS_Vector2d(-mVecY, mVecX), 90)
                        If mDürchmesser > IdentischToleranz AndAlso mTiefe > IdentischToleranz Then
                            ' This middle-corrected pocket is used for the counterpart
                            ' coordinates. The pocket that is actually stored is rebuilt below
                            ' with the real correction and Z offset.
                            mRecht = New AS_RechteckTasche(New AS_Point2d(0, -mZ), New AS_Vector2d(1, 0), mLängeT, mDürchmesser, mTiefe, 90, False, mEbene, AS_RechteckTasche.AS_Korrektur.Middle, pBearbeitung.Priority)
                            Dim mBohrungHinzufügen As Boolean = True
                            Dim mDrillthrough As Double = 0
                            Dim mGegenLängeT As Double = 0
                            Dim AbstandGegenLinie As Double = 0
                            ' Counterparts are only made for fixed-length pockets that are not
                            ' rebates; otherwise the pocket is always kept.
                            If pBearbSeite.IsfixedLength = True AndAlso pBearbSeite.IsWithGegenstueck = True AndAlso pBearbSeite.IsFalz = False Then
                                mBohrungHinzufügen = False
                                Dim mTaSpoint3d As AS_Point3d = Nothing
                                Dim mKoorRecht As AS_Panel.AS_ExportKoordinatenSystem = GetKoordinatenRechteckTasche(mRecht, mTaSpoint3d)
                                Dim mGegenBearb As New AS_Panel.AS_Bearb
                                ' Any counterpart width, length or depth left at zero inherits
                                ' this pocket's value.
                                mGegenBearb.Width = pBearbeitungGegen.Width
                                If mGegenBearb.Width < IdentischToleranz Then mGegenBearb.Width = mDürchmesser
                                mGegenBearb.Length = pBearbeitungGegen.Length
                                If mGegenBearb.Length < IdentischToleranz Then mGegenBearb.Length = mLängeT
                                mGegenBearb.Depth = pBearbeitungGegen.Depth
                                If mGegenBearb.Depth < IdentischToleranz Then mGegenBearb.Depth = mTiefe
                                If CreateGegenBearbeitung(AS_Plate.AS_BearbeitungsType.Tasche, mKoorRecht, mTaSpoint3d, mGegenBearb, gegenplattenIDs, pModelSpace, mDrillthrough, pIsPreView, pBearbSeite.IsWithSecondBohrung, AbstandGegenLinie) = True Then
                                    mBohrungHinzufügen = True
                                    If pIsPreView = True Then
                                        ' The counterpart preview uses the reversed plane
                                        ' direction at the same edge point, without the
                                        ' counter-line shift applied to holes.
                                        mEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(mFrontX, mFrontY), New AS_Vector2d(mVecY, -mVecX), 90)
                                        mGegenLängeT = pBearbeitungGegen.Depth
                                        mRecht = New AS_RechteckTasche(New AS_Point2d(0, -mZ), New AS_Vector2d(1, 0), mGegenBearb.Length, mGegenBearb.Width, mGegenBearb.Depth, 90, False, mEbene, AS_RechteckTasche.AS_Korrektur.Middle, pBearbeitungGegen.Priority)
                                        preViewTaschen.Add(mRecht)
                                    End If
                                End If
                            End If
                            ' The plane is rebuilt because the counterpart preview may have
                            ' replaced `mEbene`.
                            If mBohrungHinzufügen = True Then
                                mEbene = New AS_PlattenEbene(AS_PlattenEbene.AS_EbenenTyp.Seitlich, New AS_Point2d(mFrontX, mFrontY), New AS_Vector2d(-mVecY, mVecX), 90)
                                Dim mNewMitte As Boolean = pBearbSeite.IsMitteZ
                                Dim mZNeu As Double = pBearbSeite.OffsetZ
                                ' A rebate ignores the middle flag and uses half the width as its
                                ' Z offset, matching the flush position chosen for `mZ` above.
                                If pBearbSeite.IsFalz = True Then
                                    mNewMitte = False
                                    mZNeu = pBearbeitung.Width / 2
                                End If
                                mEbene.SetMitteUnten(mNewMitte, pBearbeitung.FromBottom)
                                mRecht = New AS_RechteckTasche(New AS_Point2d(0, -mZ), New AS_Vector2d(1, 0), mLängeT, pBearbeitung.Width, mTiefe, 90, False, mEbene, mKorrektur, pBearbeitung.Priority)
                                mRecht.SetOffsetZ(mZNeu)
                                If pIsPreView = True Then
                                    preViewTaschen.Add(mRecht)
                                Else
                                    _RechteckTaschen.Add(mRecht)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next
        ' As with the holes, True does not mean that a pocket was placed.
        Return True
    End Function


#End Region


End Class
