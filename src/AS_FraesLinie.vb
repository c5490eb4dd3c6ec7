''' <summary>
''' Models one milling line on a panel: a base polyline with width, depth, tilt, a reference plane
''' and a correction side, plus optional edge profiles for rounding, chamfer or a shaped profile.
''' The constructors and SetOffsetZ call CreateUmrissPoints, which derives the outline points. For
''' profile types it also builds the profile cross-section and one offset line per lateral step.
''' GetFaces and GetFaces3d map those 2D results into 3D through a coordinate system built from
''' WinkelVektor and Neigung. GetSaveData and GetData write three consecutive records, which the
''' record-reading constructor reads back, while Move, Rotate and SetToolIndex change state without
''' rebuilding the outline.
''' </summary>
Public Class AS_FraesLinie

    ''' <summary>
    ''' Entry and exit kinds default to Senkrecht, which is also what the save-format decoders fall
    ''' back to for unknown codes.
    ''' </summary>
    Private _EinfahrTyp As EintauchTyp = EintauchTyp.Senkrecht
    Private _AusfahrTyp As EintauchTyp = EintauchTyp.Senkrecht
    ''' <summary>
    ''' Persisted only by GetSaveData, in Farb of record one; GetData does not export it.
    ''' </summary>
    Private _Priority As Integer = 0
    ''' <summary>
    ''' Moved by Move and Rotate for top and bottom planes only; side planes move their Ebene
    ''' instead. Saved in X1/Y1 of record three.
    ''' </summary>
    Private _Position As AS_Point2d
    ''' <summary>
    ''' Base path of the line; CreateUmrissPoints, SetOffsetZ, GetOffsetZ, LinesCount and both face
    ''' builders read it, so it must be assigned before any of them run.
    ''' </summary>
    Public Polyline As AS_BisetPolyline
    ''' <summary>
    ''' Outline points from CreateOffsetSymbol2Line; the face builders treat the first 16 entries as
    ''' 8 point pairs and, when more exist, the entries from index 16 onward as a closed outline
    ''' ring.
    ''' </summary>
    Public UmrissPoints As New ArrayList
    ''' <summary>
    ''' One point list per distinct lateral X value of the profile, built by CreateOffsetLines;
    ''' profile vertices refer to these lists through their Kenn value.
    ''' </summary>
    Public UmrissPointLines As New ArrayList
    ''' <summary>
    ''' Profile cross-section for non-roughing types: X is the lateral offset with its sign set by
    ''' the correction side, Y the depth, Kenn the index into UmrissPointLines and Color a 0/1 flag
    ''' passed on to the 3D faces.
    ''' </summary>
    Public ProfilPolyline As New AS_Polyline
    Private _Breite As Double
    ''' <summary>
    ''' Direction combined with Neigung into the local coordinate system of GetFaces and GetFaces3d;
    ''' Move and Rotate transform it together with Position.
    ''' </summary>
    Private _WinkelVektor As AS_Vector2d
    ''' <summary>
    ''' Depth of the outline faces; for bottom milling on a top or bottom plane the face builders
    ''' use plate thickness minus Tiefe instead.
    ''' </summary>
    Private _Tiefe As Double
    ''' <summary>
    ''' Saved as Farb 1 or 0 in record two; together with a non-side plane it switches the face
    ''' depth to thickness minus Tiefe.
    ''' </summary>
    Private _IsFromBottom As Boolean
    ''' <summary>
    ''' Tilt in degrees; the value-based constructors turn values near 0 or 180 into 90, and a
    ''' single-axis mirror in Move replaces it by 180 minus itself.
    ''' </summary>
    Private _Neigung As Double
    ''' <summary>
    ''' Set only by the full constructor from the polyline; the other constructors leave it False.
    ''' </summary>
    Private _IsKnotsGeneigt As Boolean
    ''' <summary>
    ''' Reference plane; its Typ selects the branch in Move, Rotate, CreateUmrissPoints and
    ''' SetOffsetZ and the depth rule in the face builders.
    ''' </summary>
    Private _Ebene As AS_PlattenEbene
    ''' <summary>
    ''' Stored in the Layer field of record one.
    ''' </summary>
    Private _ToolIndex As Integer = 0
    Private _Index As Integer = 0
    ''' <summary>
    ''' Rounding radius read only by the Verrunden profile branch; record one stores it in Wnkl.
    ''' </summary>
    Private _RundungsRadius As Double = 0.0
    ''' <summary>
    ''' Chamfer size used for both the vertical and the lateral leg of the Fase profile.
    ''' </summary>
    Private _FaseHeight As Double = 0.0
    Private _ProfilHeight As Double = 0.0
    ''' <summary>
    ''' ProfilHeightOffset, ProfilWidth and ProfilWidthOffset are persisted multiplied by 10000 in
    ''' whole-number fields of record two.
    ''' </summary>
    Private _ProfilHeightOffset As Double = 0.0
    Private _ProfilWidth As Double = 0.0
    Private _ProfilWidthOffset As Double = 0.0
    ''' <summary>
    ''' Lateral shift of the outline; in profile mode a negative value enters before the profile
    ''' step and a positive one after it.
    ''' </summary>
    Private _OffsetX As Double = 0.0
    Private _OffsetY As Double = 0.0
    ''' <summary>
    ''' Defaults to Schrupper, ordinal 0, so objects built without a type take the simple outline
    ''' branch.
    ''' </summary>
    Private _FraeslineType As AS_FraeslineType
    Private _Korrektur As AS_Korrektur

    ''' <summary>
    ''' Save format codes differ from the enum order: Tangente is stored as 0, ViertelKreis as 1 and
    ''' Senkrecht as 2.
    ''' </summary>
    Public Enum EintauchTyp
        Senkrecht
        Tangente
        ViertelKreis
    End Enum

    ''' <summary>
    ''' Stored as 0, 1, 2 in Sicht of record two, matching the enum order; an unknown code on load
    ''' leaves the field at its default Middle.
    ''' </summary>
    Public Enum AS_Korrektur
        Middle
        Right
        Left
    End Enum

    ''' <summary>
    ''' Save records hold the enum ordinal 0 to 7, whereas SetToolIndex takes the separate code set
    ''' 0, 1, 20, 21, 30, 31, 40, 41.
    ''' </summary>
    Public Enum AS_FraeslineType
        Schrupper
        Schlichter
        Verrunden_Oben
        Verrunden_Unten
        Fase_Oben
        Fase_Unten
        Profil_Oben
        Profil_Unten
    End Enum

    Public Property Position() As AS_Point2d
        Get
            Position = _Position
        End Get
        Set(ByVal value As AS_Point2d)
            _Position = value
        End Set
    End Property

    Public Property EinfahrTyp() As EintauchTyp
        Get
            EinfahrTyp = _EinfahrTyp
        End Get
        Set(ByVal value As EintauchTyp)
            _EinfahrTyp = value
        End Set
    End Property

    Public Property AusfahrTyp() As EintauchTyp
        Get
            AusfahrTyp = _AusfahrTyp
        End Get
        Set(ByVal value As EintauchTyp)
            _AusfahrTyp = value
        End Set
    End Property

    Public Property Priority() As Integer
        Get
            Priority = _Priority
        End Get
        Set(ByVal value As Integer)
            _Priority = value
        End Set
    End Property

    Public Property IsKnotsGeneigt() As Boolean
        Get
            IsKnotsGeneigt = _IsKnotsGeneigt
        End Get
        Set(ByVal value As Boolean)
            _IsKnotsGeneigt = value
        End Set
    End Property

    Public Property OffsetX() As Double
        Get
            OffsetX = _OffsetX
        End Get
        Set(ByVal value As Double)
            _OffsetX = value
        End Set
    End Property

    Public Property OffsetY() As Double
        Get
            OffsetY = _OffsetY
        End Get
        Set(ByVal value As Double)
            _OffsetY = value
        End Set
    End Property

    Public Property ToolIndex() As Integer
        Get
            ToolIndex = _ToolIndex
        End Get
        Set(ByVal value As Integer)
            _ToolIndex = value
        End Set
    End Property

    Public Property IsFromBottom() As Boolean
        Get
            IsFromBottom = _IsFromBottom
        End Get
        Set(ByVal value As Boolean)
            _IsFromBottom = value
        End Set
    End Property

    ''' <summary>
    ''' True only for the rounding, chamfer and profile types once CreateUmrissPoints has built a
    ''' cross-section with more than two vertices and at least one offset line; both face builders
    ''' branch on it.
    ''' </summary>
    Public ReadOnly Property IsWithProfil() As Boolean
        Get
            If _FraeslineType <> AS_FraeslineType.Schrupper AndAlso _FraeslineType <> AS_FraeslineType.Schlichter Then
                If ProfilPolyline.Count > 2 AndAlso UmrissPointLines.Count > 0 Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' With a profile: (points in the first offset line + 1) times profile vertices, e.g. 10 points
    ''' and 6 vertices give 66, the per-edge record count GetFaces writes (one per point plus one
    ''' closing record) when every line has that length. Without a profile: the outline count, or
    ''' the polyline's count when fewer than two outline points exist.
    ''' </summary>
    Public ReadOnly Property GetFaceDataCount() As Double
        Get
            If IsWithProfil Then
                Dim lPointList As ArrayList = UmrissPointLines(0)
                Return (lPointList.Count + 1) * ProfilPolyline.Count
            Else
                If UmrissPoints.Count < 2 Then
                    Return Polyline.Count 'summe der punkte aller Profile = Summe aller Profil-Punkte
                Else
                    Return UmrissPoints.Count 'summe der punkte aller Profile = Summe aller Profil-Punkte
                End If
            End If
        End Get
    End Property

    Public Property RundungsRadius() As Double
        Get
            RundungsRadius = _RundungsRadius
        End Get
        Set(ByVal value As Double)
            _RundungsRadius = value
        End Set
    End Property

    Public Property FaseHeightt() As Double
        Get
            FaseHeightt = _FaseHeight
        End Get
        Set(ByVal value As Double)
            _FaseHeight = value
        End Set
    End Property

    Public Property ProfilHeight() As Double
        Get
            ProfilHeight = _ProfilHeight
        End Get
        Set(ByVal value As Double)
            _ProfilHeight = value
        End Set
    End Property

    Public Property ProfilHeightOffset() As Double
        Get
            ProfilHeightOffset = _ProfilHeightOffset
        End Get
        Set(ByVal value As Double)
            _ProfilHeightOffset = value
        End Set
    End Property

    Public Property ProfilWidth() As Double
        Get
            ProfilWidth = _ProfilWidth
        End Get
        Set(ByVal value As Double)
            _ProfilWidth = value
        End Set
    End Property

    Public Property ProfilWidthOffset() As Double
        Get
            ProfilWidthOffset = _ProfilWidthOffset
        End Get
        Set(ByVal value As Double)
            _ProfilWidthOffset = value
        End Set
    End Property

    Public Property FraeslineType() As AS_FraeslineType
        Get
            FraeslineType = _FraeslineType
        End Get
        Set(ByVal value As AS_FraeslineType)
            _FraeslineType = value
        End Set
    End Property

    ''' <summary>
    ''' Same fallback as the non-profile case of GetFaceDataCount: the polyline's count when the
    ''' outline has fewer than two points.
    ''' </summary>
    Public ReadOnly Property LinesCount() As Integer
        Get
            If UmrissPoints.Count < 2 Then
                Return Polyline.Count
            Else
                Return UmrissPoints.Count
            End If
        End Get
    End Property

    Public Property Index() As Integer
        Get
            Index = _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property

    Public Property Breite() As Double
        Get
            Breite = _Breite
        End Get
        Set(ByVal value As Double)
            _Breite = value
        End Set
    End Property

    Public Property WinkelVektor() As AS_Vector2d
        Get
            WinkelVektor = _WinkelVektor
        End Get
        Set(ByVal value As AS_Vector2d)
            _WinkelVektor = value
        End Set
    End Property

    Public Property Tiefe() As Double
        Get
            Tiefe = _Tiefe
        End Get
        Set(ByVal value As Double)
            _Tiefe = value
        End Set
    End Property

    Public Property Neigung() As Double
        Get
            Neigung = _Neigung
        End Get
        Set(ByVal value As Double)
            _Neigung = value
        End Set
    End Property

    Public Property Ebene() As AS_PlattenEbene
        Get
            Ebene = _Ebene
        End Get
        Set(ByVal value As AS_PlattenEbene)
            _Ebene = value
        End Set
    End Property

    Public Property Korrektur() As AS_Korrektur
        Get
            Korrektur = _Korrektur
        End Get
        Set(ByVal value As AS_Korrektur)
            _Korrektur = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves Polyline, Ebene, Position and WinkelVektor unset and builds no outline; they must be
    ''' filled before CreateUmrissPoints or the face builders are used.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Roughing and finishing form: FraeslineType stays at its default Schrupper and OffsetX at 0,
    ''' so the final CreateUmrissPoints call always takes the simple outline branch; IsKnotsGeneigt
    ''' is not computed here.
    ''' </summary>
    Public Sub New(ByVal pPolyline As AS_BisetPolyline, ByVal pBreite As Double, ByVal pWinkelVektor As AS_Vector2d, ByVal pTiefe As Double, ByVal pNeigung As Double, ByVal pEbene As AS_PlattenEbene, ByVal pKorrektur As AS_Korrektur, ByVal pIsFromBottom As Boolean, ByVal pEinfahrtTyp As EintauchTyp, ByVal pAusfahrtTyp As EintauchTyp, ByVal pPriority As Integer, ByVal pPosition As AS_Point2d)
        Polyline = pPolyline
        _Breite = pBreite
        _WinkelVektor = pWinkelVektor
        _Tiefe = pTiefe
        _IsFromBottom = pIsFromBottom
        ' A tilt within ParallelToleranz of 0 or 180 degrees is treated as 90, e.g. 0 or 180
        ' become 90 while 45 stays 45.
        If pNeigung > 180 - AS_Static.ParallelToleranz Or pNeigung < 0 + AS_Static.ParallelToleranz Then
            _Neigung = 90.0
        Else
            _Neigung = pNeigung
        End If
        _Ebene = pEbene
        _Korrektur = pKorrektur
        _Priority = pPriority
        _EinfahrTyp = pEinfahrtTyp
        _AusfahrTyp = pAusfahrtTyp
        _Position = pPosition
        ' Must come last because it reads Breite, OffsetX, Korrektur, FraeslineType, Ebene and
        ' Polyline, all assigned above.
        CreateUmrissPoints()

    End Sub

    ''' <summary>
    ''' Full form with profile parameters; every field is assigned before CreateUmrissPoints so the
    ''' profile branch sees the final offsets and dimensions.
    ''' </summary>
    Public Sub New(ByVal pPolyline As AS_BisetPolyline, ByVal pBreite As Double, ByVal pWinkelVektor As AS_Vector2d, ByVal pTiefe As Double, ByVal pNeigung As Double, ByVal pEbene As AS_PlattenEbene, ByVal pKorrektur As AS_Korrektur, ByVal pRundungsRadius As Double, ByVal pFaseHeight As Double, ByVal pProfilHeight As Double, ByVal pProfilHeightOffset As Double, ByVal pProfilWidth As Double, ByVal pProfilWidthOffset As Double, ByVal pFraeslineType As AS_FraeslineType, ByVal pOffsetX As Double, ByVal pOffsetY As Double, ByVal pToolIndex As Double, ByVal pIsFromBottom As Boolean, ByVal pEinfahrtTyp As EintauchTyp, ByVal pAusfahrtTyp As EintauchTyp, ByVal pPriority As Integer, ByVal pPosition As AS_Point2d)
        ' IsKnotsGeneigt is read after the polyline is stored.
        Polyline = pPolyline
        _IsKnotsGeneigt = Polyline.IsKnotsGeneigt()
        _Breite = pBreite
        _WinkelVektor = pWinkelVektor
        _Tiefe = pTiefe
        _IsFromBottom = pIsFromBottom
        ' Same tilt normalisation as the shorter constructor.
        If pNeigung > 180 - AS_Static.ParallelToleranz Or pNeigung < 0 + AS_Static.ParallelToleranz Then
            _Neigung = 90
        Else
            _Neigung = pNeigung
        End If
        _Ebene = pEbene
        _Korrektur = pKorrektur

        _RundungsRadius = pRundungsRadius
        _FaseHeight = pFaseHeight
        _ProfilHeight = pProfilHeight
        _ProfilHeightOffset = pProfilHeightOffset
        _ProfilWidth = pProfilWidth
        _ProfilWidthOffset = pProfilWidthOffset
        _FraeslineType = pFraeslineType
        _ToolIndex = pToolIndex
        _OffsetX = pOffsetX
        _OffsetY = pOffsetY

        _Priority = pPriority
        _EinfahrTyp = pEinfahrtTyp
        _AusfahrTyp = pAusfahrtTyp
        _Position = pPosition

        CreateUmrissPoints()

    End Sub

    ''' <summary>
    ''' Reads three consecutive save records starting at dataIndex and leaves dataIndex on the
    ''' third, the layout GetSaveData writes. Polyline is not assigned, CreateUmrissPoints is not
    ''' called, and the tilt is taken as stored without the 0/180 normalisation of the other
    ''' constructors.
    ''' </summary>
    Public Sub New(ByRef dataIndex As Integer, ByRef pData() As AS_Panel.AS_SaveData)
        Dim lEbenenTyp As AS_PlattenEbene.AS_EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben
        ' Sicht codes 0 to 4 select the plane type; any other value keeps VonOben.
        Select Case pData(dataIndex).Sicht
            Case 0
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben
            Case 1
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonUnten
            Case 2
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.Seitlich
            Case 3
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
            Case 4
                lEbenenTyp = AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
        End Select
        ' Record one: X1/Y1 are the plane position and Z1/X2 its vector; the plane starts with
        ' tilt 90 and gets its stored tilt from record three.
        _Ebene = New AS_PlattenEbene(lEbenenTyp, New AS_Point2d(pData(dataIndex).X1, pData(dataIndex).Y1), New AS_Vector2d(pData(dataIndex).Z1, pData(dataIndex).X2), 90)
        _OffsetX = pData(dataIndex).Y2
        _OffsetY = pData(dataIndex).Z2
        _RundungsRadius = pData(dataIndex).Wnkl
        _ToolIndex = pData(dataIndex).Layer
        _FraeslineType = pData(dataIndex).Nr1_spnr
        _Priority = pData(dataIndex).Farb
        ' St_art packs entry and exit as entry*10 + exit, e.g. 12 gives Fix(1.2) = 1 for
        ' ViertelKreis on entry and 12 - 10 = 2 for Senkrecht on exit.
        Dim lEinfahrte As Double = Fix(pData(dataIndex).St_art / 10)
        Dim lAusfahrte As Double = pData(dataIndex).St_art - lEinfahrte * 10
        Select Case lEinfahrte
            Case 0 : _EinfahrTyp = EintauchTyp.Tangente
            Case 1 : _EinfahrTyp = EintauchTyp.ViertelKreis
            Case 2 : _EinfahrTyp = EintauchTyp.Senkrecht
            Case Else : _EinfahrTyp = EintauchTyp.Senkrecht
        End Select
        Select Case lAusfahrte
            Case 0 : _AusfahrTyp = EintauchTyp.Tangente
            Case 1 : _AusfahrTyp = EintauchTyp.ViertelKreis
            Case 2 : _AusfahrTyp = EintauchTyp.Senkrecht
            Case Else : _AusfahrTyp = EintauchTyp.Senkrecht
        End Select

        ' Record two: width, tilt, angle vector, depth, correction, chamfer size and the profile
        ' dimensions.
        dataIndex += 1
        _Breite = pData(dataIndex).Z1
        _Neigung = pData(dataIndex).X2
        _WinkelVektor = New AS_Vector2d(pData(dataIndex).Y2, pData(dataIndex).Z2)
        _Tiefe = pData(dataIndex).Wnkl
        ' Correction codes other than 0 to 2 leave Korrektur at Middle.
        Select Case pData(dataIndex).Sicht
            Case 0 : _Korrektur = AS_Korrektur.Middle
            Case 1 : _Korrektur = AS_Korrektur.Right
            Case 2 : _Korrektur = AS_Korrektur.Left
        End Select
        _FaseHeight = pData(dataIndex).X1
        _ProfilHeight = pData(dataIndex).Y1
        ' These three whole-number fields hold the value times 10000, e.g. 2500 becomes 0.25.
        _ProfilHeightOffset = pData(dataIndex).Nr1_spnr / 10000
        _ProfilWidth = pData(dataIndex).Layer / 10000
        _ProfilWidthOffset = pData(dataIndex).St_art / 10000
        ' Only Farb = 1 means milling from the bottom; any other value reads as False.
        If pData(dataIndex).Farb = 1 Then
            _IsFromBottom = True
        Else
            _IsFromBottom = False
        End If

        ' Record three: the line position and the plane's stored tilt.
        dataIndex += 1
        _Position = New AS_Point2d(pData(dataIndex).X1, pData(dataIndex).Y1)
        _Ebene.Neigung = pData(dataIndex).Z2

    End Sub

    ''' <summary>
    ''' Export counterpart of GetSaveData: dataIndex is incremented before each of the three
    ''' records, so on entry it points at the last record already written and on return at the third
    ''' one written here. Layout mirrors the save records except that Priority is not exported.
    ''' </summary>
    Public Sub GetData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData() As AS_Panel.AS_ExportData)
        dataIndex += 1
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = _Ebene.Position.X
        pData(dataIndex).h1_sp = _Ebene.Position.Y
        pData(dataIndex).t1_sp = _Ebene.Vektor.X
        pData(dataIndex).w2_sp = _Ebene.Vektor.Y
        pData(dataIndex).h2_sp = _OffsetX
        pData(dataIndex).t2_sp = _OffsetY
        pData(dataIndex).wnkl_sp = _RundungsRadius
        ' Plane type back to the Sicht code 0 to 4 that the record constructor decodes.
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                pData(dataIndex).sicht_sp = 0
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                pData(dataIndex).sicht_sp = 1
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich
                pData(dataIndex).sicht_sp = 2
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
                pData(dataIndex).sicht_sp = 3
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                pData(dataIndex).sicht_sp = 4
        End Select
        pData(dataIndex).nr1_spnr_sp = _FraeslineType
        pData(dataIndex).layer_sp = _ToolIndex
        ' Inverse of the St_art decoding, e.g. Tangente in and Senkrecht out give 0*10 + 2 = 2,
        ' which decodes back to the same pair.
        Dim lEinfahrtTyp As Double = 0
        Dim lAusfahrtTyp As Double = 0
        Select Case _EinfahrTyp
            Case EintauchTyp.Tangente : lEinfahrtTyp = 0
            Case EintauchTyp.ViertelKreis : lEinfahrtTyp = 1
            Case EintauchTyp.Senkrecht : lEinfahrtTyp = 2
            Case Else : lEinfahrtTyp = 2
        End Select
        Select Case _AusfahrTyp
            Case EintauchTyp.Tangente : lAusfahrtTyp = 0
            Case EintauchTyp.ViertelKreis : lAusfahrtTyp = 1
            Case EintauchTyp.Senkrecht : lAusfahrtTyp = 2
            Case Else : lAusfahrtTyp = 2
        End Select
        pData(dataIndex).st_art_sp = lEinfahrtTyp * 10 + lAusfahrtTyp

        dataIndex += 1
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = _FaseHeight
        pData(dataIndex).h1_sp = _ProfilHeight
        pData(dataIndex).t1_sp = _Breite
        pData(dataIndex).w2_sp = _Neigung
        pData(dataIndex).h2_sp = _WinkelVektor.X
        pData(dataIndex).t2_sp = _WinkelVektor.Y
        pData(dataIndex).wnkl_sp = _Tiefe
        Select Case _Korrektur
            Case AS_Korrektur.Middle
                pData(dataIndex).sicht_sp = 0
            Case AS_Korrektur.Right
                pData(dataIndex).sicht_sp = 1
            Case AS_Korrektur.Left
                pData(dataIndex).sicht_sp = 2
        End Select
        ' The three fractional profile values are multiplied by 10000 and passed through Limit
        ' with the arguments 10000 and -10000 before storing; the record constructor divides by
        ' 10000 again.
        pData(dataIndex).nr1_spnr_sp = Limit(_ProfilHeightOffset * 10000, 10000, 10000, -10000, -10000)
        pData(dataIndex).layer_sp = Limit(_ProfilWidth * 10000, 10000, 10000, -10000, -10000)
        pData(dataIndex).st_art_sp = Limit(_ProfilWidthOffset * 10000, 10000, 10000, -10000, -10000)
        If _IsFromBottom = True Then
            pData(dataIndex).farb_sp = 1
        Else
            pData(dataIndex).farb_sp = 0
        End If

        ' Only the position and the plane tilt are set in the third record; its other fields keep
        ' whatever the array already held.
        dataIndex += 1
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = _Position.X
        pData(dataIndex).h1_sp = _Position.Y
        pData(dataIndex).t2_sp = _Ebene.Neigung

    End Sub

    ''' <summary>
    ''' Writes the three records the record constructor reads back, with the same pre-increment
    ''' convention as GetData; unlike GetData it also stores Priority in Farb of record one.
    ''' </summary>
    Public Sub GetSaveData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData() As AS_Panel.AS_SaveData)
        dataIndex += 1
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = _Ebene.Position.X
        pData(dataIndex).Y1 = _Ebene.Position.Y
        pData(dataIndex).Z1 = _Ebene.Vektor.X
        pData(dataIndex).X2 = _Ebene.Vektor.Y
        pData(dataIndex).Y2 = _OffsetX
        pData(dataIndex).Z2 = _OffsetY
        pData(dataIndex).Wnkl = _RundungsRadius
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                pData(dataIndex).Sicht = 0
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                pData(dataIndex).Sicht = 1
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich
                pData(dataIndex).Sicht = 2
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
                pData(dataIndex).Sicht = 3
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                pData(dataIndex).Sicht = 4
        End Select
        pData(dataIndex).Nr1_spnr = _FraeslineType
        pData(dataIndex).Layer = _ToolIndex
        pData(dataIndex).Farb = _Priority
        Dim lEinfahrtTyp As Double = 0
        Dim lAusfahrtTyp As Double = 0
        Select Case _EinfahrTyp
            Case EintauchTyp.Tangente : lEinfahrtTyp = 0
            Case EintauchTyp.ViertelKreis : lEinfahrtTyp = 1
            Case EintauchTyp.Senkrecht : lEinfahrtTyp = 2
            Case Else : lEinfahrtTyp = 2
        End Select
        Select Case _AusfahrTyp
            Case EintauchTyp.Tangente : lAusfahrtTyp = 0
            Case EintauchTyp.ViertelKreis : lAusfahrtTyp = 1
            Case EintauchTyp.Senkrecht : lAusfahrtTyp = 2
            Case Else : lAusfahrtTyp = 2
        End Select
        ' Same entry*10 + exit packing as GetData.
        pData(dataIndex).St_art = lEinfahrtTyp * 10 + lAusfahrtTyp

        dataIndex += 1
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = _FaseHeight
        pData(dataIndex).Y1 = _ProfilHeight
        pData(dataIndex).Z1 = _Breite
        pData(dataIndex).X2 = _Neigung
        pData(dataIndex).Y2 = _WinkelVektor.X
        pData(dataIndex).Z2 = _WinkelVektor.Y
        pData(dataIndex).Wnkl = _Tiefe
        Select Case _Korrektur
            Case AS_Korrektur.Middle
                pData(dataIndex).Sicht = 0
            Case AS_Korrektur.Right
                pData(dataIndex).Sicht = 1
            Case AS_Korrektur.Left
                pData(dataIndex).Sicht = 2
        End Select
        ' Same 10000 scaling as GetData, undone by the record constructor.
        pData(dataIndex).Nr1_spnr = Limit(_ProfilHeightOffset * 10000, 10000, 10000, -10000, -10000)
        pData(dataIndex).Layer = Limit(_ProfilWidth * 10000, 10000, 10000, -10000, -10000)
        pData(dataIndex).St_art = Limit(_ProfilWidthOffset * 10000, 10000, 10000, -10000, -10000)
        If _IsFromBottom = True Then
            pData(dataIndex).Farb = 1
        Else
            pData(dataIndex).Farb = 0
        End If

        dataIndex += 1
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = _Position.X
        pData(dataIndex).Y1 = _Position.Y
        pData(dataIndex).Z2 = _Ebene.Neigung

    End Sub

    ''' <summary>
    ''' Scale-and-shift per axis as new = shift + old * factor. Side planes delegate to the plane's
    ''' own Move; top and bottom planes update Position and WinkelVektor here. A negative product of
    ''' the two factors means exactly one axis is mirrored. The outline is not rebuilt.
    ''' </summary>
    Public Sub Move(ByVal pX As Double, ByVal pFaktorX As Double, ByVal pY As Double, ByVal pFaktorY As Double)
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Ebene.Move(pX, pFaktorX, pY, pFaktorY)
                ' A single-axis mirror on a side plane flips only the X part of the angle vector.
                If pFaktorX * pFaktorY < 0 Then
                    _WinkelVektor = New AS_Vector2d(-_WinkelVektor.X, _WinkelVektor.Y)
                End If
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                ' e.g. Position X 100 with pX 500 and factor -1 becomes 400.
                _Position.X = pX + (_Position.X * pFaktorX)
                _Position.Y = pY + (_Position.Y * pFaktorY)
                Dim lVektorX As Double = _WinkelVektor.X * pFaktorX
                Dim lVektorY As Double = _WinkelVektor.Y * pFaktorY
                Dim lWinkelVektorX As Double
                Dim lWinkelVektorY As Double
                ' The scaled vector replaces the old one only when VektorLaengs2d returns True;
                ' otherwise WinkelVektor is kept unchanged.
                If VektorLaengs2d(0, 0, lVektorX, lVektorY, lWinkelVektorX, lWinkelVektorY) = True Then
                    _WinkelVektor = New AS_Vector2d(lWinkelVektorX, lWinkelVektorY)
                End If
                ' A single-axis mirror turns the tilt into 180 minus itself, e.g. 60 becomes 120,
                ' and swaps Left and Right correction.
                If pFaktorX * pFaktorY < 0 Then
                    _Neigung = 180 - _Neigung
                    ReverseKorrektur()
                End If

            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                _Position.X = pX + (_Position.X * pFaktorX)
                ' For the bottom plane the Y shift enters negated, matching Rotate, which negates
                ' Y before and after transforming for this plane.
                _Position.Y = -pY + (_Position.Y * pFaktorY)
                Dim lVektorX As Double = _WinkelVektor.X * pFaktorX
                Dim lVektorY As Double = _WinkelVektor.Y * pFaktorY
                Dim lWinkelVektorX As Double
                Dim lWinkelVektorY As Double
                If VektorLaengs2d(0, 0, lVektorX, lVektorY, lWinkelVektorX, lWinkelVektorY) = True Then
                    _WinkelVektor = New AS_Vector2d(lWinkelVektorX, lWinkelVektorY)
                End If
                If pFaktorX * pFaktorY < 0 Then
                    _Neigung = 180 - _Neigung
                    ReverseKorrektur()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Rotation by a direction vector: for top planes the new X comes from TransformBy against
    ''' (pVektorX, pVektorY) and the new Y against its perpendicular (-pVektorY, pVektorX), applied
    ''' to Position and WinkelVektor; side planes delegate to the plane. Outline points are not
    ''' rebuilt.
    ''' </summary>
    Public Sub Rotate(ByVal pVektorX As Double, ByVal pVektorY As Double)
        Dim lX As Double = 0
        Dim lY As Double = 0
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Ebene.Rotate(pVektorX, pVektorY)
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                lX = TransformBy(0, 0, pVektorX, pVektorY, _Position.X, _Position.Y)
                lY = TransformBy(0, 0, -pVektorY, pVektorX, _Position.X, _Position.Y)
                _Position.X = lX
                _Position.Y = lY
                lX = TransformBy(0, 0, pVektorX, pVektorY, _WinkelVektor.X, _WinkelVektor.Y)
                lY = TransformBy(0, 0, -pVektorY, pVektorX, _WinkelVektor.X, _WinkelVektor.Y)
                _WinkelVektor = New AS_Vector2d(lX, lY)
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                ' Bottom plane: Y is negated, transformed like the top plane, then negated back,
                ' for both Position and WinkelVektor.
                lX = TransformBy(0, 0, pVektorX, pVektorY, _Position.X, -_Position.Y)
                lY = TransformBy(0, 0, -pVektorY, pVektorX, _Position.X, -_Position.Y)
                _Position.X = lX
                _Position.Y = -lY
                lX = TransformBy(0, 0, pVektorX, pVektorY, _WinkelVektor.X, -_WinkelVektor.Y)
                lY = TransformBy(0, 0, -pVektorY, pVektorX, _WinkelVektor.X, -_WinkelVektor.Y)
                _WinkelVektor = New AS_Vector2d(lX, -lY)
        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds UmrissPoints, and for profile types also ProfilPolyline and UmrissPointLines, from
    ''' Polyline, Breite, the offsets and Korrektur. It reads Ebene.Typ, so Ebene must be set first.
    ''' </summary>
    Public Sub CreateUmrissPoints()
        Dim lStartRight As Double = _Breite / 2 + _OffsetX
        Dim lStartLeft As Double = _Breite / 2 * -1 + _OffsetX
        Dim lAddLine As Double = _OffsetX
        Dim lExtention As Double = 1

        ' The bottom plane passes 1.5 instead of 1 as the extension argument to
        ' CreateOffsetSymbol2Line.
        If Ebene.Typ = AS_PlattenEbene.AS_EbenenTyp.VonUnten Then
            lExtention = 1.5
        End If

        If _FraeslineType = AS_FraeslineType.Schrupper OrElse _FraeslineType = AS_FraeslineType.Schlichter Then
            ' Right: band from OffsetX to Breite + OffsetX, 2 to 12 in the example; Left: from
            ' -Breite - OffsetX to -OffsetX, -12 to -2; the reference line sits on the inner edge.
            Select Case _Korrektur
                Case AS_Korrektur.Middle
                Case AS_Korrektur.Right
                    lStartRight = _Breite + _OffsetX
                    lStartLeft = 0 + _OffsetX
                    lAddLine = lStartLeft
                Case AS_Korrektur.Left
                    lStartRight = 0 - _OffsetX
                    lStartLeft = _Breite * (-1) - _OffsetX
                    lAddLine = lStartRight
            End Select
            ' Last argument False marks the simple outline; UmrissPointLines and ProfilPolyline
            ' keep their previous contents on this path.
            UmrissPoints = Polyline.CreateOffsetSymbol2Line(lAddLine, lStartLeft, lStartRight, lExtention, False)
        Else

            ' Profile branch: ProfilPolyline is rebuilt from scratch and lPointList collects each
            ' new lateral X; every vertex stores in Kenn the index of the latest list entry, so
            ' vertices on the same X share one offset line.
            ProfilPolyline = New AS_Polyline
            Dim lLinePointX As Double = 0
            Dim lLinePointY As Double = 0
            Dim lPointList As New ArrayList
            Dim lPointListID As Integer
            Dim lOffsetP1x As Double = 0
            Dim lOffsetP1y As Double = 0
            Dim lOffsetP2x As Double = 0
            Dim lOffsetP2y As Double = 0

            ' Offsets within IdentischToleranz count as zero. A negative OffsetX becomes the inner
            ' shift P1x and a positive one the outer shift P2x; a positive OffsetY becomes P1y and
            ' a negative one P2y.
            If Math.Abs(_OffsetX) < AS_Static.IdentischToleranz Then
                'nix
            Else
                If _OffsetX < 0 Then
                    lOffsetP1x = _OffsetX
                Else
                    lOffsetP2x = _OffsetX
                End If
            End If
            If Math.Abs(_OffsetY) < AS_Static.IdentischToleranz Then
                'nix
            Else
                If _OffsetY > 0 Then
                    lOffsetP1y = _OffsetY
                Else
                    lOffsetP2y = _OffsetY
                End If
            End If
            ' Right correction builds the profile toward +X, Left and Middle toward -X; every X
            ' below is multiplied by this sign.
            Dim lDirection As Double = -1
            Select Case _Korrektur
                Case AS_Korrektur.Middle
                Case AS_Korrektur.Right
                    lDirection = +1
                Case AS_Korrektur.Left
                    lDirection = -1
            End Select
            ' The reference line passed to CreateOffsetSymbol2Line is 0 for all profile types.
            lAddLine = 0
            Select Case _FraeslineType
                ' Rounding: start at (P1x, P2y), rise to height P1y + P2y + R, optionally step out
                ' by P2x, then two intermediate points from Cos and Sin of 30 and 60 times the
                ' radius, ending at lateral offset + R on the base height; Color 1 marks only the
                ' two intermediate points.
                Case AS_FraeslineType.Verrunden_Oben, AS_FraeslineType.Verrunden_Unten
                    Dim lSinusWert, lCosinusWert, lSinusWert2, lCosinusWert2 As Double
                    lSinusWert = _RundungsRadius - Cos(30) * _RundungsRadius
                    lCosinusWert = Sin(30) * _RundungsRadius
                    lSinusWert2 = _RundungsRadius - Cos(60) * _RundungsRadius
                    lCosinusWert2 = Sin(60) * _RundungsRadius
                    lLinePointX = lDirection * lOffsetP1x
                    lLinePointY = lOffsetP2y
                    lPointList.Add(lLinePointX)
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
                    ' The first vertex X is the inner band edge: the left edge for +X direction,
                    ' the right edge for -X.
                    If lDirection = 1 Then
                        lStartLeft = lLinePointX
                    Else
                        lStartRight = lLinePointX
                    End If
                    lLinePointX = lDirection * lOffsetP1x
                    lLinePointY = lOffsetP2y + lOffsetP1y + _RundungsRadius
                    ' No new list entry: this vertex shares the previous X and reuses its offset
                    ' line.
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
                    If lOffsetP2x > AS_Static.IdentischToleranz Then
                        lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x)
                        lLinePointY = lOffsetP2y + lOffsetP1y + _RundungsRadius
                        lPointList.Add(lLinePointX)
                        lPointListID = lPointList.Count - 1
                        ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
                    End If
                    lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x + lSinusWert)
                    lLinePointY = lOffsetP2y + lOffsetP1y + _RundungsRadius - lCosinusWert
                    lPointList.Add(lLinePointX)
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 1))
                    lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x + lSinusWert2)
                    lLinePointY = lOffsetP2y + lOffsetP1y + _RundungsRadius - lCosinusWert2
                    lPointList.Add(lLinePointX)
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 1))
                    lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x + _RundungsRadius)
                    lLinePointY = lOffsetP2y + lOffsetP1y
                    lPointList.Add(lLinePointX)
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
                    ' The outermost vertex X becomes the opposite band edge.
                    If lDirection = 1 Then
                        lStartRight = lLinePointX
                    Else
                        lStartLeft = lLinePointX
                    End If
                    ' With a positive Y offset a closing vertex drops back to the base height P2y.
                    If lOffsetP1y > AS_Static.IdentischToleranz Then
                        lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x + _RundungsRadius)
                        lLinePointY = lOffsetP2y
                        lPointListID = lPointList.Count - 1
                        ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
                    End If
                ' Chamfer example: no offsets, Left correction and FaseHeight 3 give vertices
                ' (0,0), (0,3) and (-3,0), lPointList [0, -3], right edge 0 and left edge -3.
                Case AS_FraeslineType.Fase_Oben, AS_FraeslineType.Fase_Unten
                    lLinePointX = lDirection * lOffsetP1x
                    lLinePointY = lOffsetP2y
                    lPointList.Add(lLinePointX)
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
                    If lDirection = 1 Then
                        lStartLeft = lLinePointX
                    Else
                        lStartRight = lLinePointX
                    End If
                    lLinePointX = lDirection * lOffsetP1x
                    lLinePointY = lOffsetP2y + lOffsetP1y + _FaseHeight
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 1))
                    If lOffsetP2x > AS_Static.IdentischToleranz Then
                        lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x)
                        lLinePointY = lOffsetP2y + lOffsetP1y + _FaseHeight
                        lPointList.Add(lLinePointX)
                        lPointListID = lPointList.Count - 1
                        ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 1))
                    End If
                    lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x + _FaseHeight)
                    lLinePointY = lOffsetP2y + lOffsetP1y
                    lPointList.Add(lLinePointX)
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 1))
                    If lDirection = 1 Then
                        lStartRight = lLinePointX
                    Else
                        lStartLeft = lLinePointX
                    End If
                    If lOffsetP1y > AS_Static.IdentischToleranz Then
                        lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x + _FaseHeight)
                        lLinePointY = lOffsetP2y
                        lPointListID = lPointList.Count - 1
                        ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
                    End If
                ' Shaped profile: base, up to ProfilHeight, out to ProfilWidthOffset at that
                ' height, out to ProfilWidth at height ProfilHeightOffset, then down to the base;
                ' five vertices, three of which add offset-line entries.
                Case AS_FraeslineType.Profil_Oben, AS_FraeslineType.Profil_Unten
                    lLinePointX = lDirection * lOffsetP1x
                    lLinePointY = lOffsetP2y
                    lPointList.Add(lLinePointX)
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
                    If lDirection = 1 Then
                        lStartLeft = lLinePointX
                    Else
                        lStartRight = lLinePointX
                    End If
                    lLinePointX = lDirection * lOffsetP1x
                    lLinePointY = lOffsetP2y + lOffsetP1y + _ProfilHeight
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
                    lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x + _ProfilWidthOffset)
                    lLinePointY = lOffsetP2y + lOffsetP1y + _ProfilHeight
                    lPointList.Add(lLinePointX)
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 1))
                    lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x + _ProfilWidth)
                    lLinePointY = lOffsetP2y + lOffsetP1y + _ProfilHeightOffset
                    lPointList.Add(lLinePointX)
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 1))
                    If lDirection = 1 Then
                        lStartRight = lLinePointX
                    Else
                        lStartLeft = lLinePointX
                    End If
                    lLinePointX = lDirection * (lOffsetP1x + lOffsetP2x + _ProfilWidth)
                    lLinePointY = lOffsetP2y
                    lPointListID = lPointList.Count - 1
                    ProfilPolyline.Add(New AS_Vertex2d(lLinePointX, lLinePointY, lPointListID, 0))
            End Select
            ' Both calls use the band edges set from the profile's inner and outer X; the face
            ' builders index the resulting UmrissPointLines by each vertex's Kenn behind a range
            ' check.
            UmrissPoints = Polyline.CreateOffsetSymbol2Line(lAddLine, lStartLeft, lStartRight, lExtention, True)
            UmrissPointLines = Polyline.CreateOffsetLines(lPointList, lStartLeft, lStartRight)

        End If

    End Sub

    ''' <summary>
    ''' Writes records pairing a point (X, Y, Z) with a second point (UntenX, UntenY, UntenZ),
    ''' pre-incrementing pDataIndex. Local 2D points map to 3D as Origin + x*VektorX + y*VektorY (+
    ''' depth*VektorZ), in the system obtained by transforming the export coordinate system into the
    ''' one built from WinkelVektor and Neigung.
    ''' </summary>
    Public Sub GetFaces(ByRef pDataIndex As Integer, ByVal pTypeNr As Integer, ByVal pIndex As Integer, ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pData() As AS_Panel.AS_ExportBisetVertex3d, ByVal pPlattenStaerke As Double, ByVal pIsEnabled As Boolean)
        Dim lWinkelSystem As New AS_CoordinatenSystem(_WinkelVektor, _Neigung)
        Dim lKS2 As New AS_CoordinatenSystem(pKoordinaten)
        Dim lSystem As AS_CoordinatenSystem = lKS2.TransformTo(lWinkelSystem)

        If IsWithProfil Then
            Dim lPointsList1 As ArrayList
            Dim lPointsList2 As ArrayList
            Dim lLinePoint As AS_Vertex2d
            Dim lPoint, lPoint2 As AS_Point3d
            Dim lLinePoint2 As AS_Vertex2d
            Dim lX, lY As Double
            Dim lListCounter, lPointCounter As Integer
            Dim lPointNr As Integer
            lListCounter = 0

            ' Exactly 16 outline points: emitted as 8 pairs 0-1, 2-3 up to 14-15 with LineType 10
            ' to 17.
            If UmrissPoints.Count = 16 Then

                lPointNr = 9
                lPointCounter = 0
                Do While lPointCounter <= 15 'Darstellung des normalen querschnitts
                    lPoint = UmrissPoints(lPointCounter)
                    lX = lPoint.X
                    lY = lPoint.Y
                    pDataIndex += 1
                    pData(pDataIndex).Color = pTypeNr
                    pData(pDataIndex).Kenn = pIndex
                    lPointNr += 1
                    pData(pDataIndex).LineType = lPointNr
                    pData(pDataIndex).IsEnabled = pIsEnabled
                    pData(pDataIndex).X = lSystem.Origin.X + (lX * lSystem.VektorX.X) + (lY * lSystem.VektorY.X)
                    pData(pDataIndex).Y = lSystem.Origin.Y + (lX * lSystem.VektorX.Y) + (lY * lSystem.VektorY.Y)
                    pData(pDataIndex).Z = lSystem.Origin.Z + (lX * lSystem.VektorX.Z) + (lY * lSystem.VektorY.Z)
                    lPoint = UmrissPoints(lPointCounter + 1)
                    lX = lPoint.X
                    lY = lPoint.Y
                    pData(pDataIndex).UntenX = lSystem.Origin.X + (lX * lSystem.VektorX.X) + (lY * lSystem.VektorY.X)
                    pData(pDataIndex).UntenY = lSystem.Origin.Y + (lX * lSystem.VektorX.Y) + (lY * lSystem.VektorY.Y)
                    pData(pDataIndex).UntenZ = lSystem.Origin.Z + (lX * lSystem.VektorX.Z) + (lY * lSystem.VektorY.Z)
                    lPointCounter += 2
                Loop
            End If

            ' Each profile edge runs from vertex i to i + 1, the last wrapping back to vertex 0;
            ' edges whose Kenn values do not index UmrissPointLines are skipped.
            For lPointLine As Integer = 0 To ProfilPolyline.Count - 1

                lLinePoint = ProfilPolyline.Vertex(lPointLine)
                If lPointLine = ProfilPolyline.Count - 1 Then
                    lLinePoint2 = ProfilPolyline.Vertex(0)
                Else
                    lLinePoint2 = ProfilPolyline.Vertex(lPointLine + 1)
                End If
                If lLinePoint.Kenn > -1 AndAlso lLinePoint.Kenn < UmrissPointLines.Count AndAlso lLinePoint2.Kenn > -1 AndAlso lLinePoint2.Kenn < UmrissPointLines.Count Then
                    lPointsList1 = UmrissPointLines(lLinePoint.Kenn)
                    lPointsList2 = UmrissPointLines(lLinePoint2.Kenn)

                    For lPointCounter = 0 To lPointsList1.Count - 1 'Darstellung Punkt of Seite 1
                        lPoint = lPointsList1(lPointCounter)
                        lX = lPoint.X
                        lY = lPoint.Y
                        pDataIndex += 1
                        pData(pDataIndex).Color = pTypeNr
                        pData(pDataIndex).Kenn = pIndex
                        pData(pDataIndex).IsEnabled = pIsEnabled
                        ' Depth is the negated profile Y along VektorZ, so a vertex at Y 3 lies 3
                        ' units along -VektorZ.
                        pData(pDataIndex).X = lSystem.Origin.X + (lX * lSystem.VektorX.X) + (lY * lSystem.VektorY.X) + ((lLinePoint.Y * -1) * lSystem.VektorZ.X)
                        pData(pDataIndex).Y = lSystem.Origin.Y + (lX * lSystem.VektorX.Y) + (lY * lSystem.VektorY.Y) + ((lLinePoint.Y * -1) * lSystem.VektorZ.Y)
                        pData(pDataIndex).Z = lSystem.Origin.Z + (lX * lSystem.VektorX.Z) + (lY * lSystem.VektorY.Z) + ((lLinePoint.Y * -1) * lSystem.VektorZ.Z)
                        If lPointCounter = lPointsList2.Count Then
                            lPoint2 = lPointsList2(0)
                        Else
                            lPoint2 = lPointsList2(lPointCounter)
                        End If
                        lX = lPoint2.X
                        lY = lPoint2.Y
                        pData(pDataIndex).UntenX = lSystem.Origin.X + (lX * lSystem.VektorX.X) + (lY * lSystem.VektorY.X) + ((lLinePoint2.Y * -1) * lSystem.VektorZ.X)
                        pData(pDataIndex).UntenY = lSystem.Origin.Y + (lX * lSystem.VektorX.Y) + (lY * lSystem.VektorY.Y) + ((lLinePoint2.Y * -1) * lSystem.VektorZ.Y)
                        pData(pDataIndex).UntenZ = lSystem.Origin.Z + (lX * lSystem.VektorX.Z) + (lY * lSystem.VektorY.Z) + ((lLinePoint2.Y * -1) * lSystem.VektorZ.Z)
                        ' After the last point of each edge a copy of that record with Kenn -1 is
                        ' appended, closing the edge's run of records.
                        If lPointCounter = lPointsList1.Count - 1 Then
                            pDataIndex += 1
                            pData(pDataIndex).Color = pTypeNr
                            pData(pDataIndex).Kenn = -1
                            pData(pDataIndex).IsEnabled = pIsEnabled
                            pData(pDataIndex).X = pData(pDataIndex - 1).X
                            pData(pDataIndex).Y = pData(pDataIndex - 1).Y
                            pData(pDataIndex).Z = pData(pDataIndex - 1).Z
                            pData(pDataIndex).UntenX = pData(pDataIndex - 1).UntenX
                            pData(pDataIndex).UntenY = pData(pDataIndex - 1).UntenY
                            pData(pDataIndex).UntenZ = pData(pDataIndex - 1).UntenZ
                        End If
                    Next
                End If

            Next

        Else
            ' Depth is Tiefe, or for bottom milling on a non-side plane the remaining thickness,
            ' e.g. thickness 19 and Tiefe 5 give 14.
            Dim lOffsetZ As Double = _Tiefe
            If _IsFromBottom AndAlso _Ebene.IsSeitlich = False Then lOffsetZ = pPlattenStaerke - _Tiefe
            ' Fewer than two outline points: the base polyline writes the records itself.
            If UmrissPoints.Count < 2 Then
                Polyline.GetFaces(pDataIndex, pTypeNr, pIndex, lOffsetZ, pKoordinaten, pData, _WinkelVektor, _Neigung, True)
            Else
                Dim lPoint As AS_Point3d
                Dim lX, lY As Double
                Dim lPointCounter As Integer
                Dim lPointNr As Integer = 9

                ' More than 16 points: the 8 pairs as above, then one record per ring point from
                ' the point to the same point shifted by -depth along VektorZ; with 2 to 16 points
                ' this branch writes nothing.
                If UmrissPoints.Count > 16 Then

                    lPointCounter = 0
                    Do While lPointCounter <= 15 'Darstellung des normalen querschnitts
                        lPoint = UmrissPoints(lPointCounter)
                        lX = lPoint.X
                        lY = lPoint.Y
                        pDataIndex += 1
                        pData(pDataIndex).Color = pTypeNr
                        pData(pDataIndex).Kenn = pIndex
                        lPointNr += 1
                        pData(pDataIndex).LineType = lPointNr
                        pData(pDataIndex).IsEnabled = pIsEnabled
                        pData(pDataIndex).X = lSystem.Origin.X + (lX * lSystem.VektorX.X) + (lY * lSystem.VektorY.X)
                        pData(pDataIndex).Y = lSystem.Origin.Y + (lX * lSystem.VektorX.Y) + (lY * lSystem.VektorY.Y)
                        pData(pDataIndex).Z = lSystem.Origin.Z + (lX * lSystem.VektorX.Z) + (lY * lSystem.VektorY.Z)
                        lPoint = UmrissPoints(lPointCounter + 1)
                        lX = lPoint.X
                        lY = lPoint.Y
                        pData(pDataIndex).UntenX = lSystem.Origin.X + (lX * lSystem.VektorX.X) + (lY * lSystem.VektorY.X)
                        pData(pDataIndex).UntenY = lSystem.Origin.Y + (lX * lSystem.VektorX.Y) + (lY * lSystem.VektorY.Y)
                        pData(pDataIndex).UntenZ = lSystem.Origin.Z + (lX * lSystem.VektorX.Z) + (lY * lSystem.VektorY.Z)
                        lPointCounter += 2
                    Loop
                    ' Indices 16 through Count inclusive, with Count wrapping to 16, so the ring's
                    ' first point is written again at the end; e.g. 20 points give 5 records.
                    For lPointCounter = 16 To UmrissPoints.Count
                        If lPointCounter = UmrissPoints.Count Then
                            lPoint = UmrissPoints(16)
                        Else
                            lPoint = UmrissPoints(lPointCounter)
                        End If
                        lX = lPoint.X
                        lY = lPoint.Y
                        pDataIndex += 1
                        pData(pDataIndex).Color = pTypeNr
                        pData(pDataIndex).Kenn = pIndex
                        pData(pDataIndex).IsEnabled = pIsEnabled
                        pData(pDataIndex).X = lSystem.Origin.X + (lX * lSystem.VektorX.X) + (lY * lSystem.VektorY.X)
                        pData(pDataIndex).Y = lSystem.Origin.Y + (lX * lSystem.VektorX.Y) + (lY * lSystem.VektorY.Y)
                        pData(pDataIndex).Z = lSystem.Origin.Z + (lX * lSystem.VektorX.Z) + (lY * lSystem.VektorY.Z)
                        pData(pDataIndex).UntenX = pData(pDataIndex).X + (-lOffsetZ * lSystem.VektorZ.X)
                        pData(pDataIndex).UntenY = pData(pDataIndex).Y + (-lOffsetZ * lSystem.VektorZ.Y)
                        pData(pDataIndex).UntenZ = pData(pDataIndex).Z + (-lOffsetZ * lSystem.VektorZ.Z)
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds AS_Face_vi clip faces of the milled volume in the same transformed system as
    ''' GetFaces. Side faces get increasing ids from 2 and the two caps use 0 and 1.
    ''' </summary>
    Public Function GetFaces3d(ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pPlattenStaerke As Double) As ArrayList
        Dim lFaceListe As New ArrayList
        Dim lEreichneteListe, lPointColor As Integer
        Dim lX, lY, lZ, lX2, lY2, lZ2, lX3, lY3, lZ3, lX4, lY4, lZ4 As Double

        lEreichneteListe = 0
        Dim lWinkelSystem As New AS_CoordinatenSystem(_WinkelVektor, _Neigung)
        Dim lKS2 As New AS_CoordinatenSystem(pKoordinaten)
        Dim lSystem As AS_CoordinatenSystem = lKS2.TransformTo(lWinkelSystem)
        Dim lUseBottom As Boolean = True

        ' Right correction reverses each side quad's vertex order and swaps which cap normal is
        ' flipped.
        If _Korrektur = AS_Korrektur.Right Then lUseBottom = False
        If IsWithProfil Then
            Dim lPointsList1 As ArrayList
            Dim lPointsList2 As ArrayList
            Dim lListCounter, lTopEdgeIndex, lBottomEdgeIndex As Integer
            Dim lLinePoint As AS_Vertex2d
            Dim lPoint As AS_Point3d
            Dim lLinePointX, lLinePointY As Double
            Dim lLinePoint2 As AS_Vertex2d

            lTopEdgeIndex = 0
            lBottomEdgeIndex = 0
            Dim lTopIsLarger, lBottomIsLarger As Boolean
            lTopIsLarger = False
            lBottomIsLarger = False
            Dim lTopEdgeFace, lBottomEdgeFace As AS_Face_vi
            ' The caps collect the first and the last point of every offset line; their normals
            ' start as +VektorZ and -VektorZ.
            lTopEdgeFace = New AS_Face_vi(New AS_Vector3d(lSystem.VektorZ.X, lSystem.VektorZ.Y, lSystem.VektorZ.Z), AS_Face_vi.Typ.Clip, 0)
            lBottomEdgeFace = New AS_Face_vi(New AS_Vector3d(-lSystem.VektorZ.X, -lSystem.VektorZ.Y, -lSystem.VektorZ.Z), AS_Face_vi.Typ.Clip, 1)

            ' Side face ids start at 2 because the counter is incremented before each face is
            ' created.
            lListCounter = 1
            Dim lPointPosiWasTrue As Boolean = False
            For lPointLine As Integer = 0 To ProfilPolyline.Count - 1

                lLinePoint = ProfilPolyline.Vertex(lPointLine)
                If lPointLine = ProfilPolyline.Count - 1 Then
                    lLinePoint2 = ProfilPolyline.Vertex(0)
                Else
                    lLinePoint2 = ProfilPolyline.Vertex(lPointLine + 1)
                End If

                If lLinePoint.Kenn > -1 AndAlso lLinePoint.Kenn < UmrissPointLines.Count AndAlso lLinePoint2.Kenn > -1 AndAlso lLinePoint2.Kenn < UmrissPointLines.Count Then
                    lPointsList1 = UmrissPointLines(lLinePoint.Kenn)
                    lPointsList2 = UmrissPointLines(lLinePoint2.Kenn)

                    ' The profile vertices' Color flags are passed on to the second and fourth
                    ' vertex of each quad.
                    If lLinePoint.Color = 1 Then lTopIsLarger = True Else lTopIsLarger = False
                    If lLinePoint2.Color = 1 Then lBottomIsLarger = True Else lBottomIsLarger = False

                    For lPointCounter As Integer = 0 To lPointsList1.Count - 1 'Darstellung Punkt of Seite 1
                        lPoint = lPointsList1(lPointCounter)
                        ' A ColorIndex of 1 on the first point of any offset line suppresses both
                        ' caps at the end.
                        If lPointCounter = 0 AndAlso lPoint.ColorIndex = 1 Then lPointPosiWasTrue = True
                        lLinePointX = lPoint.X
                        lLinePointY = lPoint.Y
                        lX = lSystem.Origin.X + (lLinePointX * lSystem.VektorX.X) + (lLinePointY * lSystem.VektorY.X) + ((lLinePoint.Y * -1) * lSystem.VektorZ.X)
                        lY = lSystem.Origin.Y + (lLinePointX * lSystem.VektorX.Y) + (lLinePointY * lSystem.VektorY.Y) + ((lLinePoint.Y * -1) * lSystem.VektorZ.Y)
                        lZ = lSystem.Origin.Z + (lLinePointX * lSystem.VektorX.Z) + (lLinePointY * lSystem.VektorY.Z) + ((lLinePoint.Y * -1) * lSystem.VektorZ.Z)

                        ' The matching point on the next vertex's line is taken at the same index.
                        lPoint = lPointsList2(lPointCounter)
                        lLinePointX = lPoint.X
                        lLinePointY = lPoint.Y
                        lX2 = lSystem.Origin.X + (lLinePointX * lSystem.VektorX.X) + (lLinePointY * lSystem.VektorY.X) + ((lLinePoint2.Y * -1) * lSystem.VektorZ.X)
                        lY2 = lSystem.Origin.Y + (lLinePointX * lSystem.VektorX.Y) + (lLinePointY * lSystem.VektorY.Y) + ((lLinePoint2.Y * -1) * lSystem.VektorZ.Y)
                        lZ2 = lSystem.Origin.Z + (lLinePointX * lSystem.VektorX.Z) + (lLinePointY * lSystem.VektorY.Z) + ((lLinePoint2.Y * -1) * lSystem.VektorZ.Z)

                        ' From the second point on, a quad joins the previous pair (lX4/lX3, saved
                        ' at the end of the last iteration) with the current pair (lX/lX2).
                        If lPointCounter > 0 Then
                            lListCounter += 1
                            Dim lNewFace As AS_Face_vi
                            lNewFace = New AS_Face_vi(New AS_Vector3d(lSystem.VektorZ.X, lSystem.VektorZ.Y, lSystem.VektorZ.Z), AS_Face_vi.Typ.Clip, lListCounter)
                            ' With lUseBottom the order is previous line1, previous line2, current
                            ' line2, current line1; otherwise the reverse, current line1 first.
                            If lUseBottom Then
                                lNewFace.Add(lX4, lY4, lZ4)
                                lNewFace.Add(lX3, lY3, lZ3, lBottomIsLarger)
                                lNewFace.Add(lX2, lY2, lZ2)
                                lNewFace.Add(lX, lY, lZ, lTopIsLarger)
                            Else
                                lNewFace.Add(lX, lY, lZ)
                                lNewFace.Add(lX2, lY2, lZ2, lBottomIsLarger)
                                lNewFace.Add(lX3, lY3, lZ3)
                                lNewFace.Add(lX4, lY4, lZ4, lTopIsLarger)
                            End If
                            lNewFace.UpdateOrigVektor()
                            lFaceListe.Add(lNewFace)
                            ' Remembers the index of this edge's first quad for the smoothing pass
                            ' below.
                            If lPointCounter = 1 Then lEreichneteListe = lFaceListe.Count - 1
                        End If
                        If lPointCounter = 0 Then lTopEdgeFace.Add(lX, lY, lZ)
                        If lPointCounter = lPointsList1.Count - 1 Then lBottomEdgeFace.Add(lX, lY, lZ)
                        lX4 = lX
                        lY4 = lY
                        lZ4 = lZ
                        lX3 = lX2
                        lY3 = lY2
                        lZ3 = lZ2
                    Next

                    ' Runs CheckRoundedEdges on each quad after this edge's first one against its
                    ' predecessor, passing edge indices 0 and 2.
                    If lFaceListe.Count > 1 Then
                        Dim lPrevFace, lFace As AS_Face_vi
                        lPrevFace = lFaceListe(lEreichneteListe)
                        Dim lStartEdge As Integer = 0
                        Dim lEndEdge As Integer = 2
                        For lCounter As Integer = lEreichneteListe + 1 To lFaceListe.Count - 1
                            lFace = lFaceListe(lCounter)
                            lFace.CheckRoundedEdges(lPrevFace, lStartEdge, lEndEdge)
                            lPrevFace = lFace
                        Next
                    End If

                End If
            Next
            ' Caps are inserted at the front, top last so it ends at index 0 and bottom at 1;
            ' lUseBottom decides which of the two gets its normal reversed.
            If lPointPosiWasTrue = False Then
                lBottomEdgeFace.UpdateOrigVektor()
                If lUseBottom = False Then lBottomEdgeFace.ReverseOrigNormal()
                lFaceListe.Insert(0, lBottomEdgeFace)
                lTopEdgeFace.UpdateOrigVektor()
                If lUseBottom Then lTopEdgeFace.ReverseOrigNormal()
                lFaceListe.Insert(0, lTopEdgeFace)
            End If
        Else
            ' Same depth rule as GetFaces.
            Dim lOffsetZ As Double = _Tiefe
            If _IsFromBottom AndAlso _Ebene.IsSeitlich = False Then lOffsetZ = pPlattenStaerke - _Tiefe

            ' Up to 16 outline points: the base polyline builds the faces.
            If UmrissPoints.Count < 17 Then
                lFaceListe = Polyline.GetFaces3d(pKoordinaten, lOffsetZ, _WinkelVektor, _Neigung)
            Else
                Dim lPoint As AS_Point3d
                Dim lPointX, lPointY As Double

                Dim lPointCounter, lListCounter As Integer

                Dim lNewTopFace As AS_Face_vi
                Dim lNewBottomFace As AS_Face_vi
                lNewTopFace = New AS_Face_vi(New AS_Vector3d(lSystem.VektorZ.X, lSystem.VektorZ.Y, lSystem.VektorZ.Z), AS_Face_vi.Typ.Clip, 0)
                lNewBottomFace = New AS_Face_vi(New AS_Vector3d(-lSystem.VektorZ.X, -lSystem.VektorZ.Y, -lSystem.VektorZ.Z), AS_Face_vi.Typ.Clip, 1)
                lListCounter = 1

                ' Walks the ring from index 16 and revisits index 16 at the end to close it; that
                ' wrap iteration adds no cap vertex, so each cap gets one vertex per ring point.
                For lPointCounter = 16 To UmrissPoints.Count
                    If lPointCounter = UmrissPoints.Count Then
                        lPoint = UmrissPoints(16)
                    Else
                        lPoint = UmrissPoints(lPointCounter)
                    End If
                    lPointX = lPoint.X
                    lPointY = lPoint.Y
                    lX4 = lSystem.Origin.X + (lPointX * lSystem.VektorX.X) + (lPointY * lSystem.VektorY.X)
                    lY4 = lSystem.Origin.Y + (lPointX * lSystem.VektorX.Y) + (lPointY * lSystem.VektorY.Y)
                    lZ4 = lSystem.Origin.Z + (lPointX * lSystem.VektorX.Z) + (lPointY * lSystem.VektorY.Z)
                    lX3 = lX4 + (-lOffsetZ * lSystem.VektorZ.X)
                    lY3 = lY4 + (-lOffsetZ * lSystem.VektorZ.Y)
                    lZ3 = lZ4 + (-lOffsetZ * lSystem.VektorZ.Z)
                    If lPointCounter < UmrissPoints.Count Then
                        lNewTopFace.Add(lX4, lY4, lZ4)
                        lNewBottomFace.Add(lX3, lY3, lZ3)
                    End If

                    ' From the second ring point on, a side quad joins the previous and current
                    ' top and bottom points unless the previous point's ColorIndex is above 0;
                    ' e.g. 20 uncoloured points give 4 quads.
                    If lPointCounter > 16 Then
                        If lPointColor > 0 Then
                        Else
                            lListCounter += 1
                            Dim lNewFace As AS_Face_vi
                            lNewFace = New AS_Face_vi(New AS_Vector3d(lSystem.VektorZ.X, lSystem.VektorZ.Y, lSystem.VektorZ.Z), AS_Face_vi.Typ.Clip, lListCounter)
                            ' Order: current top, current bottom, previous bottom, previous top.
                            lNewFace.Add(lX4, lY4, lZ4)
                            lNewFace.Add(lX3, lY3, lZ3)
                            lNewFace.Add(lX2, lY2, lZ2)
                            lNewFace.Add(lX, lY, lZ)
                            lNewFace.UpdateOrigVektor()
                            lFaceListe.Add(lNewFace)
                        End If
                    End If

                    lX = lX4
                    lY = lY4
                    lZ = lZ4
                    lX2 = lX3
                    lY2 = lY3
                    lZ2 = lZ3
                    ' The colour of the point just processed decides whether the next quad is
                    ' skipped; it starts at 0, so the first quad is always built.
                    lPointColor = lPoint.ColorIndex
                Next

                ' The ring is closed here: the first face is checked against the last one, passing
                ' edges 2 and 0, the reverse of the profile branch.
                If lFaceListe.Count > 1 Then
                    Dim lPrevFace, lFace As AS_Face_vi
                    lPrevFace = lFaceListe(lFaceListe.Count - 1)
                    Dim lStartEdge As Integer = 2
                    Dim lEndEdge As Integer = 0
                    For lCounter As Integer = 0 To lFaceListe.Count - 1
                        lFace = lFaceListe(lCounter)
                        lFace.CheckRoundedEdges(lPrevFace, lStartEdge, lEndEdge)
                        lPrevFace = lFace
                    Next
                End If

                ' Cap normals are set explicitly to -VektorZ and +VektorZ; final order is top at
                ' 0, bottom at 1, side faces after.
                lNewBottomFace.SetOrigVektor(-lSystem.VektorZ.X, -lSystem.VektorZ.Y, -lSystem.VektorZ.Z)
                lFaceListe.Insert(0, lNewBottomFace)
                lNewTopFace.SetOrigVektor(+lSystem.VektorZ.X, +lSystem.VektorZ.Y, +lSystem.VektorZ.Z)
                lFaceListe.Insert(0, lNewTopFace)
            End If

        End If

        Return lFaceListe
    End Function

    ''' <summary>
    ''' Acts only on a two-knot polyline whose start and end Y agree within IdentischToleranz, and
    ''' only for side planes: the knots from Knot(0) and Knot(Count - 1) get Y, Y_Prev and Y_Next
    ''' set to -OffsetZ for Seitlich, 0 for SeitlichMitte and OffsetZ for SeitlichUnten. Top and
    ''' bottom planes are left unchanged.
    ''' </summary>
    Public Sub SetOffsetZ(ByVal OffsetZ As Double)
        Dim X, Y, X2, Y2, lPGSunset, lPGNeigung As Double
        If Polyline.Count = 2 Then
            ' The same two variables receive the start and end tilt values; only the X and Y
            ' results are compared.
            If Polyline.GetStartKnot(X, Y, lPGSunset, lPGNeigung) = True AndAlso Polyline.GetEndKnot(X2, Y2, lPGSunset, lPGNeigung) = True Then
                If Math.Abs(Y - Y2) < AS_Static.IdentischToleranz Then
                    Select Case _Ebene.Typ
                        Case AS_PlattenEbene.AS_EbenenTyp.Seitlich
                            Dim lStartKnotR As AS_BisetKnot = Polyline.Knot(0)
                            lStartKnotR.Y = OffsetZ * -1
                            lStartKnotR.Y_Prev = OffsetZ * -1
                            lStartKnotR.Y_Next = OffsetZ * -1
                            lStartKnotR = Polyline.Knot(Polyline.Count - 1)
                            lStartKnotR.Y = OffsetZ * -1
                            lStartKnotR.Y_Prev = OffsetZ * -1
                            lStartKnotR.Y_Next = OffsetZ * -1
                            ' Order matters: the polyline is rebuilt first, then the outline
                            ' derived from it.
                            Polyline.Createpolyline(False, False)
                            CreateUmrissPoints()
                        Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
                            Dim lStartKnotR As AS_BisetKnot = Polyline.Knot(0)
                            lStartKnotR.Y = 0
                            lStartKnotR.Y_Prev = 0
                            lStartKnotR.Y_Next = 0
                            lStartKnotR = Polyline.Knot(Polyline.Count - 1)
                            lStartKnotR.Y = 0
                            lStartKnotR.Y_Prev = 0
                            lStartKnotR.Y_Next = 0
                            Polyline.Createpolyline(False, False)
                            CreateUmrissPoints()
                        Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                            Dim lStartKnotR As AS_BisetKnot = Polyline.Knot(0)
                            lStartKnotR.Y = OffsetZ
                            lStartKnotR.Y_Prev = OffsetZ
                            lStartKnotR.Y_Next = OffsetZ
                            lStartKnotR = Polyline.Knot(Polyline.Count - 1)
                            lStartKnotR.Y = OffsetZ
                            lStartKnotR.Y_Prev = OffsetZ
                            lStartKnotR.Y_Next = OffsetZ
                            Polyline.Createpolyline(False, False)
                            CreateUmrissPoints()
                    End Select
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Query under the same two-knot, equal-Y condition: the plane converts the average Y into its
    ''' offset; any other polyline gives 0.
    ''' </summary>
    Public Function GetOffsetZ() As Double
        Dim X, Y, X2, Y2, lPGSunset, lPGNeigung As Double
        If Polyline.Count = 2 Then
            If Polyline.GetStartKnot(X, Y, lPGSunset, lPGNeigung) = True AndAlso Polyline.GetEndKnot(X2, Y2, lPGSunset, lPGNeigung) = True Then
                If Math.Abs(Y - Y2) < AS_Static.IdentischToleranz Then
                    Return _Ebene.GetOffsetZ((Y + Y2) / 2)
                End If
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Swaps Left and Right; Middle is kept.
    ''' </summary>
    Public Sub ReverseKorrektur()
        If _Korrektur = AS_Korrektur.Left Then
            _Korrektur = AS_Korrektur.Right
        ElseIf _Korrektur = AS_Korrektur.Right Then
            _Korrektur = AS_Korrektur.Left
        End If
    End Sub

    ''' <summary>
    ''' Switches the tool type and its dimensions. Codes 0, 1, 20, 21, 30, 31, 40, 41 select the
    ''' eight types and any other code falls back to Schrupper. Outline and profile are not rebuilt
    ''' here, so CreateUmrissPoints must run before the face builders see the change.
    ''' </summary>
    Public Sub SetToolIndex(ByVal pRundungsRadius As Double, ByVal pFaseHeight As Double, ByVal pProfilHeight As Double, ByVal pProfilHeightOffset As Double, ByVal pProfilWidth As Double, ByVal pProfilWidthOffset As Double, ByVal pFraeslineType As Integer, ByVal pOffsetX As Double, ByVal pOffsetY As Double, ByVal pToolIndex As Double)
        Dim lFraeslineType As AS_FraeslineType = AS_FraeslineType.Schrupper
        Select Case pFraeslineType
            Case 0 : lFraeslineType = AS_FraeslineType.Schrupper
            Case 1 : lFraeslineType = AS_FraeslineType.Schlichter
            Case 20 : lFraeslineType = AS_FraeslineType.Verrunden_Oben
            Case 21 : lFraeslineType = AS_FraeslineType.Verrunden_Unten
            Case 30 : lFraeslineType = AS_FraeslineType.Fase_Oben
            Case 31 : lFraeslineType = AS_FraeslineType.Fase_Unten
            Case 40 : lFraeslineType = AS_FraeslineType.Profil_Oben
            Case 41 : lFraeslineType = AS_FraeslineType.Profil_Unten
        End Select
        Dim lReverseKorrektur As Boolean = False
        ' Moving between the roughing/finishing group and the profile group flips the correction
        ' side; staying within a group leaves it.
        If _FraeslineType = AS_FraeslineType.Schrupper OrElse _FraeslineType = AS_FraeslineType.Schlichter Then
            'From
            If lFraeslineType = AS_FraeslineType.Schrupper _
            OrElse lFraeslineType = AS_FraeslineType.Schlichter Then

            Else
                lReverseKorrektur = True
            End If
        Else
            ' From
            If lFraeslineType = AS_FraeslineType.Schrupper _
            OrElse lFraeslineType = AS_FraeslineType.Schlichter Then
                lReverseKorrektur = True
            Else

            End If

        End If
        ' Unlike ReverseKorrektur, Middle also becomes Right here.
        If lReverseKorrektur = True Then
            If Korrektur = AS_Korrektur.Right Then
                _Korrektur = AS_Korrektur.Left
            Else
                _Korrektur = AS_Korrektur.Right
            End If
        End If

        _RundungsRadius = pRundungsRadius
        _FaseHeight = pFaseHeight
        _ProfilHeight = pProfilHeight
        _ProfilHeightOffset = pProfilHeightOffset
        _ProfilWidth = pProfilWidth
        _ProfilWidthOffset = pProfilWidthOffset
        _FraeslineType = lFraeslineType
        _ToolIndex = pToolIndex
        _OffsetX = pOffsetX
        _OffsetY = pOffsetY

    End Sub


End Class
