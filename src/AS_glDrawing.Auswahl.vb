' Builds the mouse-hover highlight and turns mouse input into selection results for the OpenGL
' view. The SelectMouse* methods record their drawing into the single display list 1000008 in
' compile mode, so each new highlight replaces the previous one and is shown wherever the rest of
' the class calls that list. SelectMouseMoveStart, any number of SelectMouseMoveAdd calls and
' SelectMouseMoveEnd must come in that order, because only Start opens the list and only End
' closes it. The selection methods read the screen-space segments in _FeedbackLines, map each
' Token to a glDrawLines entry and from there to a model entity ID. Every vertex is sent as (X, Z,
' -Y), so the model's Z axis points up in GL space.
Option Explicit On

Imports Tao.OpenGl
Imports System.Math
Imports System.Drawing.Imaging

Partial Public Class AS_glDrawing


#Region "Selection PreSelection"

    ''' <summary>
    ''' Draws one preselection marker by type: 0 marks a snapped point, 1 a line, 2 a frame plus a
    ''' filled face read from the polyline buffer. When pIsWithKreuzebene is set, the points
    ''' projected onto the drawing plane (the *_Ebene arguments) are drawn as well, with a thin line
    ''' joining them to the real geometry.
    ''' </summary>
    Public Sub SelectMouseMove(ByVal pType As Integer, ByVal pP1 As AS_Point3d, ByVal pP1_Ebene As AS_Point3d, ByVal pP2 As AS_Point3d, ByVal pP2_Ebene As AS_Point3d, ByVal pIsWithKreuzebene As Boolean, ByVal pFaceStartindex As Integer)

        ' Compile mode records the commands without running them, and reusing the same list number
        ' discards whatever highlight was recorded before.
        Gl.glNewList(1000008, Gl.GL_COMPILE)


        Dim ptempCircle As AS_Circle
        Dim tempPointArray(,) As Double
        Dim tempPoint3dArray() As AS_Point3d
        Dim tempDistance As Double
        Dim tempOffset As Double
        Dim i As Integer
        Dim ii As Integer
        Dim ip As Integer
        Dim iStart As Integer
        Dim li As Integer

        Select Case pType
            Case 0 'Punkteinfang
                Gl.glLineWidth(1)
                Gl.glEnable(Gl.GL_BLEND)
                Gl.glColor4f(0, 0, 0.87890625, 0.5)

                ' Depth of the point along the camera's viewing axis: the dot product of the
                ' vector from the point to the eye with the camera's Z vector.
                tempDistance = ((_glCamera.EyePoint.X - pP1.X) * _glCamera.TargetKoord.VektorZ.X + (_glCamera.EyePoint.Y - pP1.Y) * _glCamera.TargetKoord.VektorZ.Y + (_glCamera.EyePoint.Z - pP1.Z) * _glCamera.TargetKoord.VektorZ.Z)
                ' The marker size follows depth, so it stays about the same size on screen; for
                ' example depth 1000 on a 500-pixel-high view gives 1000/250*500/500 = 4 model
                ' units.
                tempOffset = tempDistance / 250.0# * (500.0# / _ScreenHeight)
                If _DrawEngine.IsOrtho = True Then
                    ' In an orthographic view depth does not change the apparent size, so the size
                    ' comes from the visible ortho height instead, again scaled by screen height.
                    tempOffset = _glCamera.OrtoHeight / 70.0# * (480.0# / _ScreenHeight)
                End If

                ReDim tempPoint3dArray(7)
                ' With no plane projection, an X cross 1.3 times the marker size is drawn in the
                ' screen plane.
                If pIsWithKreuzebene = False Then
                    tempOffset = tempOffset * 1.3

                    ' Corners are offset along both camera axes together (VektorX and VektorY), so
                    ' the two strokes run along the screen diagonals through pP1.
                    tempPoint3dArray(0) = New AS_Point3d(pP1.X - tempOffset * _glCamera.TargetKoord.VektorX.X - tempOffset * _glCamera.TargetKoord.VektorY.X, _
                                                         pP1.Y - tempOffset * _glCamera.TargetKoord.VektorX.Y - tempOffset * _glCamera.TargetKoord.VektorY.Y, _
                                                         pP1.Z - tempOffset * _glCamera.TargetKoord.VektorX.Z - tempOffset * _glCamera.TargetKoord.VektorY.Z)
                    tempPoint3dArray(1) = New AS_Point3d(pP1.X + tempOffset * _glCamera.TargetKoord.VektorX.X + tempOffset * _glCamera.TargetKoord.VektorY.X, _
                                                         pP1.Y + tempOffset * _glCamera.TargetKoord.VektorX.Y + tempOffset * _glCamera.TargetKoord.VektorY.Y, _
                                                         pP1.Z + tempOffset * _glCamera.TargetKoord.VektorX.Z + tempOffset * _glCamera.TargetKoord.VektorY.Z)

                    tempPoint3dArray(2) = New AS_Point3d(pP1.X - tempOffset * _glCamera.TargetKoord.VektorX.X + tempOffset * _glCamera.TargetKoord.VektorY.X, _
                                                         pP1.Y - tempOffset * _glCamera.TargetKoord.VektorX.Y + tempOffset * _glCamera.TargetKoord.VektorY.Y, _
                                                         pP1.Z - tempOffset * _glCamera.TargetKoord.VektorX.Z + tempOffset * _glCamera.TargetKoord.VektorY.Z)
                    tempPoint3dArray(3) = New AS_Point3d(pP1.X + tempOffset * _glCamera.TargetKoord.VektorX.X - tempOffset * _glCamera.TargetKoord.VektorY.X, _
                                                         pP1.Y + tempOffset * _glCamera.TargetKoord.VektorX.Y - tempOffset * _glCamera.TargetKoord.VektorY.Y, _
                                                         pP1.Z + tempOffset * _glCamera.TargetKoord.VektorX.Z - tempOffset * _glCamera.TargetKoord.VektorY.Z)
                    ' Each diagonal gets its own GL_LINES pair, built from corners 0–1 and 2–3.
                    Gl.glBegin(Gl.GL_LINES)
                    Gl.glVertex3f(CSng(tempPoint3dArray(0).X), CSng(tempPoint3dArray(0).Z), CSng(-tempPoint3dArray(0).Y))
                    Gl.glVertex3f(CSng(tempPoint3dArray(1).X), CSng(tempPoint3dArray(1).Z), CSng(-tempPoint3dArray(1).Y))
                    Gl.glEnd()
                    Gl.glBegin(Gl.GL_LINES)
                    Gl.glVertex3f(CSng(tempPoint3dArray(2).X), CSng(tempPoint3dArray(2).Z), CSng(-tempPoint3dArray(2).Y))
                    Gl.glVertex3f(CSng(tempPoint3dArray(3).X), CSng(tempPoint3dArray(3).Z), CSng(-tempPoint3dArray(3).Y))
                    Gl.glEnd()
                End If

                ' The ring radius is 0.7 of the current size, so it sits inside the cross arms;
                ' when the cross was enlarged by 1.3 above, the ring grows with it.
                ptempCircle = New AS_Circle(0, 0, tempOffset * 0.7)
                ReDim tempPointArray(7, 1)
                ' Fills tempPointArray with 8 points on the circle, X in column 0 and Y in column
                ' 1, in the circle's own plane around (0,0).
                ptempCircle.GetCirclePoints(8, True, tempPointArray, AS_Static.IdentischToleranz)

                ' Moves each 2D circle point into the camera plane around pP1, so the ring always
                ' faces the viewer whatever the camera angle; this reuses the 8-slot array from
                ' the cross.
                For i = 0 To 7
                    tempPoint3dArray(i) = New AS_Point3d(pP1.X + tempPointArray(i, 0) * _glCamera.TargetKoord.VektorX.X + tempPointArray(i, 1) * _glCamera.TargetKoord.VektorY.X, _
                                                         pP1.Y + tempPointArray(i, 0) * _glCamera.TargetKoord.VektorX.Y + tempPointArray(i, 1) * _glCamera.TargetKoord.VektorY.Y, _
                                                         pP1.Z + tempPointArray(i, 0) * _glCamera.TargetKoord.VektorX.Z + tempPointArray(i, 1) * _glCamera.TargetKoord.VektorY.Z)
                Next
                Gl.glLineWidth(1)
                ' Seven segments join consecutive points, and the segment drawn after the loop
                ' closes the ring from point 7 back to point 0.
                For i = 0 To 6
                    Gl.glBegin(Gl.GL_LINES)
                    Gl.glVertex3f(CSng(tempPoint3dArray(i).X), CSng(tempPoint3dArray(i).Z), CSng(-tempPoint3dArray(i).Y))
                    Gl.glVertex3f(CSng(tempPoint3dArray(i + 1).X), CSng(tempPoint3dArray(i + 1).Z), CSng(-tempPoint3dArray(i + 1).Y))
                    Gl.glEnd()
                Next
                Gl.glBegin(Gl.GL_LINES)
                Gl.glVertex3f(CSng(tempPoint3dArray(0).X), CSng(tempPoint3dArray(0).Z), CSng(-tempPoint3dArray(0).Y))
                Gl.glVertex3f(CSng(tempPoint3dArray(7).X), CSng(tempPoint3dArray(7).Z), CSng(-tempPoint3dArray(7).Y))
                Gl.glEnd()

                ' With plane projection, the cross is drawn at the projected point instead, lying
                ' flat in the model's X/Y plane rather than facing the camera.
                If pIsWithKreuzebene = True Then
                    tempDistance = ((_glCamera.EyePoint.X - pP1.X) * _glCamera.TargetKoord.VektorZ.X + (_glCamera.EyePoint.Y - pP1.Y) * _glCamera.TargetKoord.VektorZ.Y + (_glCamera.EyePoint.Z - pP1.Z) * _glCamera.TargetKoord.VektorZ.Z)

                    ' The flat cross uses twice the marker size, and its arms run along the
                    ' model's X/Y diagonals.
                    tempOffset = tempOffset * 2
                    Gl.glLineWidth(1)
                    Gl.glBegin(Gl.GL_LINES)
                    Gl.glVertex3f(CSng(pP1_Ebene.X - tempOffset), CSng(pP1_Ebene.Z), CSng(-pP1_Ebene.Y - tempOffset))
                    Gl.glVertex3f(CSng(pP1_Ebene.X + tempOffset), CSng(pP1_Ebene.Z), CSng(-pP1_Ebene.Y + tempOffset))
                    Gl.glEnd()
                    Gl.glBegin(Gl.GL_LINES)
                    Gl.glVertex3f(CSng(pP1_Ebene.X - tempOffset), CSng(pP1_Ebene.Z), CSng(-pP1_Ebene.Y + tempOffset))
                    Gl.glVertex3f(CSng(pP1_Ebene.X + tempOffset), CSng(pP1_Ebene.Z), CSng(-pP1_Ebene.Y - tempOffset))
                    Gl.glEnd()

                    Gl.glLineWidth(1)
                    Gl.glBegin(Gl.GL_LINES)
                    ' The connector runs from the snapped point to its projection, so the user can
                    ' see the height above the drawing plane.
                    Gl.glVertex3f(CSng(pP1.X), CSng(pP1.Z), CSng(-pP1.Y))
                    Gl.glVertex3f(CSng(pP1_Ebene.X), CSng(pP1_Ebene.Z), CSng(-pP1_Ebene.Y))
                    Gl.glEnd()

                End If


            ' A line is drawn 3 pixels wide at alpha 0.2; its projection on the plane uses the
            ' same width.
            Case 1 'Linien / Polygon
                Gl.glLineWidth(3)
                Gl.glEnable(Gl.GL_BLEND)
                Gl.glColor4f(0, 0, 0.87890625, 0.2)
                Gl.glBegin(Gl.GL_LINES)
                Gl.glVertex3f(CSng(pP1.X), CSng(pP1.Z), CSng(-pP1.Y))
                Gl.glVertex3f(CSng(pP2.X), CSng(pP2.Z), CSng(-pP2.Y))
                Gl.glEnd()
                If pIsWithKreuzebene = True Then
                    Gl.glBegin(Gl.GL_LINES)
                    Gl.glVertex3f(CSng(pP1_Ebene.X), CSng(pP1_Ebene.Z), CSng(-pP1_Ebene.Y))
                    Gl.glVertex3f(CSng(pP2_Ebene.X), CSng(pP2_Ebene.Z), CSng(-pP2_Ebene.Y))
                    Gl.glEnd()
                End If

                Gl.glLineWidth(1)
                If pIsWithKreuzebene = True Then
                    Gl.glBegin(Gl.GL_LINES)
                    ' The thin connector joins the midpoint of the real line to the midpoint of
                    ' its projection.
                    Gl.glVertex3f(CSng((pP1.X + pP2.X) / 2), CSng((pP1.Z + pP2.Z) / 2), CSng(-(pP1.Y + pP2.Y) / 2))
                    Gl.glVertex3f(CSng((pP1_Ebene.X + pP2_Ebene.X) / 2), CSng((pP1_Ebene.Z + pP2_Ebene.Z) / 2), CSng(-(pP1_Ebene.Y + pP2_Ebene.Y) / 2))
                    Gl.glEnd()
                End If

            ' Same as type 1 but with alpha 0.3, followed by a filled face at alpha 0.1.
            Case 2 'Rahmen / Fläche mit Kontur
                Gl.glEnable(Gl.GL_BLEND)
                Gl.glLineWidth(3)
                Gl.glColor4f(0, 0, 0.87890625, 0.3)
                Gl.glBegin(Gl.GL_LINES)
                Gl.glVertex3f(CSng(pP1.X), CSng(pP1.Z), CSng(-pP1.Y))
                Gl.glVertex3f(CSng(pP2.X), CSng(pP2.Z), CSng(-pP2.Y))
                Gl.glEnd()

                If pIsWithKreuzebene = True Then
                    Gl.glBegin(Gl.GL_LINES)
                    Gl.glVertex3f(CSng(pP1_Ebene.X), CSng(pP1_Ebene.Z), CSng(-pP1_Ebene.Y))
                    Gl.glVertex3f(CSng(pP2_Ebene.X), CSng(pP2_Ebene.Z), CSng(-pP2_Ebene.Y))
                    Gl.glEnd()
                End If

                Gl.glLineWidth(1)
                If pIsWithKreuzebene = True Then
                    Gl.glBegin(Gl.GL_LINES)
                    Gl.glVertex3f(CSng((pP1.X + pP2.X) / 2), CSng((pP1.Z + pP2.Z) / 2), CSng(-(pP1.Y + pP2.Y) / 2))
                    Gl.glVertex3f(CSng((pP1_Ebene.X + pP2_Ebene.X) / 2), CSng((pP1_Ebene.Z + pP2_Ebene.Z) / 2), CSng(-(pP1_Ebene.Y + pP2_Ebene.Y) / 2))
                    Gl.glEnd()
                End If

                Gl.glColor4f(0, 0, 0.87890625, 0.1)
                ' iStart walks the polyline chain through NextIndex, while ip only limits the
                ' number of steps to the buffer size.
                iStart = pFaceStartindex
                For ip = pFaceStartindex To AS_DrawEngine.glDrawPolyLinesCount - 1

                    ' Deleted entries draw nothing, but their NextIndex is still followed, so the
                    ' chain goes on past them.
                    If AS_DrawEngine.glDrawPolyLines(iStart).IsDeleted = False Then
                        ' Kenn drives the GL primitive: 0 opens a polygon with its first vertex, 1
                        ' adds a vertex, and 2 adds the last vertex and closes the polygon, so one
                        ' face can hold several polygons.
                        Select Case AS_DrawEngine.glDrawPolyLines(iStart).Kenn
                            Case 0
                                Gl.glBegin(Gl.GL_POLYGON)
                                Gl.glVertex3f(CSng(AS_DrawEngine.glDrawPolyLines(iStart).X), CSng(AS_DrawEngine.glDrawPolyLines(iStart).Z), CSng(-AS_DrawEngine.glDrawPolyLines(iStart).Y))
                            Case 1
                                Gl.glVertex3f(CSng(AS_DrawEngine.glDrawPolyLines(iStart).X), CSng(AS_DrawEngine.glDrawPolyLines(iStart).Z), CSng(-AS_DrawEngine.glDrawPolyLines(iStart).Y))
                            Case 2
                                Gl.glVertex3f(CSng(AS_DrawEngine.glDrawPolyLines(iStart).X), CSng(AS_DrawEngine.glDrawPolyLines(iStart).Z), CSng(-AS_DrawEngine.glDrawPolyLines(iStart).Y))
                                Gl.glEnd()
                            ' Entries with code 4 are passed over without drawing anything.
                            Case 4
                            ' Code 10 ends the face at once.
                            Case 10
                                Exit For
                            ' Code 11 is allowed only as the starting entry; any later 11 starts
                            ' the next face, so the walk stops there.
                            Case 11
                                If iStart = pFaceStartindex Then
                                    'stackkante
                                Else
                                    Exit For
                                End If

                        End Select

                    End If

                    iStart = AS_DrawEngine.glDrawPolyLines(iStart).NextIndex
                    ' An index of 0 or -1 marks the end of the chain, so entry 0 can never be
                    ' reached as a successor.
                    If iStart = 0 OrElse iStart = -1 Then Exit For
                Next


        End Select

        ' Closes the recording; every branch of the Select ends here, so a pType outside 0–2
        ' leaves an empty list, which clears the highlight.
        Gl.glEndList()

    End Sub


    ''' <summary>
    ''' Compiles an empty list under the same number, so the next time the list is called no
    ''' highlight is shown.
    ''' </summary>
    Public Sub SelectMouseClear()

        Gl.glNewList(1000008, Gl.GL_COMPILE)
        Gl.glEndList()

    End Sub


    ''' <summary>
    ''' Highlights a whole model entity by replaying its chain of line segments; only pType 0 draws
    ''' anything, and any other type or an ID out of range leaves an empty list.
    ''' </summary>
    Public Sub SelectMouseMoveElement(ByVal pType As Integer, ByVal pID As Integer)
        Gl.glNewList(1000008, Gl.GL_COMPILE)
        Select Case pType
            Case 0 'Element returnen

                If pID > -1 AndAlso pID < _DrawEngine.ModelSpace.EntitiesCount Then
                    Gl.glLineWidth(3)
                    Gl.glEnable(Gl.GL_BLEND)
                    Gl.glColor4f(0, 0, 0.87890625, 0.3)

                    ' One glBegin/glEnd pair wraps the whole chain, so Draw2 is called between
                    ' them for each segment.
                    Gl.glBegin(Gl.GL_LINES)
                    Dim StartIndex As Integer = 0
                    ' Hidden or deleted entities give an empty line pair, but the list is still
                    ' closed properly below.
                    If AS_ModelSpace.Entities(pID).IsVisible AndAlso AS_ModelSpace.Entities(pID).IsDeleted = False Then
                        StartIndex = AS_ModelSpace.Entities(pID).glLineStartIndex
                        ' A start index of 0 is taken to mean the entity has no lines.
                        If StartIndex > 0 Then
                            ' The walk stops at a deleted segment or at a NextIndex below 1, and
                            ' it takes at most glDrawLinesCount steps even if the links loop.
                            For li = 0 To AS_DrawEngine.glDrawLinesCount - 1
                                If AS_DrawEngine.glDrawLines(StartIndex).IsDeleted Then Exit For
                                AS_DrawEngine.glDrawLines(StartIndex).Draw2()

                                StartIndex = AS_DrawEngine.glDrawLines(StartIndex).NextIndex
                                If StartIndex < 1 Then Exit For
                            Next
                        End If
                    End If
                    Gl.glEnd()
                    Gl.glLineWidth(1)
                    ' Line width and blending are reset inside the list, so they are restored each
                    ' time it is replayed.
                    Gl.glDisable(Gl.GL_BLEND)


                End If


        End Select

        Gl.glEndList()
    End Sub

    ''' <summary>
    ''' Opens list 1000008 and sets blend and colour for the SelectMouseMoveAdd calls that follow;
    ''' the list stays open until SelectMouseMoveEnd.
    ''' </summary>
    Public Sub SelectMouseMoveStart()
        Gl.glNewList(1000008, Gl.GL_COMPILE)
        Gl.glEnable(Gl.GL_BLEND)
        Gl.glColor4f(0, 0, 0.87890625, 0.2)
    End Sub

    ''' <summary>
    ''' Adds one highlighted line, and optionally its projection, to the list opened by
    ''' SelectMouseMoveStart, using that call's colour; the line width is set again on each call.
    ''' </summary>
    Public Sub SelectMouseMoveAdd(ByVal pType As Integer, ByVal pP1 As AS_Point3d, ByVal pP1_Ebene As AS_Point3d, ByVal pP2 As AS_Point3d, ByVal pP2_Ebene As AS_Point3d, ByVal pIsWithKreuzebene As Boolean, ByVal pIsWithConectionLine As Boolean)

        Gl.glLineWidth(3)
        Gl.glBegin(Gl.GL_LINES)
        Gl.glVertex3f(CSng(pP1.X), CSng(pP1.Z), CSng(-pP1.Y))
        Gl.glVertex3f(CSng(pP2.X), CSng(pP2.Z), CSng(-pP2.Y))
        Gl.glEnd()
        If pIsWithKreuzebene = True Then
            Gl.glBegin(Gl.GL_LINES)
            Gl.glVertex3f(CSng(pP1_Ebene.X), CSng(pP1_Ebene.Z), CSng(-pP1_Ebene.Y))
            Gl.glVertex3f(CSng(pP2_Ebene.X), CSng(pP2_Ebene.Z), CSng(-pP2_Ebene.Y))
            Gl.glEnd()
        End If

        Gl.glLineWidth(1)
        ' The midpoint connector is drawn only when both the projection and the connection line
        ' are requested, so callers can draw a chain of segments without a connector on each one.
        If pIsWithKreuzebene = True AndAlso pIsWithConectionLine = True Then
            Gl.glBegin(Gl.GL_LINES)
            Gl.glVertex3f(CSng((pP1.X + pP2.X) / 2), CSng((pP1.Z + pP2.Z) / 2), CSng(-(pP1.Y + pP2.Y) / 2))
            Gl.glVertex3f(CSng((pP1_Ebene.X + pP2_Ebene.X) / 2), CSng((pP1_Ebene.Z + pP2_Ebene.Z) / 2), CSng(-(pP1_Ebene.Y + pP2_Ebene.Y) / 2))
            Gl.glEnd()

        End If

    End Sub


    ''' <summary>
    ''' Closes the list opened by SelectMouseMoveStart; without this call GL stays in list-compile
    ''' mode.
    ''' </summary>
    Public Sub SelectMouseMoveEnd()
        Gl.glEndList()
    End Sub

