Imports Xunit
Imports System.Drawing
Public Class Erkundung
    <Fact>
    Public Sub Oeffnen()
        Dim f = Hauptfenster
        Dim d As New A3d
        d.Text(900, "Treppe") : d.Text(901, "Meier")
        d.Objekt(1001) : d.Quader(Color.FromArgb(200, 160, 100), -0.5, -0.15, 0, 0.5, 0.15, 0.2)
        d.Objekt(73) : d.Quader(Color.FromArgb(60, 120, 200), 1, -1, 0, 1.2, 1, 2)
        Dim p = d.Speichern("erk.a3d")
        Ausfuehren(Sub() CType(Feld(f, "_DrawInterface"), CyviNor.AS_DrawInterface).FileOpen(p))
        Warten(500)
        Bild().Save("/tmp/erk1.png")
    End Sub
End Class
