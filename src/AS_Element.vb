' Handles the element marking mode. Mouse clicks and moves go through a small state machine kept
' in AS_FunktionsManger.ElementProperties: Status 0 waits for a pick, and Status 1 collects a
' rubber rectangle, line or fence. Picks and rubber results are passed to SelectEntities, which
' sets or clears IsSelected and IsSelected_Prev on the shared AS_ModelSpace.Entities array and
' keeps SelectionFirstID on a marked entity. After each pick, the EntityIsSelected flag is set to
' SelectionFirstID > -1, and if FunktionImmediate is set, StartFunction runs the requested delete,
' hide or move action at once. EndFunction returns a move action to marking, and ByRef flags tell
' the caller which views and forms to refresh.
Imports Tao.OpenGl

Module AS_Element
    ''*********************************************************************
    ''* Funktion     Setzt die Markier-Einstellungen zurück und leert     *
    ''*              die Selektion                                        *
    ''*                                                                   *
    ''* In:          pModelSpace     = ModelSpace-Klasse                  *
    ''*********************************************************************
    Public Sub Begin(ByVal pModelSpace As AS_ModelSpace)
        ' Resets every marking option to 0 so the next click starts in Status 0 with no colour or
        ' type filter, no demark mode and no immediate function. The splitter distance is set at
        ' the same time, and the selection is cleared below.
        AS_FunktionsManger.ElementProperties.Status = 0
        AS_FunktionsManger.ElementProperties.MarkierTyp = 0
        AS_FunktionsManger.ElementProperties.NurMarkierElementTyp = 0
        AS_FunktionsManger.ElementProperties.NurMarkierFarbe = 0
        AS_FunktionsManger.ElementProperties.DemarkStatus = 0
        AS_FunktionsManger.ElementProperties.FunktionImmediate = 0
        AS_FunktionsManger.ElementProperties.IsExecutingFunction = False

        AS_FunktionsManger.ElementProperties.FormSplitterDistance = 480

        ' Selektierte Elemente löschen
        pModelSpace.SelectionClear()

    End Sub

    ''*********************************************************************
    ''* Funktion     Setzt den Demark-Status für das Markieren            *
    ''*********************************************************************
    Public Sub DemarkStatus_Changed(ByVal pModelView As AS_ModelView)

        ' Switching between marking and demarking aborts any rubber capture in progress: Status
        ' returns to 0 and the rubber line is hidden, so a shape started under the old mode is not
        ' evaluated under the new one. The current selection is kept.
        AS_FunktionsManger.ElementProperties.Status = 0
        pModelView.SetRubberPoint(0, 0, 0)
        pModelView.UpdateRubberLine(AS_DrawEngine.AS_RubberLineType.None)


    End Sub

    ''*********************************************************************
    ''* Funktion     Setzt Markier-Typ für das Markieren                  *
    ''*********************************************************************
    Public Sub MarkierTyp_Changed(ByVal pModelView As AS_ModelView)

        ' Same reset as for a demark change. Status 1 picks the rubber shape from MarkierTyp on
        ' every move, so a half drawn rectangle must not be closed as a line or fence after
        ' MarkierTyp changes.
        AS_FunktionsManger.ElementProperties.Status = 0
        pModelView.SetRubberPoint(0, 0, 0)
        pModelView.UpdateRubberLine(AS_DrawEngine.AS_RubberLineType.None)


    End Sub

    ''*********************************************************************
    ''* Funktion     LEERT die Selektion                                  *
    ''*********************************************************************
    Public Sub Neu_Clicked(ByVal pModelSpace As AS_ModelSpace, ByRef pUpdateDisplay As Boolean, ByRef pUpdateFunctionForm As Boolean)

        AS_FunktionsManger.ElementProperties.Status = 0

        ' The function form only needs a refresh when the flag is about to go from True to False;
        ' clearing an already empty selection changes nothing it shows.
        If AS_FunktionsManger.ElementProperties.EntityIsSelected Then
            pUpdateFunctionForm = True
        End If

        pModelSpace.SelectionClear()
        pModelSpace.ModelView.DrawModelSelection(True)
        pUpdateDisplay = True
        ' EntityIsSelected must match SelectionFirstID > -1; after clearing there is no marked
        ' entity, so the flag is set to False directly.
        AS_FunktionsManger.ElementProperties.EntityIsSelected = False

        pModelSpace.ModelView.SetRubberPoint(0, 0, 0)
        pModelSpace.ModelView.UpdateRubberLine(AS_DrawEngine.AS_RubberLineType.None)

    End Sub

    ''*********************************************************************
    ''* Funktion     Wiederholt Markieren - mehrere Elemente gleichzeitig *
    ''*********************************************************************
    Public Sub WiederMarkieren_Clicked(ByVal pModelSpace As AS_ModelSpace, ByRef pUpdateDisplay As Boolean, ByRef pUpdateFunctionForm As Boolean)
        Dim lOldEntityIsSelected As Boolean

        ' Setting Status 0 discards a rubber capture that was in progress before the previous set
        ' is restored.
        AS_FunktionsManger.ElementProperties.Status = 0
        'vorigen markierten Satz wieder markieren
        pModelSpace.SelectionPrev()
        pModelSpace.ModelView.DrawModelSelection(False)
        pUpdateDisplay = True

        'prüfen, ob FirstID demarkiert wurde
        If pModelSpace.SelectionFirstID > -1 Then
            ' The restored set may not contain the old first entity, for example after it was
            ' demarked. SelectionFirstID is then set to -1 and FindNewSelectionFirstID is asked
            ' for a replacement, and EntityIsSelected below is derived from whatever ID results.
            If Not AS_ModelSpace.Entities(pModelSpace.SelectionFirstID).IsSelected Then
                'neue SelectionFirstID suchen
                pModelSpace.SelectionFirstID = -1
                pModelSpace.FindNewSelectionFirstID()
            End If
        End If

        ' Comparing the old and new flag limits function form refreshes to real changes. For
        ' example, restoring an empty previous set while nothing was marked leaves both values
        ' False and skips the refresh.
        lOldEntityIsSelected = AS_FunktionsManger.ElementProperties.EntityIsSelected
        AS_FunktionsManger.ElementProperties.EntityIsSelected = (pModelSpace.SelectionFirstID > -1)

        If AS_FunktionsManger.ElementProperties.EntityIsSelected <> lOldEntityIsSelected Then
            pUpdateFunctionForm = True
        End If

        pModelSpace.ModelView.SetRubberPoint(0, 0, 0)
        pModelSpace.ModelView.UpdateRubberLine(AS_DrawEngine.AS_RubberLineType.None)

    End Sub

    ''*********************************************************************
    ''* Funktion:    Berechnet das Markieren bei Click und bei MouseMove  *
    ''*                                                                   *
    '' PRE:       ElementProperties.EntityIsSelected
    ''            ElementProperties.Funktion
    ''            ElementProperties.Status
    ''            ElementProperties.MarkierTyp
    ''            ElementProperties.NurMarkierElementTyp
    ''            ElementProperties.NurMarkierFarbe
    ''            ElementProperties.DemarkStatus
    ''            ElementProperties.FunktionImmediate
    '' POST:      ElementProperties.Funktion
    ''            ElementProperties.EntityIsSelected
    ''*********************************************************************
    Public Sub Mouse_Click_or_Move(ByVal pDrawEngine As AS_DrawEngine, _
                                   ByVal pIsMouseMove As Boolean, _
                                   ByVal pX As Double, ByVal pY As Double, _
                                   ByRef pUpdateDisplay As Boolean, _
                                   ByRef pUpdateControls As Boolean, _
                                   ByRef pSetPosition As Boolean, _
                                   ByRef pUpdateFunctionForm As Boolean)

        ' These locals receive the pick results of GetModelHitRecords. They are set back to their
        ' defaults right before each call below.
        Dim lEntityID As Integer = -1
        Dim lEntityPartID As Integer = -1

        Dim lCurrID As Integer = -1

        Dim lVecSegType As Boolean = False


        Dim lEntityPartTyp As Integer = 0
        Dim lVecSegInfo As Integer = 0
        Dim lVecNormVector As AS_Vector3d = New AS_Vector3d(0, 0, 0)

        Dim lVecP1 As AS_Point3d = New AS_Point3d(0, 0, 0)
        Dim lVecP2 As AS_Point3d = New AS_Point3d(0, 0, 0)

        Dim lMouseOverEntitiesID As ArrayList = New ArrayList

        Dim lEntityIsSelected As Boolean

        ' Mouse moves only give feedback (the rubber shape or a hover highlight) and never change
        ' the selection. Clicks, in the Else branch, move the Status state machine forward.
        If pIsMouseMove = True Then

            'In Zeichnen (1) MouseMove - Darstellung des Rubber-Rechtecks
            If AS_FunktionsManger.ElementProperties.Status = 1 Then

                'color
                GL.glColor4f(AS_DrawEngine.glMousePreviewVertexes(0).X / 256, AS_DrawEngine.glMousePreviewVertexes(0).Y / 256, AS_DrawEngine.glMousePreviewVertexes(0).Z / 256, 1.0F)
                'linien breite
                AS_DrawEngine.glMousePreviewVertexes(1).X = 3
                '---------------------

                'RubberRechteck
                pDrawEngine.ModelSpace.ModelView.SetRubberPoint(pX, pY, 1)

                ' The rubber shape follows MarkierTyp. Types 0 to 2 draw a rectangle from rubber
                ' point 0, stored when Status 1 began, to the cursor point stored just above as
                ' index 1; type 3 draws a line and type 4 the fence. Other values leave the rubber
                ' display as it was.
                Select Case AS_FunktionsManger.ElementProperties.MarkierTyp

                    Case 0, 1, 2
                        pDrawEngine.ModelSpace.ModelView.UpdateRubberLine(AS_DrawEngine.AS_RubberLineType.RubberRechteck)

                    Case 3
                        pDrawEngine.ModelSpace.ModelView.UpdateRubberLine(AS_DrawEngine.AS_RubberLineType.RubberLine)

                    Case 4
                        pDrawEngine.ModelSpace.ModelView.UpdateRubberLine(AS_DrawEngine.AS_RubberLineType.RubberZaun)

                End Select

                pUpdateDisplay = True

            Else
                ' In Anfangs-Status (0) MouseMove - Anzeigen von markierbaren Elementen, die nicht markiert sind

                lEntityID = -1
                lEntityPartID = -1
                lCurrID = -1
                lVecSegType = False
                lEntityPartTyp = 0
                lVecSegInfo = 0
                lVecNormVector = New AS_Vector3d(0, 0, 0)
                lVecP1 = New AS_Point3d(0, 0, 0)
                lVecP2 = New AS_Point3d(0, 0, 0)
                lMouseOverEntitiesID = New ArrayList

                ' A direct hit in lEntityID takes precedence; when it is -1, lCurrID is used as
                ' the fallback. Only these two outputs are read afterwards.
                If pDrawEngine.ModelSpace.ModelView.GetModelHitRecords(pX, pY, Nothing, False, Nothing, False, lEntityID, lEntityPartID, Nothing, Nothing, False, Nothing, False, lVecSegType, lCurrID, lEntityPartTyp, lVecSegInfo, lVecNormVector, lVecP1, lVecP2, lMouseOverEntitiesID) Then
                    If lEntityID > -1 Then
                        lEntityID = lEntityID
                    Else
                        If lCurrID > -1 Then
                            lEntityID = lCurrID
                        End If

                    End If
                End If

                ' Only unmarked entities are highlighted under the cursor. Hovering over an entity
                ' that is already marked, or over empty space, clears the hover highlight instead.
                If lEntityID > -1 AndAlso Not AS_ModelSpace.Entities(lEntityID).IsSelected Then
                    pDrawEngine.ModelSpace.ModelView.SelectMouseMoveElement(0, lEntityID)

                Else
                    pDrawEngine.ModelSpace.ModelView.SelectMouseClear()
                End If
                pUpdateDisplay = True

            End If

            '-------------------------------

        Else

            ' In the click branch, lEntityIsSelected later holds the EntityIsSelected value from
            ' before the click, so the function form is refreshed only when that flag changes.
            lEntityIsSelected = False

            Select Case AS_FunktionsManger.ElementProperties.Status

                '--- Warten auf Input -----------------------------------

                Case 0

                    ' The same pick as in the move branch: the direct hit first, then lCurrID.
                    lEntityID = -1
                    lEntityPartID = -1
                    lCurrID = -1
                    lVecSegType = False
                    lEntityPartTyp = 0
                    lVecSegInfo = 0
                    lVecNormVector = New AS_Vector3d(0, 0, 0)
                    lVecP1 = New AS_Point3d(0, 0, 0)
                    lVecP2 = New AS_Point3d(0, 0, 0)
                    lMouseOverEntitiesID = New ArrayList

                    If pDrawEngine.ModelSpace.ModelView.GetModelHitRecords(pX, pY, Nothing, False, Nothing, False, lEntityID, lEntityPartID, Nothing, Nothing, False, Nothing, False, lVecSegType, lCurrID, lEntityPartTyp, lVecSegInfo, lVecNormVector, lVecP1, lVecP2, lMouseOverEntitiesID) Then
                        If lEntityID > -1 Then
                            lEntityID = lEntityID
                        Else
                            If lCurrID > -1 Then
                                lEntityID = lCurrID
                            End If

                        End If
                    End If

                    ' A click on an entity marks it directly, except in fence mode (MarkierTyp 4),
                    ' where every click, hit or not, starts the fence in the Else branch below. A
                    ' click on empty space starts a rubber capture in any mode.
                    If lEntityID > -1 AndAlso AS_FunktionsManger.ElementProperties.MarkierTyp <> 4 Then

                        Dim lOldFirstID As Integer
                        ' The old first ID shows whether this click marked the first entity of an
                        ' empty selection; only then is the click position stored as
                        ' SelectionClickPoint. For example, old -1 and new 12 stores it, while old
                        ' 12 keeps the earlier point.
                        lOldFirstID = pDrawEngine.ModelSpace.SelectionFirstID

                        'select id
                        SelectEntities(lEntityID, True, pDrawEngine.ModelSpace)

                        ' SelectEntities was called with pSelectAll True, so in MarkierTyp 2 a
                        ' single pick extends to every matching visible entity. In demark mode the
                        ' first entity may just have been unmarked, so it is replaced before
                        ' EntityIsSelected is derived from it.
                        If AS_FunktionsManger.ElementProperties.DemarkStatus = 0 Then
                            If lOldFirstID = -1 AndAlso pDrawEngine.ModelSpace.SelectionFirstID > -1 Then
                                pDrawEngine.ModelSpace.ModelView.SelectionClickPoint = New AS_Point2d(pX, pY)
                            End If

                        Else
                            If pDrawEngine.ModelSpace.SelectionFirstID > -1 Then
                                If Not AS_ModelSpace.Entities(pDrawEngine.ModelSpace.SelectionFirstID).IsSelected Then
                                    'neue SelectionFirstID suchen

                                    pDrawEngine.ModelSpace.SelectionFirstID = -1
                                    pDrawEngine.ModelSpace.FindNewSelectionFirstID()
                                End If
                            End If

                        End If

                        ' Keeps the flag from before this pick for the comparisons below.
                        lEntityIsSelected = AS_FunktionsManger.ElementProperties.EntityIsSelected

                        AS_FunktionsManger.ElementProperties.EntityIsSelected = (pDrawEngine.ModelSpace.SelectionFirstID > -1)

                        ' prüfen, ob Functionsform geändert werden muß
                        If AS_FunktionsManger.ElementProperties.MarkierTyp = 3 Then

                            ' In line mode (MarkierTyp 3) the click also starts a rubber line, so
                            ' no immediate function is started here. The form is refreshed on a
                            ' flag change only while no immediate function is set.
                            If AS_FunktionsManger.ElementProperties.FunktionImmediate <= 0 AndAlso AS_FunktionsManger.ElementProperties.EntityIsSelected <> lEntityIsSelected Then
                                pUpdateFunctionForm = True
                            End If
                            pDrawEngine.ModelSpace.ModelView.DrawModelSelection(False)
                        Else

                            ' With an immediate function set, the first click that leaves
                            ' something marked runs it straight away. StartFunction then does its
                            ' own redraw for the function values it handles.
                            If AS_FunktionsManger.ElementProperties.EntityIsSelected AndAlso AS_FunktionsManger.ElementProperties.FunktionImmediate > 0 Then
                                AS_FunktionsManger.ElementProperties.Funktion = AS_FunktionsManger.ElementProperties.FunktionImmediate

                                StartFunction(pDrawEngine, pUpdateFunctionForm, pUpdateControls)
                            Else

                                pDrawEngine.ModelSpace.ModelView.DrawModelSelection(False)

                                If AS_FunktionsManger.ElementProperties.EntityIsSelected <> lEntityIsSelected Then
                                    pUpdateFunctionForm = True
                                End If

                            End If
                        End If

                        ' The hover highlight is dropped after a click, because the entity under
                        ' the cursor has just been marked or demarked.
                        pDrawEngine.ModelSpace.ModelView.SelectMouseClear()
                        ' Line mode continues after the pick: Status 1, with rubber point 0 at the
                        ' click, lets the following moves draw a line from here. The next click
                        ' then selects what GetRubberlineSelection returns for that line.
                        If AS_FunktionsManger.ElementProperties.MarkierTyp = 3 Then

                            AS_FunktionsManger.ElementProperties.Status = 1
                            pDrawEngine.ModelSpace.ModelView.SetRubberPoint(pX, pY, 0)

                        End If

                    Else
                        ' A click that missed, or any click in fence mode, opens the rubber
                        ' capture: point 0 is fixed at the click, and the following moves stretch
                        ' the shape from it.
                        pDrawEngine.ModelSpace.ModelView.SelectMouseClear()

                        AS_FunktionsManger.ElementProperties.Status = 1
                        pDrawEngine.ModelSpace.ModelView.SetRubberPoint(pX, pY, 0)


                    End If

                    pUpdateDisplay = True

                    '--- Punkt- oder Rechteckfang ---------------------------
                Case 1

                    ' lRecID only chooses the branch. In fence mode the click sets rubber point 2
                    ' and the capture stays in Status 1; every other mode uses -2 to close the
                    ' capture and evaluate it.
                    Dim lRecID As Integer

                    lRecID = 0
                    If AS_FunktionsManger.ElementProperties.MarkierTyp = 4 Then

                        lRecID = 2
                        pDrawEngine.ModelSpace.ModelView.SetRubberPoint(pX, pY, lRecID)

                    Else
                        lRecID = -2
                    End If

                    If lRecID = -2 Then

                        Dim lIDArray As System.Collections.ArrayList = New System.Collections.ArrayList()

                        Dim lMarkierTyp As Integer
                        Dim lFirstID As Integer

                        ' Both values are read before the loop; lFirstID = -1 later shows that the
                        ' selection was empty before this capture.
                        lMarkierTyp = AS_FunktionsManger.ElementProperties.MarkierTyp
                        lFirstID = pDrawEngine.ModelSpace.SelectionFirstID

                        ' GetRubberlineSelection fills lIDArray with entity indexes for the rubber
                        ' shape of the given MarkierTyp. The filters below decide which of them
                        ' reach SelectEntities.
                        pDrawEngine.ModelSpace.ModelView.GetRubberlineSelection(lIDArray, lMarkierTyp)
                        Dim lEntityArrayID As Integer = 0

                        Dim lSelect As Boolean = True

                        Dim lOnlyOneEntity As Boolean = False

                        ' pSelectAll is passed as True only when the capture returned exactly one
                        ' entity. In MarkierTyp 2, a rectangle over one line therefore marks every
                        ' visible line that passes the filters, while a rectangle over three
                        ' entities marks just those three.
                        If lIDArray.Count = 1 Then
                            lOnlyOneEntity = True
                        End If

                        If lIDArray.Count > 0 Then

                            For i As Integer = 0 To lIDArray.Count - 1

                                lEntityArrayID = CType(lIDArray(i), Integer)
                                lSelect = True


                                ' NurMarkierFarbe 0 means no colour filter. Any other value n
                                ' accepts only entities whose LineQbColor is n - 1; for example, 5
                                ' accepts colour 4.
                                If AS_FunktionsManger.ElementProperties.NurMarkierFarbe > 0 Then

                                    If AS_ModelSpace.Entities(lEntityArrayID).LineQbColor <> AS_FunktionsManger.ElementProperties.NurMarkierFarbe - 1 Then lSelect = False

                                End If

                                ' The type filter starts by rejecting the entity and accepts it
                                ' again only on a matching EntityTyp. Filter 1 accepts everything
                                ' except Text and Bemassung, filters 2 to 9 each accept the types
                                ' tested in their case, and values above 9 reject every entity.
                                If AS_FunktionsManger.ElementProperties.NurMarkierElementTyp > 0 AndAlso lSelect Then
                                    ' machmal/UNVOLLSTÄNDIG

                                    lSelect = False

                                    Select Case AS_FunktionsManger.ElementProperties.NurMarkierElementTyp

                                        Case 1 'AS_ModelSpace.AS_EntityType.Geometrie

                                            If (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Text) OrElse _
                                            (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Bemassung) Then
                                            Else
                                                lSelect = True
                                            End If

                                        Case 2 'AS_ModelSpace.AS_EntityType.Text

                                            If (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Text) Then
                                                lSelect = True
                                            End If


                                        Case 3 'AS_ModelSpace.AS_EntityType.Bemassung

                                            If (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Bemassung) Then
                                                lSelect = True
                                            End If

                                        Case 4 'AS_ModelSpace.AS_EntityType.ProjectionRichtung

                                            If (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Point) OrElse _
                                                (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Circle) OrElse _
                                                    (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.CircleVieleck) Then
                                                lSelect = True
                                            End If

                                        Case 5 'AS_ModelSpace.AS_EntityType.PlanNullpunkt

                                            If (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Line) Then
                                                lSelect = True
                                            End If
                                        Case 6 'AS_ModelSpace.AS_EntityType.Laser

                                            If (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Linienzug) Then
                                                lSelect = True
                                            End If

                                        Case 7 'AS_ModelSpace.AS_EntityType.Platte

                                            If (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Plate) Then
                                                lSelect = True
                                            End If

                                        Case 8 ' AS_ModelSpace.AS_EntityType.Arbeitsfeld

                                            If (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Workspace) Then
                                                lSelect = True
                                            End If

                                        Case 9 ' AS_ModelSpace.AS_EntityType.Attribute

                                            If (AS_ModelSpace.Entities(lEntityArrayID).EntityTyp = AS_ModelSpace.AS_EntityType.Beam) Then
                                                lSelect = True
                                            End If

                                    End Select

                                End If

                                If lSelect Then

                                    SelectEntities(lEntityArrayID, lOnlyOneEntity, pDrawEngine.ModelSpace)

                                End If

                            Next


                            ' As with a single pick, the click point is stored only when this
                            ' capture marked the first entity of an empty selection.
                            ' GetRubberPoint is given index 0, the start point stored when the
                            ' capture began, together with pX and pY, which then form the click
                            ' point.
                            If AS_FunktionsManger.ElementProperties.DemarkStatus = 0 Then
                                If lFirstID = -1 AndAlso pDrawEngine.ModelSpace.SelectionFirstID > -1 Then

                                    pDrawEngine.ModelSpace.ModelView.GetRubberPoint(0, pX, pY)
                                    pDrawEngine.ModelSpace.ModelView.SelectionClickPoint = New AS_Point2d(pX, pY)

                                End If

                            Else
                                ' In demark mode the captured set may include the first entity, so
                                ' the replacement search keeps SelectionFirstID on an entity that
                                ' is still marked.
                                If pDrawEngine.ModelSpace.SelectionFirstID > -1 Then
                                    If Not AS_ModelSpace.Entities(pDrawEngine.ModelSpace.SelectionFirstID).IsSelected Then
                                        'neue SelectionFirstID suchen

                                        pDrawEngine.ModelSpace.SelectionFirstID = -1
                                        pDrawEngine.ModelSpace.FindNewSelectionFirstID()
                                    End If

                                End If
                            End If

                            lEntityIsSelected = AS_FunktionsManger.ElementProperties.EntityIsSelected

                            AS_FunktionsManger.ElementProperties.EntityIsSelected = (pDrawEngine.ModelSpace.SelectionFirstID > -1)

                            ' Unlike a single pick in line mode, a closed rubber capture does
                            ' start the immediate function once anything is marked.
                            If AS_FunktionsManger.ElementProperties.EntityIsSelected AndAlso AS_FunktionsManger.ElementProperties.FunktionImmediate > 0 Then

                                AS_FunktionsManger.ElementProperties.Funktion = AS_FunktionsManger.ElementProperties.FunktionImmediate
                                StartFunction(pDrawEngine, pUpdateFunctionForm, pUpdateControls)

                            Else
                                pDrawEngine.ModelSpace.ModelView.DrawModelSelection(False)
                                If AS_FunktionsManger.ElementProperties.EntityIsSelected <> lEntityIsSelected Then
                                    pUpdateFunctionForm = True
                                End If
                            End If
                        End If

                        ' An empty capture also ends here: Status returns to 0 and the rubber
                        ' shape is removed, so the next click starts a new pick.
                        AS_FunktionsManger.ElementProperties.Status = 0
                        pDrawEngine.ModelSpace.ModelView.UpdateRubberLine(AS_DrawEngine.AS_RubberLineType.None)

                        pUpdateDisplay = True

                    End If

            End Select
        End If

    End Sub

    '--- Markieren der Elemente (als Gruppe/als Einzelementen)
    Public Sub SelectEntities(ByVal pID As Integer, ByVal pSelectAll As Boolean, ByVal pModelSpace As AS_ModelSpace)
        ' Marks entity pID, or unmarks it in demark mode. With pSelectAll in MarkierTyp 2, it then
        ' does the same to every other visible entity of the same EntityTyp that passes the colour
        ' and type filters. IsSelected_Prev changes together with IsSelected for every entity
        ' touched here.
        Dim lSelection As Boolean
        Dim i As Integer
        Dim lCmpr As Integer
        Dim lLoopStart As Integer
        Dim lLoopEnd As Integer

        If AS_FunktionsManger.ElementProperties.DemarkStatus = 0 Then

            ' *** Mark Element)
            AS_ModelSpace.Entities(pID).IsSelected = True

            ' The previous set is cleared lazily: only the first marking after
            ' SelectionPrevMustBeCleared was raised clears it. The flag is then dropped so that
            ' later marks in the same pick add to the new set.
            If pModelSpace.SelectionPrevMustBeCleared Then
                pModelSpace.SelectionPrevClear()
                pModelSpace.SelectionPrevMustBeCleared = False
            End If
            ' The first marked entity becomes both SelectionFirstID and SelectionPrevFirstID;
            ' later marks leave both unchanged. Demarking never touches SelectionFirstID, so
            ' callers repair it with FindNewSelectionFirstID.
            If pModelSpace.SelectionFirstID = -1 Then
                pModelSpace.SelectionFirstID = pID
                pModelSpace.SelectionPrevFirstID = pID
            End If
            AS_ModelSpace.Entities(pID).IsSelected_Prev = True

        Else
            ' *** Demark Element)
            AS_ModelSpace.Entities(pID).IsSelected = False
            AS_ModelSpace.Entities(pID).IsSelected_Prev = False
        End If

        ' The loop skips pID itself, which was handled above, and hidden entities. It applies the
        ' same colour and type filters as the rubber capture, with lCmpr shifted down by one, so
        ' case 0 here matches filter value 1 there.
        If pSelectAll AndAlso AS_FunktionsManger.ElementProperties.MarkierTyp = 2 Then
            lSelection = False
            lLoopStart = 0
            lLoopEnd = pModelSpace.EntitiesCount - 1

            For i = lLoopStart To lLoopEnd
                ' *** Same Element-Typ ?
                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.Entities(pID).EntityTyp) AndAlso (Not i = pID) AndAlso AS_ModelSpace.Entities(i).IsVisible Then
                    lSelection = True
                    ' *** Optional: Same Color ?
                    If AS_FunktionsManger.ElementProperties.NurMarkierFarbe > 0 Then

                        If AS_ModelSpace.Entities(i).LineQbColor <> AS_FunktionsManger.ElementProperties.NurMarkierFarbe - 1 Then
                            lSelection = False
                        End If
                    End If
                    ' *** Optional: Add Type
                    If AS_FunktionsManger.ElementProperties.NurMarkierElementTyp > 0 AndAlso lSelection Then
                        ' machmal/UNVOLLSTÄNDIG
                        lSelection = False
                        lCmpr = AS_FunktionsManger.ElementProperties.NurMarkierElementTyp - 1
                        Select lCmpr
                            Case 0 'AS_ModelSpace.AS_EntityType.Geometrie

                                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Text) OrElse _
                                (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Bemassung) Then
                                Else
                                    lSelection = True
                                End If

                            Case 1 'AS_ModelSpace.AS_EntityType.Text

                                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Text) Then
                                    lSelection = True
                                End If


                            Case 2 'AS_ModelSpace.AS_EntityType.Bemassung

                                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Bemassung) Then
                                    lSelection = True
                                End If

                            Case 3 'AS_ModelSpace.AS_EntityType.ProjectionRichtung

                                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Point) OrElse _
                                    (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Circle) OrElse _
                                        (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.CircleVieleck) Then
                                    lSelection = True
                                End If

                            Case 4 'AS_ModelSpace.AS_EntityType.PlanNullpunkt

                                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Line) Then
                                    lSelection = True
                                End If
                            Case 5 'AS_ModelSpace.AS_EntityType.Laser

                                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Linienzug) Then
                                    lSelection = True
                                End If

                            Case 6 'AS_ModelSpace.AS_EntityType.Platte

                                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Plate) Then
                                    lSelection = True
                                End If

                            Case 7 ' AS_ModelSpace.AS_EntityType.Arbeitsfeld

                                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Workspace) Then
                                    lSelection = True
                                End If

                            Case 8 ' AS_ModelSpace.AS_EntityType.Attribute

                                If (AS_ModelSpace.Entities(i).EntityTyp = AS_ModelSpace.AS_EntityType.Beam) Then
                                    lSelection = True
                                End If

                        End Select
                    End If

                    If lSelection Then
                        ' The group follows the same mark or demark mode as pID. Marking here
                        ' never sets SelectionFirstID, because marking pID already gave it a
                        ' value.
                        If AS_FunktionsManger.ElementProperties.DemarkStatus = 0 Then
                            AS_ModelSpace.Entities(i).IsSelected = True
                            AS_ModelSpace.Entities(i).IsSelected_Prev = True

                        Else
                            AS_ModelSpace.Entities(i).IsSelected = False
                            AS_ModelSpace.Entities(i).IsSelected_Prev = False

                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''*********************************************************************
    ''* Funktion     Startet die angeforderte Funktion                    *
    ''*                                                                   *
    ''* In:          pDrawEngine     = die DrawEngine                     *
    ''*********************************************************************
    Public Sub StartFunction(ByVal pDrawEngine As AS_DrawEngine, ByRef pUpdateFunctionForm As Boolean, ByRef pUpdateDrawStatus As Boolean)

        ' Funktion values 7 and 8 act on the current selection at once through Execute, and values
        ' 4 to 6 switch to drawing. Any other value leaves everything unchanged.
        Dim lEntitiesChanged As Boolean = False

        Select Case AS_FunktionsManger.ElementProperties.Funktion

            '--- Löschen / Verstecken -----------------------------------------------
            Case 7, 8

                Execute(pDrawEngine.ModelSpace, lEntitiesChanged)
                ' The model is rebuilt only when Execute changed an entity. Every marked entity
                ' then lost its marks, so the selection is empty, and the first ID and
                ' EntityIsSelected are reset to match.
                If lEntitiesChanged Then
                    pDrawEngine.ModelSpace.ModelView.DrawModelSelection(False)

                    pDrawEngine.ModelSpace.UpdateModel(False)

                    pDrawEngine.ModelSpace.SelectionFirstID = -1
                    AS_FunktionsManger.ElementProperties.EntityIsSelected = False

                    pUpdateFunctionForm = True

                End If

                '--- Verschieben --------------------------------------------------------
            Case 4, 5, 6

                ' Values 4 to 6 hand control to drawing: FunktionType becomes Draw and DrawType is
                ' chosen per case. IsExecutingFunction stays True until EndFunction resets it.
                AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Draw

                Select Case AS_FunktionsManger.ElementProperties.Funktion

                    Case 4 ' Linie

                        '--- Position setzen
                        Dim lVecPoint As AS_Point3d = New AS_Point3d(0, 0, 0)
                        ' For value 4, the cursor cross is placed on the point that
                        ' SelectionGetNearestPoint returns for the first marked entity, so the
                        ' move starts from that entity.
                        pDrawEngine.ModelSpace.ModelView.SelectionGetNearestPoint(pDrawEngine.ModelSpace.SelectionFirstID, lVecPoint)

                        pDrawEngine.CurrKreuzCoord.Origin = lVecPoint

                        AS_FunktionsManger.DrawType = AS_FunktionsManger.AS_DrawType.Linie

                        pDrawEngine.SetStatus(0, False, False, True, False, False, False, False, 0, False, 0, False, False)
                        pDrawEngine.SetEnabled(False, True, True, True, AS_FunktionsManger.AS_DrawSubFunction.Move)


                    Case 5 ' Elementline
                        AS_FunktionsManger.DrawType = AS_FunktionsManger.AS_DrawType.Linie


                    Case 6 'Elementrect
                        AS_FunktionsManger.DrawType = AS_FunktionsManger.AS_DrawType.Rechteck

                End Select

                pDrawEngine.ModelSpace.ModelView.DrawModelSelection(False)

                'Enable functionform
                AS_FunktionsManger.ElementProperties.IsExecutingFunction = True

                pUpdateDrawStatus = True

                pUpdateFunctionForm = True

        End Select

    End Sub

    ''*********************************************************************
    ''* Funktion     Beendet die angeforderte Funktion                    *
    ''*                                                                   *
    ''* In:          pModelspace     = das ModelSpace-Element             *
    ''*********************************************************************
    Public Sub EndFunction(ByVal pModelSpace As AS_ModelSpace, ByRef pUpdateFunctionForm As Boolean, ByRef pUpdateZeichnen As Boolean, ByRef pUpdateDisplay As Boolean)

        ' Only Funktion values 4 to 6 need ending. They return to Markieren with an empty
        ' selection, Status 0 and no rubber line, and raise all three update flags. Delete and
        ' hide finish inside StartFunction, so other values do nothing here.
        Dim lEntitiesChanged As Boolean = False

        Select Case AS_FunktionsManger.ElementProperties.Funktion

            ' --- move, line, rect
            Case 4, 5, 6

                AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Markieren


                'Disable functionform
                AS_FunktionsManger.ElementProperties.IsExecutingFunction = False

                AS_FunktionsManger.ElementProperties.Status = 0

                pModelSpace.SelectionClear()
                pModelSpace.ModelView.DrawModelSelection(True)
                AS_FunktionsManger.ElementProperties.EntityIsSelected = False

                pModelSpace.ModelView.SetRubberPoint(0, 0, 0)
                pModelSpace.ModelView.UpdateRubberLine(AS_DrawEngine.AS_RubberLineType.None)

                pUpdateZeichnen = True

                pUpdateFunctionForm = True

                pUpdateDisplay = True

        End Select

    End Sub

    ''' <summary>
    ''' Applies Funktion 7 (delete) or 8 (hide) to every marked entity by setting IsDeleted or
    ''' clearing IsVisible, and drops both selection flags. Entities stay in the array at their
    ''' indexes. pEntitiesChanged is only ever set to True here, so callers pass it in as False, as
    ''' StartFunction does.
    ''' </summary>
    Public Sub Execute(ByVal pModelSpace As AS_ModelSpace, ByRef pEntitiesChanged As Boolean)
        Dim lSelection As Boolean = False
        Dim i As Integer

        Select Case AS_FunktionsManger.ElementProperties.Funktion

            '--- Löschen -----------------------------------------

            Case 7

                For i = 0 To pModelSpace.EntitiesCount - 1
                    If AS_ModelSpace.Entities(i).IsSelected Then

                        pEntitiesChanged = True
                        AS_ModelSpace.Entities(i).IsDeleted = True
                        AS_ModelSpace.Entities(i).IsSelected = False
                        AS_ModelSpace.Entities(i).IsSelected_Prev = False

                    End If
                Next

            ' --- Verstecken
            Case 8

                For i = 0 To pModelSpace.EntitiesCount - 1
                    If AS_ModelSpace.Entities(i).IsSelected Then

                        pEntitiesChanged = True
                        AS_ModelSpace.Entities(i).IsVisible = False
                        AS_ModelSpace.Entities(i).IsSelected = False
                        AS_ModelSpace.Entities(i).IsSelected_Prev = False

                    End If
                Next

        End Select

    End Sub
End Module
