''' <summary>
''' Holds one model space, one model view and one draw engine, and its constructor links them to
''' each other in a fixed order. First AS_FunktionsManger.LoadBelegung runs. Then the space gets the
''' view, the engine is built from the view and the space, and finally the view gets the engine.
''' DrawInterface is not set here and stays Nothing until assigned from outside. The nested
''' structures hold only fields with no behaviour; being value types, they are copied on assignment,
''' and a new instance has all numbers zero and all flags False.
''' </summary>
Public Class AS_Panel

    Public DrawInterface As AS_DrawInterface

    ''' <summary>
    ''' Created by field initializers, which run before the constructor body, so this object and
    ''' ModelView already exist when the constructor links them.
    ''' </summary>
    Public ModelSpace As New AS_ModelSpace
    Public ModelView As New AS_ModelView
    ''' <summary>
    ''' Left Nothing until the constructor builds it, because it needs both the view and the space.
    ''' </summary>
    Public DrawEngine As AS_DrawEngine

    Public Sub New()
        ' Runs before any linking, so whatever this shared call prepares is in place before the
        ' draw engine is constructed.
        AS_FunktionsManger.LoadBelegung()

        ' Links the space to the view first, so the space already holds the view when both are
        ' passed to the draw engine.
        ModelSpace.ModelView = ModelView
        ' The view and the engine refer to each other, so the engine is created with the view and
        ' then handed back to it on the next line.
        DrawEngine = New AS_DrawEngine(ModelView, ModelSpace)
        ModelView.SetDrawEngine(DrawEngine)

    End Sub

    ''' <summary>
    ''' Members start at 1, so a zeroed Byte matches neither member. AS_Bearb.KorrekturTyp is a
    ''' plain Byte, where 1 and 2 correspond to Rechts and Links.
    ''' </summary>
    Enum AS_BearbKorrekturTyp As Byte
        Rechts = 1
        Links = 2
    End Enum
    Structure AS_Bearb
        ''' <summary>
        ''' Members take the implicit values 0 to 3 in declaration order, so a zeroed Byte reads as
        ''' BohrungOben. No field in AS_Bearb is declared with this enum type.
        ''' </summary>
        Enum AS_Typ As Byte
            BohrungOben
            Fraesen
            Saegen
            NutTasche
        End Enum
        ''' <summary>
        ''' A default AS_Bearb has Priority 0, IsEnabled False and every size zero, so callers must
        ''' fill in the fields before use.
        ''' </summary>
        Dim Priority As Integer

        Dim IsEnabled As Boolean

        Dim OffsetX As Single
        Dim OffsetY As Single

        Dim Angle As Single
        Dim Neigung As Single

        Dim IsAtEcke As Boolean

        Dim Length As Single
        Dim Width As Single
        Dim Depth As Single
        Dim Diameter As Single

        Dim IsDrillThrough As Boolean

        ''' <summary>
        ''' Depth2 and Diameter2 are separate from Depth and Diameter, so both pairs can be held at
        ''' the same time.
        ''' </summary>
        Dim FromBottom As Boolean
        Dim Depth2 As Single
        Dim Diameter2 As Single

        Dim IsWidthSet As Boolean

        Dim ToolIndex As Integer
        Dim KorrekturTyp As Byte
        Dim FraesTyp As Byte

        Dim FraesEinfahrTyp As Byte
        Dim FraesAusfahrTyp As Byte

        Dim IsInAnklickModus As Boolean
        Dim IsInAnklickEinzelModus As Boolean

        Dim IsInAnklickAlle As Boolean
        Dim IsInAnklickEinzelAlle As Boolean

    End Structure
    ''' <summary>
    ''' One Boolean per setting, all False by default. Some names match fields of AS_BearbSeitlich
    ''' rather than AS_Bearb, for example OffZChanged next to OffsetZ.
    ''' </summary>
    Structure AS_BearbChange

        Dim PriorityChanged As Boolean

        Dim FraesEinfahrChanged As Boolean
        Dim FraesAusfahrChanged As Boolean

        Dim LengthChanged As Boolean
        Dim WidthChanged As Boolean
        Dim DepthChanged As Boolean
        Dim AngleChanged As Boolean

        Dim ToolindexChanged As Boolean
        Dim OffxChanged As Boolean
        Dim OffYChanged As Boolean
        Dim OffZChanged As Boolean
        Dim NeigungChanged As Boolean

        Dim IsDrillTroughChanged As Boolean
        Dim IsMitteChanged As Boolean
        Dim IsFromBottomChanged As Boolean
        Dim IsObenUntenTypChanged As Boolean

        Dim IsFixedWidthChanged As Boolean
    End Structure
    ''' <summary>
    ''' Repeat counts are integers and spacings are singles. IsEnabled starts False, so a default
    ''' instance is switched off.
    ''' </summary>
    Structure AS_BearbRepeat
        Dim IsEnabled As Boolean

        Dim Angle As Single

        Dim OffsetX As Single
        Dim OffsetY As Single

        Dim DistanceX As Single
        Dim DistanceY As Single

        Dim RepeatX As Integer
        Dim RepeatY As Integer

    End Structure

    Structure AS_BearbSeitlich
        Dim OffsetZ As Single

        Dim StartOffset As Single
        Dim StartDistance As Single
        Dim StartDistanceRepeat As Integer

        Dim EndOffset As Single
        Dim EndDistance As Single
        Dim EndDistanceRepeat As Integer

        ''' <summary>
        ''' DistanceTypeIsCount and the Integer DistanceType are independent fields, and nothing
        ''' here keeps them consistent.
        ''' </summary>
        Dim DistanceTypeIsCount As Boolean
        Dim MaxDistance As Single
        Dim Count As Integer
        Dim FromEnd As Boolean

        Dim DistanceType As Integer

        Dim IsfixedLength As Boolean

        Dim IsWithSecondBohrung As Boolean
        Dim IsWithGegenstueck As Boolean

        Dim IsMitteZ As Boolean

        Dim IsWithObenUntenBohrung As Boolean

        Dim WhichSeitenType As Integer

        Dim X As Single
        Dim Y As Single

        Dim X2 As Single
        Dim Y2 As Single

        Dim IsEinzelBearbeitung As Boolean

        Dim IsClockwise As Boolean

        Dim IsFalz As Boolean

    End Structure

    Structure AS_ExportAnsteuerung
        Dim IsAusrissfrei As Boolean
        Dim EnableSparrenbohrung As Boolean
        Dim EnableKervenbreite As Boolean
    End Structure

    ''' <summary>
    ''' Field names match AS_ExportData with the _sp suffix removed. This structure also carries
    ''' wnkl2 to wnkl4 and rich, but has no vorig, layer or SchnittIndex.
    ''' </summary>
    Structure AS_ExportBib_i_sp
        Dim w1 As Single
        Dim h1 As Single
        Dim t1 As Single
        Dim w2 As Single
        Dim h2 As Single
        Dim t2 As Single
        Dim wnkl As Single
        Dim wnkl2 As Single
        Dim wnkl3 As Single
        Dim wnkl4 As Single
        Dim kenn As Integer
        Dim nr11 As Integer
        Dim nr1_spnr As Integer
        Dim farb As Integer
        Dim sicht As Integer
        Dim st_art As Integer
        Dim rich As Integer
    End Structure
    ''' <summary>
    ''' The neighbouring points are stored inline as X_Prev/Y_Prev and X_Next/Y_Next, so each knot
    ''' carries its own copy of both neighbour coordinates.
    ''' </summary>
    Structure AS_ExportBisetKnot
        Dim X As Single
        Dim Y As Single
        Dim X_Prev As Single
        Dim Y_Prev As Single
        Dim X_Next As Single
        Dim Y_Next As Single
        Dim Kenn As Integer
        Dim Color As Integer
        Dim IsEcke As Boolean
        Dim TypNr As Integer
        Dim IsMarkiert As Boolean
        Dim Radius As Single
        Dim RadiusTyp As Integer
        Dim Neigung As Single
    End Structure
    Structure AS_ExportBisetVertex
        Dim X As Single
        Dim Y As Single
        Dim Kenn As Integer
        Dim Color As Integer
    End Structure
    ''' <summary>
    ''' Each vertex stores one point in X, Y, Z and a second point in UntenX, UntenY, UntenZ.
    ''' </summary>
    Structure AS_ExportBisetVertex3d
        Dim IsStartVertex As Boolean
        Dim X As Single
        Dim Y As Single
        Dim Z As Single
        Dim UntenX As Single
        Dim UntenY As Single
        Dim UntenZ As Single
        Dim Kenn As Integer
        Dim Color As Integer
        Dim LineType As Integer
        Dim IsEnabled As Boolean
    End Structure
    Structure AS_ExportData
        Dim w1_sp As Single
        Dim h1_sp As Single
        Dim t1_sp As Single
        Dim w2_sp As Single
        Dim h2_sp As Single
        Dim t2_sp As Single
        Dim wnkl_sp As Single
        Dim kenn_sp As Integer
        Dim vorig_sp As Integer
        Dim sicht_sp As Integer
        Dim nr1_spnr_sp As Integer
        Dim layer_sp As Integer
        Dim st_art_sp As Integer
        Dim nr11_sp As Integer
        Dim farb_sp As Integer
        Dim SchnittIndex As Integer
    End Structure
    Structure AS_ExportDataIndexer
        Dim KennNr As Integer
        Dim StartIndex As Integer
        Dim ObjectIndex As Integer
    End Structure
    ''' <summary>
    ''' The origin and the three axis vectors are stored as separate singles, and nothing here
    ''' enforces unit length or right angles between the axes.
    ''' </summary>
    Structure AS_ExportKoordinatenSystem
        Dim Origin_X As Single
        Dim Origin_Y As Single
        Dim Origin_Z As Single

        Dim VektorX_X As Single
        Dim VektorX_Y As Single
        Dim VektorX_Z As Single

        Dim VektorY_X As Single
        Dim VektorY_Y As Single
        Dim VektorY_Z As Single

        Dim VektorZ_X As Single
        Dim VektorZ_Y As Single
        Dim VektorZ_Z As Single

    End Structure
    ''' <summary>
    ''' Red, Green, Blue and Alpha are Bytes, so each colour channel is limited to 0 to 255.
    ''' </summary>
    Structure AS_ExportObjectProperties
        Dim IsVisible As Boolean
        Dim Geschoss As Integer
        Dim Layer As Integer
        Dim LineWidth As Byte
        Dim LineQbColor As Byte

        Dim Red As Byte
        Dim Green As Byte
        Dim Blue As Byte
        Dim Alpha As Byte

        Dim TextureIndex As Integer

        Dim PosNr As Integer
        Dim BaugruppeNr As Integer

        Dim IsVisPos As Boolean
        Dim IsVisBauGr As Boolean

        Dim IsVisDim As Boolean
        Dim IsVisDim2 As Boolean
        Dim CncTyp As Byte

    End Structure

    Structure AS_ExportOffsets
        Dim Length As Single
        Dim Height As Single
        Dim Width As Single
        Dim Top1 As Single
        Dim Top2 As Single
        Dim Bottom1 As Single
        Dim Bottom2 As Single
        Dim Left1 As Single
        Dim Left2 As Single
        Dim Right1 As Single
        Dim Right2 As Single
        Dim Front1 As Single
        Dim Front2 As Single
        Dim Back1 As Single
        Dim Back2 As Single

        ''' <summary>
        ''' Each WithMiddle and Is...Equal flag below has a matching _Changed flag, which lets the
        ''' flag and its change state be kept separately.
        ''' </summary>
        Dim WithMiddleLength As Boolean
        Dim WithMiddleWidth As Boolean
        Dim WithMiddleHeight As Boolean

        Dim WithMiddleLength_Changed As Boolean
        Dim WithMiddleWidth_Changed As Boolean
        Dim WithMiddleHeight_Changed As Boolean

        Dim IsAllEqual As Boolean
        Dim IsRightEqual As Boolean
        Dim IsFrontEqual As Boolean
        Dim IsBottomEqual As Boolean

        Dim IsAllEqual_Changed As Boolean
        Dim IsRightEqual_Changed As Boolean
        Dim IsFrontEqual_Changed As Boolean
        Dim IsBottomEqual_Changed As Boolean

    End Structure
    ''' <summary>
    ''' The four corners are independent points, and nothing here requires them to form a
    ''' right-angled shape.
    ''' </summary>
    Structure AS_ExportRechteck
        Dim P0X As Single
        Dim P0Y As Single

        Dim P1X As Single
        Dim P1Y As Single

        Dim P2X As Single
        Dim P2Y As Single

        Dim P3X As Single
        Dim P3Y As Single

    End Structure
    Structure AS_ExportRechteck3D
        ''' <summary>
        ''' Kenn is a Byte here, while the other structures declare Kenn as Integer, so values above
        ''' 255 cannot be copied into it unchanged.
        ''' </summary>
        Dim Kenn As Byte

        Dim P0X As Single
        Dim P0Y As Single
        Dim P0Z As Single

        Dim P1X As Single
        Dim P1Y As Single
        Dim P1Z As Single

        Dim P2X As Single
        Dim P2Y As Single
        Dim P2Z As Single

        Dim P3X As Single
        Dim P3Y As Single
        Dim P3Z As Single

    End Structure
    ''' <summary>
    ''' AS_ExportVertex, AS_ExportVertex2D and AS_ExportVertex3D differ only in which of Z, Color
    ''' and Kenn they carry.
    ''' </summary>
    Structure AS_ExportVertex
        Dim X As Single
        Dim Y As Single
        Dim Z As Single
        Dim Kenn As Integer
    End Structure
    Structure AS_ExportVertex2D
        Dim X As Single
        Dim Y As Single
    End Structure
    Structure AS_ExportVertex3D
        Dim X As Single
        Dim Y As Single
        Dim Z As Single

        Dim Color As Integer
        Dim Kenn As Integer

    End Structure
    ''' <summary>
    ''' Carries the same set of values as AS_ExportData, with X1 to Z2 in place of the six w, h and
    ''' t dimensions and without the _sp suffix.
    ''' </summary>
    Structure AS_SaveData
        Dim X1 As Single
        Dim Y1 As Single
        Dim Z1 As Single
        Dim X2 As Single
        Dim Y2 As Single
        Dim Z2 As Single
        Dim Wnkl As Single
        Dim Kenn As Integer
        Dim Vorig As Integer
        Dim Sicht As Integer
        Dim Nr1_spnr As Integer
        Dim Layer As Integer
        Dim St_art As Integer
        Dim Nr11 As Integer
        Dim Farb As Integer
        Dim SchnittIndex As Integer
    End Structure

End Class
