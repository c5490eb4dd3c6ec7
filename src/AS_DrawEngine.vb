' Keeps the shared, growable vertex buffers read by the gl drawing types and routes mouse input
' for the drawing view. Line and polyline records sit in shared arrays as chains linked through
' NextIndex, and each chain starts at an index saved on its model-space entity, so a redraw
' rewrites an entity's existing slots before appending new ones. The preview, scaled preview,
' mouse preview and glyph buffers are flat arrays filled by count-and-check helpers. An instance
' wraps a model view and model space: Initialise sets up the view and fonts, and Begin resets
' selection, previews and function flags when a drawing function starts. Mouse input flows
' MouseDown, MouseMove, MouseUp: down arms camera moving or tilting, move applies it, and up
' finishes it, clears the flags and treats a short left press as a click.
Option Explicit On

Imports CyviNor.AS_FunktionsManger
Imports CyviNor.AS_ProjectConstants.AS_Font
Imports CyviNor.AS_DrawTools
Imports CyviNor.AS_VectorT
Imports System.Drawing.Drawing2D


Partial Public Class AS_DrawEngine

    '******************************************************************************************
    'drawing class
    '******************************************************************************************

    Public HighLightedToken As AS_DrawEngine.AS_glToken = AS_DrawEngine.AS_glToken.Null

    ''' <summary>
    ''' Upper bound of glDrawLines. VB bounds are inclusive, so the array holds one more element
    ''' than this value. glDrawLines_Add grows it with ReDim Preserve once the count passes this
    ''' value minus 10.
    ''' </summary>
    Public Shared glDrawLinesDimCount As Integer = 100000 'ANZ EMPFANGSBEREICH dim anzahl
    ''' <summary>
    ''' Number of slots handed out in glDrawLines, so the next appended record goes at this index.
    ''' The instance property Gl_DrawLinesCount reads and writes the same shared value.
    ''' </summary>
    Public Shared glDrawLinesCount As Integer = 0
    ''' <summary>
    ''' Cursor for rewriting an entity's existing chain. It holds the next already-written slot, 0
    ''' when new slots must be appended, or -1 once the end record of the chain has been reached,
    ''' which also leads to appending.
    ''' </summary>
    Public Shared glDrawLinesNext As Integer = 0
    ''' <summary>
    ''' Shared pool of line records. Each entity keeps the index of its first record in
    ''' glLineStartIndex, and each record points to its successor through NextIndex, with -1 ending
    ''' the chain.
    ''' </summary>
    Public Shared glDrawLines(glDrawLinesDimCount) As AS_glDrawing.GL_Line
    ''' <summary>
    ''' Index of the record written last, so the next appended record can be hooked into its
    ''' NextIndex. A value of 0 means there is nothing to link.
    ''' </summary>
    Public Shared glDrawLines_PrevIndex As Integer = 0
    Public Shared glDrawLines_MustRedim As Boolean = True


    ''' <summary>
    ''' Same scheme as glDrawLinesDimCount for polyline vertexes, starting five times larger and
    ''' growing by 100000 per step in glDrawPolyLines_Add.
    ''' </summary>
    Public Shared glDrawPolyLinesDimCount As Integer = 500000 'ANZ EMPFANGSBEREICH dim anzahl
    Public Shared glDrawPolyLinesCount As Integer = 0
    Public Shared glDrawPolyLinesNext As Integer = 0
    Public Shared glDrawPolyLines(glDrawPolyLinesDimCount) As AS_glDrawing.GL_polylineVertex
    Public Shared glDrawPolyLines_PrevIndex As Integer = 0
    Public Shared glDrawPolyLines_MustRedim As Boolean = True

    ''' <summary>
    ''' Fill count for the list start arrays below.
    ''' </summary>
    Public Shared glDrawLines_ListStartsCount As Integer = 0
    Public Shared glDrawLines_ListStartsDimCount As Integer = 1000
    Public Shared glDrawLines_ListCapacity As Integer = 0
    ''' <summary>
    ''' glDrawLines_ListStarts and glDrawLines_ListEnabled share the same bound, so an index valid
    ''' in one is valid in the other.
    ''' </summary>
    Public Shared glDrawLines_ListStarts(glDrawLines_ListStartsDimCount) As Integer
    Public Shared glDrawLines_ListEnabled(glDrawLines_ListStartsDimCount) As Boolean

    ''' <summary>
    ''' Live preview of selexion
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared glMousePreviewVertexesDimCount As Integer = 10000
    ''' <summary>
    ''' Number of used mouse preview vertexes. glMousePreviewVertex_Next raises it before each new
    ''' entry.
    ''' </summary>
    Public Shared glMousePreviewVertexesCount As Integer = 0
    Public Shared glMousePreviewVertexes(glMousePreviewVertexesDimCount) As AS_Panel.AS_ExportVertex


    ''' <summary>
    ''' Live preview of draging edges and corners 
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared glPreviewVertexesDimCount As Integer = 10000
    ''' <summary>
    ''' Number of used preview vertexes. Begin resets it to 0, and glPreviewVertex_Add writes at
    ''' this count minus 1 after incrementing it.
    ''' </summary>
    Public Shared glPreviewVertexesCount As Integer = 0
    Public Shared glPreviewVertexes(glPreviewVertexesDimCount) As AS_Panel.AS_ExportVertex
    ''' <summary>
    ''' Scaled preview buffer, smaller than the preview buffer and grown in steps of 1000 by
    ''' glPreviewScaledVertexesReDim.
    ''' </summary>
    Public Shared glPreviewScaledVertexesDimCount As Integer = 1000
    Public Shared glPreviewScaledVertexesCount As Integer = 0
    Public Shared glPreviewScaledVertexes(glPreviewScaledVertexesDimCount) As AS_Panel.AS_ExportVertex

    ''' <summary>
    ''' Glyph buffer, grown with ReDim Preserve in steps of 20000 by glGlyphVertexes_Add.
    ''' </summary>
    Public Shared glGlyphVertexesDimCount As Integer = 20000
    Public Shared glGlyphVertexesCount As Integer = 0
    Public Shared glGlyphVertexes(glGlyphVertexesDimCount) As AS_glDrawing.GL_glyhpVertexGl


    ''' <summary>
    ''' View stored once by the constructor. IsSchnittTiefe, IsOrtho, Initialise, Begin and the
    ''' mouse handlers all call into it, so it has to be set before any of them run.
    ''' </summary>
    Private _ModelView As AS_ModelView

    Public ModelSpace As AS_ModelSpace

    Private _CurrKreuzCoord As AS_CoordinatenSystem = New AS_CoordinatenSystem


    Private _Position As AS_Point2d

    ''' <summary>
    ''' Set by MouseDown for the middle button and read by MouseMove and MouseUp. MouseUp always
    ''' clears it.
    ''' </summary>
    Private _TiltingInProgress As Boolean = False
    ''' <summary>
    ''' Set by MouseDown for the left and right buttons. MouseUp always clears it, so camera moves
    ''' stop once the button is released.
    ''' </summary>
    Private _MovingInProgress As Boolean = False


    Private _AngleCurr As Double = 0 ' Winkel des Cursors aktuelle Funktion, Step
    ''' <summary>
    ''' MouseDown copies this into _AngleCurr when a hit on the drawing cross switches the function
    ''' to Axis.
    ''' </summary>
    Private _Angle As Double = 0   ' Winkel Step Count
    Private _LeftRight As Double = 1
    ''' <summary>
    ''' Starts as Point1, but the constructor sets it to None.
    ''' </summary>
    Private _Axis3PunkteStatus As AS_Axis3Punkte = AS_Axis3Punkte.Point1
    Private _Axis3Punkte_Punkt1 As AS_Point3d = New AS_Point3d(0.0, 0.0, 0.0)
    Private _Axis3Punkte_Punkt2 As AS_Point3d = New AS_Point3d(0.0, 0.0, 0.0)

    Private _AxisIsAutoTilt As Boolean = False
    Private _AxisIsMoveZ As Boolean = False
    Private _AxisShowWinkelInput As Boolean = False



    Private _ZoomIsBusy As Boolean = False
    Private _ZoomX As Integer = 0
    Private _ZoomY As Integer = 0
    Private _ZoomWait As Integer = 0
    Private _TiltAxisWait As Integer = 0
    Private _TiltAxisDelWinkel As Double = 0
    Private _TiltAxisDelNeigung As Double = 0

    Private _MouseDownposition As AS_Point2d = New AS_Point2d(0, 0)
    Private _MouseClickedMinDistance As Double = 0
    Private _MouseWheelIsEnabled As Boolean = False
    ''' <summary>
    ''' MouseMove overwrites this and _MouseWheelY with the cursor position on every move, whether
    ''' or not a button is held.
    ''' </summary>
    Private _MouseWheelX As Integer = 0
    Private _MouseWheelY As Integer = 0

    Private _CurrDrawLength As Double = 0
    Private _CurrGeschossIndex As Integer = 1

    Private _Line3dProperties As AS_LineProperties = New AS_LineProperties
    Private _Stab3dProperties As AS_LineProperties = New AS_LineProperties

    '******************************************************************************************
    'mouse select
    '******************************************************************************************
    Private _FunctionPreviewPrevmCount As Integer = -1

    ''' <summary>
    ''' A value of -1 marks that there is no previous selection, and Begin resets it to -1.
    ''' </summary>
    Private _MouseSelectPrevType As Integer = -1
    Private _MouseSelectPrevFaceStartIndex As Integer = -1
    Private _MouseSelectPrevP1 As AS_Point3d = New AS_Point3d(0, 0, 0)
    Private _MouseSelectPrevP2 As AS_Point3d = New AS_Point3d(0, 0, 0)
    Private _MouseSelectPrevP1_Ebene As AS_Point3d = New AS_Point3d(0, 0, 0)
    Private _MouseSelectPrevIsWithKreuzebene As Boolean = False 'only relevent for faces
    Private _MouseSelectPrevCurveID As Integer = -1  'only relevent for faces

    Private _PrevMouseX As Double = 0
    Private _PrevMouseY As Double = 0

    Private _PolygonClipOben As AS_PolygonClip = New AS_PolygonClip
    Private _PolygonClipUnten As AS_PolygonClip = New AS_PolygonClip


    Private _FileSaveIsDirty As Boolean = False

    ''' <summary>
    ''' Instance wrapper over the shared glDrawLinesCount, so every AS_DrawEngine reads and writes
    ''' the same value.
    ''' </summary>
    Public Property Gl_DrawLinesCount As Integer
        Get

            Return glDrawLinesCount

        End Get

        Set(ByVal value As Integer)

            glDrawLinesCount = value

        End Set
    End Property


    Public ReadOnly Property FileSaveIsDirty As Boolean
        Get
            Return _FileSaveIsDirty

        End Get
    End Property

    Public ReadOnly Property AxisShowWinkelInput As Boolean
        Get
            Return _AxisShowWinkelInput

        End Get

    End Property

    Public ReadOnly Property AxisIsMoveZ As Boolean
        Get
            Return _AxisIsMoveZ

        End Get

    End Property

    ''' <summary>
    ''' Delegates to the model view passed to the constructor, as IsOrtho does.
    ''' </summary>
    Public ReadOnly Property IsSchnittTiefe As Boolean
        Get
            Return _ModelView.IsSchnittTiefe

        End Get

    End Property



    Public ReadOnly Property AxisIsAutoTilt As Boolean
        Get
            Return _AxisIsAutoTilt

        End Get
    End Property


    'Für Axis Locator
    Public ReadOnly Property Axis3PunkteStatus As AS_Axis3Punkte
        Get
            Return _Axis3PunkteStatus
        End Get
    End Property


    Public ReadOnly Property IsOrtho As Boolean
        Get
            Return _ModelView.IsOrtho

        End Get

    End Property


    Public Property ZoomIsBusy As Boolean
        Get
            Return _ZoomIsBusy
        End Get
        Set(ByVal value As Boolean)
            _ZoomIsBusy = value
        End Set
    End Property

    Public Property TiltingInProgress As Boolean
        Get
            Return _TiltingInProgress
        End Get
        Set(ByVal value As Boolean)
            _TiltingInProgress = value
        End Set
    End Property


    Public Property MovingInProgress As Boolean
        Get
            Return _MovingInProgress
        End Get
        Set(ByVal value As Boolean)
            _MovingInProgress = value
        End Set
    End Property

    Public Property Angle As Double
        Get
            Return _Angle
        End Get
        Set(ByVal value As Double)
            _Angle = value
        End Set
    End Property

    Public Property AngleCurr As Double
        Get
            Return _AngleCurr
        End Get
        Set(ByVal value As Double)
            _AngleCurr = value
        End Set
    End Property

    Public Property LeftRight As Double
        Get
            Return _LeftRight
        End Get
        Set(ByVal value As Double)
            _LeftRight = value
        End Set
    End Property

    Public Property MouseWheelX() As Integer
        Get
            Return _MouseWheelX
        End Get
        Set(ByVal value As Integer)
            _MouseWheelX = value
        End Set
    End Property

    Public Property MouseWheelY() As Integer
        Get
            Return _MouseWheelY
        End Get
        Set(ByVal value As Integer)
            _MouseWheelY = value
        End Set

    End Property


    Public Property MouseWheelIsEnabled() As Boolean
        Get
            Return _MouseWheelIsEnabled
        End Get
        Set(ByVal value As Boolean)
            _MouseWheelIsEnabled = value
        End Set
    End Property

    Public Property MouseClickedMinDistance() As Double
        Get
            Return _MouseClickedMinDistance
        End Get
        Set(ByVal value As Double)
            _MouseClickedMinDistance = value
        End Set
    End Property


    Public Property Position() As AS_Point2d
        Get

            Return _Position

        End Get
        Set(ByVal value As AS_Point2d)
            _Position = value
        End Set
    End Property


    Public Property CurrKreuzCoord() As AS_CoordinatenSystem
        'Koordinaten des momentanen Koordinatenkreuzes
        Get
            Return _CurrKreuzCoord

        End Get
        Set(ByVal value As AS_CoordinatenSystem)

            _CurrKreuzCoord = value

        End Set
    End Property


    ''' <summary>
    ''' Stores the view and model space, then sets the default line, plate and circle properties.
    ''' The shared buffers are not touched here; their field initialisers size them.
    ''' </summary>
    Public Sub New(ByVal pModelView As AS_ModelView, ByVal pModelSpace As AS_ModelSpace)

        MyBase.New()

        _ModelView = pModelView

        ModelSpace = pModelSpace

        HighLightedToken = AS_glToken.Null

        _Line3dProperties.ColorIndex = AS_ProjectConstants.Qb15Color.Black
        _Line3dProperties.LineStyle = AS_ProjectConstants.Qb25Style._____
        _Line3dProperties.LineWidth = 1 '1  -1 = normal   -2 = thin  -3 = fat
        AS_FunktionsManger.PlateProperties.Graphics.LineQbColor = AS_ProjectConstants.Qb15Color.Scheibe
        AS_FunktionsManger.PlateProperties.ElevationIsTop = True

        ' Overrides the field initialiser value Point1, so a new engine starts with no axis point
        ' pending.
        _Axis3PunkteStatus = AS_Axis3Punkte.None

        AS_FunktionsManger.KreisProperties.Type = AS_ProjectConstants.AS_Kreisart.Umfang


        ' VB bounds are inclusive, so each of the two arrays gets 5001 elements.
        GL.CodeVertexX = New Double(5000) {}
        GL.CodeVertexY = New Double(5000) {}

    End Sub

    ''' <summary>
    ''' Initialises the view first, then registers fonts with that same view through LoadFonts.
    ''' </summary>
    Public Sub Initialise()

        _ModelView.Initialise()

        'Fonts

        LoadFonts()

    End Sub

    ''' <summary>
    ''' Registers one font under the key Arial at size 8, regular style. A family named Arial is
    ''' preferred; otherwise the first installed family is used.
    ''' </summary>
    Public Sub LoadFonts()

        Dim lFlag As Boolean = False


        For Each lFontFamily As FontFamily In FontFamily.Families

            ' Every family whose name equals Arial is registered under the same key, and lFlag
            ' records that a match was found.
            If lFontFamily.Name = "Arial" Then
                Dim lFont As Font = New Font(lFontFamily, 8, FontStyle.Regular)
                _ModelView.FontsAdd("Arial", lFont)
                lFlag = True
            End If

        Next

        ' Fallback when no Arial family was found: the first installed family is registered under
        ' the Arial key, so lookups by that name still get a font. With no families installed,
        ' nothing is added.
        If lFlag = False Then
            For Each lFontFamily As FontFamily In FontFamily.Families

                Dim lFont As Font = New Font(lFontFamily, 8, FontStyle.Regular)
                _ModelView.FontsAdd("Arial", lFont)
                lFlag = True

                Exit For

            Next
        End If

    End Sub

    ''' <summary>
    ''' Resets the engine for a newly started function. The rubber point, selection, preview buffers
    ''' and mouse selection are cleared and redrawn, all draw inputs are re-enabled, and a
    ''' per-function setup follows. It ends by putting the draw status back to Draw with graphic
    ''' display not yet started.
    ''' </summary>
    Public Sub Begin(ByVal pResume As Boolean)
        '
        ' Objekt und Funktion wird als aktiv eingeschalten.
        '
        ' INPUT
        '    resume               false = vorherige Funktion wird nicht wiederaufgenommen
        '                         true = der status der Funktion vor dem letzen End sind
        '                                noch vorhanden
        '

        _ModelView.SetRubberPoint(0, 0, 0)

        ' A value of -1 tells the mouse selection that nothing was selected before.
        _MouseSelectPrevType = -1

        ' Both preview counts are zeroed before UpdatePreview and UpdatePreviewScaled run, so
        ' those updates see empty buffers.
        ModelSpace.SelectionClear()
        glPreviewVertexesCount = 0
        glPreviewScaledVertexesCount = 0

        _ModelView.SelectMouseClear()

        _ModelView.UpdatePreview()
        _ModelView.UpdatePreviewScaled()

        ModelSpace.ModelView.DrawModelSelection(True)

        _ModelView.UpdateRubberLine(AS_RubberLineType.None)

        ' Enables move, angle change, point connecting and free status with no sub function. A
        ' function that needs fewer inputs can call SetEnabled again afterwards.
        SetEnabled(True, True, True, True, AS_FunktionsManger.AS_DrawSubFunction.None)
        ' Funktion ist nicht aktiv.
        AS_FunktionsManger.Draw_IsStatusMove = False
        ' Text turns free status on, and every function other than Element and Messen turns it
        ' off. Element and Messen leave the free status as it was and run their own static setup
        ' instead.
        Select Case AS_FunktionsManger.Funktion
            Case AS_FunktionsManger.AS_Funktion.Text
                AS_FunktionsManger.Draw_IsStatusFrei = True

                ' Unless the previous text should be restored, all eight text lines are cleared to
                ' Nothing.
                If AS_FunktionsManger.TextProperties.RestoreTextInput = False Then
                    AS_FunktionsManger.TextProperties.TextLines0 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines1 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines2 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines3 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines4 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines5 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines6 = Nothing
                    AS_FunktionsManger.TextProperties.TextLines7 = Nothing
                End If

            Case AS_FunktionsManger.AS_Funktion.Element
                'statische Funktion
                AS_Element.Begin(ModelSpace)

            Case AS_FunktionsManger.AS_Funktion.Messen
                'statische Funktion
                AS_FunktionsManger.MessenProperties.Status = 0
                AS_FunktionsManger.MessenProperties.MessPunkt1_Type = AS_FunktionsManger.AS_MessP_Type.None
                AS_FunktionsManger.MessenProperties.Result = 0

            Case Else
                AS_FunktionsManger.Draw_IsStatusFrei = False
        End Select


        AS_FunktionsManger.Draw_IsStatusPunkteVerbinden = False
        _CurrDrawLength = 0

        _ModelView.TextPreview = Nothing

        AS_FunktionsManger.DrawStatus = AS_FunktionsManger.AS_DrawStatus.Draw

        ' Graphic display is marked as not started. MouseDown and MouseMove only reach the drawing
        ' cross and the function preview once this flag is True again.
        AS_FunktionsManger.GraficDisplayHasStarted = False
        AS_FunktionsManger.TastaturTextSperre = False

    End Sub

    ''' <summary>
    ''' Copies the five enable settings into the shared function manager, where other code reads
    ''' them. It stores the values and validates nothing.
    ''' </summary>
    Public Sub SetEnabled( _
                ByVal pIsStatusMoveEnabled As Boolean, _
                ByVal pIsChangeAngleEnabled As Boolean, _
                ByVal pIsPunkteVerbindenEnabled As Boolean, _
                ByVal pIsStatusFreiEnabled As Boolean, _
                ByVal pSubFunction As AS_FunktionsManger.AS_DrawSubFunction)
        '
        ' Die Inputs enabled mit false disablen.
        '
        AS_FunktionsManger.Draw_IsStatusMoveEnabled = pIsStatusMoveEnabled
        AS_FunktionsManger.Draw_IsChangeAngleEnabled = pIsChangeAngleEnabled
        AS_FunktionsManger.Draw_IsPunkteVerbindenEnabled = pIsPunkteVerbindenEnabled
        AS_FunktionsManger.Draw_IsStatusFreiEnabled = pIsStatusFreiEnabled
        AS_FunktionsManger.Draw_SubFunction = pSubFunction

    End Sub

    ''' <summary>
    ''' Plain ReDim without Preserve discards every preview vertex. The new upper bound is the
    ''' current count plus 10000; for example, a count of 12000 gives a bound of 22000.
    ''' </summary>
    Public Shared Sub glPreviewVertexesReDim()
        '
        ' ReDim
        '
        glPreviewVertexesDimCount = glPreviewVertexesCount + 10000
        ReDim glPreviewVertexes(glPreviewVertexesDimCount)

    End Sub
    ''' <summary>
    ''' Same as glPreviewVertexesReDim with a step of 1000, and the contents are discarded as well.
    ''' </summary>
    Public Shared Sub glPreviewScaledVertexesReDim()
        '
        ' ReDim
        '
        glPreviewScaledVertexesDimCount = glPreviewScaledVertexesCount + 1000
        ReDim glPreviewScaledVertexes(glPreviewScaledVertexesDimCount)

    End Sub

    ''' <summary>
    ''' Same as glPreviewVertexesReDim for the mouse preview buffer, with a step of 10000 and the
    ''' contents discarded.
    ''' </summary>
    Public Shared Sub glMousePreviewVertexesReDim()
        '
        ' ReDim
        '
        glMousePreviewVertexesDimCount = glMousePreviewVertexesCount + 10000
        ReDim glMousePreviewVertexes(glMousePreviewVertexesDimCount)

    End Sub

    ''' <summary>
    ''' Reserves a slot through glPreviewVertex_Next and fills the kind code and coordinates of the
    ''' new last entry.
    ''' </summary>
    Public Shared Sub glPreviewVertex_Add(ByVal pKenn As Integer, _
                                         ByVal pX As Double, _
                                         ByVal pY As Double, _
                                         ByVal pZ As Double)

        ' When Next refuses, the count has still been raised by one and the reserved slot is left
        ' unwritten.
        If glPreviewVertex_Next() = True Then

            glPreviewVertexes(glPreviewVertexesCount - 1).Kenn = pKenn
            glPreviewVertexes(glPreviewVertexesCount - 1).X = pX
            glPreviewVertexes(glPreviewVertexesCount - 1).Y = pY
            glPreviewVertexes(glPreviewVertexesCount - 1).Z = pZ

        End If

    End Sub

    ''' <summary>
    ''' Same as glPreviewVertex_Add, but for the scaled preview buffer.
    ''' </summary>
    Public Shared Sub glPreviewScaledVertex_Add(ByVal pKenn As Integer, _
                                         ByVal pX As Double, _
                                         ByVal pY As Double, _
                                         ByVal pZ As Double)

        If glPreviewScaledVertex_Next() = True Then

            glPreviewScaledVertexes(glPreviewScaledVertexesCount - 1).Kenn = pKenn
            glPreviewScaledVertexes(glPreviewScaledVertexesCount - 1).X = pX
            glPreviewScaledVertexes(glPreviewScaledVertexesCount - 1).Y = pY
            glPreviewScaledVertexes(glPreviewScaledVertexesCount - 1).Z = pZ
        End If

    End Sub


    ''' <summary>
    ''' Reserves one slot by incrementing the count, then reports whether the count is still more
    ''' than 10 below the upper bound. It never grows the array; that is left to
    ''' glMousePreviewVertexesReDim. With a bound of 10000, a count of 9989 gives True and 9990
    ''' gives False.
    ''' </summary>
    Public Shared Function glMousePreviewVertex_Next() As Boolean
        ' Einen neuen Eintrag vorbereiten

        glMousePreviewVertexesCount = glMousePreviewVertexesCount + 1

        If glMousePreviewVertexesCount < (glMousePreviewVertexesDimCount - 10) Then

            Return True

        End If

        Return False

    End Function


    ''' <summary>
    ''' Same rule as glMousePreviewVertex_Next, for the preview buffer. With the default bound of
    ''' 10000, the 9990th entry is the first one refused.
    ''' </summary>
    Public Shared Function glPreviewVertex_Next() As Boolean
        ' Einen neuen Eintrag vorbereiten

        glPreviewVertexesCount = glPreviewVertexesCount + 1

        If glPreviewVertexesCount < (glPreviewVertexesDimCount - 10) Then

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Same rule for the scaled buffer. With its bound of 1000, the 990th entry is the first one
    ''' refused.
    ''' </summary>
    Public Shared Function glPreviewScaledVertex_Next() As Boolean
        ' Einen neuen Eintrag vorbereiten

        glPreviewScaledVertexesCount = glPreviewScaledVertexesCount + 1

        If glPreviewScaledVertexesCount < (glPreviewScaledVertexesDimCount - 10) Then

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns the slot for the next line vertex of entity pID, reusing the entity's existing chain
    ''' before appending. A new entity appends: with a count of 5, the start call returns 5, and the
    ''' next call returns 6 and sets slot 5's NextIndex to 6. On a redraw, the start call returns 5
    ''' again, the following call returns 6, and once NextIndex reads -1 the calls append new slots
    ''' linked after 6.
    ''' </summary>
    Public Shared Function glDrawLines_Add(ByVal pID As Integer, ByRef pIsStart As Boolean) As Integer
        '
        ' Es wird angenommen das nach jedem lineto wieder ein lineto kommt
        ' out = address des prevIndex
        ' oder address des PolygonClostIndex
        '
        If pIsStart = True Then

            pIsStart = False

            ' A value above 0 means the entity already has a chain. A start index of 0 is treated
            ' the same as having no chain.
            If AS_ModelSpace.Entities(pID).glLineStartIndex > 0 Then
                '
                ' Der erste Vertex des Polygons wurde schon neu geschrieben
                '
                glDrawLinesNext = glDrawLines(AS_ModelSpace.Entities(pID).glLineStartIndex).NextIndex
                ' Returns the first slot for reuse and primes glDrawLinesNext with its successor.
                Return AS_ModelSpace.Entities(pID).glLineStartIndex
            Else
                ' Der erste Vertex des Polygons wurde noch nicht neu geschrieben
                AS_ModelSpace.Entities(pID).glLineStartIndex = glDrawLinesCount
                ' The new first record ends the chain until another record is linked behind it.
                ' Clearing the previous index keeps this record from being linked behind another
                ' entity's last record.
                glDrawLines(glDrawLinesCount).NextIndex = -1
                glDrawLines_PrevIndex = 0

            End If

        Else
            ' Bei Folge pPolyVertex

            If glDrawLinesNext > 0 Then
                '
                ' Der Vertex wurde schon neu geschrieben
                '
                glDrawLines_PrevIndex = glDrawLinesNext

                ' Advances the cursor along the existing chain, so the next call returns the
                ' following slot or, at -1, appends.
                glDrawLinesNext = glDrawLines(glDrawLinesNext).NextIndex
                Return glDrawLines_PrevIndex

            Else
                ' Der neue Vertex  wurde noch nicht neu geschrieben
                ' Das nachfolgende Element wird später eingesetzt
                glDrawLines(glDrawLinesCount).NextIndex = -1

            End If

        End If

        ' Reached only when appending. Clearing the cursor keeps later calls appending until the
        ' next start call.
        glDrawLinesNext = 0

        glDrawLinesCount = glDrawLinesCount + 1

        ' Growth keeps 10 spare slots. For example, with a bound of 100000, a count of 99991 sets
        ' the bound to 199991 and preserves the contents.
        If glDrawLinesCount > (glDrawLinesDimCount - 10) Then

            glDrawLinesDimCount = glDrawLinesCount + 100000
            ReDim Preserve glDrawLines(glDrawLinesDimCount)

        End If

        If glDrawLines_PrevIndex > 0 Then
            ' Links the previously written record to the slot just appended, extending the chain.
            glDrawLines(glDrawLines_PrevIndex).NextIndex = glDrawLinesCount - 1
        End If

        ' The appended slot becomes the link target for the next call.
        glDrawLines_PrevIndex = glDrawLinesCount - 1

        Return glDrawLinesCount - 1

    End Function

    ''' <summary>
    ''' Plain ReDim discards all polyline vertexes. The new bound is the count plus 100000.
    ''' </summary>
    Public Shared Sub glDrawPolyLinesReDim()
        '
        ' ReDim
        '
        glDrawPolyLinesDimCount = glDrawPolyLinesCount + 100000

        ReDim glDrawPolyLines(glDrawPolyLinesDimCount)

    End Sub

    ''' <summary>
    ''' Same chain walk as glDrawLines_Add, but on glDrawPolyLines, using the entity's
    ''' glPolyLineStartIndex and the polyline cursor and previous index. The start and append
    ''' branches leave the new slot's NextIndex as it is rather than setting it to -1.
    ''' </summary>
    Public Shared Function glDrawPolyLines_Add(ByVal pID As Integer, ByRef pIsStart As Boolean) As Integer
        '
        ' Es wird angenommen das nach jedem lineto wieder ein lineto kommt
        ' out = address des prevIndex
        ' oder address des PolygonClostIndex
        '
        If pIsStart = True Then

            pIsStart = False

            If AS_ModelSpace.Entities(pID).glPolyLineStartIndex > 0 Then
                '
                ' Der erste Vertex des Polygons wurde schon neu geschrieben
                '
                glDrawPolyLinesNext = glDrawPolyLines(AS_ModelSpace.Entities(pID).glPolyLineStartIndex).NextIndex
                Return AS_ModelSpace.Entities(pID).glPolyLineStartIndex
            Else
                ' Der erste Vertex des Polygons wurde noch nicht neu geschrieben
                AS_ModelSpace.Entities(pID).glPolyLineStartIndex = glDrawPolyLinesCount

                glDrawPolyLines_PrevIndex = 0

            End If

        Else
            ' Bei Folge pPolyVertex

            If glDrawPolyLinesNext > 0 Then
                '
                ' Der Vertex wurde schon neu geschrieben
                '
                glDrawPolyLines_PrevIndex = glDrawPolyLinesNext

                glDrawPolyLinesNext = glDrawPolyLines(glDrawPolyLinesNext).NextIndex
                Return glDrawPolyLines_PrevIndex

            End If
        End If

        glDrawPolyLinesNext = 0

        glDrawPolyLinesCount = glDrawPolyLinesCount + 1

        ' Grows by 100000 with Preserve once the count passes the bound minus 10, the same as for
        ' the line pool.
        If glDrawPolyLinesCount > (glDrawPolyLinesDimCount - 10) Then

            glDrawPolyLinesDimCount = glDrawPolyLinesCount + 100000
            ReDim Preserve glDrawPolyLines(glDrawPolyLinesDimCount)

        End If

        If glDrawPolyLines_PrevIndex > 0 Then
            glDrawPolyLines(glDrawPolyLines_PrevIndex).NextIndex = glDrawPolyLinesCount - 1
        End If

        glDrawPolyLines_PrevIndex = glDrawPolyLinesCount - 1

        Return glDrawPolyLinesCount - 1

    End Function


    ''' <summary>
    ''' Raises the polyline count by one and reports whether it is more than 10 below the bound.
    ''' Unlike glDrawPolyLines_Add, it does not grow the array or touch any chain links.
    ''' </summary>
    Public Function glDrawPolyLines_Insert() As Boolean
        '
        ' Einen neuen Eintrag vorbereiten
        '
        glDrawPolyLinesCount = glDrawPolyLinesCount + 1

        If glDrawPolyLinesCount < (glDrawPolyLinesDimCount - 10) Then

            Return True

        End If

        Return False

    End Function


    ''' <summary>
    ''' Appends one glyph slot and returns its index. It grows by 20000 with Preserve when needed;
    ''' for example, a count of 19991 sets the bound to 39991.
    ''' </summary>
    Public Shared Function glGlyphVertexes_Add() As Integer
        '
        ' Add Glyph
        '
        glGlyphVertexesCount = glGlyphVertexesCount + 1

        If glGlyphVertexesCount > (glGlyphVertexesDimCount - 10) Then

            glGlyphVertexesDimCount = glGlyphVertexesCount + 20000
            ReDim Preserve glGlyphVertexes(glGlyphVertexesDimCount)

        End If

        Return glGlyphVertexesCount - 1

    End Function

    '******************************************************************************************
    'AS_DrawEngine mouse event
    '******************************************************************************************

    Public Function MouseDown(ByVal Button As Integer, _
                              ByVal shift As Integer, _
                              ByVal X As Double, _
                              ByVal Y As Double, _
                              ByRef pUpdateDisplay As Boolean, _
                              ByRef pUpdateControls As Boolean, _
                              ByRef pSetAxisMode As Byte)

        '
        '   Mouse key pressed down ****************************************
        '
        '
        '   INPUT:
        '       Button      i           Integer     linke, rechte oder mittlere Maustaste wurde bedient
        '       shift       i           Integer     also shift plus ctrl Key
        '       X           i           Double      X Moniter Position of mouse click
        '       Y           i           Double      Y Moniter Position of mouse click
        '       pSetAxisMode       o    Byte        0 = Zeichenkreuz wurde nicht angeklickt, Funktion unverändert
        '                                           1 = Zeichenkreuz wurde angeklickt, Funktion wird in Achse umgeschaltet
        '                                           2 = Zeichenkreuz wurde nicht angeklickt, Funktion wird in ein nicht grafisches form verschoben
        '       pUpdateDisplay      o   Boolean     true wenn das Display aktuallisiert werden muss
        '       pUpdateControls     o   Boolean     true wenn die Schalter neu belegt werden müssen
        '

        pUpdateDisplay = False
        ' All three outputs are cleared first, so the caller only sees values set during this
        ' press.
        pUpdateControls = False
        '
        ' Startposition aufzeichnen, könnte verwendet werden um zu checken ob der
        ' nachfolgende Kick als doppel klick zu interpretieren ist.
        ' und ob die Maus bewegt wurde.
        '
        SetMouseDownPosition(X, Y)
        '
        ' Operation:  Bearbeitung der Mausklicks auf das Zeichenkreuz
        '
        Dim lIsDone As Boolean = False 'Zeichenkreuz betätigt

        ' Graphic function types first test the drawing cross, but only after graphic input has
        ' started. In Axis mode, a press just recalculates the click minimum distance.
        Select Case AS_FunktionsManger.FunktionType
            Case AS_FunktionsManger.AS_FunktionType.MouseTouchOption, AS_FunktionsManger.AS_FunktionType.MouseClickOption
                '
                ' Jetzt wird gecheck ob die Maus ein Zeichenkreuz betätigt hat.
                '
                If AS_FunktionsManger.GraficDisplayHasStarted = True Then
                    ' 
                    ' Funktion ist momentan im grafischen Eingabeprozeß
                    '

                    Dim lToken As AS_DrawEngine.AS_glToken = _ModelView.ZeichenkreuzHitRecords(X, Y)

                    ' True when the cross took the press. Mode 1 hands input to the axis cross,
                    ' restores _AngleCurr from _Angle and resets _LeftRight to 1. Mode 2 hands
                    ' input to the non-graphic form. Both request a display and control update.
                    If ZeichekreutzMouseDown(lToken, pSetAxisMode) Then
                        '
                        ' 0 = Zeichenkreuz wurde nicht angeklickt, Funktion unverändert
                        ' 1 = Zeichenkreuz wurde angeklickt, Funktion wird in ein Achsenkreuz umgeschaltet
                        ' 2 = Zeichenkreuz wurde nicht angeklickt, Funktion wird in ein nicht grafisches form verschoben
                        '
                        If pSetAxisMode = 1 Then
                            '
                            ' Funktion wird in Achsenkreuz umgeschaltet,
                            ' Achsenkreuz bekommt Eingabe Vorrang
                            '
                            AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.Axis

                            _AngleCurr = _Angle
                            _LeftRight = 1

                            '
                            ' Highlight not really needed
                            '
                            HighLightedToken = AS_DrawEngine.AS_glToken.Zeichenkreis0

                        ElseIf pSetAxisMode = 2 Then
                            '
                            ' Funktion wird in nicht grafische Funktion verschoben
                            ' Vorige Funktion bekommt wieder Eingabevorrang
                            '
                            AS_FunktionsManger.FunktionType = AS_FunktionsManger.AS_FunktionType.NonGraphic

                        End If

                        Call SetMouseClickedMinDistance()

                        lIsDone = False
                        pUpdateDisplay = True
                        pUpdateControls = True

                    End If

                End If

            Case AS_FunktionsManger.AS_FunktionType.Axis

                Call SetMouseClickedMinDistance()

        End Select
        '
        ' 3D Moving and Tilting mode
        '
        If lIsDone = False Then
            '
            ' Funktion unverändert,
            '
            If Button = Windows.Forms.MouseButtons.Left Then
                '
                ' Move and Tilting mode
                ' Linke Maustaste
                '
                _MovingInProgress = True

            ElseIf Button = Windows.Forms.MouseButtons.Middle Then
                '
                ' Move and Tilting mode
                ' Oder mittlere Maus Radtaste gedrückt
                '
                _TiltingInProgress = True

            ElseIf Button = Windows.Forms.MouseButtons.Right Then
                '
                ' Move and Tilting mode
                ' Rechte Maustaste
                '
                _MovingInProgress = True


            End If

            ' The view gets the press position for every press that reaches this block.
            _ModelView.SetMousePosition(X, Y)

        End If

        ' The result follows pUpdateDisplay alone; pUpdateControls does not change it.
        If (pUpdateDisplay = True) Or (pUpdateDisplay = True) Then

            Return True
        Else

            Return False
        End If

    End Function

    Public Function MouseMove(ByVal Button As Integer, _
                              ByVal shift As Integer, _
                              ByVal pX As Double, _
                              ByVal pY As Double, _
                              ByRef pUpdateDisplay As Boolean, _
                              ByRef pUpdateControls As Boolean, _
                              ByRef pUpdateModelFeedback As Boolean)

        '
        '   Mouse pressed down and is moved to a new location ****************************************
        '
        '
        '   INPUT:  
        '       Button      i   Integer     linke, rechte oder mittlere Maustaste wurde bedient
        '       shift       i   Integer     also shift plus ctrl Key
        '       X           i   Double      X Moniter Position of mouse click
        '       Y           i   Double      Y Moniter Position of mouse click
        '
        pUpdateDisplay = False
        pUpdateControls = False
        ' All outputs start False, so only the branches below can request updates.
        pUpdateModelFeedback = False

        ' The latest cursor position is kept on every move, with or without a held button.
        _MouseWheelX = pX
        _MouseWheelY = pY
        '
        ' Operation:  Verzweigung je nach momentaner Funktion
        '
        If (_MovingInProgress = True) Or _
           (_TiltingInProgress = True) Then

            ' While a camera button is held, the event only moves or tilts the camera and never
            ' reaches the active function.
            Select Case Button

                Case Windows.Forms.MouseButtons.Left, Windows.Forms.MouseButtons.Right

                    ' Moves below the drag threshold are ignored, so small jitter during a press
                    ' does not shift the camera.
                    If MouseDragedDistance(pX, pY) > AS_Static.MouseDragedClickedMinDistance Then
                        '
                        ' Moving and Tilting mode
                        '
                        If MovingInProgress = True Then
                            _ModelView.CameraMove(pX, pY)
                            pUpdateDisplay = True
                        End If

                    End If


                Case Windows.Forms.MouseButtons.Middle
                    '
                    ' Tilting mode
                    '
                    If TiltingInProgress = True Then
                        _ModelView.CameraTilt(pX, pY)
                        ' Tilting changes the projection, so the screen scale is refreshed before
                        ' the display update.
                        Call Me.UpdateScreenScale()
                        pUpdateDisplay = True

                    End If

            End Select

            ' The rubber line is refreshed after every move with a held camera button, even when
            ' the camera did not change.
            RefreshRubberLine()

        Else

            ' Without a held camera button, hover input goes to the cross and the active function.
            ' It is skipped while a zoom runs, for None and NonGraphic functions, and before
            ' graphic input starts.
            If _ZoomIsBusy = False Then

                Select Case AS_FunktionsManger.FunktionType

                    Case AS_FunktionsManger.AS_FunktionType.None, AS_FunktionsManger.AS_FunktionType.NonGraphic

                    Case Else

                        If AS_FunktionsManger.GraficDisplayHasStarted = True Then
                            ' 
                            ' Momentan im grafischen Eingabeprozeß
                            '

                            '
                            ' Operation:  Verfahren je nach Selected Funktion und wenn der Draw Status grafisch ausgaberichtiug ist.
                            '

                            Dim ldX As Double = 0
                            Dim ldY As Double = 0
                            Dim ldXstart As Double = 0
                            Dim ldYstart As Double = 0
                            Dim ldYZoom As Double = 0

                            Dim lToken As AS_DrawEngine.AS_glToken = _ModelView.ZeichenkreuzHitRecords(pX, pY)

                            ' The out values returned by the cross are not used further here; only
                            ' the True result requesting a refresh is.
                            If ZeichenkreutzMouseMove(lToken, _
                                                      ldX, _
                                                      ldY, _
                                                      ldXstart, _
                                                      ldYstart, _
                                                      ldYZoom) Then
                                '
                                ' Form refresh
                                '
                                pUpdateDisplay = True

                            Else

                            End If

                            ' With no cross token under the cursor, the active function receives
                            ' the move as a preview, not as a click.
                            If lToken = AS_DrawEngine.AS_glToken.Null Then
                                '
                                ' Select Begin
                                '
                                Dim pDrawGrafic As Boolean = True
                                Dim pIsMouseClick As Boolean = False
                                Call Mouse_Click_or_Move(pDrawGrafic, _
                                                         pX, _
                                                         pY, _
                                                         pIsMouseClick, _
                                                         pUpdateControls, _
                                                         pUpdateDisplay, _
                                                         False, _
                                                         False)

                            End If

                        End If


                End Select

            End If

        End If

        ' The result is True when a display or model feedback update is requested.
        If (pUpdateDisplay = True) Or (pUpdateDisplay = True) Or (pUpdateModelFeedback = True) Then

            Return True
        Else
            Return False
        End If

    End Function


    Public Function MouseUp(ByVal Button As Integer, _
                   ByVal shift As Integer, _
                   ByVal pX As Double, _
                   ByVal pY As Double, _
                   ByRef pSetPosition As Boolean, _
                   ByRef pUpdateControls As Boolean, _
                   ByRef pUpdateDisplay As Boolean, _
                   ByRef pResumeFunction As Boolean, _
                   ByRef pUpdateFunctionForm As Boolean)


        '
        '   Mouse key up
        '
        pSetPosition = False
        ' pResumeFunction and pUpdateFunctionForm are not reset here, and only Mouse_Click_or_Move
        ' may change them.
        pUpdateControls = False
        pUpdateDisplay = False
        '
        '*****************************************************************
        'Move mode
        '
        If (_MovingInProgress = True) Or _
           (_TiltingInProgress = True) Then

            Select Case Button

                Case Windows.Forms.MouseButtons.Left, Windows.Forms.MouseButtons.Right
                    '
                    ' Funktion nicht unterbrochen
                    '3D Moving
                    '
                    If _MovingInProgress = True Then

                        ' The final camera move is applied only for drags beyond the click minimum
                        ' distance, so a plain click leaves the camera alone.
                        If MouseDragedDistance(pX, pY) > AS_Static.MouseDragedClickedMinDistance Then
                            _ModelView.CameraMove(pX, pY)
                            pSetPosition = True
                            pUpdateDisplay = True
                        End If

                    End If

                Case Windows.Forms.MouseButtons.Middle  ' Tilting mode

                    'Funktion nicht unterbrochen
                    '3D Tilting
                    '
                    If _TiltingInProgress = True Then
                        ' The last tilt is always applied, but updates are requested only beyond
                        ' the tool move distance.
                        _ModelView.CameraTilt(pX, pY)

                        If MouseDragedDistance(pX, pY) > AS_Static.MouseDragedToolMoveMinDistance Then
                            pSetPosition = True
                            pUpdateDisplay = True
                        End If

                    End If

            End Select

            '
            ' Moving, tilting finished
            '
        End If

        ' Both flags are cleared on every release, so the next move without a press cannot move
        ' the camera.
        _MovingInProgress = False
        _TiltingInProgress = False

        '
        '*****************************************************************
        ' Draging/Scheiben Mittel punkt
        '

        If (pSetPosition = True) Or _
           (pUpdateDisplay = True) Then

            ' A release that changed the camera ends here, so a drag is never also treated as a
            ' click.
            Return True

        End If

        '
        '*****************************************************************
        '  Mouse_Click

        If Button = Windows.Forms.MouseButtons.Left Then


            ' Only a left release that stayed within the click drag distance counts as a click.
            If MouseDragedDistance(pX, pY) < AS_Static.MouseLeftClickMaxDragDistance Then

                'Draw Graphic
                'Selection der Zeichenkreuze
                ' Zeichenkreis Token hit records

                Dim lToken As AS_DrawEngine.AS_glToken = _ModelView.ZeichenkreuzHitRecords(pX, pY)

                ' A release on the drawing cross is not passed on as a click, because MouseDown
                ' already handled the cross.
                If lToken = AS_DrawEngine.AS_glToken.Null Then
                    Dim lIsMouseClick As Boolean = False

                    Call Mouse_Click_or_Move(lIsMouseClick, _
                                             pX, _
                                             pY, _
                                             pSetPosition, _
                                             pUpdateControls, _
                                             pUpdateDisplay, _
                                             pResumeFunction, _
                                             pUpdateFunctionForm)
                End If

            End If

        End If


        ' Any requested update redraws the current function before returning True.
        If (pSetPosition = True) Or _
           (pUpdateControls = True) Or _
           (pUpdateDisplay = True) Then

            FunctionDraw(False)

            Return True

        End If

        Return False

    End Function

End Class
