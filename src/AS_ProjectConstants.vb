Imports System.Drawing.Drawing2D

''' <summary>
''' Builds and serves a text font for 3D drawing, alongside small enums for colours, line style and
''' circle type. AS_Font's constructor renders each character code from 32 to 255 of a system font
''' as a pixel-sized outline. It flattens the outline, tessellates it with GL.Tess and appends the
''' resulting vertices to the shared AS_DrawEngine glyph store, keeping each glyph's first and last
''' store index and its advance width. Characters without a usable outline keep only their width.
''' GetGlyph then looks a character up in those two dictionaries.
''' </summary>
Public Module AS_ProjectConstants

    Public Enum Qb15Color
        Black = 0
        ''' <summary>
        ''' Scheibe shares the value 11 with QbColor.Cyan.
        ''' </summary>
        Scheibe = 11 ' helles Cyan wie Glas
    End Enum
    Public Enum Qb25Style
        _____ = 0 ' durchgezogen
    End Enum
    ' Umfang entspricht AS_Circle3D.AS_CircleType.Kreis
    Public Enum AS_Kreisart
        Umfang = 1
    End Enum
    ' die 16 QBasic Farben
    Public Enum QbColor
        ''' <summary>
        ''' The later members have no explicit values, so they count up from 0 and White is 15.
        ''' </summary>
        Black = 0
        DarkBlue
        DarkGreen
        DarkCyan
        DarkRed
        DarkMagenta
        DarkYellow
        Gray
        DarkGray
        Blue
        Green
        Cyan
        Red
        Magenta
        Yellow
        White
    End Enum

    ''' <summary>
    ''' Schrift fuer AS_Text3d: jedes Zeichen 32..255 wird beim Anlegen als Umriss (GraphicsPath) geholt,
    ''' mit GL.Tess in Dreiecke zerlegt und in AS_DrawEngine.glGlyphVertexes abgelegt (Satz mit
    ''' X = -10017 traegt den GL Modus in Y, dann seine Vertexe). Einheiten: Pixel der Schrift in 8 pt.
    ''' </summary>
    Public Class AS_Font
        Public Structure Glyph
            Public StartVertexIndex As Integer
            Public EndVertexIndex As Integer
            Public Width As Double
        End Structure
        Private _Glyphs As New Dictionary(Of Char, Glyph)
        Private _Widths As New Dictionary(Of Char, Double)
        Public ReadOnly Property Name As String
        Public ReadOnly Property GlyphHeight As Double
        Public ReadOnly Property GlyphsEndVertexesCount As Integer

        ' pGlyphVertexes/pGlyphVertexesDimCount: der Puffer der Aufrufer; der Umriss steht hier lokal
        Public Sub New(ByVal pName As String, ByVal pFont As System.Drawing.Font, ByVal pGlyphVertexesDimCount As Integer, ByRef pGlyphVertexes() As AS_glDrawing.GL_glyhpVertex)
            Name = pName
            ' Converts points to pixels at 96 per inch, so a 12 pt font gives an em of 16 px.
            Dim lEm As Single = pFont.SizeInPoints * 96 / 72
            Dim lFamily As FontFamily = pFont.FontFamily
            ' Scales the family's design-unit ascent to pixels; an ascent ratio of 0.9 with a 16
            ' px em gives 14.4.
            Dim lAscent As Double = lEm * lFamily.GetCellAscent(pFont.Style) / lFamily.GetEmHeight(pFont.Style)
            GlyphHeight = lAscent
            Dim lFormat As StringFormat = CType(StringFormat.GenericTypographic.Clone, StringFormat)
            ' Without MeasureTrailingSpaces, a lone space would measure as zero width.
            lFormat.FormatFlags = lFormat.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            ' The 1×1 bitmap only supplies a Graphics for measuring, and the pixel-unit font keeps
            ' MeasureString in the same units as AddString.
            Using lPixelFont As New Font(lFamily, lEm, pFont.Style, GraphicsUnit.Pixel), lBmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(lBmp)
                g.PageUnit = GraphicsUnit.Pixel
                For lCode As Integer = 32 To 255
                    Dim lChar As Char = ChrW(lCode)
                    Dim lWidth As Double = g.MeasureString(lChar.ToString, lPixelFont, New PointF(0, 0), lFormat).Width
                    Using lPath As New GraphicsPath
                        lPath.AddString(lChar.ToString, lFamily, pFont.Style, lEm, New PointF(0, 0), lFormat)
                        ' A path with fewer than 3 points, such as a space, stores only a width,
                        ' so GetGlyph returns 1 for it.
                        If lPath.PointCount < 3 Then
                            _Widths(lChar) = lWidth
                            Continue For
                        End If
                        ' Flattening replaces curves with straight segments, so the outline
                        ' becomes a polygon.
                        lPath.Flatten()
                        Dim lPoints() As PointF = lPath.PathPoints
                        Dim lTypes() As Byte = lPath.PathTypes
                        ' Umriss: Kenn 0 Anfang, 1 weiter, 2 schliesst die Kontur
                        Dim lOutline(lPoints.Length * 2 + 1) As GL.GL_glyhpVertex
                        Dim lCount As Integer = 0
                        For i As Integer = 0 To lPoints.Length - 1
                            ' The low three PathTypes bits are 0 at the start of a figure, which
                            ' closes the previous contour first.
                            If (lTypes(i) And 7) = 0 AndAlso lCount > 0 Then
                                lOutline(lCount).Kenn = 2
                                lCount += 1
                            End If
                            lOutline(lCount).X = lPoints(i).X
                            ' GDI Y grows downward. Subtracting from the ascent puts the baseline
                            ' at 0 with up positive, so y = 2 with ascent 14.4 becomes 12.4.
                            lOutline(lCount).Y = lAscent - lPoints(i).Y
                            lOutline(lCount).Kenn = If((lTypes(i) And 7) = 0, 0, 1)
                            lCount += 1
                        Next
                        lOutline(lCount).Kenn = 2
                        lCount += 1
                        Dim lCodeVertexes() As GL.GL_codeVertex = Nothing
                        Dim lCodeCount As Integer = lCount * 3
                        ' The shared coordinate buffers are only replaced when they are too small
                        ' for this glyph.
                        If GL.CodeVertexX Is Nothing OrElse GL.CodeVertexX.Length < lCodeCount * 2 Then
                            GL.CodeVertexX = New Double(lCodeCount * 2) {}
                            GL.CodeVertexY = New Double(lCodeCount * 2) {}
                        End If
                        ' If tessellation fails, the character keeps only its width and is
                        ' advanced over like a blank.
                        If GL.Tess(lOutline, lCount, lCodeVertexes, lCodeCount) = False Then
                            _Widths(lChar) = lWidth
                            Continue For
                        End If
                        Dim lGlyph As New Glyph
                        lGlyph.Width = lWidth
                        For i As Integer = 0 To lCodeCount - 1
                            ' The glyph records the store index of its first and its last
                            ' tessellated vertex.
                            Dim lIndex As Integer = AS_DrawEngine.glGlyphVertexes_Add()
                            If i = 0 Then lGlyph.StartVertexIndex = lIndex
                            lGlyph.EndVertexIndex = lIndex
                            AS_DrawEngine.glGlyphVertexes(lIndex).X = lCodeVertexes(i).X
                            AS_DrawEngine.glGlyphVertexes(lIndex).Y = lCodeVertexes(i).Y
                        Next
                        _Glyphs(lChar) = lGlyph
                    End Using
                Next
            End Using
            GlyphsEndVertexesCount = AS_DrawEngine.glGlyphVertexesCount
        End Sub
        ''' <summary>
        ''' -1: Zeichen unbekannt, ueberspringen; 1: nur um pWidth vorruecken (z.B. Leerzeichen);
        ''' 0: pGlyph zeichnen.
        ''' </summary>
        Public Function GetGlyph(ByVal pChar As Char, ByRef pGlyph As Glyph, ByRef pWidth As Double) As Integer
            ' Each character lands in at most one of the two dictionaries, and any code outside 32
            ' to 255 returns -1.
            If _Glyphs.TryGetValue(pChar, pGlyph) Then
                pWidth = pGlyph.Width
                Return 0
            End If
            If _Widths.TryGetValue(pChar, pWidth) Then Return 1
            Return -1
        End Function
    End Class 'AS_Font
End Module
