''' <summary>
''' Tracks an axis-aligned 3D box as a minimum and a maximum per axis and grows it from points or
''' from other boxes. A build starts either with Begin, which collapses the box onto one point, or
''' with NextBoundingBox and a flag set to True. After that, NextPoint, Add and later
''' NextBoundingBox calls only push edges outward. Touches compares two boxes with a tolerance
''' margin, and Copy writes an inflated or shrunken copy into another box. Every field starts at
''' zero, so a box grown without a start step always includes the origin.
''' </summary>
Public Class AS_BoundingBox
    Private _MaxX As Double = 0
    Private _MinX As Double = 0
    Private _MaxY As Double = 0
    Private _MinY As Double = 0
    Private _MaxZ As Double = 0
    Private _MinZ As Double = 0
#Region "Properties"
    Public Property MaxX() As Double
        Get
            Return _MaxX
        End Get
        Set(ByVal Value As Double)
            _MaxX = Value
        End Set
    End Property
    Public Property MinX() As Double
        Get
            Return _MinX
        End Get
        Set(ByVal Value As Double)
            _MinX = Value
        End Set
    End Property
    Public Property MaxY() As Double
        Get
            Return _MaxY
        End Get
        Set(ByVal Value As Double)
            _MaxY = Value
        End Set
    End Property
    Public Property MinY() As Double
        Get
            Return _MinY
        End Get
        Set(ByVal Value As Double)
            _MinY = Value
        End Set
    End Property
    Public Property MaxZ() As Double
        Get
            Return _MaxZ
        End Get
        Set(ByVal Value As Double)
            _MaxZ = Value
        End Set
    End Property
    Public Property MinZ() As Double
        Get
            Return _MinZ
        End Get
        Set(ByVal Value As Double)
            _MinZ = Value
        End Set
    End Property
    ''' <summary>
    ''' Gives the centre along X. For example, MinX -2 and MaxX 6 give 2, and the same rule holds
    ''' for Y and Z.
    ''' </summary>
    Public ReadOnly Property MiddleX() As Double
        Get
            Return (_MaxX + _MinX) / 2
        End Get
    End Property
    Public ReadOnly Property MiddleY() As Double
        Get
            Return (_MaxY + _MinY) / 2
        End Get
    End Property
    Public ReadOnly Property MiddleZ() As Double
        Get
            Return (_MaxZ + _MinZ) / 2
        End Get
    End Property

