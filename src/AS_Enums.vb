' Aufzaehlungen und kleine Typen, die mehrere Dateien gemeinsam benutzen.

' Boolesche Verknuepfung beim Schneiden von Flaechen (AS_Face_vi)
Public Enum AS_ClipType
    ctUnion
    ctIntersection
    ctDifference
End Enum
' Lage zweier Flaechenebenen zueinander
Public Enum AS_ParallelType
    paIntersection
    paParallel
    paSameNormal
    paOtherNormal
End Enum
' Lage eines Polygons zu Box oder Flaeche
Public Enum AS_InOutStatus
    ioInOut
    ioInside
    ioAllInside
    ioOutside
    ioAllOutside
End Enum
Public Enum AS_Drehrichtung
    Rechts
    Links
End Enum
' Textausrichtung 3x3 (0..8)
Public Enum AS_Alinement
    ObenLinks = 0
    ObenMitte
    ObenRechts
    MitteLinks
    Mitte
    MitteRechts
    UntenLinks
    UntenMitte
    UntenRechts
End Enum
' Art der Kreisfunktion (KreisProperties.Type); Circle wie AS_Kreisart.Umfang
Public Enum AS_Kreis_Type
    Circle = 1
    Ellipse
    Rechteck
    Achteck
End Enum
' Art der Bearbeitung einer Platte
Public Enum AS_ObjektTyp
    Polytasche
    Fraesung
    RechteckTasche
    Bohrung
    SaegeSchnitt
    Zapfen
End Enum
Public Class AS_Zuweisung
    ' Seitennut gemessen ab Anfangs- oder Endecke
    Public Enum DistanceTyp
        AbEckStart
        AbEckEnd
    End Enum
End Class
' die 16 schaltbaren Ebenen; Kaestchen N im uscLayer schreibt die Ebene, die es zeigt
Public Enum Ebene
    Gebaude = 0
    Gartenweg = 1
    Platz = 2
    Wand_Allg = 3
    Strasse = 4
    Boden = 5
    Plattenweg = 6
    AkuStand = 7
    Pflaster = 8
    Mauer = 9
    TrittpflasterMitFugen = 10
    TrittpflasterFugenlos = 11
    BegehbarerBelagBaustahl = 12
    Terrasse = 13
    Holzdeck = 14
    Swimmingpool = 15
End Enum
' Projektart eines anderen Programmteils; eine .a3d Datei setzt sie nie (Geschossbau 0, Treppe 1)
Public Enum ProjektArt
    Treppe_2D = 2
End Enum
Public Enum Text_Status
    Anleitung
    PositionsPunkte
End Enum
' erstes Argument von SetStatus: 5 Achse, 6 keine Grafikfunktion
Public Enum AS_DB_Statuses
    Views = 6
End Enum
' Kenn in glDrawPolyLines neben den Linienkennungen 0, 1, 2, 4, 10, 11, 12, 50, 51
Public Enum EnumDrawPolylineKenn
    DrawDefault = 0
    DrawElementFaceModel = 20
    DrawElementFaceModelAchse = 21
End Enum
Public Class Tools
    ' Absender (pSenderIndex) und Taste (pKeyValue) fuer KeyInput, wie KeyOrButtonInput sie liest
    Public Enum MKeyboard
        MENUE = 1
        OTHER2 = 2
        OTHER3 = 3
        OTHER4 = 4
        OTHER5 = 5
        OTHER6 = 6
        OTHER7 = 7
        OTHER8 = 8
        OTHER9 = 9
        OTHER10 = 10
        OTHER11 = 11
        OTHER12 = 12
        OTHER22 = 22
        ENTER_ESC = 13
        ENTER_1KLICK = 14
        MAUS_SELECTED = 15
    End Enum
    Public Enum MSystemStatus
        SEL_AXIS = 5
    End Enum
End Class
' Balken im Modellraum
Public Class AS_Beam
    Public ID As Integer
    Public WasChanged As Boolean
End Class
