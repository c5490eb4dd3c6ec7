''' <summary>
''' Holds a drawing model: a sorted list of entities keyed by ID, a shared array of per-entity
''' display flags, sorted lists of plates, beams and workspaces, a list of working planes, layer
''' tables and an overall bounding box. Entities enter through AddEntity, which grows the bounding
''' box and the shared array; layer visibility and selection then work on that array by entity
''' position and mark display-list flags in AS_DrawEngine for redraw. Changes go into a pending undo
''' buffer that folds runs of consecutive IDs together, and Zurueck_StepNext commits that buffer as
''' one step that Zurueck_Prev and Zurueck_Next replay backward or forward. GetSaveData and
''' GetASData export in two passes: the first counts records and sizes the array, the second fills
''' it, so both passes must advance their counter by the same amounts. Most plate methods look up a
''' plate by its ID and forward the call to it.
''' </summary>
Public Class AS_ModelSpace

    ''' <summary>
    ''' Steps of the multi-pass edit protocol run by EditData; a caller normally runs Compare before
    ''' Change or ChangeRestore, because those two act only on indexes that Compare flagged as
    ''' changed.
    ''' </summary>
    Public Enum AS_EditAction
        Copy
        Compare
        Change
        ChangeRestore
        GetValue
        SetValue
    End Enum

    Public Enum AS_TransAction
        Disabled
        DisabledNonCreated
        Started
        NewStepCreated
    End Enum

    ''' <summary>
    ''' Kind of a drawing entity, stored per entity in AS_ModelEntity.EntityTyp.
    ''' </summary>
    Public Enum AS_EntityType
        Text
        Bemassung
        Point
        Circle
        CircleVieleck
        Line
        Linienzug
        Beam
        Plate
        Workspace
        ViewerObject
    End Enum

    ''' <summary>
    ''' Kind of an undo record; Repeat is a marker whose ObjektIndex holds how many further
    ''' consecutive object IDs share the record before it.
    ''' </summary>
    Public Enum AS_ZurueckDataType
        Change
        AddObject
        DeleteObject
        Repeat
    End Enum

    ''' <summary>
    ''' Names the object list an undo record belongs to; Zurueck_Prev and Zurueck_Next use it to
    ''' group Change records and raise pUpdateStufen for Podeste.
    ''' </summary>
    Public Enum AS_ListenType
        Lauflinie
        Antritt
        Austritt
        Setzstufe
        Laeufe
        Stufen
        PfostenEcken
        Gelaender
        Verziehungen
        Podeste
        Stufenkanten
        Verbingungen
        Blockstufen
        Verschiebungen
        LinienBereiche
        Bruestungen
    End Enum

    Private _ModelView As AS_ModelView

    ''' <summary>
    ''' Beams, plates and workspaces are keyed by their own ID, so GetByIndex returns them in
    ''' ascending ID order.
    ''' </summary>
    Private _Beams As New SortedList
    Private _Plates As New SortedList
    Private _Workspaces As New SortedList

    ''' <summary>
    ''' Display state of one entity, kept in the shared Entities array by entity position rather
    ''' than inside the entity objects.
    ''' </summary>
    Public Structure AS_ModelEntity
        Public IsVisible As Boolean
        Public IsSelected As Boolean
        Public IsSelected_Prev As Boolean
        ''' <summary>
        ''' Values at or above AS_Static.DxfLayerStartIndex select a DXF layer (index Layer minus
        ''' that start); smaller non-negative values index LayerTable.
        ''' </summary>
        Public Layer As Integer
        Public Geschoss As Integer
        Public LineWidth As Integer
        Public LineQbColor As Integer
        Public LineStiple As Integer
        Public IsDeleted As Boolean
        Public ObjectType As Integer
        ''' <summary>
        ''' Start of this entity's segments in AS_DrawEngine.glDrawLines; EdithVisible takes the
        ''' next entity's start as the end of the range, so ranges must be contiguous in entity
        ''' order.
        ''' </summary>
        Public glLineStartIndex As Integer
        ''' <summary>
        ''' Index into AS_DrawEngine.glDrawLines_ListEnabled; setting that flag marks the entity's
        ''' list for rebuilding.
        ''' </summary>
        Public glListIndex As Integer
        Public EntityTyp As AS_EntityType
        Public glPolyLineStartIndex As Integer
    End Structure
    ''' <summary>
    ''' Upper bound of the shared Entities array; AddEntity raises it by 100000 whenever the entity
    ''' counter gets within 10 of it.
    ''' </summary>
    Public Shared EntitiesDimCount As Integer = 100000
    ''' <summary>
    ''' Shared, so every AS_ModelSpace instance reads and writes the same flags; VB sizes it
    ''' EntitiesDimCount + 1 elements.
    ''' </summary>
    Public Shared Entities(EntitiesDimCount) As AS_ModelEntity
    ''' <summary>
    ''' Entity objects keyed by entity ID; the default Entity property reads it by sorted position,
    ''' which matches Entities positions only while IDs run 0, 1, 2 and so on without gaps.
    ''' </summary>
    Private _Entities As New SortedList

    ''' <summary>
    ''' Counts successful AddEntity calls; NewBV resets it to 0.
    ''' </summary>
    Private _CurrID As Integer = 0
    Public Property CurrID() As Integer
        Get
            Return _CurrID
        End Get
        Set(ByVal value As Integer)
            _CurrID = value
        End Set
    End Property

    ''' <summary>
    ''' Working planes (AS_CoordinatenSystem); EbenenInit always puts six fixed planes at indexes 0
    ''' to 5, and later planes are appended by EbenenAdd or GetkoordinatenIndex.
    ''' </summary>
    Private _Ebenen As New ArrayList
    ''' <summary>
    ''' Index of the plane GetkoordinatenIndex last matched or added; it is tested first so repeated
    ''' lookups of the same plane skip the full search.
    ''' </summary>
    Private _PrevEbenenIndex As Integer = 0


    ''' <summary>
    ''' Replaced by the first entity's box in AddEntity and widened by each later one.
    ''' </summary>
    Private _BoundingBox As New AS_BoundingBox
    ''' <summary>
    ''' AS_Layer values, stored boxed in the ArrayList, so changing one needs a read, modify and
    ''' write back as SetLayers does.
    ''' </summary>
    Public LayerTable As New ArrayList
    Public LayersDxfTable As New ArrayList
    Private _AktiveLayerID As Integer
    ''' <summary>
    ''' True tells callers that the remembered previous selection is stale; SelectionClear sets it
    ''' and SelectionPrev clears it.
    ''' </summary>
    Private _SelectionPrevMustBeCleared As Boolean = True
    ''' <summary>
    ''' Position of the first selected entity, or -1 when nothing is selected.
    ''' </summary>
    Private _SelectionFirstID As Integer = -1
    Private _SelectionPrevFirstID As Integer = -1
    Public Property SelectionFirstID() As Integer
        Get
            Return _SelectionFirstID
        End Get
        Set(ByVal value As Integer)
            _SelectionFirstID = value
        End Set
    End Property

    Public Property SelectionPrevFirstID() As Integer
        Get
            Return _SelectionPrevFirstID
        End Get
        Set(ByVal value As Integer)
            _SelectionPrevFirstID = value
        End Set
    End Property

    Public Property SelectionPrevMustBeCleared() As Boolean
        Get
            Return _SelectionPrevMustBeCleared
        End Get
        Set(ByVal value As Boolean)
            _SelectionPrevMustBeCleared = value
        End Set
    End Property

    ''' <summary>
    ''' Current position in the undo history: -1 means every step is undone, Count - 1 of the step
    ''' list means none is; Zurueck_Prev lowers it and Zurueck_Next raises it.
    ''' </summary>
    Private _StepIndex As Integer = -1
    Private _StepTransAction As AS_TransAction = AS_TransAction.Disabled
    Public ReadOnly Property StepIndex() As Integer
        Get
            Return _StepIndex
        End Get
    End Property

    ''' <summary>
    ''' Last used slot of the pending buffer _Zurueck_CurrDaten; -1 means no change is pending.
    ''' </summary>
    Private _Zurueck_CurrDatenIndex As Integer = -1
    ''' <summary>
    ''' How many further consecutive IDs have been folded into the last pending record; written out
    ''' as a Repeat record before the next different record or at commit.
    ''' </summary>
    Private _Zurueck_CurrDatenRepeat As Integer = 0
    ''' <summary>
    ''' Upper bound of the pending buffer, raised by 100000 when the index gets within 10 of it.
    ''' </summary>
    Private _Zurueck_CurrDatenDimCount As Integer = 100000
    Private _Zurueck_CurrDaten(_Zurueck_CurrDatenDimCount) As AS_Zurueck_Data
    ''' <summary>
    ''' Committed undo records of all steps in order; each step owns the inclusive range StartIndex
    ''' to EndIndex.
    ''' </summary>
    Private _Zurueck_Daten As New List(Of AS_Zurueck_Data)
    ''' <summary>
    ''' AS_Zurueck_Step values, one per committed step.
    ''' </summary>
    Private _Zurueck_Steps As New ArrayList
    ''' <summary>
    ''' Index of the newest step; AddStep drops every step after it before appending, so a new
    ''' change discards steps that were undone.
    ''' </summary>
    Private _Zurueck_CurrStepIndex As Integer = -1

    ''' <summary>
    ''' View and function state saved with a step; Zurueck_StepNext stores empty values here.
    ''' </summary>
    Public Structure AS_Zurueck_StepProp
        Public CurrEyeX As Double
        Public CurrEyeY As Double
        Public CurrEyeZ As Double

        Public CurrTargetX As Double
        Public CurrTargetY As Double
        Public CurrTargetZ As Double

        Public Curr_z_gr_art As Integer

        Public Curr_P1_X As Double
        Public Curr_P1_Y As Double
        Public Curr_P1_Z As Double

        Public Curr_P2_X As Double
        Public Curr_P2_Y As Double
        Public Curr_P2_Z As Double

        Public Curr_Og As Integer

        Public Curr_FunktionKenn As Integer
    End Structure
    ''' <summary>
    ''' One undo step: the inclusive range of its records in _Zurueck_Daten plus the state before
    ''' and after.
    ''' </summary>
    Structure AS_Zurueck_Step
        Public StartIndex As Integer
        Public EndIndex As Integer
        Public Prev As AS_Zurueck_StepProp
        Public Curr As AS_Zurueck_StepProp
    End Structure
    ''' <summary>
    ''' One undo record; for Change, Value is the value before the edit and ValueNext the value
    ''' after it, and ValueIndex picks which property of the object changed.
    ''' </summary>
    Public Structure AS_Zurueck_Data
        Public Type As AS_ZurueckDataType
        Public Value As Single
        Public ValueNext As Single
        Public StepIndex As Integer
        Public ObjektIndex As Integer
        Public ValueIndex As Integer
        Public AddAt As Integer
        Public DeleteAt As Integer
        Public SaveAt As Integer
        Public ListenType As AS_ListenType
    End Structure
    ''' <summary>
    ''' Tells the shared Zurueck_AddStepData overload which step, object and list a change belongs
    ''' to.
    ''' </summary>
    Public Structure AS_ZurueckStatus
        Public StepIndex As Integer
        Public ObjektIndex As Integer
        Public ListenType As AS_ListenType

    End Structure

    Public Structure AS_Layer
        Public Name As String
        Public HasItems As Boolean
        Public IsVisible As Boolean
        Public IsMarkiert As Boolean
        ''' <summary>
        ''' Creates a hidden, empty, unmarked layer with the given name.
        ''' </summary>
        Public Sub New(ByVal pName As String)
            Name = pName
            HasItems = False
            IsVisible = False
            IsMarkiert = False
        End Sub
        Public Sub New(ByVal pName As String, ByVal pHasItems As Boolean, ByVal pIsVisble As Boolean, ByVal pIsMarkiert As Boolean)
            Name = pName
            HasItems = pHasItems
            IsVisible = pIsVisble
            IsMarkiert = pIsMarkiert
        End Sub
    End Structure

    ''' <summary>
    ''' Fills the six fixed planes and resets the shared layer properties in AS_FunktionsManger.
    ''' </summary>
    Public Sub New()
        EbenenInit()
        LayersInit()
    End Sub

    Public Property ModelView() As AS_ModelView
        Get
            Return _ModelView
        End Get
        Set(ByVal value As AS_ModelView)
            _ModelView = value
        End Set
    End Property

    Public ReadOnly Property BoundingBox() As AS_BoundingBox
        Get
            Return _BoundingBox
        End Get
    End Property

    Public ReadOnly Property EntitiesCount() As Integer
        Get
            Return _Entities.Count
        End Get
    End Property

    ''' <summary>
    ''' Reads the entity at sorted position pIndex, not by ID; SortedList.GetByIndex throws when
    ''' pIndex is outside 0 to Count - 1.
    ''' </summary>
    Default Public ReadOnly Property Entity(ByVal pIndex As Integer) As Object
        Get
            Return _Entities.GetByIndex(pIndex)
        End Get
    End Property

    Public ReadOnly Property Ebene(ByVal pIndex As Integer) As Object
        Get
            Return _Ebenen.Item(pIndex)
        End Get
    End Property

    Public ReadOnly Property EbeneCount() As Integer
        Get
            Return _Ebenen.Count
        End Get
    End Property

    Public ReadOnly Property PlatesCount() As Integer
        Get
            Return _Plates.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing instead of throwing when pIndex is outside the list; positions follow
    ''' ascending plate ID.
    ''' </summary>
    Public Function Plate(ByVal pIndex As Integer) As Object
        If pIndex > -1 AndAlso pIndex < _Plates.Count Then
            Return _Plates.GetByIndex(pIndex)
        Else
            Return Nothing
        End If
    End Function

    Public ReadOnly Property WorkspacesCount() As Integer
        Get
            Return _Workspaces.Count
        End Get
    End Property

    Public Function Workspace(ByVal pIndex As Integer) As Object
        If pIndex > -1 AndAlso pIndex < _Workspaces.Count Then
            Return _Workspaces.GetByIndex(pIndex)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Starts a new empty model: clears undo history, planes, layers, entities and bounding box and
    ''' resets shared draw and layer counters. ModelView must be set before this runs, since
    ''' FontsClear is called on it.
    ''' </summary>
    Public Sub NewBV()
        Zurueck_Clear()
        EbenenInit()
        LayersInit()
        _Entities.Clear()
        _CurrID = 0
        ' The draw counters restart at 1, not 0.
        AS_DrawEngine.glDrawPolyLinesCount = 1
        AS_DrawEngine.glDrawLinesCount = 1
        _BoundingBox = New AS_BoundingBox
        AS_FunktionsManger.LayerProperties.DxfLayerAtTop = 0
        AS_FunktionsManger.LayerProperties.LayerAtTop = 0
        ModelView.FontsClear()
        AS_FunktionsManger.TextProperties.Font = "Arial"
    End Sub

#Region "Layergrunddaten"
    ''' <summary>
    ''' Acts on shared AS_FunktionsManger state, so it resets layer visibility for the whole
    ''' program, not just this model.
    ''' </summary>
    Public Sub LayersInit()
        With AS_FunktionsManger.LayerProperties
            .LayerMaxRows = 20
            ' One entry for each part type (AS_ViewerObject.AS_Typ Stufe to TuerFenster), whose
            ' number is its layer; the boxes switch 0 to 15.
            .IsVisible = New Boolean(AS_ViewerObject.AS_Typ.TuerFenster) {}

            AS_FunktionsManger.Layers_Reset()
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the six fixed planes, all at the origin: X with +Y, X with -Y, X with +Z, X with
    ''' -Z, Y with +X and Y with -X. GetSaveData skips indexes 0 to 5 because these are always
    ''' rebuilt here.
    ''' </summary>
    Public Sub EbenenInit()
        _Ebenen.Clear()
        _Ebenen.Add(New AS_CoordinatenSystem(New AS_Point3d(0, 0, 0), New AS_Vector3d(1, 0, 0), New AS_Vector3d(0, 1, 0)))
        _Ebenen.Add(New AS_CoordinatenSystem(New AS_Point3d(0, 0, 0), New AS_Vector3d(1, 0, 0), New AS_Vector3d(0, -1, 0)))
        _Ebenen.Add(New AS_CoordinatenSystem(New AS_Point3d(0, 0, 0), New AS_Vector3d(1, 0, 0), New AS_Vector3d(0, 0, 1)))
        _Ebenen.Add(New AS_CoordinatenSystem(New AS_Point3d(0, 0, 0), New AS_Vector3d(1, 0, 0), New AS_Vector3d(0, 0, -1)))
        _Ebenen.Add(New AS_CoordinatenSystem(New AS_Point3d(0, 0, 0), New AS_Vector3d(0, 1, 0), New AS_Vector3d(1, 0, 0)))
        _Ebenen.Add(New AS_CoordinatenSystem(New AS_Point3d(0, 0, 0), New AS_Vector3d(0, 1, 0), New AS_Vector3d(-1, 0, 0)))
        ' Restarts the cached-plane lookup of GetkoordinatenIndex at the first plane.
        _PrevEbenenIndex = 0
    End Sub
    Public Sub EbenenAdd(ByVal pCoordinatenSystem As AS_CoordinatenSystem)
        _Ebenen.Add(pCoordinatenSystem)
    End Sub
    ''' <summary>
    ''' Adds an entity under ID and returns True only when ID is 0 or more and not yet used; then
    ''' pFileSaveIsDirty is set to True, otherwise it is left alone.
    ''' </summary>
    Public Function AddEntity(ByVal ID As Integer, ByVal pNewObject As Object, ByVal pBoundingBox As AS_BoundingBox, ByRef pFileSaveIsDirty As Boolean) As Boolean
        If ID > -1 Then
            If Not _Entities.ContainsKey(ID) Then
                ' The first entity replaces the default box instead of being merged into it, so
                ' the empty starting box takes no part in the model extent.
                If _Entities.Count = 0 Then
                    _BoundingBox = New AS_BoundingBox(pBoundingBox.MaxX, pBoundingBox.MinX, pBoundingBox.MaxY, pBoundingBox.MinY, pBoundingBox.MaxZ, pBoundingBox.MinZ)
                Else
                    _BoundingBox.Add(pBoundingBox)
                End If
                _Entities.Add(ID, pNewObject)
                ' The counter rises once per entity whatever ID was used, so it equals the number
                ' of entities added since the last reset.
                _CurrID = _CurrID + 1
                ' With the default bound of 100000 the array grows to 200000 when the counter
                ' reaches 99991; ReDim Preserve keeps the existing flags.
                If _CurrID > (EntitiesDimCount - 10) Then
                    EntitiesDimCount = EntitiesDimCount + 100000
                    ReDim Preserve Entities(EntitiesDimCount)
                End If
                pFileSaveIsDirty = True
                Return True
            End If
        End If
        Return False
    End Function

    Public Sub KolisionGroupBegin(ByVal pFloorHeights() As Single)
    End Sub

    ''' <summary>
    ''' Hands the current bounding box to the view, which decides whether to rebuild; pForceUpdate
    ''' is passed through.
    ''' </summary>
    Public Function UpdateModel(ByVal pForceUpdate As Boolean) As Boolean
        Return _ModelView.UpdateModel(_BoundingBox, pForceUpdate)
    End Function

#Region "Save"
    ''' <summary>
    ''' Builds the save records in two passes. Pass 0 only advances lastCounter and collects string
    ''' bytes into stringBytes keyed by record index; then Data is sized and lastCounter reset to
    ''' -1. Pass 1 writes the records at the same indexes, so each object must advance the counter
    ''' by the same amount in both passes.
    ''' </summary>
    Public Function GetSaveData(ByRef stringBytes As SortedList) As AS_Panel.AS_SaveData()
        Dim Data() As AS_Panel.AS_SaveData = Nothing
        Dim lastCounter As Integer = -1
        Dim dummyS As String = ""
        Dim V_Menge As Integer
        Dim tempMenge As Integer
        Dim lastVal As New ArrayList
        Dim valIndex As Integer = -1
        Dim interatorDummy As Integer
        interatorDummy = 0
        ' Record indexes from pass 0 are the keys; SortedList.Add throws on a duplicate key, so
        ' each index may carry at most one string.
        stringBytes = New SortedList

        For i As Integer = 0 To 1
            valIndex = -1
            ' Only planes after the six fixed ones are saved, each as one record of kind 400.
            For iEbene As Integer = 6 To _Ebenen.Count - 1
                If i = 0 Then
                    lastCounter += 1
                Else
                    Dim tempEbene As AS_CoordinatenSystem = _Ebenen(iEbene)
                    lastCounter += 1
                    Data(lastCounter).Kenn = 400
                    Data(lastCounter).X1 = tempEbene.Origin.X
                    Data(lastCounter).Y1 = tempEbene.Origin.Y
                    Data(lastCounter).Z1 = tempEbene.Origin.Z
                    Data(lastCounter).X2 = tempEbene.VektorX.X
                    Data(lastCounter).Y2 = tempEbene.VektorX.Y
                    Data(lastCounter).Z2 = tempEbene.VektorX.Z
                    Data(lastCounter).Wnkl = tempEbene.VektorY.X
                    ' The Y and Z parts of VektorY go into integer fields scaled by 100000; CInt
                    ' rounds to nearest, so 0.70711 becomes 70711 and finer digits are lost.
                    Data(lastCounter).Nr11 = CInt(tempEbene.VektorY.Y * 100000)
                    Data(lastCounter).Nr1_spnr = CInt(tempEbene.VektorY.Z * 100000)
                End If
            Next
            ' Each layer name takes one record of kind 401 plus the string records from
            ' SaveString.
            For i2 As Integer = 0 To LayerTable.Count - 1
                Dim tempLayer As AS_Layer = LayerTable.Item(i2)
                If i = 0 Then
                    lastCounter += 1
                    SaveString(tempLayer.Name, lastCounter, Data, stringBytes, True)
                Else
                    lastCounter += 1
                    Data(lastCounter).Kenn = 401
                    ' Negating a VB Boolean gives 1 for True and 0 for False, so Sicht is 1 for a
                    ' visible layer.
                    Data(lastCounter).Sicht = -tempLayer.IsVisible
                    SaveString(tempLayer.Name, lastCounter, Data, stringBytes, False)
                End If
            Next
            For i2 As Integer = 0 To LayersDxfTable.Count - 1
                Dim tempLayer As AS_Layer = LayersDxfTable.Item(i2)
                If i = 0 Then
                    lastCounter += 1
                    SaveString(tempLayer.Name, lastCounter, Data, stringBytes, True)
                Else
                    lastCounter += 1
                    Data(lastCounter).Kenn = 402
                    Data(lastCounter).Sicht = -tempLayer.IsVisible
                    SaveString(tempLayer.Name, lastCounter, Data, stringBytes, False)
                End If
            Next

            ' Fonts from the view are saved as records of kind 403, always with Sicht 1.
            For iFont As Integer = 0 To _ModelView.FontsCount - 1
                Dim tempFont As AS_Font = _ModelView.Fonts(iFont)
                If i = 0 Then
                    lastCounter += 1
                    SaveString(tempFont.Name, lastCounter, Data, stringBytes, True)
                Else
                    lastCounter += 1
                    Data(lastCounter).Kenn = 403
                    Data(lastCounter).Sicht = -1
                    SaveString(tempFont.Name, lastCounter, Data, stringBytes, False)
                End If
            Next
            ' Walks entities by position and skips those flagged deleted in the shared array; an
            ' entity type not listed here writes nothing.
            For i2 As Integer = 0 To EntitiesCount - 1
                If Not Entities(i2).IsDeleted Then
                    Select Case True
                        Case Me(i2).GetType Is GetType(AS_Text3d)
                            Dim tempText As AS_Text3d = Me.Entity(i2)
                            If i = 0 Then
                                lastCounter += 1
                                For iColumn As Integer = 0 To tempText.TextLinesCount - 1
                                    ' Each text line gets its own string records after the one
                                    ' record counted for the text itself.
                                    SaveString(tempText(iColumn), lastCounter, Data, stringBytes, True)
                                Next
                            Else
                                tempText.GetData(lastCounter, Data)
                                For iColumn As Integer = 0 To tempText.TextLinesCount - 1
                                    SaveString(tempText(iColumn), lastCounter, Data, stringBytes, False)
                                Next
                            End If


                        Case Me(i2).GetType Is GetType(AS_Line3D)
                            Dim tempLine As AS_Line3D = Me.Entity(i2)

                            If i = 0 Then
                                lastCounter += 1
                            Else
                                tempLine.GetData(lastCounter, Data)
                            End If

                        Case Me(i2).GetType Is GetType(AS_Circle3D)
                            Dim tempCircle As AS_Circle3D = Me.Entity(i2)
                            If tempCircle.EbenenIndex > -1 AndAlso tempCircle.EbenenIndex < _Ebenen.Count Then
                                If i = 0 Then
                                    lastCounter += 1
                                Else
                                    tempCircle.GetData(lastCounter, Data)
                                End If
                            End If
                        Case Me(i2).GetType Is GetType(AS_BisetPolyline3D)
                            Dim tempBisetPolyline As AS_BisetPolyline3D = Me.Entity(i2)
                            If tempBisetPolyline.EbenenIndex > -1 AndAlso tempBisetPolyline.EbenenIndex < _Ebenen.Count Then
                                If i = 0 Then
                                    ' A polyline counts as GetDataCount plus one records; pass 1
                                    ' relies on GetData writing exactly that many.
                                    lastCounter += tempBisetPolyline.GetDataCount + 1
                                Else
                                    tempBisetPolyline.GetData(lastCounter, 0, Data)
                                End If
                            End If
                        Case Me(i2).GetType Is GetType(AS_Plate)
                            Dim tempPlate As AS_Plate = Me.Entity(i2)
                            ' valIndex counts plates in the order met, so pass 1 reads back the
                            ' same record count that pass 0 stored for each plate.
                            valIndex += 1
                            If i = 0 Then
                                V_Menge = tempPlate.GetAS_DataCount
                                lastVal.Add(V_Menge)
                                lastCounter += V_Menge + 0
                            Else
                                ' Reuses the count from pass 0 instead of asking the plate again,
                                ' so both passes advance alike.
                                tempMenge = lastVal.Item(valIndex)
                                tempPlate.GetSave_Data(lastCounter, tempMenge, dummyS, Data)
                            End If
                    End Select
                End If
            Next
            ' After pass 0, lastCounter holds the last index used, so Data gets exactly that many
            ' plus one elements.
            If i = 0 Then
                ReDim Data(lastCounter)
                lastCounter = -1
            End If
        Next

        Return Data
    End Function
    ''' <summary>
    ''' Handles a string for GetSaveData's two passes. With pGetLenth True it only reserves record
    ''' indexes and stores the UTF-16 bytes under the first one; with it False it writes the header
    ''' and continuation records at the same indexes. Each record stands for up to 52 bytes.
    ''' </summary>
    Public Sub SaveString(ByVal pString As String, ByRef dataCount As Integer, ByVal pData() As AS_Panel.AS_SaveData, ByVal stringBytes As SortedList, ByVal pGetLenth As Boolean)
        If pGetLenth Then
            dataCount += 1
            ' Encoding.Unicode gives two bytes per character, so 30 characters take 60 bytes.
            Dim theBytes() As Byte = System.Text.ASCIIEncoding.Unicode.GetBytes(pString)
            stringBytes.Add(dataCount, theBytes)
            If theBytes.Length > 52 Then
                ' Rounds up to whole 52-byte records: 60 bytes gives Fix(111 / 52) = 2 records, so
                ' one extra index is reserved; exactly 52 bytes stays one record.
                Dim numberOfDatas As Integer = Fix((theBytes.Length + 51) / 52)
                dataCount += numberOfDatas - 1
            End If
        Else
            ' Kind 259 is the header; its Nr11 holds its own index, which is also the key of the
            ' bytes stored in pass 0.
            dataCount += 1
            pData(dataCount).Kenn = 259
            pData(dataCount).Nr11 = dataCount
            Dim theBytes() As Byte = stringBytes.Item(dataCount)
            ' The header keeps the full byte length and each continuation record of kind 260 keeps
            ' what is left; 120 bytes gives one header with 120, then continuations with 68 and
            ' 16.
            pData(dataCount).Nr1_spnr = theBytes.Length
            If theBytes.Length > 52 Then
                Dim theRestLength As Integer = theBytes.Length - 52
                Dim numberOfDatas As Integer = Fix((theBytes.Length + 51) / 52)
                For i As Integer = 0 To numberOfDatas - 2
                    dataCount += 1
                    pData(dataCount).Kenn = 260
                    pData(dataCount).Nr1_spnr = theRestLength
                    theRestLength -= 52
                Next
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Builds export records in the same two-pass way as GetSaveData. Pass 0 counts, then Data gets
    ''' room for the counted records, the three fixed leading records and one more; pass 1 writes
    ''' the fixed records at indexes 0 to 2 and the entity records after them.
    ''' </summary>
    Public Function GetASData() As AS_Panel.AS_ExportData()
        Dim Data() As AS_Panel.AS_ExportData = Nothing
        Dim lastCounter As Integer = -1
        Dim dummyS As String = ""
        Dim conditionCount As Integer = 3
        For i As Integer = 0 To 1
            ' Three fixed records lead the output; conditionCount is their number and is added
            ' when Data is sized.
            If i = 1 Then
                lastCounter = 0
                With Data(lastCounter)
                    .kenn_sp = 253
                    .farb_sp = 4
                    .layer_sp = 3
                    .sicht_sp = 1
                End With
                lastCounter += 1
                With Data(lastCounter)
                    .h1_sp = 0.0001
                    .kenn_sp = 1
                    .vorig_sp = 0
                    .farb_sp = 4
                    .layer_sp = 3
                    .st_art_sp = 1
                    .sicht_sp = 1
                End With
                lastCounter += 1
                With Data(lastCounter)
                    .h1_sp = 0.0001
                    .kenn_sp = 1
                    .vorig_sp = 2
                    .farb_sp = 4
                    .layer_sp = 3
                    .st_art_sp = 1
                    .sicht_sp = 1
                End With
            End If

            ' Only lines, circles, polylines and plates are exported here; text and other kinds
            ' are left out.
            For i2 As Integer = 0 To EntitiesCount - 1
                If Not Entities(i2).IsDeleted Then
                    Select Case True
                        Case Me(i2).GetType Is GetType(AS_Line3D)
                            Dim tempLine As AS_Line3D = Me.Entity(i2)
                            If i = 0 Then
                                lastCounter += 1
                            Else
                                tempLine.GetASData(lastCounter, Data)
                            End If


                        Case Me(i2).GetType Is GetType(AS_Circle3D)
                            Dim tempCircle As AS_Circle3D = Me.Entity(i2)
                            If tempCircle.EbenenIndex > -1 AndAlso tempCircle.EbenenIndex < _Ebenen.Count Then
                                Dim tempEbene As AS_CoordinatenSystem = _Ebenen(tempCircle.EbenenIndex)
                                If i = 0 Then
                                    ' Circles and polylines on a plane index outside the plane
                                    ' list are skipped in both passes, which keeps the counts
                                    ' equal.
                                    lastCounter += tempCircle.GetDataCount(tempEbene)
                                Else
                                    tempCircle.GetASData(lastCounter, 0, tempEbene, Data)
                                End If
                            End If
                        Case Me(i2).GetType Is GetType(AS_BisetPolyline3D)
                            Dim tempBisetPolyline As AS_BisetPolyline3D = Me.Entity(i2)
                            If tempBisetPolyline.EbenenIndex > -1 AndAlso tempBisetPolyline.EbenenIndex < _Ebenen.Count Then
                                Dim tempEbene As AS_CoordinatenSystem = _Ebenen(tempBisetPolyline.EbenenIndex)
                                If i = 0 Then
                                    lastCounter += tempBisetPolyline.GetDataCount
                                Else
                                    tempBisetPolyline.GetASData(lastCounter, 0, Data)
                                End If
                            End If


                        Case Me(i2).GetType Is GetType(AS_Plate)
                            Dim tempPlate As AS_Plate = Me.Entity(i2)
                            If i = 0 Then
                                ' A plate takes seven records more than GetAS_DataCount; pass 1
                                ' relies on SaveAS_Data writing that many.
                                lastCounter += tempPlate.GetAS_DataCount + 7
                            Else
                                tempPlate.SaveAS_Data(lastCounter, dummyS, Data)
                            End If
                    End Select
                End If
            Next

            ' Data ends at lastCounter + 4, leaving one element beyond the counted records and the
            ' three fixed ones.
            If i = 0 Then
                ReDim Data(lastCounter + 1 + conditionCount)
                lastCounter = -1
            End If
        Next

        Return Data
    End Function
#Region "layer"
    ''' <summary>
    ''' Returns the active layer and copies of both layer tables with HasItems worked out from the
    ''' non-deleted entities; the new entries are appended to pLayers and pDxfLayers, which the
    ''' caller must create.
    ''' </summary>
    Public Sub GetLayers(ByRef pAktiveLayerID As Integer, ByRef pLayers As ArrayList, ByRef pDxfLayers As ArrayList, ByRef pEntityVisibility As ArrayList)
        pAktiveLayerID = _AktiveLayerID

        ' VB sizes these one element larger than the table, so an index equal to Count is still in
        ' bounds.
        Dim pHasItems(LayerTable.Count) As Boolean
        Dim pDxfHasItems(LayersDxfTable.Count) As Boolean

        For i As Integer = 0 To Me.EntitiesCount - 1
            If Not Entities(i).IsDeleted Then
                ' An entity layer at or above DxfLayerStartIndex maps to DXF table index Layer
                ' minus that start; entities whose layer lies outside both tables are ignored.
                If Entities(i).Layer > AS_Static.DxfLayerStartIndex - 1 Then
                    If Entities(i).Layer < AS_Static.DxfLayerStartIndex + LayersDxfTable.Count Then
                        pDxfHasItems(Entities(i).Layer - AS_Static.DxfLayerStartIndex) = True
                    End If
                ElseIf Entities(i).Layer < LayerTable.Count AndAlso Entities(i).Layer > -1 Then
                    pHasItems(Entities(i).Layer) = True
                End If
            End If
        Next
        For i As Integer = 0 To LayerTable.Count - 1
            Dim tempLayer As AS_Layer = LayerTable.Item(i)
            Dim newTempLayer As New AS_Layer(tempLayer.Name, pHasItems(i), tempLayer.IsVisible, tempLayer.IsMarkiert)
            pLayers.Add(newTempLayer)
        Next
        For i As Integer = 0 To LayersDxfTable.Count - 1
            Dim tempLayer As AS_Layer = LayersDxfTable.Item(i)
            Dim newTempLayer As New AS_Layer(tempLayer.Name, pDxfHasItems(i), tempLayer.IsVisible, tempLayer.IsMarkiert)
            pDxfLayers.Add(newTempLayer)
        Next

    End Sub
    ''' <summary>
    ''' Applies layer settings from the caller's lists. Each existing layer gets a GrBack code: -1
    ''' unchanged, 1 became visible, 0 became hidden. Extra incoming layers are appended. When any
    ''' visibility changed, entities on those layers are switched, each switch is recorded for undo,
    ''' the records are committed as one step, and the view is asked to update.
    ''' </summary>
    Public Sub SetLayers(ByVal pAktiveLayerID As Integer, ByVal pLayers As ArrayList, ByVal pDxfLayers As ArrayList, ByVal pEntityVisibility As ArrayList, ByRef pUpdateDisplay As Boolean)
        _AktiveLayerID = pAktiveLayerID
        pUpdateDisplay = False

        Dim GrBack() As Integer
        Dim dxfGrBack() As Integer
        Dim layerVisibleChanged As Boolean = False

        ' Codes are kept per incoming layer, so a layer appended here stays out of the visibility
        ' pass, since only layers already in the tables are compared.
        ReDim GrBack(pLayers.Count)
        ReDim dxfGrBack(pDxfLayers.Count)

        For i As Integer = 0 To pLayers.Count - 1
            GrBack(i) = -1
            Dim navLayer As AS_Layer = pLayers.Item(i)
            If i < LayerTable.Count Then
                Dim modelLayer As AS_Layer = LayerTable.Item(i)
                If navLayer.IsVisible <> modelLayer.IsVisible Then
                    layerVisibleChanged = True
                    If navLayer.IsVisible Then
                        GrBack(i) = 1
                    Else
                        GrBack(i) = 0
                    End If
                    ' AS_Layer is a structure, so this edits a copy; the write back below is what
                    ' updates LayerTable.
                    modelLayer.IsVisible = navLayer.IsVisible
                End If
                ' An empty incoming name leaves the stored name as it is.
                If navLayer.Name <> modelLayer.Name AndAlso navLayer.Name.Length > 0 Then
                    modelLayer.Name = navLayer.Name
                End If
                LayerTable.Item(i) = modelLayer
            Else
                ' New layers start with HasItems False whatever the caller passed.
                Dim newLayer As New AS_Layer(navLayer.Name, False, navLayer.IsVisible, navLayer.IsMarkiert)
                LayerTable.Add(newLayer)
            End If
        Next
        ' The DXF loop copies only visibility; DXF layer names are not taken from the caller.
        For i As Integer = 0 To pDxfLayers.Count - 1
            dxfGrBack(i) = -1
            Dim navDxfLayer As AS_Layer = pDxfLayers.Item(i)
            If i < LayersDxfTable.Count Then
                Dim modelDxfLayer As AS_Layer = LayersDxfTable.Item(i)
                If navDxfLayer.IsVisible <> modelDxfLayer.IsVisible Then
                    layerVisibleChanged = True
                    If navDxfLayer.IsVisible Then
                        dxfGrBack(i) = 1
                    Else
                        dxfGrBack(i) = 0
                    End If
                    modelDxfLayer.IsVisible = navDxfLayer.IsVisible
                    LayersDxfTable.Item(i) = modelDxfLayer
                End If
            Else
                Dim newDxfLayer As New AS_Layer(navDxfLayer.Name, False, navDxfLayer.IsVisible, navDxfLayer.IsMarkiert)
                LayersDxfTable.Add(newDxfLayer)
            End If
        Next
        Dim sw As Stopwatch = Stopwatch.StartNew
        If layerVisibleChanged Then
            ' Every list flag is cleared first so that only lists of entities switched below are
            ' marked for rebuilding.
            For i As Integer = 0 To AS_DrawEngine.glDrawLines_ListStartsCount - 1
                AS_DrawEngine.glDrawLines_ListEnabled(i) = False
            Next
            Dim EntityLayer As Integer = 0
            Dim EntityIsvisible As New AS_FunktionsManger.AS_GraphicProperties2
            Dim dxfLayerChanged(1) As Boolean
            Dim t As Integer = 0
            dxfLayerChanged(0) = True
            For i As Integer = 0 To Me.EntitiesCount - 1

                If Not Entities(i).IsDeleted Then
                    EntityLayer = Entities(i).Layer

                    ' The DXF and normal branches do the same thing, each with its own code table.
                    If EntityLayer > AS_Static.DxfLayerStartIndex - 1 Then
                        If EntityLayer < AS_Static.DxfLayerStartIndex + LayersDxfTable.Count Then
                            ' EqualValues converts the Boolean to a number, True to -1 and False
                            ' to 0, so comparing with 0 asks whether the entity is already hidden.
                            If dxfGrBack(EntityLayer - AS_Static.DxfLayerStartIndex) = 0 Then
                                If Not EqualValues(Entities(i).IsVisible, 0) Then
                                    Entities(i).IsVisible = False
                                    AS_DrawEngine.glDrawLines_ListEnabled(Entities(i).glListIndex) = True
                                    ' Records value index 0 changing from -1 (visible) to 0
                                    ' (hidden); hiding entities 7, 8 and 9 in a row folds into one
                                    ' record plus a Repeat record.
                                    Zurueck_AddStepDataAdd(0, i, AS_ZurueckDataType.Change, -1, 0)
                                End If
                            ElseIf dxfGrBack(EntityLayer - AS_Static.DxfLayerStartIndex) = 1 Then
                                If Not EqualValues(Entities(i).IsVisible, -1) Then
                                    Entities(i).IsVisible = True
                                    AS_DrawEngine.glDrawLines_ListEnabled(Entities(i).glListIndex) = True
                                    Zurueck_AddStepDataAdd(0, i, AS_ZurueckDataType.Change, 0, -1)
                                End If
                            End If
                        End If
                    ElseIf EntityLayer < LayerTable.Count AndAlso EntityLayer > -1 Then
                        If GrBack(EntityLayer) = 0 Then
                            If Not EqualValues(Entities(i).IsVisible, 0) Then
                                Entities(i).IsVisible = False
                                AS_DrawEngine.glDrawLines_ListEnabled(Entities(i).glListIndex) = True
                                Zurueck_AddStepDataAdd(0, i, AS_ZurueckDataType.Change, -1, 0)
                            End If
                        ElseIf GrBack(EntityLayer) = 1 Then
                            If Not EqualValues(Entities(i).IsVisible, -1) Then
                                Entities(i).IsVisible = True
                                AS_DrawEngine.glDrawLines_ListEnabled(Entities(i).glListIndex) = True
                                Zurueck_AddStepDataAdd(0, i, AS_ZurueckDataType.Change, 0, -1)
                            End If
                        End If
                    End If
                End If

            Next
            ' Commits the records made above as one undo step; nothing is committed when no entity
            ' changed.
            Zurueck_StepNext()
            pUpdateDisplay = True

            UpdateModel(False)
        End If

    End Sub
#End Region

    Public Property AktiveLayerID() As Integer
        Get
            Return _AktiveLayerID
        End Get
        Set(ByVal value As Integer)
            _AktiveLayerID = value
        End Set
    End Property

    ''' <summary>
    ''' Sets an entity's visibility by position pID and returns True only if it changed. Its
    ''' segments in glDrawLines are marked deleted while the entity is hidden or flagged deleted.
    ''' Returns an Object holding a Boolean.
    ''' </summary>
    Public Function EdithVisible(ByVal pIsVisible As Boolean, ByRef pID As Integer)
        If Not EqualValues(Entities(pID).IsVisible, pIsVisible) Then
            Entities(pID).IsVisible = pIsVisible
            Dim isDeleted As Boolean = Not Entities(pID).IsVisible
            If Entities(pID).IsDeleted Then
                isDeleted = True
            End If
            ' A start index of 0 means the entity has no segments of its own and only its flag
            ' changes.
            If Entities(pID).glLineStartIndex > 0 Then
                AS_DrawEngine.glDrawLines_ListEnabled(Entities(pID).glListIndex) = True
                ' The segment range ends just before the next entity's start, so pID + 1 must be a
                ' valid position whose glLineStartIndex is set.
                For i As Integer = Entities(pID).glLineStartIndex To Entities(pID + 1).glLineStartIndex - 1
                    AS_DrawEngine.glDrawLines(i).IsDeleted = isDeleted
                Next
            End If
            Return True
        Else
            Return False
        End If
    End Function

#Region "Zurueck"

    ''' <summary>
    ''' Drops all committed steps and records; the pending buffer in _Zurueck_CurrDaten is left as
    ''' it is.
    ''' </summary>
    Public Sub Zurueck_Clear()
        _Zurueck_CurrStepIndex = -1
        _Zurueck_Steps.Clear()
        _Zurueck_Daten.Clear()
    End Sub
    ''' <summary>
    ''' Adds a change to the pending buffer, folding it into the last record when the type, value
    ''' index and both values match and pID is the next ID in the run. Example: IDs 5, 6, 7 with
    ''' equal values give one record for 5 and a repeat count of 2; a following call for ID 9 first
    ''' writes a Repeat record holding 2, then a record for 9.
    ''' </summary>
    Public Sub Zurueck_AddStepDataAdd(ByVal pIndex As Integer, ByVal pID As Integer, ByVal pType As AS_ZurueckDataType, ByVal pValue As Double, ByVal pValueNext As Double)
        Dim added As Boolean = False
        If _Zurueck_CurrDatenIndex > -1 AndAlso _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).Type = pType AndAlso _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ValueIndex = pIndex Then

            If _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).Value = pValue AndAlso _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ValueNext = pValueNext Then
                ' The record keeps the first ID of the run, so the expected next ID is the first
                ' ID plus the current repeat count plus one.
                If _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ObjektIndex + _Zurueck_CurrDatenRepeat + 1 = pID Then
                    added = True
                    _Zurueck_CurrDatenRepeat += 1
                End If
            End If


        End If
        If Not added Then
            ' Closes the previous run before starting a new record, so a Repeat record always
            ' follows the record it extends.
            If _Zurueck_CurrDatenRepeat > 0 Then
                _Zurueck_CurrDatenIndex = _Zurueck_CurrDatenIndex + 1
                _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).Type = AS_ZurueckDataType.Repeat
                _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ValueIndex = 0
                _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ObjektIndex = _Zurueck_CurrDatenRepeat
                _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).Value = 0
                _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ValueNext = 0
            End If

            _Zurueck_CurrDatenIndex += 1
            ' The buffer grows by 100000 before the index gets within 10 of its bound, leaving
            ' room for the Repeat record written just before.
            If _Zurueck_CurrDatenIndex > _Zurueck_CurrDatenDimCount - 10 Then
                _Zurueck_CurrDatenDimCount += 100000
                ReDim Preserve _Zurueck_CurrDaten(_Zurueck_CurrDatenDimCount)
            End If
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).Type = pType
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ValueIndex = pIndex
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ObjektIndex = pID
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).Value = pValue
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ValueNext = pValueNext
            _Zurueck_CurrDatenRepeat = 0
        End If

    End Sub
    ''' <summary>
    ''' Appends a Change record to a caller-owned list instead of the pending buffer, taking step,
    ''' object and list type from pZuruekStatus.
    ''' </summary>
    Public Shared Sub Zurueck_AddStepData(ByVal pIndex As Integer, ByVal pZuruekStatus As AS_ZurueckStatus, ByVal pCurrValue As Single, ByVal pNewValue As Single, ByRef pZurueckDaten As ArrayList)
        Dim newData As New AS_Zurueck_Data
        newData.Type = AS_ZurueckDataType.Change
        newData.ValueIndex = pIndex
        newData.ObjektIndex = pZuruekStatus.ObjektIndex
        newData.StepIndex = pZuruekStatus.StepIndex
        newData.ListenType = pZuruekStatus.ListenType

        newData.Value = pCurrValue
        newData.ValueNext = pNewValue
        pZurueckDaten.Add(newData)
    End Sub
    ''' <summary>
    ''' Same as the overload above with object and step given directly; ListenType is left at its
    ''' default, the first enum value.
    ''' </summary>
    Public Shared Sub Zurueck_AddStepData(ByVal pObjektIndex As Integer, ByVal pIndex As Integer, ByVal pCurrValue As Single, ByVal pNewValue As Single, ByRef pZurueckDaten As ArrayList, ByRef pStepIndex As Integer)
        Dim newData As New AS_Zurueck_Data
        newData.Type = AS_ZurueckDataType.Change
        newData.ValueIndex = pIndex
        newData.ObjektIndex = pObjektIndex
        newData.StepIndex = pStepIndex
        newData.Value = pCurrValue
        newData.ValueNext = pNewValue
        pZurueckDaten.Add(newData)
    End Sub
    ''' <summary>
    ''' Goes straight into the committed records, not the pending buffer; the next AddStep starts
    ''' its range after it.
    ''' </summary>
    Public Sub Zurueck_AddStepDataAdd(ByVal pAddAt As Integer, ByVal pSaveAt As Integer, ByVal pListenType As AS_ListenType)
        Dim newData As New AS_Zurueck_Data
        newData.Type = AS_ZurueckDataType.AddObject
        newData.ListenType = pListenType
        newData.AddAt = pAddAt
        newData.SaveAt = pSaveAt
        _Zurueck_Daten.Add(newData)
    End Sub
    Public Sub Zurueck_AddStepDataDelete(ByVal pDeleteAt As Integer, ByVal pSaveAt As Integer, ByVal pListenType As AS_ListenType)
        Dim newData As New AS_Zurueck_Data
        newData.Type = AS_ZurueckDataType.DeleteObject
        newData.ListenType = pListenType
        newData.DeleteAt = pDeleteAt
        newData.SaveAt = pSaveAt
        _Zurueck_Daten.Add(newData)
    End Sub
    ''' <summary>
    ''' Commits the pending buffer as a new step with empty view state; does nothing when no change
    ''' is pending.
    ''' </summary>
    Public Sub Zurueck_StepNext()
        If _Zurueck_CurrDatenIndex > -1 Then
            Dim ftempStepProp As New AS_Zurueck_StepProp
            Dim dummyStepProp As New AS_Zurueck_StepProp
            Zurueck_AddStep(ftempStepProp, dummyStepProp)
        End If
    End Sub
    ''' <summary>
    ''' Appends a step made of the pending buffer. Steps after the current one, and their records,
    ''' are removed first, so undone steps cannot be redone after a new change. The buffer is then
    ''' copied into the committed records and emptied.
    ''' </summary>
    Public Sub Zurueck_AddStep(ByRef pPrevStep As AS_Zurueck_StepProp, ByRef pCurrStep As AS_Zurueck_StepProp)
        Dim newStep As New AS_Zurueck_Step

        newStep.Prev = pPrevStep
        newStep.Curr = pCurrStep

        ' _Zurueck_CurrStepIndex is below the last index only when steps were undone; their
        ' records start at the next step's StartIndex and run to the end.
        If _Zurueck_CurrStepIndex < _Zurueck_Steps.Count - 1 Then
            Dim tempStep As AS_Zurueck_Step = _Zurueck_Steps.Item(_Zurueck_CurrStepIndex + 1)
            If tempStep.StartIndex > -1 AndAlso tempStep.StartIndex < _Zurueck_Daten.Count Then
                _Zurueck_Daten.RemoveRange(tempStep.StartIndex, _Zurueck_Daten.Count - tempStep.StartIndex)
            End If
            _Zurueck_Steps.RemoveRange(_Zurueck_CurrStepIndex + 1, _Zurueck_Steps.Count - _Zurueck_CurrStepIndex - 1)
        End If
        newStep.StartIndex = _Zurueck_Daten.Count
        ' EndIndex is inclusive. With 10 committed records, pending index 3 and a run still open,
        ' StartIndex is 10 and EndIndex 14: four records plus the Repeat record written next.
        newStep.EndIndex = _Zurueck_Daten.Count + _Zurueck_CurrDatenIndex + If(_Zurueck_CurrDatenRepeat > 0, 1, 0)
        _Zurueck_Steps.Add(newStep)
        _Zurueck_CurrStepIndex = _Zurueck_Steps.Count - 1
        _StepIndex = _Zurueck_CurrStepIndex

        ' An open run is closed here so that the Repeat record is copied along with the rest.
        If _Zurueck_CurrDatenRepeat > 0 Then
            _Zurueck_CurrDatenIndex = _Zurueck_CurrDatenIndex + 1
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).Type = AS_ZurueckDataType.Repeat
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ValueIndex = 0
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ObjektIndex = _Zurueck_CurrDatenRepeat
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).Value = 0
            _Zurueck_CurrDaten(_Zurueck_CurrDatenIndex).ValueNext = 0
        End If

        ' The records are value copies, and the buffer index is reset below, so the buffer slots
        ' can be reused.
        For i As Integer = 0 To _Zurueck_CurrDatenIndex
            _Zurueck_Daten.Add(_Zurueck_CurrDaten(i))
        Next

        _Zurueck_CurrDatenRepeat = 0
        _Zurueck_CurrDatenIndex = -1
    End Sub
    ''' <summary>
    ''' Undoes the step at _StepIndex by walking its records from last to first. Old values are
    ''' gathered per value index, and each time a run of Change records for one object and list
    ''' ends, Zurueck_Execute gets the gathered values. pUpdateStufen becomes True when any executed
    ''' record belongs to Podeste. Then _StepIndex goes down by one.
    ''' </summary>
    Public Sub Zurueck_Prev(ByRef pUpdateStufen As Boolean)
        pUpdateStufen = False

        If _StepIndex > -1 AndAlso _Zurueck_Steps.Count > 0 Then
            Dim tempStep As AS_Zurueck_Step = _Zurueck_Steps.Item(_StepIndex)
            Dim stepDateStartIndex As Integer = tempStep.StartIndex
            Dim stepDateEndIndex As Integer = tempStep.EndIndex

            ' The arrays hold indexes 0 to 100, so every ValueIndex in a step must be in that
            ' range.
            Dim wasChanged(100) As Boolean
            Dim zurueckValues(100) As Single

            Dim tempStepData As AS_Zurueck_Data
            Dim nextStepData As AS_Zurueck_Data
            Dim stepExecute As Boolean

            For i As Integer = stepDateEndIndex To stepDateStartIndex Step -1
                If i > -1 AndAlso i < _Zurueck_Daten.Count Then
                    tempStepData = _Zurueck_Daten(i)
                    wasChanged(tempStepData.ValueIndex) = True
                    zurueckValues(tempStepData.ValueIndex) = tempStepData.Value

                    stepExecute = False
                    If i = stepDateStartIndex Then
                        stepExecute = True
                    Else
                        nextStepData = _Zurueck_Daten(i - 1)
                        ' A record joins the run of the record before it only when both are Change
                        ' records for the same list and object; otherwise the run ends and is
                        ' executed.
                        If tempStepData.Type = AS_ZurueckDataType.Change AndAlso nextStepData.Type = tempStepData.Type AndAlso nextStepData.ListenType = tempStepData.ListenType AndAlso nextStepData.ObjektIndex = tempStepData.ObjektIndex Then

                        Else
                            stepExecute = True
                        End If
                    End If
                    If stepExecute Then
                        If tempStepData.ListenType = AS_ListenType.Podeste Then
                            pUpdateStufen = True
                        End If
                        Zurueck_Execute(tempStepData, False, wasChanged, zurueckValues)
                        ' Only the flags are cleared between runs; old values remain but are read
                        ' only where a flag is set.
                        ReDim wasChanged(100)
                    End If
                End If
            Next

            _StepIndex -= 1
        End If
    End Sub
    ''' <summary>
    ''' Redoes the step after _StepIndex, raising _StepIndex first and walking its records from
    ''' first to last with the new values. The test lets the index start at -1, so step 0 can be
    ''' redone after everything was undone.
    ''' </summary>
    Public Sub Zurueck_Next(ByRef pUpdateStufen As Boolean)
        pUpdateStufen = False

        If _StepIndex > -2 AndAlso _StepIndex < _Zurueck_Steps.Count - 1 Then
            _StepIndex += 1
            Dim tempStep As AS_Zurueck_Step = _Zurueck_Steps.Item(_StepIndex)
            Dim stepDateStartIndex As Integer = tempStep.StartIndex
            Dim stepDateEndIndex As Integer = tempStep.EndIndex

            Dim wasChanged(100) As Boolean
            Dim zurueckValues(100) As Single

            Dim tempStepData As AS_Zurueck_Data
            Dim nextStepData As AS_Zurueck_Data
            Dim stepExecute As Boolean

            For i As Integer = stepDateStartIndex To stepDateEndIndex
                If i > -1 AndAlso i < _Zurueck_Daten.Count Then
                    tempStepData = _Zurueck_Daten(i)
                    wasChanged(tempStepData.ValueIndex) = True
                    zurueckValues(tempStepData.ValueIndex) = tempStepData.ValueNext

                    stepExecute = False
                    ' Mirrors Zurueck_Prev: a run ends at the step's last record or where the next
                    ' record belongs to another object, list or type.
                    If i = stepDateEndIndex Then
                        stepExecute = True
                    Else
                        nextStepData = _Zurueck_Daten(i + 1)
                        If tempStepData.Type = AS_ZurueckDataType.Change AndAlso nextStepData.Type = tempStepData.Type AndAlso nextStepData.ListenType = tempStepData.ListenType AndAlso nextStepData.ObjektIndex = tempStepData.ObjektIndex Then

                        Else
                            stepExecute = True
                        End If
                    End If
                    If stepExecute Then
                        If tempStepData.ListenType = AS_ListenType.Podeste Then
                            pUpdateStufen = True
                        End If
                        Zurueck_Execute(tempStepData, True, wasChanged, zurueckValues)
                        ReDim wasChanged(100)
                    End If
                End If
            Next

        End If

    End Sub
    Public Sub Zurueck_Execute(ByVal pStepData As AS_Zurueck_Data, ByVal pDirectionIsNext As Boolean, ByVal wasChanged() As Boolean, ByVal zurueckValues() As Single)


        Select Case pStepData.ListenType
            Case Is = AS_ListenType.Blockstufen

            Case Is = AS_ListenType.Bruestungen

            Case Is = AS_ListenType.Gelaender

            Case Is = AS_ListenType.Laeufe

            Case Is = AS_ListenType.LinienBereiche

            Case Is = AS_ListenType.PfostenEcken

            Case Is = AS_ListenType.Podeste

            Case Is = AS_ListenType.Stufen

            Case Is = AS_ListenType.Stufenkanten

            Case Is = AS_ListenType.Verbingungen

            Case Is = AS_ListenType.Verschiebungen

            Case Is = AS_ListenType.Verziehungen

        End Select
    End Sub
    ''' <summary>
    ''' True when the two numbers differ by no more than AS_Static.MatheToleranz as judged by
    ''' Mathe.EqualsValue; returned as an Object holding a Boolean.
    ''' </summary>
    Public Shared Function EqualValues(ByVal pValue1 As Double, ByVal pValue2 As Double)
        If Mathe.EqualsValue(pValue1, pValue2, AS_Static.MatheToleranz) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Does one step of the edit protocol named by pType for the value at pIndex. Compare flags
    ''' indexes whose values differ and sets pChanged; Change records undo data and assigns only
    ''' flagged indexes; ChangeRestore puts back a value from pZurueckValues only if flagged;
    ''' GetValue and SetValue copy to and from pZurueckValues without looking at the flags.
    ''' </summary>
    Public Shared Sub EditData(ByRef pCurrValue As Single, ByRef pNewValue As Single, ByRef pZurueckValues() As Single, ByRef pWasChanged() As Boolean, ByVal pType As AS_EditAction, ByVal pIndex As Integer, ByVal pZuruekStatus As AS_ZurueckStatus, ByRef pChanged As Boolean, ByRef pZurueckDaten As ArrayList)
        Select Case pType
            ' Copy makes the edited value start equal to the current one.
            Case Is = AS_EditAction.Copy
                pNewValue = pCurrValue
            Case Is = AS_EditAction.Compare
                ' pChanged is only ever set to True here, so the caller must reset it before a
                ' Compare pass.
                pWasChanged(pIndex) = Not EqualValues(pCurrValue, pNewValue)
                If pWasChanged(pIndex) Then
                    pChanged = True
                End If
            Case Is = AS_EditAction.Change
                ' The record is made before assignment so that Value keeps the old value and
                ' ValueNext the new one.
                If pWasChanged(pIndex) Then
                    Zurueck_AddStepData(pIndex, pZuruekStatus, pCurrValue, pNewValue, pZurueckDaten)
                    pCurrValue = pNewValue
                End If
            Case Is = AS_EditAction.ChangeRestore
                If pWasChanged(pIndex) Then
                    pCurrValue = pZurueckValues(pIndex)
                End If
            Case Is = AS_EditAction.SetValue
                pCurrValue = pZurueckValues(pIndex)
            Case Is = AS_EditAction.GetValue
                pZurueckValues(pIndex) = pCurrValue
        End Select
    End Sub
    ''' <summary>
    ''' Records a change from pCurrValue to pNewValue for the given object and step in the caller's
    ''' list, then assigns the new value.
    ''' </summary>
    Public Shared Sub EditDataChange(ByVal pIndex As Integer, ByVal pObjectIndex As Integer, ByRef pCurrValue As Single, ByRef pNewValue As Single, ByRef pZurueckDaten As ArrayList, ByRef pStepIndex As Integer)
        Zurueck_AddStepData(pObjectIndex, pIndex, pCurrValue, pNewValue, pZurueckDaten, pStepIndex)

        pCurrValue = pNewValue
    End Sub

