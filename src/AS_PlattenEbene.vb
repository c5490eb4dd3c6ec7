''' <summary>
''' Holds one plane with its AS_EbenenTyp, 2D position, direction vector and incline angle. Move and
''' Rotate re-express the position and direction after the layout is scaled, mirrored or turned.
''' GetMitteUnten and SetMitteUnten switch between the three Seitlich variants. The CncEnabled
''' overloads and CncEnabledPost decide from an AS_Plate export type whether the plane takes part in
''' that pass. Unless only that answer is requested, they also map two points into the pass's
''' coordinates. CncTransform maps a single point without any enable check.
''' </summary>
Public Class AS_PlattenEbene
    Public Enum AS_EbenenTyp
        VonOben
        VonUnten
        Seitlich
        SeitlichMitte
        SeitlichUnten
        ''' <summary>
        ''' VonOben through SeitlichUnten take the values 0 to 4. Oben and Unten are aliases equal
        ''' to VonOben and VonUnten, so they match the same Case branches. Rechts, Links and Vorne
        ''' continue at 5 to 7. Only the three Seitlich values count as side planes in IsSeitlich.
        ''' </summary>
        Oben = VonOben
        Unten = VonUnten
        Rechts = 5
        Links = 6
        Vorne = 7
    End Enum
    Private _Position As AS_Point2d
    Private _Vektor As AS_Vector2d
    ''' <summary>
    ''' The incline defaults to 90. The Seitlich offsets in CncEnabled and CncEnabledPost change
    ''' only when it differs from 90 by more than IdentischToleranz.
    ''' </summary>
    Private _Neigung As Double = 90
    Private _Typ As AS_EbenenTyp
    Public Property Neigung() As Double
        Get
            Return (_Neigung)
        End Get
        Set(ByVal value As Double)
            ' Unlike the constructor, the setter stores the value without replacing near-0 or
            ' near-180 angles by 90.
            _Neigung = value
        End Set
    End Property
    Public ReadOnly Property IsSeitlich() As Boolean
        Get
            ' Rechts, Links and Vorne are not counted here, so such planes fail every IsSeitlich
            ' test below.
            If (_Typ = AS_EbenenTyp.Seitlich OrElse _Typ = AS_EbenenTyp.SeitlichMitte OrElse _Typ = AS_EbenenTyp.SeitlichUnten) Then
                Return (True)
            Else
                Return (False)
            End If
        End Get
    End Property
    Public ReadOnly Property IsSeitlichMitte() As Boolean
        Get
            If (_Typ = AS_EbenenTyp.SeitlichMitte) Then
                Return (True)
            Else
                Return (False)
            End If
        End Get
    End Property
    Public Property Position() As AS_Point2d
        Get
            Return (_Position)
        End Get
        Set(ByVal value As AS_Point2d)
            _Position = value
        End Set
    End Property
    Public Property Vektor() As AS_Vector2d
        Get
            Return (_Vektor)
        End Get
        Set(ByVal value As AS_Vector2d)
            _Vektor = value
        End Set
    End Property
    Public Property Typ() As AS_EbenenTyp
        Get
            Return (_Typ)
        End Get
        Set(ByVal value As AS_EbenenTyp)
            _Typ = value
        End Set
    End Property

    Sub New(ByVal pTyp As AS_EbenenTyp, ByVal pPosition As AS_Point2d, ByVal pVektor As AS_Vector2d, ByVal pNeigung As Double)
        _Position = pPosition
        _Vektor = pVektor
        _Typ = pTyp
        ' Angles within ParallelToleranz of 0 or 180, or outside that range, become 90. For
        ' example, 0 and 180 both become 90, while 45 is kept.
        If pNeigung > 180 - AS_Static.ParallelToleranz Or pNeigung < 0 + AS_Static.ParallelToleranz Then
            _Neigung = 90
        Else
            _Neigung = pNeigung
        End If
    End Sub
    Public Sub Move(ByVal pX As Double, ByVal pFaktorX As Double, ByVal pY As Double, ByVal pFaktorY As Double)
        ' Only the three Seitlich types change. The position is scaled per axis and then offset,
        ' X' = pX + X·pFaktorX. The direction is first built as (Vy·fx, -Vx·fy) and then
        ' rearranged by the sign of fx·fy.
        Select Case _Typ
            Case AS_EbenenTyp.Seitlich, AS_EbenenTyp.SeitlichMitte, AS_EbenenTyp.SeitlichUnten
                Dim pVektorX As Double = _Vektor.Y * pFaktorX
                Dim pVektorY As Double = -_Vektor.X * pFaktorY
                _Position.X = pX + _Position.X * pFaktorX
                _Position.Y = pY + _Position.Y * pFaktorY
                ' Equal signs give (Vx·fy, Vy·fx) and opposite signs give (-Vx·fy, -Vy·fx). For
                ' example, V = (0,1) stays (0,1) for fx = -1, fy = 1, becomes (0,-1) for fx = fy =
                ' -1, and becomes (0,2) for fx = fy = 2, so the length is not normalized.
                If pFaktorX * pFaktorY > 0 Then
                    _Vektor = New AS_Vector2d(-pVektorY, pVektorX)
                Else
                    _Vektor = New AS_Vector2d(pVektorY, -pVektorX)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Position and direction go through the same pair of TransformBy calls. One call uses the axis
    ''' (pVektorX, pVektorY) and the other its perpendicular (-pVektorY, pVektorX), so both end up
    ''' in the same frame.
    ''' </summary>
    Public Sub Rotate(ByVal pVektorX As Double, ByVal pVektorY As Double)
        Dim pX As Double = 0
        Dim pY As Double = 0
        ' Both results go into temporaries before assignment, because the second call must still
        ' see the old X and Y.
        pX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _Position.X, _Position.Y)
        pY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _Position.X, _Position.Y)
        _Position.X = pX
        _Position.Y = pY
        pX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, _Vektor.X, _Vektor.Y)
        pY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, _Vektor.X, _Vektor.Y)
        _Vektor = New AS_Vector2d(pX, pY)
    End Sub
    ''' <summary>
    ''' Reports the side variant as two flags. Both stay False for plain Seitlich and for every
    ''' non-side type.
    ''' </summary>
    Public Sub GetMitteUnten(ByRef pIsMitte As Boolean, ByRef pIsUnten As Boolean)
        pIsMitte = False
        pIsUnten = False
        If (_Typ = AS_EbenenTyp.SeitlichMitte) Then
            pIsMitte = True
        ElseIf (_Typ = AS_EbenenTyp.SeitlichUnten) Then
            pIsUnten = True
        End If
    End Sub
    ''' <summary>
    ''' Only side planes change. pIsMitte wins when both flags are True, and two False flags give
    ''' Seitlich, so passing in GetMitteUnten's output restores the type.
    ''' </summary>
    Public Sub SetMitteUnten(ByVal pIsMitte As Boolean, ByVal pIsUnten As Boolean)
        If (IsSeitlich) Then
            If (pIsMitte) Then
                _Typ = AS_EbenenTyp.SeitlichMitte
            ElseIf (pIsUnten) Then
                _Typ = AS_EbenenTyp.SeitlichUnten
            Else
                _Typ = AS_EbenenTyp.Seitlich
            End If
        End If
    End Sub
    ''' <summary>
    ''' Seitlich returns -pY and SeitlichUnten returns pY. SeitlichMitte and every other type return
    ''' 0.
    ''' </summary>
    Public Function GetOffsetZ(ByVal pY As Double) As Double
        If (_Typ = AS_EbenenTyp.Seitlich) Then
            Return (-pY)
        ElseIf (_Typ = AS_EbenenTyp.SeitlichUnten) Then
            Return (pY)
        End If
        Return (0)
    End Function

    ''' <summary>
    ''' Decides whether the plane takes part in pass pType. When pGetEnabled is False, it also maps
    ''' P1 and P2 into that pass's coordinates through the ByRef outputs. pIsVonoben is set on every
    ''' call and is True only for the Top, PostTop, MultiPurposeTop and PostFront passes. Outputs
    ''' that a branch does not write keep the caller's values.
    ''' </summary>
    Public Function CncEnabled(ByVal pType As AS_Plate.AS_CncExportType, ByVal pGoThroughEnabled As Boolean, ByVal pStaerke As Double,
                               ByVal pLengthX1 As Double, ByVal pLengthX2 As Double, ByVal pLengthY As Double, ByVal pLengthY2 As Double, ByVal pGetEnabled As Boolean,
                               ByVal pP1X As Double, ByVal pP1Y As Double, ByVal pP1Z As Double, ByVal pP2X As Double, ByVal pP2Y As Double, ByVal pP2Z As Double,
                               ByRef pRetP1X As Double, ByRef pRetP1Y As Double, ByRef pRetP1Z As Double, ByRef pRetP2X As Double, ByRef pRetP2Y As Double, ByRef pRetP2Z As Double, ByRef pIsVonoben As Boolean) As Boolean
        Dim pRet As Boolean = False
        Dim lIsVonOben As Boolean = False
        Select Case pType
            Case AS_Plate.AS_CncExportType.Top, AS_Plate.AS_CncExportType.PostTop, AS_Plate.AS_CncExportType.MultiPurposeTop
                lIsVonOben = True
                ' These passes take VonOben and side planes. A VonUnten plane joins only when
                ' pGoThroughEnabled is set and the pass is exactly Top, not PostTop or
                ' MultiPurposeTop.
                If (_Typ = AS_EbenenTyp.VonOben OrElse IsSeitlich) Then
                    pRet = True
                ElseIf (pGoThroughEnabled AndAlso _Typ = AS_EbenenTyp.VonUnten AndAlso pType = AS_Plate.AS_CncExportType.Top) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.PostFront
                lIsVonOben = True
                ' PostFront sets lIsVonOben but accepts only VonOben planes.
                If (_Typ = AS_EbenenTyp.VonOben) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.Bottom, AS_Plate.AS_CncExportType.PostBottom, AS_Plate.AS_CncExportType.MultiPurposeBottom
                ' This mirrors the Top rule: VonUnten and side planes, plus VonOben with
                ' pGoThroughEnabled only in the plain Bottom pass. PostBack below accepts only
                ' VonUnten.
                If (_Typ = AS_EbenenTyp.VonUnten OrElse IsSeitlich) Then
                    pRet = True
                ElseIf (pGoThroughEnabled AndAlso _Typ = AS_EbenenTyp.VonOben AndAlso pType = AS_Plate.AS_CncExportType.Bottom) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.PostBack
                If (_Typ = AS_EbenenTyp.VonUnten) Then
                    pRet = True
                End If
        End Select
        pIsVonoben = lIsVonOben
        If (pRet) Then
            ' With pGetEnabled set, the answer returns at once and no output coordinate is
            ' written.
            If (pGetEnabled) Then
                Return (True)
            Else
                Dim pCoord As New AS_CoordinatenSystem
                Dim pZ As Double, pZ2 As Double
                Dim pOffset As Double, pOffsetX As Double
                Select Case _Typ
                    ' With lIsVonOben set, VonOben points shift by (pLengthX1, pLengthY).
                    ' Otherwise X is mirrored against pLengthX2. For example, P1 (10,5) with
                    ' pLengthX1 100, pLengthX2 600 and pLengthY 20 gives (110,25) or (590,25). No
                    ' Z output is written for VonOben or VonUnten.
                    Case AS_EbenenTyp.VonOben
                        If (lIsVonOben) Then
                            pRetP1X = pP1X + pLengthX1
                            pRetP1Y = pP1Y + pLengthY
                            pRetP2X = pP2X + pLengthX1
                            pRetP2Y = pP2Y + pLengthY
                        Else
                            pRetP1X = pLengthX2 - pP1X
                            pRetP1Y = pP1Y + pLengthY
                            pRetP2X = pLengthX2 - pP2X
                            pRetP2Y = pP2Y + pLengthY
                        End If
                    Case AS_EbenenTyp.VonUnten
                        ' VonUnten planes also negate Y before pLengthY is added.
                        If (lIsVonOben) Then
                            pRetP1X = pP1X + pLengthX1
                            pRetP1Y = -pP1Y + pLengthY
                            pRetP2X = pP2X + pLengthX1
                            pRetP2Y = -pP2Y + pLengthY
                        Else
                            pRetP1X = pLengthX2 - pP1X
                            pRetP1Y = -pP1Y + pLengthY
                            pRetP2X = pLengthX2 - pP2X
                            pRetP2Y = -pP2Y + pLengthY
                        End If
                    Case AS_EbenenTyp.Seitlich, AS_EbenenTyp.SeitlichMitte, AS_EbenenTyp.SeitlichUnten
                        pZ = 0
                        pZ2 = 0
                        pOffsetX = pStaerke
                        pOffset = 0
                        ' At an incline of 90, pOffsetX stays pStaerke and pOffset stays 0, so a
                        ' side plane needs no shift along _Vektor. pOffsetX replaces pStaerke in
                        ' every depth below.
                        If Math.Abs(_Neigung - 90) > AS_Static.IdentischToleranz Then
                            pOffsetX /= Mathe.Sin(_Neigung)
                            pOffset = pStaerke * Mathe.Tan(_Neigung - 90)
                        End If
                        ' SeitlichUnten measures the depth back from pOffsetX. SeitlichMitte sits
                        ' at half of pOffsetX regardless of the input Z. Seitlich only negates the
                        ' input Z.
                        If (_Typ = AS_EbenenTyp.SeitlichUnten) Then
                            pZ = pOffsetX - pP1Z
                            pZ2 = pOffsetX - pP2Z
                        ElseIf (_Typ = AS_EbenenTyp.SeitlichMitte) Then
                            pZ = pOffsetX / 2
                            pZ2 = pOffsetX / 2
                        Else
                            pZ = -pP1Z
                            pZ2 = -pP2Z
                        End If
                        If (lIsVonOben) Then
                            pRetP1X = pP1X + pLengthX1
                            pRetP1Y = pP1Y + pLengthY
                            pRetP2X = pP2X + pLengthX1
                            pRetP2Y = pP2Y + pLengthY
                        Else
                            ' The points move back by pOffset along _Vektor. They are ByVal
                            ' parameters, so the caller's values are unchanged. In both branches
                            ' the depth then flips to pOffsetX - pZ. For example, Seitlich with
                            ' pStaerke 19, incline 90 and pP1Z -3 gives 3 with lIsVonOben and 16
                            ' without.
                            pP1X -= pOffset * _Vektor.X
                            pP1Y -= pOffset * _Vektor.Y
                            pP2X -= pOffset * _Vektor.X
                            pP2Y -= pOffset * _Vektor.Y
                            ' PostBottom keeps X unmirrored and negates Y, then subtracts
                            ' pLengthY2. The other passes without lIsVonOben mirror X against
                            ' pLengthX2.
                            If (pType = AS_Plate.AS_CncExportType.PostBottom) Then
                                pRetP1X = pP1X + pLengthX1
                                pRetP1Y = -pP1Y + -pLengthY2
                                pRetP2X = pP2X + pLengthX1
                                pRetP2Y = -pP2Y + -pLengthY2
                                pZ = pOffsetX - pZ
                                pZ2 = pOffsetX - pZ2
                            Else
                                pRetP1X = pLengthX2 - pP1X
                                pRetP1Y = pP1Y + pLengthY
                                pRetP2X = pLengthX2 - pP2X
                                pRetP2Y = pP2Y + pLengthY
                                pZ = pOffsetX - pZ
                                pZ2 = pOffsetX - pZ2
                            End If
                        End If
                        pRetP1Z = pZ
                        pRetP2Z = pZ2
                End Select
                Return (True)
            End If
        End If
        Return (False)
    End Function
    ''' <summary>
    ''' Answers only whether the plane belongs to pType. Besides Top and Bottom it covers the
    ''' sawing, SeiteEinschnitt, SeiteEinschnittLoechle and Bridges passes. Export types not listed
    ''' fall to Case Else and return False.
    ''' </summary>
    Public Function CncEnabled(ByVal pType As AS_Plate.AS_CncExportType, ByVal pGoThroughEnabled As Boolean, ByVal pStaerke As Double, ByVal pUmfassungsBox As AS_BoundingBox2d) As Boolean
        Dim pRet As Boolean = False
        Dim pIsVonOben As Boolean = False
        Select Case pType
            Case AS_Plate.AS_CncExportType.Saegen
                ' A Saegen pass accepts every plane type.
                pRet = True
            Case AS_Plate.AS_CncExportType.SeiteEinschnitt1
                If (_Typ = AS_EbenenTyp.VonOben) Then
                    pRet = True
                ElseIf (pGoThroughEnabled AndAlso _Typ = AS_EbenenTyp.VonUnten) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.SeiteEinschnitt2
                If (_Typ = AS_EbenenTyp.VonUnten) Then
                    pRet = True
                ElseIf (pGoThroughEnabled AndAlso _Typ = AS_EbenenTyp.VonOben) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.SeiteEinschnittLoechle1
                ' Requires a side plane whose direction points along +Y within
                ' MatheParallelToleranz and whose Position.Y lies on the box's MinY within the
                ' same tolerance. SeiteEinschnittLoechle2 below is the same test with -Y and MaxY.
                If (IsSeitlich AndAlso
                    Math.Abs(_Vektor.X) < AS_Static.MatheParallelToleranz AndAlso
                    _Vektor.Y > 0 AndAlso
                    Math.Abs(_Position.Y - pUmfassungsBox.MinY) < AS_Static.MatheParallelToleranz) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.SeiteEinschnittLoechle2
                If (IsSeitlich AndAlso
                    Math.Abs(_Vektor.X) < AS_Static.MatheParallelToleranz AndAlso
                    _Vektor.Y < 0 AndAlso
                    Math.Abs(_Position.Y - pUmfassungsBox.MaxY) < AS_Static.MatheParallelToleranz) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.Top, AS_Plate.AS_CncExportType.BridgesTop
                pIsVonOben = True
                ' BridgesTop and BridgesBottom follow the Top and Bottom rules, but
                ' pGoThroughEnabled counts only for plain Top and Bottom. BridgesFront accepts
                ' only VonOben and BridgesBack only VonUnten.
                If (_Typ = AS_EbenenTyp.VonOben OrElse IsSeitlich) Then
                    pRet = True
                ElseIf (pGoThroughEnabled AndAlso _Typ = AS_EbenenTyp.VonUnten AndAlso pType = AS_Plate.AS_CncExportType.Top) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.BridgesFront
                pIsVonOben = True
                If (_Typ = AS_EbenenTyp.VonOben) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.Bottom, AS_Plate.AS_CncExportType.BridgesBottom
                If (_Typ = AS_EbenenTyp.VonUnten OrElse IsSeitlich) Then
                    pRet = True
                ElseIf (pGoThroughEnabled AndAlso _Typ = AS_EbenenTyp.VonOben AndAlso pType = AS_Plate.AS_CncExportType.Bottom) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.BridgesBack
                If (_Typ = AS_EbenenTyp.VonUnten) Then
                    pRet = True
                End If
            Case Else
        End Select
        Return (pRet)
    End Function
    ''' <summary>
    ''' Uses the same selection as the short CncEnabled for the Saegen, SeiteEinschnitt and
    ''' SeiteEinschnittLoechle passes. Every other pType returns False. When a pass is accepted and
    ''' pGetEnabled is False, P1 and P2 are mapped without mirroring X.
    ''' </summary>
    Public Function CncEnabledPost(ByVal pType As AS_Plate.AS_CncExportType, ByVal pGoThroughEnabled As Boolean, ByVal pStaerke As Double, ByVal pUmfassungsBox As AS_BoundingBox2d,
                               ByVal pLengthX1 As Double, ByVal pLengthX2 As Double, ByVal pLengthY As Double, ByVal pLengthY2 As Double, ByVal pGetEnabled As Boolean,
                               ByVal pP1X As Double, ByVal pP1Y As Double, ByVal pP1Z As Double, ByVal pP2X As Double, ByVal pP2Y As Double, ByVal pP2Z As Double,
                               ByRef pRetP1X As Double, ByRef pRetP1Y As Double, ByRef pRetP1Z As Double, ByRef pRetP2X As Double, ByRef pRetP2Y As Double, ByRef pRetP2Z As Double, ByRef pIsVonoben As Boolean) As Boolean
        Dim pRet As Boolean = False
        Dim lIsVonOben As Boolean = False
        Select Case pType
            Case AS_Plate.AS_CncExportType.Saegen
                pRet = True
            Case AS_Plate.AS_CncExportType.SeiteEinschnitt1
                If (_Typ = AS_EbenenTyp.VonOben) Then
                    pRet = True
                ElseIf (pGoThroughEnabled AndAlso _Typ = AS_EbenenTyp.VonUnten) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.SeiteEinschnitt2
                If (_Typ = AS_EbenenTyp.VonUnten) Then
                    pRet = True
                ElseIf (pGoThroughEnabled AndAlso _Typ = AS_EbenenTyp.VonOben) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.SeiteEinschnittLoechle1
                If (IsSeitlich AndAlso
                    Math.Abs(_Vektor.X) < AS_Static.MatheParallelToleranz AndAlso
                    _Vektor.Y > 0 AndAlso
                    Math.Abs(_Position.Y - pUmfassungsBox.MinY) < AS_Static.MatheParallelToleranz) Then
                    pRet = True
                End If
            Case AS_Plate.AS_CncExportType.SeiteEinschnittLoechle2
                If (IsSeitlich AndAlso
                    Math.Abs(_Vektor.X) < AS_Static.MatheParallelToleranz AndAlso
                    _Vektor.Y < 0 AndAlso
                    Math.Abs(_Position.Y - pUmfassungsBox.MaxY) < AS_Static.MatheParallelToleranz) Then
                    pRet = True
                End If
            Case Else
        End Select
        If (pRet) Then
            If (pGetEnabled) Then
                Return (True)
            Else
                Dim pCoord As New AS_CoordinatenSystem
                Dim pZ As Double, pZ2 As Double
                Dim pOffset As Double, pOffsetX As Double
                Select Case _Typ
                    Case AS_EbenenTyp.VonOben
                        pRetP1X = pP1X + pLengthX1
                        pRetP1Y = pP1Y + pLengthY
                        pRetP2X = pP2X + pLengthX1
                        pRetP2Y = pP2Y + pLengthY
                    Case AS_EbenenTyp.VonUnten
                        ' VonUnten points keep their Y sign and shift by -pLengthY2 instead of
                        ' pLengthY.
                        pRetP1X = pP1X + pLengthX1
                        pRetP1Y = pP1Y + -pLengthY2
                        pRetP2X = pP2X + pLengthX1
                        pRetP2Y = pP2Y + -pLengthY2
                    Case AS_EbenenTyp.Seitlich, AS_EbenenTyp.SeitlichMitte, AS_EbenenTyp.SeitlichUnten
                        pZ = 0
                        pZ2 = 0
                        pOffsetX = pStaerke
                        pOffset = 0
                        ' The incline handling and the depth per variant match the long
                        ' CncEnabled.
                        If Math.Abs(_Neigung - 90) > AS_Static.IdentischToleranz Then
                            pOffsetX /= Mathe.Sin(_Neigung)
                            pOffset = pStaerke * Mathe.Tan(_Neigung - 90)
                        End If
                        If (_Typ = AS_EbenenTyp.SeitlichUnten) Then
                            pZ = pOffsetX - pP1Z
                            pZ2 = pOffsetX - pP2Z
                        ElseIf (_Typ = AS_EbenenTyp.SeitlichMitte) Then
                            pZ = pOffsetX / 2
                            pZ2 = pOffsetX / 2
                        Else
                            pZ = -pP1Z
                            pZ2 = -pP2Z
                        End If
                        If (pType = AS_Plate.AS_CncExportType.PostFront) Then
                            pRetP1X = _Position.X + pP1X + pLengthX1
                            pRetP1Y = pOffsetX - pZ
                            pRetP2X = _Position.X + pP2X + pLengthX1
                            pRetP2Y = pOffsetX - pZ2
                        Else
                            ' The depth becomes the Y output, and the plane's Position.X is added
                            ' to X. No Z output is written. For example, SeitlichMitte with
                            ' pStaerke 20 at incline 90 gives Y = 10 for both points.
                            pRetP1X = _Position.X + pP1X + pLengthX1
                            pRetP1Y = pZ
                            pRetP2X = _Position.X + pP2X + pLengthX1
                            pRetP2Y = pZ2
                        End If
                End Select
                Return (True)
            End If
        Else
            Return (pRet)
        End If
    End Function
    ''' <summary>
    ''' Maps one point for pType without checking whether the plane is enabled. Only Top, PostFront
    ''' and PostTop set pIsVonOben. Bottom, PostBottom and every other type take the other branch.
    ''' pRetP1Z is written only for side planes.
    ''' </summary>
    Public Sub CncTransform(ByVal pType As AS_Plate.AS_CncExportType, ByVal pStaerke As Double,
                           ByVal pLengthX1 As Double, ByVal pLengthX2 As Double, ByVal pLengthY As Double,
                           ByVal pP1X As Double, ByVal pP1Y As Double, ByRef pRetP1X As Double, ByRef pRetP1Y As Double, ByRef pRetP1Z As Double)
        Dim pIsVonOben As Boolean = False

        Select Case pType
            Case AS_Plate.AS_CncExportType.Top, AS_Plate.AS_CncExportType.PostFront, AS_Plate.AS_CncExportType.PostTop
                pIsVonOben = True
            Case AS_Plate.AS_CncExportType.Bottom
            Case AS_Plate.AS_CncExportType.PostBottom
        End Select
        Dim pCoord As New AS_CoordinatenSystem
        Dim pOffset As Double
        Select Case _Typ
            ' VonOben and VonUnten use the same X/Y mapping as the long CncEnabled.
            Case AS_EbenenTyp.VonOben
                If (pIsVonOben) Then
                    pRetP1X = pP1X + pLengthX1
                    pRetP1Y = pP1Y + pLengthY
                Else
                    pRetP1X = pLengthX2 - pP1X
                    pRetP1Y = pP1Y + pLengthY
                End If
            Case AS_EbenenTyp.VonUnten
                If (pIsVonOben) Then
                    pRetP1X = pP1X + pLengthX1
                    pRetP1Y = -pP1Y + pLengthY
                Else
                    pRetP1X = pLengthX2 - pP1X
                    pRetP1Y = -pP1Y + pLengthY
                End If
            Case AS_EbenenTyp.Seitlich, AS_EbenenTyp.SeitlichMitte, AS_EbenenTyp.SeitlichUnten
                ' The side depth ignores both the incline and any input Z. It is 0 for Seitlich,
                ' pStaerke for SeitlichUnten and half of pStaerke for SeitlichMitte. Without
                ' pIsVonOben it becomes pStaerke minus that value. For example, pStaerke 20 gives
                ' 20 or 0 for SeitlichUnten, and 10 either way for SeitlichMitte.
                pOffset = 0
                If (_Typ = AS_EbenenTyp.SeitlichUnten) Then
                    pOffset = pStaerke
                ElseIf (_Typ = AS_EbenenTyp.SeitlichMitte) Then
                    pOffset = pStaerke / 2
                End If
                If (pIsVonOben) Then
                    pRetP1X = pP1X + pLengthX1
                    pRetP1Y = pP1Y + pLengthY
                Else
                    ' Side points are mirrored in X without the shift along _Vektor that
                    ' CncEnabled applies.
                    pRetP1X = pLengthX2 - pP1X
                    pRetP1Y = pP1Y + pLengthY
                    pOffset = pStaerke - pOffset
                End If
                pRetP1Z = pOffset
        End Select
        Return
    End Sub
End Class
