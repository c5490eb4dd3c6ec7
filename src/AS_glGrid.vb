''' <summary>
''' Builds line entities for a reference grid in a local coordinate system and appends them to a
''' caller's list. The constructor and the Set methods store the spacing tiers, default and minimum
''' extents, margins and colour indices, and CreateGrid reads them each time it runs. A world grid
''' covers the given X/Y range with lines at multiples of the spacing, and widens the range to
''' default lengths when it is too small. A grid that is not the world grid is compared with a world
''' grid passed in; unless it lies in the same horizontal plane, it adds a drop line and a small
''' cross at the world grid's height. Colour indices are handed to each line as its layer index.
''' </summary>
Public Class AS_glGrid
    ''' <summary>
    ''' Spacing tiers for adaptive spacing. Each GridDistanceN is used once the larger side of the
    ''' range exceeds its GridMinN, and IsEnabled stays False until SetGridDistances fills the
    ''' tiers.
    ''' </summary>
    Structure AS_GridDistances
        Dim IsEnabled As Boolean
        Dim GridDistance05 As Double
        Dim GridMin05 As Double
        Dim GridDistance1 As Double
        Dim GridMin1 As Double
        Dim GridDistance5 As Double
        Dim GridMin5 As Double
    End Structure
    Private _GridDistance As Double = 0.1
    ''' <summary>
    ''' The parameterised constructor clears IsEnabled. The default constructor leaves the structure
    ''' at its default value, where IsEnabled is False.
    ''' </summary>
    Private _GridDistances As AS_GridDistances
    ''' <summary>
    ''' Local frame of the grid. A grid point (u, v) maps to Origin + u*VektorX + v*VektorY, and
    ''' VektorZ together with Origin.Z decides in CreateGrid whether a non-world grid is skipped.
    ''' </summary>
    Private _Koordinaten As New AS_CoordinatenSystem
    Private _BoundingBox2D As New AS_BoundingBox2d
    Public Property Koordinaten() As AS_CoordinatenSystem
        Get
            Return _Koordinaten
        End Get
        Set(value As AS_CoordinatenSystem)
            _Koordinaten = value
        End Set
    End Property
    ''' <summary>
    ''' Base spacing, used unless adaptive tiers are enabled and one of their thresholds is
    ''' exceeded.
    ''' </summary>
    Public Property GridDistance() As Double
        Get
            Return _GridDistance
        End Get
        Set(value As Double)
            _GridDistance = value
        End Set
    End Property
    Private _NullGridColorIndex As Integer = 0
    Private _GridColorIndex As Integer = 0
    Private _Enabled As Boolean = False
    ''' <summary>
    ''' True for the world grid itself, which draws the full line pattern and never reads the
    ''' world-grid argument of CreateGrid.
    ''' </summary>
    Private _IsWorldGrid As Boolean = False
    ''' <summary>
    ''' Length used on an axis whose range is degenerate or shorter than the minimum; it applies
    ''' only to a world grid.
    ''' </summary>
    Private _DefaultLengthX As Double = 0.0
    Private _DefaultLengthY As Double = 0.0
    ''' <summary>
    ''' Minimum range per axis. A range shorter than this, less the tolerance, is replaced by the
    ''' default length centred on the range's midpoint.
    ''' </summary>
    Private _MindestLengthX As Double = 0.0
    Private _MindestLengthY As Double = 0.0
    ''' <summary>
    ''' Extra margin, in grid steps, beyond the range on each side; CreateGrid adds 0.5 before using
    ''' it.
    ''' </summary>
    Private _OffsetX As Double = 0.0
    Private _OffsetY As Double = 0.0
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            _Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' Colour index for the two lines through the grid origin (index 0); every other line gets
    ''' GridColorIndex.
    ''' </summary>
    Public Property NullGridColorIndex() As Integer
        Get
            Return _NullGridColorIndex
        End Get
        Set(value As Integer)
            _NullGridColorIndex = value
        End Set
    End Property

    Public Property GridColorIndex() As Integer
        Get
            Return _GridColorIndex
        End Get
        Set(value As Integer)
            _GridColorIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Default grid: spacing 0.1, not a world grid, zero default and minimum lengths, and adaptive
    ''' tiers off.
    ''' </summary>
    Public Sub New()
        _GridDistance = 0.1
        _NullGridColorIndex = 1010
        _GridColorIndex = 1011
    End Sub
    ''' <summary>
    ''' pEnabled is an Integer converted to Boolean, so any nonzero value enables the grid.
    ''' pGridOrigin replaces the origin of the existing coordinate system object, and its axes are
    ''' left unchanged.
    ''' </summary>
    Public Sub New(GridDistance As Double, pNullGridColorIndex As Integer, pGridColorIndex As Integer, pEnabled As Integer, pGridOrigin As AS_Point3d, pDefaultLengthX As Double, pGDefaultLengthY As Double, pMindestLengthX As Double, pMindestLengthY As Double, pOffsetX As Double, pOffsetY As Double, pIsWorldGrid As Boolean)
        _Koordinaten.Origin = pGridOrigin
        _GridDistance = GridDistance
        _NullGridColorIndex = pNullGridColorIndex
        _GridColorIndex = pGridColorIndex
        _Enabled = pEnabled
        _DefaultLengthX = pDefaultLengthX
        _DefaultLengthY = pGDefaultLengthY
        _MindestLengthX = pMindestLengthX
        _MindestLengthY = pMindestLengthY
        _OffsetX = pOffsetX
        _OffsetY = pOffsetY
        _GridDistances.IsEnabled = False
        _IsWorldGrid = pIsWorldGrid
    End Sub
    ''' <summary>
    ''' Turns adaptive spacing on. Thresholds are tested in the order GridMin5, GridMin1, GridMin05,
    ''' so a later tier is only reached when the thresholds decrease in that order.
    ''' </summary>
    Public Sub SetGridDistances(pGridDistance05 As Double, GridMin05 As Double, pGridDistance1 As Double, GridMin1 As Double, pGridDistance5 As Double, GridMin5 As Double)
        _GridDistances.IsEnabled = True
        _GridDistances.GridDistance05 = pGridDistance05
        _GridDistances.GridMin05 = GridMin05
        _GridDistances.GridDistance1 = pGridDistance1
        _GridDistances.GridMin1 = GridMin1
        _GridDistances.GridDistance5 = pGridDistance5
        _GridDistances.GridMin5 = GridMin5
    End Sub
    ''' <summary>
    ''' Appends to pGridEntities without clearing it. The range arguments are passed ByVal, so the
    ''' widening below changes only local copies. pGridWold is read only for a non-world grid and
    ''' must then be non-null.
    ''' </summary>
    Public Sub CreateGrid(ByVal pGridEntities As ArrayList, pMinX As Double, pMaxX As Double, pMinY As Double, pMaxY As Double, pGridWold As AS_glGrid)
        If _IsWorldGrid = False Then
            ' A non-world grid whose origin lies at the world grid's height and whose Z axis
            ' points straight up shares the world grid's plane, so nothing is added.
            If (Math.Abs(_Koordinaten.Origin.Z - pGridWold.Koordinaten.Origin.Z) < AS_Static.IdentischToleranz) AndAlso Mathe.IsVektorIdent(_Koordinaten.VektorZ, New AS_Vector3d(0, 0, 1)) Then
                Exit Sub
            End If
        End If
        Dim lGridDistance As Double = _GridDistance
        If _GridDistances.IsEnabled Then
            ' Example: with tiers GridMin5 50, GridMin1 10 and GridMin05 5, a 20 by 8 range gives
            ' length 20. It fails the first test and passes the second, so GridDistance1 is used;
            ' a length of 5 or less keeps the base spacing.
            Dim lGridLength As Double = Math.Max(pMaxX - pMinX, pMaxY - pMinY)
            If lGridLength > _GridDistances.GridMin5 Then
                lGridDistance = _GridDistances.GridDistance5
            ElseIf lGridLength > _GridDistances.GridMin1 Then
                lGridDistance = _GridDistances.GridDistance1
            ElseIf lGridLength > _GridDistances.GridMin05 Then
                lGridDistance = _GridDistances.GridDistance05
            End If
        End If
        ' Half a step is always added to the margin, so lines reach at least half a spacing beyond
        ' the range before rounding.
        Dim lOffsetX As Double = _OffsetX + 0.5
        Dim lOffsetY As Double = _OffsetY + 0.5
        Dim lIMin As Integer = 0
        Dim lIMax As Integer = 0
        Dim lKMin As Integer = 0
        Dim lKMax As Integer = 0
        If _IsWorldGrid Then
            ' A range that collapses to a point on both axes becomes a default-sized box centred
            ' on it.
            If pMaxX - pMinX < AS_Static.IdentischToleranz AndAlso pMaxY - pMinY < AS_Static.IdentischToleranz Then
                pMinX = (pMaxX + pMinX) / 2.0 - _DefaultLengthX / 2.0
                pMaxX = pMinX + _DefaultLengthX
                pMinY = (pMaxY + pMinY) / 2.0 - _DefaultLengthY / 2.0
                pMaxY = pMinY + _DefaultLengthY
            Else
                ' Each axis is widened on its own, keeping its midpoint, when it is shorter than
                ' its minimum.
                If pMaxX - pMinX < _MindestLengthX - AS_Static.IdentischToleranz Then
                    pMinX = (pMaxX + pMinX) / 2.0 - _DefaultLengthX / 2.0
                    pMaxX = pMinX + _DefaultLengthX
                End If
                If pMaxY - pMinY < _MindestLengthY - AS_Static.IdentischToleranz Then
                    pMinY = (pMaxY + pMinY) / 2.0 - _DefaultLengthY / 2.0
                    pMaxY = pMinY + _DefaultLengthY
                End If
            End If
            lIMin = CInt((pMinX - lGridDistance * lOffsetX) / lGridDistance)
            lIMax = CInt((pMaxX + lGridDistance * lOffsetX) / lGridDistance)
            lKMin = CInt((pMinY - lGridDistance * lOffsetY) / lGridDistance)
            lKMax = CInt((pMaxY + lGridDistance * lOffsetY) / lGridDistance)
        Else
            lIMin = -2
            lIMax = 2
            lKMin = -2
            lKMax = 2
        End If

        Dim lColorIndex As Integer = 1010
        Dim lStartX As Double = 0.0
        Dim lStartY As Double = 0.0
        Dim lEndX As Double = 0.0
        Dim lEndY As Double = 0.0

        ' Because the maximum is below the minimum, the vertical loop adds nothing for a non-world
        ' grid.
        If _IsWorldGrid = False Then
            lIMin = 0
            lIMax = 0
            lIMax = -1
        End If
        ' Each vertical line lies at u = I*spacing and spans v from KMin to KMax steps, mapped
        ' into the local frame. The colour index is passed as the line's layer index, with no
        ' pass-through.
        For I As Integer = lIMin To lIMax
            If I = 0 Then
                lColorIndex = _NullGridColorIndex
            Else
                lColorIndex = _GridColorIndex
            End If
            lStartX = I * lGridDistance : lStartY = lKMin * lGridDistance
            lEndX = I * lGridDistance : lEndY = lKMax * lGridDistance
            pGridEntities.Add(New AS_GlLine(Nothing, _Koordinaten.Origin.X + lStartX * _Koordinaten.VektorX.X + lStartY * _Koordinaten.VektorY.X, _Koordinaten.Origin.Y + lStartX * _Koordinaten.VektorX.Y + lStartY * _Koordinaten.VektorY.Y, _Koordinaten.Origin.Z + lStartX * _Koordinaten.VektorX.Z + lStartY * _Koordinaten.VektorY.Z, _Koordinaten.Origin.X + lEndX * _Koordinaten.VektorX.X + lEndY * _Koordinaten.VektorY.X, _Koordinaten.Origin.Y + lEndX * _Koordinaten.VektorX.Y + lEndY * _Koordinaten.VektorY.Y, _Koordinaten.Origin.Z + lEndX * _Koordinaten.VektorX.Z + lEndY * _Koordinaten.VektorY.Z, lColorIndex))
        Next
        ' The horizontal loop likewise adds nothing here, so a non-world grid gets only the marker
        ' lines below.
        If _IsWorldGrid = False Then
            lKMin = 0
            lKMax = -1
        End If
        ' Horizontal lines lie at v = K*spacing and span u from IMin to IMax steps, so they end
        ' exactly on the outer vertical lines.
        For K As Integer = lKMin To lKMax
            If K = 0 Then
                lColorIndex = _NullGridColorIndex
            Else
                lColorIndex = _GridColorIndex
            End If
            lStartX = lIMin * lGridDistance : lStartY = K * lGridDistance
            lEndX = lIMax * lGridDistance : lEndY = K * lGridDistance
            pGridEntities.Add(New AS_GlLine(Nothing, _Koordinaten.Origin.X + lStartX * _Koordinaten.VektorX.X + lStartY * _Koordinaten.VektorY.X, _Koordinaten.Origin.Y + lStartX * _Koordinaten.VektorX.Y + lStartY * _Koordinaten.VektorY.Y, _Koordinaten.Origin.Z + lStartX * _Koordinaten.VektorX.Z + lStartY * _Koordinaten.VektorY.Z, _Koordinaten.Origin.X + lEndX * _Koordinaten.VektorX.X + lEndY * _Koordinaten.VektorY.X, _Koordinaten.Origin.Y + lEndX * _Koordinaten.VektorX.Y + lEndY * _Koordinaten.VektorY.Y, _Koordinaten.Origin.Z + lEndX * _Koordinaten.VektorX.Z + lEndY * _Koordinaten.VektorY.Z, lColorIndex))
        Next
        If _IsWorldGrid = False Then
            lColorIndex = 1034
            ' Drop line from the grid origin straight along world Z to the world grid's origin
            ' height, keeping the origin's X and Y.
            pGridEntities.Add(New AS_GlLine(Nothing, _Koordinaten.Origin.X, _Koordinaten.Origin.Y, _Koordinaten.Origin.Z, _Koordinaten.Origin.X, _Koordinaten.Origin.Y, pGridWold.Koordinaten.Origin.Z, lColorIndex))
            ' The cross at the world grid's height has arms reaching 0.3 spacing along the world X
            ' and Y axes, not the local ones. With spacing 1, one arm runs from (x+0.3, y-0.3) to
            ' (x-0.3, y+0.3).
            Dim lLength As Double = lGridDistance * 0.3
            pGridEntities.Add(New AS_GlLine(Nothing, _Koordinaten.Origin.X + lLength, _Koordinaten.Origin.Y - lLength, pGridWold.Koordinaten.Origin.Z, _Koordinaten.Origin.X - lLength, _Koordinaten.Origin.Y + lLength, pGridWold.Koordinaten.Origin.Z, lColorIndex))
            pGridEntities.Add(New AS_GlLine(Nothing, _Koordinaten.Origin.X + lLength, _Koordinaten.Origin.Y + lLength, pGridWold.Koordinaten.Origin.Z, _Koordinaten.Origin.X - lLength, _Koordinaten.Origin.Y - lLength, pGridWold.Koordinaten.Origin.Z, lColorIndex))
        End If
    End Sub
    Public Sub SetDefaultLengths(pDefaultLengthX As Double, pDefaultLengthY As Double)
        _DefaultLengthX = pDefaultLengthX
        _DefaultLengthY = pDefaultLengthY
    End Sub
    Public Sub SetMindestLengths(pMindestLengthX As Double, pMindestLengthY As Double)
        _MindestLengthX = pMindestLengthX
        _MindestLengthY = pMindestLengthY
    End Sub
    ''' <summary>
    ''' New margins take effect on the next CreateGrid call; lines already in an entity list are not
    ''' changed.
    ''' </summary>
    Public Sub SetOffsets(pX As Double, pY As Double)
        _OffsetX = pX
        _OffsetY = pY
    End Sub
End Class