#End Region

#Region "Selection"
    ''' <summary>
    ''' Deselects every entity and clears the shared EntityIsSelected flag; the remembered previous
    ''' selection stays but is marked as needing to be cleared.
    ''' </summary>
    Public Sub SelectionClear()
        _SelectionPrevMustBeCleared = True
        AS_FunktionsManger.ElementProperties.EntityIsSelected = False
        For i As Integer = 0 To EntitiesCount - 1
            Entities(i).IsSelected = False
        Next
        _SelectionFirstID = -1
    End Sub
    ''' <summary>
    ''' Forgets the remembered previous selection.
    ''' </summary>
    Public Sub SelectionPrevClear()
        For i As Integer = 0 To EntitiesCount - 1
            Entities(i).IsSelected_Prev = False
        Next
        _SelectionPrevFirstID = -1
    End Sub
    ''' <summary>
    ''' Restores the remembered previous selection, including its first selected position.
    ''' </summary>
    Public Sub SelectionPrev()
        _SelectionPrevMustBeCleared = False
        For i As Integer = 0 To EntitiesCount - 1
            Entities(i).IsSelected = Entities(i).IsSelected_Prev
        Next
        _SelectionFirstID = _SelectionPrevFirstID
    End Sub
    ''' <summary>
    ''' Sets _SelectionFirstID to the lowest selected position and remembers it as previous; when
    ''' nothing is selected the first ID keeps its old value.
    ''' </summary>
    Public Sub FindNewSelectionFirstID()
        For i As Integer = 0 To EntitiesCount - 1
            If Entities(i).IsSelected Then
                _SelectionFirstID = i
                Exit For
            End If
        Next
        _SelectionPrevFirstID = _SelectionFirstID
    End Sub
