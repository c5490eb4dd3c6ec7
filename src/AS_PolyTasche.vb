''' <summary>
''' Holds a feature placed on a panel plane (AS_PlattenEbene) with a reference position, a direction
''' vector (WinkelVektor), Tiefe, Neigung, a priority and a mill-through flag, and moves that state
''' to and from flat record tables. One constructor reads two consecutive AS_SaveData records.
''' GetSaveData writes the same two-record layout back, and GetData writes it into AS_ExportData
''' under other field names. Move and Rotate change the feature in place, branching on the plane's
''' Typ: side planes hand the work to the plane, while top and bottom planes transform Position and
''' WinkelVektor here, the bottom case with Y mirrored. Polyline, IsHole, Width and Index are only
''' held as state and take no part in storage or transforms.
''' </summary>
Public Class AS_PolyTasche

    Private _Priority As Integer = 0
    '#################################################################################################################
    Public Polyline As AS_BisetPolyline
    '#################################################################################################################
    Private _Position As AS_Point2d
    Private _IsHole As Boolean
    ''' <summary>
    ''' Direction vector stored beside Position; Move rescales it and Rotate turns it for top and
    ''' bottom planes, and the Seitlich branch of Move negates its X when mirroring.
    ''' </summary>
    Private _WinkelVektor As AS_Vector2d
    Private _Width As Double
    Private _Tiefe As Double
    Private _IsMillThrough As Boolean
    Private _Neigung As Double
    ''' <summary>
    ''' The plane's Typ decides which branch Move and Rotate take, and its Position, Vektor and
    ''' Neigung fill the first of the two stored records.
    ''' </summary>
    Private _Ebene As AS_PlattenEbene
    Private _Index As Integer = 0
    '#################################################################################################################
    Public Property Position() As AS_Point2d
        Get
            Return _Position
        End Get
        Set(ByVal value As AS_Point2d)
            _Position = value
        End Set
    End Property

    Public Property IsMillThrough() As Boolean
        Get
            Return _IsMillThrough
        End Get
        Set(ByVal value As Boolean)
            _IsMillThrough = value
        End Set
    End Property

    Public Property Width() As Double
        Get
            Return _Width
        End Get
        Set(ByVal value As Double)
            _Width = value
        End Set
    End Property

    Public Property Priority() As Integer
        Get
            Return _Priority
        End Get
        Set(ByVal value As Integer)
            _Priority = value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property

    Public Property IsHole() As Boolean
        Get
            Return _IsHole
        End Get
        Set(ByVal value As Boolean)
            _IsHole = value
        End Set
    End Property

    Public Property WinkelVektor() As AS_Vector2d
        Get
            Return _WinkelVektor
        End Get
        Set(ByVal value As AS_Vector2d)
            _WinkelVektor = value
        End Set
    End Property

    Public Property Tiefe() As Double
        Get
            Return _Tiefe
        End Get
        Set(ByVal value As Double)
            _Tiefe = value
        End Set
    End Property

    Public Property Neigung() As Double
        Get
            Return _Neigung
        End Get
        Set(ByVal value As Double)
            _Neigung = value
        End Set
    End Property

    Public Property Ebene() As AS_PlattenEbene
        Get
            Return _Ebene
        End Get
        Set(ByVal value As AS_PlattenEbene)
            _Ebene = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves _Ebene, _Position and _WinkelVektor as Nothing, so they must be assigned before
    ''' GetData, GetSaveData, Move or Rotate, all of which dereference them.
    ''' </summary>
    Public Sub New()

    End Sub
    '#################################################################################################################
    Public Sub New(ByVal pPolyline As AS_BisetPolyline, ByVal pWinkelVektor As AS_Vector2d, _
                   ByVal pTiefe As Double, ByVal pNeigung As Double, ByVal pEbene As AS_PlattenEbene, _
                   ByVal pPriority As Integer, ByVal pPosition As AS_Point2d)

        Polyline = pPolyline
        _WinkelVektor = pWinkelVektor
        _Tiefe = pTiefe
        _Neigung = pNeigung
        _Ebene = pEbene
        _Priority = pPriority
        ' Builds a new AS_Point2d from pPosition's coordinates rather than keeping pPosition
        ' itself, because Move and Rotate later write _Position.X and _Position.Y in place.
        _Position = New AS_Point2d(pPosition.X, pPosition.Y)

    End Sub
    '#################################################################################################################
    Public Sub New(ByRef dataIndex As Integer, ByRef pData As AS_Panel.AS_SaveData())

        ' Reads two records: the first at dataIndex on entry, the second at dataIndex + 1. On exit
        ' dataIndex points at the second record, the last one consumed, which matches GetSaveData,
        ' whose writes also leave dataIndex on the last record written. A Sicht value that matches
        ' none of the five cases keeps the default VonOben.
        Dim EbenenTyp As AS_PlattenEbene.AS_EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben
        Select Case pData(dataIndex).Sicht
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben : EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonOben
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten : EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.VonUnten
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich : EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.Seitlich
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte : EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten : EbenenTyp = AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
        End Select

        ' The fields are read back in the same slots GetSaveData fills: X1/Y1 for the plane
        ' position, Z1/X2 for its vector and Z2 for the plane's own Neigung.
        _Ebene = New AS_PlattenEbene(EbenenTyp, New AS_Point2d(pData(dataIndex).X1, pData(dataIndex).Y1), _
                                     New AS_Vector2d(pData(dataIndex).Z1, pData(dataIndex).X2), pData(dataIndex).Z2)
        ' This value is replaced a few lines below by the second record's X2, which is where
        ' GetSaveData stores _Neigung, so the second record decides the result.
        _Neigung = pData(dataIndex).Wnkl
        _Priority = pData(dataIndex).Farb
        ' Moves on to the second record, which holds the feature's own position, direction and
        ' depth.
        dataIndex += 1
        '#############################################################################################################
        _Position = New AS_Point2d(pData(dataIndex).X1, pData(dataIndex).Y1)
        _Neigung = pData(dataIndex).X2
        _WinkelVektor = New AS_Vector2d(pData(dataIndex).Y2, pData(dataIndex).Z2)

        ' Only a Sicht of exactly 1 counts as mill-through; 0 or any other value gives False,
        ' mirroring the 1/0 written by GetData and GetSaveData.
        If pData(dataIndex).Sicht = 1 Then
            _IsMillThrough = True
        Else
            _IsMillThrough = False
        End If
        _Tiefe = pData(dataIndex).Wnkl

    End Sub

    ''' <summary>
    ''' Writes two export records starting at dataIndex + 1; dataIndex is pre-incremented, so the
    ''' caller passes the index of the last filled slot and gets back the index of the second record
    ''' written. pData must already have room for both slots.
    ''' </summary>
    Public Sub GetData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData As AS_Panel.AS_ExportData())

        dataIndex += 1
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = _Ebene.Position.X
        pData(dataIndex).h1_sp = _Ebene.Position.Y
        pData(dataIndex).t1_sp = _Ebene.Vektor.X
        pData(dataIndex).w2_sp = _Ebene.Vektor.Y
        pData(dataIndex).t2_sp = _Ebene.Neigung

        ' The plane type is written as a fixed code from 0 to 4; for any other Typ, sicht_sp keeps
        ' whatever was already in that slot.
        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben : pData(dataIndex).sicht_sp = 0
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten : pData(dataIndex).sicht_sp = 1
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich : pData(dataIndex).sicht_sp = 2
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte : pData(dataIndex).sicht_sp = 3
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten : pData(dataIndex).sicht_sp = 4
        End Select

        pData(dataIndex).farb_sp = _Priority

        '#################################################################################################################

        dataIndex += 1

        ' Second record: the feature position, Neigung in w2_sp, the direction vector in
        ' h2_sp/t2_sp and Tiefe in wnkl_sp.
        pData(dataIndex).kenn_sp = typeNr
        pData(dataIndex).w1_sp = _Position.X
        pData(dataIndex).h1_sp = _Position.Y
        pData(dataIndex).w2_sp = _Neigung
        pData(dataIndex).h2_sp = _WinkelVektor.X
        pData(dataIndex).t2_sp = _WinkelVektor.Y

        pData(dataIndex).wnkl_sp = _Tiefe

        If _IsMillThrough = True Then
            pData(dataIndex).sicht_sp = 1
        Else
            pData(dataIndex).sicht_sp = 0
        End If

    End Sub
    ''' <summary>
    ''' Same two-record layout as GetData, but in AS_SaveData fields. The slots chosen here are
    ''' exactly the ones the data-reading constructor reads, so saving and then loading rebuilds
    ''' Ebene, Priority, Position, Neigung, WinkelVektor, Tiefe and IsMillThrough.
    ''' </summary>
    Public Sub GetSaveData(ByRef dataIndex As Integer, ByVal typeNr As Integer, ByRef pData As AS_Panel.AS_SaveData())

        dataIndex += 1
        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = _Ebene.Position.X
        pData(dataIndex).Y1 = _Ebene.Position.Y
        pData(dataIndex).Z1 = _Ebene.Vektor.X
        pData(dataIndex).X2 = _Ebene.Vektor.Y
        pData(dataIndex).Z2 = _Ebene.Neigung

        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.VonOben : pData(dataIndex).Sicht = 0
            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten : pData(dataIndex).Sicht = 1
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich : pData(dataIndex).Sicht = 2
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte : pData(dataIndex).Sicht = 3
            Case AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten : pData(dataIndex).Sicht = 4
        End Select

        pData(dataIndex).Farb = _Priority

        '#################################################################################################################

        dataIndex += 1

        pData(dataIndex).Kenn = typeNr
        pData(dataIndex).X1 = _Position.X
        pData(dataIndex).Y1 = _Position.Y
        pData(dataIndex).X2 = _Neigung
        pData(dataIndex).Y2 = _WinkelVektor.X
        pData(dataIndex).Z2 = _WinkelVektor.Y

        pData(dataIndex).Wnkl = _Tiefe

        If _IsMillThrough = True Then
            pData(dataIndex).Sicht = 1
        Else
            pData(dataIndex).Sicht = 0
        End If

    End Sub
    Public Sub Move(ByVal pX As Double, ByVal pFaktorX As Double, ByVal pY As Double, ByVal pFaktorY As Double)
        'verschiebt ein Ebenenobjekt
        'pX: absolute Verschiebung X-Achse
        'pFaktorX: Faktor für metrische Änderung in X-Richtung
        'pY: absolute Verschiebung Y-Achse
        'pFaktorY: Faktor für metrische Änderung in Y-Richtung
        Select Case _Ebene.Typ
            ' For side planes only the plane is moved; Position is left unchanged.
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Ebene.Move(pX, pFaktorX, pY, pFaktorY)

                ' Factors of opposite sign mean a mirror; for example, pFaktorX = -1 and pFaktorY
                ' = 1 give -1, and the vector's X is negated. When both factors are negative the
                ' product is positive and nothing is flipped.
                If pFaktorX * pFaktorY < 0 Then
                    _WinkelVektor = New AS_Vector2d(-_WinkelVektor.X, _WinkelVektor.Y)
                End If

            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                ' Scale first, then shift. With X = 3, pFaktorX = -1 and pX = 10, the new X is 10
                ' - 3 = 7.
                _Position.X = pX + _Position.X * pFaktorX
                _Position.Y = pY + _Position.Y * pFaktorY

                Dim tempX As Double = _WinkelVektor.X * pFaktorX
                Dim tempY As Double = _WinkelVektor.Y * pFaktorY
                Dim tVek As Double = 0
                Dim nVek As Double = 0

                ' The vector is replaced only when Mathe.VektorLaengs2d returns True; otherwise
                ' WinkelVektor keeps its old value unscaled.
                If Mathe.VektorLaengs2d(0, 0, tempX, tempY, tVek, nVek) Then _WinkelVektor = New AS_Vector2d(tVek, nVek)

                ' A mirror about one axis turns the slope angle around; for example, 30 becomes
                ' 150.
                If pFaktorX * pFaktorY < 0 Then
                    _Neigung = 180.0 - _Neigung
                End If

            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                _Position.X = pX + _Position.X * pFaktorX
                ' For bottom planes the Y shift is applied with the opposite sign, because Y runs
                ' mirrored in this plane.
                _Position.Y = -pY + _Position.Y * pFaktorY

                Dim tempX As Double = _WinkelVektor.X * pFaktorX
                Dim tempY As Double = _WinkelVektor.Y * pFaktorY
                Dim tVek As Double = 0
                Dim nVek As Double = 0

                If Mathe.VektorLaengs2d(0, 0, tempX, tempY, tVek, nVek) Then _WinkelVektor = New AS_Vector2d(tVek, nVek)

                If pFaktorX * pFaktorY < 0 Then
                    _Neigung = 180.0 - _Neigung
                End If

        End Select

    End Sub
    ''' <summary>
    ''' pVektorX and pVektorY give the rotation; for top and bottom planes it is applied about the
    ''' origin to Position and WinkelVektor, while side planes hand it to the plane.
    ''' </summary>
    Public Sub Rotate(ByVal pVektorX As Double, ByVal pVektorY As Double)
        Dim tempX As Double = 0
        Dim tempY As Double = 0

        Select Case _Ebene.Typ
            Case AS_PlattenEbene.AS_EbenenTyp.Seitlich, AS_PlattenEbene.AS_EbenenTyp.SeitlichMitte, AS_PlattenEbene.AS_EbenenTyp.SeitlichUnten
                _Ebene.Rotate(pVektorX, pVektorY)

            Case AS_PlattenEbene.AS_EbenenTyp.VonOben
                ' Both new coordinates are computed from the old X and Y before either one is
                ' stored; writing X first would feed the rotated X into the Y calculation.
                tempX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Me._Position.X, Me._Position.Y)
                tempY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Me._Position.X, Me._Position.Y)
                _Position.X = tempX
                _Position.Y = tempY

                tempX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Me._WinkelVektor.X, Me._WinkelVektor.Y)
                tempY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Me._WinkelVektor.X, Me._WinkelVektor.Y)

                _WinkelVektor = New AS_Vector2d(tempX, tempY)

            Case AS_PlattenEbene.AS_EbenenTyp.VonUnten
                ' The bottom plane flips Y before the transform and flips the result back
                ' afterwards, so the rotation runs in the same frame as for a top plane.
                tempX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Me._Position.X, -Me._Position.Y)
                tempY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Me._Position.X, -Me._Position.Y)
                _Position.X = tempX
                _Position.Y = -tempY

                tempX = Mathe.TransformBy(0, 0, pVektorX, pVektorY, Me._WinkelVektor.X, -Me._WinkelVektor.Y)
                tempY = Mathe.TransformBy(0, 0, -pVektorY, pVektorX, Me._WinkelVektor.X, -Me._WinkelVektor.Y)

                _WinkelVektor = New AS_Vector2d(tempX, -tempY)

        End Select

    End Sub
    '#################################################################################################################
End Class
