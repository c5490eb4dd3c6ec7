' Camera and picking helpers for the OpenGL view. One part converts mouse input into camera
' changes: a pick under the cursor sets the rotation depth, pixel drags become world-unit moves,
' and wheel notches become zoom steps aimed at the cursor. Another part builds the origin marker
' geometry: an arrow and a sphere are tessellated around a coordinate system's axes and appended
' to _OriginArrowEntities. A further routine builds bitmap font display lists from a GDI font. All
' routines share the screen size, field of view, aspect ratio, near and far planes and the single
' _glCamera instance held by the partial class.
Imports Tao.OpenGl
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging



Partial Public Class AS_glDrawing


#Region "GLDrawing Parameter"

#End Region

#Region " Glfkt Stuff "



    ''' <summary>
    ''' Returns True only when the pick hits a DrawElementFaceModelAchse record, a DrawDefault
    ''' record follows it in the chain, and the camera can map the mouse onto that point; otherwise
    ''' the implicit False is returned and the camera is untouched. pFaceElementID and pFaceModelID
    ''' are still written whenever a matching face record is hit, even if the result is False.
    ''' </summary>
    Public Function ModelSpaceFeedbackRotationDepth(ByVal pMouseX As Double, ByVal pMouseY As Double, ByRef pFaceElementID As Integer, ByRef pFaceModelID As Integer, ByRef pFaceMousePoint As AS_Point3d) As Boolean

        'Hier wird die am nächsten liegende Polyline als Quader aufgebaut, nach durchschlagenen Faces und Edges wird geprüft, und abhängig vom Anschnitt der Standortstiefe neu gesetzt. Wird nichts unter der Maus gefunden, dann keine Anpassung
        'Standortstiefe
        'Vectorstiefe
        Dim IsOrtho As Boolean = _DrawEngine.IsOrtho
        Dim mUseSelektionFeeback As Integer
        mUseSelektionFeeback = 0
        ' Picking is skipped only in perspective mode with a near plane at or below
        ' IdentischToleranz; orthographic views, or a positive near plane, go ahead.
        If _NearPlane <= IdentischToleranz And IsOrtho = False Then
            mUseSelektionFeeback = 0
        Else
            mUseSelektionFeeback = 1
        End If

        If mUseSelektionFeeback Then
            ' GL_COMPILE records the model faces into display list 1000014 without drawing them,
            ' so the list is ready before the pick call that follows.
            GL.glNewList(1000014, GL.GL_COMPILE)
            DrawModelFaces(True)

            GL.glEndList()
            Dim mMouseClickDistance As Double = MouseClickDistance
            ' Window Y grows downward while OpenGL's Y grows upward. For example, a height of 600
            ' and a mouse Y of 100 becomes 500.
            pMouseY = _ScreenHeight - pMouseY

            Dim mDrawPolyLinesCount As Integer = -1
            Dim mDrawPolyLinesKey As Integer = -1

            Dim mDetectedIndexList As ArrayList = New ArrayList()

            ' The pick radius is one pixel wider than MouseClickDistance; the key and count come
            ' back by reference and stay -1 when nothing is hit.
            OpenglDisplayMouseClick(pMouseX, pMouseY, mMouseClickDistance + 1, mDetectedIndexList, mDrawPolyLinesKey, mDrawPolyLinesCount)

            If mDrawPolyLinesCount > -1 AndAlso mDrawPolyLinesKey > -1 Then
                mDrawPolyLinesCount = mDrawPolyLinesCount
                If AS_DrawEngine.glDrawPolyLines(mDrawPolyLinesKey).Kenn = EnumDrawPolylineKenn.DrawElementFaceModelAchse Then     'Polyline is relevant
                    pFaceModelID = mDrawPolyLinesCount
                    ' The X field of the face record carries the element ID, converted with CInt.
                    pFaceElementID = CInt(AS_DrawEngine.glDrawPolyLines(mDrawPolyLinesKey).X)
                    Dim pPoint As AS_Point3d
                    Dim pVector As AS_CoordinatenSystem
                    '----------------Anfang-------------------Kleinsten Abstand ermitteln von Point zur Mouse und danach mit dieser Distance in +-colde Koordinatensystem definieren
                    Dim mIterator As Integer
                    Dim constCam As Double = 0
                    Dim constDistance As Double
                    Dim mVektorToCamera As AS_Vector3d
                    ' The same record's X/Y/Z are also added to the following point to give a
                    ' second point, and that pair defines the coordinate system passed to the
                    ' camera.
                    mVektorToCamera = New AS_Vector3d(AS_DrawEngine.glDrawPolyLines(mDrawPolyLinesKey).X, AS_DrawEngine.glDrawPolyLines(mDrawPolyLinesKey).Y, AS_DrawEngine.glDrawPolyLines(mDrawPolyLinesKey).Z)

                    'Hier länge der Cam ermitteln
                    mIterator = mDrawPolyLinesKey
                    constDistance = 0
                    constCam = 0
                    ' Walks the NextIndex chain starting after the hit record, for at most
                    ' glDrawPolyLinesCount steps; an index of 0 or -1 ends the chain. The walk
                    ' stops at the first DrawDefault point or at the next face record, and skips
                    ' every other kind.
                    For i As Integer = 0 To AS_DrawEngine.glDrawPolyLinesCount - 1
                        mIterator = AS_DrawEngine.glDrawPolyLines(mIterator).NextIndex
                        If mIterator = 0 Or mIterator = -1 Then Exit For

                        Select Case AS_DrawEngine.glDrawPolyLines(mIterator).Kenn
                            Case EnumDrawPolylineKenn.DrawDefault
                                pPoint = New AS_Point3d(AS_DrawEngine.glDrawPolyLines(mIterator).X, AS_DrawEngine.glDrawPolyLines(mIterator).Y, AS_DrawEngine.glDrawPolyLines(mIterator).Z)
                                pVector = New AS_CoordinatenSystem(New AS_Point3d(pPoint.X + mVektorToCamera.X, pPoint.Y + mVektorToCamera.Y, pPoint.Z + mVektorToCamera.Z), pPoint, IdentischToleranz)
                                ' pFaceMousePoint is filled by reference, and only a True return
                                ' hands it to SetTargetDepth and sets the function result.
                                If _glCamera.GetKoordFromMousePoint(pMouseX, pMouseY,
                                                                    pVector.Origin, pVector.VektorZ,
                                                                    _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight,
                                                                    pFaceMousePoint, _DrawEngine.IsOrtho) = True Then
                                    _glCamera.SetTargetDepth(pFaceMousePoint, _NearPlane)
                                    ModelSpaceFeedbackRotationDepth = True
                                End If
                                ' Only the first DrawDefault point is tried, whether or not the
                                ' mapping succeeded.
                                Exit For
                            Case EnumDrawPolylineKenn.DrawElementFaceModel, EnumDrawPolylineKenn.DrawElementFaceModelAchse
                                Exit For
                            Case Else
                                'Face, Texte, Bemassungen, u.s.w. müssen übersprungen werden werden 
                        End Select
                    Next
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds an arrow along VektorZ from 8 segments. With pHoehe 0.24, the shaft radius is 0.012
    ''' and its length is 0.12, the head base radius is 0.0324, and the tip lies at 0.12 + 0.0768 =
    ''' 0.1968 along VektorZ. Each segment yields one shaft side quad, one flat ring quad at the
    ''' shaft top and one cone triangle, so 24 entities are appended. No disk is added at the base.
    ''' </summary>
    Private Sub CreateArrow(ByVal pCurrKoord As AS_CoordinatenSystem, ByVal pLayerIndex As Integer)
        Dim i As Integer
        Dim mEllipseRadiusX As Double
        Dim mEllipseRadiusY As Double
        Dim mEllipsePunkt(,) As Double
        Dim mCirclePunkt(,) As Double
        Dim mCirclePunktX1 As Double
        Dim mCirclePunktY1 As Double
        Dim mCirclePunktX2 As Double
        Dim mCirclePunktY2 As Double
        Dim mSektorCircle As AS_Circle

        'Für Polyline
        Dim pX1, pX2, pX3 As Double
        Dim pY1, pY2, pY3 As Double
        Dim pZ1, pZ2, pZ3 As Double
        Dim pX4, pX5, pX6 As Double
        Dim pY4, pY5, pY6 As Double
        Dim pZ4, pZ5, pZ6 As Double
        Dim pX7, pY7, pZ7 As Double

        Dim pHoehe As Double = 0.24


        Dim pStartPfeilbreite As Double = 0.1 * pHoehe
        Dim pPfeilschaftbreite As Double = 0.27 * pHoehe
        Dim pPfeilschaftbasis As Double = 0.5 * pHoehe
        Dim pPfeilkopfbasis As Double = 0.32 * pHoehe


        Dim mKreisSegmentzahl As Integer = 8

        mEllipseRadiusX = pStartPfeilbreite / 2
        mEllipseRadiusY = pStartPfeilbreite / 2
        ' The arrays get 2 × 8 rows of X/Y, but the loop below reads only rows 0..7.
        ReDim mCirclePunkt(2 * mKreisSegmentzahl - 1, 1)

        mSektorCircle = New AS_Circle(0, 0, mEllipseRadiusX)
        mSektorCircle.GetCirclePoints(mKreisSegmentzahl, True, mCirclePunkt, IdentischToleranz)

        mEllipseRadiusX = pPfeilschaftbreite / 2
        mEllipseRadiusY = pPfeilschaftbreite / 2
        ReDim mEllipsePunkt(2 * mKreisSegmentzahl - 1, 1)

        mSektorCircle = New AS_Circle(0, 0, mEllipseRadiusX)
        mSektorCircle.GetCirclePoints(mKreisSegmentzahl, True, mEllipsePunkt, IdentischToleranz)

        ' The previous vertices are seeded from point 7, so the first iteration spans point 7 to
        ' point 0 and every neighbouring pair, including the wrap-around, gets faces.
        mCirclePunktX1 = mCirclePunkt(mKreisSegmentzahl - 1, 0)
        mCirclePunktY1 = mCirclePunkt(mKreisSegmentzahl - 1, 1)
        mCirclePunktX2 = mEllipsePunkt(mKreisSegmentzahl - 1, 0)
        mCirclePunktY2 = mEllipsePunkt(mKreisSegmentzahl - 1, 1)

        'KreisPunkte aufbauen
        pX1 = 0
        pY1 = 0
        pZ1 = 0
        pX3 = 0
        pY3 = 0
        pZ3 = 0
        pX5 = 0
        pY5 = 0
        pZ5 = 0

        ' The tip is a fixed point shared by all cone triangles.
        pX7 = pCurrKoord.Origin.X + (pPfeilschaftbasis + pPfeilkopfbasis) * pCurrKoord.VektorZ.X
        pY7 = pCurrKoord.Origin.Y + (pPfeilschaftbasis + pPfeilkopfbasis) * pCurrKoord.VektorZ.Y
        pZ7 = pCurrKoord.Origin.Z + (pPfeilschaftbasis + pPfeilkopfbasis) * pCurrKoord.VektorZ.Z


        ' Local circle coordinates (x, y) map to world space as Origin + x·VektorX + y·VektorY,
        ' plus a height times VektorZ where one is needed.
        pX2 = pCurrKoord.Origin.X + mCirclePunktX1 * pCurrKoord.VektorX.X + mCirclePunktY1 * pCurrKoord.VektorY.X
        pY2 = pCurrKoord.Origin.Y + mCirclePunktX1 * pCurrKoord.VektorX.Y + mCirclePunktY1 * pCurrKoord.VektorY.Y
        pZ2 = pCurrKoord.Origin.Z + mCirclePunktX1 * pCurrKoord.VektorX.Z + mCirclePunktY1 * pCurrKoord.VektorY.Z

        pX4 = pX2 + pPfeilschaftbasis * pCurrKoord.VektorZ.X
        pY4 = pY2 + pPfeilschaftbasis * pCurrKoord.VektorZ.Y
        pZ4 = pZ2 + pPfeilschaftbasis * pCurrKoord.VektorZ.Z

        pX6 = pCurrKoord.Origin.X + mCirclePunktX2 * pCurrKoord.VektorX.X + mCirclePunktY2 * pCurrKoord.VektorY.X + pPfeilschaftbasis * pCurrKoord.VektorZ.X
        pY6 = pCurrKoord.Origin.Y + mCirclePunktX2 * pCurrKoord.VektorX.Y + mCirclePunktY2 * pCurrKoord.VektorY.Y + pPfeilschaftbasis * pCurrKoord.VektorZ.Y
        pZ6 = pCurrKoord.Origin.Z + mCirclePunktX2 * pCurrKoord.VektorX.Z + mCirclePunktY2 * pCurrKoord.VektorY.Z + pPfeilschaftbasis * pCurrKoord.VektorZ.Z

        'Restliche Kreispunkt konstruieren 
        For i = 0 To mKreisSegmentzahl - 1
            mCirclePunktX1 = mCirclePunkt(i, 0)
            mCirclePunktY1 = mCirclePunkt(i, 1)
            mCirclePunktX2 = mEllipsePunkt(i, 0)
            mCirclePunktY2 = mEllipsePunkt(i, 1)

            pX1 = pCurrKoord.Origin.X + mCirclePunktX1 * pCurrKoord.VektorX.X + mCirclePunktY1 * pCurrKoord.VektorY.X
            pY1 = pCurrKoord.Origin.Y + mCirclePunktX1 * pCurrKoord.VektorX.Y + mCirclePunktY1 * pCurrKoord.VektorY.Y
            pZ1 = pCurrKoord.Origin.Z + mCirclePunktX1 * pCurrKoord.VektorX.Z + mCirclePunktY1 * pCurrKoord.VektorY.Z

            pX3 = pX1 + pPfeilschaftbasis * pCurrKoord.VektorZ.X
            pY3 = pY1 + pPfeilschaftbasis * pCurrKoord.VektorZ.Y
            pZ3 = pZ1 + pPfeilschaftbasis * pCurrKoord.VektorZ.Z

            pX5 = pCurrKoord.Origin.X + mCirclePunktX2 * pCurrKoord.VektorX.X + mCirclePunktY2 * pCurrKoord.VektorY.X + pPfeilschaftbasis * pCurrKoord.VektorZ.X
            pY5 = pCurrKoord.Origin.Y + mCirclePunktX2 * pCurrKoord.VektorX.Y + mCirclePunktY2 * pCurrKoord.VektorY.Y + pPfeilschaftbasis * pCurrKoord.VektorZ.Y
            pZ5 = pCurrKoord.Origin.Z + mCirclePunktX2 * pCurrKoord.VektorX.Z + mCirclePunktY2 * pCurrKoord.VektorY.Z + pPfeilschaftbasis * pCurrKoord.VektorZ.Z

            'Triangle berechnen Schwächen auf der selben Ebene
            _OriginArrowEntities.Add(New AS_GlQuad(Nothing, pX1, pY1, pZ1, pX3, pY3, pZ3, pX4, pY4, pZ4, pX2, pY2, pZ2, pLayerIndex))
            _OriginArrowEntities.Add(New AS_GlQuad(Nothing, pX3, pY3, pZ3, pX5, pY5, pZ5, pX6, pY6, pZ6, pX4, pY4, pZ4, pLayerIndex))

            _OriginArrowEntities.Add(New AS_GlTriangle(Nothing, pX5, pY5, pZ5, pX7, pY7, pZ7, pX6, pY6, pZ6, pLayerIndex))


            ' The current vertices become the previous ones for the next segment.
            pX2 = pX1
            pY2 = pY1
            pZ2 = pZ1

            pX4 = pX3
            pY4 = pY3
            pZ4 = pZ3


            pX6 = pX5
            pY6 = pY5
            pZ6 = pZ5
        Next

    End Sub

    ''' <summary>
    ''' Tessellates a sphere of diameter 0.25 × 0.24 = 0.06 around the origin, using 12 segments per
    ''' ring and 6 latitude bands. Each profile point's X is used as a height along VektorZ and its
    ''' Y as a ring radius. The first and last bands are closed with triangles and the middle bands
    ''' with quads, giving 24 triangles and 48 quads.
    ''' </summary>
    Private Sub CreateKugel(ByVal pCurrKoord As AS_CoordinatenSystem, ByVal pLayerIndex As Integer)
        Dim i As Double
        Dim mKreisSegmentzahl As Integer
        Dim mKreisRadiusXNext As Double
        Dim mKreisRadiusYNext As Double
        Dim mSektorCircle As AS_Circle
        Dim pX1, pX2, pX3 As Double
        Dim pY1, pY2, pY3 As Double
        Dim pZ1, pZ2, pZ3 As Double
        Dim pX4, pX5, pX6 As Double
        Dim pY4, pY5, pY6 As Double
        Dim pZ4, pZ5, pZ6 As Double

        Dim pHoehe As Double = 0.24
        Dim pKugelDurchmesser As Double = 0.25 * pHoehe
        Dim mKugelPunkt(15, 1) As Double
        Dim mEndAngle(15, 1) As Double
        Dim mStartAngle(15, 1) As Double
        Dim mStartAngleNext As Double
        Dim mEndAngleNext As Double

        mKreisSegmentzahl = 12

        mSektorCircle = New AS_Circle(0, 0, pKugelDurchmesser / 2)
        ' Produces the 12-point profile circle of radius 0.03; the bands read only rows 0..6 of
        ' it.
        mSektorCircle.GetCirclePoints(mKreisSegmentzahl, False, mKugelPunkt, IdentischToleranz)

        pX3 = 0
        pY3 = 0
        pZ3 = 0
        pX6 = 0
        pY6 = 0
        pZ6 = 0

        ' The height of the starting ring comes from profile point 0. mStartAngle still holds its
        ' default zeros here, so that ring has radius 0.
        mKreisRadiusXNext = mKugelPunkt(0, 0)
        mKreisRadiusYNext = mKugelPunkt(0, 1)

        'Restliche Kreispunkt konstruieren 

        For i = 0 To CDbl((mKreisSegmentzahl / 2 - 1))

            mStartAngleNext = mKugelPunkt(i + 1, 0)
            mEndAngleNext = mKugelPunkt(i + 1, 1)

            ' In the last band the end ring is forced to all zeros, so the band closes into a
            ' single point.
            If i = mKreisSegmentzahl / 2 - 1 Then
                For j As Integer = 0 To mKreisSegmentzahl - 1
                    mEndAngle(j, 0) = 0
                    mEndAngle(j, 1) = 0

                Next
            Else
                ' The end ring is a full 12-point circle whose radius is the next profile point's
                ' Y.
                mSektorCircle = New AS_Circle(0, 0, mEndAngleNext)
                mSektorCircle.GetCirclePoints(mKreisSegmentzahl, True, mEndAngle, IdentischToleranz)
            End If

            ' Seeded from ring point 11, so each band also closes between the last and first
            ' segment.
            pX2 = mStartAngle(mKreisSegmentzahl - 1, 0)   'Ziel Startpunkt
            pY2 = mStartAngle(mKreisSegmentzahl - 1, 1)   'Ziel 

            pX1 = mEndAngle(mKreisSegmentzahl - 1, 0)
            pY1 = mEndAngle(mKreisSegmentzahl - 1, 1)


            pX4 = pCurrKoord.Origin.X + pX2 * pCurrKoord.VektorX.X + pY2 * pCurrKoord.VektorY.X + mKreisRadiusXNext * pCurrKoord.VektorZ.X
            pY4 = pCurrKoord.Origin.Y + pX2 * pCurrKoord.VektorX.Y + pY2 * pCurrKoord.VektorY.Y + mKreisRadiusXNext * pCurrKoord.VektorZ.Y
            pZ4 = pCurrKoord.Origin.Z + pX2 * pCurrKoord.VektorX.Z + pY2 * pCurrKoord.VektorY.Z + mKreisRadiusXNext * pCurrKoord.VektorZ.Z

            pX5 = pCurrKoord.Origin.X + pX1 * pCurrKoord.VektorX.X + pY1 * pCurrKoord.VektorY.X + mStartAngleNext * pCurrKoord.VektorZ.X
            pY5 = pCurrKoord.Origin.Y + pX1 * pCurrKoord.VektorX.Y + pY1 * pCurrKoord.VektorY.Y + mStartAngleNext * pCurrKoord.VektorZ.Y
            pZ5 = pCurrKoord.Origin.Z + pX1 * pCurrKoord.VektorX.Z + pY1 * pCurrKoord.VektorY.Z + mStartAngleNext * pCurrKoord.VektorZ.Z

            For j As Integer = 0 To mKreisSegmentzahl - 1
                pX2 = mStartAngle(j, 0)   'Ziel Startpunkt
                pY2 = mStartAngle(j, 1)   'Ziel 

                pX1 = mEndAngle(j, 0)
                pY1 = mEndAngle(j, 1)


                pX3 = pCurrKoord.Origin.X + pX2 * pCurrKoord.VektorX.X + pY2 * pCurrKoord.VektorY.X + mKreisRadiusXNext * pCurrKoord.VektorZ.X
                pY3 = pCurrKoord.Origin.Y + pX2 * pCurrKoord.VektorX.Y + pY2 * pCurrKoord.VektorY.Y + mKreisRadiusXNext * pCurrKoord.VektorZ.Y
                pZ3 = pCurrKoord.Origin.Z + pX2 * pCurrKoord.VektorX.Z + pY2 * pCurrKoord.VektorY.Z + mKreisRadiusXNext * pCurrKoord.VektorZ.Z

                pX6 = pCurrKoord.Origin.X + pX1 * pCurrKoord.VektorX.X + pY1 * pCurrKoord.VektorY.X + mStartAngleNext * pCurrKoord.VektorZ.X
                pY6 = pCurrKoord.Origin.Y + pX1 * pCurrKoord.VektorX.Y + pY1 * pCurrKoord.VektorY.Y + mStartAngleNext * pCurrKoord.VektorZ.Y
                pZ6 = pCurrKoord.Origin.Z + pX1 * pCurrKoord.VektorX.Z + pY1 * pCurrKoord.VektorY.Z + mStartAngleNext * pCurrKoord.VektorZ.Z


                'Triangle berechnen
                If i = 0 Then
                    _OriginArrowEntities.Add(New AS_GlTriangle(Nothing, pX6, pY6, pZ6, pX3, pY3, pZ3, pX5, pY5, pZ5, pLayerIndex))
                ElseIf i = mKreisSegmentzahl / 2 - 1 Then
                    _OriginArrowEntities.Add(New AS_GlTriangle(Nothing, pX6, pY6, pZ6, pX3, pY3, pZ3, pX4, pY4, pZ4, pLayerIndex))
                Else
                    _OriginArrowEntities.Add(New AS_GlQuad(Nothing, pX6, pY6, pZ6, pX3, pY3, pZ3, pX4, pY4, pZ4, pX5, pY5, pZ5, pLayerIndex))
                End If


                'Quad-Berechung
                pX4 = pX3
                pY4 = pY3
                pZ4 = pZ3

                pX5 = pX6
                pY5 = pY6
                pZ5 = pZ6
            Next

            ' The end ring becomes the next band's start ring.
            For j As Integer = 0 To mKreisSegmentzahl - 1
                mStartAngle(j, 0) = mEndAngle(j, 0)
                mStartAngle(j, 1) = mEndAngle(j, 1)
            Next

            ' The next band's start height is this band's end height.
            mKreisRadiusXNext = mStartAngleNext
            mKreisRadiusYNext = mEndAngleNext


            'Neuer Startpunkt für ShitMatrix

        Next


    End Sub

