Imports System.Globalization

''' <summary>
''' Liest eine ASCII DXF Datei (Gruppencode/Wert Paare): Layertabelle, Bloecke und die Elemente, die
''' FileOpenDxf verarbeitet (LINE, POINT, 3DFACE, SOLID, CIRCLE, ARC, TEXT, LWPOLYLINE, POLYLINE mit
''' VERTEX/SEQEND, INSERT). ColorIndex 256 = Farbe des Layers.
''' </summary>
Namespace AS_Dxf_Import

    ''' <summary>
    ''' Filled by Point from three group codes, n, n+10 and n+20; a missing code leaves that axis at
    ''' 0.
    ''' </summary>
    Public Class SFPoint3d
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Class
    Public Class SFPoint2d
        Public X As Double
        Public Y As Double
    End Class
    ' Liste von Elementen (Layer, Elemente, Blockinhalt)
    Public Class DXFGroup
        ''' <summary>
        ''' Holds mixed objects: DXFLayer items in CADImage.layers, and DXFEntity items in FEntities
        ''' and in each block.
        ''' </summary>
        Public Entities As New ArrayList
    End Class
    Public Class DXFBlock
        Inherits DXFGroup
        Public Name As String = ""
        ''' <summary>
        ''' Read from codes 10/20/30 of the BLOCK record itself, not from its contents.
        ''' </summary>
        Public beginPoint As New SFPoint3d
    End Class
    Public Class DXFLayer
        Public name As String = ""
        ''' <summary>
        ''' Stays 7 when a layer is made by GetLayer; for a LAYER record the value of code 62 is
        ''' stored with its sign dropped.
        ''' </summary>
        Public ColorIndex As Integer = 7
        ''' <summary>
        ''' Set to the layer's position in layers.Entities when it is appended, so it always equals
        ''' its list index.
        ''' </summary>
        Public layerTableIndex As Integer
    End Class
    Public Class DXFEntity
        ''' <summary>
        ''' LoadFromFile always assigns this through GetLayer, so entities read from a file never
        ''' have Nothing here; a missing code 8 gives the layer named "".
        ''' </summary>
        Public layer As DXFLayer
        Public ColorIndex As Integer = 256
        ''' <summary>
        ''' vektorX/Y/Z come from codes 210/220/230 and default to (0, 0, 1) when absent.
        ''' </summary>
        Public vektorX As Double = 0
        Public vektorY As Double = 0
        Public vektorZ As Double = 1
        Public Point1 As New SFPoint3d
    End Class
    Public Class DXFLine
        Inherits DXFEntity
        Public Point2 As New SFPoint3d
    End Class
    Public Class DXFPoint
        Inherits DXFEntity
    End Class
    Public Class DXF3DFace
        Inherits DXFEntity
        Public Point2 As New SFPoint3d
        Public Point3 As New SFPoint3d
        Public Point4 As New SFPoint3d
        ''' <summary>
        ''' Read from code 70, default 0.
        ''' </summary>
        Public VisibleFlag As Integer ' Bits 1/2/4/8: Kante 1..4 unsichtbar
    End Class
    Public Class DXFSolid
        Inherits DXF3DFace
        Public Extrusion As Double ' Dicke
        Public ExtrusionDirection As New SFPoint3d With {.Z = 1}
        ''' <summary>
        ''' True only if the SOLID record had code 13; otherwise Point4 is a copy of Point3.
        ''' </summary>
        Public With4Corners As Boolean
    End Class
    Public Class DXFCircle
        Inherits DXFEntity
        Public radius As Double
    End Class
    Public Class DXFArc
        Inherits DXFCircle
        Public startAngle As Double
        Public endAngle As Double
    End Class
    Public Class DXFText
        Inherits DXFEntity
        Public height As Double
        Public rotation As Double
        Public scale As Double = 1
        Public text As String = ""
        Public hAlign As Integer
        Public vAlign As Integer
        ''' <summary>
        ''' Alias of Point1, which LoadFromFile fills from codes 10/20/30.
        ''' </summary>
        Public ReadOnly Property point As SFPoint3d
            Get
                Return Point1
            End Get
        End Property
    End Class
    Public Class DXF_LWPolyLine
        Inherits DXFEntity
        ''' <summary>
        ''' One entry per occurrence of code 10, paired by position with the same occurrence of code
        ''' 20.
        ''' </summary>
        Public Entities As New ArrayList ' SFPoint2d
        Public closed As Boolean
    End Class
    Public Class DXFPolyLine
        Inherits DXFEntity
        ''' <summary>
        ''' Filled by the VERTEX records that follow the POLYLINE record, up to SEQEND; the vertices
        ''' are not added to any DXFGroup.
        ''' </summary>
        Public Entities As New ArrayList ' DXFCustomVertex
        Public closed As Boolean
        Public flags As Integer ' 64 = Polyface Netz
    End Class
    ' flags 64 Koordinatenpunkt, 128 Flaechensatz; vertexIndex 1-basiert, negativ = unsichtbare Kante
    Public Class DXFCustomVertex
        Public point As New SFPoint3d
        Public flags As Integer
        Public vertexIndex1 As Integer
        Public vertexIndex2 As Integer
        Public vertexIndex3 As Integer
        Public vertexIndex4 As Integer
    End Class
    ' Einfuegepunkt, Massstab und Drehung eines Blocks als Zeilen einer 4x4 Matrix
    Public Class DXFMatrix
        ''' <summary>
        ''' Bounds 3 give indices 0..3, so this is 4x4, initially all zero.
        ''' </summary>
        Public M(3, 3) As Double
    End Class
    Public Class DXFInsert
        Inherits DXFEntity
        Public FBlock As DXFBlock
        Public BlockName As String = ""
        Public Scale As New SFPoint3d With {.X = 1, .Y = 1, .Z = 1}
        Public angle As Double
        ''' <summary>
        ''' Built anew on every read. Row 0 is the scaled X axis rotated by angle, row 1 the scaled
        ''' Y axis, row 2 only scales Z, and row 3 holds the translation, so points are used as row
        ''' vectors. Example: angle 90 and scale 1 give row 0 about (0,1,0,0) and row 1 about
        ''' (-1,0,0,0).
        ''' </summary>
        Public ReadOnly Property Matrix As DXFMatrix
            Get
                Dim lMatrix As New DXFMatrix
                Dim lCos As Double = Math.Cos(angle * Math.PI / 180)
                Dim lSin As Double = Math.Sin(angle * Math.PI / 180)
                lMatrix.M(0, 0) = Scale.X * lCos : lMatrix.M(0, 1) = Scale.X * lSin
                lMatrix.M(1, 0) = -Scale.Y * lSin : lMatrix.M(1, 1) = Scale.Y * lCos
                lMatrix.M(2, 2) = Scale.Z
                lMatrix.M(3, 0) = Point1.X : lMatrix.M(3, 1) = Point1.Y : lMatrix.M(3, 2) = Point1.Z : lMatrix.M(3, 3) = 1
                Return lMatrix
            End Get
        End Property
    End Class

    Public Class CADImage
        Public layers As New DXFGroup
        Public FEntities As New DXFGroup
        ''' <summary>
        ''' Keyed case-insensitively; a later BLOCK with the same name replaces the earlier entry.
        ''' </summary>
        Private _Blocks As New Dictionary(Of String, DXFBlock)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' _Codes and _Values are parallel lists, one entry per code/value pair, and _Pos is the
        ''' cursor shared by LoadFromFile and ReadEntity.
        ''' </summary>
        Private _Codes As New List(Of Integer)
        Private _Values As New List(Of String)
        Private _Pos As Integer

        Public Sub LoadFromFile(ByVal fileName As String)
            Dim lLines() As String = System.IO.File.ReadAllLines(fileName)
            ' Lines are taken two at a time as code then value; with an odd line count the last
            ' line is ignored. A code line that is not numeric makes CInt throw.
            For i As Integer = 0 To lLines.Length - 2 Step 2
                _Codes.Add(CInt(lLines(i).Trim))
                _Values.Add(lLines(i + 1).Trim)
            Next
            Dim lInserts As New List(Of DXFInsert)
            Dim lCurrent As DXFGroup = FEntities
            Dim lPolyline As DXFPolyLine = Nothing
            _Pos = 0
            ' Pairs with a code other than 0 are skipped until a record start. ReadEntity then
            ' leaves _Pos on the next code 0 or at the end, so each pass handles exactly one
            ' record.
            Do While _Pos < _Codes.Count
                If _Codes(_Pos) <> 0 Then
                    _Pos += 1
                    Continue Do
                End If
                ' Upper-cased here, so CreateEntity compares against upper-case names only.
                Dim lType As String = _Values(_Pos).ToUpperInvariant
                Dim lData As Dictionary(Of Integer, List(Of String)) = ReadEntity()
                Select Case lType
                    Case "LAYER"
                        Dim lLayer As New DXFLayer
                        lLayer.name = Text(lData, 2)
                        lLayer.ColorIndex = Math.Abs(Int(lData, 62, 7))
                        lLayer.layerTableIndex = layers.Entities.Count
                        layers.Entities.Add(lLayer)
                    Case "BLOCK"
                        Dim lBlock As New DXFBlock
                        lBlock.Name = Text(lData, 2)
                        lBlock.beginPoint = Point(lData, 10)
                        _Blocks(lBlock.Name) = lBlock
                        ' Until ENDBLK, entities go into this block instead of FEntities.
                        lCurrent = lBlock
                    Case "ENDBLK"
                        lCurrent = FEntities
                    Case "VERTEX"
                        ' A VERTEX with no open POLYLINE is dropped. Continue Do is safe here
                        ' because ReadEntity has already moved _Pos past the record.
                        If lPolyline Is Nothing Then Continue Do
                        Dim lVertex As New DXFCustomVertex
                        lVertex.point = Point(lData, 10)
                        ' For polyface meshes, codes 71..74 carry the face vertex numbers
                        ' described on DXFCustomVertex.
                        lVertex.flags = Int(lData, 70, 0)
                        lVertex.vertexIndex1 = Int(lData, 71, 0)
                        lVertex.vertexIndex2 = Int(lData, 72, 0)
                        lVertex.vertexIndex3 = Int(lData, 73, 0)
                        lVertex.vertexIndex4 = Int(lData, 74, 0)
                        lPolyline.Entities.Add(lVertex)
                    Case "SEQEND"
                        lPolyline = Nothing
                    Case Else
                        ' Record types CreateEntity does not handle (for example SECTION, TABLE,
                        ' ENDSEC, EOF) return Nothing and are skipped.
                        Dim lEntity As DXFEntity = CreateEntity(lType, lData)
                        If lEntity Is Nothing Then Continue Do
                        ' These common fields are set after creation because CreateEntity fills
                        ' only the type-specific ones.
                        lEntity.layer = GetLayer(Text(lData, 8))
                        lEntity.ColorIndex = Int(lData, 62, 256)
                        lEntity.Point1 = Point(lData, 10)
                        lEntity.vektorX = Dbl(lData, 210, 0, 0)
                        lEntity.vektorY = Dbl(lData, 220, 0, 0)
                        lEntity.vektorZ = Dbl(lData, 230, 0, 1)
                        ' The polyline stays open for the following VERTEX records until a SEQEND
                        ' record clears it.
                        If TypeOf lEntity Is DXFPolyLine Then lPolyline = CType(lEntity, DXFPolyLine)
                        ' Collected so that block lookup can wait until all BLOCK records have
                        ' been read.
                        If TypeOf lEntity Is DXFInsert Then lInserts.Add(CType(lEntity, DXFInsert))
                        lCurrent.Entities.Add(lEntity)
                End Select
            Loop
            ' Bloecke erst am Ende zuordnen: ein Block darf nach seiner Verwendung stehen
            For Each lInsert As DXFInsert In lInserts
                ' TryGetValue writes straight into FBlock. On a miss, an empty block with that
                ' name is created, so FBlock is never Nothing after loading.
                If Not _Blocks.TryGetValue(lInsert.BlockName, lInsert.FBlock) Then lInsert.FBlock = New DXFBlock With {.Name = lInsert.BlockName}
            Next
        End Sub

        Private Function CreateEntity(ByVal pType As String, ByVal pData As Dictionary(Of Integer, List(Of String))) As DXFEntity
            Select Case pType
                Case "LINE"
                    Return New DXFLine With {.Point2 = Point(pData, 11)}
                Case "POINT"
                    Return New DXFPoint
                Case "3DFACE", "SOLID"
                    ' DXFSolid derives from DXF3DFace, so both take the same corner reading below.
                    Dim lFace As DXF3DFace = If(pType = "SOLID", New DXFSolid, New DXF3DFace)
                    lFace.Point2 = Point(pData, 11)
                    lFace.Point3 = Point(pData, 12)
                    ' Without code 13 the shape is a triangle, and the fourth corner repeats the
                    ' third.
                    lFace.Point4 = If(pData.ContainsKey(13), Point(pData, 13), Point(pData, 12))
                    lFace.VisibleFlag = Int(pData, 70, 0)
                    If TypeOf lFace Is DXFSolid Then
                        Dim lSolid As DXFSolid = CType(lFace, DXFSolid)
                        lSolid.Extrusion = Dbl(pData, 39, 0, 0)
                        ' The same codes also fill vektorX/Y/Z afterwards in LoadFromFile, so both
                        ' hold the same direction.
                        lSolid.ExtrusionDirection = New SFPoint3d With {.X = Dbl(pData, 210, 0, 0), .Y = Dbl(pData, 220, 0, 0), .Z = Dbl(pData, 230, 0, 1)}
                        lSolid.With4Corners = pData.ContainsKey(13)
                    End If
                    Return lFace
                Case "CIRCLE"
                    Return New DXFCircle With {.radius = Dbl(pData, 40, 0, 0)}
                Case "ARC"
                    Return New DXFArc With {.radius = Dbl(pData, 40, 0, 0), .startAngle = Dbl(pData, 50, 0, 0), .endAngle = Dbl(pData, 51, 0, 0)}
                Case "TEXT"
                    Return New DXFText With {.height = Dbl(pData, 40, 0, 0), .rotation = Dbl(pData, 50, 0, 0), .scale = Dbl(pData, 41, 0, 1),
                                             .text = Text(pData, 1), .hAlign = Int(pData, 72, 0), .vAlign = Int(pData, 73, 0)}
                Case "LWPOLYLINE"
                    Dim lLW As New DXF_LWPolyLine
                    ' Bit 1 of code 70 marks a closed outline; for example, flags 129 gives
                    ' closed.
                    lLW.closed = (Int(pData, 70, 0) And 1) = 1
                    If pData.ContainsKey(10) Then
                        ' If code 20 occurs fewer times than code 10, the missing Y values default
                        ' to 0.
                        For i As Integer = 0 To pData(10).Count - 1
                            lLW.Entities.Add(New SFPoint2d With {.X = Dbl(pData, 10, i, 0), .Y = Dbl(pData, 20, i, 0)})
                        Next
                    End If
                    Return lLW
                Case "POLYLINE"
                    Dim lFlags As Integer = Int(pData, 70, 0)
                    Return New DXFPolyLine With {.flags = lFlags, .closed = (lFlags And 1) = 1}
                Case "INSERT"
                    Return New DXFInsert With {.BlockName = Text(pData, 2), .angle = Dbl(pData, 50, 0, 0),
                                               .Scale = New SFPoint3d With {.X = Dbl(pData, 41, 0, 1), .Y = Dbl(pData, 42, 0, 1), .Z = Dbl(pData, 43, 0, 1)}}
            End Select
            Return Nothing
        End Function

        ' alle Paare bis zum naechsten Code 0; ein Code kann mehrfach stehen (LWPOLYLINE Punkte)
        Private Function ReadEntity() As Dictionary(Of Integer, List(Of String))
            ' Starts at the pair after the code-0 pair and stops before the next code 0 without
            ' consuming it. Repeated codes keep file order; for example, 10,20,10,20 yields {10:
            ' [x1, x2], 20: [y1, y2]}.
            Dim lData As New Dictionary(Of Integer, List(Of String))
            _Pos += 1
            Do While _Pos < _Codes.Count AndAlso _Codes(_Pos) <> 0
                If Not lData.ContainsKey(_Codes(_Pos)) Then lData(_Codes(_Pos)) = New List(Of String)
                lData(_Codes(_Pos)).Add(_Values(_Pos))
                _Pos += 1
            Loop
            Return lData
        End Function

        ''' <summary>
        ''' Matches by name with a linear, case-insensitive search. An unknown name is appended as a
        ''' new layer with the default color 7.
        ''' </summary>
        Private Function GetLayer(ByVal pName As String) As DXFLayer
            For Each lLayer As DXFLayer In layers.Entities
                If String.Equals(lLayer.name, pName, StringComparison.OrdinalIgnoreCase) Then Return lLayer
            Next
            Dim lNew As New DXFLayer With {.name = pName, .layerTableIndex = layers.Entities.Count}
            layers.Entities.Add(lNew)
            Return lNew
        End Function

        Private Shared Function Text(ByVal pData As Dictionary(Of Integer, List(Of String)), ByVal pCode As Integer) As String
            ' Returns only the first occurrence of the code, or "" if the code is absent.
            If pData.ContainsKey(pCode) Then Return pData(pCode)(0)
            Return ""
        End Function
        Private Shared Function Dbl(ByVal pData As Dictionary(Of Integer, List(Of String)), ByVal pCode As Integer, ByVal pIndex As Integer, ByVal pDefault As Double) As Double
            ' pIndex selects the n-th occurrence of the code. Values are parsed with the invariant
            ' culture, so "1.5" works under any locale, and text that is not a number throws.
            If pData.ContainsKey(pCode) AndAlso pData(pCode).Count > pIndex Then Return Double.Parse(pData(pCode)(pIndex), CultureInfo.InvariantCulture)
            Return pDefault
        End Function
        Private Shared Function Int(ByVal pData As Dictionary(Of Integer, List(Of String)), ByVal pCode As Integer, ByVal pDefault As Integer) As Integer
            ' Parsed through Dbl, so "7.0" is accepted. CInt rounds halves to even, so 2.5 becomes
            ' 2.
            Return CInt(Dbl(pData, pCode, 0, pDefault))
        End Function
        Private Shared Function Point(ByVal pData As Dictionary(Of Integer, List(Of String)), ByVal pCode As Integer) As SFPoint3d
            ' For example, code 11 reads 11, 21 and 31 for X, Y and Z.
            Return New SFPoint3d With {.X = Dbl(pData, pCode, 0, 0), .Y = Dbl(pData, pCode + 10, 0, 0), .Z = Dbl(pData, pCode + 20, 0, 0)}
        End Function
    End Class
End Namespace
