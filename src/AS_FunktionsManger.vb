' Holds shared static mode state: the current function with its function type and draw type, the
' key bindings, and property structures for layers, graphics, circles, bars, rectangles, plates,
' project data, text and measuring. LoadBelegung must run first to fill the binding list; until
' then F_KeyPressed finds nothing and returns False for every key. F_KeyPressed looks up a key,
' returns the binding's action and function, and decides from the current Funktion and
' FunktionType whether the key is accepted. A Begin binding switches the mode through SetFunktion,
' which maps each function to a function type and, for drawing functions, a draw type.
' Messen_GetResult reads the two picks stored in MessenProperties, classifies them as point, line
' or plane, and writes back the measured points, optional perpendicular helper lines, an error
' code and the distance.
Imports System.Math
Public Class AS_FunktionsManger
    ''' <summary>
    ''' Zeichnen_Linien and Zeichnen_Kreis share the values of Linie and Kreis, so a Select Case
    ''' branch on Linie or Kreis also catches the alias.
    ''' </summary>
    Public Enum AS_Funktion
        None
        Linie
        Stab
        Rechteck
        Kreis
        Linienzug
        Platte
        PlattenBearbeitung
        Raumgitter
        Element
        Text
        Layer
        Messen
        Bogen
        Ellipsebogen
        Bemassung
        Zeichnen_Linien = Linie
        Zeichnen_Kreis = Kreis
    End Enum
    ''' <summary>
    ''' One key binding. KeyCode is compared as an Integer with the key value passed to
    ''' F_KeyPressed, which returns Funktion and Action of the first entry whose code matches.
    ''' </summary>
    Public Structure AS_Tastaturbelegung
        Dim KeyCode As Integer
        Dim Funktion As AS_Funktion
        Dim Action As AS_KeyAction
    End Structure

    ''' <summary>
    ''' F_KeyPressed accepts only Axis, Verschieben, Frei, Winkel, Begin and Arrows, plus the eight
    ''' element actions in Element mode; any other action bound to a key makes it return False.
    ''' </summary>
    Public Enum AS_KeyAction
        Begin
        Axis
        Verschieben
        Frei
        Winkel
        Arrows
        Eigenschaften
        Copieren
        Bibliothek
        Trimmen
        Stoss
        Delete
        Unsichtbar
        Kreis
        Kreis2
        Kreis3
        Aktuelle
        NachFarbe
        NachLayer
        Original
        Escape
        NcArrowLeft
        NcArrowRight
        NcSearchNext
        NcSetup
    End Enum

    ''' <summary>
    ''' Starts as Linie, but FunktionType starts as NonGraphic and is set independently, so the two
    ''' match Linie only after SetFunktion has run.
    ''' </summary>
    Public Shared Funktion As AS_Funktion = AS_Funktion.Linie
    Public Shared GraficDisplayHasStarted As Boolean = False
    Public Shared FunktionType As AS_FunktionType = AS_FunktionType.NonGraphic
    ''' <summary>
    ''' SetFunktion writes this with the same value as FunktionType at its end.
    ''' </summary>
    Public Shared FunktionType_Prev As AS_FunktionType = AS_FunktionType.NonGraphic
    Public Shared DrawType As AS_DrawType = AS_DrawType.Linie

    ''' <summary>
    ''' Holds boxed AS_Tastaturbelegung values. Entry order matters because F_KeyPressed stops at
    ''' the first matching entry whose code is in range.
    ''' </summary>
    Public Shared Tastaturbelegungen As ArrayList = New ArrayList()
    Public Shared TastaturTextSperre As Boolean = False

    ''' <summary>
    ''' Appends the fixed default bindings. A second call appends another copy of every entry;
    ''' lookups still stop at the first copy.
    ''' </summary>
    Public Shared Sub LoadBelegung()
        Dim tb As AS_Tastaturbelegung

        ' Resetting tb to Nothing before each entry zeroes all three fields, so no value carries
        ' over from the previous binding.
        tb = Nothing
        tb.KeyCode = Keys.F1  'Linie
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F2  'Linie
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Winkel
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F3  'Linie
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Axis
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F4  'Messen
        tb.Funktion = AS_Funktion.Messen
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        ' F5 and F8 through F12 all start Linie with Begin, the same as F1.
        tb = Nothing
        tb.KeyCode = Keys.F5  'Linie
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F6  'Stab
        tb.Funktion = AS_Funktion.Stab
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F7  'Rechteck
        tb.Funktion = AS_Funktion.Rechteck
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F8  'Linie
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F9  'Kreis
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F10  'PlattenBearbeitung
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F11  'Raumgitter
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F12  'Element
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Begin
        Tastaturbelegungen.Add(tb)

        ' V is bound twice. This Linie entry comes before the Element one, so F_KeyPressed always
        ' reports V as Funktion Linie with Action Verschieben. Whether it is accepted in Element
        ' mode then depends on the current Funktion, not on the returned one.
        tb = Nothing
        tb.KeyCode = Keys.V  'Layer
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Verschieben
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.F  'Layer
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Frei
        Tastaturbelegungen.Add(tb)

        ' All four arrow keys share the Arrows action, which F_KeyPressed accepts in every mode,
        ' so the returned action is the same for each direction and only the key value tells them
        ' apart.
        tb = Nothing
        tb.KeyCode = Keys.Left  'cross
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Arrows
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.Up  'cross
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Arrows
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.Right  'cross
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Arrows
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.Down  'cross
        tb.Funktion = AS_Funktion.Linie
        tb.Action = AS_KeyAction.Arrows
        Tastaturbelegungen.Add(tb)

        ' These element actions are accepted only while the current Funktion is Element and no
        ' element function is executing.
        tb = Nothing
        tb.KeyCode = Keys.E
        tb.Funktion = AS_Funktion.Element
        tb.Action = AS_KeyAction.Eigenschaften
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.C
        tb.Funktion = AS_Funktion.Element
        tb.Action = AS_KeyAction.Copieren
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.B
        tb.Funktion = AS_Funktion.Element
        tb.Action = AS_KeyAction.Bibliothek
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.V
        tb.Funktion = AS_Funktion.Element
        tb.Action = AS_KeyAction.Verschieben
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.T
        tb.Funktion = AS_Funktion.Element
        tb.Action = AS_KeyAction.Trimmen
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.S
        tb.Funktion = AS_Funktion.Element
        tb.Action = AS_KeyAction.Stoss
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.Delete
        tb.Funktion = AS_Funktion.Element
        tb.Action = AS_KeyAction.Delete
        Tastaturbelegungen.Add(tb)

        tb = Nothing
        tb.KeyCode = Keys.U
        tb.Funktion = AS_Funktion.Element
        tb.Action = AS_KeyAction.Unsichtbar
        Tastaturbelegungen.Add(tb)


    End Sub


    ''' <summary>
    ''' Every call first falls back to NonGraphic. Functions without a branch (None, Linienzug,
    ''' PlattenBearbeitung, Bogen, Ellipsebogen, Bemassung) therefore end up NonGraphic and leave
    ''' DrawType as it was.
    ''' </summary>
    Public Shared Sub SetFunktion(ByVal pFunktion As AS_Funktion)

        Funktion = pFunktion
        FunktionType = AS_FunktionType.NonGraphic

        Select Case pFunktion
            Case (AS_Funktion.Linie)
                FunktionType = AS_FunktionType.Draw
                DrawType = AS_DrawType.Linie

            Case (AS_Funktion.Stab)
                FunktionType = AS_FunktionType.Draw
                DrawType = AS_DrawType.Stab

            Case (AS_Funktion.Rechteck)
                FunktionType = AS_FunktionType.Draw
                DrawType = AS_DrawType.Rechteck

            ' Kreis draws with the Rechteck draw type; Raumgitter and Text do the same, and Platte
            ' uses Stab.
            Case (AS_Funktion.Kreis)
                FunktionType = AS_FunktionType.Draw
                DrawType = AS_DrawType.Rechteck

            Case (AS_Funktion.Linienzug)

            Case (AS_Funktion.Platte)
                FunktionType = AS_FunktionType.Draw
                DrawType = AS_DrawType.Stab

            Case (AS_Funktion.PlattenBearbeitung)

            Case (AS_Funktion.Raumgitter)
                FunktionType = AS_FunktionType.Draw
                DrawType = AS_DrawType.Rechteck

            ' The Markieren, Layer and Messen modes leave DrawType unchanged.
            Case (AS_Funktion.Element)
                FunktionType = AS_FunktionType.Markieren

            Case (AS_Funktion.Text)
                FunktionType = AS_FunktionType.Draw
                DrawType = AS_DrawType.Rechteck
                ' Starting Text resets the text input status to 0 on every call.
                TextProperties.Status = 0

            Case (AS_Funktion.Layer)
                FunktionType = AS_FunktionType.Layer

            Case (AS_Funktion.Messen)
                FunktionType = AS_FunktionType.Messen

        End Select
        ' When SetFunktion returns, FunktionType_Prev always equals FunktionType.
        FunktionType_Prev = FunktionType
    End Sub

    ''' <summary>
    ''' Searches the bindings in list order for pKeyValue. pAction and pFunktion are written as soon
    ''' as an in-range match is found, so the caller sees them even when the result is False.
    ''' Returns True when the action is accepted in the current state, and a Begin action also
    ''' switches the mode. Example: F6 (code 117) matches Stab/Begin, so SetFunktion(Stab) sets
    ''' FunktionType Draw and DrawType Stab, and the function returns True.
    ''' </summary>
    Public Shared Function F_KeyPressed(ByVal pKeyValue As Integer, ByRef pAction As AS_KeyAction, ByRef pFunktion As AS_Funktion) As Boolean
        Dim tbeleg As AS_Tastaturbelegung

        For idx As Integer = 0 To Tastaturbelegungen.Count - 1
            tbeleg = CType(Tastaturbelegungen.Item(idx), AS_Tastaturbelegung)
            If pKeyValue = tbeleg.KeyCode Then
                ' Only codes 33 to 125 are handled. A matching entry outside that range is passed
                ' over and the loop continues, ending in False. All default bindings lie inside
                ' the range: Keys.Left is 37 and Keys.F12 is 123.
                If (pKeyValue > 32) And (pKeyValue < 126) Then
                    pAction = tbeleg.Action
                    pFunktion = tbeleg.Funktion

                    ' This tests the current mode held in the shared Funktion, not the Funktion of
                    ' the matched binding.
                    Select Case Funktion
                        Case AS_Funktion.Element
                            ' While an element function is executing, element actions skip this
                            ' block and reach the general rules below. There Verschieben needs a
                            ' Draw or Axis function type, which Element mode (Markieren) does not
                            ' have, so it returns False.
                            If Not ElementProperties.IsExecutingFunction Then
                                Select Case pAction
                                    Case AS_KeyAction.Eigenschaften
                                        Return True
                                    Case AS_KeyAction.Copieren
                                        Return True
                                    Case AS_KeyAction.Bibliothek
                                        Return True
                                    Case AS_KeyAction.Verschieben
                                        Return True
                                    Case AS_KeyAction.Trimmen
                                        Return True
                                    Case AS_KeyAction.Stoss
                                        Return True
                                    Case AS_KeyAction.Delete
                                        Return True
                                    Case AS_KeyAction.Unsichtbar
                                        Return True
                                End Select
                            End If
                    End Select

                    ' These general rules apply in all modes. Example: F2 gives Winkel, which
                    ' returns True in Linie mode (Draw) and False in Messen mode.
                    Select Case pAction
                        Case AS_KeyAction.Axis
                            Return True
                        Case AS_KeyAction.Verschieben, AS_KeyAction.Frei, AS_KeyAction.Winkel
                            If (FunktionType = AS_FunktionType.Draw) Or (FunktionType = AS_FunktionType.Axis) Then
                                Return True
                            End If
                        Case AS_KeyAction.Begin
                            ' The mode change happens here, before returning, so a Begin key both
                            ' switches Funktion and reports True.
                            SetFunktion(pFunktion)
                            Return True
                        Case AS_KeyAction.Arrows
                            Return True
                    End Select
                    ' A matched key whose action is not accepted ends the search with False; later
                    ' entries with the same code are not tried.
                    Return False
                End If
            End If
        Next
        Return False
    End Function

#Region "Layers"
    Public Structure AS_LayerProperties
        Public IsDxfLayers As Boolean
        Public LayerAtTop As Integer
        Public DxfLayerAtTop As Integer
        Public LayerMaxRows As Integer
        Public IsVisible As Boolean()
    End Structure

    Public Shared LayerProperties As AS_LayerProperties

    ''' <summary>
    ''' IsVisible must already be allocated; the structure default leaves it Nothing.
    ''' </summary>
    Public Shared Sub Layers_Reset()
        ' Sets every flag to True, making all layers visible; an empty array leaves the loop
        ' nothing to do.
        For idx As Integer = 0 To LayerProperties.IsVisible.Length - 1
            LayerProperties.IsVisible(idx) = True
        Next
    End Sub