#Region " glFont "

    ''' <summary>
    ''' Fills a LOGFONT, copies it to unmanaged memory, creates the font and selects it into hDC. It
    ''' then builds bitmap display lists for 255 glyphs from code 0 at list base 1000, and in every
    ''' case frees the buffer, restores the previous font and deletes the new one.
    ''' </summary>
    Public Sub glCreate3dFont(ByVal hDC As Integer, ByVal ID As Integer, ByVal Typeface As String, ByVal height As Integer, ByVal weight As Integer, ByVal italic As Integer)
        ' Erstellt den Font
        Dim logfont As GL.LogFont
        Dim hNewFont As Integer
        Dim hOldFont As IntPtr = IntPtr.Zero
        Dim Count As Integer

        logfont = New GL.LogFont

        ' GDI reads a negative height as the character height without internal leading.
        logfont.nHeight = -height
        logfont.nWidth = 0
        logfont.nEscapement = 0
        logfont.nOrientation = 0
        logfont.fnWeight = weight
        logfont.fdwItalic = CByte(italic)
        logfont.fdwUnderline = 0
        logfont.fdwStrikeOut = 0
        logfont.fdwCharSet = 0
        logfont.fdwOutputPrecision = 0
        logfont.fdwClipPrecision = 0
        logfont.fdwQuality = 0
        logfont.fdwPitchAndFamily = 0
        ' A 33-character buffer. At most 31 name characters are copied, so at least two zero
        ' characters follow the name.
        logfont.lpszFace = New Char(32) {}

        Dim ptr As IntPtr
        Dim ftyp As String = Typeface


        Count = Len(ftyp)
        ' For example, "Arial" copies 5 characters, and a 40-character name keeps only its first
        ' 31.
        If Count > 31 Then Count = 31

        For i As Integer = 0 To Count - 1
            logfont.lpszFace(i) = ftyp.Substring(i + 0, 1)
        Next

        ' copy the logfont to unmanaged memory
        ptr = Marshal.AllocHGlobal(Marshal.SizeOf(logfont))
        Try
            Marshal.StructureToPtr(logfont, ptr, False)

            hNewFont = GL.CreateFontIndirect(ptr)

            GL.glColor3f(0.5F, 0.3F, 0.1F)

            hOldFont = GL.SelectObject(CType(hDC, IntPtr), CType(hNewFont, IntPtr))
            ID = 1
            If ID = 0 Then
                MsgBox("Impossible de créer la police de caractère")
                Exit Sub
            End If

            Count = CInt(GL.glGenLists(256))

            ' wglUseFontBitmaps uses the font currently selected into hDC, so the SelectObject
            ' call must come before it.
            GL.wglUseFontBitmaps(CType(hDC, IntPtr), 0, 255, 1000)

            If Count = 0 Then
                MsgBox("Impossible de créer la police de caractère")
                GL.glDeleteLists(CUInt(1000), 255)
            End If
        Catch ex As Exception
        Finally
            ' Finally runs even after an exception, so the old font is restored only when
            ' SelectObject returned one, and the new GDI font is always deleted.
            Marshal.FreeHGlobal(ptr)
            If hOldFont <> IntPtr.Zero Then GL.SelectObject(CType(hDC, IntPtr), hOldFont)
            GL.DeleteObject(CType(hNewFont, IntPtr))
        End Try

    End Sub
#End Region

    Public Sub glSetCameraViewDirection(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double, ByVal pTargetX As Double, ByVal pTargetY As Double, ByVal pTargetZ As Double)
        ' Passes the eye position and target point straight to the camera.
        _glCamera.SetDirection(pX, pY, pZ, pTargetX, pTargetY, pTargetZ)
    End Sub

    ''' <summary>
    ''' Converts a pixel drag into world units before moving the camera. Both axes are divided by
    ''' _ScreenHeight, so they share one scale, and Y is negated because screen Y grows downward.
    ''' </summary>
    Public Sub CameraMove(ByVal pDelX As Double, ByVal pDelY As Double)
        Dim pDelXGL As Double
        Dim pDelYGL As Double

        If _DrawEngine.IsOrtho = True Then
            ' The visible orthographic height is 2 × OrtoHeight. For example, OrtoHeight 10 on 600
            ' pixels gives 20/600 units per pixel, so a 30-pixel drag moves 1 unit.
            pDelYGL = (-pDelY / _ScreenHeight * (_glCamera.OrtoHeight * 2))
            pDelXGL = (pDelX / _ScreenHeight * (_glCamera.OrtoHeight * 2))
            _glCamera.Move(pDelXGL, pDelYGL)
        Else
            Dim mWidthKoord As Double    'Gesamt Höhe der Bildschirms
            '------------------------------
            'Kamera um Eyedistance zurückziehen
            mWidthKoord = 2 * Mathe.Tan(_FieldOfView / 2)
            pDelYGL = (-pDelY / _ScreenHeight * mWidthKoord * _glCamera.EyeDistance)
            pDelXGL = (pDelX / _ScreenHeight * mWidthKoord * _glCamera.EyeDistance)
            _glCamera.Move(pDelXGL, pDelYGL)
        End If
    End Sub

    Public Sub CameraTilt(ByVal X As Double, ByVal Y As Double, ByVal pIsTiltangle As Boolean, ByVal pUseOriDrehpoint As Boolean)
        ' The deltas and flags go to the camera unchanged, together with the screen size.
        _glCamera.Tilt(X, Y, _ScreenWidth, _ScreenHeight, pIsTiltangle, pUseOriDrehpoint)
    End Sub

    ''' <summary>
    ''' Performs one camera zoom step per wheel notch (|pDelta|) and returns True if any step
    ''' zoomed; pDelta 0 returns False at once. Rubber-band screen points are converted to 3D before
    ''' each step and projected back after a successful step, so the rubber line stays on the same
    ''' model points.
    ''' </summary>
    Public Function ZoomByWheel(ByVal pDelta As Integer, ByVal X As Double, ByVal Y As Double) As Boolean
        Dim h As Integer
        Dim pDeltaGL As Double
        Dim pDelxGL As Double
        Dim mResult As Boolean
        Dim pRubberList As ArrayList
        Dim rp As AS_Point2d
        If pDelta = 0 Then Exit Function
        mResult = False
        For h = 1 To Math.Abs(pDelta)
            pRubberList = New ArrayList

            If _DrawEngine.RubberLineIsEnabled = True Then
                For rr As Integer = 0 To _RubberPoints.Count - 1
                    rp = CType(_RubberPoints(rr), AS_Point2d)
                    Dim pFigKoord As AS_Point3d = New AS_Point3d(0, 0, 0)
                    _glCamera.GetKoordFromPoint(rp.X, rp.Y, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, pFigKoord, _DrawEngine.IsOrtho)
                    pRubberList.Add(pFigKoord)
                Next
            End If

            If _DrawEngine.IsOrtho = True Then
                ' The cursor's offset from the screen centre, in units of screen height, is scaled
                ' into world units. For example, Y = 150 on a 600-pixel screen gives (150 −
                ' 300)/600 = −0.25, so pDeltaGL = 0.25 × OrtoHeight/2 × ScreenZoomFaKtorOrtho.
                pDeltaGL = -(CDbl(Y) - _ScreenHeight / 2) / _ScreenHeight * (_glCamera.OrtoHeight / 2 * AS_Static.ScreenZoomFaKtorOrtho)
                pDelxGL = -(_ScreenWidth / 2 - CDbl(X)) / _ScreenHeight * (_glCamera.OrtoHeight / 2 * AS_Static.ScreenZoomFaKtorOrtho)
                ' A negative delta reverses the offset sign and drops ScreenZoomFaKtorOrtho.
                If pDelta < 0 Then
                    pDeltaGL = (CDbl(Y) - _ScreenHeight / 2) / _ScreenHeight * (_glCamera.OrtoHeight / 2)
                    pDelxGL = (_ScreenWidth / 2 - CDbl(X)) / _ScreenHeight * (_glCamera.OrtoHeight / 2)
                End If

                If _glCamera.Zoom(pDelta, pDelxGL, pDeltaGL, _DrawEngine.IsOrtho) Then
                    If _DrawEngine.RubberLineIsEnabled = True Then
                        For rr As Integer = 0 To pRubberList.Count - 1
                            Dim rqp As AS_Point3d = CType(pRubberList(rr), AS_Point3d)
                            ' CInt of True is −1 in Visual Basic, so this call receives −1 or 0
                            ' for the projection mode.
                            Dim rp2 As AS_Point3d = _glCamera.Get_glKoordinaten(rqp, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, _FarPlane, CInt(_DrawEngine.IsOrtho))
                            Dim rp3 As AS_Point2d = CType(_RubberPoints(rr), AS_Point2d)
                            rp3.X = rp2.X
                            rp3.Y = rp2.Y
                        Next
                    End If
                    mResult = True
                End If
            Else
                Dim mWidth As Double
                Dim pDelX As Double
                mWidth = 2 * Mathe.Tan(_FieldOfView / 2)
                ' In perspective mode the offset is scaled by 2·tan(fov/2) only, without
                ' EyeDistance, and it is divided by 9 when passed to Zoom.
                pDeltaGL = -(CDbl(Y) - _ScreenHeight / 2) / _ScreenHeight * mWidth
                pDelX = -(_ScreenWidth / 2 - CDbl(X)) / _ScreenHeight * mWidth
                If pDelta < 0 Then
                    pDeltaGL = (CDbl(Y) - _ScreenHeight / 2) / _ScreenHeight * mWidth
                    pDelX = (_ScreenWidth / 2 - CDbl(X)) / _ScreenHeight * mWidth
                End If

                If _glCamera.Zoom(pDelta, pDelX / 9, pDeltaGL / 9, _DrawEngine.IsOrtho) Then
                    If _DrawEngine.RubberLineIsEnabled = True Then
                        For rr As Integer = 0 To pRubberList.Count - 1
                            Dim rqp As AS_Point3d = CType(pRubberList(rr), AS_Point3d)
                            Dim rp2 As AS_Point3d = _glCamera.Get_glKoordinaten(rqp, _FieldOfView, _AspectRatio, _NearPlane, _ScreenHeight, _FarPlane, CInt(_DrawEngine.IsOrtho))
                            Dim rp3 As AS_Point2d = CType(_RubberPoints(rr), AS_Point2d)
                            rp3.X = rp2.X
                            rp3.Y = rp2.Y
                        Next
                    End If
                    mResult = True

                End If
            End If
        Next
        ' True if at least one zoom step reported success.
        If mResult Then Return True
        Return False
    End Function
#End Region

End Class
