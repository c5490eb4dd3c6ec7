' Defines a viewer object that registers itself in the shared AS_ModelSpace.Entities table and
' keeps a list of coded vertices. The constructor marks the entity slot at its ID, sets the color
' and the storey, and stores the type. Callers then fill VertexList. SetBoundingBox turns that
' list into an axis-aligned box. AddTo_glDrawLines turns it into records in the global
' glDrawPolyLines and glDrawLines arrays, using the ID set by the constructor to tag each record.
Imports CyviNor.Mathe
Imports CyviNor.AS_glDrawing

Public Class AS_ViewerObject

    Inherits AS_Object3D

    ''' <summary>
    ''' Kinds of viewer object, stored through Type and written into the entity slot's ObjectType by
    ''' the constructor; AddTo_glDrawLines singles out only Stakete.
    ''' </summary>
    Public Enum AS_Typ      'ViewObjectTyp
        Stufe
        SetzStufe
        Pfosten
        Wange_li
        Wange_wa
        Handlauf_li
        Handlauf_wa
        Gurt_li
        Gurt_wa
        Stakete
        Wand
        Decke
        Balken
        Platte
        Stahlteil
        Betonteil
        Sparren
        Pfette
        Zange
        Strebe
        Kamin
        Saeule
        Wandriegel
        Dach
        TuerFenster
        Punkt_Klein
        Punkt_Selected_Klein
        Punkt_Groß
        Punkt_Angrenzende
        Punkt_Group_Center_HoverSelected
        Punkt_Hover
        Wall_Center_Line
        Line_Red
        Line_Schwarz
        Line_Hell_Hell_Blue
        Punkt_Angrenzende_Selected
        Punkt_in_Kreis
        Linie_Schnitt_Point
        Linie_Schnitt_Point_Hover

    End Enum

    ''' <summary>
    ''' Backing field held as Integer, so the property converts to and from AS_Typ on each access.
    ''' </summary>
    Private _Type As Integer
    Public Property Type As AS_Typ
        Get
            Return _Type
        End Get
        Set(ByVal value As AS_Typ)
            _Type = value
        End Set
    End Property

    ''' <summary>
    ''' Each vertex carries a Kenn code that decides how it is handled; both methods below do
    ''' nothing when the list has four or fewer entries.
    ''' </summary>
    Public VertexList As New List(Of GL_polylineVertex)


    ''' <summary>
    ''' Requires AS_ModelSpace.Entities(pID) to exist already: the slot is flagged as a viewer
    ''' object that is neither deleted nor hidden, and its ObjectType is set to pType.
    ''' </summary>
    Sub New(ByVal pID As Integer, ByVal pType As AS_Typ, ByVal pLineQBColor As Integer, ByVal pGeschoss As Integer)

        Me.ID = pID
        AS_ModelSpace.Entities(Me.ID).EntityTyp = AS_EntityType.ViewerObject
        AS_ModelSpace.Entities(pID).IsDeleted = False
        AS_ModelSpace.Entities(pID).IsVisible = True
        AS_ModelSpace.Entities(pID).ObjectType = pType

        ' Fresh coordinate system and bounding objects, so later code finds non-null members even
        ' before SetBoundingBox runs.
        Me.Koordinaten = New AS_CoordinatenSystem
        Me.BoundingBox = New AS_BoundingBox           'Initialisieren
        Me.BoundingBeam = New AS_BoundingBeam          'Initialisieren

        Me.Geschoss = pGeschoss

        ' Color code 2 gets the fixed RGB 146, 100, 48; every other code is handed to GetRGB along
        ' with the three color members to fill.
        If pLineQBColor = 2 Then
            Me.Red = 146
            Me.Green = 100
            Me.Blue = 48
        Else
            Call GetRGB(pLineQBColor, Me.Red, Me.Green, Me.Blue)
        End If

        Me._Type = pType

    End Sub

    ''' <summary>
    ''' Computes the box from vertices whose Kenn is 0, 1 or 2 only; other codes are skipped. With
    ''' four or fewer vertices the existing box is kept, which is the empty one from the constructor
    ''' unless set earlier.
    ''' </summary>
    Public Sub SetBoundingBox()

        If Me.VertexList.Count > 4 Then

            Dim minX As Double = 0.0
            Dim maxX As Double = 0.0
            Dim minY As Double = 0.0
            Dim maxY As Double = 0.0
            Dim minZ As Double = 0.0
            Dim maxZ As Double = 0.0

            ' The first qualifying vertex seeds all six bounds, so the box is not pulled toward
            ' the origin by the 0.0 defaults. For example, (1,5,0) then (3,2,4) gives X 1..3, Y
            ' 2..5, Z 0..4. If no vertex qualifies, the box is all zeros.
            Dim SetCoords As Boolean = False

            Dim v As GL_polylineVertex

            For i = 0 To Me.VertexList.Count - 1

                v = Me.VertexList(i)

                Select Case v.Kenn
                    Case 0, 1, 2
                        If SetCoords = False Then
                            SetCoords = True
                            minX = Me.VertexList(i).X
                            maxX = Me.VertexList(i).X
                            minY = Me.VertexList(i).Y
                            maxY = Me.VertexList(i).Y
                            minZ = Me.VertexList(i).Z
                            maxZ = Me.VertexList(i).Z
                        Else
                            If minX > Me.VertexList(i).X Then minX = Me.VertexList(i).X
                            If maxX < Me.VertexList(i).X Then maxX = Me.VertexList(i).X
                            If minY > Me.VertexList(i).Y Then minY = Me.VertexList(i).Y
                            If maxY < Me.VertexList(i).Y Then maxY = Me.VertexList(i).Y
                            If minZ > Me.VertexList(i).Z Then minZ = Me.VertexList(i).Z
                            If maxZ < Me.VertexList(i).Z Then maxZ = Me.VertexList(i).Z
                        End If

                End Select

            Next

            Me.BoundingBox = New AS_BoundingBox(minX, maxX, minY, maxY, minZ, maxZ)

        End If

    End Sub

    ''' <summary>
    ''' Builds draw records only when the list has more than four vertices and opens with the header
    ''' PolylineStart, MagnetstartOben or MagnetstartUnten, then MagnetStartMitte. It writes one
    ''' polyline chain for the object and, for MagnetstartUnten sections and
    ''' Freihandspline/Bogenmitte pairs, separate line segments.
    ''' </summary>
    Public Sub AddTo_glDrawLines(ByVal pEntityIndex As Integer)

        ' Both start indices begin at -1; the closing steps only terminate a chain whose start
        ' index is no longer -1 after the loop.
        AS_ModelSpace.Entities(Me.ID).glLineStartIndex = -1
        AS_ModelSpace.Entities(Me.ID).glPolyLineStartIndex = -1

        Dim StopPolylineVertexList As Boolean = False
        Dim AddPolylineVertexList As Boolean = False
        Dim StartNewLine, StartNewPolyline As Boolean
        Dim startX, startY, StartZ As Double
        Dim startS, startT As Double
        Dim token_increment, lineindex, polylineindex As Integer
        Dim lineList As New List(Of GL_polylineVertex)
        Dim lineRed As Integer = Me.Red
        Dim lineGreen As Integer = Me.Green
        Dim lineBlue As Integer = Me.Blue

        ' Cleared for Stakete and never changed afterwards, so that type gets no Freihandspline
        ' segments.
        Dim isFirst As Boolean = True
        If Me._Type = AS_Typ.Stakete Then isFirst = False
        token_increment = 0

        'prepare lines for DrawEngine
        If Me.VertexList.Count > 4 Then

            'Es wird geprüft, ob es sich bei dem ViewerObject um eine polyline mit Magnettransformation handelt

            If (Me.VertexList(0).Kenn = AS_Polyline.PolylineStart AndAlso
             (Me.VertexList(1).Kenn = AS_Polyline.MagnetstartOben OrElse
              Me.VertexList(1).Kenn = AS_Polyline.MagnetstartUnten) AndAlso
             Me.VertexList(2).Kenn = AS_Polyline.MagnetStartMitte) Then

                ' StartNewLine stays True for every segment add, while StartNewPolyline is True
                ' only for the first polyline add below and False for all later ones.
                StartNewLine = True
                lineindex = 0

                'add point for labels
                StartNewPolyline = True
                polylineindex = 0
                polylineindex = glDrawPolyLines_Add(Me.ID, StartNewPolyline)
                StartNewPolyline = False
                ' The first polyline record is a label point whose X holds the entity ID rather
                ' than a coordinate.
                glDrawPolyLines(polylineindex).Kenn = AS_Polyline.Punkt
                glDrawPolyLines(polylineindex).X = Me.ID

                For i = 0 To Me.VertexList.Count - 1

                    Select Case Me.VertexList(i).Kenn

                        ' Acts only when the previous vertex is PolylineStart, the next is
                        ' MagnetStartMitte, and i < Count - 4, so at least four more vertices
                        ' follow. It emits the PolylineStart record from vertex i - 1, then the
                        ' magnet record, which is always written as MagnetstartOben with T = 0.
                        Case AS_Polyline.MagnetstartOben,
                         AS_Polyline.MagnetstartUnten

                            StopPolylineVertexList = False
                            AddPolylineVertexList = False

                            If Me.VertexList(i - 1).Kenn = AS_Polyline.PolylineStart AndAlso i < Me.VertexList.Count - 1 - 3 AndAlso Me.VertexList(i + 1).Kenn = AS_Polyline.MagnetStartMitte Then

                                polylineindex = glDrawPolyLines_Add(Me.ID, StartNewPolyline)
                                glDrawPolyLines(polylineindex).Kenn = AS_Polyline.PolylineStart
                                glDrawPolyLines(polylineindex).X = Me.VertexList(i - 1).X
                                glDrawPolyLines(polylineindex).Y = Me.VertexList(i - 1).Y
                                glDrawPolyLines(polylineindex).Z = Me.VertexList(i - 1).Z
                                glDrawPolyLines(polylineindex).S = Me.VertexList(i - 1).S
                                ' A start T below 1.0 is stored as -1.0, so T = 0.5 becomes -1.0
                                ' while T = 2 stays 2.
                                If Me.VertexList(i - 1).T < 1.0 Then
                                    glDrawPolyLines(polylineindex).T = -1.0
                                Else
                                    glDrawPolyLines(polylineindex).T = Me.VertexList(i - 1).T
                                End If

                                polylineindex = glDrawPolyLines_Add(Me.ID, StartNewPolyline)
                                glDrawPolyLines(polylineindex).Kenn = AS_Polyline.MagnetstartOben
                                glDrawPolyLines(polylineindex).X = Me.VertexList(i).X
                                glDrawPolyLines(polylineindex).Y = Me.VertexList(i).Y
                                glDrawPolyLines(polylineindex).Z = Me.VertexList(i).Z
                                glDrawPolyLines(polylineindex).S = Me.VertexList(i).S
                                glDrawPolyLines(polylineindex).T = 0.0

                                ' Only the lower variant starts a new point list, which turns on
                                ' outline collection for this section; any later magnet start
                                ' switches it off again.
                                If Me.VertexList(i).Kenn = AS_Polyline.MagnetstartUnten Then
                                    AddPolylineVertexList = True
                                    lineList = New List(Of GL_polylineVertex)
                                End If

                            End If

                        ' Emitted by the magnet case from vertex i - 1, so it is not written again
                        ' here.
                        Case AS_Polyline.PolylineStart

                            'already added

                        Case AS_Polyline.MagnetStartMitte

                            ' The section's middle start point is remembered so that StopPunkt can
                            ' close the polyline back to it.
                            startX = Me.VertexList(i).X
                            startY = Me.VertexList(i).Y
                            StartZ = Me.VertexList(i).Z
                            startS = Me.VertexList(i).S
                            startT = Me.VertexList(i).T

                            polylineindex = glDrawPolyLines_Add(Me.ID, StartNewPolyline)
                            glDrawPolyLines(polylineindex).Kenn = AS_Polyline.MagnetStartMitte
                            glDrawPolyLines(polylineindex).X = Me.VertexList(i).X
                            glDrawPolyLines(polylineindex).Y = Me.VertexList(i).Y
                            glDrawPolyLines(polylineindex).Z = Me.VertexList(i).Z
                            glDrawPolyLines(polylineindex).S = Me.VertexList(i).S
                            glDrawPolyLines(polylineindex).T = Me.VertexList(i).T

                            If AddPolylineVertexList Then
                                Dim v As New GL_polylineVertex
                                v.X = Me.VertexList(i).X
                                v.Y = Me.VertexList(i).Y
                                v.Z = Me.VertexList(i).Z
                                lineList.Add(v)
                            End If

                        ' Normal vertices are copied unchanged into the chain and, while
                        ' collecting, into the outline point list.
                        Case AS_Polyline.Normal

                            'add to line
                            polylineindex = glDrawPolyLines_Add(Me.ID, StartNewPolyline)
                            glDrawPolyLines(polylineindex).Kenn = AS_Polyline.Normal
                            glDrawPolyLines(polylineindex).X = Me.VertexList(i).X
                            glDrawPolyLines(polylineindex).Y = Me.VertexList(i).Y
                            glDrawPolyLines(polylineindex).Z = Me.VertexList(i).Z
                            glDrawPolyLines(polylineindex).S = Me.VertexList(i).S
                            glDrawPolyLines(polylineindex).T = Me.VertexList(i).T

                            If AddPolylineVertexList Then
                                Dim v As New GL_polylineVertex
                                v.X = Me.VertexList(i).X
                                v.Y = Me.VertexList(i).Y
                                v.Z = Me.VertexList(i).Z
                                lineList.Add(v)
                            End If

                        ' The stop vertex is written as a Normal record at its own position,
                        ' followed by a StopPunkt record carrying the remembered start
                        ' coordinates, which closes the section.
                        Case AS_Polyline.StopPunkt

                            'add to line
                            polylineindex = glDrawPolyLines_Add(Me.ID, StartNewPolyline)
                            glDrawPolyLines(polylineindex).Kenn = AS_Polyline.Normal
                            glDrawPolyLines(polylineindex).X = Me.VertexList(i).X
                            glDrawPolyLines(polylineindex).Y = Me.VertexList(i).Y
                            glDrawPolyLines(polylineindex).Z = Me.VertexList(i).Z
                            glDrawPolyLines(polylineindex).S = Me.VertexList(i).S
                            glDrawPolyLines(polylineindex).T = Me.VertexList(i).T

                            polylineindex = glDrawPolyLines_Add(Me.ID, StartNewPolyline)
                            glDrawPolyLines(polylineindex).Kenn = AS_Polyline.StopPunkt
                            glDrawPolyLines(polylineindex).X = startX
                            glDrawPolyLines(polylineindex).Y = startY
                            glDrawPolyLines(polylineindex).Z = StartZ
                            glDrawPolyLines(polylineindex).S = startS
                            glDrawPolyLines(polylineindex).T = startT


                            ' The stop point and the start point are appended so that the outline
                            ' ends where it began. Consecutive points become segments, so n points
                            ' give n - 1 segments.
                            If AddPolylineVertexList Then
                                Dim v As New GL_polylineVertex
                                v.X = Me.VertexList(i).X
                                v.Y = Me.VertexList(i).Y
                                v.Z = Me.VertexList(i).Z
                                lineList.Add(v)

                                Dim v2 As New GL_polylineVertex
                                v2.X = startX
                                v2.Y = startY
                                v2.Z = StartZ
                                lineList.Add(v2)

                                ' A section of middle start, two Normal points and the stop has
                                ' five points after the start is repeated, giving four closed
                                ' segments. A bare start and stop give three points and no
                                ' segments.
                                If lineList.Count > 3 Then
                                    For j = 0 To lineList.Count - 2
                                        lineindex = glDrawLines_Add(Me.ID, StartNewLine)
                                        glDrawLines(lineindex).p1X = lineList(j).X
                                        glDrawLines(lineindex).p1Y = lineList(j).Y
                                        glDrawLines(lineindex).p1Z = lineList(j).Z
                                        glDrawLines(lineindex).p2X = lineList(j + 1).X
                                        glDrawLines(lineindex).p2Y = lineList(j + 1).Y
                                        glDrawLines(lineindex).p2Z = lineList(j + 1).Z
                                        glDrawLines(lineindex).Red = lineRed
                                        glDrawLines(lineindex).Green = lineGreen
                                        glDrawLines(lineindex).Blue = lineBlue
                                        glDrawLines(lineindex).ModelID = Me.ID
                                        glDrawLines(lineindex).Token = 0
                                        glDrawLines(lineindex).EnableClickType = AS_KlickType.All
                                        glDrawLines(lineindex).IsDeleted = False
                                    Next
                                End If
                            End If

                        ' The bounds test keeps i + 1 inside the list. Each Freihandspline
                        ' followed by Bogenmitte yields one segment between those two vertices.
                        Case AS_Polyline.Freihandspline
                            If isFirst AndAlso i < Me.VertexList.Count - 1 AndAlso Me.VertexList(i + 1).Kenn = AS_Polyline.Bogenmitte Then
                                lineindex = glDrawLines_Add(Me.ID, StartNewLine)
                                glDrawLines(lineindex).p1X = Me.VertexList(i).X
                                glDrawLines(lineindex).p1Y = Me.VertexList(i).Y
                                glDrawLines(lineindex).p1Z = Me.VertexList(i).Z
                                glDrawLines(lineindex).p2X = Me.VertexList(i + 1).X
                                glDrawLines(lineindex).p2Y = Me.VertexList(i + 1).Y
                                glDrawLines(lineindex).p2Z = Me.VertexList(i + 1).Z
                                glDrawLines(lineindex).Red = lineRed
                                glDrawLines(lineindex).Green = lineGreen
                                glDrawLines(lineindex).Blue = lineBlue
                                glDrawLines(lineindex).ModelID = Me.ID
                                glDrawLines(lineindex).Token = 0
                                glDrawLines(lineindex).EnableClickType = AS_KlickType.All
                                glDrawLines(lineindex).IsDeleted = False
                                token_increment += 1
                            End If

                    End Select

                Next

                ' lineindex and polylineindex hold the last records written for this object, so
                ' their NextIndex of -1 ends each chain.
                If AS_ModelSpace.Entities(Me.ID).glLineStartIndex <> -1 Then glDrawLines(lineindex).NextIndex = -1
                If AS_ModelSpace.Entities(Me.ID).glPolyLineStartIndex <> -1 Then glDrawPolyLines(polylineindex).NextIndex = -1

            End If

        End If

    End Sub

End Class
