''' <summary>
''' Builds and later re-lays-out Windows Forms input controls, each identified by an integer tag,
''' and turns their user events into calls on AS_DrawInterface.EventHandler_ControlDesigner. On the
''' first AddControls call for a tag, it creates the controls and stores an AS_ControlProperties
''' record in a sorted list. Any later call with the same tag only moves, resizes, relabels or
''' refills what already exists. AddPanel and AddGroupBox register containers under tags from the
''' same set and hand back their child collection, which callers pass as the parent collection for
''' the controls inside them. Combo entries and multiline text are staged through AddComboItem just
''' before the AddControls call that reads them. The private handlers find the record through the
''' sender's Tag and convert text, index or check state to a number or a line array before reporting
''' it, while _ControlEventSperre silences radio and checkbox reports during code-driven changes.
''' </summary>
Public Class AS_ControlDesigner

  ''' <summary>
  ''' Selects which controls AddControls builds for a tag and how the handlers convert and report
  ''' their input; None is the default the handlers use before a record is found, and Panel and
  ''' Group are assigned only by AddPanel and AddGroupBox, never by AddControls.
  ''' </summary>
  Public Enum AS_InputType
    Length = 0
    Angle = 1
    Number = 2
    LengthCombo = 3
    NumberCombo = 4
    StringCombo = 5
    TextTypeCombo = 6
    Color = 7
    ColorAll = 8
    LineWidth = 9
    LineType = 10
    Layer = 11
    Button = 12
    Label = 13
    Check = 14
    Radio = 15
    RadioFlat = 16
    TextAlignement = 17
    TextInput=18
    Panel=19
    Group=20
    None = 21
  End Enum

  ''' <summary>
  ''' Receives every reported event and supplies, through FormMain, the image lists that fill and
  ''' paint the colour, line-width and line-type combos; it is set once in the constructor and used
  ''' by nearly every member.
  ''' </summary>
  Private _DrawInterface As AS_DrawInterface
  ''' <summary>
  ''' Holds one AS_ControlProperties per tag, keyed by the Integer tag; whether a tag is present
  ''' decides between the create and update paths of AddControls, and handlers find their record by
  ''' looking up sender.Tag, so each created control's Tag must equal its key.
  ''' </summary>
  Private _Controls As New SortedList
  ''' <summary>
  ''' Staging list filled by AddComboItem and read either as combo entries or as text lines; the
  ''' combo and TextInput create paths empty it after reading, and every update call of AddControls
  ''' empties it at the end.
  ''' </summary>
  Private _ComboItems As New ArrayList

  ''' <summary>
  ''' While True, the radio and checkbox handlers ignore their events, so Checked values set by code
  ''' are not reported back as user choices; only the RadioFlat update sets it, around its Checked
  ''' assignment.
  ''' </summary>
  Private _ControlEventSperre As Boolean = False


  ''' <summary>
  ''' Per-tag record in _Controls: Type picks the conversion and event a handler uses, CurrControl
  ''' is the main control (left Nothing for Color, ColorAll, LineWidth, LineType and Layer), and
  ''' Index is the value a radio button stands for. Being a Structure, a record read from the list
  ''' is a copy, so any change to it must be stored back into _Controls.
  ''' </summary>
  Public Structure AS_ControlProperties
    Dim Type As AS_InputType
    Dim CurrControl As Control
    Dim DimensionStartX As Double
    Dim DimensionStartY As Double
    Dim DimensionEndX As Double
    Dim DimensionEndY As Double
    ''' <summary>
    ''' Compared with pInputValue to decide whether a Radio or RadioFlat button is checked, and sent
    ''' as the value of the radio change events.
    ''' </summary>
    Dim Index As Integer

  End Structure

  'Neuer Controdesigner erstellen
  Public Sub New(ByVal pDrawInterface As AS_DrawInterface)

    ' Every handler and the image-based combos dereference this reference, so the designer needs a
    ' live draw interface from the start.
    _DrawInterface = pDrawInterface

  End Sub

  'Item für Kombo hinzufügen
  Public Sub AddComboItem(ByVal pItem As String)
    ' Items only take effect when AddControls is next called for a combo or TextInput tag, so all
    ' items for one control must be added directly before that call; for TextInput a Nothing item
    ' ends the text at that point.
    _ComboItems.Add(pItem)
  End Sub


  'Controls hinzufügen
  Public Sub AddControls(ByVal pTag As Integer, ByVal pType As AS_InputType, ByVal pOriginX As Double, ByVal pOriginY As Double, _
                         ByVal pX As Double, ByVal pY As Double, ByVal pLabelText As String, ByVal pDeltaX As Double, _
                         ByVal pInputValue As Double, ByVal pParentControls As Control.ControlCollection, _
                         ByVal pWithBorder As Boolean, ByVal pParameterSet As Boolean, ByVal pIndex As Integer,
                         ByVal pIsVisible As Boolean, ByVal pFocusTag As Integer)

    ' Parameter roles: positions are pOriginX/pOriginY plus the offsets pX/pY, and pDeltaX is
    ' usually the caption width that pushes the input control to the right; for RadioFlat,
    ' TextAlignement and TextInput, pX and pY are the width and height instead, and for the
    ' caption-plus-combo types pX is the combo width.
    Dim curr_Control_Label As Label
    Dim curr_Control_Button As Button
    Dim curr_Control_Checkbox As CheckBox
    Dim curr_Control_Combobox As ComboBox
    Dim curr_Control_Grouping As Panel
    Dim curr_Control_RadioButton As RadioButton
    Dim curr_Control_TextBox As TextBox

    ' Each reference starts as Nothing because the update paths test for Nothing while scanning
    ' the parent collection.
    curr_Control_Label = Nothing
    curr_Control_Button = Nothing
    curr_Control_TextBox = Nothing

    curr_Control_Checkbox = Nothing
    curr_Control_RadioButton = Nothing
    curr_Control_Combobox = Nothing
    curr_Control_Grouping = Nothing

    ' A known tag means the controls already exist, so this branch changes only text, geometry,
    ' visibility and, for RadioFlat, the checked state; each case quietly does nothing when the
    ' controls it finds are not of the expected kind, and Color, ColorAll, LineWidth, LineType,
    ' Layer and Radio have no update case at all.
    If _Controls.ContainsKey(pTag) Then

      Select Case pType

        'Eingabeskästchen mit Labelfeld
        Case AS_InputType.Length, AS_InputType.Number, AS_InputType.Angle

          ' Caption and text box are found by name instead of through the record, so they must
          ' still sit directly in pParentControls as Label<tag> and TextBox<tag>; the type checks
          ' keep controls of other kinds with the same name from being picked.
          For Each oControl As Control In pParentControls

            If curr_Control_Label Is Nothing Then
              If TypeOf (oControl) Is Label Then
                If CType(oControl, Label).Name = "Label" & Convert.ToString(pTag) Then curr_Control_Label = CType(oControl, Label)
              End If
            End If
            If curr_Control_TextBox Is Nothing Then
              If TypeOf (oControl) Is TextBox Then
                If CType(oControl, TextBox).Name = "TextBox" & Convert.ToString(pTag) Then curr_Control_TextBox = CType(oControl, TextBox)
              End If
            End If
            ' Scanning stops once both are found; the first matching control of each kind wins.
            If Not curr_Control_Label Is Nothing And Not curr_Control_TextBox Is Nothing Then Exit For
          Next

          If Not curr_Control_Label Is Nothing And Not curr_Control_TextBox Is Nothing Then

            With curr_Control_Label
              ' The Double sums are rounded to Integer for Point. Example: origin (10, 20), pX 5,
              ' pY 30 and pDeltaX 80 put the caption at (15, 50), 80 wide, and the text box at
              ' (95, 47), just right of the caption and 3 pixels higher.
              .Location = New Point(pOriginX + pX, pOriginY + pY)
              .Text = pLabelText
              .Size = New Size(pDeltaX, 18)
              .Visible = pIsVisible
            End With

            With curr_Control_TextBox
              .Location = New Point(pOriginX + pX + pDeltaX, pOriginY + pY - 3)

              ' Without pParameterSet the box is emptied instead of showing pInputValue; because
              ' the TextChanged handler is already attached and the record exists, assigning new
              ' text here is reported to the draw interface like user input.
              If pParameterSet Then

                Select Case pType

                  Case AS_InputType.Length

                    .Text = Mathe.FormatToInputString(pInputValue)

                  Case AS_InputType.Angle

                    .Text = Mathe.FormatToAngleString(pInputValue)

                  Case AS_InputType.Number

                    ' CLng rounds halves to the even neighbour, so 2.5 shows as 2 and 3.5 as 4.
                    .Text = CLng(pInputValue)

                End Select
              Else
                .Text = ""
              End If

              ' The text box width stays 50 whatever pDeltaX is.
              .Size = New Size(50, 18)
              .Visible = pIsVisible
            End With

          End If

        Case AS_InputType.TextAlignement
          ' TextAlignement update: the panel takes pX by pY as its size, sits at the origin
          ' without offsets, and is redrawn at once through the draw interface on a Graphics
          ' created on the panel, without waiting for a Paint event.
          Dim oControls As AS_ControlProperties = _Controls(pTag)
          curr_Control_Grouping = oControls.CurrControl

          If TypeOf (curr_Control_Grouping) Is Panel Then

            With curr_Control_Grouping

              .Size = New Size(pX, pY)
              .Location = New Point(pOriginX, pOriginY)
              .Visible = pIsVisible
              Dim Gra As Graphics
              Gra = curr_Control_Grouping.CreateGraphics()
              _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.PanelPaint, pTag, 0, 0, curr_Control_Grouping.Width, curr_Control_Grouping.Height, Gra)
            End With

          End If


        Case AS_InputType.TextInput
          ' TextInput update: the text is rebuilt from the staged items, one per line, up to the
          ' first Nothing; with nothing staged, or a Nothing first item, the box is left empty.
          ' For example, staged "A", "B", Nothing, "C" gives the two lines A and B.
          Dim oControls As AS_ControlProperties = _Controls(pTag)
          curr_Control_TextBox = oControls.CurrControl

          If TypeOf (curr_Control_TextBox) Is TextBox Then

            With curr_Control_TextBox

              .Location = New Point(pOriginX, pOriginY)
              .Text = ""
              If Not _ComboItems.Count <= 0 AndAlso Not _ComboItems(0) Is Nothing Then
                Dim l As Integer
                For l = 0 To _ComboItems.Count - 1
                  If _ComboItems(l) Is Nothing Then
                    Exit For
                  Else
                    If l = 0 Then
                      .Text = _ComboItems(l)
                    Else
                      .Text += Environment.NewLine + _ComboItems(l)
                    End If
                  End If
                Next
              End If
              .Size = New Size(pX, pY)

              .Visible = pIsVisible
            End With

          End If

        Case AS_InputType.Check
          ' Check update only moves, resizes and relabels; the checked state is kept and
          ' pInputValue is not applied.
          Dim oControls As AS_ControlProperties = _Controls(pTag)
          curr_Control_Checkbox = oControls.CurrControl

          If TypeOf (curr_Control_Checkbox) Is CheckBox Then

            With curr_Control_Checkbox

              .Text = pLabelText

              .Location = New Point(pOriginX + pX, pOriginY + pY - 3)
              .Size = New Size(pDeltaX, 18)
              .Visible = pIsVisible
            End With

          End If

        Case AS_InputType.RadioFlat
          ' RadioFlat update recomputes the checked state from the stored Index and pInputValue,
          ' and sets _ControlEventSperre around that assignment so the radio handlers do not
          ' report it.
          Dim oControls As AS_ControlProperties = _Controls(pTag)
          curr_Control_RadioButton = oControls.CurrControl

          If TypeOf (curr_Control_RadioButton) Is RadioButton Then

            With curr_Control_RadioButton

              .Text = pLabelText
              .Location = New Point(pOriginX, pOriginY)
              _ControlEventSperre = True

              ' A button stored with Index 2 becomes checked when pInputValue is 2 and unchecked
              ' for any other value; the Integer is widened to Double for the comparison, so 2.0
              ' matches and 2.4 does not.
              If oControls.Index = pInputValue Then

                .Checked = True
              Else
                .Checked = False
              End If
              _ControlEventSperre = False
              .Size = New Size(pX, pY)
              .Visible = pIsVisible
            End With

          End If

        Case AS_InputType.Button
          ' Button update uses the creation geometry: width pDeltaX, height 22, 3 pixels above the
          ' row.
          Dim oControls As AS_ControlProperties = _Controls(pTag)
          curr_Control_Button = oControls.CurrControl

          If TypeOf (curr_Control_Button) Is Button Then

            With curr_Control_Button

              .Text = pLabelText
              .Location = New Point(pOriginX + pX, pOriginY + pY - 3)
              .Size = New Size(pDeltaX, 22)
              .Visible = pIsVisible
            End With

          End If

        Case AS_InputType.LengthCombo, AS_InputType.NumberCombo, AS_InputType.StringCombo, AS_InputType.TextTypeCombo

          ' Combo update changes only caption and combo geometry and visibility; the Items list
          ' and the current text stay as they are, and any staged items are discarded by the Clear
          ' that follows this Select.
          Dim oControls As AS_ControlProperties = _Controls(pTag)

          If TypeOf (oControls.CurrControl) Is ComboBox Then

            curr_Control_Combobox = oControls.CurrControl

            ' The caption is looked up under its creation name ComboLabel<tag>, and the combo is
            ' repositioned only when that caption is found in pParentControls.
            For Each oControl As Control In pParentControls

              If curr_Control_Label Is Nothing Then

                If TypeOf (oControl) Is Label Then

                  If CType(oControl, Label).Name = "ComboLabel" & Convert.ToString(pTag) Then

                    curr_Control_Label = CType(oControl, Label)

                    With curr_Control_Label
                      .Location = New Point(pOriginX, pOriginY + pY)
                      .Text = pLabelText
                      .Size = New Size(pDeltaX, 18)
                      .Visible = pIsVisible
                    End With

                    With curr_Control_Combobox
                      .Location = New Point(pOriginX + pDeltaX, pOriginY + pY - 3)
                      .Width = pX
                      .Visible = pIsVisible
                    End With

                  End If
                End If
              End If

            Next


          End If


        Case AS_InputType.Label
          ' Label update refreshes text, position and visibility of the stored label; its height
          ' stays 18.
          Dim oControls As AS_ControlProperties = _Controls(pTag)
          Dim curr_Control As Control = oControls.CurrControl

          If TypeOf (curr_Control) Is Label Then

            curr_Control_Label = curr_Control
            With curr_Control_Label
              .Location = New Point(pOriginX + pX, pOriginY + pY)
              .Text = pLabelText
              .Size = New Size(pDeltaX, 18)
              .Visible = pIsVisible
            End With

          End If

      End Select

      ' Runs after every update call, whatever the case, so items staged for this call never carry
      ' over to the next control.
      _ComboItems.Clear()


    Else


      ' Creation path: each case builds its controls, adds them to pParentControls or to a
      ' bordered panel, and registers a record under pTag so the handlers and later update calls
      ' can find them; since the tag was absent, the Add into _Controls cannot hit an existing
      ' key.
      Select Case pType

        Case AS_InputType.Color, AS_InputType.ColorAll
          ' Combobox für Farbe
          ' Grouping (Frame)
          'ComboBox
          Dim nControl As AS_ControlProperties
          Dim i As Integer
          nControl.Type = pType

          ' Registered with only the Type and CurrControl left Nothing, so SetFocus returns False
          ' for these types and the update path leaves them untouched.
          _Controls.Add(pTag, nControl)

          ' With a border, caption and combo share a single-bordered panel of width pDeltaX + 107
          ' and height 22, placed 4 pixels left of the row, and the children use panel
          ' coordinates. With pDeltaX 60 the panel is 167 wide, the caption spans x -1 to 63, and
          ' the combo starts at x 63.
          If pWithBorder Then
            curr_Control_Grouping = New Panel
            curr_Control_Grouping.BorderStyle = BorderStyle.FixedSingle
            curr_Control_Grouping.Size = New Size(pDeltaX + 107, 22)
            curr_Control_Grouping.Location = New Point(pOriginX + pX - 4, pOriginY + pY)
          End If

          'Labelfeld für Farbcombobox erzeugen
          curr_Control_Label = New Label

          If pWithBorder Then

            curr_Control_Label.Location = New Point(-1, -1)
            curr_Control_Label.BorderStyle = BorderStyle.FixedSingle
            curr_Control_Label.Size = New Size(pDeltaX + 4, 22)
            curr_Control_Label.TextAlign = ContentAlignment.MiddleLeft
          Else

            ' Without a border the caption goes straight into pParentControls at the row position,
            ' 18 high.
            curr_Control_Label.Location = New Point(pOriginX + pX, pOriginY + pY)
            curr_Control_Label.BorderStyle = BorderStyle.None
            curr_Control_Label.Size = New Size(pDeltaX, 18)
          End If

          curr_Control_Label.Text = pLabelText
          curr_Control_Label.Tag = pTag
          curr_Control_Label.Name = "Label" & Convert.ToString(pTag)

          If pWithBorder Then
            curr_Control_Grouping.Controls.Add(curr_Control_Label)
          Else
            pParentControls.Add(curr_Control_Label)
          End If

          'Combobox zur Farbeingabe
          curr_Control_Combobox = New ComboBox
          curr_Control_Combobox.Tag = pTag
          curr_Control_Combobox.Name = "Label" & Convert.ToString(pTag)
          curr_Control_Combobox.BackColor = SystemColors.Control
          If pWithBorder Then
            curr_Control_Combobox.Location = New Point(3 + pDeltaX, -1)
          Else
            curr_Control_Combobox.Location = New Point(pOriginX + pX + pDeltaX, pOriginY + pY - 3)
          End If



          ' ColorAll lists one entry per image in imlFarbe, Color one fewer; with 17 images
          ' ColorAll offers indexes 0 to 16 and Color 0 to 15, and HandleComboDrawItem maps these
          ' indexes to images differently for the two types.
          If pType = AS_InputType.ColorAll Then
            For i = 0 To _DrawInterface.FormMain.imlFarbe.Images.Count - 1
              curr_Control_Combobox.Items.Add("Item " & i.ToString)


            Next i

          Else
            For i = 0 To _DrawInterface.FormMain.imlFarbe.Images.Count - 2
              curr_Control_Combobox.Items.Add("Item " & i.ToString)


            Next i

          End If


          ' DropDownList limits the choice to listed entries, and OwnerDrawVariable hands painting
          ' and sizing to HandleComboDrawItem and HandleComboMeasureItem; the "Item n" strings are
          ' placeholders, and what appears is drawn there.
          curr_Control_Combobox.DropDownStyle = ComboBoxStyle.DropDownList
          curr_Control_Combobox.DrawMode = DrawMode.OwnerDrawVariable
          curr_Control_Combobox.ItemHeight = _DrawInterface.FormMain.imlFarbe.ImageSize.Height + 0 'Platz für kleinen rand oben und unten

          curr_Control_Combobox.Width = _DrawInterface.FormMain.imlFarbe.ImageSize.Width + 43   'Platz für Image + . davor
          curr_Control_Combobox.MaxDropDownItems = _DrawInterface.FormMain.imlFarbe.Images.Count
          curr_Control_Combobox.DropDownHeight = 300
          AddHandler curr_Control_Combobox.DrawItem, AddressOf HandleComboDrawItem
          AddHandler curr_Control_Combobox.MeasureItem, AddressOf HandleComboMeasureItem
          AddHandler curr_Control_Combobox.SelectedValueChanged, AddressOf HandleComboSelectedValueChanged

          ' pInputValue is the preselected entry, rounded to Integer; it must lie between -1 and
          ' the last index, or the SelectedIndex assignment throws.
          curr_Control_Combobox.SelectedIndex = pInputValue

          ' The panel joins the parent only after both children are inside it.
          If pWithBorder Then
            curr_Control_Grouping.Controls.Add(curr_Control_Combobox)
            pParentControls.Add(curr_Control_Grouping)
          Else
            pParentControls.Add(curr_Control_Combobox)
          End If


        ' Line-width combo: same layout and border rules as the colour combo, with one entry per
        ' image in imlStrichStaerke.
        Case AS_InputType.LineWidth

          'ComboBox
          Dim nControl As AS_ControlProperties
          Dim i As Integer
          nControl.Type = AS_InputType.LineWidth
          _Controls.Add(pTag, nControl)

          If pWithBorder Then
            curr_Control_Grouping = New Panel
            curr_Control_Grouping.BorderStyle = BorderStyle.FixedSingle
            curr_Control_Grouping.Size = New Size(pDeltaX + 107, 22)
            curr_Control_Grouping.Location = New Point(pOriginX + pX - 4, pOriginY + pY)
          End If

          'Labelfeld für Farbcombobox erzeugen
          curr_Control_Label = New Label

          If pWithBorder Then

            curr_Control_Label.Location = New Point(-1, -1)
            curr_Control_Label.BorderStyle = BorderStyle.FixedSingle
            curr_Control_Label.Size = New Size(pDeltaX + 4, 22)
            curr_Control_Label.TextAlign = ContentAlignment.MiddleLeft
          Else

            curr_Control_Label.Location = New Point(pOriginX + pX, pOriginY + pY)
            curr_Control_Label.BorderStyle = BorderStyle.None
            curr_Control_Label.Size = New Size(pDeltaX, 18)

          End If


          curr_Control_Label.Text = pLabelText
          curr_Control_Label.Tag = pTag
          curr_Control_Label.Name = "Label" & Convert.ToString(pTag)

          If pWithBorder Then
            curr_Control_Grouping.Controls.Add(curr_Control_Label)
          Else
            pParentControls.Add(curr_Control_Label)
          End If

          'Combobox zur Striechstärkeingabe
          curr_Control_Combobox = New ComboBox
          curr_Control_Combobox.Tag = pTag
          curr_Control_Combobox.Name = "Label" & Convert.ToString(pTag)
          curr_Control_Combobox.BackColor = SystemColors.Control

          If pWithBorder Then

            curr_Control_Combobox.Location = New Point(3 + pDeltaX, -1)
          Else
            curr_Control_Combobox.Location = New Point(pOriginX + pX + pDeltaX, pOriginY + pY - 3)
          End If

          For i = 0 To _DrawInterface.FormMain.imlStrichStaerke.Images.Count - 1

            curr_Control_Combobox.Items.Add("Item " & i.ToString)


          Next i

          curr_Control_Combobox.DropDownStyle = ComboBoxStyle.DropDownList
          curr_Control_Combobox.DrawMode = DrawMode.OwnerDrawVariable
          curr_Control_Combobox.ItemHeight = _DrawInterface.FormMain.imlStrichStaerke.ImageSize.Height + 0 'Platz für kleinen rand oben und unten

          curr_Control_Combobox.Width = _DrawInterface.FormMain.imlStrichStaerke.ImageSize.Width + 43   'Platz für Image + . davor
          curr_Control_Combobox.MaxDropDownItems = _DrawInterface.FormMain.imlStrichStaerke.Images.Count
          curr_Control_Combobox.DropDownHeight = 300
          AddHandler curr_Control_Combobox.DrawItem, AddressOf HandleComboDrawItem
          AddHandler curr_Control_Combobox.MeasureItem, AddressOf HandleComboMeasureItem
          AddHandler curr_Control_Combobox.SelectedValueChanged, AddressOf HandleComboSelectedValueChanged

          curr_Control_Combobox.SelectedIndex = pInputValue
          If pWithBorder Then
            curr_Control_Grouping.Controls.Add(curr_Control_Combobox)
            pParentControls.Add(curr_Control_Grouping)
          Else
            pParentControls.Add(curr_Control_Combobox)
          End If

        ' Line-type combo: the same as the line-width case, except that imlStrichArt supplies the
        ' entry count and sizes.
        Case AS_InputType.LineType
          'ComboBox
          Dim nControl As AS_ControlProperties
          Dim i As Integer
          nControl.Type = AS_InputType.LineType
          _Controls.Add(pTag, nControl)

          If pWithBorder Then
            curr_Control_Grouping = New Panel
            curr_Control_Grouping.BorderStyle = BorderStyle.FixedSingle
            curr_Control_Grouping.Size = New Size(pDeltaX + 107, 22)
            curr_Control_Grouping.Location = New Point(pOriginX + pX - 4, pOriginY + pY)
          End If

          'Labelfeld für Farbcombobox erzeugen
          curr_Control_Label = New Label

          If pWithBorder Then

            curr_Control_Label.Location = New Point(-1, -1)
            curr_Control_Label.BorderStyle = BorderStyle.FixedSingle
            curr_Control_Label.Size = New Size(pDeltaX + 4, 22)
            curr_Control_Label.TextAlign = ContentAlignment.MiddleLeft
          Else

            curr_Control_Label.Location = New Point(pOriginX + pX, pOriginY + pY)
            curr_Control_Label.BorderStyle = BorderStyle.None
            curr_Control_Label.Size = New Size(pDeltaX, 18)

          End If


          curr_Control_Label.Text = pLabelText
          curr_Control_Label.Tag = pTag
          curr_Control_Label.Name = "Label" & Convert.ToString(pTag)

          If pWithBorder Then
            curr_Control_Grouping.Controls.Add(curr_Control_Label)
          Else
            pParentControls.Add(curr_Control_Label)
          End If

          'Combobox zur Striechstärkeingabe
          curr_Control_Combobox = New ComboBox
          curr_Control_Combobox.Tag = pTag
          curr_Control_Combobox.Name = "Label" & Convert.ToString(pTag)
          curr_Control_Combobox.BackColor = SystemColors.Control

          If pWithBorder Then

            curr_Control_Combobox.Location = New Point(3 + pDeltaX, -1)
          Else
            curr_Control_Combobox.Location = New Point(pOriginX + pX + pDeltaX, pOriginY + pY - 3)
          End If

          For i = 0 To _DrawInterface.FormMain.imlStrichArt.Images.Count - 1

            curr_Control_Combobox.Items.Add("Item " & i.ToString)
          Next i

          curr_Control_Combobox.DropDownStyle = ComboBoxStyle.DropDownList
          curr_Control_Combobox.DrawMode = DrawMode.OwnerDrawVariable
          curr_Control_Combobox.ItemHeight = _DrawInterface.FormMain.imlStrichArt.ImageSize.Height + 0 'Platz für kleinen rand oben und unten

          curr_Control_Combobox.Width = _DrawInterface.FormMain.imlStrichArt.ImageSize.Width + 43   'Platz für Image + . davor
          curr_Control_Combobox.MaxDropDownItems = _DrawInterface.FormMain.imlStrichArt.Images.Count
          curr_Control_Combobox.DropDownHeight = 300
          AddHandler curr_Control_Combobox.DrawItem, AddressOf HandleComboDrawItem
          AddHandler curr_Control_Combobox.MeasureItem, AddressOf HandleComboMeasureItem
          AddHandler curr_Control_Combobox.SelectedValueChanged, AddressOf HandleComboSelectedValueChanged

          curr_Control_Combobox.SelectedIndex = pInputValue
          If pWithBorder Then
            curr_Control_Grouping.Controls.Add(curr_Control_Combobox)
            pParentControls.Add(curr_Control_Grouping)
          Else
            pParentControls.Add(curr_Control_Combobox)
          End If

        ' Layer row: a caption, a bordered output label preset to "Layer 1" and a "..." button;
        ' the record holds only the Type.
        Case AS_InputType.Layer

          Dim nControl As AS_ControlProperties
          nControl.Type = AS_InputType.Layer
          _Controls.Add(pTag, nControl)

          If pWithBorder Then
            curr_Control_Grouping = New Panel
            curr_Control_Grouping.BorderStyle = BorderStyle.FixedSingle
            curr_Control_Grouping.Size = New Size(pDeltaX + 107, 22)
            curr_Control_Grouping.Location = New Point(pOriginX + pX - 4, pOriginY + pY)
          End If

          'Labelfeld für Farbcombobox erzeugen
          curr_Control_Label = New Label

          If pWithBorder Then

            curr_Control_Label.Location = New Point(-1, -1)
            curr_Control_Label.BorderStyle = BorderStyle.FixedSingle
            curr_Control_Label.Size = New Size(pDeltaX + 4, 22)
            curr_Control_Label.TextAlign = ContentAlignment.MiddleLeft
          Else
            ' Without a border this caption sits 2 pixels lower than in the other combo rows.
            curr_Control_Label.Location = New Point(pOriginX + pX, pOriginY + pY + 2)
            curr_Control_Label.BorderStyle = BorderStyle.None
            curr_Control_Label.Size = New Size(pDeltaX, 18)
          End If


          curr_Control_Label.Text = pLabelText
          curr_Control_Label.Tag = pTag
          curr_Control_Label.Name = "Label" & Convert.ToString(pTag)
          If pWithBorder Then
            curr_Control_Grouping.Controls.Add(curr_Control_Label)
          Else
            pParentControls.Add(curr_Control_Label)
          End If

          'Ausgabelabel
          curr_Control_Label = New Label

          If pWithBorder Then

            ' The output label is 82 by 22 and starts at pDeltaX + 2 inside the panel, or at the
            ' row position plus pDeltaX without a border.
            curr_Control_Label.Location = New Point(pDeltaX + 2, 0)
          Else
            curr_Control_Label.Location = New Point(pOriginX + pX + pDeltaX, pOriginY + pY)
          End If

          curr_Control_Label.Text = "Layer 1"
          curr_Control_Label.TextAlign = ContentAlignment.MiddleLeft
          curr_Control_Label.Size = New Size(82, 22)
          curr_Control_Label.BorderStyle = BorderStyle.FixedSingle
          curr_Control_Label.Tag = pTag
          curr_Control_Label.Name = "Label" & Convert.ToString(pTag)
          If pWithBorder Then
            curr_Control_Grouping.Controls.Add(curr_Control_Label)

            pParentControls.Add(curr_Control_Grouping)
          Else
            pParentControls.Add(curr_Control_Label)
          End If

          'Auswahlbutton
          curr_Control_Button = New Button

          ' The 25 by 23 button starts 80 pixels right of the output label's start; with pDeltaX
          ' 60 inside the panel that is x 142.
          If pWithBorder Then

            curr_Control_Button.Location = New Point(2 + pDeltaX + 80, -1)
          Else
            curr_Control_Button.Location = New Point(pOriginX + pX + pDeltaX + 80, pOriginY + pY - 1)
          End If

          curr_Control_Button.Text = "..."
          curr_Control_Button.TextAlign = ContentAlignment.MiddleLeft

          curr_Control_Button.Size = New Size(25, 23)
          curr_Control_Button.Tag = pTag
          curr_Control_Button.Name = "Label" & Convert.ToString(pTag)
          If pWithBorder Then
            curr_Control_Grouping.Controls.Add(curr_Control_Button)

            pParentControls.Add(curr_Control_Grouping)
          Else
            pParentControls.Add(curr_Control_Button)
          End If

        ' Length, Number and Angle each get a caption of width pDeltaX followed by a 50 by 18 text
        ' box; Length and Angle text comes from the Mathe formatters, Number shows a whole number,
        ' and the box stays empty when pParameterSet is False.
        Case AS_InputType.Length, AS_InputType.Number, AS_InputType.Angle

          'Erstellt eines Beschriftungsfeldes und eines Eingabefeldes

          Dim nControl As AS_ControlProperties

          nControl.Type = pType

          curr_Control_Label = New Label
          curr_Control_Label.Location = New Point(pOriginX + pX, pOriginY + pY)
          curr_Control_Label.Text = pLabelText
          curr_Control_Label.Size = New Size(pDeltaX, 18)
          curr_Control_Label.Tag = pTag
          curr_Control_Label.Name = "Label" & Convert.ToString(pTag)
          curr_Control_Label.Visible = pIsVisible
          pParentControls.Add(curr_Control_Label)


          curr_Control_TextBox = New TextBox

          curr_Control_TextBox.Location = New Point(pOriginX + pX + pDeltaX, pOriginY + pY - 3)

          If pParameterSet Then

            Select Case pType

              Case AS_InputType.Length

                curr_Control_TextBox.Text = Mathe.FormatToInputString(pInputValue)

              Case AS_InputType.Angle

                curr_Control_TextBox.Text = Mathe.FormatToAngleString(pInputValue)

              Case AS_InputType.Number

                curr_Control_TextBox.Text = CLng(pInputValue)

            End Select
          Else
            curr_Control_TextBox.Text = ""
          End If

          curr_Control_TextBox.Size = New Size(50, 18)
          curr_Control_TextBox.Tag = pTag
          ' TabIndex follows the tag, so among controls in the same container, tabbing runs in
          ' ascending tag order.
          curr_Control_TextBox.TabIndex = pTag
          curr_Control_TextBox.Name = "TextBox" & Convert.ToString(pTag)
          curr_Control_TextBox.Visible = pIsVisible
          curr_Control_TextBox.UseSystemPasswordChar = False
          ' The text boxes get five handlers. TextChanged reports the parsed value, KeyPress
          ' filters characters and turns Enter into KeyEnter, GotFocus and LostFocus switch the
          ' highlight, and MouseDown selects everything on the first click after focus.
          AddHandler curr_Control_TextBox.TextChanged, AddressOf Me.HandleTextChanged
          AddHandler curr_Control_TextBox.GotFocus, AddressOf Me.HandleGotFocus
          AddHandler curr_Control_TextBox.LostFocus, AddressOf Me.HandleLostFocus
          AddHandler curr_Control_TextBox.KeyPress, AddressOf Me.HandleKeyPress
          AddHandler curr_Control_TextBox.MouseDown, AddressOf Me.HandleMouseDown
          pParentControls.Add(curr_Control_TextBox)

          nControl.CurrControl = curr_Control_TextBox
          _Controls.Add(pTag, nControl)


        ' Buttons report only clicks, through HandleClick as ButtonClicked.
        Case AS_InputType.Button

          Dim nControl As AS_ControlProperties
          nControl.Type = pType

          curr_Control_Button = New Button

          curr_Control_Button.Text = pLabelText
          curr_Control_Button.Location = New Point(pOriginX + pX, pOriginY + pY - 3)
          curr_Control_Button.Size = New Size(pDeltaX, 22)
          curr_Control_Button.Tag = pTag
          curr_Control_Button.Name = "CheckBox" & Convert.ToString(pTag)
          curr_Control_Button.Visible = pIsVisible
          AddHandler curr_Control_Button.Click, AddressOf Me.HandleClick
          pParentControls.Add(curr_Control_Button)

          nControl.CurrControl = curr_Control_Button
          _Controls.Add(pTag, nControl)

        Case AS_InputType.Check

          Dim nControl As AS_ControlProperties
          nControl.Type = pType

          curr_Control_Checkbox = New CheckBox

          curr_Control_Checkbox.Text = pLabelText
          curr_Control_Checkbox.Location = New Point(pOriginX + pX, pOriginY + pY - 3)

          ' Any non-zero pInputValue means checked; HandleCheckedChanged later reports checked as
          ' -1 and unchecked as 0.
          If pInputValue = 0 Then
            curr_Control_Checkbox.Checked = False
          Else
            curr_Control_Checkbox.Checked = True
          End If

          curr_Control_Checkbox.Size = New Size(pDeltaX, 18)
          curr_Control_Checkbox.Tag = pTag
          curr_Control_Checkbox.Name = "CheckBox" & Convert.ToString(pTag)
          curr_Control_Checkbox.Visible = pIsVisible
          AddHandler curr_Control_Checkbox.CheckedChanged, AddressOf Me.HandleCheckedChanged
          pParentControls.Add(curr_Control_Checkbox)

          nControl.CurrControl = curr_Control_Checkbox
          _Controls.Add(pTag, nControl)


        ' Windows Forms keeps only one radio button per container checked; each button remembers
        ' its pIndex, and HandleRadioCheckChanged reports that index when the button becomes
        ' checked.
        Case AS_InputType.Radio

          Dim nControl As AS_ControlProperties
          nControl.Type = pType
          nControl.Index = pIndex

          curr_Control_RadioButton = New RadioButton

          curr_Control_RadioButton.Text = pLabelText
          curr_Control_RadioButton.Location = New Point(pOriginX + pX, pOriginY + pY - 3)

          If nControl.Index = pInputValue Then
            curr_Control_RadioButton.Checked = True
          Else
            curr_Control_RadioButton.Checked = False
          End If

          curr_Control_RadioButton.Size = New Size(pDeltaX, 18)
          curr_Control_RadioButton.Tag = pTag
          curr_Control_RadioButton.Name = "RadioButton" & Convert.ToString(pTag)
          curr_Control_RadioButton.Visible = pIsVisible

          AddHandler curr_Control_RadioButton.CheckedChanged, AddressOf Me.HandleRadioCheckChanged
          pParentControls.Add(curr_Control_RadioButton)

          nControl.CurrControl = curr_Control_RadioButton
          _Controls.Add(pTag, nControl)

        ' RadioFlat draws as a flat toggle button at the origin, pX by pY, filled with
        ' AS_Static.ColorAktive when checked; its choice is reported on Click through
        ' HandleRadioMouseUp, because HandleRadioCheckChanged skips button-style radios.
        Case AS_InputType.RadioFlat

          Dim nControl As AS_ControlProperties
          nControl.Type = pType
          nControl.Index = pIndex

          curr_Control_RadioButton = New RadioButton

          curr_Control_RadioButton.Text = pLabelText
          curr_Control_RadioButton.Location = New Point(pOriginX, pOriginY)

          If nControl.Index = pInputValue Then
            curr_Control_RadioButton.Checked = True
          Else
            curr_Control_RadioButton.Checked = False
          End If
          curr_Control_RadioButton.Appearance = Appearance.Button
          curr_Control_RadioButton.FlatStyle = FlatStyle.Flat
          curr_Control_RadioButton.AutoSize = False
          curr_Control_RadioButton.FlatAppearance.BorderColor = Color.LightSlateGray
          curr_Control_RadioButton.FlatAppearance.CheckedBackColor = AS_Static.ColorAktive
          curr_Control_RadioButton.Size = New Size(pX, pY)
          curr_Control_RadioButton.Tag = pTag
          curr_Control_RadioButton.Name = "RadioFlatButton" & Convert.ToString(pTag)
          curr_Control_RadioButton.Visible = pIsVisible

          AddHandler curr_Control_RadioButton.CheckedChanged, AddressOf Me.HandleRadioCheckChanged
          AddHandler curr_Control_RadioButton.Click, AddressOf Me.HandleRadioMouseUp
          pParentControls.Add(curr_Control_RadioButton)

          nControl.CurrControl = curr_Control_RadioButton
          _Controls.Add(pTag, nControl)

        ' Caption plus combo: the caption sits at pOriginX without pX, the combo follows at
        ' pDeltaX with width pX, and the staged items become the list entries.
        Case AS_InputType.LengthCombo, AS_InputType.NumberCombo, AS_InputType.StringCombo, AS_InputType.TextTypeCombo

          Dim nControl As AS_ControlProperties
          Dim i As Integer
          nControl.Type = pType

          ' Beschriftung mit Combobox
          ' 1. Beschriftung
          curr_Control_Label = New Label
          curr_Control_Label.Location = New Point(pOriginX, pOriginY + pY)
          curr_Control_Label.Text = pLabelText
          curr_Control_Label.Size = New Size(pDeltaX, 18)
          curr_Control_Label.Tag = pTag
          curr_Control_Label.Name = "ComboLabel" & Convert.ToString(pTag)
          curr_Control_Label.Visible = pIsVisible
          pParentControls.Add(curr_Control_Label)
          ' 2. ComboBox
          curr_Control_Combobox = New ComboBox
          curr_Control_Combobox.Tag = pTag
          curr_Control_Combobox.Name = "Label" & Convert.ToString(pTag)
          curr_Control_Combobox.Location = New Point(pOriginX + pDeltaX, pOriginY + pY - 3)
          curr_Control_Combobox.Width = pX
          curr_Control_Combobox.Visible = pIsVisible

          For i = 0 To _ComboItems.Count - 1

            curr_Control_Combobox.Items.Add(_ComboItems(i))
          Next
          _ComboItems.Clear()

          ' StringCombo accepts only listed entries; the others allow free typing, which
          ' HandleKeyPress filters and HandleTextChanged parses.
          If pType = AS_InputType.StringCombo Then
            curr_Control_Combobox.DropDownStyle = ComboBoxStyle.DropDownList
            curr_Control_Combobox.FlatStyle = FlatStyle.System
          Else
            curr_Control_Combobox.DropDownStyle = ComboBoxStyle.DropDown
          End If

          AddHandler curr_Control_Combobox.SelectedValueChanged, AddressOf Me.HandleComboSelectedValueChanged
          AddHandler curr_Control_Combobox.TextChanged, AddressOf Me.HandleTextChanged
          AddHandler curr_Control_Combobox.GotFocus, AddressOf Me.HandleGotFocus
          AddHandler curr_Control_Combobox.LostFocus, AddressOf Me.HandleLostFocus
          AddHandler curr_Control_Combobox.KeyPress, AddressOf Me.HandleKeyPress

          ' The handlers are attached, but the record is stored only at the end, so setting the
          ' initial text or index finds no record and reports nothing; TextTypeCombo gets no
          ' initial value here.
          Select Case pType

            Case AS_InputType.LengthCombo


              curr_Control_Combobox.Text = Mathe.FormatToInputString(pInputValue)

            Case AS_InputType.NumberCombo

              curr_Control_Combobox.Text = CLng(pInputValue)

            Case AS_InputType.StringCombo

              curr_Control_Combobox.SelectedIndex = pInputValue

          End Select
          pParentControls.Add(curr_Control_Combobox)
          nControl.CurrControl = curr_Control_Combobox
          _Controls.Add(pTag, nControl)

        ' TextAlignement creates an empty bordered panel; the draw interface paints all of its
        ' content on Paint and receives the click point on MouseDown.
        Case AS_InputType.TextAlignement

          Dim nControl As AS_ControlProperties
          nControl.Type = pType

          'Panel erzeugen
          curr_Control_Grouping = New Panel
          curr_Control_Grouping.BorderStyle = BorderStyle.FixedSingle
          curr_Control_Grouping.Size = New Size(pX, pY)
          curr_Control_Grouping.Location = New Point(pOriginX, pOriginY)
          curr_Control_Grouping.Tag = pTag
          curr_Control_Grouping.Name = "Panel" & Convert.ToString(pTag)
          curr_Control_Grouping.Visible = pIsVisible

          AddHandler curr_Control_Grouping.MouseDown, AddressOf Me.HandlePanelMouseDown
          AddHandler curr_Control_Grouping.Paint, AddressOf Me.HandlePanelPaint
          pParentControls.Add(curr_Control_Grouping)

          nControl.CurrControl = curr_Control_Grouping
          _Controls.Add(pTag, nControl)

        ' TextInput is a multiline box without word wrap; HandleKeyPress stops Enter once there
        ' are eight lines, and HandleTextChanged passes on at most the first eight lines.
        Case AS_InputType.TextInput

          Dim nControl As AS_ControlProperties
          nControl.Type = pType

          curr_Control_TextBox = New TextBox

          curr_Control_TextBox.Location = New Point(pOriginX, pOriginY)
          curr_Control_TextBox.Text = ""
          curr_Control_TextBox.Multiline = True

          ' The staged items are cleared from _ComboItems after they are read here.
          Dim l As Integer
          For l = 0 To _ComboItems.Count - 1
            If _ComboItems(l) Is Nothing Then
              Exit For
            Else
              If l = 0 Then
                curr_Control_TextBox.Text = _ComboItems(l)
              Else
                curr_Control_TextBox.Text += Environment.NewLine + _ComboItems(l)
              End If
            End If
          Next
          _ComboItems.Clear()


          curr_Control_TextBox.Size = New Size(pX, pY)
          curr_Control_TextBox.Tag = pTag
          curr_Control_TextBox.TabIndex = pTag
          curr_Control_TextBox.Name = "TextInputBox" & Convert.ToString(pTag)
          curr_Control_TextBox.Visible = pIsVisible
          curr_Control_TextBox.WordWrap = False

          nControl.CurrControl = curr_Control_TextBox
          ' Here the record is stored before the handlers are attached, but the text was already
          ' assigned, so creation reports nothing either.
          _Controls.Add(pTag, nControl)


          AddHandler curr_Control_TextBox.TextChanged, AddressOf Me.HandleTextChanged
          AddHandler curr_Control_TextBox.GotFocus, AddressOf Me.HandleGotFocus
          AddHandler curr_Control_TextBox.LostFocus, AddressOf Me.HandleLostFocus
          AddHandler curr_Control_TextBox.KeyPress, AddressOf Me.HandleKeyPress
          AddHandler curr_Control_TextBox.MouseWheel, AddressOf Me.HandleMouseWheel
          pParentControls.Add(curr_Control_TextBox)

        ' Plain caption, 18 high, with no handlers; it is registered so later calls can change its
        ' text and position.
        Case AS_InputType.Label

          Dim nControl As AS_ControlProperties
          nControl.Type = pType

          ' Beschriftung Label
          curr_Control_Label = New Label
          curr_Control_Label.Location = New Point(pOriginX + pX, pOriginY + pY)
          curr_Control_Label.Text = pLabelText
          curr_Control_Label.Size = New Size(pDeltaX, 18)
          curr_Control_Label.Tag = pTag
          curr_Control_Label.Name = "Label" & Convert.ToString(pTag)
          curr_Control_Label.Visible = pIsVisible
          pParentControls.Add(curr_Control_Label)

          nControl.CurrControl = curr_Control_Label
          _Controls.Add(pTag, nControl)

      End Select
    End If

  End Sub

  'Panel hinzufügen
  Public Sub AddPanel(ByVal pTag As Integer, ByVal pOriginX As Double, ByVal pOriginY As Double, ByVal pWidth As Double, ByVal pHeight As Double,
                      ByVal pWithBorder As Boolean, ByVal pParentControls As Control.ControlCollection, ByVal pIsVisible As Boolean,
                      ByRef pControlCollection As Control.ControlCollection)

    ' AddPanel creates or updates a plain container under pTag and returns its child collection in
    ' pControlCollection for use as pParentControls in the calls that place controls inside it;
    ' panel tags share the registry with AddControls, so a tag used here cannot also name an input
    ' control.
    Dim Grouping As Panel = Nothing
    If _Controls.ContainsKey(pTag) Then

      Dim currControl As Control
      Dim oControls As AS_ControlProperties = _Controls(pTag)
      currControl = oControls.CurrControl

      ' If the tag belongs to something other than a Panel, nothing changes and pControlCollection
      ' keeps whatever the caller passed in.
      If TypeOf (currControl) Is Panel Then

        Grouping = currControl

        With Grouping
          ' The border setting is applied only when the panel is created, not on update.
          .Location = New System.Drawing.Point(pOriginX, pOriginY)
          .Size = New Size(pWidth, pHeight)
          .Visible = pIsVisible

          pControlCollection = .Controls
        End With

      End If

    Else

      Grouping = New Panel
      With Grouping
        .Location = New System.Drawing.Point(pOriginX, pOriginY)
        .Size = New Size(pWidth, pHeight)
        .Visible = pIsVisible

        If pWithBorder Then .BorderStyle = BorderStyle.FixedSingle Else .BorderStyle = BorderStyle.None

        pControlCollection = .Controls

      End With

      pParentControls.Add(Grouping)

      Dim nControl As AS_ControlProperties
      nControl.Type = AS_InputType.Panel
      nControl.CurrControl = Grouping
      _Controls.Add(pTag, nControl)

    End If

  End Sub

  'Groupe hinzufügen
  Public Sub AddGroupBox(ByVal pTag As Integer, ByVal pOriginX As Double, ByVal pOriginY As Double, ByVal pWidth As Double, ByVal pHeight As Double,
                      ByVal pText As String, ByVal pParentControls As Control.ControlCollection, ByVal pIsVisible As Boolean,
                      ByRef pControlCollection As Control.ControlCollection)

    ' Same create-or-update pattern as AddPanel for a captioned GroupBox; the caption is refreshed
    ' on every call, and the record type is Group.
    Dim Grouping As GroupBox = Nothing
    If _Controls.ContainsKey(pTag) Then

      Dim currControl As Control
      Dim oControls As AS_ControlProperties = _Controls(pTag)
      currControl = oControls.CurrControl

      If TypeOf (currControl) Is GroupBox Then

        Grouping = currControl

        With Grouping
          .Location = New System.Drawing.Point(pOriginX, pOriginY)
          .Size = New Size(pWidth, pHeight)
          .Visible = pIsVisible
          .Text = pText
          pControlCollection = .Controls
        End With

      End If

    Else

      Grouping = New GroupBox
      With Grouping
        .Location = New System.Drawing.Point(pOriginX, pOriginY)
        .Size = New Size(pWidth, pHeight)
        .Visible = pIsVisible
        .Text = pText
        pControlCollection = .Controls
      End With

      pParentControls.Add(Grouping)

      Dim nControl As AS_ControlProperties
      nControl.Type = AS_InputType.Group
      nControl.CurrControl = Grouping
      _Controls.Add(pTag, nControl)

    End If

  End Sub

#Region "HandleControls"

  'Die aufgezeichneteten Ereignisse der Buttons abfangen und an das Eventhandling weitergeben
  Private Sub HandleClick(ByVal sender As Object, ByVal e As EventArgs)
    ' Only records of type Button produce ButtonClicked, always with value 0; buttons under tags
    ' of other types are ignored.
    If TypeOf (sender) Is Button Then

      Dim oControlValues As AS_ControlProperties
      Dim ControlType As AS_InputType = AS_InputType.None

      If _Controls.ContainsKey(sender.Tag) Then

        oControlValues = _Controls(sender.Tag)
        ControlType = oControlValues.Type

        If ControlType = AS_InputType.Button Then

          'Aktuellen Fokus an Drawinterface zurückgeben
          _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.ButtonClicked, sender.Tag, 0)

        End If

      End If

    End If
  End Sub

  'Die Aufgezeichneteten Ereignisse der Textinput box abfangen und an das Eventhandling weitergeben
  Private Sub HandleMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    ' Forwards the wheel in notches: e.Delta is 120 per notch on standard wheels, so one notch
    ' forward gives 1 and one back gives -1, while a finer delta of 60 gives 0.5, which CInt
    ' rounds to 0.
    If TypeOf (sender) Is TextBox Then

      Dim oControlValues As AS_ControlProperties
      Dim ControlType As AS_InputType = AS_InputType.None

      If _Controls.ContainsKey(sender.Tag) Then

        oControlValues = _Controls(sender.Tag)
        ControlType = oControlValues.Type

        If ControlType = AS_InputType.TextInput Then

          'Mausrad an Drawinterface weitergeben
          _DrawInterface.MouseWheel(CInt(e.Delta / 120))

        End If

      End If

    End If

  End Sub

  'Wenn der Panel gedrukt wird muss die Angelauf oder Gangart geändert werden
  Private Sub HandlePanelMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    ' Passes the click position in panel pixels and the panel's width and height with
    ' PanelClicked, plus a Graphics created on the panel.
    If TypeOf (sender) Is Panel Then

      Dim curr_Control_Grouping As Panel
      curr_Control_Grouping = CType(sender, Panel)
      Dim Gra As Graphics
      Gra = curr_Control_Grouping.CreateGraphics()
      _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.PanelClicked, curr_Control_Grouping.Tag, e.X, e.Y, curr_Control_Grouping.Width, curr_Control_Grouping.Height, Gra)

    End If
  End Sub

  ''' <summary>
  ''' Passes the event's own Graphics with origin 0, 0 and the panel size, the same arguments the
  ''' TextAlignement update uses when it redraws straight away.
  ''' </summary>
  Private Sub HandlePanelPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    If TypeOf (sender) Is Panel Then

      Dim curr_Control_Grouping As Panel
      curr_Control_Grouping = CType(sender, Panel)
      _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.PanelPaint, curr_Control_Grouping.Tag, 0, 0, curr_Control_Grouping.Width, curr_Control_Grouping.Height, e.Graphics)

    End If
  End Sub

  ''' <summary>
  ''' Only a button becoming checked is reported, so the sibling that Windows Forms unchecks in the
  ''' same change stays silent; button-style radios (RadioFlat) are skipped here and reported by
  ''' HandleRadioMouseUp instead.
  ''' </summary>
  Private Sub HandleRadioCheckChanged(ByVal sender As Object, ByVal e As EventArgs)

    'Wenn der Eventfehler nicht gesperrt ist
    If Not _ControlEventSperre AndAlso TypeOf (sender) Is RadioButton Then

      'Radio Button und Controleigenschaffen abholen
      Dim currRadio As RadioButton = sender
      Dim currControlProp As AS_ControlProperties
      Dim ActualIndex As Integer

      'Falls Eintrag vorhanden
      If _Controls.ContainsKey(sender.Tag) Then

        'Falls Button gewählt
        If currRadio.Checked Then

          currControlProp = _Controls(sender.Tag)
          ActualIndex = currControlProp.Index

          If currRadio.Appearance = Appearance.Button Then

          Else

            'Aktuellen Fokus an Drawinterface zurückgeben
            _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioChanged, currRadio.Tag, ActualIndex)
          End If
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Attached to Click on RadioFlat buttons; it reports RadioFlatChanged with the stored Index
  ''' whenever a click leaves the button checked, so clicking an already checked button reports
  ''' again.
  ''' </summary>
  Private Sub HandleRadioMouseUp(ByVal sender As Object, ByVal e As EventArgs)

    'Wenn der Eventfehler nicht gesperrt ist
    If Not _ControlEventSperre AndAlso TypeOf (sender) Is RadioButton Then

      'Radio Button und Controleigenschaffen abholen
      Dim currRadio As RadioButton = sender
      Dim currControlProp As AS_ControlProperties
      Dim ActualIndex As Integer

      'Falls Eintrag vorhanden
      If _Controls.ContainsKey(sender.Tag) Then

        'Falls Button gewählt
        If currRadio.Checked Then

          currControlProp = _Controls(sender.Tag)
          ActualIndex = currControlProp.Index

          If currRadio.Appearance = Appearance.Button AndAlso currRadio.Checked Then
            _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.RadioFlatChanged, currRadio.Tag, ActualIndex)
          Else

          End If

        End If
      End If
    End If

  End Sub



  Private Sub HandleCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

    'Wenn der Eventfehler nicht gesperrt ist
    If Not _ControlEventSperre AndAlso TypeOf (sender) Is CheckBox Then
      Dim nValue As Double
      ' The value follows the Visual Basic convention of True as -1: checked sends -1, unchecked
      ' 0.
      Dim currCheck As CheckBox = sender
      Dim oControlProp As AS_ControlProperties
      Dim ControlType As AS_InputType = AS_InputType.None

      If _Controls.ContainsKey(sender.Tag) Then

        oControlProp = _Controls(sender.Tag)
        ControlType = oControlProp.Type
        nValue = 0           'Variabel vorinitiallisieren um IF zu sparen
        If currCheck.Checked Then nValue = -1

        'Aktuellen Fokus an Drawinterface zurückgeben
        _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.CheckChanged, currCheck.Tag, nValue)

      End If
    End If

  End Sub

  'textänderung erkennen
  Private Sub HandleTextChanged(ByVal sender As Object, ByVal e As EventArgs)

    ' Turns the current text into the event value by control type: TextInput sends its lines as a
    ' string array, Length, Angle and Number send a parsed number, and combos send a parsed number
    ' or 0.
    Dim ControlType As AS_InputType = AS_InputType.None
    Dim oControlProp As AS_ControlProperties

    If TypeOf (sender) Is TextBox Then
      Dim currTextBox As TextBox = sender

      If _Controls.ContainsKey(sender.Tag) Then
        oControlProp = _Controls(sender.Tag)
        ControlType = oControlProp.Type

        If ControlType = AS_InputType.None Then

          Exit Sub
        End If

        If ControlType = AS_InputType.TextInput Then
          Dim l As Integer
          ' Nine slots, 0 to 8, are allocated, but at most the first eight lines are copied and
          ' the rest stay Nothing; three lines fill slots 0 to 2, while ten lines fill 0 to 7 and
          ' drop the last two.
          Dim oText(8) As String

          For l = 0 To 7
            oText(l) = Nothing
          Next

          Dim m As Integer
          For m = 0 To currTextBox.Lines.Count - 1
            oText(m) = currTextBox.Lines(m)
            If m = 7 Then Exit For

          Next


          'Aktuellen Fokus an Drawinterface zurückgeben
          _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.TextChanged, currTextBox.Tag, oText)

        Else

          Dim nTextChanged As Double = 0

          ' A value is reported on every keystroke, so partly typed text is parsed as it stands;
          ' the Mathe conversion decides what the draw interface gets for text it cannot read.
          Select Case ControlType
            Case AS_InputType.Length
              nTextChanged = Mathe.ToMeterFromInput(currTextBox.Text)
            Case AS_InputType.Angle
              nTextChanged = Mathe.ToDouble(currTextBox.Text)
            Case AS_InputType.Number
              nTextChanged = Mathe.ToInt(currTextBox.Text)
          End Select

          'Aktuellen Fokus an Drawinterface zurückgeben
          _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.TextChanged, currTextBox.Tag, nTextChanged)
        End If
      End If
    ElseIf TypeOf (sender) Is ComboBox Then


      Dim currCombo As ComboBox = sender
      ' Only LengthCombo, NumberCombo, StringCombo and TextTypeCombo attach TextChanged, so only
      ' these combos arrive here.
      If _Controls.ContainsKey(sender.Tag) Then

        oControlProp = _Controls(sender.Tag)
        ControlType = oControlProp.Type
        ' StringCombo and TextTypeCombo still send TextChanged, with value 0, because only
        ' LengthCombo and NumberCombo are parsed.
        If Not ControlType = AS_InputType.None Then
          Dim nTextChanged As Double = 0
          Select Case ControlType
            Case AS_InputType.LengthCombo
              nTextChanged = Mathe.ToMeterFromInput(currCombo.Text)
            Case AS_InputType.NumberCombo
              nTextChanged = Mathe.ToInt(currCombo.Text)

          End Select


          'Aktuellen Fokus an Drawinterface zurückgeben
          _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.TextChanged, currCombo.Tag, nTextChanged)
        End If
      End If
    End If


  End Sub

  Private Sub HandleGotFocus(ByVal sender As Object, ByVal e As EventArgs)


    ' Only text boxes and combos attach this handler; the record lookup serves just to set
    ' AS_FunktionsManger.TastaturTextSperre for TextInput boxes.
    If TypeOf (sender) Is TextBox Then

      ' Nothing happens while AS_Static.ColorFocus is white, so TastaturTextSperre is not set in
      ' that case either.
      If Not AS_Static.ColorFocus = Color.White Then
        Dim currTextBox As TextBox = sender
        currTextBox.BackColor = AS_Static.ColorFocus

        Dim oControlProp As AS_ControlProperties
        Dim oControlType As AS_InputType


        If _Controls.ContainsKey(sender.Tag) Then
          oControlProp = _Controls(sender.Tag)
          oControlType = oControlProp.Type

          If oControlType = AS_InputType.TextInput Then
            AS_FunktionsManger.TastaturTextSperre = True 'Sperre damit man mit Tastatur in Texfeldern schreiben zu können und nicht gesteuert wird
          End If
        End If
      End If

    ElseIf TypeOf (sender) Is ComboBox Then
      If Not AS_Static.ColorFocus = Color.White Then
        Dim currComboBox As ComboBox = sender
        currComboBox.BackColor = AS_Static.ColorFocus
      End If

    End If
  End Sub

  Private Sub HandleLostFocus(ByVal sender As Object, ByVal e As EventArgs)


    If TypeOf (sender) Is TextBox Then

      ' Resetting MaxLength to 0, which lifts the limit, lets HandleMouseDown treat the next click
      ' as the first since focus; this runs only when ColorFocus is not white, and
      ' TastaturTextSperre is released for every text box, not just TextInput.
      If Not AS_Static.ColorFocus = Color.White Then
        Dim currTextBox As TextBox = sender

        currTextBox.MaxLength = 0
        currTextBox.BackColor = Color.White

        AS_FunktionsManger.TastaturTextSperre = False 'Aufheben der sperre
      End If

    ElseIf TypeOf (sender) Is ComboBox Then
      If Not AS_Static.ColorFocus = Color.White Then
        Dim currComboBox As ComboBox = sender
        currComboBox.BackColor = Color.White
      End If
    End If

  End Sub

  ''' <summary>
  ''' A text box's MaxLength starts at its default, not 500, so the first click after gaining focus
  ''' selects all text unless the click already selected some, and sets 500; later clicks see 500
  ''' and leave the selection to the user until HandleLostFocus resets the value.
  ''' </summary>
  Private Sub HandleMouseDown(ByVal sender As Object, ByVal e As EventArgs)

    If TypeOf (sender) Is TextBox Then
      Dim oControlProp As AS_ControlProperties
      Dim oControlType As AS_InputType = AS_InputType.None
      If _Controls.ContainsKey(sender.Tag) Then

        oControlProp = _Controls(sender.Tag)
        oControlType = oControlProp.Type
        Dim currTextBox As TextBox = sender

        If oControlType = AS_InputType.TextInput Then
          Exit Sub
        Else
          If Not currTextBox.MaxLength = 500 Then
            'Wird für komma eingabe gebraucht, genaue funktion unbekannt
            currTextBox.MaxLength = 500
            If currTextBox.SelectedText = "" Then currTextBox.SelectAll()    'Damit gesamter Text markier wird

          End If

        End If


      End If
    End If

  End Sub

  'Key press auffangen

  Private Sub HandleKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

    ' KeyPress runs for text boxes and combos alike, and the record type decides the filter;
    ' controls without a record are not filtered.
    Dim curr_Control_Type As AS_InputType = AS_InputType.None
    Dim oControlProp As AS_ControlProperties

    If _Controls.ContainsKey(sender.Tag) Then
      oControlProp = _Controls(sender.Tag)
      curr_Control_Type = oControlProp.Type
      If curr_Control_Type = AS_InputType.None Then Exit Sub

      ' For TextInput only Enter is limited: once the box holds eight or more lines, Enter is
      ' swallowed, matching the eight lines HandleTextChanged passes on.
      If curr_Control_Type = AS_InputType.TextInput Then
        If Asc(e.KeyChar) = 13 Then
          If TypeOf (sender) Is TextBox Then
            Dim currTextBox As TextBox = sender
            If currTextBox.Lines.Count > 7 Then
              e.Handled = True
            End If
          End If
        End If

      Else

        'Nur kontrolle bei richtigem Typ
        Select Case Asc(e.KeyChar)

          Case 8        '. bzw. Backspace nehmen
          Case 44, 45   ',und - kommt nie an
          Case 46
          ' Enter is always swallowed here; only Angle, Length and Number send KeyEnter with value
          ' 1, so combos simply drop it.
          Case 13
            Select Case curr_Control_Type
              Case AS_InputType.Angle, AS_InputType.Length, AS_InputType.Number

                'Custom Event für Enter senden , damit Focus und Eigabefeldanzeige zurückgenommen werden
                _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.KeyEnter, sender.Tag, 1)       'Sender Tag gibt an welche textbox
            End Select
            e.Handled = True


          Case 48 To 57       'Ziffern sind erlaubt
          Case Else
            e.Handled = True
        End Select

      End If
    End If
  End Sub

  'Zeichnung der Combobox und Insbesondere das Farbfeld
  Private Sub HandleComboDrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)


    ' Index -1 arrives when there is no item to draw, so nothing is painted.
    If Not (e.Index = -1) Then
      Dim oControlValues As AS_ControlProperties
      Dim ControlType As AS_InputType = AS_InputType.None
      If _Controls.ContainsKey(sender.Tag) Then

        oControlValues = _Controls(sender.Tag)
        ControlType = oControlValues.Type
        e.DrawBackground()

        ' Each item shows a number at the left edge and its image 20 pixels to the right; the font
        ' is created and disposed per drawn item.
        Using oFont As New Font("Verdana", 8)
        Select Case ControlType

          ' Color shows entry i as the 1-based number i + 1 with image i, so entry 0 shows "1" and
          ' the first image.
          Case AS_InputType.Color

            e.Graphics.DrawString(CStr(e.Index + 1), oFont, Brushes.Black, e.Bounds.Left, e.Bounds.Top + 1)

            e.Graphics.DrawImage(_DrawInterface.FormMain.imlFarbe.Images(e.Index), e.Bounds.Left + 20, e.Bounds.Top + 0)

          Case AS_InputType.ColorAll                                                               'Begrenzung der Itemanzahl weil Aussenring dazu komkt

            ' ColorAll shifts by one: entry 0 shows "-" with the image at index 16, and entry i
            ' from 1 on shows the number i with image i - 1, so entry 3 shows "3" and the image at
            ' index 2.
            If e.Index = 0 Then
              e.Graphics.DrawString("-", oFont, Brushes.Black, e.Bounds.Left, e.Bounds.Top + 1)
              e.Graphics.DrawImage(_DrawInterface.FormMain.imlFarbe.Images(16), e.Bounds.Left + 20, e.Bounds.Top + 0)
            Else

              e.Graphics.DrawString(CStr(e.Index), oFont, Brushes.Black, e.Bounds.Left, e.Bounds.Top + 1)
              e.Graphics.DrawImage(_DrawInterface.FormMain.imlFarbe.Images(e.Index - 1), e.Bounds.Left + 20, e.Bounds.Top + 0)
            End If

          ' Line width and line type follow the Color pattern, each with its own image list.
          Case AS_InputType.LineWidth
            e.Graphics.DrawString(CStr(e.Index + 1), oFont, Brushes.Black, e.Bounds.Left, e.Bounds.Top + 1)
            e.Graphics.DrawImage(_DrawInterface.FormMain.imlStrichStaerke.Images(e.Index), e.Bounds.Left + 20, e.Bounds.Top + 0)

          Case AS_InputType.LineType
            e.Graphics.DrawString(CStr(e.Index + 1), oFont, Brushes.Black, e.Bounds.Left, e.Bounds.Top + 1)
            e.Graphics.DrawImage(_DrawInterface.FormMain.imlStrichArt.Images(e.Index), e.Bounds.Left + 20, e.Bounds.Top + 0)

        End Select
        End Using


      End If
    End If
  End Sub

  Private Sub HandleComboMeasureItem(ByVal sender As Object, ByVal e As MeasureItemEventArgs)
    Dim oControlValues As AS_ControlProperties
    Dim ControlType As AS_InputType = AS_InputType.None
    If _Controls.ContainsKey(sender.Tag) Then

      oControlValues = _Controls(sender.Tag)
      ControlType = oControlValues.Type

      Select Case ControlType

        ' All four owner-drawn combo types size their items from the image size of
        ' imlStrichStaerke, whichever list supplies their images.
        Case AS_InputType.Color, AS_InputType.ColorAll, AS_InputType.LineWidth, AS_InputType.LineType

          e.ItemHeight = _DrawInterface.FormMain.imlStrichStaerke.ImageSize.Height + 0 'Platz für kleinen rand oben und unten
          e.ItemWidth = _DrawInterface.FormMain.imlStrichStaerke.ImageSize.Width

      End Select

    End If
  End Sub


  Private Sub HandleComboSelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    If TypeOf (sender) Is ComboBox Then
      Dim currCombo As ComboBox = sender
      Dim oControlProp As AS_ControlProperties
      Dim nTextChanged As Double


      Dim ControlType As AS_InputType = AS_InputType.None


      If _Controls.ContainsKey(sender.Tag) Then

        oControlProp = _Controls(sender.Tag)
        ControlType = oControlProp.Type


        ' Reports the new SelectedIndex as SelectedItemChanged for the colour, line, LengthCombo,
        ' NumberCombo and StringCombo types; TextTypeCombo falls to Case Else and reports nothing.
        Select Case ControlType
          Case AS_InputType.Color, AS_InputType.ColorAll, AS_InputType.LineType, AS_InputType.LineWidth
            nTextChanged = currCombo.SelectedIndex
            _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.SelectedItemChanged, sender.Tag, nTextChanged)
          Case AS_InputType.LengthCombo, AS_InputType.NumberCombo, AS_InputType.StringCombo
            nTextChanged = currCombo.SelectedIndex
            _DrawInterface.EventHandler_ControlDesigner(AS_DrawInterface.AS_EventType.SelectedItemChanged, sender.Tag, nTextChanged)
          Case Else


        End Select
      End If
    End If
  End Sub

  'Focus setzen      Gibt zurücl ob Focus setzen möglich war
  Public Function SetFocus(ByVal pTag As Integer) As Boolean
    ' Negative tags are refused at once. Only Number, Length, Angle and TextInput records backed
    ' by a TextBox are focused, and every other case returns False. True means Focus was called,
    ' not that the box actually took the focus.
    If pTag < 0 Then Return False

    Dim oControl As AS_ControlProperties
    Dim oControlType As AS_InputType = AS_InputType.None

    If _Controls.ContainsKey(pTag) Then
      oControl = _Controls(pTag)
      oControlType = oControl.Type

      If Not oControl.CurrControl Is Nothing Then

        Select Case oControlType

          Case AS_InputType.Number, AS_InputType.Length, AS_InputType.Angle

            If TypeOf (oControl.CurrControl) Is TextBox Then
              Dim currTextBox As TextBox = oControl.CurrControl
              currTextBox.Focus()
              Return True
            End If

          Case AS_InputType.TextInput

            If TypeOf (oControl.CurrControl) Is TextBox Then
              Dim currTextBox As TextBox = oControl.CurrControl
              currTextBox.Focus()
              Return True
            End If

        End Select

      End If
    End If

    Return False

  End Function

#End Region

End Class