#End Region

#Region "Plates"

#Region "Plates"
    ''' <summary>
    ''' Plate IDs must be greater than 0, unlike entity IDs, which may be 0; a duplicate or
    ''' non-positive ID returns False.
    ''' </summary>
    Public Function AddPLate(ByVal pNewPLate As AS_Plate) As Boolean
        If pNewPLate.ID > 0 Then
            If Not _Plates.ContainsKey(pNewPLate.ID) Then
                _Plates.Add(pNewPLate.ID, pNewPLate)
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns False when the ID is not positive, no plate has that ID, or the plate's AddHole
    ''' fails. The plate methods below follow the same pattern.
    ''' </summary>
    Public Function PlateAddHole(ByVal pID As Integer, ByRef pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pData() As AS_Panel.AS_ExportBisetKnot, ByVal pCount As Integer, ByVal pPolygonClipOben As AS_PolygonClip, ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate
                tempPlate = _Plates.Item(pID)

                If tempPlate.AddHole(pCurrKoordinaten, pData, pCount, pPolygonClipOben, pPolygonClipUnten) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    Public Function PlateChangeHole(ByVal pID As Integer, ByVal pHoleIndex As Integer, ByRef pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pData() As AS_Panel.AS_ExportBisetKnot, ByVal pCount As Integer, ByVal pMoveX As Double, ByVal pMoveY As Double, ByVal pDelete As Boolean, ByVal pPolygonClipOben As AS_PolygonClip, ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate
                tempPlate = _Plates.Item(pID)

                If tempPlate.ChangeHole(pHoleIndex, pCurrKoordinaten, pData, pCount, pMoveX, pMoveY, pDelete, pPolygonClipOben, pPolygonClipUnten) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' pStaerke is written as soon as the plate is found, even when GetKoordinaten then fails.
    ''' </summary>
    Public Function GetPLateKoordinaten(ByRef pID As Integer, ByRef pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pStaerke As Double) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)
                pStaerke = tempPlate.Staerke

                If tempPlate.GetKoordinaten(pKoordinaten) = True Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Applies thickness and coordinate system, then rebuilds the tessellation with the given clip
    ''' polygons; returns True whenever the plate exists.
    ''' </summary>
    Public Function SetPLateKoordinaten(ByVal pID As Integer, ByVal pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pStaerke As Double, ByVal pPolygonClipOben As AS_PolygonClip, ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)

                tempPlate.SetStaerke(pStaerke)
                Dim tempKoordinaten As New AS_CoordinatenSystem(pKoordinaten)
                tempPlate.SetKoordinaten(tempKoordinaten)
                tempPlate.UpdateTessilation(pPolygonClipOben, pPolygonClipUnten)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes display settings both to the plate and to the shared Entities array at position pID,
    ''' so a plate's ID must also be a valid entity position.
    ''' </summary>
    Public Function SetPLateDrawProperties(ByVal pID As Integer, ByRef pProp As AS_Panel.AS_ExportObjectProperties, ByVal pDescription As String) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)
                Entities(pID).Geschoss = pProp.Geschoss
                Entities(pID).Layer = pProp.Layer
                Entities(pID).LineWidth = pProp.LineWidth
                Entities(pID).LineQbColor = pProp.LineQbColor
                tempPlate.TextureIndex() = pProp.TextureIndex
                Entities(pID).IsVisible = pProp.IsVisible
                tempPlate.PosNr = pProp.PosNr
                tempPlate.BaugruppeNr = pProp.BaugruppeNr
                tempPlate.Description = pDescription
                tempPlate.IsVisPosNr = pProp.IsVisPos
                tempPlate.IsVisBaugruppeNr = pProp.IsVisBauGr
                tempPlate.IsVisDim = pProp.IsVisDim
                tempPlate.IsVisDim2 = pProp.IsVisDim2
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills pProp and pDescription from the plate's own values.
    ''' </summary>
    Public Function GetPLateDrawProperties(ByVal pID As Integer, ByRef pProp As AS_Panel.AS_ExportObjectProperties, ByRef pDescription As String) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)
                tempPlate.GetDrawProperties(pProp, pDescription)
                Return True
            End If
        End If
        Return False
    End Function

    Public Function GetPLateKnots(ByRef pID As Integer, ByRef pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pKoordinaten() As AS_Panel.AS_ExportKoordinatenSystem, ByRef pStaerke As Double, ByRef pDataIndexer() As AS_Panel.AS_ExportDataIndexer, ByRef pData() As AS_Panel.AS_ExportBisetKnot) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)
                pStaerke = tempPlate.Staerke

                If tempPlate.GetPolygone(pDataIndexer, pCurrKoordinaten, pKoordinaten, pData) = True Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    Public Function SetPLateKnots(ByRef pID As Integer, ByRef pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pDataIndexer As AS_Panel.AS_ExportDataIndexer, ByVal pBisetPolyline As AS_BisetPolyline, ByVal pPolygonClipOben As AS_PolygonClip, ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)

                If tempPlate.SetPolygone(pDataIndexer, pCurrKoordinaten, pBisetPolyline, pPolygonClipOben, pPolygonClipUnten) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills the coordinate system first and then the polygon lines; False from either stops the
    ''' call.
    ''' </summary>
    Public Function GetPLateLines(ByRef pID As Integer, ByRef pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pStaerke As Double, ByRef pData() As AS_Panel.AS_ExportBisetVertex3d, ByRef pDataOben() As AS_Panel.AS_ExportRechteck3D, ByRef pDataUnten() As AS_Panel.AS_ExportRechteck3D, ByRef pHolesCount As Integer, ByRef pMinX As Single, ByRef pMaxX As Single, ByRef pMinY As Single, ByRef pMaxY As Single, ByRef pIsMitNeigung As Boolean, ByVal pIsOriginalKoordinaten As Boolean, ByVal pUpdateIndexes As Boolean) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)
                pStaerke = tempPlate.Staerke

                If tempPlate.GetKoordinaten(pKoordinaten) Then
                    If tempPlate.GetPolygonLines(pData, pDataOben, pDataUnten, pHolesCount, pMinX, pMaxX, pMinY, pMaxY, pIsMitNeigung, pIsOriginalKoordinaten, pUpdateIndexes, False) Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    Public Function SetPLate(ByRef pID As Integer, ByRef pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pStaerke As Double, ByRef pData() As AS_Panel.AS_ExportBisetKnot, ByRef pCount As Integer) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Unlike the other plate methods, this one does not check that the ID is positive.
    ''' </summary>
    Public Function DeletePLate(ByVal pID As Integer) As Boolean
        If _Plates.ContainsKey(pID) Then
            _Plates.Remove(pID)
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    Public Function PlateRotate(ByVal pID As Integer, ByVal pNewKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pPolygonClipOben As AS_PolygonClip, ByVal pPolygonClipUnten As AS_PolygonClip) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate

                tempPlate = _Plates.Item(pID)
                If tempPlate.RotateDirection(pNewKoordinaten, pPolygonClipOben, pPolygonClipUnten) Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function

#Region "Bearbeitungen"
    Public Function PlateBearbeitungOben(ByVal pID As Integer, ByRef pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pPositionRechteck As AS_Panel.AS_ExportRechteck, ByVal pBearbeitungsTyp As Byte, ByVal pNonVerticalEnabled As Boolean, ByVal pFromBackEnabled As Boolean, ByVal pIsPreView As Boolean, ByRef pBearbeitung1 As AS_Panel.AS_Bearb, ByRef pBearbeitung2 As AS_Panel.AS_Bearb, ByRef pBearbRepeat1 As AS_Panel.AS_BearbRepeat, ByRef pBearbRepeat2 As AS_Panel.AS_BearbRepeat, ByRef pPreViewData() As AS_Panel.AS_ExportBisetVertex3d) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate

                tempPlate = _Plates.Item(pID)
                If tempPlate.BearbeitungOben(pCurrKoordinaten, pPositionRechteck, pBearbeitungsTyp, pNonVerticalEnabled, pFromBackEnabled, pIsPreView, pBearbeitung1, pBearbeitung2, pBearbRepeat1, pBearbRepeat2, pPreViewData) Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function

    Public Function PlateBearbeitungObenAdd(ByVal pID As Integer, ByRef pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pData() As AS_Panel.AS_ExportBisetKnot, ByVal pCount As Integer, ByVal pBearbeitungsTyp As Byte, ByVal pNonVerticalEnabled As Boolean, ByVal pFromBackEnabled As Boolean, ByVal pIsPreView As Boolean, ByRef pBearbeitung As AS_Panel.AS_Bearb, ByRef pPreViewData() As AS_Panel.AS_ExportBisetVertex3d, ByVal pAnklickX As Single, ByVal pAnklickY As Single) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate

                tempPlate = _Plates.Item(pID)
                If tempPlate.BearbeitungObenAdd(pCurrKoordinaten, pData, pCount, pBearbeitungsTyp, pNonVerticalEnabled, pFromBackEnabled, pIsPreView, pBearbeitung, pPreViewData, pAnklickX, pAnklickY) Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Passes this model to the plate, so the plate can use model data while working on its side.
    ''' </summary>
    Public Function PlateBearbeitungSeite(ByVal pID As Integer, ByVal pSeiteID As Integer, ByVal pBearbeitungsTyp As Byte, ByVal pIsPreView As Boolean, ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, ByRef pBearbeitung As AS_Panel.AS_Bearb, ByRef pBearbeitungGegen As AS_Panel.AS_Bearb, ByRef pBearbeitungOben As AS_Panel.AS_Bearb, ByRef pBearbeitungUnten As AS_Panel.AS_Bearb, ByRef pPreViewData() As AS_Panel.AS_ExportBisetVertex3d, ByRef pImportKoordinaten As AS_Panel.AS_ExportKoordinatenSystem) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate

                tempPlate = _Plates.Item(pID)
                If tempPlate.BearbeitungSeite(pSeiteID, pBearbeitungsTyp, pIsPreView, pBearbSeite, pBearbeitung, pBearbeitungGegen, pBearbeitungOben, pBearbeitungUnten, pPreViewData, Me, pImportKoordinaten) Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function
    Public Function PlateBearbeitungProperties(ByVal pID As Integer, ByVal pType As Integer, ByVal pIndex As Integer, ByRef pBearbeitung As AS_Panel.AS_Bearb, ByRef pBearbSeite As AS_Panel.AS_BearbSeitlich, ByRef pBearbChange As AS_Panel.AS_BearbChange, ByRef pIsSeitlich As Boolean, ByVal pSetProperties As Boolean) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate

                tempPlate = _Plates.Item(pID)
                If tempPlate.BearbeitungProperties(pID, pType, pIndex, pBearbeitung, pBearbSeite, pBearbChange, pIsSeitlich, pSetProperties) Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function

    Public Function PlateGetBearbeitungsLines(ByVal pID As Integer, ByRef pData() As AS_Panel.AS_ExportBisetVertex3d, ByVal pIsOriginalKoordinaten As Boolean, ByVal pUpdateIndexes As Boolean, ByVal pCncTyp As AS_Plate.AS_CncExportType) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate

                tempPlate = _Plates.Item(pID)
                If tempPlate.GetBearbeitungsLines(pData, pIsOriginalKoordinaten, pUpdateIndexes, pCncTyp) Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function
    Public Function PlateChangeBearbeitung(ByVal pID As Integer, ByVal pType As Integer, ByVal pIndex As Integer, ByRef pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByRef pData() As AS_Panel.AS_ExportBisetKnot, ByVal pCount As Integer, ByVal pMoveX As Double, ByVal pMoveY As Double, ByVal pDelete As Boolean) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate

                tempPlate = _Plates.Item(pID)
                If tempPlate.ChangeBearbeitung(pID, pType, pIndex, pCurrKoordinaten, pData, pCount, pMoveX, pMoveY, pDelete) Then
                    Return True
                End If

            End If
        End If
        Return False
    End Function