#End Region
#Region "Graphics"
    ''' <summary>
    ''' Base line style embedded in each of the per-tool property structures below.
    ''' </summary>
    Public Structure AS_GraphicProperties
        Dim LayerID As Integer
        Dim LineWidth As Integer
        Dim LineStiple As Integer
        Dim LineQbColor As Integer

    End Structure
    ''' <summary>
    ''' Has the same fields as AS_GraphicProperties plus Geschoss and IsVisible; the shared
    ''' GraphicProperties uses this wider form.
    ''' </summary>
    Public Structure AS_GraphicProperties2
        Dim LayerID As Integer
        Dim LineWidth As Integer
        Dim LineStiple As Integer
        Dim LineQbColor As Integer
        Dim Geschoss As Integer
        Dim IsVisible As Boolean

    End Structure

    Public Shared GraphicProperties As AS_GraphicProperties2
#End Region
#Region "Draw"
    ''' <summary>
    ''' Only three distinct values exist (0, 1, 2). Every other name is an alias of Linie, Stab or
    ''' Rechteck, so a Select Case on an alias also matches the original name.
    ''' </summary>
    Public Enum AS_DrawType
        Linie
        Stab
        Rechteck
        Line = Linie
        Bauteil = Stab
        Primitive = Rechteck
        AS_2DKoord = Linie
        Cursor = Stab
        Tool = Rechteck
    End Enum
    ''' <summary>
    ''' Start is an alias of Draw (0) and Angle is 1; Move and Edit are set explicitly to 2 and 3.
    ''' </summary>
    Public Enum AS_DrawStatus
        Draw
        Angle
        Start = Draw
        Move = 2
        Edit = 3
    End Enum
    Public Shared DrawStatus As AS_DrawStatus = AS_DrawStatus.Draw
    Public Shared Draw_IsStatusMove As Boolean = False
    Public Shared Draw_IsStatusPunkteVerbinden As Boolean = False
    Public Shared Draw_IsStatusFrei As Boolean = False
    Public Shared Draw_IsStatusMoveEnabled As Boolean = True
    Public Shared Draw_IsChangeAngleEnabled As Boolean = True
    Public Shared Draw_IsPunkteVerbindenEnabled As Boolean = True
    Public Shared Draw_IsStatusFreiEnabled As Boolean = True

    Public Enum AS_DrawSubFunction
        None
        Move
        Trim
        Cut
    End Enum

    Public Shared Draw_SubFunction As AS_DrawSubFunction = AS_DrawSubFunction.None

    Public Shared DrawWidth As Double

    Public Shared DrawLength As Double

