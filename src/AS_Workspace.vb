' Models a box-shaped workspace placed in its own coordinate system: a length, width and height,
' two offsets on each of six sides, and flags that share offsets between sides or add middle
' planes. Values enter through the detailed constructor, SetOffsets or SetAS_Data, and leave
' through GetOffsets, GetAS_Data and GetOpenGlLines. SetAS_Data and GetAS_Data pack everything
' into six AS_ExportData records in a fixed slot layout that both directions must keep matching.
' GetOpenGlLines turns the dimensions and effective offsets into rectangles with four world-space
' corners each. IsVisible, LineWidth, LineQbColor, Layer and Geschoss live in the shared
' AS_ModelSpace.Entities entry for this object's ID, so that entry must exist before the detailed
' constructor or the data methods run.
Imports Tao.OpenGl
Imports System.IO.MemoryStream

''' <summary>
''' Koordinaten must be non-Nothing for SetAS_Data, GetAS_Data and GetOpenGlLines, which dereference
''' it without checking.
''' </summary>
Public Class AS_Workspace
    Inherits AS_Object3D
    ''' <summary>
    ''' In GetOpenGlLines the box runs from Z = 0 to Z = _Height, X spans -_Length/2 to _Length/2,
    ''' and Y spans -_Width/2 to _Width/2.
    ''' </summary>
    Private _Length, _Width, _Height As Double
    ''' <summary>
    ''' Each side has two offsets measured inward from its face: a plane is drawn at the first
    ''' offset and another at the first plus the second. For example, _Top1 = 100 and _Top2 = 50 on
    ''' a height of 500 give planes at Z = 400 and Z = 350.
    ''' </summary>
    Private _Top1 As Double
    Private _Top2 As Double
    Private _Bottom1 As Double
    Private _Bottom2 As Double
    Private _Left1 As Double
    Private _Left2 As Double
    Private _Right1 As Double
    Private _Right2 As Double
    Private _Front1 As Double
    Private _Front2 As Double
    Private _Back1 As Double
    Private _Back2 As Double
    ''' <summary>
    ''' Each middle flag adds one rectangle through the box centre in GetOpenGlLines, and GetAS_Data
    ''' stores it as 1 or 0 in record 3.
    ''' </summary>
    Private _WithMiddleLength As Boolean = False
    Private _WithMiddleWidth As Boolean = False
    Private _WithMiddleHeight As Boolean = False
    ''' <summary>
    ''' These flags substitute offsets only while drawing, and the stored fields stay untouched.
    ''' IsAllEqual gives front, left and right the back pair; IsRightEqual gives right the left
    ''' pair; IsFrontEqual gives front the back pair; IsBottomEqual sets the second bottom offset to
    ''' _Top2.
    ''' </summary>
    Private _IsAllEqual As Boolean = False
    Private _IsRightEqual As Boolean = False
    Private _IsFrontEqual As Boolean = False
    Private _IsBottomEqual As Boolean = False

    ''' <summary>
    ''' Die Breite des Arbeitsbereichesdefiniert durch die Maßkette w1-pr
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Width() As Double
        Get
            Width = _Width
        End Get
    End Property

    ''' <summary>
    ''' Die Länge des Arbeitsbereichesdefiniert durch die Maßkette h1-pr
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Length() As Double
        Get
            Length = _Length
        End Get
    End Property
    ''' <summary>
    '''Die Höhe des Arbeitsbereiches als Winkel definiert
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Height() As Double
        Get
            Height = _Height
        End Get
    End Property

    ''' <summary>
    ''' Leaves all offsets at 0 and all flags False, and does not touch AS_ModelSpace.Entities, so
    ''' it can run before the entity entry exists.
    ''' </summary>
    Public Sub New(ByVal pID As Integer)
        ID = pID
        Koordinaten = New AS_CoordinatenSystem
        BoundingBox = New AS_BoundingBox
        BoundingBeam = New AS_BoundingBeam
        _Length = 0.0
        _Width = 0.0
        _Height = 0.0
    End Sub


    ''' <summary>
    ''' AS_ModelSpace.Entities(pID) must already exist, because it is marked as a Workspace and
    ''' undeleted first. Length, width and height come from the separate parameters;
    ''' pOffsets.Length, Width and Height are not read here.
    ''' </summary>
    Public Sub New(ByVal pID As Integer, ByVal pKoordinaten As AS_CoordinatenSystem, ByVal pLength As Double, ByVal pWidth As Double, ByVal pHeight As Double, _
                   ByRef pOffsets As AS_Panel.AS_ExportOffsets, ByRef pProp As AS_Panel.AS_ExportObjectProperties, ByVal pDescription As String)
        ID = pID
        AS_ModelSpace.Entities(ID).EntityTyp = AS_ModelSpace.AS_EntityType.Workspace
        AS_ModelSpace.Entities(pID).IsDeleted = False
        SetPropertiesEx(pProp, pDescription)


        'Bei ARB-Objekten sind alle Koordinaten in Prozent angegeben, um die Breite, Länge und Höhe zu berechnen
        'muss hier der Maßstab bekannt sein und kann daher nicht direkt in der Klasse selber erfolgen
        Koordinaten = pKoordinaten
        BoundingBox = New AS_BoundingBox
        BoundingBeam = New AS_BoundingBeam
        _Length = pLength
        _Width = pWidth
        _Height = pHeight
        _Top1 = pOffsets.Top1
        _Top2 = pOffsets.Top2
        _Bottom1 = pOffsets.Bottom1
        _Bottom2 = pOffsets.Bottom2
        _Left1 = pOffsets.Left1
        _Left2 = pOffsets.Left2
        _Right1 = pOffsets.Right1
        _Right2 = pOffsets.Right2
        _Front1 = pOffsets.Front1
        _Front2 = pOffsets.Front2
        _Back1 = pOffsets.Back1
        _Back2 = pOffsets.Back2
        _WithMiddleLength = pOffsets.WithMiddleLength
        _WithMiddleWidth = pOffsets.WithMiddleWidth
        _WithMiddleHeight = pOffsets.WithMiddleHeight
        _IsAllEqual = pOffsets.IsAllEqual
        _IsRightEqual = pOffsets.IsRightEqual
        _IsFrontEqual = pOffsets.IsFrontEqual
        _IsBottomEqual = pOffsets.IsBottomEqual
    End Sub

    ''' <summary>
    ''' Returns False and leaves pKoordinaten unchanged when no coordinate system is set; otherwise
    ''' fills it from Koordinaten.GetKoordinaten and returns True.
    ''' </summary>
    Public Function GetKoordinaten(ByRef pKoordinaten As AS_Panel.AS_ExportKoordinatenSystem) As Boolean
        If Not Koordinaten Is Nothing Then
            pKoordinaten = Koordinaten.GetKoordinaten
            GetKoordinaten = True
        Else
            GetKoordinaten = False
        End If
    End Function

    Public Sub SetKoordinaten(ByVal pKoordinaten As AS_CoordinatenSystem)
        Koordinaten = pKoordinaten
    End Sub

    Public Sub GetDrawProperties(ByRef pProp As AS_Panel.AS_ExportObjectProperties, ByRef pDescription As String)
        GetPropertiesEx(pProp, pDescription)
    End Sub
    Public Sub SetDrawProperties(ByRef pProp As AS_Panel.AS_ExportObjectProperties, ByRef pDescription As String)
        SetPropertiesEx(pProp, pDescription)
    End Sub
    ''' <summary>
    ''' Partial update: any numeric field of -1000 or less means "keep the current value". For
    ''' example, Length = -1000 keeps _Length, while Length = -999.5 replaces it. Values at or below
    ''' -1000 can therefore never be stored through this method.
    ''' </summary>
    Public Sub SetOffsets(ByRef pOffsets As AS_Panel.AS_ExportOffsets)
        If pOffsets.Length > -1000 Then _Length = pOffsets.Length
        If pOffsets.Width > -1000 Then _Width = pOffsets.Width
        If pOffsets.Height > -1000 Then _Height = pOffsets.Height
        If pOffsets.Top1 > -1000 Then _Top1 = pOffsets.Top1
        If pOffsets.Top2 > -1000 Then _Top2 = pOffsets.Top2
        If pOffsets.Bottom1 > -1000 Then _Bottom1 = pOffsets.Bottom1
        If pOffsets.Bottom2 > -1000 Then _Bottom2 = pOffsets.Bottom2
        If pOffsets.Left1 > -1000 Then _Left1 = pOffsets.Left1
        If pOffsets.Left2 > -1000 Then _Left2 = pOffsets.Left2
        If pOffsets.Right1 > -1000 Then _Right1 = pOffsets.Right1
        If pOffsets.Right2 > -1000 Then _Right2 = pOffsets.Right2
        If pOffsets.Front1 > -1000 Then _Front1 = pOffsets.Front1
        If pOffsets.Front2 > -1000 Then _Front2 = pOffsets.Front2
        If pOffsets.Back1 > -1000 Then _Back1 = pOffsets.Back1
        If pOffsets.Back2 > -1000 Then _Back2 = pOffsets.Back2
        ' Booleans have no sentinel value, so each flag is copied only when its matching _Changed
        ' field is True.
        If pOffsets.WithMiddleLength_Changed Then _WithMiddleLength = pOffsets.WithMiddleLength
        If pOffsets.WithMiddleWidth_Changed Then _WithMiddleWidth = pOffsets.WithMiddleWidth
        If pOffsets.WithMiddleHeight_Changed Then _WithMiddleHeight = pOffsets.WithMiddleHeight
        If pOffsets.IsAllEqual_Changed Then _IsAllEqual = pOffsets.IsAllEqual
        If pOffsets.IsRightEqual_Changed Then _IsRightEqual = pOffsets.IsRightEqual
        If pOffsets.IsFrontEqual_Changed Then _IsFrontEqual = pOffsets.IsFrontEqual
        If pOffsets.IsBottomEqual_Changed Then _IsBottomEqual = pOffsets.IsBottomEqual
    End Sub

    ''' <summary>
    ''' Writes a full snapshot but no _Changed fields, so those keep whatever the caller already had
    ''' in pOffsets.
    ''' </summary>
    Public Sub GetOffsets(ByRef pOffsets As AS_Panel.AS_ExportOffsets)
        pOffsets.Length = _Length
        pOffsets.Width = _Width
        pOffsets.Height = _Height
        pOffsets.Top1 = _Top1
        pOffsets.Top2 = _Top2
        pOffsets.Bottom1 = _Bottom1
        pOffsets.Bottom2 = _Bottom2
        pOffsets.Left1 = _Left1
        pOffsets.Left2 = _Left2
        pOffsets.Right1 = _Right1
        pOffsets.Right2 = _Right2
        pOffsets.Front1 = _Front1
        pOffsets.Front2 = _Front2
        pOffsets.Back1 = _Back1
        pOffsets.Back2 = _Back2
        pOffsets.WithMiddleLength = _WithMiddleLength
        pOffsets.WithMiddleWidth = _WithMiddleWidth
        pOffsets.WithMiddleHeight = _WithMiddleHeight
        pOffsets.IsAllEqual = _IsAllEqual
        pOffsets.IsRightEqual = _IsRightEqual
        pOffsets.IsFrontEqual = _IsFrontEqual
        pOffsets.IsBottomEqual = _IsBottomEqual
    End Sub

    ''' <summary>
    ''' Reads the six-record layout that GetAS_Data writes. pCapacity is the number of usable
    ''' records. With fewer than 6 it returns False, after Description has been set but before
    ''' anything else changes.
    ''' </summary>
    Public Function SetAS_Data(ByVal pDescription As String, ByRef pData() As AS_Panel.AS_ExportData, ByVal pCapacity As Integer) As Boolean
        Description = pDescription
        If pCapacity < 6 Then Return False 'Datensatz ist zu klein

        Koordinaten.Origin.X = pData(0).w1_sp
        Koordinaten.Origin.Y = pData(0).h1_sp
        Koordinaten.Origin.Z = pData(0).t1_sp
        Koordinaten.VektorX.X = pData(0).w2_sp
        Koordinaten.VektorX.Y = pData(0).h2_sp
        Koordinaten.VektorX.Z = pData(0).t2_sp
        ' Overwritten below from record 4, so record 4's wnkl_sp wins when the two differ.
        _Height = pData(0).wnkl_sp
        ' Display settings go to the shared entity entry, not to this object, so Entities(ID) must
        ' exist.
        AS_ModelSpace.Entities(ID).IsVisible = (pData(0).sicht_sp <> 0)
        AS_ModelSpace.Entities(ID).LineWidth = pData(0).nr1_spnr_sp
        AS_ModelSpace.Entities(ID).LineQbColor = pData(0).layer_sp
        PosNr = pData(0).st_art_sp
        AS_ModelSpace.Entities(ID).Geschoss = pData(0).farb_sp

        Koordinaten.VektorY.X = pData(1).w1_sp
        Koordinaten.VektorY.Y = pData(1).h1_sp
        Koordinaten.VektorY.Z = pData(1).t1_sp
        Koordinaten.VektorZ.X = pData(1).w2_sp
        Koordinaten.VektorZ.Y = pData(1).h2_sp
        Koordinaten.VektorZ.Z = pData(1).t2_sp

        IsVisDim = (pData(1).sicht_sp <> 0)
        IsVisDim2 = (pData(1).nr1_spnr_sp <> 0)
        IsVisPosNr = (pData(1).layer_sp <> 0)
        BaugruppeNr = pData(1).st_art_sp
        AS_ModelSpace.Entities(ID).Layer = pData(1).farb_sp

        IsVisBaugruppeNr = (pData(2).sicht_sp <> 0)
        TextureIndex = pData(2).nr11_sp

        ' Record 3 holds the base sizes and the top and bottom pairs, with _Left2 in its wnkl_sp,
        ' while _Left1 sits alone in record 5. Any layout change must be mirrored in GetAS_Data.
        _Length = pData(3).w1_sp
        _Width = pData(3).h1_sp
        _Top1 = pData(3).t1_sp
        _Top2 = pData(3).w2_sp
        _Bottom1 = pData(3).h2_sp
        _Bottom2 = pData(3).t2_sp
        _Left2 = pData(3).wnkl_sp
        ' Only exactly 1 sets a middle flag; 0, -1 or any other value gives False. This matches
        ' the 1/0 that GetAS_Data writes.
        If pData(3).st_art_sp = 1 Then
            _WithMiddleLength = True
        Else
            _WithMiddleLength = False
        End If
        If pData(3).nr1_spnr_sp = 1 Then
            _WithMiddleWidth = True
        Else
            _WithMiddleWidth = False
        End If
        If pData(3).layer_sp = 1 Then
            _WithMiddleHeight = True
        Else
            _WithMiddleHeight = False
        End If

        _Right1 = pData(4).w1_sp
        _Right2 = pData(4).h1_sp
        _Front1 = pData(4).t1_sp
        _Front2 = pData(4).w2_sp
        _Back1 = pData(4).h2_sp
        _Back2 = pData(4).t2_sp
        _Height = pData(4).wnkl_sp
        ' Record 4 flags go through Mathe.ConvertToBool, paired with Mathe.ConvertBoolToInt in
        ' GetAS_Data. Records 0 to 3 use direct comparisons instead.
        _IsAllEqual = Mathe.ConvertToBool(pData(4).sicht_sp)
        _IsRightEqual = Mathe.ConvertToBool(pData(4).nr1_spnr_sp)
        _IsFrontEqual = Mathe.ConvertToBool(pData(4).layer_sp)
        _IsBottomEqual = Mathe.ConvertToBool(pData(4).st_art_sp)

        _Left1 = pData(5).w1_sp

        Return True 'Berechnung durchgeführt

    End Function

   
    ''' <summary>
    ''' ReDim pData(6) creates seven elements, 0 to 6: records 0 to 5 are filled and element 6 keeps
    ''' default values. Only records 0 to 2 receive kenn_sp markers 1, 2 and 3; records 3 to 5 keep
    ''' the default from ReDim.
    ''' </summary>
    Public Function GetAS_Data(ByRef pDescription As String, ByRef pData() As AS_Panel.AS_ExportData)
        pDescription = Description
        Dim DataCount = 6
        ReDim pData(DataCount)

        pData(0).kenn_sp = 1
        pData(0).w1_sp = Koordinaten.Origin.X
        pData(0).h1_sp = Koordinaten.Origin.Y
        pData(0).t1_sp = Koordinaten.Origin.Z
        pData(0).w2_sp = Koordinaten.VektorX.X
        pData(0).h2_sp = Koordinaten.VektorX.Y
        pData(0).t2_sp = Koordinaten.VektorX.Z
        ' _Height is written to both record 0 and record 4; SetAS_Data ends up keeping the record
        ' 4 copy.
        pData(0).wnkl_sp = _Height
        ' Booleans are assigned to fields that SetAS_Data compares with 0, so any nonzero stored
        ' value restores True.
        pData(0).sicht_sp = AS_ModelSpace.Entities(ID).IsVisible
        pData(0).nr1_spnr_sp = AS_ModelSpace.Entities(ID).LineWidth
        pData(0).layer_sp = AS_ModelSpace.Entities(ID).LineQbColor
        pData(0).st_art_sp = PosNr
        pData(0).farb_sp = AS_ModelSpace.Entities(ID).Geschoss

        pData(1).kenn_sp = 2
        pData(1).w1_sp = Koordinaten.VektorY.X
        pData(1).h1_sp = Koordinaten.VektorY.Y
        pData(1).t1_sp = Koordinaten.VektorY.Z
        pData(1).w2_sp = Koordinaten.VektorZ.X
        pData(1).h2_sp = Koordinaten.VektorZ.Y
        pData(1).t2_sp = Koordinaten.VektorZ.Z
        pData(1).sicht_sp = IsVisDim
        pData(1).nr1_spnr_sp = IsVisDim2
        pData(1).layer_sp = IsVisPosNr
        pData(1).st_art_sp = BaugruppeNr
        pData(1).farb_sp = AS_ModelSpace.Entities(ID).Layer

        pData(2).kenn_sp = 3
        pData(2).sicht_sp = IsVisBaugruppeNr
        pData(2).nr11_sp = TextureIndex

        pData(3).w1_sp = _Length
        pData(3).h1_sp = _Width
        pData(3).t1_sp = _Top1
        pData(3).w2_sp = _Top2
        pData(3).h2_sp = _Bottom1
        pData(3).t2_sp = _Bottom2
        pData(3).wnkl_sp = _Left2
        If _WithMiddleLength = True Then
            pData(3).st_art_sp = 1
        Else
            pData(3).st_art_sp = 0
        End If
        If _WithMiddleWidth = True Then
            pData(3).nr1_spnr_sp = 1
        Else
            pData(3).nr1_spnr_sp = 0
        End If
        If _WithMiddleHeight = True Then
            pData(3).layer_sp = 1
        Else
            pData(3).layer_sp = 0
        End If

        pData(4).w1_sp = _Right1
        pData(4).h1_sp = _Right2
        pData(4).t1_sp = _Front1
        pData(4).w2_sp = _Front2
        pData(4).h2_sp = _Back1
        pData(4).t2_sp = _Back2
        pData(4).wnkl_sp = _Height
        pData(4).sicht_sp = Mathe.ConvertBoolToInt(_IsAllEqual)
        pData(4).nr1_spnr_sp = Mathe.ConvertBoolToInt(_IsRightEqual)
        pData(4).layer_sp = Mathe.ConvertBoolToInt(_IsFrontEqual)
        pData(4).st_art_sp = Mathe.ConvertBoolToInt(_IsBottomEqual)

        pData(5).w1_sp = _Left1

        Return True
    End Function
    ''' <summary>
    ''' Returns rectangles in pData, with pDataCount set to the number filled, and always returns
    ''' True. Each rectangle is given by a centre, two in-plane unit directions and two extents in
    ''' local coordinates, then mapped to world space through Koordinaten.
    ''' </summary>
    Public Function GetOpenGlLines(ByRef pData() As AS_Panel.AS_ExportRechteck3D, ByRef pDataCount As Integer) As Boolean

        Dim LinePosX As Double = 0
        Dim LinePosY As Double = 0
        Dim LinePosZ As Double = 0
        Dim DimCount As Integer = -1
        Dim DimX, DimY, DimZ As Double
        Dim DeltaDx, DeltaDy, DeltaDz As Double
        Dim DZ_ex, DZ_ey, DZ_ez As Double
        Dim DimLength, DimWidth As Double
        Dim CalcOk As Boolean
        Dim CalcKenn As Byte
        Dim L0, B0, H0, v1, r1, r2, unt, unt1 As Double

        Dim i As Integer
        ' 18 covers the 6 outer faces and 12 offset planes, and each middle flag adds one. The
        ' array is sized for the worst case; for example, no offsets and no flags fill 6 entries
        ' of 18, and the rest stay at defaults.
        Dim DimSum As Integer = 18
        CalcOk = False

        DimX = 0.0
        DimY = 0.0
        DimZ = 0.0
        DeltaDx = 0.0
        DeltaDy = 0.0
        DeltaDz = 0.0
        DZ_ex = 0.0
        DZ_ey = 0.0
        DZ_ez = 0.0
        DimLength = 0.0
        DimWidth = 0.0
        CalcKenn = 0

        ' Effective offsets per side, starting from the stored pairs and then replaced by the
        ' equality flags. L0/B0 are bottom, H0/v1 front, r1/r2 left, unt/unt1 right; top and back
        ' use the fields directly.
        L0 = _Bottom1
        B0 = _Bottom2
        H0 = _Front1
        v1 = _Front2
        r1 = _Left1
        r2 = _Left2
        unt = _Right1
        unt1 = _Right2
        If _IsAllEqual = True Then
            H0 = _Back1
            v1 = _Back2
            r1 = _Back1
            r2 = _Back2
            unt = _Back1
            unt1 = _Back2
        Else
            If _IsRightEqual = True Then
                unt = r1
                unt1 = r2
            End If
            If _IsFrontEqual = True Then
                H0 = _Back1
                v1 = _Back2
            End If
        End If
        ' Applied even when _IsAllEqual is set. It changes only the second bottom offset; the
        ' first stays _Bottom1.
        If _IsBottomEqual = True Then
            B0 = _Top2
        End If
        If _WithMiddleLength Then DimSum += 1
        If _WithMiddleWidth Then DimSum += 1
        If _WithMiddleHeight Then DimSum += 1

        ReDim pData(DimSum - 1)
        DimCount = -1
        ' Cases 0, 3, 6, 9, 12 and 15 are the outer faces and always produce a rectangle. Each
        ' face is followed by two offset planes, skipped when their offset is within
        ' AS_Static.IdentischToleranz of zero. Cases 18 to 20 depend on the middle flags.
        For i = 0 To 20
            CalcOk = True
            Select Case i
                Case 0
                    ' Face codes 10 to 60 gain 1 when that side's first offset is nonzero. Offset
                    ' planes get the face code or face code plus 2, and middle planes get 70, 80
                    ' and 90.
                    CalcKenn = 10
                    If Math.Abs(_Top1) > AS_Static.IdentischToleranz Then CalcKenn += 1
                    DimX = 0.0
                    DimY = 0.0
                    ' Every Z is shifted by _Height/2, which puts the top face at Z = _Height and
                    ' the bottom at Z = 0.
                    DimZ = _Height / 2 + _Height / 2
                    DeltaDx = 1.0 : DeltaDy = 0.0 : DeltaDz = 0.0
                    DZ_ex = 0.0 : DZ_ey = 1.0 : DZ_ez = 0.0
                    DimLength = _Length
                    DimWidth = _Width

                Case 1
                    ' Offset cases set only the centre and reuse the directions and extents from
                    ' the face case just before them, so the case order must not change.
                    CalcKenn = 10
                    If Math.Abs(_Top1) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = 0.0
                    DimY = 0.0
                    ' Example: _Height = 500 and _Top1 = 100 place this plane at Z = 400.
                    DimZ = _Height / 2 - _Top1 + _Height / 2
                Case 2
                    CalcKenn = 12
                    If Math.Abs(_Top2) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = 0.0
                    DimY = 0.0
                    DimZ = _Height / 2 - _Top1 - _Top2 + _Height / 2
                Case 3
                    CalcKenn = 20
                    If Math.Abs(L0) > AS_Static.IdentischToleranz Then CalcKenn = 21
                    DimX = 0.0
                    DimY = 0.0
                    DimZ = -_Height / 2 + _Height / 2
                    DeltaDx = 1.0 : DeltaDy = 0.0 : DeltaDz = 0.0
                    DZ_ex = 0.0 : DZ_ey = 1.0 : DZ_ez = 0.0
                    DimLength = _Length
                    DimWidth = _Width
                Case 4
                    CalcKenn = 20
                    If Math.Abs(L0) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = 0.0
                    DimY = 0.0
                    ' Bottom planes rise from Z = 0: L0 = 50 and B0 = 30 place them at Z = 50 and
                    ' Z = 80.
                    DimZ = -_Height / 2 + L0 + _Height / 2

                Case 5
                    CalcKenn = 22
                    If Math.Abs(B0) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = 0.0
                    DimY = 0.0
                    DimZ = -_Height / 2 + L0 + B0 + _Height / 2

                Case 6
                    CalcKenn = 30
                    If Math.Abs(unt) > AS_Static.IdentischToleranz Then CalcKenn = 31
                    ' The unt/unt1 face is the plane Y = -_Width/2, spanning length along X and
                    ' height along Z; its offsets move toward +Y.
                    DimX = 0.0 : DimY = -_Width / 2 : DimZ = 0.0 + _Height / 2

                    DeltaDx = 1.0 : DeltaDy = 0.0 : DeltaDz = 0.0
                    DZ_ex = 0.0 : DZ_ey = 0.0 : DZ_ez = 1.0
                    DimLength = _Length
                    DimWidth = _Height

                Case 7
                    CalcKenn = 30
                    If Math.Abs(unt) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = 0.0 : DimY = -_Width / 2 + unt : DimZ = 0.0 + _Height / 2

                Case 8
                    CalcKenn = 32
                    If Math.Abs(unt1) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = 0.0 : DimY = -_Width / 2 + unt + unt1 : DimZ = 0.0 + _Height / 2

                Case 9
                    CalcKenn = 40
                    If Math.Abs(r1) > AS_Static.IdentischToleranz Then CalcKenn = 41
                    ' The r1/r2 face is the opposite plane Y = +_Width/2; its offsets move toward
                    ' -Y.
                    DimX = 0.0 : DimY = _Width / 2 : DimZ = 0.0 + _Height / 2
                    DeltaDx = 1.0 : DeltaDy = 0.0 : DeltaDz = 0.0
                    DZ_ex = 0.0 : DZ_ey = 0.0 : DZ_ez = 1.0
                    DimLength = _Length
                    DimWidth = _Height
                Case 10
                    CalcKenn = 40
                    If Math.Abs(r1) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = 0.0
                    DimY = _Width / 2 - r1 : DimZ = 0.0 + _Height / 2

                Case 11
                    CalcKenn = 42
                    If Math.Abs(r2) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = 0.0
                    DimY = _Width / 2 - r1 - r2 : DimZ = 0.0 + _Height / 2

                Case 12
                    CalcKenn = 50
                    If Math.Abs(H0) > AS_Static.IdentischToleranz Then CalcKenn = 51
                    ' The H0/v1 face is the plane X = -_Length/2, spanning width along Y and
                    ' height along Z; its offsets move toward +X.
                    DimX = -_Length / 2
                    DimY = 0.0
                    DimZ = 0.0 + _Height / 2
                    DeltaDx = 0.0 : DeltaDy = 1.0 : DeltaDz = 0.0
                    DZ_ex = 0.0 : DZ_ey = 0.0 : DZ_ez = 1.0
                    DimLength = _Width
                    DimWidth = _Height

                Case 13
                    CalcKenn = 50
                    If Math.Abs(H0) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = -_Length / 2 + H0 : DimY = 0.0 : DimZ = 0.0 + _Height / 2

                Case 14
                    CalcKenn = 52
                    If Math.Abs(v1) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = -_Length / 2 + H0 + v1
                    DimY = 0.0
                    DimZ = 0.0 + _Height / 2

                Case 15
                    CalcKenn = 60
                    ' The face at X = +_Length/2 always uses the stored _Back1/_Back2, because the
                    ' equality flags only copy that pair onto other sides.
                    If Math.Abs(_Back1) > AS_Static.IdentischToleranz Then CalcKenn = 61
                    DimX = _Length / 2
                    DimY = 0.0
                    DimZ = 0.0 + _Height / 2
                    DeltaDx = 0.0 : DeltaDy = 1.0 : DeltaDz = 0.0
                    DZ_ex = 0.0 : DZ_ey = 0.0 : DZ_ez = 1.0
                    DimLength = _Width
                    DimWidth = _Height

                Case 16
                    CalcKenn = 60
                    If Math.Abs(_Back1) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = _Length / 2 - _Back1
                    DimY = 0.0
                    DimZ = 0.0 + _Height / 2

                Case 17
                    CalcKenn = 62
                    If Math.Abs(_Back2) < AS_Static.IdentischToleranz Then CalcOk = False
                    DimX = _Length / 2 - _Back1 - _Back2
                    DimY = 0.0
                    DimZ = 0.0 + _Height / 2

                Case 18
                    ' Case 18 is the plane X = 0 across width and height, case 19 the plane Y = 0
                    ' across length and height, and case 20 the plane Z = _Height/2 across length
                    ' and width.
                    If _WithMiddleWidth Then
                        CalcKenn = 70
                        DimX = 0.0
                        DimY = 0.0
                        DimZ = 0.0 + _Height / 2
                        DeltaDx = 0.0 : DeltaDy = 1.0 : DeltaDz = 0.0
                        DZ_ex = 0.0 : DZ_ey = 0.0 : DZ_ez = 1.0
                        DimLength = _Width
                        DimWidth = _Height
                    Else
                        CalcOk = False
                    End If
                Case 19
                    If _WithMiddleLength Then

                        CalcKenn = 80
                        DimX = 0.0
                        DimY = 0.0
                        DimZ = 0.0 + _Height / 2
                        DeltaDx = 1.0 : DeltaDy = 0.0 : DeltaDz = 0.0
                        DZ_ex = 0.0 : DZ_ey = 0.0 : DZ_ez = 1.0
                        DimLength = _Length
                        DimWidth = _Height

                    Else
                        CalcOk = False
                    End If
                Case 20
                    If _WithMiddleHeight Then

                        CalcKenn = 90
                        DimX = 0.0
                        DimY = 0.0
                        DimZ = 0.0 + _Height / 2
                        DeltaDx = 1.0 : DeltaDy = 0.0 : DeltaDz = 0.0
                        DZ_ex = 0.0 : DZ_ey = 1.0 : DZ_ez = 0.0
                        DimLength = _Length
                        DimWidth = _Width

                    Else
                        CalcOk = False
                    End If

            End Select

            If CalcOk = True Then

                DimCount += 1
                pData(DimCount).Kenn = CalcKenn

                ' P0 lies at minus half the extent along both directions, P1 flips the first sign,
                ' P2 both, and P3 only the second, so the corners run around the rectangle in
                ' order. Example: case 0 with Length 2000, Width 1000, Height 500 gives P0
                ' (-1000,-500,500), P1 (1000,-500,500), P2 (1000,500,500), P3 (-1000,500,500).
                LinePosX = DimX - DimLength / 2 * DeltaDx - DimWidth / 2 * DZ_ex
                LinePosY = DimY - DimLength / 2 * DeltaDy - DimWidth / 2 * DZ_ey
                LinePosZ = DimZ - DimLength / 2 * DeltaDz - DimWidth / 2 * DZ_ez
                ' World point = Origin + x·VektorX + y·VektorY + z·VektorZ, per component; with
                ' Origin zero and unit axes it equals the local point.
                pData(DimCount).P0X = Koordinaten.Origin.X + LinePosX * Koordinaten.VektorX.X + LinePosY * Koordinaten.VektorY.X + LinePosZ * Koordinaten.VektorZ.X
                pData(DimCount).P0Y = Koordinaten.Origin.Y + LinePosX * Koordinaten.VektorX.Y + LinePosY * Koordinaten.VektorY.Y + LinePosZ * Koordinaten.VektorZ.Y
                pData(DimCount).P0Z = Koordinaten.Origin.Z + LinePosX * Koordinaten.VektorX.Z + LinePosY * Koordinaten.VektorY.Z + LinePosZ * Koordinaten.VektorZ.Z
                LinePosX = DimX + DimLength / 2 * DeltaDx - DimWidth / 2 * DZ_ex
                LinePosY = DimY + DimLength / 2 * DeltaDy - DimWidth / 2 * DZ_ey
                LinePosZ = DimZ + DimLength / 2 * DeltaDz - DimWidth / 2 * DZ_ez
                pData(DimCount).P1X = Koordinaten.Origin.X + LinePosX * Koordinaten.VektorX.X + LinePosY * Koordinaten.VektorY.X + LinePosZ * Koordinaten.VektorZ.X
                pData(DimCount).P1Y = Koordinaten.Origin.Y + LinePosX * Koordinaten.VektorX.Y + LinePosY * Koordinaten.VektorY.Y + LinePosZ * Koordinaten.VektorZ.Y
                pData(DimCount).P1Z = Koordinaten.Origin.Z + LinePosX * Koordinaten.VektorX.Z + LinePosY * Koordinaten.VektorY.Z + LinePosZ * Koordinaten.VektorZ.Z
                LinePosX = DimX + DimLength / 2 * DeltaDx + DimWidth / 2 * DZ_ex
                LinePosY = DimY + DimLength / 2 * DeltaDy + DimWidth / 2 * DZ_ey
                LinePosZ = DimZ + DimLength / 2 * DeltaDz + DimWidth / 2 * DZ_ez
                pData(DimCount).P2X = Koordinaten.Origin.X + LinePosX * Koordinaten.VektorX.X + LinePosY * Koordinaten.VektorY.X + LinePosZ * Koordinaten.VektorZ.X
                pData(DimCount).P2Y = Koordinaten.Origin.Y + LinePosX * Koordinaten.VektorX.Y + LinePosY * Koordinaten.VektorY.Y + LinePosZ * Koordinaten.VektorZ.Y
                pData(DimCount).P2Z = Koordinaten.Origin.Z + LinePosX * Koordinaten.VektorX.Z + LinePosY * Koordinaten.VektorY.Z + LinePosZ * Koordinaten.VektorZ.Z
                LinePosX = DimX - DimLength / 2 * DeltaDx + DimWidth / 2 * DZ_ex
                LinePosY = DimY - DimLength / 2 * DeltaDy + DimWidth / 2 * DZ_ey
                LinePosZ = DimZ - DimLength / 2 * DeltaDz + DimWidth / 2 * DZ_ez
                pData(DimCount).P3X = Koordinaten.Origin.X + LinePosX * Koordinaten.VektorX.X + LinePosY * Koordinaten.VektorY.X + LinePosZ * Koordinaten.VektorZ.X
                pData(DimCount).P3Y = Koordinaten.Origin.Y + LinePosX * Koordinaten.VektorX.Y + LinePosY * Koordinaten.VektorY.Y + LinePosZ * Koordinaten.VektorZ.Y
                pData(DimCount).P3Z = Koordinaten.Origin.Z + LinePosX * Koordinaten.VektorX.Z + LinePosY * Koordinaten.VektorY.Z + LinePosZ * Koordinaten.VektorZ.Z

            End If
        Next

        ' DimCount is the last index written and starts at -1, so adding 1 gives the number of
        ' filled entries.
        pDataCount = DimCount + 1

        Return True
    End Function

End Class