#End Region

    Public Function PlatePointIsInside(ByVal pID As Integer, ByRef pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pX As Double, ByVal pY As Double, ByVal pToleranz As Double) As Boolean
        If pID > 0 Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)
                If tempPlate.PointIsInside(pCurrKoordinaten, pX, pY, pToleranz) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns 0 when the ID is not positive, the plate is unknown or the trim vector is shorter
    ''' than AS_Static.IdentischToleranz; otherwise the plate's result.
    ''' </summary>
    Public Function PlateGetTrimPoint(ByVal pID As Integer, ByVal pCurrKoordinaten As AS_Panel.AS_ExportKoordinatenSystem, ByVal pDataIndexer As AS_Panel.AS_ExportDataIndexer, ByVal pTrimmLinienVektor As AS_Vector2d) As Double
        Dim result As Double = 0
        ' A near-zero vector has no direction, so it is rejected before the plate is asked.
        If pID > 0 AndAlso Mathe.Distance(0, 0, pTrimmLinienVektor.X, pTrimmLinienVektor.Y) > AS_Static.IdentischToleranz Then
            If _Plates.ContainsKey(pID) Then
                Dim tempPlate As AS_Plate = _Plates.Item(pID)
                result = tempPlate.GetTrimKoordinaten(pCurrKoordinaten, pDataIndexer, pTrimmLinienVektor)
            End If
        End If
        Return result
    End Function