#End Region
#Region "DxfOeffnen"
    Public Structure AS_DxfOeffnenProperties
        Dim CurrFileName As String
        Dim Faktor As Double
        Dim OriginX As Double
        Dim OriginY As Double
        Dim OriginZ As Double
    End Structure

    Public Shared DxfOeffnenProperties As AS_DxfOeffnenProperties
#End Region
#Region "Element"
    Public Enum AS_ElementPropertiesFunction
        Keine
        Eigenschaften
        Kopieren
        Biblithek
        Verschieben
        Trimmen
        Stoss
        Loeschen
        Unsichtbar
    End Enum

    ''' <summary>
    ''' Funktion and FunktionImmediate are plain Integers rather than an enum type. F_KeyPressed
    ''' reads IsExecutingFunction and refuses element key actions while it is set.
    ''' </summary>
    Public Structure AS_ElementProperties
        Public DemarkStatus As Integer
        Public MarkierTyp As Integer
        Public NurMarkierFarbe As Integer
        Public NurMarkierElementTyp As Integer

        Public FunktionImmediate As Integer
        Public Funktion As Integer
        Public IsExecutingFunction As Boolean

        Public Status As Integer
        Public EntityIsSelected As Boolean
        Public FormSplitterDistance As Integer

    End Structure

    Public Shared ElementProperties As AS_ElementProperties
#End Region
#Region "Funktionen"
    ''' <summary>
    ''' Aliases share values: Nofunction equals None, Zeichnen and Strecke equal Draw, Point equals
    ''' Messen, and Element and Elementknoten equal Markieren.
    ''' </summary>
    Public Enum AS_FunktionType
        NonGraphic
        Axis
        Draw
        Markieren
        Layer
        Messen
        None
        Nofunction = None
        Zeichnen = Draw
        Strecke = Draw
        Point = Messen ' die Messen-Picks gehen durch den Zweig Point, Strecke von Mouse_Click_or_Move
        Element = Markieren
        Elementknoten = Markieren
        Polygon
        Platte
        Entities_Create_Punkt_Group
        MouseClickOption
        MouseTouchOption
    End Enum
