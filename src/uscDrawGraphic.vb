''' <summary>
''' Eingabefeld der Zeichenfunktionen Text, Stab, Platte, Kreis, Bogen und Ellipsebogen, mit dem
''' AS_ControlDesigner gebaut wie uscElement. Jede ID gehoert zu einem Feld der Properties der Funktion.
''' </summary>
Public Class uscDrawGraphic

#Region "Members"
    ''' <summary>
    ''' Kept together with the designer, which receives the same draw interface in the constructor.
    ''' </summary>
    Private _DrawInterface As AS_DrawInterface
    Private _ControlDesigner As AS_ControlDesigner
    ''' <summary>
    ''' Stays -1 until UpdateControls matches a function. It then holds the ID of that function's
    ''' first input. The colour field is only added when it is above -1, and SetFocus passes it to
    ''' the designer.
    ''' </summary>
    Private _FocusTag As Integer = -1
#End Region
    Protected Overrides Sub OnLoad(e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' InitializeComponent has to run first, and the designer has to exist before UpdateControls.
    ''' UpdateControls sets lblCaption and adds every field through _ControlDesigner.
    ''' </summary>
    Public Sub New(ByVal pDrawInterface As AS_DrawInterface)
        InitializeComponent()
        _DrawInterface = pDrawInterface
        _ControlDesigner = New AS_ControlDesigner(pDrawInterface)
        UpdateControls()
    End Sub

#Region "controlDesigner"
    ''' <summary>
    ''' IDs: Text 1 Hoehe, 2 Winkel, 3 unterstrichen, 4 mit Rahmen, 5 Ausrichtung, 6 Textzeilen;
    ''' Stab 10 Breite; Platte 20 Breite, 21 Dicke, 22 Hoehe, 23 Hoehe ist Oberkante;
    ''' Kreis/Bogen/Ellipsebogen 30 Radius, 31 Radius 2, 32 Startwinkel, 33 Endwinkel, 34 Linien,
    ''' 36-39 Kreisart, 41/42 Einzellinien oder Linienzug; bei allen 40 die Farbe (QB Farbindex).
    ''' </summary>
    Public Sub UpdateControls()
        ' This collection is handed to every AddControls call, so the created fields are placed on
        ' this control.
        Dim c As Windows.Forms.Control.ControlCollection = Me.Controls
        Dim f As Integer = -1
        With AS_FunktionsManger.TextProperties
            Select Case AS_FunktionsManger.Funktion
                Case AS_FunktionsManger.AS_Funktion.Text
                    lblCaption.Text = AS_MultiLing.Text("DrawGraphic", 1, " Text", "", "")
                    ' Each field starts from the value currently stored in the function's
                    ' properties. Its ID is the one the change handlers below switch on, so the
                    ' handler writes the edited value back to the same property.
                    _ControlDesigner.AddControls(1, AS_ControlDesigner.AS_InputType.Length, 10, 30, 80, 0, AS_MultiLing.Text("DrawGraphic", 2, "Höhe", "", ""), 70, .Height, c, False, True, 0, True, f)
                    _ControlDesigner.AddControls(2, AS_ControlDesigner.AS_InputType.Angle, 10, 55, 80, 0, AS_MultiLing.Text("DrawGraphic", 3, "Winkel", "", ""), 70, .Angle, c, False, True, 0, True, f)
                    _ControlDesigner.AddControls(3, AS_ControlDesigner.AS_InputType.Check, 10, 80, 0, 0, AS_MultiLing.Text("DrawGraphic", 4, "Unterstrichen", "", ""), 100, If(.Underlined, 1, 0), c, False, True, 0, True, f)
                    _ControlDesigner.AddControls(4, AS_ControlDesigner.AS_InputType.Check, 10, 100, 0, 0, AS_MultiLing.Text("DrawGraphic", 5, "Rahmen", "", ""), 100, If(.WithBox, 1, 0), c, False, True, 0, True, f)
                    ' The alignment field uses ID 5. Its clicks and painting go to
                    ' ControlDesigner_Panel_Clicked and ControlDesigner_Panel_Paint below.
                    _ControlDesigner.AddControls(5, AS_ControlDesigner.AS_InputType.TextAlignement, 150, 80, 45, 45, "", 0, .Alinement, c, True, True, 0, True, f)
                    ' Only TextLines0 is passed through AddComboItem here, and this happens before
                    ' the text input with ID 6 is created.
                    _ControlDesigner.AddComboItem(.TextLines0)
                    _ControlDesigner.AddControls(6, AS_ControlDesigner.AS_InputType.TextInput, 10, 130, 250, 120, "", 0, 0, c, True, True, 0, True, f)
                    ' For text, focus goes to the multi-line input rather than to the first
                    ' numeric field.
                    _FocusTag = 6
                Case AS_FunktionsManger.AS_Funktion.Stab
                    lblCaption.Text = AS_MultiLing.Text("DrawGraphic", 6, " Stab", "", "")
                    _ControlDesigner.AddControls(10, AS_ControlDesigner.AS_InputType.Length, 10, 30, 80, 0, AS_MultiLing.Text("DrawGraphic", 7, "Breite", "", ""), 70, AS_FunktionsManger.StabProperties.Width, c, False, True, 0, True, f)
                    _FocusTag = 10
                Case AS_FunktionsManger.AS_Funktion.Platte
                    lblCaption.Text = AS_MultiLing.Text("DrawGraphic", 8, " Platte", "", "")
                    With AS_FunktionsManger.PlateProperties
                        _ControlDesigner.AddControls(20, AS_ControlDesigner.AS_InputType.Length, 10, 30, 80, 0, AS_MultiLing.Text("DrawGraphic", 7, "Breite", "", ""), 70, .Width, c, False, True, 0, True, f)
                        _ControlDesigner.AddControls(21, AS_ControlDesigner.AS_InputType.Length, 10, 55, 80, 0, AS_MultiLing.Text("DrawGraphic", 9, "Dicke", "", ""), 70, .Thickness, c, False, True, 0, True, f)
                        _ControlDesigner.AddControls(22, AS_ControlDesigner.AS_InputType.Length, 10, 80, 80, 0, AS_MultiLing.Text("DrawGraphic", 10, "Höhe", "", ""), 70, .Elevation, c, False, True, 0, True, f)
                        _ControlDesigner.AddControls(23, AS_ControlDesigner.AS_InputType.Check, 10, 105, 0, 0, AS_MultiLing.Text("DrawGraphic", 11, "Oberkante", "", ""), 100, If(.ElevationIsTop, 1, 0), c, False, True, 0, True, f)
                    End With
                    _FocusTag = 20
                Case AS_FunktionsManger.AS_Funktion.Kreis, AS_FunktionsManger.AS_Funktion.Bogen, AS_FunktionsManger.AS_Funktion.Ellipsebogen
                    lblCaption.Text = AS_MultiLing.Text("DrawGraphic", 12, " Kreis", "", "")
                    ' True for Bogen and Ellipsebogen. It goes to Start (32) and Ende (33) in the
                    ' argument that every other field sets to True. Radius 2 (31) gets True only
                    ' for Ellipsebogen. For Kreis, all three fields therefore receive False.
                    Dim lIsBogen As Boolean = AS_FunktionsManger.Funktion <> AS_FunktionsManger.AS_Funktion.Kreis
                    With AS_FunktionsManger.KreisProperties
                        _ControlDesigner.AddControls(30, AS_ControlDesigner.AS_InputType.Length, 10, 30, 80, 0, AS_MultiLing.Text("DrawGraphic", 13, "Radius", "", ""), 70, .Radius, c, False, True, 0, True, f)
                        _ControlDesigner.AddControls(31, AS_ControlDesigner.AS_InputType.Length, 10, 55, 80, 0, AS_MultiLing.Text("DrawGraphic", 14, "Radius 2", "", ""), 70, .Radius2, c, False, True, 0, AS_FunktionsManger.Funktion = AS_FunktionsManger.AS_Funktion.Ellipsebogen, f)
                        _ControlDesigner.AddControls(32, AS_ControlDesigner.AS_InputType.Angle, 10, 80, 80, 0, AS_MultiLing.Text("DrawGraphic", 15, "Start", "", ""), 70, .StartAngle, c, False, True, 0, lIsBogen, f)
                        _ControlDesigner.AddControls(33, AS_ControlDesigner.AS_InputType.Angle, 10, 105, 80, 0, AS_MultiLing.Text("DrawGraphic", 16, "Ende", "", ""), 70, .EndAngle, c, False, True, 0, lIsBogen, f)
                        _ControlDesigner.AddControls(34, AS_ControlDesigner.AS_InputType.Number, 10, 130, 80, 0, AS_MultiLing.Text("DrawGraphic", 17, "Linien", "", ""), 70, .LinesCount, c, False, True, 0, True, f)
                        ' The four flat radios all get .Type as their current value. Each passes
                        ' its own AS_Kreis_Type in the argument that other fields leave at 0.
                        ' ControlDesigner_RadioFlat_Changed stores the reported value in Type for
                        ' IDs 36 to 39.
                        _ControlDesigner.AddControls(36, AS_ControlDesigner.AS_InputType.RadioFlat, 10, 160, 60, 22, AS_MultiLing.Text("DrawGraphic", 18, "Kreis", "", ""), 60, .Type, c, False, True, AS_Kreis_Type.Circle, True, f)
                        _ControlDesigner.AddControls(37, AS_ControlDesigner.AS_InputType.RadioFlat, 72, 160, 60, 22, AS_MultiLing.Text("DrawGraphic", 19, "Ellipse", "", ""), 60, .Type, c, False, True, AS_Kreis_Type.Ellipse, True, f)
                        _ControlDesigner.AddControls(38, AS_ControlDesigner.AS_InputType.RadioFlat, 134, 160, 60, 22, AS_MultiLing.Text("DrawGraphic", 20, "Rechteck", "", ""), 60, .Type, c, False, True, AS_Kreis_Type.Rechteck, True, f)
                        _ControlDesigner.AddControls(39, AS_ControlDesigner.AS_InputType.RadioFlat, 196, 160, 60, 22, AS_MultiLing.Text("DrawGraphic", 21, "Achteck", "", ""), 60, .Type, c, False, True, AS_Kreis_Type.Achteck, True, f)
                        ' Both radios pass 1 in the same argument. Their current value is 1 when
                        ' the matching flag is set, and ControlDesigner_Radio_Changed keeps the
                        ' two flags opposite.
                        _ControlDesigner.AddControls(41, AS_ControlDesigner.AS_InputType.Radio, 10, 190, 0, 0, AS_MultiLing.Text("DrawGraphic", 22, "Einzellinien", "", ""), 100, If(.IsEinzelLinien, 1, 0), c, False, True, 1, True, f)
                        _ControlDesigner.AddControls(42, AS_ControlDesigner.AS_InputType.Radio, 120, 190, 0, 0, AS_MultiLing.Text("DrawGraphic", 23, "Linienzug", "", ""), 100, If(.IsLinienzug, 1, 0), c, False, True, 1, True, f)
                    End With
                    _FocusTag = 30
            End Select
        End With
        ' The colour field is added only when one of the cases above matched. Its value comes from
        ' Farbe, which reads the colour of the same function.
        If _FocusTag > -1 Then
            _ControlDesigner.AddControls(40, AS_ControlDesigner.AS_InputType.Color, 180, 30, 60, 0, AS_MultiLing.Text("DrawGraphic", 24, "Farbe", "", ""), 40, Farbe, c, False, True, 0, True, f)
        End If
    End Sub

    ' die Linienfarbe der laufenden Funktion
    Private Property Farbe As Integer
        Get
            ' Case Else covers Kreis, Bogen and Ellipsebogen. It also catches any other function
            ' value, so both reads and writes fall back to the Kreis properties.
            Select Case AS_FunktionsManger.Funktion
                Case AS_FunktionsManger.AS_Funktion.Text : Return AS_FunktionsManger.TextProperties.Graphics.LineQbColor
                Case AS_FunktionsManger.AS_Funktion.Stab : Return AS_FunktionsManger.StabProperties.Graphics.LineQbColor
                Case AS_FunktionsManger.AS_Funktion.Platte : Return AS_FunktionsManger.PlateProperties.Graphics.LineQbColor
                Case Else : Return AS_FunktionsManger.KreisProperties.Graphics.LineQbColor
            End Select
        End Get
        Set(ByVal value As Integer)
            Select Case AS_FunktionsManger.Funktion
                Case AS_FunktionsManger.AS_Funktion.Text : AS_FunktionsManger.TextProperties.Graphics.LineQbColor = value
                Case AS_FunktionsManger.AS_Funktion.Stab : AS_FunktionsManger.StabProperties.Graphics.LineQbColor = value
                Case AS_FunktionsManger.AS_Funktion.Platte : AS_FunktionsManger.PlateProperties.Graphics.LineQbColor = value
                Case Else : AS_FunktionsManger.KreisProperties.Graphics.LineQbColor = value
            End Select
        End Set
    End Property

    Public Function SetFocus() As Boolean
        ' Asks the designer to focus the field chosen in UpdateControls and returns its result.
        Return _ControlDesigner.SetFocus(_FocusTag)
    End Function

    ''' <summary>
    ''' Receives numeric edits by ID. Width, thickness, radius and line count also set their
    ''' matching …Set flag. Height, angle, elevation, Radius 2 and the start and end angles store
    ''' only the value.
    ''' </summary>
    Public Sub ControlDesigner_Text_Changed(ByVal pID As Integer, ByVal pValue As Double)
        Select Case pID
            Case 1 : AS_FunktionsManger.TextProperties.Height = pValue
            Case 2 : AS_FunktionsManger.TextProperties.Angle = pValue
            Case 10
                AS_FunktionsManger.StabProperties.Width = pValue
                AS_FunktionsManger.StabProperties.WidthSet = True
            Case 20
                AS_FunktionsManger.PlateProperties.Width = pValue
                AS_FunktionsManger.PlateProperties.WidthSet = True
            Case 21
                AS_FunktionsManger.PlateProperties.Thickness = pValue
                AS_FunktionsManger.PlateProperties.ThicknessSet = True
            Case 22 : AS_FunktionsManger.PlateProperties.Elevation = pValue
            Case 30
                AS_FunktionsManger.KreisProperties.Radius = pValue
                AS_FunktionsManger.KreisProperties.RadiusSet = True
            Case 31 : AS_FunktionsManger.KreisProperties.Radius2 = pValue
            Case 32 : AS_FunktionsManger.KreisProperties.StartAngle = pValue
            Case 33 : AS_FunktionsManger.KreisProperties.EndAngle = pValue
            Case 34
                ' CInt rounds to the nearest even number, so 2.5 becomes 2 and 3.5 becomes 4. A
                ' value outside the Integer range throws OverflowException.
                AS_FunktionsManger.KreisProperties.LinesCount = CInt(pValue)
                AS_FunktionsManger.KreisProperties.LinesCountSet = True
        End Select
    End Sub

    ' Textzeilen 0..7
    Public Sub ControlDesigner_Text_Changed(ByVal pID As Integer, ByVal pValues As String())
        ' Only the text input (ID 6) sends line arrays. Any other ID is ignored.
        If pID <> 6 Then Exit Sub
        ' Eight slots, 0 to 7. Lines beyond the eighth are dropped. Slots without input stay
        ' Nothing and overwrite the earlier lines. With three values, TextLines3 to TextLines7 end
        ' up Nothing. With an empty array the loop does not run and all eight are cleared.
        Dim l(7) As String
        For i As Integer = 0 To Math.Min(7, pValues.Length - 1)
            l(i) = pValues(i)
        Next
        With AS_FunktionsManger.TextProperties
            .TextLines0 = l(0) : .TextLines1 = l(1) : .TextLines2 = l(2) : .TextLines3 = l(3)
            .TextLines4 = l(4) : .TextLines5 = l(5) : .TextLines6 = l(6) : .TextLines7 = l(7)
        End With
    End Sub

    Public Sub ControlDesigner_SelectedItemChanged(ByVal pID As Integer, ByVal pValue As Integer)
        ' Only the colour field (ID 40) is handled. Farbe routes the value to the properties of
        ' the current function.
        If pID = 40 Then Farbe = pValue
    End Sub

    Public Sub ControlDesigner_Check_Changed(ByVal pID As Integer, ByVal pValue As Double)
        Select Case pID
            ' Any nonzero value counts as checked.
            Case 3 : AS_FunktionsManger.TextProperties.Underlined = (pValue <> 0)
            Case 4 : AS_FunktionsManger.TextProperties.WithBox = (pValue <> 0)
            Case 23 : AS_FunktionsManger.PlateProperties.ElevationIsTop = (pValue <> 0)
        End Select
    End Sub

    Public Sub ControlDesigner_Radio_Changed(ByVal pID As Integer, ByVal pValue As Double)
        Select Case pID
            Case 41, 42
                ' Both flags are written together from the ID, so exactly one of them is True
                ' afterwards. pValue is not used.
                AS_FunktionsManger.KreisProperties.IsEinzelLinien = (pID = 41)
                AS_FunktionsManger.KreisProperties.IsLinienzug = (pID = 42)
        End Select
    End Sub

    Public Sub ControlDesigner_RadioFlat_Changed(ByVal pID As Integer, ByVal pValue As Double)
        ' CByte rounds the reported value and throws OverflowException outside 0 to 255.
        If pID >= 36 AndAlso pID <= 39 Then AS_FunktionsManger.KreisProperties.Type = CByte(pValue)
    End Sub

    ' Ausrichtung 3x3: Zeile * 3 + Spalte
    Public Sub ControlDesigner_Panel_Clicked(ByVal pID As Integer, ByVal pX As Double, ByVal pY As Double, ByVal pWidth As Double, ByVal pHeight As Double, ByVal g As Graphics)
        If pID <> 5 OrElse pWidth <= 0 OrElse pHeight <= 0 Then Exit Sub
        ' The click position is scaled to three columns and floored. Min caps the result at 2,
        ' because a click exactly on the right edge (pX = pWidth) would give 3. For a 45-wide
        ' panel, pX = 20 gives Floor(60 / 45) = 1.
        Dim lSpalte As Integer = Math.Min(2, CInt(Math.Floor(pX * 3 / pWidth)))
        ' Rows work the same way. For a 45-high panel, pY = 40 gives Floor(120 / 45) = 2.
        Dim lZeile As Integer = Math.Min(2, CInt(Math.Floor(pY * 3 / pHeight)))
        ' Cells are numbered row by row from 0 to 8. Row 2, column 1 gives 2 * 3 + 1 = 7, which is
        ' cast directly to AS_Alinement.
        AS_FunktionsManger.TextProperties.Alinement = CType(lZeile * 3 + lSpalte, AS_Alinement)
        ' The panel is repainted at once with the supplied Graphics, so the highlighted cell
        ' follows the click.
        ControlDesigner_Panel_Paint(pID, pWidth, pHeight, g)
    End Sub

    Public Sub ControlDesigner_Panel_Paint(ByVal pID As Integer, ByVal pWidth As Double, ByVal pHeight As Double, ByVal g As Graphics)
        If pID <> 5 OrElse g Is Nothing Then Exit Sub
        ' Clearing first removes the highlight of the previously selected cell.
        g.Clear(SystemColors.Control)
        Dim w As Single = CSng(pWidth / 3)
        Dim h As Single = CSng(pHeight / 3)
        Dim a As Integer = AS_FunktionsManger.TextProperties.Alinement
        ' Mod 3 gives the column and integer division by 3 gives the row. This reverses the
        ' numbering from the click handler. With a = 7 on a 45 by 45 panel, the 15 by 15 cell is
        ' filled at x = 15, y = 30.
        g.FillRectangle(Brushes.SteelBlue, (a Mod 3) * w, (a \ 3) * h, w, h)
        ' i runs from 0 to 3, giving four lines in each direction. These cover both outer borders
        ' and the two inner dividers of the 3 by 3 grid.
        For i As Integer = 0 To 3
            g.DrawLine(Pens.Gray, i * w, 0, i * w, CSng(pHeight))
            g.DrawLine(Pens.Gray, 0, i * h, CSng(pWidth), i * h)
        Next
    End Sub
#End Region

End Class
