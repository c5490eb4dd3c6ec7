Imports System.IO
Imports System.Text
Imports System.Drawing

''' <summary>
''' Schreibt .a3d Dateien fuer die Tests: 24-Byte-Saetze, Int32 Code und fuenf Single (U, V, Z, X, Y);
''' Text als Code (Schluessel + 100) * 10 + Endung mit bis zu 20 UTF-8 Bytes.
''' </summary>
Public Class A3d
    Private ReadOnly _Daten As New MemoryStream

    Public Sub Satz(ByVal pCode As Integer, ByVal pU As Single, ByVal pV As Single, ByVal pZ As Single, Optional ByVal pX As Single = 0, Optional ByVal pY As Single = 0)
        Dim w As New BinaryWriter(_Daten)
        w.Write(pCode) : w.Write(pU) : w.Write(pV) : w.Write(pZ) : w.Write(pX) : w.Write(pY)
    End Sub

    ' Text mit Endung 3 (ganz), 0 (Anfang), 1 (Mitte) oder 2 (Ende)
    Public Sub Text(ByVal pSchluessel As Integer, ByVal pText As String, Optional ByVal pEndung As Integer = 3)
        Dim lBytes(19) As Byte
        Dim lText() As Byte = Encoding.UTF8.GetBytes(pText)
        Array.Copy(lText, lBytes, Math.Min(19, lText.Length))
        Dim w As New BinaryWriter(_Daten)
        w.Write((pSchluessel + 100) * 10 + pEndung)
        w.Write(lBytes)
    End Sub

    ' ein Objekt (Satz 10) mit dem Bauteiltyp pTyp
    Public Sub Objekt(ByVal pTyp As Integer, Optional ByVal pLinienFarbe As Integer = 0)
        Satz(10, pTyp, 0, pLinienFarbe)
    End Sub

    ' eine Flaeche: Farbe (4), Normale mit Kanten (12), Ecken 0, 1.., 2
    Public Sub Flaeche(ByVal pFarbe As Color, ByVal pNormale() As Single, ParamArray pEcken()() As Single)
        Satz(4, pFarbe.R, pFarbe.G, pFarbe.B, 255, 0)
        Satz(12, pNormale(0), pNormale(1), pNormale(2))
        For i As Integer = 0 To pEcken.Length - 1
            Satz(If(i = 0, 0, If(i = pEcken.Length - 1, 2, 1)), pEcken(i)(0), pEcken(i)(1), pEcken(i)(2))
        Next
    End Sub

    ' Quader von (x1,y1,z1) bis (x2,y2,z2): die Deckflaeche in pOben, die anderen in pFarbe
    Public Sub Quader(ByVal pFarbe As Color, ByVal pOben As Color, ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single)
        Flaeche(pFarbe, {0, 0, -1}, {x1, y1, z1}, {x1, y2, z1}, {x2, y2, z1}, {x2, y1, z1})
        Flaeche(pOben, {0, 0, 1}, {x1, y1, z2}, {x2, y1, z2}, {x2, y2, z2}, {x1, y2, z2})
        Flaeche(pFarbe, {0, -1, 0}, {x1, y1, z1}, {x2, y1, z1}, {x2, y1, z2}, {x1, y1, z2})
        Flaeche(pFarbe, {0, 1, 0}, {x1, y2, z1}, {x1, y2, z2}, {x2, y2, z2}, {x2, y2, z1})
        Flaeche(pFarbe, {-1, 0, 0}, {x1, y1, z1}, {x1, y1, z2}, {x1, y2, z2}, {x1, y2, z1})
        Flaeche(pFarbe, {1, 0, 0}, {x2, y1, z1}, {x2, y2, z1}, {x2, y2, z2}, {x2, y1, z2})
    End Sub

    ' das Modell der Tests: eine Stufe (Deckflaeche gruen, Oberkante 0.2) und eine Platte (Deckflaeche
    ' magenta, Oberkante 0.8), Projektdaten 900-904
    Public Shared Function Treppe() As A3d
        Dim d As New A3d
        d.Text(900, "Treppe") : d.Text(901, "Meier") : d.Text(902, "Haus 7") : d.Text(903, "Ulm") : d.Text(904, "Hauptstr. 1")
        d.Objekt(1001) : d.Quader(Color.FromArgb(200, 160, 100), Color.FromArgb(40, 200, 40), -0.5, -0.5, 0, 0.5, 0.5, 0.2)
        d.Objekt(4001) : d.Quader(Color.FromArgb(60, 120, 200), Color.FromArgb(200, 40, 200), 1, -0.5, 0, 2, 0.5, 0.8)
        Return d
    End Function

    Public Function Speichern(ByVal pName As String) As String
        Dim lPfad As String = Path.Combine(Path.GetTempPath(), pName)
        File.WriteAllBytes(lPfad, _Daten.ToArray())
        Return lPfad
    End Function
End Class
