''' <summary>
''' Richtungsvektor in der Ebene; nur lesbar, die Rechnung steht in Mathe.
''' </summary>
Public Class AS_Vector2d
    Public ReadOnly Property X As Double
    Public ReadOnly Property Y As Double
    Public Sub New(ByVal pX As Double, ByVal pY As Double)
        X = pX
        Y = pY
    End Sub
End Class 'AS_Vector2d
''' <summary>
''' Richtungsvektor im Raum; ein Referenztyp, denn die Achsen eines AS_CoordinatenSystem werden
''' ueber Koordinaten.VektorX.X = ... beschrieben.
''' </summary>
Public Class AS_Vector3d
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double
    Public Sub New(ByVal pX As Double, ByVal pY As Double, ByVal pZ As Double)
        X = pX
        Y = pY
        Z = pZ
    End Sub
End Class 'AS_Vector3d
''' <summary>
''' Knoten einer AS_Polyline (Referenztyp: AS_Polyline.Add schreibt in den uebergebenen Knoten).
''' NvX/NvY ist die Einheitsrichtung zum naechsten Knoten, Laenge deren Laenge, CurrentLaenge die
''' Laenge bis hier, ParallelX/ParallelY der Versatzvektor der Ecke.
''' </summary>
Public Class AS_Vertex2d
    Public Property X As Double
    Public Property Y As Double
    Public Property NvX As Double
    Public Property NvY As Double
    Public Property Laenge As Double
    Public Property CurrentLaenge As Double
    Public Property ParallelX As Double
    Public Property ParallelY As Double
    Public Property Offset As Double
    Public Property Kenn As Integer
    Public Property Color As Integer
    Public Sub New()
    End Sub
    Public Sub New(ByVal pX As Double, ByVal pY As Double)
        X = pX
        Y = pY
    End Sub
    Public Sub New(ByVal pX As Double, ByVal pY As Double, ByVal pOffset As Double)
        Me.New(pX, pY)
        Offset = pOffset
    End Sub
    Public Sub New(ByVal pX As Double, ByVal pY As Double, ByVal pKenn As Integer, ByVal pColor As Integer)
        Me.New(pX, pY)
        Kenn = pKenn
        Color = pColor
    End Sub
    Public Function Clone() As AS_Vertex2d
        Return CType(Me.MemberwiseClone, AS_Vertex2d)
    End Function
End Class 'AS_Vertex2d
