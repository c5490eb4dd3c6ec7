' Loads a drawing from a file of fixed 60-byte records and rebuilds the model space from it. The
' file is read in two passes. The first pass validates a header record and copies every body
' record into a 1-based array of AS_Panel.AS_SaveData. The second pass walks that array by each
' record's Kenn code and creates polylines, circles, lines and plates through
' ModelSpace.AddEntity. Before each entity is built, the shared
' AS_FunktionsManger.GraphicProperties is filled with that record's attributes. When the walk is
' done the model is updated, zoomed to fit, and the three ByRef flags tell the caller to refresh.
#Region "Imports"

Imports Tao.OpenGl

#End Region ' Imports

Partial Public Class AS_DrawEngine

#Region "Properties"

#End Region ' Properties

#Region "File Menu"


#Region "Open and Save File Zim"


    'Update 4 Kapitel Update von Zim Datei
    Public Function FileOpenZim(ByVal strFilename As String, ByRef pUpdateControls As Boolean, ByRef pUpdatePosition As Boolean, ByRef pUpdateDisplay As Boolean) As Boolean

        ' The flags are cleared first so that the caller sees all three as False if the header is
        ' rejected and the method returns early.
        pUpdateControls = False
        pUpdatePosition = False
        pUpdateDisplay = False

        Dim FilePos As Integer

        '60 Byte lesen AS_Panel.vb -> mAS_SaveData(
        Const F60 As Integer = 60
        ' One buffer is reused for every record, and each Read overwrites all 60 bytes.
        Dim Temp60(F60 - 1) As Byte

        ' The array stays Nothing until record 0 supplies the body count. If the file holds no
        ' whole record, it is never allocated, and the drawing loop below never indexes it.
        Dim F1Copy() As AS_Panel.AS_SaveData = Nothing


        ' von Panel 2
        Dim idxF1 As Integer = 0
        ' Holds the Int32 at offset 28 of record 0. The records before position IndexKap1_Copy + 3
        ' count as header, so a value of 2 makes records 0 to 4 header records.
        Dim IndexKap1_Copy As Integer
        Dim F1_KapitelMax As Integer

        Dim Start As Single

        Dim Dim1 As Single
        Dim Dim2 As Single
        Dim Dim3 As Single
        Dim Dim4 As Single
        Dim Dim5 As Single
        Dim Dim6 As Single

        Dim numAnzStueck1 As Integer
        Dim numBaugruppen_Nr1 As Integer
        Dim numPosNr As Integer
        Dim numOriginNr As Integer
        Dim numFarbe_1_8 As Integer
        Dim numLayer As Integer 'EbeneNr > 10; Gruppennummer < 256
        Dim numVisible As Integer
        Dim numSt_art As Integer

        Start = 0
        Dim DimX As Single = 0
        Dim DimY As Single = 0
        Dim Dimz As Single = 0
        Dim Dim4_X As Single = 0
        Dim Dim4_Y As Single = 0
        Dim Dim4_Z As Single = 0

        numAnzStueck1 = 0
        numBaugruppen_Nr1 = 0
        numFarbe_1_8 = 0
        numSt_art = 0
        numPosNr = 0
        numOriginNr = 0
        numLayer = 0
        numVisible = 0

        ' The record count uses integer division, so trailing bytes that do not fill a whole
        ' record are ignored. For example, a 6030-byte file gives 100 records.
        Dim AnzRohr As Integer = CInt(My.Computer.FileSystem.GetFileInfo(strFilename).Length) \ F60

        ' FileShare.ReadWrite lets the file be opened even while another process has it open for
        ' writing. There is no handler here, so errors opening or reading the file reach the
        ' caller, and Using still closes the stream.
        Using IO As New System.IO.FileStream(strFilename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)

            For FilePos = 0 To AnzRohr - 1

                IO.Read(Temp60, 0, F60)

                'Zuweisungen Single lesen
                If FilePos < IndexKap1_Copy + 3 Then
                    ' Header records share the body layout: seven Singles at offsets 0 to 24, then
                    ' eight Int32 values at 28 to 56. Only record 0 drives anything; later header
                    ' records just overwrite these locals.
                    Start = BitConverter.ToSingle(Temp60, 0)
                    Dim1 = -BitConverter.ToSingle(Temp60, 4)
                    Dim2 = BitConverter.ToSingle(Temp60, 8)
                    Dim3 = BitConverter.ToSingle(Temp60, 12)
                    Dim4 = -BitConverter.ToSingle(Temp60, 16)
                    Dim5 = BitConverter.ToSingle(Temp60, 20)
                    Dim6 = BitConverter.ToSingle(Temp60, 24)

                    numAnzStueck1 = BitConverter.ToInt32(Temp60, 28)
                    numBaugruppen_Nr1 = BitConverter.ToInt32(Temp60, 32)
                    numPosNr = BitConverter.ToInt32(Temp60, 36)
                    numOriginNr = BitConverter.ToInt32(Temp60, 40)
                    numFarbe_1_8 = BitConverter.ToInt32(Temp60, 44)
                    numLayer = BitConverter.ToInt32(Temp60, 48)
                    numVisible = BitConverter.ToInt32(Temp60, 52)
                    numSt_art = BitConverter.ToInt32(Temp60, 56)

                    Select Case FilePos
                        Case 0

                            ' -Start is the body count and must lie between 0 and the record
                            ' total. A NaN or out-of-range value returns False before ModelSpace
                            ' is touched, so the current model survives a rejected file.
                            If Single.IsNaN(Start) OrElse -Start < 0 OrElse -Start > AnzRohr Then
                                Return False
                            End If

                            ' CInt rounds to the nearest integer rather than truncating, so a
                            ' Start of -99.6 gives 100 entries.
                            F1_KapitelMax = CInt(-Start)

                            IndexKap1_Copy = numAnzStueck1

                            ' The array is sized 0 to F1_KapitelMax, but idxF1 is incremented
                            ' before each write, so bodies fill entries 1 and up and entry 0 keeps
                            ' default values. Entries the file does not reach also keep zeros.
                            ReDim F1Copy(F1_KapitelMax)

                    End Select

                Else
                    ' Once the declared count is filled, any further records in the file are read
                    ' but discarded.
                    If idxF1 < F1_KapitelMax Then

                        'Zuweisungen Integer lesen
                        idxF1 = idxF1 + 1

                        ' The body field mapping follows the same 60-byte layout as the header: X1
                        ' to Z2 and Wnkl are the seven Singles, and Nr11 through St_art are the
                        ' eight Int32 values.
                        F1Copy(idxF1).X1 = BitConverter.ToSingle(Temp60, 0)
                        F1Copy(idxF1).Y1 = BitConverter.ToSingle(Temp60, 4)
                        F1Copy(idxF1).Z1 = BitConverter.ToSingle(Temp60, 8)
                        F1Copy(idxF1).X2 = BitConverter.ToSingle(Temp60, 12)
                        F1Copy(idxF1).Y2 = BitConverter.ToSingle(Temp60, 16)
                        F1Copy(idxF1).Z2 = BitConverter.ToSingle(Temp60, 20)
                        F1Copy(idxF1).Wnkl = BitConverter.ToSingle(Temp60, 24)
                        F1Copy(idxF1).Nr11 = BitConverter.ToInt32(Temp60, 28)

                        F1Copy(idxF1).Kenn = BitConverter.ToInt32(Temp60, 32)
                        F1Copy(idxF1).Nr1_spnr = BitConverter.ToInt32(Temp60, 36)
                        F1Copy(idxF1).Vorig = BitConverter.ToInt32(Temp60, 40)
                        F1Copy(idxF1).Farb = BitConverter.ToInt32(Temp60, 44)
                        F1Copy(idxF1).Layer = BitConverter.ToInt32(Temp60, 48)
                        F1Copy(idxF1).Sicht = BitConverter.ToInt32(Temp60, 52)
                        F1Copy(idxF1).St_art = BitConverter.ToInt32(Temp60, 56)

                    End If

                End If
            Next

        End Using

        Dim Flag_NewTop As Boolean = False
        Dim Flag_NewSegm As Boolean = False
        Dim Flag_StartSegment As Boolean = False ' Start Koorinatensystem

        ' Nothing below resets this flag, so every "Flag_StartSegment = False" argument evaluates
        ' to False, and UpdateModel at the end receives True.
        Flag_StartSegment = True

        Dim Vorig_Index As Integer = 0

        'Farben
        Dim ColorNewKomp As Integer = 0

        ' These decoded attributes are recomputed for each drawable record; the starting values
        ' only matter before the first one.
        Dim Breite_Index As Integer = 1
        Dim Symbol_Index As Integer = 1
        Dim Sicht_index As Integer = 1

        'fuer SetPickObject
        Dim Visible_Idex As Boolean = True
        Dim idObjektAnfang As Integer = 0
        Dim Name As String = ""
        Dim IndexVorigAlt As Integer = 0
        Dim End_Pos As Integer = 0

        'Ebene
        ModelSpace.NewBV()
        Flag_NewTop = True 'noch keine Anlage offen

        Dim Anz_Rohr As Integer = 0
        Dim Winkel As Double
        Dim Faktor As Double = 1
        ' A leading triple of Kenn 253, 1, 1 makes the walk start at entry 4, so those three
        ' entries are never drawn.
        If F1_KapitelMax >= 3 AndAlso F1Copy(1).Kenn = 253 AndAlso F1Copy(2).Kenn = 1 AndAlso F1Copy(3).Kenn = 1 Then
            Faktor = 4
        End If

        ' The loop variable is a Double, so each array access converts it with CInt. Neighbours
        ' such as i_FM + 1 are reached the same way.
        For i_FM As Double = Faktor To F1_KapitelMax

            'Kanten

            If F1Copy(CInt(i_FM)).Kenn < 200 Then

                ' A Kenn 145 record is drawn only when at least two entries follow it and the next
                ' one has Kenn 146. The record two places ahead supplies the second edge, so both
                ' are consumed by this one polyline.
                If F1Copy(CInt(i_FM)).Kenn = 145 Then
                    If F1Copy(CInt(i_FM)).Sicht > -3 Then
                        If i_FM <= F1_KapitelMax - 2 Then
                            If F1Copy(CInt(i_FM + 1)).Kenn = 146 Then

                                ' Layer packs three values: thousands give the layer ID, and the
                                ' hundreds digit gives the floor index. St_art packs two: tens
                                ' give the line style and units give the width. For example, Layer
                                ' 3205 gives layer 3 and floor 2, and St_art 47 gives style 4 and
                                ' width 7. Fix truncates toward zero, so St_art -13 gives style -1
                                ' and width -3.
                                Vorig_Index = CInt(Fix(F1Copy(CInt(i_FM)).Layer / 1000))
                                ColorNewKomp = F1Copy(CInt(i_FM)).Farb

                                Symbol_Index = CInt(Fix(F1Copy(CInt(i_FM)).St_art / 10))
                                Breite_Index = CInt(F1Copy(CInt(i_FM)).St_art - (Symbol_Index * 10))
                                Sicht_index = CInt(Fix((F1Copy(CInt(i_FM)).Layer - (Vorig_Index * 1000)) / 100))


                                ' Swaps floor indices 1 and 2 and leaves every other value
                                ' unchanged. The same swap is repeated for circles and lines.
                                If Sicht_index = 1 Then Sicht_index = 2 Else If Sicht_index = 2 Then Sicht_index = 1

                                Dim P0 As New AS_Point2d(0, 0)
                                Dim P1 As New AS_Point2d(0, 0)
                                Dim P2 As New AS_Point2d(0, 0)
                                Dim P3 As New AS_Point2d(0, 0)

                                ' And binds tighter than Or here. The test asks whether the end
                                ' point of this edge meets either end of the 146 record within
                                ' IdentischToleranz. If it does, the edges are taken in stored
                                ' order; otherwise both edges are reversed, so the four corners
                                ' always come out in the same winding.
                                If Math.Abs(F1Copy(CInt(i_FM)).X2 - F1Copy(CInt(i_FM + 1)).X1) < AS_Static.IdentischToleranz And Math.Abs(F1Copy(CInt(i_FM)).Y2 - F1Copy(CInt(i_FM + 1)).Y1) < AS_Static.IdentischToleranz Or Math.Abs(F1Copy(CInt(i_FM)).X2 - F1Copy(CInt(i_FM + 1)).X2) < AS_Static.IdentischToleranz And Math.Abs(F1Copy(CInt(i_FM)).Y2 - F1Copy(CInt(i_FM + 1)).Y2) < AS_Static.IdentischToleranz Then

                                    ' Every Y read from the file is negated before use, flipping
                                    ' the file's Y axis into model space. Circles and lines do the
                                    ' same.
                                    P1 = New AS_Point2d(CDbl(F1Copy(CInt(i_FM)).X1), CDbl(-F1Copy(CInt(i_FM)).Y1))
                                    P3 = New AS_Point2d(CDbl(F1Copy(CInt(i_FM)).X2), CDbl(-F1Copy(CInt(i_FM)).Y2))
                                    P2 = New AS_Point2d(CDbl(F1Copy(CInt(i_FM + 2)).X2), CDbl(-F1Copy(CInt(i_FM + 2)).Y2))
                                    P0 = New AS_Point2d(CDbl(F1Copy(CInt(i_FM + 2)).X1), CDbl(-F1Copy(CInt(i_FM + 2)).Y1))
                                Else
                                    P1 = New AS_Point2d(CDbl(F1Copy(CInt(i_FM)).X2), CDbl(-F1Copy(CInt(i_FM)).Y2))
                                    P3 = New AS_Point2d(CDbl(F1Copy(CInt(i_FM)).X1), CDbl(-F1Copy(CInt(i_FM)).Y1))
                                    P2 = New AS_Point2d(CDbl(F1Copy(CInt(i_FM + 2)).X1), CDbl(-F1Copy(CInt(i_FM + 2)).Y1))
                                    P0 = New AS_Point2d(CDbl(F1Copy(CInt(i_FM + 2)).X2), CDbl(-F1Copy(CInt(i_FM + 2)).Y2))
                                End If
                                ' All entities from this file are placed in the coordinate system
                                ' held in ModelSpace.Ebene(0).
                                Dim CS As AS_CoordinatenSystem = CType(ModelSpace.Ebene(0), AS_CoordinatenSystem)

                                ' The constructors read the shared GraphicProperties, so every
                                ' field must be set before the new object is created. Anything
                                ' left unset would carry over from the previous record.
                                AS_FunktionsManger.GraphicProperties.Geschoss = Sicht_index
                                AS_FunktionsManger.GraphicProperties.LineQbColor = ColorNewKomp
                                AS_FunktionsManger.GraphicProperties.LineWidth = Breite_Index
                                AS_FunktionsManger.GraphicProperties.LineStiple = Symbol_Index
                                AS_FunktionsManger.GraphicProperties.LayerID = CInt(Fix(F1Copy(CInt(i_FM)).Layer / 1000))
                                AS_FunktionsManger.GraphicProperties.IsVisible = (F1Copy(CInt(i_FM)).Sicht <> 0)
                                ' The last argument is False because Flag_StartSegment stays True
                                ' for the whole walk.
                                Dim BS As New AS_BisetPolyline3D(ModelSpace.CurrID, 0, 0, 0, P0, P2, P3, P1, AS_FunktionsManger.GraphicProperties, CS, Flag_StartSegment = False)
                                If F1Copy(CInt(i_FM)).Sicht = 0 Then AS_ModelSpace.Entities(ModelSpace.CurrID).IsVisible = False
                                ModelSpace.AddEntity(ModelSpace.CurrID, BS, BS.BoundingBox, _FileSaveIsDirty)
                            End If
                        End If
                    End If
                Else
                    Select Case F1Copy(CInt(i_FM)).Kenn

                        ' Kenn 116 produces a circle-type entity. Its centre comes from X1 and
                        ' -Y1, and Wnkl is passed as the next value.
                        Case 116


                            If F1Copy(CInt(i_FM)).Sicht > -3 Then


                                Vorig_Index = CInt(Fix(F1Copy(CInt(i_FM)).Layer / 1000))
                                ColorNewKomp = F1Copy(CInt(i_FM)).Farb
                                Symbol_Index = CInt(Fix(F1Copy(CInt(i_FM)).St_art / 10))
                                Breite_Index = CInt(F1Copy(CInt(i_FM)).St_art - (Symbol_Index * 10))

                                Sicht_index = CInt(Fix((F1Copy(CInt(i_FM)).Layer - (Vorig_Index * 1000)) / 100))

                                If Sicht_index = 1 Then Sicht_index = 2 Else If Sicht_index = 2 Then Sicht_index = 1

                                '                Zuweisung von Bemaasungen

                                Visible_Idex = True
                                If F1Copy(CInt(i_FM)).Sicht = 0 Then Visible_Idex = False
                                AS_FunktionsManger.GraphicProperties.Geschoss = Sicht_index
                                AS_FunktionsManger.GraphicProperties.LineQbColor = ColorNewKomp
                                AS_FunktionsManger.GraphicProperties.LineWidth = Breite_Index
                                AS_FunktionsManger.GraphicProperties.LineStiple = Symbol_Index
                                AS_FunktionsManger.GraphicProperties.LayerID = Vorig_Index
                                AS_FunktionsManger.GraphicProperties.IsVisible = Visible_Idex
                                Dim CS As AS_CoordinatenSystem = CType(ModelSpace.Ebene(0), AS_CoordinatenSystem)
                                ' These two values are computed at angle zero, so they are the
                                ' same for every circle in the file.
                                Dim C1 As Double = Mathe.Cos(0)
                                Dim s1 As Double = Mathe.Sin(0)

                                Dim CT As AS_Circle3D.AS_CircleType = AS_Circle3D.AS_CircleType.Kreis
                                ' A Wnkl below IdentischToleranz gives a point. Otherwise, a
                                ' non-zero X2 or Y2 turns the full circle into a segment; when
                                ' both are near zero it stays a full circle.
                                If F1Copy(CInt(i_FM)).Wnkl < AS_Static.IdentischToleranz Then
                                    CT = AS_Circle3D.AS_CircleType.Punkt
                                Else
                                    If Math.Abs(F1Copy(CInt(i_FM)).X2) > AS_Static.IdentischToleranz Or Math.Abs(F1Copy(CInt(i_FM)).Y2) > AS_Static.IdentischToleranz Then
                                        CT = AS_Circle3D.AS_CircleType.Kreissegment
                                    End If
                                End If
                                ' Unlike the centre, X2 and Y2 are passed without negating Y.
                                Dim KR As New AS_Circle3D(ModelSpace.CurrID, 0, 0, 0, CDbl(F1Copy(CInt(i_FM)).X1), CDbl(-F1Copy(CInt(i_FM)).Y1), CDbl(F1Copy(CInt(i_FM)).Wnkl), 0, 0, C1, s1, CDbl(F1Copy(CInt(i_FM)).X2), CDbl(F1Copy(CInt(i_FM)).Y2), CT, _
               AS_FunktionsManger.GraphicProperties, CS, Flag_StartSegment = False)

                                ModelSpace.AddEntity(ModelSpace.CurrID, KR, KR.BoundingBox, _FileSaveIsDirty)
                            End If

                        ' These codes are not drawn on their own. Kenn 146 is only read as the
                        ' partner of a preceding 145 record.
                        Case 146, 147, 148
                            Continue For

                        ' Any other code below 200 becomes a straight 3D line from (X1, -Y1) to
                        ' (X2, -Y2). Records with Sicht of -3 or lower are skipped entirely.
                        Case Else

                            If F1Copy(CInt(i_FM)).Sicht > -3 Then

                                Vorig_Index = CInt(Fix(F1Copy(CInt(i_FM)).Layer / 1000))

                                ColorNewKomp = F1Copy(CInt(i_FM)).Farb

                                Symbol_Index = CInt(Fix(F1Copy(CInt(i_FM)).St_art / 10))
                                Breite_Index = CInt(F1Copy(CInt(i_FM)).St_art - (Symbol_Index * 10))

                                Sicht_index = CInt(Fix((F1Copy(CInt(i_FM)).Layer - (Vorig_Index * 1000)) / 100))

                                If Sicht_index = 1 Then Sicht_index = 2 Else If Sicht_index = 2 Then Sicht_index = 1

                                Visible_Idex = True
                                If F1Copy(CInt(i_FM)).Sicht = 0 Then Visible_Idex = False

                                Dim P1_Z1 As Double = 0    'ebdBreite
                                Dim P2_Z2 As Double = 0    'ebd(16)   'x
                                ' Only Kenn 111 carries Z coordinates; every other line lies at Z
                                ' = 0.
                                If F1Copy(CInt(i_FM)).Kenn = 111 Then
                                    P1_Z1 = F1Copy(CInt(i_FM)).Z1     'ebdBreite
                                    P2_Z2 = F1Copy(CInt(i_FM)).Z2    'ebd(16)   'x
                                End If

                                ' This constructor takes the decoded attributes as arguments
                                ' rather than reading GraphicProperties.
                                Dim LN3D As New AS_Line3D(CDbl(F1Copy(CInt(i_FM)).X1), CDbl(-F1Copy(CInt(i_FM)).Y1), P1_Z1, CDbl(F1Copy(CInt(i_FM)).X2), CDbl(-F1Copy(CInt(i_FM)).Y2), P2_Z2, Vorig_Index, F1Copy(CInt(i_FM)).Farb, Breite_Index, Symbol_Index, Visible_Idex, Sicht_index, Flag_StartSegment = False, ModelSpace.CurrID)
                                ModelSpace.AddEntity(ModelSpace.CurrID, LN3D, LN3D.BoundingBox, _FileSaveIsDirty)
                            End If

                    End Select
                End If
            Else
                'Platten 

                Select Case F1Copy(CInt(i_FM)).Kenn
                    ' Among codes of 200 and above, only 280 is handled. It closes a block that
                    ' starts seven entries earlier, and its two predecessors must both have Kenn
                    ' 272.
                    Case 280

                        'Baugruppe
                        If i_FM > 7 AndAlso F1Copy(CInt(i_FM - 1)).Kenn = 272 AndAlso F1Copy(CInt(i_FM - 2)).Kenn = 272 Then
                            Dim ExportObjektE As New AS_Panel.AS_ExportKoordinatenSystem
                            Dim ExportObjektP As New AS_Panel.AS_ExportObjectProperties
                            ' The guard i_FM > 7 keeps i_FM - 7 at index 1 or higher. The entry
                            ' three places back (i_FM - 3) is not read.
                            idObjektAnfang = CInt(i_FM)
                            '**** Gruppennummer
                            ExportObjektP.BaugruppeNr = CInt(F1Copy(CInt(i_FM - 7)).Z1)
                            If F1Copy(CInt(i_FM - 7)).Sicht > -3 Then ExportObjektP.IsVisBauGr = True
                            '**** Positionnummer
                            ExportObjektP.PosNr = CInt(F1Copy(CInt(i_FM - 6)).Z1)
                            If F1Copy(CInt(i_FM - 6)).Sicht > -3 Then ExportObjektP.IsVisPos = True

                            'Theoretische Ausdehnung (unsichtbar)
                            If F1Copy(CInt(i_FM - 5)).Sicht > -3 Then ExportObjektP.IsVisDim2 = True

                            'Abmessungen (sichtbar)
                            If F1Copy(CInt(i_FM - 4)).Sicht > -3 Then ExportObjektP.IsVisDim = True

                            ' The entry two places back supplies the origin and X axis, plus
                            ' colour and floor.
                            ExportObjektE.Origin_X = F1Copy(CInt(i_FM - 2)).X1
                            ExportObjektE.Origin_Y = F1Copy(CInt(i_FM - 2)).Y1
                            ExportObjektE.Origin_Z = F1Copy(CInt(i_FM - 2)).Z1

                            ExportObjektE.VektorX_X = F1Copy(CInt(i_FM - 2)).X2
                            ExportObjektE.VektorX_Y = F1Copy(CInt(i_FM - 2)).Y2
                            ExportObjektE.VektorX_Z = F1Copy(CInt(i_FM - 2)).Z2

                            ExportObjektP.LineQbColor = CByte(F1Copy(CInt(i_FM - 2)).Farb)
                            ExportObjektP.Geschoss = F1Copy(CInt(i_FM - 2)).Layer
                            'Geometry Typ
                            If F1Copy(CInt(i_FM - 2)).St_art > -1 And F1Copy(CInt(i_FM - 2)).St_art < 10 Then
                                ExportObjektP.CncTyp = CByte(F1Copy(CInt(i_FM - 2)).St_art)
                            Else : ExportObjektP.CncTyp = Nothing
                            End If
                            ' The entry one place back supplies a texture index from X1 and RGBA
                            ' colour components from four Int32 fields. Each component is clamped
                            ' into 0 to 255 before CByte, so a Farb of 300 gives 255 and -5 gives
                            ' 0.
                            ExportObjektP.TextureIndex = CInt(F1Copy(CInt(i_FM - 1)).X1)
                            ExportObjektP.Red = CByte(Math.Max(0, Math.Min((F1Copy(CInt(i_FM - 1)).Farb), 255)))
                            ExportObjektP.Green = CByte(Math.Max(0, Math.Min((F1Copy(CInt(i_FM - 1)).Layer), 255)))
                            ExportObjektP.Blue = CByte(Math.Max(0, Math.Min((F1Copy(CInt(i_FM - 1)).St_art), 255)))
                            ExportObjektP.Alpha = CByte(Math.Max(0, Math.Min((F1Copy(CInt(i_FM - 1)).Nr1_spnr), 255)))

                            ' The 280 entry itself supplies the Y and Z axes, the angle, the line
                            ' width and the layer.
                            ExportObjektE.VektorY_X = F1Copy(CInt(i_FM)).X1
                            ExportObjektE.VektorY_Y = F1Copy(CInt(i_FM)).Y1
                            ExportObjektE.VektorY_Z = F1Copy(CInt(i_FM)).Z1
                            ExportObjektE.VektorZ_X = F1Copy(CInt(i_FM)).X2
                            ExportObjektE.VektorZ_Y = F1Copy(CInt(i_FM)).Y2
                            ExportObjektE.VektorZ_Z = F1Copy(CInt(i_FM)).Z2
                            Winkel = F1Copy(CInt(i_FM)).Wnkl

                            ExportObjektP.LineWidth = CByte(F1Copy(CInt(i_FM)).St_art)
                            ExportObjektP.Layer = F1Copy(CInt(i_FM)).Layer

                            ' Visibility here uses Farb = 1, not the Sicht rule used by the other
                            ' record types.
                            If F1Copy(CInt(i_FM)).Farb = 1 Then
                                ExportObjektP.IsVisible = True
                            Else : ExportObjektP.IsVisible = False
                            End If

                            ' Nr11 of the 280 entry holds the plate's total record count,
                            ' including the three rebuilt header records.
                            Anz_Rohr = F1Copy(CInt(i_FM)).Nr11

                            IndexVorigAlt = CInt(i_FM)

                            ' Counts of 5 or less, or counts too large for the file, skip the
                            ' plate.
                            If Anz_Rohr > 5 AndAlso Anz_Rohr <= F1_KapitelMax + 3 Then

                                ' The array is sized 0 to Anz_Rohr, but the walk stops after
                                ' filling indices 0 to Anz_Rohr - 1. If the chain ends early, the
                                ' rest of the array keeps default values and is still passed with
                                ' count Anz_Rohr.
                                Dim Forder_Kernel_Temp(Anz_Rohr) As AS_Panel.AS_SaveData
                                Forder_Kernel_Temp(0).Kenn = 1
                                Forder_Kernel_Temp(0).X1 = ExportObjektE.Origin_X
                                Forder_Kernel_Temp(0).Y1 = ExportObjektE.Origin_Y
                                Forder_Kernel_Temp(0).Z1 = ExportObjektE.Origin_Z
                                Forder_Kernel_Temp(0).X2 = ExportObjektE.VektorX_X
                                Forder_Kernel_Temp(0).Y2 = ExportObjektE.VektorX_Y
                                Forder_Kernel_Temp(0).Z2 = ExportObjektE.VektorX_Z
                                Forder_Kernel_Temp(0).Wnkl = CSng(Winkel)
                                ' CInt of a Boolean gives -1 for True and 0 for False, so visible
                                ' flags are stored as -1.
                                Forder_Kernel_Temp(0).Sicht = CInt(ExportObjektP.IsVisible)
                                Forder_Kernel_Temp(0).Nr1_spnr = CInt(ExportObjektP.LineWidth)
                                Forder_Kernel_Temp(0).Layer = CInt(ExportObjektP.LineQbColor)
                                Forder_Kernel_Temp(0).St_art = CInt(ExportObjektP.PosNr)
                                Forder_Kernel_Temp(0).Farb = CInt(ExportObjektP.Geschoss)

                                Forder_Kernel_Temp(1).Kenn = 2
                                Forder_Kernel_Temp(1).X1 = ExportObjektE.VektorY_X
                                Forder_Kernel_Temp(1).Y1 = ExportObjektE.VektorY_Y
                                Forder_Kernel_Temp(1).Z1 = ExportObjektE.VektorY_Z
                                Forder_Kernel_Temp(1).X2 = ExportObjektE.VektorZ_X
                                Forder_Kernel_Temp(1).Y2 = ExportObjektE.VektorZ_Y
                                Forder_Kernel_Temp(1).Z2 = ExportObjektE.VektorZ_Z
                                Forder_Kernel_Temp(1).Sicht = CInt(ExportObjektP.IsVisDim)
                                Forder_Kernel_Temp(1).Nr1_spnr = CInt(ExportObjektP.IsVisDim2)
                                Forder_Kernel_Temp(1).Layer = CInt(ExportObjektP.IsVisPos)
                                Forder_Kernel_Temp(1).St_art = CInt(ExportObjektP.BaugruppeNr)
                                Forder_Kernel_Temp(1).Farb = CInt(ExportObjektP.Layer)

                                ' The third header carries the texture index, and the colour and
                                ' alpha values placed in fields that normally hold other data.
                                Forder_Kernel_Temp(2).Kenn = 3
                                Forder_Kernel_Temp(2).Sicht = CInt(ExportObjektP.IsVisBauGr)
                                Forder_Kernel_Temp(2).Nr11 = ExportObjektP.TextureIndex
                                Forder_Kernel_Temp(2).Farb = CInt(ExportObjektP.Red)
                                Forder_Kernel_Temp(2).Layer = CInt(ExportObjektP.Green)
                                Forder_Kernel_Temp(2).St_art = CInt(ExportObjektP.Blue)
                                Forder_Kernel_Temp(2).X1 = CSng(ExportObjektP.Alpha)
                                Forder_Kernel_Temp(2).Y1 = CSng(ExportObjektP.CncTyp)
                                Dim idx As Integer = 2


                                ' The plate's body is a linked chain. Vorig points back to the
                                ' previous entry and Nr11 points forward. The walk starts at the
                                ' entry right after the 280 entry, which must point back to it,
                                ' and runs for at most 5000 steps.
                                End_Pos = CInt(i_FM + 1)
                                Dim ii As Integer
                                For ii = 1 To 5000
                                    ' Every entry copied must point back to the one copied just
                                    ' before it. If it does not, the chain ends.
                                    If End_Pos <= F1_KapitelMax AndAlso F1Copy(End_Pos).Vorig = IndexVorigAlt Then

                                        IndexVorigAlt = End_Pos

                                        idx = idx + 1
                                        Forder_Kernel_Temp(idx).Kenn = F1Copy(End_Pos).Kenn

                                        Forder_Kernel_Temp(idx).X1 = F1Copy(End_Pos).X1
                                        Forder_Kernel_Temp(idx).Y1 = F1Copy(End_Pos).Y1
                                        Forder_Kernel_Temp(idx).Z1 = F1Copy(End_Pos).Z1
                                        Forder_Kernel_Temp(idx).X2 = F1Copy(End_Pos).X2
                                        Forder_Kernel_Temp(idx).Y2 = F1Copy(End_Pos).Y2
                                        Forder_Kernel_Temp(idx).Z2 = F1Copy(End_Pos).Z2
                                        Forder_Kernel_Temp(idx).Wnkl = F1Copy(End_Pos).Wnkl

                                        Forder_Kernel_Temp(idx).Sicht = F1Copy(End_Pos).Sicht
                                        Forder_Kernel_Temp(idx).Nr1_spnr = F1Copy(End_Pos).Nr1_spnr
                                        Forder_Kernel_Temp(idx).Layer = F1Copy(End_Pos).Layer

                                        Forder_Kernel_Temp(idx).St_art = F1Copy(End_Pos).St_art
                                        Forder_Kernel_Temp(idx).Farb = F1Copy(End_Pos).Farb


                                        ' With Anz_Rohr 8, three header records plus five chain
                                        ' entries fill indices 0 to 7, and the walk stops once idx
                                        ' reaches 7. This stop, together with the check above,
                                        ' keeps idx inside the array.
                                        If Anz_Rohr = idx + 1 Then
                                            Exit For
                                        End If

                                        ' A forward link to itself marks the last entry. A forward
                                        ' link is followed only if it lies within the array and
                                        ' its target points back to the current entry.
                                        If F1Copy(End_Pos).Nr11 = End_Pos Then
                                            Exit For

                                        ElseIf F1Copy(End_Pos).Nr11 >= 0 AndAlso F1Copy(End_Pos).Nr11 <= F1_KapitelMax AndAlso F1Copy(F1Copy(End_Pos).Nr11).Vorig = IndexVorigAlt Then

                                            End_Pos = F1Copy(End_Pos).Nr11

                                        Else
                                            Exit For

                                        End If
                                    Else
                                        Exit For

                                    End If

                                Next


                                ' The plate is keyed by the index of its 280 entry. It is added
                                ' only if SetFromSaveData accepts the records and returns True.
                                Dim PlateTemp As New AS_Plate(idObjektAnfang)
                                If PlateTemp.SetFromSaveData(Name, Forder_Kernel_Temp, 0, Anz_Rohr, False, 1, 1, _PolygonClipOben, _PolygonClipUnten) Then
                                    ModelSpace.AddEntity(ModelSpace.CurrID, PlateTemp, PlateTemp.BoundingBox, _FileSaveIsDirty)

                                End If
                            End If
                        End If

                End Select
            End If

        Next

        ' Runs once, after all entities are added, with Flag_StartSegment still True.
        ModelSpace.UpdateModel(Flag_StartSegment)

        ZoomToFit(True)

        ' The flags are only set True on this successful path. The early rejection above leaves
        ' them False.
        pUpdateControls = True
        pUpdatePosition = True
        pUpdateDisplay = True


        Return True

    End Function

#End Region ' Open and Save File Zim

#End Region ' File Menu

End Class ' AS_DrawEngine