#End Region


#Region "Beams"
    ''' <summary>
    ''' Ignores beams with a non-positive or already used ID without reporting it.
    ''' </summary>
    Public Sub AddBeam(ByVal pNewBeam As AS_Beam)
        If pNewBeam.ID > 0 Then
            If Not _Beams.ContainsKey(pNewBeam.ID) Then
                _Beams.Add(pNewBeam.ID, pNewBeam)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Marks a beam as changed and returns True, or False when the ID is not positive or unknown;
    ''' the result is an Object holding a Boolean.
    ''' </summary>
    Public Function SetBeamWasChanged(ByVal pID As Integer)
        If pID > 0 Then
            If _Beams.ContainsKey(pID) Then
                Dim tempBeam As AS_Beam = _Beams.Item(pID)
                tempBeam.WasChanged = True
                Return True
            End If
        End If
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Finds or adds the stored plane matching pEbene and returns its index. The plane is first
    ''' made canonical by sliding its origin along the plane to where a world axis through (0,0,0)
    ''' crosses it. Matching compares only origin and normal. pDeltaX and pDeltaY give the original
    ''' origin relative to the canonical one along its X and Y axes.
    ''' </summary>
    Public Function GetkoordinatenIndex(ByVal pEbene As AS_CoordinatenSystem, ByRef pDeltaX As Double, ByRef pDeltaY As Double) As Integer
        Dim newIndex As Integer = 0

        Dim prevEbene As AS_CoordinatenSystem

        Dim eatchFound As Boolean

        Dim testEbene As AS_CoordinatenSystem
        Dim testEbenePunkt As AS_Point3d = Nothing
        Dim testEbeneRotX As Double = 0
        Dim testEbeneRotY As Double = 0
        Dim testEbeneRotZ As Double = 0

        testEbene = New AS_CoordinatenSystem(pEbene.Origin, pEbene.VektorX, pEbene.VektorY)

        'Abstand < 1mm verschieben und kartesische Richtung prüfen

        If Math.Abs(pEbene.VektorZ.Z) > 0.7 Then
            ' The axis is picked by the largest normal component above 0.7: normal (0,0,1) uses
            ' the Z axis, normal (0.8,0.6,0) the X axis and normal (0.6,0.8,0) the Y axis. If no
            ' crossing point is found, the origin stays as given.
            If Mathe.KreuzungsPunktEbene(New AS_Point3d(0, 0, 0), New AS_Vector3d(0, 0, 1), pEbene.Origin, pEbene.VektorZ, testEbenePunkt) Then
                testEbene = New AS_CoordinatenSystem(testEbenePunkt, pEbene.VektorX, pEbene.VektorY)
            End If
        ElseIf Math.Abs(pEbene.VektorZ.X) > 0.7 Then
            If Mathe.KreuzungsPunktEbene(New AS_Point3d(0, 0, 0), New AS_Vector3d(1, 0, 0), pEbene.Origin, pEbene.VektorZ, testEbenePunkt) Then
                testEbene = New AS_CoordinatenSystem(testEbenePunkt, pEbene.VektorX, pEbene.VektorY)
            End If
        Else
            If Mathe.KreuzungsPunktEbene(New AS_Point3d(0, 0, 0), New AS_Vector3d(0, 1, 0), pEbene.Origin, pEbene.VektorZ, testEbenePunkt) Then
                testEbene = New AS_CoordinatenSystem(testEbenePunkt, pEbene.VektorX, pEbene.VektorY)
            End If
        End If

        prevEbene = Nothing
        eatchFound = False

        ' The plane matched last time is tried first, since consecutive calls often use the same
        ' plane.
        If _PrevEbenenIndex > -1 AndAlso _PrevEbenenIndex < _Ebenen.Count Then
            prevEbene = _Ebenen.Item(_PrevEbenenIndex)
            If Mathe.Distance3d(prevEbene.Origin.X, prevEbene.Origin.Y, prevEbene.Origin.Z, testEbene.Origin.X, testEbene.Origin.Y, testEbene.Origin.Z) < AS_Static.IdentischToleranz Then
                ' The normals are scaled by 10 before comparing, so the allowed normal difference
                ' is one tenth of the position tolerance.
                If Mathe.Distance3d(prevEbene.VektorZ.X * 10, prevEbene.VektorZ.Y * 10, prevEbene.VektorZ.Z * 10, testEbene.VektorZ.X * 10, testEbene.VektorZ.Y * 10, testEbene.VektorZ.Z * 10) < AS_Static.IdentischToleranz Then
                    eatchFound = True
                End If
            End If
        End If
        ' Full search in list order; the first matching plane wins and becomes the cached one.
        If Not eatchFound Then
            For i As Integer = 0 To _Ebenen.Count - 1
                prevEbene = _Ebenen.Item(i)
                If Mathe.Distance3d(prevEbene.Origin.X, prevEbene.Origin.Y, prevEbene.Origin.Z, testEbene.Origin.X, testEbene.Origin.Y, testEbene.Origin.Z) < AS_Static.IdentischToleranz Then
                    If Mathe.Distance3d(prevEbene.VektorZ.X * 10, prevEbene.VektorZ.Y * 10, prevEbene.VektorZ.Z * 10, testEbene.VektorZ.X * 10, testEbene.VektorZ.Y * 10, testEbene.VektorZ.Z * 10) < AS_Static.IdentischToleranz Then
                        _PrevEbenenIndex = i
                        eatchFound = True
                        Exit For
                    End If
                End If
            Next
        End If
        ' An unmatched plane is appended, so later calls for the same plane get this new index.
        If Not eatchFound Then
            _Ebenen.Add(testEbene)
            _PrevEbenenIndex = _Ebenen.Count - 1
        End If

        ' Computed from the canonical plane even when a stored plane matched, which is why both
        ' deltas are relative to the canonical origin.
        pDeltaX = Mathe.TransformBy(testEbene.Origin, testEbene.VektorX, pEbene.Origin)
        pDeltaY = Mathe.TransformBy(testEbene.Origin, testEbene.VektorY, pEbene.Origin)
        Return _PrevEbenenIndex
    End Function

End Class
