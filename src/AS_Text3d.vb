' Represents a text entity of up to eight lines that draws itself as OpenGL primitives on a given
' coordinate plane and writes itself into a flat save record. The constructor copies the lines,
' resolves a font index through the model view, registers the entity in AS_ModelSpace.Entities
' under its ID and applies the graphic properties. Draw_glDrawLines first calls MeasureText to get
' the block's width, height and margin. It then places the block by the alignment settings and
' emits each glyph's vertices, with optional underline quads and a surrounding box. Colour,
' visibility and style values are read from the shared Entities entry when drawing and saving, so
' that entry must exist for the ID before either call.
Imports Tao.OpenGl

Public Class AS_Text3d
    Inherits AS_Object2D
    Public Enum TextType
        Regular
        Bold
    End Enum
    Public Enum AlighVert
        Top
        Middle
        Bottom
    End Enum

    Public Enum AlighHor
        Left
        Middle
        Right
        ''' <summary>
        ''' Center is another name for Middle, so both have the value 1 and the Select Case in
        ''' Draw_glDrawLines and the Nr11 packing in GetData treat them alike.
        ''' </summary>
        Center = Middle
    End Enum

    ''' <summary>
    ''' Holds eight slots, indexes 0 to 7, after either constructor; Nothing or empty entries are
    ''' skipped when measuring and drawing and take no vertical space.
    ''' </summary>
    Private _Text() As String
    ''' <summary>
    ''' Counted only by the full constructor; setting lines through the default Text property does
    ''' not change it.
    ''' </summary>
    Public ReadOnly Property TextLinesCount() As Integer
        Get
            Return _TextLinesCount
        End Get
    End Property
    Private _TextLinesCount As Integer = 0
    ''' <summary>
    ''' Index into the model view's font list; GetData stores it in the hundreds and above of Z2.
    ''' </summary>
    Private _FontIndex As Integer = 0
    ''' <summary>
    ''' pIndex must be 0 to 7 because _Text has eight slots.
    ''' </summary>
    Default Public Property Text(ByVal pIndex As Integer) As String
        Get
            Return _Text(pIndex)
        End Get
        Set(ByVal value As String)
            _Text(pIndex) = value
        End Set
    End Property
    Private _PositionX As Double
    Private _PositionY As Double
    Public Property AlignTopBottom() As AlighVert
        Get
            Return _AlignTopBottom
        End Get
        Set(ByVal value As AlighVert)
            _AlignTopBottom = value
        End Set
    End Property

    Public Property AlignLeftRight() As AlighHor
        Get
            Return _AlignLeftRight
        End Get
        Set(ByVal value As AlighHor)
            _AlignLeftRight = value
        End Set
    End Property
    Public Property Typ() As TextType
        Get
            Return _Typ
        End Get
        Set(ByVal value As TextType)
            _Typ = value
        End Set
    End Property

    Private _Angle As Double = 0.0
    ''' <summary>
    ''' Text height in model units; Draw_glDrawLines divides it by the font's GlyphHeight to get the
    ''' glyph scale.
    ''' </summary>
    Private _Height As Double = 0.1
    Private _Typ As TextType = TextType.Regular
    Private _Underlined As Boolean = False
    Private _SlantAngle As Double = 0.0 'Schrägstellung / Kursive
    Private _WithBox As Boolean = False
    Private _Unfilled As Boolean = False 'Halbschattierung
    Private _AlignLeftRight As AlighHor = AlighHor.Left
    Private _AlignTopBottom As AlighVert = AlighVert.Top

    Public Property Angle() As Double
        Get
            Return _Angle
        End Get
        Set(ByVal value As Double)
            _Angle = value
        End Set
    End Property

    Public Property Underlined() As Boolean
        Get
            Return _Underlined
        End Get
        Set(ByVal value As Boolean)
            _Underlined = value
        End Set
    End Property

    Public Property WithBox() As Boolean
        Get
            Return _WithBox
        End Get
        Set(ByVal value As Boolean)
            _WithBox = value
        End Set
    End Property

    Public Property PositionX() As Double
        Get
            Return _PositionX
        End Get
        Set(ByVal Value As Double)
            _PositionX = Value
        End Set
    End Property
    Public Property PositionY() As Double
        Get
            Return _PositionY
        End Get
        Set(ByVal Value As Double)
            _PositionY = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves eight empty lines and default styling; no ID is set and no Entities entry is touched.
    ''' </summary>
    Public Sub New()
        ReDim _Text(7)
    End Sub

    Public Sub New(ByVal pID As Integer, ByVal pKoordinatenIndex As Integer, ByVal delX As Double, ByVal delY As Double, ByVal pText() As String, ByVal pFontName As String, ByVal pPositionX As Double, ByVal pPositionY As Double, ByVal pHeight As Double, ByVal pAngle As Double, ByVal pSlantAngle As Double, ByVal pUnderlined As Boolean, ByVal pWithBox As Boolean, ByVal pType As TextType, ByVal pProp As AS_FunktionsManger.AS_GraphicProperties2, ByVal pAlignLeftRight As AlighHor, ByVal pAlignTopBottom As AlighVert, ByVal pEbene As AS_CoordinatenSystem, ByVal pUpdate_glModel As Boolean, ByVal pModelview As AS_ModelView, ByVal pIsPreview As Boolean, ByVal pFontIndex As Integer)

        ' Copies lines until the first Nothing or until eight lines, counting them; pText needs a
        ' Nothing entry or at least eight elements, because the loop indexes it without a length
        ' check.
        ReDim _Text(7)
        Dim i As Integer = 0
        Do
            If pText(i) Is Nothing Then Exit Do
            _Text(i) = pText(i)
            _TextLinesCount += 1
            i += 1
        Loop Until i = 8

        Dim fontBold As Boolean = False
        ' A bold font is requested for Bold or for a raw type value of 3; any other type asks for
        ' the regular font.
        If pType = AS_Text3d.TextType.Bold Or pType = 3 Then fontBold = True
        ' A non-negative pFontIndex is used directly, skipping the lookup by name in the model
        ' view.
        If pFontIndex > -1 Then
            _FontIndex = pFontIndex
        Else
            _FontIndex = pModelview.FontGetIndex(pFontName, fontBold, pIsPreview)
        End If

        _Height = pHeight
        ' delX and delY shift the stored insertion point, so the entity keeps the already offset
        ' position.
        _PositionX = pPositionX + delX
        _PositionY = pPositionY + delY

        _Underlined = pUnderlined
        _WithBox = pWithBox
        _Underlined = pUnderlined
        _WithBox = pWithBox
        _Angle = Mathe.FormatAngle(pAngle)
        _SlantAngle = Mathe.FormatAngle(pSlantAngle)

        _Typ = pType
        _AlignLeftRight = pAlignLeftRight
        _AlignTopBottom = pAlignTopBottom

        ' The Entities entry for pID is marked as a Text entity that is not deleted, so that entry
        ' must already exist.
        Me.ID = pID
        AS_ModelSpace.Entities(Me.ID).EntityTyp = AS_ModelSpace.AS_EntityType.Text
        AS_ModelSpace.Entities(pID).IsDeleted = False

        Me.SetProperties(pProp)
        EbenenIndex = pKoordinatenIndex

        BoundingBox = New AS_BoundingBox
        BoundingBeam = New AS_BoundingBeam

        ' When pUpdate_glModel is True the constructor returns before UpdateBoundingBox, keeping
        ' the empty BoundingBox created just above.
        If pUpdate_glModel = True Then Exit Sub

        UpdateBoundingBox((pEbene))
    End Sub

    ''' <summary>
    ''' Draws in the current GL context using the entity colour and returns without drawing when
    ''' pModelview does not know the font index or MeasureText reports an empty block. Each glyph
    ''' vertex is sheared by the slant in glyph units, scaled by f, rotated by _Angle about the
    ''' insertion point, mapped onto pEbene as Origin + x*VektorX + y*VektorY and sent as (X, Z,
    ''' -Y).
    ''' </summary>
    Public Sub Draw_glDrawLines(ByVal pEbene As AS_CoordinatenSystem, ByVal pModelview As AS_ModelView)
        Dim qbR, qbG, qbB As Byte
        Dim BeginApplied As Boolean = False
        Dim g As AS_Font.Glyph = Nothing

        Mathe.GetRGB(AS_ModelSpace.Entities(Me.ID).LineQbColor, qbR, qbG, qbB)

        BoundingBox = New AS_BoundingBox
        Dim entityNotVisible As Boolean = False
        If AS_ModelSpace.Entities(Me.ID).IsVisible = False Then entityNotVisible = True
        If AS_ModelSpace.Entities(Me.ID).IsDeleted = True Then entityNotVisible = True
        ' Reset before the font check, so it happens even when nothing is drawn.
        AS_ModelSpace.Entities(Me.ID).glLineStartIndex = -1
        Dim font As AS_Font = Nothing
        If pModelview.GetFont(Me._FontIndex, font) = False Then Exit Sub

        Dim maxVertexes As Integer = 100 * Me._Text.Length
        Dim vertexIndex As Integer = 0
        Dim vertexes(,) As Double = New Double(maxVertexes, 2) {}
        Dim slantTangens As Double = Mathe.Tan(Me._SlantAngle)
        Dim cosAngle As Double = Mathe.Cos(Me._Angle)
        Dim sinAngle As Double = Mathe.Sin(Me._Angle)

        ' Scale from glyph units to model units; for example a height of 0.5 with a GlyphHeight of
        ' 10 gives 0.05.
        Dim f As Double = Me._Height / font.GlyphHeight

        Dim x As Double = 0.0
        Dim y As Double = 0.0
        Dim X3 As Double = 0.0
        Dim Y3 As Double = 0.0

        Dim vx As Double = 0.0
        Dim vy As Double = 0.0
        Dim w As Double = 0.0
        Dim h As Double = 0.0
        Dim margin As Double = 0.0

        Dim vertexCount As Integer = -1
        Dim vertexBeginApplied As Boolean = False

        If Me.MeasureText(font, w, h, margin) <> 0 Then
            Dim w1 As Double = w
            Dim h1 As Double = h
            ' The underline is 7 percent of the glyph height thick, and its centre lies 23.5
            ' percent of the glyph height below each line's baseline.
            Dim glyphHeight As Double = font.GlyphHeight * 0.07
            Dim lineYOffset As Double = font.GlyphHeight * 0.235
            Dim beginOffset As Double = 0.0
            ' w holds the measured width including both margins and is replaced by the x where the
            ' first glyph starts; for a width of 46 and a margin of 3, Left gives 3, Middle gives
            ' -20 and Right gives -43.
            Select Case Me._AlignLeftRight
                Case AlighHor.Left 'left
                    w = margin
                Case AlighHor.Middle 'middle
                    w = -w / 2 + margin
                Case AlighHor.Right 'right
                    w = -w + margin
            End Select
            ' Left edge of the box, one margin left of the first glyph: 0, -23 or -46 in the
            ' example above.
            Dim Xs As Double = w - margin
            Dim Ys As Double = 0.0
            ' vy is the first line's baseline, one glyph height plus the margin below the box top;
            ' Ys is the box bottom, so the box spans Ys to Ys + h1, and Bottom keeps Ys at 0.
            Select Case Me._AlignTopBottom
                Case AlighVert.Top 'top
                    vy = -font.GlyphHeight - margin
                    Ys = -h1
                Case AlighVert.Middle 'middle
                    vy = h / 2 - font.GlyphHeight - margin
                    Ys = -h1 / 2
                Case AlighVert.Bottom 'bottom
                    vy = h - font.GlyphHeight - margin
            End Select

            GL.glColor4f(qbR / 255.0, qbG / 255.0, qbB / 255.0, 1)
            ' The plane normal uses the same (X, Z, -Y) order as the vertices.
            GL.glNormal3f(pEbene.VektorZ.X, pEbene.VektorZ.Z, -pEbene.VektorZ.Y)
            Dim textZeile As Integer = 0
            Do
                If Not Me._Text(textZeile) Is Nothing Then
                    If Me._Text(textZeile).Length > 0 Then
                        vx = w
                        Dim j As Integer
                        Dim texte() As Char = Me._Text(textZeile).ToCharArray
                        Dim glyphBreite As Double = 0.0
                        Dim glyphCharset As Integer = 0

                        For j = 0 To texte.Length - 1
                            glyphBreite = 0
                            glyphCharset = 0
                            ' The result picks the case: a negative value skips the character with
                            ' no advance, 1 only advances by the returned width without drawing,
                            ' and any other value draws glyph g from the shared vertex table.
                            glyphCharset = font.GetGlyph(texte(j), g, glyphBreite)
                            If glyphCharset > -1 Then
                                If glyphCharset = 1 Then
                                    vx += glyphBreite
                                    ' Keeps the last advance so that the underline covers only
                                    ' this character's cell.
                                    beginOffset = glyphBreite
                                Else
                                    BeginApplied = False
                                    For i As Integer = g.StartVertexIndex To g.EndVertexIndex
                                        ' A vertex whose X equals -10017 is a command rather than
                                        ' a point: it closes any open primitive, and its Y is
                                        ' passed to glBegin as the next primitive mode.
                                        If AS_DrawEngine.glGlyphVertexes(i).X = -10017 Then
                                            If BeginApplied = True Then GL.glEnd()
                                            BeginApplied = True
                                            Select Case AS_DrawEngine.glGlyphVertexes(i).Y
                                                Case 6
                                                    GL.glBegin(6)
                                                Case 5
                                                    GL.glBegin(5)
                                                Case 4
                                                    GL.glBegin(4)
                                                Case 2
                                                    GL.glBegin(2)
                                                Case 3
                                                    GL.glBegin(3)
                                            End Select

                                        Else
                                            ' The slant adds tan(slant) times the glyph-space Y to
                                            ' X, so points higher above the baseline move further
                                            ' sideways.
                                            X3 = vx + AS_DrawEngine.glGlyphVertexes(i).X + slantTangens * AS_DrawEngine.glGlyphVertexes(i).Y
                                            Y3 = vy + AS_DrawEngine.glGlyphVertexes(i).Y
                                            x = Me._PositionX + X3 * f * cosAngle + Y3 * f * -sinAngle
                                            y = Me._PositionY + X3 * f * sinAngle + Y3 * f * cosAngle
                                            GL.glVertex3f(pEbene.Origin.X + x * pEbene.VektorX.X + y * pEbene.VektorY.X, pEbene.Origin.Z + x * pEbene.VektorX.Z + y * pEbene.VektorY.Z, -(pEbene.Origin.Y + x * pEbene.VektorX.Y + y * pEbene.VektorY.Y))
                                        End If
                                    Next i
                                    ' Closes the last primitive opened for this glyph.
                                    If BeginApplied = True Then GL.glEnd()
                                    vx += g.Width
                                    beginOffset = g.Width
                                End If
                                If Me._Underlined = True Then
                                    ' Mode 7 is GL_QUADS, giving one quad per character from vx -
                                    ' beginOffset to vx, built without the slant shear.
                                    GL.glBegin(7)
                                    x = (vx - beginOffset) * f
                                    y = (vy - lineYOffset + glyphHeight / 2) * f
                                    X3 = Me._PositionX + x * cosAngle + y * -sinAngle
                                    Y3 = Me._PositionY + x * sinAngle + y * cosAngle
                                    GL.glVertex3f(pEbene.Origin.X + X3 * pEbene.VektorX.X + Y3 * pEbene.VektorY.X, pEbene.Origin.Z + X3 * pEbene.VektorX.Z + Y3 * pEbene.VektorY.Z, -(pEbene.Origin.Y + X3 * pEbene.VektorX.Y + Y3 * pEbene.VektorY.Y))
                                    x = vx * f
                                    y = (vy - lineYOffset + glyphHeight / 2) * f
                                    X3 = Me._PositionX + x * cosAngle + y * -sinAngle
                                    Y3 = Me._PositionY + x * sinAngle + y * cosAngle
                                    GL.glVertex3f(pEbene.Origin.X + X3 * pEbene.VektorX.X + Y3 * pEbene.VektorY.X, pEbene.Origin.Z + X3 * pEbene.VektorX.Z + Y3 * pEbene.VektorY.Z, -(pEbene.Origin.Y + X3 * pEbene.VektorX.Y + Y3 * pEbene.VektorY.Y))
                                    x = vx * f
                                    y = (vy - lineYOffset - glyphHeight / 2) * f
                                    X3 = Me._PositionX + x * cosAngle + y * -sinAngle
                                    Y3 = Me._PositionY + x * sinAngle + y * cosAngle
                                    GL.glVertex3f(pEbene.Origin.X + X3 * pEbene.VektorX.X + Y3 * pEbene.VektorY.X, pEbene.Origin.Z + X3 * pEbene.VektorX.Z + Y3 * pEbene.VektorY.Z, -(pEbene.Origin.Y + X3 * pEbene.VektorX.Y + Y3 * pEbene.VektorY.Y))
                                    x = (vx - beginOffset) * f
                                    y = (vy - lineYOffset - glyphHeight / 2) * f
                                    X3 = Me._PositionX + x * cosAngle + y * -sinAngle
                                    Y3 = Me._PositionY + x * sinAngle + y * cosAngle
                                    GL.glVertex3f(pEbene.Origin.X + X3 * pEbene.VektorX.X + Y3 * pEbene.VektorY.X, pEbene.Origin.Z + X3 * pEbene.VektorX.Z + Y3 * pEbene.VektorY.Z, -(pEbene.Origin.Y + X3 * pEbene.VektorX.Y + Y3 * pEbene.VektorY.Y))
                                    GL.glEnd()
                                End If
                            End If
                        Next j
                        ' Moves down 1.5 glyph heights, the same line pitch that MeasureText uses
                        ' for the block height.
                        vy -= font.GlyphHeight * 1.5
                    End If
                End If
                textZeile += 1
            Loop Until textZeile = 8
            ' Mode 3 is GL_LINE_STRIP; five corners, with the first repeated at the end, close the
            ' rectangle around the whole measured block including margins.
            If Me._WithBox = True Then
                GL.glBegin(3)
                x = Xs * f
                y = Ys * f
                X3 = Me._PositionX + x * cosAngle + y * -sinAngle
                Y3 = Me._PositionY + x * sinAngle + y * cosAngle
                GL.glVertex3f(pEbene.Origin.X + X3 * pEbene.VektorX.X + Y3 * pEbene.VektorY.X, pEbene.Origin.Z + X3 * pEbene.VektorX.Z + Y3 * pEbene.VektorY.Z, -(pEbene.Origin.Y + X3 * pEbene.VektorX.Y + Y3 * pEbene.VektorY.Y))
                x = (Xs + w1) * f
                y = Ys * f
                X3 = Me._PositionX + x * cosAngle + y * -sinAngle
                Y3 = Me._PositionY + x * sinAngle + y * cosAngle
                GL.glVertex3f(pEbene.Origin.X + X3 * pEbene.VektorX.X + Y3 * pEbene.VektorY.X, pEbene.Origin.Z + X3 * pEbene.VektorX.Z + Y3 * pEbene.VektorY.Z, -(pEbene.Origin.Y + X3 * pEbene.VektorX.Y + Y3 * pEbene.VektorY.Y))
                x = (Xs + w1) * f
                y = (Ys + h1) * f
                X3 = Me._PositionX + x * cosAngle + y * -sinAngle
                Y3 = Me._PositionY + x * sinAngle + y * cosAngle
                GL.glVertex3f(pEbene.Origin.X + X3 * pEbene.VektorX.X + Y3 * pEbene.VektorY.X, pEbene.Origin.Z + X3 * pEbene.VektorX.Z + Y3 * pEbene.VektorY.Z, -(pEbene.Origin.Y + X3 * pEbene.VektorX.Y + Y3 * pEbene.VektorY.Y))
                x = Xs * f
                y = (Ys + h1) * f
                X3 = Me._PositionX + x * cosAngle + y * -sinAngle
                Y3 = Me._PositionY + x * sinAngle + y * cosAngle
                GL.glVertex3f(pEbene.Origin.X + X3 * pEbene.VektorX.X + Y3 * pEbene.VektorY.X, pEbene.Origin.Z + X3 * pEbene.VektorX.Z + Y3 * pEbene.VektorY.Z, -(pEbene.Origin.Y + X3 * pEbene.VektorX.Y + Y3 * pEbene.VektorY.Y))
                x = Xs * f
                y = Ys * f
                X3 = Me._PositionX + x * cosAngle + y * -sinAngle
                Y3 = Me._PositionY + x * sinAngle + y * cosAngle
                GL.glVertex3f(pEbene.Origin.X + X3 * pEbene.VektorX.X + Y3 * pEbene.VektorY.X, pEbene.Origin.Z + X3 * pEbene.VektorX.Z + Y3 * pEbene.VektorY.Z, -(pEbene.Origin.Y + X3 * pEbene.VektorX.Y + Y3 * pEbene.VektorY.Y))
                GL.glEnd()
            End If
        End If
    End Sub


    Public Function MeasureText(ByVal font As AS_Font, ByRef pWidth As Double, ByRef pHeight As Double, ByRef pMargin As Double) As Double
        Dim g As New AS_Font.Glyph
        Dim breite As Double = 0.0

        pWidth = 0.0
        pHeight = 0.0
        For i As Integer = 0 To 7
            If Not Me._Text(i) Is Nothing Then
                If Me._Text(i).Length > 0 Then
                    Dim texte() As Char = Me._Text(i).ToCharArray
                    Dim glyphCharset As Integer = 0
                    Dim breiteGlyph As Double = 0.0

                    breite = 0.0
                    For j As Integer = 0 To texte.Length - 1
                        glyphCharset = font.GetGlyph(texte(j), g, breiteGlyph)
                        If glyphCharset > -1 Then
                            If glyphCharset = 1 Then
                                breite += breiteGlyph
                            Else
                                breite += g.Width
                            End If
                        End If
                    Next j
                    If breite > pWidth Then pWidth = breite

                    pHeight += font.GlyphHeight * 1.5
                End If
            End If
        Next i
        If pHeight > AS_Static.IdentischToleranz And pWidth > AS_Static.IdentischToleranz Then
            pMargin = font.GlyphHeight * 0.3
            pHeight += pMargin
            pWidth += pMargin * 2
            Return -1
        End If
        Return 0.0
    End Function
    Public Sub UpdateBoundingBox(ByVal pEbene As AS_CoordinatenSystem)
        Dim u As Integer
        Dim vertexes(,) As Double
        ' Replaces BoundingBox with a new instance on each call, so no earlier extents carry over.
        BoundingBox = New AS_BoundingBox()
        For i As Integer = 0 To u - 1
            If i = 0 Then
                BoundingBox.Begin(vertexes(i, 0), vertexes(i, 1), vertexes(i, 2))
            Else
                BoundingBox.NextPoint(vertexes(i, 0), vertexes(i, 1), vertexes(i, 2), 0)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Appends one record: pDataIndex is incremented first, so the caller passes the index of the
    ''' last filled slot and pData must have room for the next one. Generic record fields carry the
    ''' text settings, for example Z1 holds the angle and X2 the height.
    ''' </summary>
    Public Sub GetData(ByRef pDataIndex As Integer, ByRef pData() As AS_Panel.AS_SaveData)
        pDataIndex += 1
        pData(pDataIndex).Kenn = 261
        If AS_ModelSpace.Entities(ID).IsVisible = True Then
            pData(pDataIndex).Sicht = 1
        Else
            pData(pDataIndex).Sicht = 0
        End If
        pData(pDataIndex).X1 = _PositionX
        pData(pDataIndex).Y1 = _PositionY
        pData(pDataIndex).Z1 = _Angle
        pData(pDataIndex).X2 = _Height
        pData(pDataIndex).Y2 = _SlantAngle


        ' Style flags as bits: 1 for underlined, 2 for the box, 4 for unfilled.
        Dim aeufterSchrift As Integer = 0

        If Me._Underlined = True Then aeufterSchrift += 1
        If Me._WithBox = True Then aeufterSchrift += 2
        If Me._Unfilled = True Then aeufterSchrift += 4

        ' Font index and flags share Z2; font 3 with underline and box gives 3 * 100 + 3 = 303,
        ' which decodes only while the flags stay below 100.
        pData(pDataIndex).Z2 = _FontIndex * 100 + aeufterSchrift

        pData(pDataIndex).Nr1_spnr = EbenenIndex
        ' Wnkl carries the number of lines copied by the constructor.
        pData(pDataIndex).Wnkl = _TextLinesCount
        pData(pDataIndex).St_art = _Typ
        ' Packs line width, stipple and colour into one value; width 2, stipple 1 and colour 5
        ' give 2105, which decodes only while the colour is below 100 and the stipple below 10.
        pData(pDataIndex).Farb = AS_ModelSpace.Entities(ID).LineWidth * 1000 + AS_ModelSpace.Entities(ID).LineStiple * 100 + AS_ModelSpace.Entities(ID).LineQbColor
        ' Two-digit alignment code: Right (2) with Bottom (2) gives 22, and Center with Top gives
        ' 10.
        pData(pDataIndex).Nr11 = _AlignLeftRight * 10 + _AlignTopBottom
        ' Storey in the ten-thousands and layer below it; Geschoss 1 with Layer 12 gives 10012.
        pData(pDataIndex).Layer = AS_ModelSpace.Entities(ID).Geschoss * 10000 + AS_ModelSpace.Entities(ID).Layer


    End Sub
End Class