#End Region
    Public Sub New()
        'Defaultkonstruktor
    End Sub
    ''' <summary>
    ''' Each axis takes its maximum before its minimum, and nothing checks that the maximum is at
    ''' least the minimum.
    ''' </summary>
    Public Sub New(ByVal pMaxX As Double, ByVal pMinX As Double, _
                    ByVal pMaxY As Double, ByVal pMinY As Double, _
                    ByVal pMaxZ As Double, ByVal pMinZ As Double)
        _MaxX = pMaxX
        _MinX = pMinX
        _MaxY = pMaxY
        _MinY = pMinY
        _MaxZ = pMaxZ
        _MinZ = pMinZ
    End Sub
    ''' <summary>
    ''' Writes into pThatBox instead of returning a box, and moves every edge outward by offset. For
    ''' example, MaxX 4, MinX 1 and offset 0.5 give 4.5 and 0.5. A negative offset shrinks the box
    ''' and can leave a minimum above its maximum.
    ''' </summary>
    Public Sub Copy(ByVal pThatBox As AS_BoundingBox, ByVal offset As Double)
        pThatBox.MaxX = _MaxX + offset
        pThatBox.MinX = _MinX - offset
        pThatBox.MaxY = _MaxY + offset
        pThatBox.MinY = _MinY - offset
        pThatBox.MaxZ = _MaxZ + offset
        pThatBox.MinZ = _MinZ - offset
    End Sub
    Public Function Touches(ByVal pThatBox As AS_BoundingBox, ByVal pToleranz As Double) As Boolean
        ' Uses strict comparisons widened by the tolerance on both sides. Boxes meeting exactly at
        ' X = 5 fail with tolerance 0, because 5 > 5 is false, but pass with tolerance 0.001. All
        ' three axes must overlap.
        If _MaxX > pThatBox.MinX - pToleranz _
        AndAlso _MinX < pThatBox.MaxX + pToleranz _
        AndAlso _MaxY > pThatBox.MinY - pToleranz _
        AndAlso _MinY < pThatBox.MaxY + pToleranz _
        AndAlso _MaxZ > pThatBox.MinZ - pToleranz _
        AndAlso _MinZ < pThatBox.MaxZ + pToleranz Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Resets to a zero-size box at the origin rather than to an empty box, so a following Add or
    ''' NextPoint still includes the origin.
    ''' </summary>
    Public Sub Clear()
        _MaxX = 0
        _MinX = 0
        _MaxY = 0
        _MinY = 0
        _MaxZ = 0
        _MinZ = 0
    End Sub
    ''' <summary>
    ''' Starts a new build with this point as both the minimum and the maximum on every axis. Call
    ''' it before NextPoint.
    ''' </summary>
    Public Sub Begin(ByVal pP As AS_Point3d)
        _MaxX = pP.X
        _MinX = pP.X
        _MaxY = pP.Y
        _MinY = pP.Y
        _MaxZ = pP.Z
        _MinZ = pP.Z
    End Sub
    Public Sub Begin(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double)
        _MaxX = pX
        _MinX = pX
        _MaxY = pY
        _MinY = pY
        _MaxZ = pZ
        _MinZ = pZ
    End Sub
    ''' <summary>
    ''' Forms the union without a tolerance: each edge moves only if the other box reaches further.
    ''' </summary>
    Public Sub Add(ByVal pBoundingBox As AS_BoundingBox)
        If _MaxX < pBoundingBox.MaxX Then
            _MaxX = pBoundingBox.MaxX
        End If
        If _MinX > pBoundingBox.MinX Then
            _MinX = pBoundingBox.MinX
        End If
        If _MaxY < pBoundingBox.MaxY Then
            _MaxY = pBoundingBox.MaxY
        End If
        If _MinY > pBoundingBox.MinY Then
            _MinY = pBoundingBox.MinY
        End If
        If _MaxZ < pBoundingBox.MaxZ Then
            _MaxZ = pBoundingBox.MaxZ
        End If
        If _MinZ > pBoundingBox.MinZ Then
            _MinZ = pBoundingBox.MinZ
        End If
    End Sub
    ''' <summary>
    ''' An edge moves only when the point lies beyond it by more than pTolerance, and then it moves
    ''' to the point itself. With MaxX 10 and tolerance 0.01, X = 10.005 leaves MaxX unchanged,
    ''' while X = 10.02 sets it to 10.02.
    ''' </summary>
    Public Sub NextPoint(ByVal pP As AS_Point3d, ByVal pTolerance As Double)
        If _MaxX < pP.X - pTolerance Then
            _MaxX = pP.X
        End If
        If _MinX > pP.X + pTolerance Then
            _MinX = pP.X
        End If
        If _MaxY < pP.Y - pTolerance Then
            _MaxY = pP.Y
        End If
        If _MinY > pP.Y + pTolerance Then
            _MinY = pP.Y
        End If
        If _MaxZ < pP.Z - pTolerance Then
            _MaxZ = pP.Z
        End If
        If _MinZ > pP.Z + pTolerance Then
            _MinZ = pP.Z
        End If
    End Sub

    ''' <summary>
    ''' Applies the same rule as the point overload, taking raw coordinates instead of a point.
    ''' </summary>
    Public Sub NextPoint(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double, ByVal pTolerance As Double)
        If _MaxX < pX - pTolerance Then
            _MaxX = pX
        End If
        If _MinX > pX + pTolerance Then
            _MinX = pX
        End If
        If _MaxY < pY - pTolerance Then
            _MaxY = pY
        End If
        If _MinY > pY + pTolerance Then
            _MinY = pY
        End If
        If _MaxZ < pZ - pTolerance Then
            _MaxZ = pZ
        End If
        If _MinZ > pZ + pTolerance Then
            _MinZ = pZ
        End If
    End Sub

    ''' <summary>
    ''' pIsBegin is passed by reference so that one flag can drive a loop. The first call copies
    ''' pNextBox exactly and clears the flag. Later calls grow the box edge by edge and ignore
    ''' differences within pTolerance.
    ''' </summary>
    Public Sub NextBoundingBox(ByRef pIsBegin As Boolean, ByVal pNextBox As AS_BoundingBox, ByVal pTolerance As Double)
        If pIsBegin Then
            pIsBegin = False
            _MaxX = pNextBox.MaxX
            _MinX = pNextBox.MinX
            _MaxY = pNextBox.MaxY
            _MinY = pNextBox.MinY
            _MaxZ = pNextBox.MaxZ
            _MinZ = pNextBox.MinZ
        Else
            If _MaxX < pNextBox.MaxX - pTolerance Then
                _MaxX = pNextBox.MaxX
            End If
            If _MinX > pNextBox.MinX + pTolerance Then
                _MinX = pNextBox.MinX
            End If
            If _MaxY < pNextBox.MaxY - pTolerance Then
                _MaxY = pNextBox.MaxY
            End If
            If _MinY > pNextBox.MinY + pTolerance Then
                _MinY = pNextBox.MinY
            End If
            If _MaxZ < pNextBox.MaxZ - pTolerance Then
                _MaxZ = pNextBox.MaxZ
            End If
            If _MinZ > pNextBox.MinZ + pTolerance Then
                _MinZ = pNextBox.MinZ
            End If
        End If
    End Sub
End Class