#End Region
#Region "Kreis"
    Public Structure AS_KreisProperties
        Dim Graphics As AS_GraphicProperties
        Dim Radius As Double
        Dim Radius2 As Double
        Dim Type As Byte
        Dim LinesCount As Integer
        Dim StartAngle As Double
        Dim EndAngle As Double
        Dim IsEinzelLinien As Boolean
        Dim IsLinienzug As Boolean
        Dim RadiusSet As Boolean
        Dim LinesCountSet As Boolean

    End Structure

    Public Shared KreisProperties As AS_KreisProperties
#End Region
#Region "Line"
    Public Structure AS_LineProperties
        Dim Graphics As AS_GraphicProperties
    End Structure

    Public Shared LineProperties As AS_LineProperties
#End Region
#Region "Stab"
    Public Structure AS_StabProperties
        Dim Graphics As AS_GraphicProperties
        Dim Width As Double
        Dim WidthSet As Boolean
        Dim DiagonalOffsetIsBreite As Boolean
        Dim DiagonalOffset As Double

    End Structure

    Public Shared StabProperties As AS_StabProperties
#End Region
#Region "Rechteck"
    Public Structure AS_RechteckProperties
        Dim Graphics As AS_GraphicProperties
        Dim Length As Double
        Dim Width As Double
        Dim LengthSet As Boolean
        Dim WidthSet As Boolean

    End Structure

    Public Shared RechteckProperties As AS_RechteckProperties
#End Region
#Region "Platte"
    Public Structure AS_PlatteProperties
        Dim Graphics As AS_GraphicProperties
        Dim Width As Double
        Dim WidthSet As Boolean
        Dim Elevation As Double
        Dim ElevationIsTop As Boolean
        Dim Thickness As Double
        Dim ThicknessSet As Boolean
        Dim DiagonalOffsetIsBreite As Boolean
        Dim DiagonalOffset As Double

    End Structure

    Public Shared PlateProperties As AS_PlatteProperties
