Imports Xunit
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Reflection
Imports CyviNor

''' <summary>
''' Je Aufgabe des Benutzers ein Test, am Hauptfenster, wie das Programm es zusammensetzt.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' A3d.Treppe gives a step with a green top at height 0.2 and a plate with a magenta top at
    ''' 0.8. Each test writes it under its own name in the temp folder.
    ''' </summary>
    Private Shared Function Modell(ByVal pName As String) As String
        Return A3d.Treppe().Speichern(pName)
    End Function

    <Fact>
    Public Sub J0_Start_zeigt_Fenster_Texte_und_3D_Ansicht()
        Dim f = Hauptfenster
        Assert.Equal("Datei", Holen(Function() f.DateiToolStripMenuItem.Text))
        Assert.Equal("Öffnen", Holen(Function() f.mnuOeffnen.Text))
        Assert.Equal("Sichtbar", Holen(Function() f.toolLayer.Text))
        Assert.Equal("Messen", Holen(Function() f.toolMessen.Text))
        Dim b = Bild()
        ' Hintergrund mit Verlauf, unten links der Achsenpfeil (rot)
        Assert.NotEqual(b.GetPixel(b.Width \ 2, 5), b.GetPixel(b.Width \ 2, b.Height - 5))
        ' The lower left 80 by 80 square must hold at least one pixel with R over 180 and G and B
        ' under 80.
        Dim lEcke = b.Clone(New Rectangle(0, b.Height - 80, 80, 80), b.PixelFormat)
        Assert.True(Punkte(lEcke, Function(c) c.R > 180 AndAlso c.G < 80 AndAlso c.B < 80) > 0)
        ' nach einer Groessenaenderung fuellt die Ansicht die Flaeche, oben ohne schwarzen Streifen
        For Each lGroesse As Size In {New Size(1200, 950), New Size(1024, 768)}
            Ausfuehren(Sub() f.Size = lGroesse)
            b = Bild()
            ' CInt widens the sum, because Byte plus Byte stays Byte in VB and 200+200 would
            ' overflow. The top 20 rows may have no pixel darker than a sum of 60.
            Assert.Equal(0, Punkte(b.Clone(New Rectangle(0, 0, b.Width, 20), b.PixelFormat), Function(c) CInt(c.R) + c.G + c.B < 60))
        Next
    End Sub

    <Fact>
    Public Sub J1_Oeffnen_liest_und_zeichnet_das_Modell()
        Dim f = Hauptfenster
        Oeffnen(f.toolOeffnen, Modell("j1.a3d"))
        ' The title must carry the bare file name, not the temp path that Modell returned.
        Assert.Equal("AlphaViewer -j1.a3d", Holen(Function() f.Text))
        Dim b = Bild()
        ' More than 50 green and more than 50 magenta pixels mean both top faces from A3d.Treppe
        ' were drawn.
        Assert.True(Punkte(b, AddressOf Gruen) > 50)
        Assert.True(Punkte(b, AddressOf Magenta) > 50)
        ' The private field is named as a string, so renaming it breaks this test only at run
        ' time.
        Dim lProjekt = CType(Feld(Schnittstelle(), "_uscProjekt"), uscProjekt)
        ' These three values come from text keys 900, 901 and 904 in A3d.Treppe.
        Assert.Equal("Treppe", Holen(Function() lProjekt.lblTypeWert.Text))
        Assert.Equal("Meier", Holen(Function() lProjekt.lblBauherrWert.Text))
        Assert.Equal("Hauptstr. 1", Holen(Function() lProjekt.lblStrasseWert.Text))
    End Sub

    <Fact>
    Public Sub J2_Sichtbar_blendet_Bauteiltypen_aus_und_ein()
        Dim f = Hauptfenster
        Oeffnen(f.mnuOeffnen, Modell("j2.a3d"))
        Ausfuehren(Sub() f.toolLayer.PerformClick())
        Dim lLayer = CType(Feld(Schnittstelle(), "_uscLayer"), uscLayer)
        Assert.Equal("Stufe", Holen(Function() lLayer.CheckBox4.Text))
        ' Unchecking "Stufe" must remove every green pixel, i.e. the step's top face, while the
        ' plate stays drawn.
        Ausfuehren(Sub() lLayer.CheckBox4.Checked = False)
        Dim b = Bild()
        Assert.Equal(0, Punkte(b, AddressOf Gruen))
        Assert.True(Punkte(b, AddressOf Magenta) > 50)
        ' das Kaestchen zeigt, was es schrieb, auch nach neuem Aufbau der Tafel
        Ausfuehren(Sub() f.toolMessen.PerformClick())
        ' Switching to Messen and back rebuilds the panel; the same CheckBox4 instance must still
        ' read False.
        Ausfuehren(Sub() f.toolLayer.PerformClick())
        Assert.False(Holen(Function() lLayer.CheckBox4.Checked))
        ' cmdNone also hides the plate, so magenta drops to 0. cmdAlle then brings both faces
        ' back.
        Ausfuehren(Sub() lLayer.cmdNone.PerformClick())
        b = Bild()
        Assert.Equal(0, Punkte(b, AddressOf Magenta))
        Ausfuehren(Sub() lLayer.cmdAlle.PerformClick())
        b = Bild()
        Assert.True(Punkte(b, AddressOf Gruen) > 50)
        Assert.True(Punkte(b, AddressOf Magenta) > 50)
    End Sub

    <Fact>
    Public Sub J3_Messen_zwischen_zwei_Flaechen()
        Dim f = Hauptfenster
        Oeffnen(f.toolOeffnen, Modell("j3.a3d"))
        Dim b = Bild()
        Dim p1, p2 As Point
        ' The points found on the green and magenta faces are where the two measuring clicks go
        ' below.
        Punkte(b, AddressOf Gruen, p1)
        Punkte(b, AddressOf Magenta, p2)
        Ausfuehren(Sub() f.toolMessen.PerformClick())
        ' Schweben hebt die Flaeche unter der Maus hervor
        Maus("Move", MouseButtons.None, p1.X, p1.Y)
        ' b was taken before the hover, so the pixel under the mouse must now differ.
        Assert.NotEqual(b.GetPixel(p1.X, p1.Y), Bild().GetPixel(p1.X, p1.Y))
        ' Move, Down and Up go to the same point on each face. The first face moves Status from 0
        ' to 2, the second to 1.
        For Each p As Point In {p1, p2}
            Maus("Move", MouseButtons.None, p.X, p.Y)
            Maus("Down", MouseButtons.Left, p.X, p.Y)
            Maus("Up", MouseButtons.Left, p.X, p.Y)
        Next
        Assert.Equal(1, AS_FunktionsManger.MessenProperties.Status)
        Assert.Equal(0, AS_FunktionsManger.MessenProperties.ResultError)
        ' The expected 0.6 is the plate top 0.8 minus the step top 0.2, compared to 3 decimals and
        ' shown as "0.600".
        Assert.Equal(0.6, AS_FunktionsManger.MessenProperties.Result, 3)
        Dim lMessen = CType(Feld(Schnittstelle(), "_uscMessen"), uscMessen)
        Assert.Equal("0.600", Holen(Function() lMessen.lblErgebnis.Text))
    End Sub

    <Fact>
    Public Sub J5_Mausrad_zoomt_und_der_Zeitgeber_gibt_frei()
        Dim f = Hauptfenster
        Oeffnen(f.toolOeffnen, Modell("j5.a3d"))
        Dim lVorher = Punkte(Bild(), AddressOf Magenta)
        Dim lMitte As Point
        Punkte(Bild(), AddressOf Magenta, lMitte)
        Maus("Move", MouseButtons.None, lMitte.X, lMitte.Y)
        ' OnMouseWheel is protected, so it is invoked through reflection on Form. A delta of 120
        ' is one wheel notch, at the middle of the plate.
        Ausfuehren(Sub() GetType(Form).GetMethod("OnMouseWheel", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {New MouseEventArgs(MouseButtons.None, 0, lMitte.X, lMitte.Y, 120)}))
        ' More magenta pixels than before means the view zoomed in.
        Assert.True(Punkte(Bild(), AddressOf Magenta) > lVorher)
        Dim lMaschine = CType(Feld(f, "_Panel"), AS_Panel).DrawEngine
        ' After 1500 ms the engine's zoom flag must be cleared again.
        Warten(1500)
        Assert.False(lMaschine.ZoomIsBusy)
    End Sub

    <Fact>
    Public Sub J6_links_und_rechts_ziehen_verschiebt_mitte_ziehen_dreht()
        Dim f = Hauptfenster
        Oeffnen(f.toolOeffnen, Modell("j6.a3d"))
        Dim k0 = Kamera()
        Ziehen(MouseButtons.Left, 300, 300, 400, 350)
        Dim k1 = Kamera()
        ' A left drag must move values 0 to 2 of Kamera by more than 0.01 in sum, while values 3
        ' to 5 stay equal to 6 decimals.
        Assert.True(Math.Abs(k1(0) - k0(0)) + Math.Abs(k1(1) - k0(1)) + Math.Abs(k1(2) - k0(2)) > 0.01)
        Assert.Equal(k0(3), k1(3), 6) : Assert.Equal(k0(4), k1(4), 6) : Assert.Equal(k0(5), k1(5), 6)
        ' A middle drag must change values 3 to 5 instead, and a right drag changes 0 to 2 again
        ' like the left drag.
        Ziehen(MouseButtons.Middle, 300, 300, 400, 350)
        Dim k2 = Kamera()
        Assert.True(Math.Abs(k2(3) - k1(3)) + Math.Abs(k2(4) - k1(4)) + Math.Abs(k2(5) - k1(5)) > 0.01)
        Ziehen(MouseButtons.Right, 300, 300, 400, 350)
        Dim k3 = Kamera()
        Assert.True(Math.Abs(k3(0) - k2(0)) + Math.Abs(k3(1) - k2(1)) + Math.Abs(k3(2) - k2(2)) > 0.01)
    End Sub

    <Fact>
    Public Sub J7_Pfeiltasten_zeichnen_Funktionstasten_werden_geschluckt()
        Dim f = Hauptfenster
        ' OnKeyDown is protected on Control, so it is called through reflection on the main
        ' window.
        Dim lTaste = GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim lPfeil As New KeyEventArgs(Keys.Left)
        ' The left arrow key has no assertion; it only must not throw. Only F5 is checked to come
        ' back suppressed.
        Ausfuehren(Sub() lTaste.Invoke(f, {lPfeil}))
        Dim lF5 As New KeyEventArgs(Keys.F5)
        Ausfuehren(Sub() lTaste.Invoke(f, {lF5}))
        Assert.True(lF5.SuppressKeyPress)
    End Sub
End Class