#End Region

#Region "Selection"

    ''' <summary>
    ''' Searches the on-screen segments of entity pID for the endpoint closest to
    ''' _SelectionClickPoint in 2D screen space, and returns that endpoint's 3D model coordinates
    ''' through pPoint. The result is True when a point was found; when none is found, pPoint is not
    ''' changed.
    ''' </summary>
    Public Function SelectionGetNearestPoint(ByVal pID As Integer, ByRef pPoint As AS_Point3d)

        Dim modelid As Integer = 0
        Dim tempDist As Double = 0
        Dim IsFound As Boolean = False
        Dim tempDist1 As Double = 0
        Dim foundIndex As Integer = 0
        Dim foundIstP1 As Boolean = False

        For i = 0 To _FeedbackLinesCount - 1
            ' Tokens outside the glDrawLines range are skipped, because they cannot be mapped back
            ' to a model entity.
            If _FeedbackLines(i).Token > -1 And _FeedbackLines(i).Token < AS_DrawEngine.glDrawLinesCount Then
                modelid = AS_DrawEngine.glDrawLines(_FeedbackLines(i).Token).ModelID

                If modelid = pID Then
                    ' Ends that were clipped at the screen edge are not real endpoints, so they
                    ' are never candidates; a segment clipped at both ends adds nothing.
                    If _FeedbackLines(i).IsClippedAtP1 = False Then
                        tempDist = Mathe.Distance(_FeedbackLines(i).p1X, _FeedbackLines(i).p1Y, _SelectionClickPoint.X, _SelectionClickPoint.Y)
                        If IsFound = True Then
                            ' The strict comparison keeps the first of two equally close
                            ' endpoints; for example, distances 5, 3, 3 select the second
                            ' candidate.
                            If tempDist < tempDist1 Then
                                tempDist1 = tempDist
                                foundIstP1 = True
                                foundIndex = i
                            End If
                        Else
                            IsFound = True
                            tempDist1 = tempDist
                            foundIstP1 = True
                            foundIndex = i
                        End If
                    End If
                    If _FeedbackLines(i).IsClippedAtP2 = False Then
                        tempDist = Mathe.Distance(_FeedbackLines(i).p2X, _FeedbackLines(i).p2Y, _SelectionClickPoint.X, _SelectionClickPoint.Y)
                        If IsFound = True Then
                            If tempDist < tempDist1 Then
                                tempDist1 = tempDist
                                foundIstP1 = False
                                foundIndex = i
                            End If
                        Else
                            IsFound = True
                            tempDist1 = tempDist
                            foundIstP1 = False
                            foundIndex = i
                        End If
                    End If
                End If
            End If
        Next

        ' The distance is measured on the screen, but the point returned comes from the 3D model
        ' line, so the screen position is never turned back into model space.
        If IsFound = True Then
            If foundIstP1 = True Then
                pPoint = New AS_Point3d(AS_DrawEngine.glDrawLines(_FeedbackLines(foundIndex).Token).p1X, _
                               AS_DrawEngine.glDrawLines(_FeedbackLines(foundIndex).Token).p1Y, _
                               AS_DrawEngine.glDrawLines(_FeedbackLines(foundIndex).Token).p1Z)
            Else
                pPoint = New AS_Point3d(AS_DrawEngine.glDrawLines(_FeedbackLines(foundIndex).Token).p2X, _
                                        AS_DrawEngine.glDrawLines(_FeedbackLines(foundIndex).Token).p2Y, _
                                        AS_DrawEngine.glDrawLines(_FeedbackLines(foundIndex).Token).p2Z)
            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Appends to pIDs, without clearing it, every entity ID hit by the rubber-band shape in
    ''' _RubberPoints. pType 3 is a fence line, 4 is a polygon of all rubber points, and 0–2 use the
    ''' box spanned by the first two points. The two rubber points are compared by X: drawn left to
    ''' right, the selection works in window mode, where an entity must lie fully inside; otherwise,
    ''' and always for type 3, it works in crossing mode, where touching is enough. IDs are added in
    ''' ascending order, each at most once.
    ''' </summary>
    Public Sub GetRubberlineSelection(ByVal pIDs As ArrayList, ByVal pType As Integer)
        Dim tempMinClickDistance As Double = AS_Static.MouseRubberlineClickDistance
        Dim id As Integer
        Dim tempRubberPoint As AS_Point2d
        Dim tempDistance As Double, tempNormalAngle As Double
        Dim tempIstSchnittPunktVorhanden1 As Boolean
        Dim tempIstSchnittPunktVorhanden2 As Boolean
        Dim tempValue As Boolean
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
        Dim dirX As Double, dirY As Double
        Dim DelP1 As Double, DelP2 As Double
        Dim tempIstWinkelRichtig1 As Boolean
        Dim Line1IDIsTrue() As Boolean
        Dim SecosUebernahme() As Boolean
        Dim tempLaenge As Double, tempDB1 As Double
        Dim Line2P1X As Double, Line2P1Y As Double, Line2P2X As Double, Line2P2Y As Double
        Dim Line2DX As Double, Line2DY As Double, Line2Laenge As Double
        Dim tempPL As AS_Polyline
        Dim tempPLOffset As AS_Polyline
        Dim tempMinMaxOK As Boolean
        Dim tempResult As Integer
        Dim i As Integer, ii As Integer
        Dim idLast As Integer

        ' Fewer than two rubber points define no shape, so nothing is added.
        If _RubberPoints.Count > 1 Then
            tempRubberPoint = CType(_RubberPoints(0), AS_Point2d)
            Dim tempMinX As Double = tempRubberPoint.X
            Dim tempMaxX As Double = tempRubberPoint.X
            Dim tempMinY As Double = tempRubberPoint.Y
            Dim tempMaxY As Double = tempRubberPoint.Y
            tempIstWinkelRichtig1 = True
            x1 = 0 : y1 = 0 : x2 = 0 : y2 = 0
            Line2DX = 0 : Line2DY = 0 : Line2P1X = 0 : Line2P1Y = 0 : Line2P2X = 0 : Line2P2Y = 0 : Line2Laenge = 0
            tempMinMaxOK = False
            tempPLOffset = Nothing

            ' The polygon's bounding box is used for the quick overlap test below.
            If pType = 4 Then 'Rechteck
                For i = 1 To _RubberPoints.Count - 1
                    tempRubberPoint = CType(_RubberPoints(i), AS_Point2d)
                    tempMinX = Min(tempMinX, tempRubberPoint.X)
                    tempMaxX = Max(tempMaxX, tempRubberPoint.X)
                    tempMinY = Min(tempMinY, tempRubberPoint.Y)
                    tempMaxY = Max(tempMaxY, tempRubberPoint.Y)
                Next
                tempPL = New AS_Polyline
                For i = 0 To _RubberPoints.Count - 1
                    tempRubberPoint = CType(_RubberPoints(i), AS_Point2d)
                    tempPL.Add(New AS_Vertex2d(tempRubberPoint.X, tempRubberPoint.Y))
                Next
                tempPL.Close()
                ' The sign of the polygon area shows which way it was drawn; it chooses window or
                ' crossing mode and sets the offset sign so the parallel polygon is enlarged by
                ' the click distance.
                If tempPL.GetArea > 0 Then
                    tempPL.SetOffset(tempMinClickDistance)
                Else
                    tempIstWinkelRichtig1 = False
                    tempPL.SetOffset(-tempMinClickDistance)
                End If
                ' tempPLOffset is filled only on success; if it fails, type 4 accepts any segment
                ' whose bounding box overlaps.
                If tempPL.CreateParallele(tempPLOffset) Then
                    tempMinMaxOK = True
                End If
            Else
                ' Only the first two rubber points count for types 0–3; they give the box and the
                ' fence line.
                Line2P1X = tempRubberPoint.X
                Line2P1Y = tempRubberPoint.Y
                tempRubberPoint = CType(_RubberPoints(1), AS_Point2d)
                ' Type 3 is always in crossing mode; otherwise a box drawn right to left (first X
                ' greater than second X) is in crossing mode.
                If pType = 3 OrElse Line2P1X > tempRubberPoint.X Then
                    tempIstWinkelRichtig1 = False
                End If
                Line2P2X = tempRubberPoint.X
                Line2P2Y = tempRubberPoint.Y
                tempMinX = Min(tempMinX, tempRubberPoint.X)
                tempMaxX = Max(tempMaxX, tempRubberPoint.X)
                tempMinY = Min(tempMinY, tempRubberPoint.Y)
                tempMaxY = Max(tempMaxY, tempRubberPoint.Y)
                ' Gets the unit direction and length of the fence line; if the two points
                ' coincide, the fallback direction (1,0) with length 0 still gives the fence test
                ' below a usable value.
                If Mathe.VektorLaengs2d(Line2P1X, Line2P1Y, Line2P2X, Line2P2Y, Line2DX, Line2DY, Line2Laenge) = True Then

                Else
                    Line2DX = 1
                    Line2DY = 0
                    Line2Laenge = 0
                End If

            End If

            ' Line1IDIsTrue marks entities with at least one segment hit, and SecosUebernahme
            ' marks entities with at least one segment missed, which excludes them in window mode.
            ReDim Line1IDIsTrue(_DrawEngine.ModelSpace.EntitiesCount - 1)
            ReDim SecosUebernahme(_DrawEngine.ModelSpace.EntitiesCount - 1)
            id = 0
            tempIstSchnittPunktVorhanden1 = True
            tempNormalAngle = 0 : dirX = 0 : dirY = 0 : tempDistance = 0
            DelP1 = 0 : DelP2 = 0 : tempDB1 = 0 : tempLaenge = 0
            tempIstSchnittPunktVorhanden2 = False
            tempResult = 0
            idLast = 0

            ' Each feedback segment is one on-screen piece of an entity's line, so one entity
            ' usually covers several consecutive entries.
            For i = 0 To _FeedbackLinesCount - 1
                If _FeedbackLines(i).Token > -1 And _FeedbackLines(i).Token < AS_DrawEngine.glDrawLinesCount Then
                    id = AS_DrawEngine.glDrawLines(_FeedbackLines(i).Token).ModelID
                    If id > -1 And id < _DrawEngine.ModelSpace.EntitiesCount Then
                        ' Quick rejection: the segment's bounding box, grown by the click
                        ' distance, must overlap the selection box.
                        If tempMaxX > _FeedbackLines(i).MinX - tempMinClickDistance AndAlso _
                            tempMinX < _FeedbackLines(i).MaxX + tempMinClickDistance AndAlso _
                            tempMaxY > _FeedbackLines(i).MinY - tempMinClickDistance AndAlso _
                            tempMinY < _FeedbackLines(i).MaxY + tempMinClickDistance Then
                            tempIstSchnittPunktVorhanden1 = False
                            ' In window mode for types 0–2, the segment's bounding box must lie
                            ' inside the selection box grown by the click distance; that alone
                            ' counts as a hit.
                            If tempIstWinkelRichtig1 = True AndAlso pType <> 4 Then
                                If tempMinX < _FeedbackLines(i).MinX + tempMinClickDistance AndAlso _
                                    tempMaxX > _FeedbackLines(i).MaxX - tempMinClickDistance AndAlso _
                                    tempMinY < _FeedbackLines(i).MinY + tempMinClickDistance AndAlso _
                                    tempMaxY > _FeedbackLines(i).MaxY - tempMinClickDistance Then
                                    tempIstSchnittPunktVorhanden1 = True
                                End If
                            Else
                                tempIstSchnittPunktVorhanden1 = True
                            End If
                            If tempIstSchnittPunktVorhanden1 = True Then
                                Select Case pType
                                    Case 0, 1, 2 'Punkt-Linie/Rechteck/Fenster
                                        ' In crossing mode a segment is hit if the part of it
                                        ' lying inside the box's X range also overlaps the box's Y
                                        ' range.
                                        If tempIstWinkelRichtig1 = False Then
                                            x1 = _FeedbackLines(i).p1X
                                            y1 = _FeedbackLines(i).p1Y
                                            x2 = _FeedbackLines(i).p2X
                                            y2 = _FeedbackLines(i).p2Y
                                            tempValue = Mathe.VektorLaengs2d(x1, y1, x2, y2, dirX, dirY, tempDistance)
                                            If tempValue = False Then Exit Select
                                            tempIstSchnittPunktVorhanden1 = False

                                            ' Nearly vertical segments are not clipped in X; their
                                            ' full Y range is tested.
                                            If Math.Abs(dirX) < AS_Static.MatheParallelToleranz Then 'Parallele die nicht identisch sind
                                            Else
                                                ' Reversing the direction makes x1 the left end, so
                                                ' the clipping below can trim the left end with p1
                                                ' and the right end with p2.
                                                If dirX < 0 Then 'Umdrehen
                                                    Mathe.Swap(x1, x2)
                                                    Mathe.Swap(y1, y2)
                                                    dirX = -dirX
                                                    dirY = -dirY
                                                End If

                                                ' The left end is moved to where the segment crosses
                                                ' the vertical line x = minX - distance, with DelP2
                                                ' taken as the new Y.
                                                If x1 < tempMinX - tempMinClickDistance Then 'p1 kürzen'
                                                    tempValue = Mathe.KreuzungsPunkt2d(x1, y1, dirX, dirY, _
                                                                                       tempMinX - tempMinClickDistance, 0.0#, 0.0#, 1.0#, _
                                                                                       DelP1, DelP2)
                                                    If tempValue = True Then
                                                        x1 = tempMinX - tempMinClickDistance
                                                        y1 = DelP2
                                                    End If
                                                End If
                                                ' Likewise, the right end is trimmed at x = maxX +
                                                ' distance. Example: box X 10..20 and Y 40..50,
                                                ' distance 2, segment (0,0)-(30,30) is clipped to Y
                                                ' 8..22, and 40 < 22+2 fails, so the segment is not
                                                ' hit.
                                                If x2 > tempMaxX + tempMinClickDistance Then 'p2 kürzen
                                                    tempValue = Mathe.KreuzungsPunkt2d(x1, y1, dirX, dirY, _
                                                                                       tempMaxX + tempMinClickDistance, 0.0#, 0.0#, 1.0#, _
                                                                                       DelP1, DelP2)
                                                    If tempValue = True Then
                                                        x2 = tempMaxX + tempMinClickDistance
                                                        y2 = DelP2
                                                    End If
                                                End If
                                            End If


                                            ' After clipping, only the Y range matters, so the two
                                            ' Y values are simply put in order.
                                            If y1 > y2 Then
                                                Mathe.Swap(y1, y2)
                                            End If
                                            If tempMaxY > y1 - tempMinClickDistance AndAlso _
                                                tempMinY < y2 + tempMinClickDistance Then 'Y passt
                                                tempIstSchnittPunktVorhanden1 = True
                                            End If
                                        Else
                                        End If
                                    ' The fence hits a segment only when the segment crosses the
                                    ' fence's infinite line at a point between its two ends,
                                    ' within tolerance along its length.
                                    Case 3 'fuzeline
                                        tempIstSchnittPunktVorhanden1 = False
                                        tempResult = Mathe.KreuzungsLinie_Gerade2d(_FeedbackLines(i).p1X, _FeedbackLines(i).p1Y, _FeedbackLines(i).p2X, _FeedbackLines(i).p2Y, Line2P1X, Line2P1Y, Line2DX, Line2DY, _
                                                                      DelP1, DelP2, tempDistance, tempDB1, tempLaenge, tempIstSchnittPunktVorhanden2)
                                        If tempResult = 0 AndAlso tempIstSchnittPunktVorhanden2 = True Then
                                            If tempLaenge > -AS_Static.IdentischToleranz AndAlso tempLaenge < Line2Laenge + AS_Static.IdentischToleranz Then
                                                tempIstSchnittPunktVorhanden1 = True
                                            End If
                                        End If
                                    ' The segment midpoint is tested against the enlarged polygon;
                                    ' in window mode the segment must also not cross the polygon's
                                    ' edge, while in crossing mode crossing the edge alone is
                                    ' enough.
                                    Case 4 'rect
                                        If tempMinMaxOK = True Then
                                            tempIstSchnittPunktVorhanden1 = False
                                            If tempPLOffset.PunktInnerhalb((_FeedbackLines(i).p1X + _FeedbackLines(i).p2X) / 2, (_FeedbackLines(i).p1Y + _FeedbackLines(i).p2Y) / 2, 0) = True Then
                                                If tempIstWinkelRichtig1 = True Then
                                                    If tempPLOffset.Intesects(_FeedbackLines(i).p1X, _FeedbackLines(i).p1Y, _FeedbackLines(i).p2X, _FeedbackLines(i).p2Y, AS_Static.IdentischToleranz) = True Then
                                                        'wenn Windowzoom nicht alles mittragen
                                                    Else
                                                        tempIstSchnittPunktVorhanden1 = True
                                                    End If
                                                Else
                                                    tempIstSchnittPunktVorhanden1 = True
                                                End If
                                            Else
                                                If tempIstWinkelRichtig1 = True Then
                                                    tempIstSchnittPunktVorhanden1 = False
                                                Else
                                                    'nur wenn calllines Rahmen
                                                    If tempPLOffset.Intesects(_FeedbackLines(i).p1X, _FeedbackLines(i).p1Y, _FeedbackLines(i).p2X, _FeedbackLines(i).p2Y, AS_Static.IdentischToleranz) = True Then
                                                        tempIstSchnittPunktVorhanden1 = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                End Select


                                ' A miss right after another segment of the same entity always
                                ' counts against it. For a circle or polygon-circle, a miss on the
                                ' first segment of a run of entries does not count, so it can
                                ' still be selected in window mode.
                                If tempIstSchnittPunktVorhanden1 = True Then
                                    Line1IDIsTrue(id) = True
                                Else
                                    If idLast = id Then
                                        SecosUebernahme(id) = True
                                    Else
                                        If AS_ModelSpace.Entities(id).EntityTyp = AS_ModelSpace.AS_EntityType.Circle OrElse AS_ModelSpace.Entities(id).EntityTyp = AS_ModelSpace.AS_EntityType.CircleVieleck Then
                                        Else
                                            SecosUebernahme(id) = True
                                        End If
                                    End If
                                End If
                            Else
                                If idLast = id Then
                                    SecosUebernahme(id) = True
                                Else
                                    If AS_ModelSpace.Entities(id).EntityTyp = AS_ModelSpace.AS_EntityType.Circle OrElse AS_ModelSpace.Entities(id).EntityTyp = AS_ModelSpace.AS_EntityType.CircleVieleck Then
                                    Else
                                        SecosUebernahme(id) = True
                                    End If
                                End If
                            End If
                        Else
                            If idLast = id Then
                                SecosUebernahme(id) = True
                            Else
                                If AS_ModelSpace.Entities(id).EntityTyp = AS_ModelSpace.AS_EntityType.Circle OrElse AS_ModelSpace.Entities(id).EntityTyp = AS_ModelSpace.AS_EntityType.CircleVieleck Then
                                Else
                                    SecosUebernahme(id) = True
                                End If
                            End If

                        End If
                        idLast = id
                    End If
                End If
            Next

            ' Window mode needs a hit and no counted miss for the entity; crossing mode needs only
            ' one hit.
            For ii = 0 To _DrawEngine.ModelSpace.EntitiesCount - 1
                If tempIstWinkelRichtig1 = True Then
                    If Line1IDIsTrue(ii) = True AndAlso SecosUebernahme(ii) = False Then
                        pIDs.Add(ii)
                    End If
                Else
                    If Line1IDIsTrue(ii) = True Then
                        pIDs.Add(ii)
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Copies the current drawing cross's Z and Y axes into new vectors and has the camera compute
    ''' the angle differences between its view and that cross, returned through the two ByRef
    ''' arguments.
    ''' </summary>
    Public Sub GetCameraToZeichenkreuzAxis(ByRef pDelGrundWinkel As Double, ByRef pDelNeigung As Double)
        Dim tempZAxis As AS_Vector3d

        Dim tempYAxis As AS_Vector3d

        tempZAxis = New AS_Vector3d(_DrawEngine.CurrKreuzCoord.VektorZ.X, _DrawEngine.CurrKreuzCoord.VektorZ.Y, _DrawEngine.CurrKreuzCoord.VektorZ.Z)
        tempYAxis = New AS_Vector3d(_DrawEngine.CurrKreuzCoord.VektorY.X, _DrawEngine.CurrKreuzCoord.VektorY.Y, _DrawEngine.CurrKreuzCoord.VektorY.Z)

        _glCamera.GetCameraToZeichenkreuzAxis(tempZAxis, tempYAxis, pDelGrundWinkel, pDelNeigung, _DrawEngine.IsOrtho)

    End Sub

    ''' <summary>
    ''' Returns the rubber point with a flipped Y, measured from the other edge of the screen: with
    ''' a 600-pixel-high screen, a stored Y of 100 comes back as 500. An index out of range leaves
    ''' pX and pY unchanged.
    ''' </summary>
    Public Sub GetRubberPoint(ByVal pIndex As Integer, ByRef pX As Double, ByRef pY As Double)
        Dim TempPunkt As AS_Point2d
        If pIndex > -1 AndAlso pIndex < _RubberPoints.Count Then
            TempPunkt = CType(_RubberPoints(pIndex), AS_Point2d)
            pX = TempPunkt.X
            pY = _ScreenHeight - TempPunkt.Y
        End If
    End Sub

#End Region


End Class