#End Region
#Region "Projekt"
    ''' <summary>
    ''' Type is stored as an Integer, so it can hold ENUM_ProjektType values as well as Delete.
    ''' </summary>
    Public Structure AS_ProjektProperties
        Enum ENUM_ProjektType
            Geschossbau = 0
            Treppe = 1
        End Enum
        ' Delete: eine Projektart, die eine .a3d Datei nie setzt
        Enum AS_Project_Type
            Delete = -1
        End Enum
        Dim Type As Integer
        Dim Bauherr As String
        Dim Projekt As String
        Dim Ort As String
        Dim Strasse As String

    End Structure

    Public Shared ProjektProperties As AS_ProjektProperties
#End Region
#Region "Text"
    ''' <summary>
    ''' TextLines0 to TextLines7 are eight separate string fields. SetFunktion(Text) resets Status
    ''' to 0.
    ''' </summary>
    Public Structure AS_TextProperties
        Dim Graphics As AS_GraphicProperties
        Dim Font As String
        Dim FunctionType As Byte
        Dim Height As Double
        Dim TextType As Byte
        Dim WithBox As Boolean
        Dim Underlined As Boolean
        Dim Alinement As AS_Alinement
        Dim Angle As Double


        Dim RestoreTextInput As Boolean
        Dim Status As Integer
        Dim TextLines0 As String
        Dim TextLines1 As String
        Dim TextLines2 As String
        Dim TextLines3 As String
        Dim TextLines4 As String
        Dim TextLines5 As String
        Dim TextLines6 As String
        Dim TextLines7 As String

    End Structure

    Public Shared TextProperties As AS_TextProperties
#End Region
#Region "Messen"
    ''' <summary>
    ''' Point, Line and Plane each have a German alias with the same value. None is 0, the default,
    ''' and Messen_GetResult treats a pick of type None as unhandled, leaving ResultError at 4.
    ''' </summary>
    Public Enum AS_MessP_Type
        None
        Point
        Line
        Plane
        Punkt = Point
        Linie = Line
        Ebene = Plane
    End Enum

    ''' <summary>
    ''' Each pick has a Type plus LineP1 and LineP2. A point uses LineP1 and a line runs from LineP1
    ''' to LineP2. A plane uses LineP1 as a point on it and the components of LineP2 as the
    ''' direction along which points are dropped onto it. Messen_GetResult fills the Result fields.
    ''' </summary>
    Public Structure AS_MessenProperties
        Dim Status As Integer

        Dim MessPunkt1_Coord As AS_CoordinatenSystem
        Dim MessPunkt1_Type As AS_MessP_Type
        Dim MessPunkt1_LineP1 As AS_Point3d
        Dim MessPunkt1_LineP2 As AS_Point3d

        Dim MessPunkt2_Type As AS_MessP_Type
        Dim MessPunkt2_LineP1 As AS_Point3d
        Dim MessPunkt2_LineP2 As AS_Point3d

        Dim ResultError As Integer
        Dim ResultP1 As AS_Point3d
        Dim ResultP2 As AS_Point3d

        Dim HasResultQuer_0 As Boolean
        Dim ResultQuer_0P1 As AS_Point3d
        Dim ResultQuer_0P2 As AS_Point3d

        Dim HasResultQuer_1 As Boolean
        Dim ResultQuer_1P1 As AS_Point3d
        Dim ResultQuer_1P2 As AS_Point3d

        Dim Result As Double


    End Structure

    Public Shared MessenProperties As AS_MessenProperties

    ''' <summary>
    ''' Sorts the two picks into one of six combinations (0 to 5), builds ResultP1 and ResultP2 so
    ''' that their distance is the measurement, and stores that distance in Result. A line no longer
    ''' than toleranzLinie, or one for which VektorLaengs3d fails, is treated as a point at its
    ''' midpoint. ResultError 0 means success. 1 means the interpolation values coincide within
    ''' MatheParallelToleranz, 2 means the line's end points differ along the plane direction, 3
    ''' means the planes are not parallel, and 4 means unhandled or unresolved.
    ''' </summary>
    Public Shared Sub Messen_GetResult()
        Dim toleranzLinie As Double

        Dim combination As Integer

        Dim lineP1 As AS_Point3d = Nothing
        Dim lineP2 As AS_Point3d = Nothing
        Dim x As New Double
        Dim y As New Double
        Dim z As New Double
        Dim plane_x As Double
        Dim plane_y As Double
        Dim plane_z As Double

        ' Example: with IdentischToleranz 0.001, a line needs end points more than 0.005 apart to
        ' count as a line.
        toleranzLinie = AS_Static.IdentischToleranz * 5

        ' -1 matches no branch of the final Select, so an unhandled type pair keeps ResultError 4
        ' and leaves Result unchanged.
        combination = -1
        MessenProperties.ResultError = 4

        ' The first pass fills ResultP1, ResultP2 and the direction x, y, z; for two lines or two
        ' planes it also fills the second direction plane_x, plane_y, plane_z. Combination 0 is
        ' two points, 1 is point and line, 2 is point and plane, 3 is two lines, 4 is line and
        ' plane, and 5 is two planes.
        Select Case MessenProperties.MessPunkt1_Type
            Case AS_MessP_Type.Point
                Select Case MessenProperties.MessPunkt2_Type
                    Case AS_MessP_Type.Point
                        combination = 0
                        MessenProperties.ResultP1 = New AS_Point3d(MessenProperties.MessPunkt1_LineP1)
                        MessenProperties.ResultP2 = New AS_Point3d(MessenProperties.MessPunkt2_LineP1)
                    Case AS_MessP_Type.Line
                        MessenProperties.ResultP1 = New AS_Point3d(MessenProperties.MessPunkt1_LineP1)
                        lineP1 = New AS_Point3d(MessenProperties.MessPunkt2_LineP1)
                        lineP2 = New AS_Point3d(MessenProperties.MessPunkt2_LineP2)
                        ' x, y, z are handed to VektorLaengs3d here, and case 1 later uses them as
                        ' the line direction with the line start as origin.
                        If (Mathe.Distance3d(lineP1.X, lineP1.Y, lineP1.Z, lineP2.X, lineP2.Y, lineP2.Z) > toleranzLinie) AndAlso Mathe.VektorLaengs3d(lineP1, lineP2, x, y, z, 0.0#) Then
                            combination = 1
                            MessenProperties.ResultP2 = lineP1
                        Else
                            ' A degenerate line counts as its midpoint: (0,0,0) to (0,0,0.002)
                            ' gives (0,0,0.001), and the pair is measured as two points.
                            combination = 0
                            MessenProperties.ResultP2 = New AS_Point3d((lineP1.X + lineP2.X) / 2, (lineP1.Y + lineP2.Y) / 2, (lineP1.Z + lineP2.Z) / 2)
                        End If
                    Case AS_MessP_Type.Plane
                        MessenProperties.ResultP1 = New AS_Point3d(MessenProperties.MessPunkt1_LineP1)
                        combination = 2
                        MessenProperties.ResultP2 = New AS_Point3d(MessenProperties.MessPunkt2_LineP1)
                        ' The plane's LineP2 components become the direction along which case 2
                        ' drops the point onto the plane.
                        x = MessenProperties.MessPunkt2_LineP2.X
                        y = MessenProperties.MessPunkt2_LineP2.Y
                        z = MessenProperties.MessPunkt2_LineP2.Z
                End Select
            ' For a first line, the combination so far only records whether that line is real (1)
            ' or degenerate (0). ResultP1 is always its midpoint, and the second pick then refines
            ' the combination.
            Case AS_MessP_Type.Line
                lineP1 = New AS_Point3d(MessenProperties.MessPunkt1_LineP1)
                lineP2 = New AS_Point3d(MessenProperties.MessPunkt1_LineP2)
                If (Mathe.Distance3d(lineP1.X, lineP1.Y, lineP1.Z, lineP2.X, lineP2.Y, lineP2.Z) > toleranzLinie) AndAlso Mathe.VektorLaengs3d(lineP1, lineP2, x, y, z, 0.0#) Then
                    combination = 1
                Else
                    combination = 0
                End If
                MessenProperties.ResultP1 = New AS_Point3d((lineP1.X + lineP2.X) / 2, (lineP1.Y + lineP2.Y) / 2, (lineP1.Z + lineP2.Z) / 2)
                Select Case MessenProperties.MessPunkt2_Type
                    Case AS_MessP_Type.Point
                        ' The two points are swapped so that ResultP1 is the point and the line
                        ' midpoint serves as origin in case 1.
                        MessenProperties.ResultP2 = MessenProperties.ResultP1
                        MessenProperties.ResultP1 = New AS_Point3d(MessenProperties.MessPunkt2_LineP1)
                    Case AS_MessP_Type.Line
                        lineP1 = New AS_Point3d(MessenProperties.MessPunkt2_LineP1)
                        lineP2 = New AS_Point3d(MessenProperties.MessPunkt2_LineP2)
                        ' The second line's direction goes into plane_x, plane_y, plane_z, so the
                        ' first line's direction in x, y, z is kept for case 3.
                        If (Mathe.Distance3d(lineP1.X, lineP1.Y, lineP1.Z, lineP2.X, lineP2.Y, lineP2.Z) > toleranzLinie) AndAlso Mathe.VektorLaengs3d(lineP1, lineP2, plane_x, plane_y, plane_z, 0.0#) Then
                            ' If the first line is degenerate, the measurement runs from its
                            ' midpoint to the second line, so the second direction is copied into
                            ' x, y, z for case 1.
                            If combination = 0 Then
                                combination = 1
                                x = plane_x
                                y = plane_y
                                z = plane_z
                                MessenProperties.ResultP2 = lineP1
                            Else
                                combination = 3
                                MessenProperties.ResultP2 = lineP1
                            End If
                        Else
                            ' If the second line is degenerate but the first is real, the first
                            ' line's midpoint becomes the line origin in ResultP2 and the second
                            ' midpoint becomes the point.
                            If combination = 1 Then
                                MessenProperties.ResultP2 = MessenProperties.ResultP1
                                MessenProperties.ResultP1 = New AS_Point3d((lineP1.X + lineP2.X) / 2, (lineP1.Y + lineP2.Y) / 2, (lineP1.Z + lineP2.Z) / 2)
                            Else
                                combination = 0
                                MessenProperties.ResultP2 = New AS_Point3d((lineP1.X + lineP2.X) / 2, (lineP1.Y + lineP2.Y) / 2, (lineP1.Z + lineP2.Z) / 2)
                            End If
                        End If
                    Case AS_MessP_Type.Plane
                        ' A degenerate first line acts as a point against the plane (2). A real
                        ' line goes to case 4, where lineP1 and lineP2 still hold that line's end
                        ' points.
                        If combination = 0 Then
                            combination = 2
                        Else
                            combination = 4
                        End If

                        MessenProperties.ResultP2 = New AS_Point3d(MessenProperties.MessPunkt2_LineP1)
                        x = MessenProperties.MessPunkt2_LineP2.X
                        y = MessenProperties.MessPunkt2_LineP2.Y
                        z = MessenProperties.MessPunkt2_LineP2.Z
                End Select
            Case AS_MessP_Type.Plane
                Select Case MessenProperties.MessPunkt2_Type
                    Case AS_MessP_Type.Point
                        ' The order is normalised so that ResultP1 is the point and ResultP2 the
                        ' plane point, the same layout as Point followed by Plane.
                        MessenProperties.ResultP1 = New AS_Point3d(MessenProperties.MessPunkt2_LineP1)
                        combination = 2
                        MessenProperties.ResultP2 = New AS_Point3d(MessenProperties.MessPunkt1_LineP1)
                        x = MessenProperties.MessPunkt1_LineP2.X
                        y = MessenProperties.MessPunkt1_LineP2.Y
                        z = MessenProperties.MessPunkt1_LineP2.Z
                    Case AS_MessP_Type.Line
                        lineP1 = New AS_Point3d(MessenProperties.MessPunkt2_LineP1)
                        lineP2 = New AS_Point3d(MessenProperties.MessPunkt2_LineP2)
                        ' The x, y, z written here serve only the test; the lines below overwrite
                        ' them with the plane direction, while lineP1 and lineP2 stay the line's
                        ' end points for case 4.
                        If (Mathe.Distance3d(lineP1.X, lineP1.Y, lineP1.Z, lineP2.X, lineP2.Y, lineP2.Z) > toleranzLinie) AndAlso Mathe.VektorLaengs3d(lineP1, lineP2, x, y, z, 0.0#) Then
                            combination = 4
                        Else
                            combination = 2
                        End If
                        MessenProperties.ResultP1 = New AS_Point3d((lineP1.X + lineP2.X) / 2, (lineP1.Y + lineP2.Y) / 2, (lineP1.Z + lineP2.Z) / 2)
                        MessenProperties.ResultP2 = New AS_Point3d(MessenProperties.MessPunkt1_LineP1)
                        x = MessenProperties.MessPunkt1_LineP2.X
                        y = MessenProperties.MessPunkt1_LineP2.Y
                        z = MessenProperties.MessPunkt1_LineP2.Z
                    Case AS_MessP_Type.Plane
                        ' x, y, z and plane_x, plane_y, plane_z hold the two plane directions for
                        ' the parallel test in case 5.
                        combination = 5

                        MessenProperties.ResultP1 = New AS_Point3d(MessenProperties.MessPunkt1_LineP1)
                        x = MessenProperties.MessPunkt1_LineP2.X
                        y = MessenProperties.MessPunkt1_LineP2.Y
                        z = MessenProperties.MessPunkt1_LineP2.Z

                        MessenProperties.ResultP2 = New AS_Point3d(MessenProperties.MessPunkt2_LineP1)
                        plane_x = MessenProperties.MessPunkt2_LineP2.X
                        plane_y = MessenProperties.MessPunkt2_LineP2.Y
                        plane_z = MessenProperties.MessPunkt2_LineP2.Z

                End Select
        End Select

        ' Cleared on every call, so helper lines from an earlier measurement do not stay flagged.
        MessenProperties.HasResultQuer_0 = False
        MessenProperties.HasResultQuer_1 = False

        Select Case combination
            Case 0
                MessenProperties.ResultError = 0

            Case 1 'Punkt1-ohne Punkt2 ---> Punkt2 Senkrecht auf linie finden (Senkrecht, aber nicht unbedingnt "schräg")
                ''Punkt2 entspricht linie
                Dim pointV As Double
                Dim point3DX As Double
                Dim point3DY As Double
                Dim point3DZ As Double

                ' The foot is ResultP2 + pointV·(x, y, z); for example, origin (0,0,0), direction
                ' (1,0,0) and pointV 3 give (3,0,0). Quer_0 runs from the line origin to the foot,
                ' and the foot replaces ResultP2, so Result becomes the distance from the point to
                ' the foot.
                pointV = Mathe.TransformBy(MessenProperties.ResultP2.X, MessenProperties.ResultP2.Y, MessenProperties.ResultP2.Z, x, y, z,
                                           MessenProperties.ResultP1.X, MessenProperties.ResultP1.Y, MessenProperties.ResultP1.Z)
                point3DX = MessenProperties.ResultP2.X + pointV * x
                point3DY = MessenProperties.ResultP2.Y + pointV * y
                point3DZ = MessenProperties.ResultP2.Z + pointV * z
                MessenProperties.HasResultQuer_0 = True
                MessenProperties.ResultQuer_0P1 = New AS_Point3d(MessenProperties.ResultP2)
                MessenProperties.ResultQuer_0P2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                MessenProperties.ResultP2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                MessenProperties.ResultError = 0
            Case 2 'Punkt1-ohne Punkt2 ---> Punkt1 Senkrecht auf Ebene finden  (Senkrecht, aber nicht unbedingnt "schräg")
                'Punkt2 entspricht Ebene
                Dim pointV As Double
                Dim point3DX As Double
                Dim point3DY As Double
                Dim point3DZ As Double

                ' Here the point itself is moved: foot = ResultP1 − pointV·(x, y, z), with the
                ' plane point in ResultP2 as origin. Quer_0 starts at the plane point, and the
                ' foot replaces ResultP2.
                pointV = Mathe.TransformBy(MessenProperties.ResultP2.X, MessenProperties.ResultP2.Y, MessenProperties.ResultP2.Z, x, y, z,
                                           MessenProperties.ResultP1.X, MessenProperties.ResultP1.Y, MessenProperties.ResultP1.Z)
                point3DX = MessenProperties.ResultP1.X - pointV * x
                point3DY = MessenProperties.ResultP1.Y - pointV * y
                point3DZ = MessenProperties.ResultP1.Z - pointV * z
                MessenProperties.HasResultQuer_0 = True
                MessenProperties.ResultQuer_0P1 = New AS_Point3d(MessenProperties.ResultP2)
                MessenProperties.ResultQuer_0P2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                MessenProperties.ResultP2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                MessenProperties.ResultError = 0

            Case 3 'LinieQuer, Linie
                'Vektor 2 und 3 ermitteln (dh. der Vektor 1 entspricht linie aus der Combination) und Punkt1 auf Vektor2 hochziehen
                Dim plane2D As Integer
                Dim point3D_1X As Double
                Dim point3D_1Y As Double
                Dim point3D_1Z As Double
                Dim lineX As Double
                Dim lineY As Double
                Dim lineZ As Double
                Dim pointV As Double
                Dim point3DX As Double
                Dim point3DY As Double
                Dim point3DZ As Double


                ' A zero return from GetNormalVektor is taken as success. point3D_1X to point3D_1Z
                ' then hold a vector built from both line directions, and a second call builds
                ' lineX to lineZ from the first direction and that vector. Any non-zero return
                ' goes to the Else branch.
                plane2D = Mathe.GetNormalVektor(0, 0, 0, x, y, z, plane_x, plane_y, plane_z, point3D_1X, point3D_1Y, point3D_1Z, AS_Static.IdentischToleranz)
                If plane2D = 0 Then
                    Dim line2D As Integer
                    line2D = Mathe.GetNormalVektor(0, 0, 0, x, y, z, point3D_1X, point3D_1Y, point3D_1Z, lineX, lineY, lineZ, AS_Static.IdentischToleranz)
                    ' If the second GetNormalVektor call returns non-zero, nothing below runs and
                    ' ResultError stays 4.
                    If line2D = 0 Then
                        Dim lv1 As Double
                        Dim lv2 As Double
                        Dim point2DG As Double
                        Dim point2DS As Double
                        Dim switch2DG As Double
                        Dim switch2DS As Double


                        ' switch2D is a second point on the second line, one direction step beyond
                        ' its start.
                        switch2DG = MessenProperties.ResultP2.X + plane_x
                        switch2DS = MessenProperties.ResultP2.Y + plane_y
                        Dim switch2DZ As Double = MessenProperties.ResultP2.Z + plane_z
                        ' lv1 and lv2 are the TransformBy values of the two points on the second
                        ' line, with ResultP1 as origin and lineX to lineZ as direction.
                        lv1 = Mathe.TransformBy(MessenProperties.ResultP1.X, MessenProperties.ResultP1.Y, MessenProperties.ResultP1.Z, lineX, lineY, lineZ, MessenProperties.ResultP2.X, MessenProperties.ResultP2.Y, MessenProperties.ResultP2.Z)
                        lv2 = Mathe.TransformBy(MessenProperties.ResultP1.X, MessenProperties.ResultP1.Y, MessenProperties.ResultP1.Z, lineX, lineY, lineZ, switch2DG, switch2DS, switch2DZ)
                        ' Equal values leave no point on the second line to interpolate to, and
                        ' this is reported as ResultError 1.
                        If Math.Abs(lv1 - lv2) < AS_Static.MatheParallelToleranz Then
                            MessenProperties.ResultError = 1
                        Else
                            Dim ratio As Double

                            ' Linear interpolation to where the value reaches zero. For example,
                            ' lv1 = 4 and lv2 = 2 give ratio 4 / (4 − 2) = 2, so the new point is
                            ' the start plus twice the second direction, where 4 + 2·(2 − 4) = 0.
                            ratio = lv1 / (lv1 - lv2)
                            point2DG = MessenProperties.ResultP2.X - (MessenProperties.ResultP2.X - switch2DG) * ratio
                            point2DS = MessenProperties.ResultP2.Y - (MessenProperties.ResultP2.Y - switch2DS) * ratio
                            Dim point2DZ As Double = MessenProperties.ResultP2.Z - (MessenProperties.ResultP2.Z - switch2DZ) * ratio
                            ' Quer_0 records the move along the second line from its start to that
                            ' point, which then replaces ResultP2.
                            MessenProperties.HasResultQuer_0 = True
                            MessenProperties.ResultQuer_0P1 = New AS_Point3d(MessenProperties.ResultP2)
                            MessenProperties.ResultQuer_0P2 = New AS_Point3d(point2DG, point2DS, point2DZ)
                            MessenProperties.ResultP2.X = point2DG
                            MessenProperties.ResultP2.Y = point2DS
                            MessenProperties.ResultP2.Z = point2DZ

                            ' ResultP1 is then moved along point3D_1: the new ResultP1 is ResultP2
                            ' − pointV·point3D_1, and Quer_1 records this move from the old
                            ' ResultP1.
                            pointV = Mathe.TransformBy(MessenProperties.ResultP1.X, MessenProperties.ResultP1.Y, MessenProperties.ResultP1.Z, point3D_1X, point3D_1Y, point3D_1Z, MessenProperties.ResultP2.X, MessenProperties.ResultP2.Y, MessenProperties.ResultP2.Z)
                            point3DX = MessenProperties.ResultP2.X - pointV * point3D_1X
                            point3DY = MessenProperties.ResultP2.Y - pointV * point3D_1Y
                            point3DZ = MessenProperties.ResultP2.Z - pointV * point3D_1Z
                            MessenProperties.HasResultQuer_1 = True
                            MessenProperties.ResultQuer_1P1 = New AS_Point3d(MessenProperties.ResultP1)
                            MessenProperties.ResultQuer_1P2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                            MessenProperties.ResultP1 = New AS_Point3d(point3DX, point3DY, point3DZ)
                            MessenProperties.ResultError = 0
                        End If
                        lineP1 = MessenProperties.MessPunkt2_LineP1
                    End If


                Else
                    ' GetNormalVektor returned non-zero. ResultP2 is shifted by pointV along the
                    ' first line's direction, with ResultP1 as origin, and neither Quer flag is
                    ' set.
                    pointV = Mathe.TransformBy(MessenProperties.ResultP1.X, MessenProperties.ResultP1.Y, MessenProperties.ResultP1.Z, x, y, z,
                                                 MessenProperties.ResultP2.X, MessenProperties.ResultP2.Y, MessenProperties.ResultP2.Z)
                    point3DX = MessenProperties.ResultP2.X - pointV * x
                    point3DY = MessenProperties.ResultP2.Y - pointV * y
                    point3DZ = MessenProperties.ResultP2.Z - pointV * z
                    MessenProperties.ResultP2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                    MessenProperties.ResultError = 0
                End If

            Case 4 'LinieQuer, l1 = Ebene
                'Vektor 2 und 3 ermitteln (dh. der Vektor 1 entspricht ebene aus der Combination) und Punkt1 auf Vektor2 hochziehen
                Dim pointV1 As Double
                Dim pointV2 As Double
                Dim pointVM As Double
                Dim point3DX As Double
                Dim point3DY As Double
                Dim point3DZ As Double

                ' Both end points of the line are evaluated along the plane direction, with the
                ' plane point as origin.
                pointV1 = Mathe.TransformBy(MessenProperties.ResultP2.X, MessenProperties.ResultP2.Y, MessenProperties.ResultP2.Z, x, y, z,
                                           lineP1.X, lineP1.Y, lineP1.Z)
                pointV2 = Mathe.TransformBy(MessenProperties.ResultP2.X, MessenProperties.ResultP2.Y, MessenProperties.ResultP2.Z, x, y, z,
                                           lineP2.X, lineP2.Y, lineP2.Z)

                ' A distance exists only when the two values differ by less than
                ' 3·IdentischToleranz. Their mean pointVM then moves ResultP1, the line midpoint;
                ' for example, 1.0 and 1.002 give 1.001 when that difference is inside the
                ' tolerance. Otherwise ResultError is 2.
                If Math.Abs(pointV1 - pointV2) < (AS_Static.IdentischToleranz * 3) Then
                    ''es ist ein Punkt projeziert auf das Lot
                    pointVM = (pointV1 + pointV2) / 2

                    point3DX = MessenProperties.ResultP1.X - pointVM * x
                    point3DY = MessenProperties.ResultP1.Y - pointVM * y
                    point3DZ = MessenProperties.ResultP1.Z - pointVM * z
                    MessenProperties.HasResultQuer_0 = True
                    MessenProperties.ResultQuer_0P1 = New AS_Point3d(MessenProperties.ResultP2)
                    MessenProperties.ResultQuer_0P2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                    MessenProperties.ResultP2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                    MessenProperties.ResultError = 0
                Else
                    'sonst kein Punkt vorhanden
                    MessenProperties.ResultError = 2
                End If

            Case 5 'Quer Quer
                'Bedingugnen checken ob beide Ebenen parallel stehen
                Dim toler As Double
                Dim isParallel As Boolean
                Dim pointV As Double
                Dim point3DX As Double
                Dim point3DY As Double
                Dim point3DZ As Double

                toler = AS_Static.IdentischToleranz
                ' The planes count as parallel when their two directions agree in every component
                ' within IdentischToleranz, either as given or with one of them negated.
                If (Math.Abs(x - plane_x) < toler) AndAlso (Math.Abs(y - plane_y) < toler) AndAlso (Math.Abs(z - plane_z) < toler) Then
                    isParallel = True
                ElseIf (Math.Abs(x + plane_x) < toler) AndAlso (Math.Abs(y + plane_y) < toler) AndAlso (Math.Abs(z + plane_z) < toler) Then
                    isParallel = True
                Else
                    isParallel = False
                End If

                If isParallel Then
                    ' For parallel planes, ResultP1 is moved by pointV along the first plane's
                    ' direction, with the second plane's point as origin, and the moved point
                    ' replaces ResultP2.
                    pointV = Mathe.TransformBy(MessenProperties.ResultP2.X, MessenProperties.ResultP2.Y, MessenProperties.ResultP2.Z, x, y, z,
                           MessenProperties.ResultP1.X, MessenProperties.ResultP1.Y, MessenProperties.ResultP1.Z)
                    point3DX = MessenProperties.ResultP1.X - pointV * x
                    point3DY = MessenProperties.ResultP1.Y - pointV * y
                    point3DZ = MessenProperties.ResultP1.Z - pointV * z
                    MessenProperties.HasResultQuer_0 = True
                    MessenProperties.ResultQuer_0P1 = New AS_Point3d(MessenProperties.ResultP2)
                    MessenProperties.ResultQuer_0P2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                    MessenProperties.ResultP2 = New AS_Point3d(point3DX, point3DY, point3DZ)
                    MessenProperties.ResultError = 0
                Else
                    MessenProperties.ResultError = 3
                End If

        End Select

        ' Result is written only on success; after any error it keeps its previous value, so
        ' callers must check ResultError before reading it.
        If MessenProperties.ResultError = 0 Then
            MessenProperties.Result = Mathe.Distance3d(MessenProperties.ResultP1.X, MessenProperties.ResultP1.Y, MessenProperties.ResultP1.Z,
                                                                                                    MessenProperties.ResultP2.X, MessenProperties.ResultP2.Y, MessenProperties.ResultP2.Z)
        End If
    End Sub


#End Region
End Class
