' Turns a vertex list with top and bottom coordinates into records that it appends to the shared
' AS_DrawEngine polyline and line arrays, all tagged with this object's ID, and declares enums for
' machining and CNC export kinds. glDrawLines writes a Kenn 10 marker record first, then the top
' cap, the bottom cap and one side quad per edge. Each polygon is written as a Kenn 4 colour
' record, then usually a Kenn 11 normal record, then its points, in that sequence. Outline lines
' for both caps and the vertical edge lines go to the separate line array and use the edge colour
' rather than the face colour.
Partial Public Class AS_Plate
    Inherits AS_Object3D

    ''' <summary>
    ''' pData must hold at least pCount + 1 entries, because every edge reads pData(i + 1); X/Y/Z
    ''' are top vertices and UntenX/UntenY/UntenZ the matching bottom ones. pRed, pGreen and pBlue
    ''' colour the lines, while pFace*, pAlpha and pTexturIndex go to the face records.
    ''' </summary>
    Private Sub glDrawLines(ByRef pData() As AS_Panel.AS_ExportBisetVertex3d, ByVal pCount As Integer, _
                            ByVal pIsHole As Boolean, _
                            ByVal pRed As Byte, ByVal pGreen As Byte, ByVal pBlue As Byte, ByVal pAlpha As Byte, _
                            ByVal pTexturIndex As Integer, _
                            ByVal pFaceRed As Byte, ByVal pFaceGreen As Byte, ByVal pFaceBlue As Byte)


        '   Oberseite ==================================================================
        Dim lIndex As Integer = 0
        Dim lLineAdded As Boolean = True
        Dim lNewPoly As Boolean = True
        '   neues Polygon erzeugen
        Dim lPolyIndex As Integer = 0
        ' Only this first Add passes True; lNewPoly is set to False right after, so every later
        ' record of this call is added with False.
        lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
        '   Polygon hinzufügen
        lNewPoly = False
        ' The marker record carries the owner ID in X.
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 10 ' Löchinfo
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = ID
        '   Polygon1 -> Face
        lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
        ' Face header layout: colour bytes go into X, Y and Z, alpha into S and texture index into
        ' T; bottom and side faces repeat the same layout.
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 4
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = pFaceRed
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = pFaceGreen
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = pFaceBlue
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).S = pAlpha
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).T = pTexturIndex

        '   Polygon2 -> Normalenvektor
        lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
        ' The top normal is the local Z axis; S tags which face the normal belongs to: 0 top, 1
        ' bottom, 2 + i for side i.
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 11
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = Me.Koordinaten.VektorZ.X
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = Me.Koordinaten.VektorZ.Y
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = Me.Koordinaten.VektorZ.Z
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).S = 0


        '   Scheibe besitzt Löcher, Kontur zuerst
        '   Polygon3 -> Outline

        For i As Integer = 0 To pCount - 1

            lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)

            ' Case 0 is tested before pCount - 1, so with pCount = 1 the single point gets Kenn 0
            ' only; with pCount = 2 the points get 0 and 2, and with pCount = 4 they get 0, 1, 1,
            ' 2.
            Select Case i
                Case 0
                    AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 0 'move to
                Case pCount - 1
                    AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 2 'end line
                Case Else
                    AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 1 'add line
            End Select
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = pData(i).X
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = pData(i).Y
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = pData(i).Z

            '   Seitenlinie
            lIndex = AS_DrawEngine.glDrawLines_Add(ID, lLineAdded)
            AS_DrawEngine.glDrawLines(lIndex).p1X = pData(i).X
            AS_DrawEngine.glDrawLines(lIndex).p1Y = pData(i).Y
            AS_DrawEngine.glDrawLines(lIndex).p1Z = pData(i).Z

            ' The end point is vertex i + 1, so for i = pCount - 1 this reads pData(pCount), the
            ' entry past the counted range.
            AS_DrawEngine.glDrawLines(lIndex).p2X = pData(i + 1).X
            AS_DrawEngine.glDrawLines(lIndex).p2Y = pData(i + 1).Y
            AS_DrawEngine.glDrawLines(lIndex).p2Z = pData(i + 1).Z
            AS_DrawEngine.glDrawLines(lIndex).Red = pRed
            AS_DrawEngine.glDrawLines(lIndex).Green = pGreen
            AS_DrawEngine.glDrawLines(lIndex).Blue = pBlue
            AS_DrawEngine.glDrawLines(lIndex).ModelID = Me.ID
            AS_DrawEngine.glDrawLines(lIndex).Token = 0
            AS_DrawEngine.glDrawLines(lIndex).EnableClickType = AS_glDrawing.AS_KlickType.All
            AS_DrawEngine.glDrawLines(lIndex).IsDeleted = False
        Next

        '   Unterseite =================================================================
        '   Polygon1 -> Face
        lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 4
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = pFaceRed
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = pFaceGreen
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = pFaceBlue
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).S = pAlpha
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).T = pTexturIndex

        '   Polygon2 -> Normalenvektor
        lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 11
        ' The bottom normal is the negated Z axis, tagged with S = 1.
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = -Me.Koordinaten.VektorZ.X
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = -Me.Koordinaten.VektorZ.Y
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = -Me.Koordinaten.VektorZ.Z
        AS_DrawEngine.glDrawPolyLines(lPolyIndex).S = 1

        '   Scheibe besitzt Löcher, Kontur zuerst
        '   Polygon3 -> Outline
        For i As Integer = 0 To pCount - 1

            lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)


            Select Case i
                Case 0
                    AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 0 'move to
                Case pCount - 1
                    AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 2 'end line
                Case Else
                    AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 1 'add line
            End Select
            ' Same outline pattern as the top cap, but built from the Unten coordinates.
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = pData(i).UntenX
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = pData(i).UntenY
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = pData(i).UntenZ

            '   Seitenlinie
            lIndex = AS_DrawEngine.glDrawLines_Add(ID, lLineAdded)
            AS_DrawEngine.glDrawLines(lIndex).p1X = pData(i).UntenX
            AS_DrawEngine.glDrawLines(lIndex).p1Y = pData(i).UntenY
            AS_DrawEngine.glDrawLines(lIndex).p1Z = pData(i).UntenZ

            AS_DrawEngine.glDrawLines(lIndex).p2X = pData(i + 1).UntenX
            AS_DrawEngine.glDrawLines(lIndex).p2Y = pData(i + 1).UntenY
            AS_DrawEngine.glDrawLines(lIndex).p2Z = pData(i + 1).UntenZ
            AS_DrawEngine.glDrawLines(lIndex).Red = pRed
            AS_DrawEngine.glDrawLines(lIndex).Green = pGreen
            AS_DrawEngine.glDrawLines(lIndex).Blue = pBlue
            AS_DrawEngine.glDrawLines(lIndex).ModelID = Me.ID
            AS_DrawEngine.glDrawLines(lIndex).Token = 0
            AS_DrawEngine.glDrawLines(lIndex).EnableClickType = AS_glDrawing.AS_KlickType.All
            AS_DrawEngine.glDrawLines(lIndex).IsDeleted = False
        Next

        '   Seitenface ===================================================================
        For i As Integer = 0 To pCount - 1

            ' For side i the normal comes from three corners of the quad top(i), top(i + 1),
            ' bottom(i + 1), bottom(i), and it skips any corner that lies within IdentischToleranz
            ' of the previous accepted one.
            Dim lFound As Boolean = False
            Dim x As Double = pData(i).X
            Dim y As Double = pData(i).Y
            Dim z As Double = pData(i).Z
            Dim lStepStart As Integer = 1

            Dim p2x As Double
            Dim p2y As Double
            Dim p2z As Double

            Dim p3x As Double
            Dim p3y As Double
            Dim p3z As Double

            Dim pNx As Double
            Dim pNy As Double
            Dim pNz As Double

            '   Wenn die Position 0->1 identisch mit ist soll der nächste Punkt ermittelt werden
            For lStepDistance As Integer = lStepStart To 3
                ' Candidate corners, in step order: step 1 is top(i + 1), step 2 is bottom(i + 1),
                ' step 3 is bottom(i).
                Select Case lStepDistance
                    Case 1
                        p2x = pData(i + 1).X
                        p2y = pData(i + 1).Y
                        p2z = pData(i + 1).Z
                    Case 2
                        p2x = pData(i + 1).UntenX
                        p2y = pData(i + 1).UntenY
                        p2z = pData(i + 1).UntenZ
                    Case 3
                        p2x = pData(i).UntenX
                        p2y = pData(i).UntenY
                        p2z = pData(i).UntenZ
                End Select

                ' The For bounds were fixed when the loop began, so raising lStepStart does not
                ' restart the loop; it only switches this Select to the second branch from the
                ' next step on. Example: if top(i + 1) lies within tolerance of top(i), step 1 is
                ' rejected, step 2 stores bottom(i + 1) in p3, and step 3 builds the normal from
                ' top(i), bottom(i + 1) and bottom(i).
                Select Case lStepStart
                    Case 1
                        '   Position 0 -> 1
                        If Mathe.Distance3d(x, y, z, p2x, p2y, p2z) > AS_Static.IdentischToleranz Then
                            p3x = p2x
                            p3y = p2y
                            p3z = p2z

                            lStepStart = 2
                        End If

                    Case 2
                        '   nächste Position ermitteln
                        If Mathe.Distance3d(p3x, p3y, p3z, p2x, p2y, p2z) > AS_Static.IdentischToleranz Then
                            '   Normalvektor
                            If Mathe.GetNormalVektor(x, y, z, p3x, p3y, p3z, p2x, p2y, p2z, pNx, pNy, pNz, AS_Static.IdentischToleranz) = 0 Then
                                ' A return of 0 from GetNormalVektor is taken as a usable normal;
                                ' if no step reaches this point, lFound stays False and the side
                                ' face gets no normal record.
                                lFound = True
                                Exit For
                            End If
                        End If
                End Select
            Next

            '   neues Polygon erzeugen
            lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
            ' Side face i is written as a header, then the optional normal, then its four corners.
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 4
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = pFaceRed
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = pFaceGreen
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = pFaceBlue
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).S = pAlpha
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).T = pTexturIndex

            If lFound Then

                '   neues Polygon erzeugen
                lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)

                '   Normalenvektor
                AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 11
                ' The computed normal is negated before it is stored; S = 2 + i keeps side tags
                ' clear of the cap tags 0 and 1, so side 0 gets 2 and side 3 gets 5.
                AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = -pNx
                AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = -pNy
                AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = -pNz
                AS_DrawEngine.glDrawPolyLines(lPolyIndex).S = 2 + i
            End If

            '   polygon vollenden
            lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
            ' Corners run top(i), top(i + 1), bottom(i + 1), bottom(i) with Kenn 0, 1, 1, 2, so
            ' the quad opens and closes like the cap outlines.
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 0
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = pData(i).X
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = pData(i).Y
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = pData(i).Z

            lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 1
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = pData(i + 1).X
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = pData(i + 1).Y
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = pData(i + 1).Z

            lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 1
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = pData(i + 1).UntenX
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = pData(i + 1).UntenY
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = pData(i + 1).UntenZ

            lPolyIndex = AS_DrawEngine.glDrawPolyLines_Add(ID, lNewPoly)
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Kenn = 2
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).X = pData(i).UntenX
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Y = pData(i).UntenY
            AS_DrawEngine.glDrawPolyLines(lPolyIndex).Z = pData(i).UntenZ

            '   Kantenlinie oben -> unten
            lIndex = AS_DrawEngine.glDrawLines_Add(ID, lLineAdded)
            ' One vertical edge per vertex i, from its top point to its bottom point, in the edge
            ' colour.
            AS_DrawEngine.glDrawLines(lIndex).p1X = pData(i).X
            AS_DrawEngine.glDrawLines(lIndex).p1Y = pData(i).Y
            AS_DrawEngine.glDrawLines(lIndex).p1Z = pData(i).Z

            AS_DrawEngine.glDrawLines(lIndex).p2X = pData(i).UntenX
            AS_DrawEngine.glDrawLines(lIndex).p2Y = pData(i).UntenY
            AS_DrawEngine.glDrawLines(lIndex).p2Z = pData(i).UntenZ
            AS_DrawEngine.glDrawLines(lIndex).Red = pRed
            AS_DrawEngine.glDrawLines(lIndex).Green = pGreen
            AS_DrawEngine.glDrawLines(lIndex).Blue = pBlue
            AS_DrawEngine.glDrawLines(lIndex).ModelID = Me.ID
            AS_DrawEngine.glDrawLines(lIndex).Token = 0
            AS_DrawEngine.glDrawLines(lIndex).EnableClickType = AS_glDrawing.AS_KlickType.All
            AS_DrawEngine.glDrawLines(lIndex).IsDeleted = False
            ' Unlike the cap outline lines, this record sets NextIndex to -1 explicitly.
            AS_DrawEngine.glDrawLines(lIndex).NextIndex = -1

        Next
    End Sub


    ''' <summary>
    ''' Rechtecktasche and Saegeschnitt are aliases sharing the values 1 and 2 with Tasche and
    ''' Saegenut, so a stored value cannot tell the alias from its original, and converting 1 or 2
    ''' back to a name yields only one of the pair.
    ''' </summary>
    Enum AS_BearbeitungsType
        Bohrung = 0
        Tasche = 1
        Saegenut = 2
        Fraesung = 3
        Zapfen = 4
        Zinken = 5
        Rechtecktasche = Tasche
        Saegeschnitt = Saegenut
        TestLoch = 6
    End Enum


    ''' <summary>
    ''' No explicit values, so members are numbered from All = 0 up to BridgesBack = 21 in
    ''' declaration order; inserting or reordering members changes the numbers of every member after
    ''' that point.
    ''' </summary>
    Enum AS_CncExportType
        All
        Top
        TopRun1
        TopRun2
        Bottom
        BottomRun1
        BottomRun2
        PostTop
        PostFront
        PostBottom
        PostBack
        MultiPurposeTop
        MultiPurposeBottom
        Saegen
        SeiteEinschnitt1
        SeiteEinschnitt2
        SeiteEinschnittLoechle1
        SeiteEinschnittLoechle2
        BridgesTop
        BridgesFront
        BridgesBottom
        BridgesBack
    End Enum

    ''' <summary>
    ''' Explicit values 0 to 2 keep these members' numbers fixed even if members are reordered.
    ''' </summary>
    Enum AS_CncFraesType
        Platte = 0
        Bohle = 1
        Pfosten = 2
    End Enum

End Class
