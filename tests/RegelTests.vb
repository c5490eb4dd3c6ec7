Imports Xunit
Imports System.Drawing
Imports System.IO
Imports CyviNor
Imports CyviNor.AS_FunktionsManger

''' <summary>
''' Die Regeln, auf denen die Aufgaben ruhen: der .a3d Leser, die Messergebnisse mit ihren Fehlern
''' und der DXF Leser.
''' </summary>
Public Class RegelTests

    ''' <summary>
    ''' Checks the .a3d reader, the measurement results with their error codes and the DXF reader
    ''' against small hand-built inputs. Laden writes an A3d file, opens it through the drawing
    ''' interface on the interface thread and returns the panel's model space, and Typen lists the
    ''' viewer types of its entities in order. Messen puts two selections into MessenProperties,
    ''' calls Messen_GetResult and returns an error as a negative number. The DXF test writes
    ''' code/value pairs to a temporary file and inspects the loaded CADImage. All tests share the
    ''' same main window and interface thread.
    ''' </summary>
    Private Shared Function Laden(ByVal pDatei As A3d, ByVal pName As String) As AS_ModelSpace
        Dim lPfad As String = pDatei.Speichern(pName)
        Ausfuehren(Sub() Schnittstelle().FileOpen(lPfad))
        Return CType(Feld(Hauptfenster, "_Panel"), AS_Panel).ModelSpace
    End Function

    ''' <summary>
    ''' Entities that are not AS_ViewerObject are skipped, so the list keeps the file order of
    ''' viewer objects only.
    ''' </summary>
    Private Shared Function Typen(ByVal pModell As AS_ModelSpace) As List(Of AS_ViewerObject.AS_Typ)
        Dim l As New List(Of AS_ViewerObject.AS_Typ)
        For i As Integer = 0 To pModell.EntitiesCount - 1
            If TypeOf pModell(i) Is AS_ViewerObject Then l.Add(CType(pModell(i), AS_ViewerObject).Type)
        Next
        Return l
    End Function

    <Fact>
    Public Sub A3d_Texte_Projektart_und_Bauteiltypen()
        Dim d As New A3d
        ' Projekt in drei Stuecken: Anfang (Endung 0), Mitte (1), Ende (2); 905 wird uebergangen
        Dim lTeile() As String = {"Einfamilienhaus am", " See, Bauabschnitt ", "Nord"}
        ' The pieces carry spaces at their edges, so the expected project name shows they are
        ' joined without trimming.
        For i As Integer = 0 To 2
            d.Text(902, lTeile(i), i)
        Next
        d.Text(905, "nichts")
        ' Four objects, each one cube; the assert expects their types in file order for codes
        ' 2003, 999, 76 and 83, and a project type of Geschossbau.
        For Each lTyp As Integer In {2003, 999}
            d.Objekt(lTyp) : d.Quader(Color.Gray, Color.Gray, 0, 0, 0, 1, 1, 1)
        Next
        For Each lTyp As Integer In {76, 83}
            ' The orange cubes sit at x 2 to 3, beside the gray ones at 0 to 1.
            d.Objekt(lTyp) : d.Quader(Color.FromArgb(250, 130, 0), Color.FromArgb(250, 130, 0), 2, 0, 0, 3, 1, 1)
        Next
        Dim lModell = Laden(d, "regel1.a3d")
        Assert.Equal("Einfamilienhaus am See, Bauabschnitt Nord", ProjektProperties.Projekt)
        Assert.Equal(AS_ProjektProperties.ENUM_ProjektType.Geschossbau, CType(ProjektProperties.Type, AS_ProjektProperties.ENUM_ProjektType))
        Assert.Equal(New AS_ViewerObject.AS_Typ() {AS_ViewerObject.AS_Typ.Handlauf_li, AS_ViewerObject.AS_Typ.Stufe, AS_ViewerObject.AS_Typ.Pfette, AS_ViewerObject.AS_Typ.TuerFenster}, Typen(lModell).ToArray())
        ' Dachteile (Typ 16 und mehr) haben kein Kaestchen und bleiben sichtbar
        Assert.True(Punkte(Bild(), Function(c) CInt(c.R) > c.G + 60 AndAlso CInt(c.G) > c.B + 60) > 50)
    End Sub

    <Fact>
    Public Sub A3d_Kanten_nur_bei_Normale_12()
        Dim d As New A3d
        ' A single face with a color record and record 11 gives the baseline line count.
        d.Objekt(1001)
        d.Satz(4, 200, 160, 100, 255, 0)
        d.Satz(11, 0, 0, 1)
        d.Satz(0, 0, 0, 0) : d.Satz(1, 1, 0, 0) : d.Satz(1, 1, 1, 0) : d.Satz(2, 0, 1, 0)
        Laden(d, "regel2.a3d")
        Dim lOhne As Integer = AS_DrawEngine.glDrawLinesCount
        Dim e As New A3d
        ' The cube must add at least 12 drawn lines, one for each edge of a box.
        e.Objekt(1001) : e.Quader(Color.Gray, Color.Gray, 0, 0, 0, 1, 1, 1)
        Laden(e, "regel3.a3d")
        Assert.True(AS_DrawEngine.glDrawLinesCount >= lOhne + 12)
    End Sub

    <Fact>
    Public Sub A3d_Textur_aus_dem_Ordner_Texturen()
        ' Writes a 64x64 yellow bitmap into the Texturen folder beside the program, which text 1
        ' names.
        Dim lOrdner As String = Path.Combine(System.Windows.Forms.Application.StartupPath, "Texturen")
        Directory.CreateDirectory(lOrdner)
        Using lTextur As New Bitmap(64, 64)
            Graphics.FromImage(lTextur).Clear(Color.Yellow)
            lTextur.Save(Path.Combine(lOrdner, "holz.bmp"), Imaging.ImageFormat.Bmp)
        End Using
        ' Text 1013: Textur 1; die Flaeche traegt im Farbsatz (4) Y = 1 und in den Ecken S, T
        Dim d As New A3d
        d.Text(1, "holz.bmp")
        d.Objekt(1001)
        d.Satz(4, 60, 120, 200, 255, 1)
        d.Satz(12, 0, 0, 1)
        d.Satz(0, 0, 0, 0.2, 0, 0) : d.Satz(1, 1, 0, 0.2, 1, 0) : d.Satz(1, 1, 1, 0.2, 1, 1) : d.Satz(2, 0, 1, 0.2, 0, 1)
        ' Unlike Laden, this opens through the toolbar button and the real file dialog.
        Oeffnen(Hauptfenster.toolOeffnen, d.Speichern("textur.a3d"))
        ' Looks for yellowish pixels, with red and green above 150 and blue at least 100 below
        ' red.
        Assert.True(Punkte(Bild(), Function(c) c.R > 150 AndAlso c.G > 150 AndAlso CInt(c.B) < c.R - 100) > 50)
    End Sub

    Private Shared Function P(ByVal x As Double, ByVal y As Double, ByVal z As Double) As AS_Point3d
        Return New AS_Point3d(x, y, z)
    End Function

    ' misst zwischen zwei Auswahlen; Ebene: Punkt und Normale
    Private Shared Function Messen(ByVal t1 As AS_MessP_Type, ByVal a1 As AS_Point3d, ByVal b1 As AS_Point3d, ByVal t2 As AS_MessP_Type, ByVal a2 As AS_Point3d, ByVal b2 As AS_Point3d) As Double
        MessenProperties.MessPunkt1_Type = t1 : MessenProperties.MessPunkt1_LineP1 = a1 : MessenProperties.MessPunkt1_LineP2 = b1
        MessenProperties.MessPunkt2_Type = t2 : MessenProperties.MessPunkt2_LineP1 = a2 : MessenProperties.MessPunkt2_LineP2 = b2
        Messen_GetResult()
        ' An error comes back negated, so one Double carries both a distance and an error code
        ' such as -2.
        If MessenProperties.ResultError <> 0 Then Return -MessenProperties.ResultError
        Return MessenProperties.Result
    End Function

    <Fact>
    Public Sub Messen_Abstaende_und_Fehlerfaelle()
        ' Assertion failures inside this block reach xUnit as the wrapped exception thrown by
        ' Ausfuehren.
        Ausfuehren(Sub()
                       Dim o = P(0, 0, 0)
                       Dim z = P(0, 0, 1)
                       ' (0,0,0) to (3,4,0) is 5; (2,0,5) lies 5 from the x axis.
                       Assert.Equal(5.0, Messen(AS_MessP_Type.Point, P(0, 0, 0), Nothing, AS_MessP_Type.Point, P(3, 4, 0), Nothing), 6)
                       Assert.Equal(5.0, Messen(AS_MessP_Type.Point, P(2, 0, 5), Nothing, AS_MessP_Type.Line, o, P(10, 0, 0)), 6)
                       ' (1,2,3) is 3 above the plane z = 0; the parallel lines at (y 0, z 2) and
                       ' (y 5, z 0) are sqrt(25 + 4) apart.
                       Assert.Equal(3.0, Messen(AS_MessP_Type.Point, P(1, 2, 3), Nothing, AS_MessP_Type.Plane, o, z), 6)
                       Assert.Equal(Math.Sqrt(29), Messen(AS_MessP_Type.Line, P(0, 0, 2), P(1, 0, 2), AS_MessP_Type.Line, P(0, 5, 0), P(1, 5, 0)), 6)
                       ' eine Linie kuerzer als die Toleranz misst als Punkt senkrecht zur anderen Linie
                       Assert.Equal(5.0, Messen(AS_MessP_Type.Line, P(2, 0, 5), P(2, 0, 5), AS_MessP_Type.Line, o, P(10, 0, 0)), 6)
                       ' Swapping the two selections must give the same 5.
                       Assert.Equal(5.0, Messen(AS_MessP_Type.Line, o, P(10, 0, 0), AS_MessP_Type.Line, P(2, 0, 5), P(2, 0, 5)), 6)
                       ' A line parallel to the plane at height 1 measures 1, while a line along
                       ' the plane's normal is expected to give error 2.
                       Assert.Equal(1.0, Messen(AS_MessP_Type.Line, P(0, 0, 1), P(1, 0, 1), AS_MessP_Type.Plane, o, z), 6)
                       Assert.Equal(-2.0, Messen(AS_MessP_Type.Line, o, P(0, 0, 1), AS_MessP_Type.Plane, o, z))
                       ' Parallel planes at z 0.2 and 1 are 0.8 apart; the offset of 5 in x and y
                       ' does not count.
                       Assert.Equal(0.8, Messen(AS_MessP_Type.Plane, P(0, 0, 0.2), z, AS_MessP_Type.Plane, P(5, 5, 1), z), 6)
                       ' Planes with normals z and x are not parallel and are expected to give
                       ' error 3; a second selection of None gives error 4.
                       Assert.Equal(-3.0, Messen(AS_MessP_Type.Plane, o, z, AS_MessP_Type.Plane, o, P(1, 0, 0)))
                       Assert.Equal(-4.0, Messen(AS_MessP_Type.Point, o, Nothing, AS_MessP_Type.None, o, Nothing))
                   End Sub)
    End Sub

    <Fact>
    Public Sub Dxf_Leser_fuellt_Layer_Elemente_und_Bloecke()
        Dim lZeilen As New List(Of String)
        ' Each call adds the group code line and then its value line, as DXF expects.
        Dim Paar = Sub(c As Integer, v As String) lZeilen.AddRange({c.ToString(), v})
        Paar(0, "SECTION") : Paar(2, "TABLES") : Paar(0, "TABLE") : Paar(2, "LAYER")
        ' The layer color -5 is expected back as 5.
        Paar(0, "LAYER") : Paar(2, "Wand") : Paar(62, "-5")
        Paar(0, "ENDTAB") : Paar(0, "ENDSEC")
        Paar(0, "SECTION") : Paar(2, "ENTITIES")
        Paar(0, "LINE") : Paar(8, "Wand") : Paar(10, "1.5") : Paar(20, "2") : Paar(30, "0") : Paar(11, "4") : Paar(21, "6") : Paar(31, "0")
        ' Layer Neu is not in the table, and the reader is expected to add it as the second layer
        ' with index 1.
        Paar(0, "CIRCLE") : Paar(8, "Neu") : Paar(62, "3") : Paar(10, "0") : Paar(20, "0") : Paar(40, "2.5")
        ' Code 90 announces three vertices and flag 1 marks the polyline closed, which the asserts
        ' check.
        Paar(0, "LWPOLYLINE") : Paar(8, "Wand") : Paar(90, "3") : Paar(70, "1") : Paar(10, "0") : Paar(20, "0") : Paar(10, "1") : Paar(20, "0") : Paar(10, "1") : Paar(20, "1")
        Paar(0, "POLYLINE") : Paar(8, "Wand") : Paar(70, "64")
        Paar(0, "VERTEX") : Paar(10, "0") : Paar(20, "0") : Paar(30, "0") : Paar(70, "192")
        ' This vertex carries three face indices; the negative second index must be kept as -2.
        Paar(0, "VERTEX") : Paar(10, "0") : Paar(20, "0") : Paar(30, "0") : Paar(70, "128") : Paar(71, "1") : Paar(72, "-2") : Paar(73, "3")
        Paar(0, "SEQEND")
        ' The insert names block Tuer, which is defined only later in BLOCKS, yet the assert finds
        ' it resolved with scale 2 in X and angle 90.
        Paar(0, "INSERT") : Paar(8, "Wand") : Paar(2, "Tuer") : Paar(10, "5") : Paar(20, "0") : Paar(41, "2") : Paar(50, "90")
        Paar(0, "ENDSEC")
        Paar(0, "SECTION") : Paar(2, "BLOCKS")
        Paar(0, "BLOCK") : Paar(2, "Tuer") : Paar(10, "1") : Paar(20, "1") : Paar(30, "0")
        Paar(0, "ARC") : Paar(8, "Wand") : Paar(10, "0") : Paar(20, "0") : Paar(40, "1") : Paar(50, "0") : Paar(51, "90")
        Paar(0, "ENDBLK") : Paar(0, "ENDSEC") : Paar(0, "EOF")
        Dim lPfad As String = Path.Combine(Path.GetTempPath(), "regel.dxf")
        File.WriteAllLines(lPfad, lZeilen)

        Dim lBild As New AS_Dxf_Import.CADImage
        lBild.LoadFromFile(lPfad)
        Assert.Equal(2, lBild.layers.Entities.Count) ' Wand, dazu Neu aus dem Kreis
        Assert.Equal(5, CType(lBild.layers.Entities(0), AS_Dxf_Import.DXFLayer).ColorIndex)
        ' The ARC lives inside the block, so only five top-level entities are counted.
        Assert.Equal(5, lBild.FEntities.Entities.Count)
        Dim lLinie = CType(lBild.FEntities.Entities(0), AS_Dxf_Import.DXFLine)
        ' The line has no color code of its own, and 256 is expected.
        Assert.Equal(256, lLinie.ColorIndex)
        Assert.Equal("Wand", lLinie.layer.name)
        Assert.Equal(4.0, lLinie.Point2.X)
        Dim lKreis = CType(lBild.FEntities.Entities(1), AS_Dxf_Import.DXFCircle)
        Assert.Equal(2.5, lKreis.radius) : Assert.Equal(3, lKreis.ColorIndex) : Assert.Equal(1, lKreis.layer.layerTableIndex)
        Dim lZug = CType(lBild.FEntities.Entities(2), AS_Dxf_Import.DXF_LWPolyLine)
        Assert.True(lZug.closed) : Assert.Equal(3, lZug.Entities.Count)
        Dim lNetz = CType(lBild.FEntities.Entities(3), AS_Dxf_Import.DXFPolyLine)
        Assert.Equal(64, lNetz.flags) : Assert.Equal(2, lNetz.Entities.Count)
        Assert.Equal(-2, CType(lNetz.Entities(1), AS_Dxf_Import.DXFCustomVertex).vertexIndex2)
        Dim lEinfuegen = CType(lBild.FEntities.Entities(4), AS_Dxf_Import.DXFInsert)
        Assert.Equal(2.0, lEinfuegen.Scale.X) : Assert.Equal(90.0, lEinfuegen.angle)
        Assert.Equal("Tuer", lEinfuegen.FBlock.Name)
        Assert.Equal(1.0, lEinfuegen.FBlock.beginPoint.X)
        Assert.IsType(Of AS_Dxf_Import.DXFArc)(lEinfuegen.FBlock.Entities(0))
    End Sub
End Class
