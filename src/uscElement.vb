''' <summary>
''' Builds the option panel for the element function and writes the user's choices back into shared
''' function state. UpdateControls runs from the constructor and again after an edit option is
''' toggled. It asks the control designer to create group boxes, a panel, radio buttons, a combo, a
''' colour picker and buttons, each tagged with a numeric ID. The four ControlDesigner_ handlers
''' receive those IDs, store the chosen values in AS_FunktionsManger.ElementProperties, call
''' AS_Element to apply them, and set ByRef flags telling the caller what to refresh. Every method
''' acts only while AS_FunktionsManger.Funktion is Element, and each ID used in UpdateControls has
''' to match the handler that reacts to it.
''' </summary>
Public Class uscElement

#Region "Members"
    Private _DrawInterface As AS_DrawInterface
    ''' <summary>
    ''' Creates and places every control on this panel; it is built once per instance from the same
    ''' draw interface passed to the constructor.
    ''' </summary>
    Private _ControlDesigner As AS_ControlDesigner

#End Region
    Protected Overrides Sub OnLoad(e As System.EventArgs)
    End Sub
    Public Sub New(ByVal pDrawInterface As AS_DrawInterface)
        InitializeComponent()
        _DrawInterface = pDrawInterface
        ' The designer must exist before UpdateControls is called below, since every layout step
        ' goes through it.
        _ControlDesigner = New AS_ControlDesigner(pDrawInterface)
        UpdateControls()
    End Sub

#Region "controlDesigner"


    ''' <summary>
    ''' Lays out the whole panel from the current ElementProperties values, so calling it again
    ''' reflects whatever the handlers have just stored. pDoubleValue and pSingleValue are only
    ''' scratch coordinates: the first one passed to a designer call is the first position argument
    ''' and the second is the second. In the "Nur" and "Editieren" sections the two variables swap
    ''' roles, so read the argument order rather than the names. Nothing is built unless Funktion is
    ''' Element.
    ''' </summary>
    Public Sub UpdateControls()
        Dim pDoubleValue As Double = 0
        Dim pSingleValue As Double = 0
        ' Starts as True and is reassigned before the edit controls, where it is set from
        ' EntityIsSelected.
        Dim pEnabled As Boolean = True
        Dim pAnimateFrames As Integer = -1
        ' Left as Nothing here; the AddGroupBox calls are relied on to fill it with the new group
        ' box's control collection, which then becomes the parent of the controls that follow.
        Dim pControls As Windows.Forms.Control.ControlCollection = Nothing
        ' Filled the same way by AddPanel and used as the parent of the five mark-type radio
        ' buttons.
        Dim pGroupBox As System.Windows.Forms.Control.ControlCollection = Nothing

        Select Case AS_FunktionsManger.Funktion
            Case AS_FunktionsManger.AS_Funktion.Element

                lblCaption.Text = AS_MultiLing.Text("Element", 3, " Editieren", "", "")
                pDoubleValue = 7
                pSingleValue = 23
                ' Group box 18 is created first, so every control added to pControls up to the
                ' second AddGroupBox call lands inside it, including the "Nur" combo, colour,
                ' label and the two buttons.
                _ControlDesigner.AddGroupBox(18, pDoubleValue, pSingleValue, 200, 215, AS_MultiLing.Text("Element", 18, "Markieren", "", ""), Me.Controls, True, pControls)
                '########################################################################################
                'GroupBox Element Makierung
                '########################################################################################
                pDoubleValue = 12
                pSingleValue = 18
                ' Radios 0 and 1 both bind to DemarkStatus and carry the values 0 and 1, the
                ' number after the second True. ControlDesigner_RadioFlat_Changed stores that
                ' value back into DemarkStatus.
                _ControlDesigner.AddControls(0, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 70, 22, AS_MultiLing.Text("Element", 1, "Markieren", "", ""), 65, AS_FunktionsManger.ElementProperties.DemarkStatus, pControls, False, True, 0, True, pAnimateFrames)
                ' 132 - 52 evaluates to 80, the position of the second radio.
                pDoubleValue = 132 - 52
                pSingleValue = 18
                _ControlDesigner.AddControls(1, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 80, 22, AS_MultiLing.Text("Element", 2, "Demarkieren", "", ""), 65, AS_FunktionsManger.ElementProperties.DemarkStatus, pControls, False, True, 1, True, pAnimateFrames)
                pDoubleValue = 29
                pSingleValue = 52
                ' Panel 2 groups the five mark-type radios so they act as one set inside the group
                ' box; their positions below are relative to pGroupBox and step by 20 (0, 20, 40,
                ' 60, 80).
                _ControlDesigner.AddPanel(2, pDoubleValue, pSingleValue, 80, 100, False, pControls, True, pGroupBox)
                pDoubleValue = 0
                pSingleValue = 0
                ' IDs 3, 4, 5, 21 and 22 all bind to MarkierTyp with the values 0 to 4 in that
                ' order, and ControlDesigner_Radio_Changed handles exactly these five IDs.
                _ControlDesigner.AddControls(3, AS_ControlDesigner.AS_InputType.Radio, pDoubleValue, pSingleValue, 0, 0, AS_MultiLing.Text("Element", 4, "Einzel", "", ""), 60, AS_FunktionsManger.ElementProperties.MarkierTyp, pGroupBox, False, True, 0, True, pAnimateFrames)
                pDoubleValue = 0
                pSingleValue = 20
                _ControlDesigner.AddControls(4, AS_ControlDesigner.AS_InputType.Radio, pDoubleValue, pSingleValue, 0, 0, AS_MultiLing.Text("Element", 5, "Gruppe", "", ""), 60, AS_FunktionsManger.ElementProperties.MarkierTyp, pGroupBox, False, True, 1, True, pAnimateFrames)
                pDoubleValue = 0
                pSingleValue = 40
                _ControlDesigner.AddControls(5, AS_ControlDesigner.AS_InputType.Radio, pDoubleValue, pSingleValue, 0, 0, AS_MultiLing.Text("Element", 6, "Alle", "", ""), 60, AS_FunktionsManger.ElementProperties.MarkierTyp, pGroupBox, False, True, 2, True, pAnimateFrames)
                pDoubleValue = 0
                pSingleValue = 60
                _ControlDesigner.AddControls(21, AS_ControlDesigner.AS_InputType.Radio, pDoubleValue, pSingleValue, 0, 0, AS_MultiLing.Text("Element", 21, "Strich", "", ""), 60, AS_FunktionsManger.ElementProperties.MarkierTyp, pGroupBox, False, True, 3, True, pAnimateFrames)
                pDoubleValue = 0
                pSingleValue = 80
                _ControlDesigner.AddControls(22, AS_ControlDesigner.AS_InputType.Radio, pDoubleValue, pSingleValue, 0, 0, AS_MultiLing.Text("Element", 22, "Zaun", "", ""), 80, AS_FunktionsManger.ElementProperties.MarkierTyp, pGroupBox, False, True, 4, True, pAnimateFrames)
                '########################################################################################

                '#################################################################################################################################################################
                'Nur Elementtyp / Farbe markieren
                '#################################################################################################################################################################
                pSingleValue = 12
                pDoubleValue = 155

                _ControlDesigner.AddComboItem("-")
                _ControlDesigner.AddComboItem("Ohne Text,Bemaßung")
                _ControlDesigner.AddComboItem("Texte")
                _ControlDesigner.AddComboItem("Bemaßungen")
                _ControlDesigner.AddComboItem("Punkte,Kreise")
                _ControlDesigner.AddComboItem("Linien")
                _ControlDesigner.AddComboItem("Linienzüge")
                _ControlDesigner.AddComboItem("Platten")
                _ControlDesigner.AddComboItem("Arbeitsräume")
                ' The selection in this combo arrives in ControlDesigner_SelectedItemChanged as ID
                ' 15 and is stored in NurMarkierElementTyp.
                _ControlDesigner.AddControls(15, AS_ControlDesigner.AS_InputType.StringCombo, pSingleValue, pDoubleValue, 130, 0, AS_MultiLing.Text("Element", 16, "Nur ", "", ""), 40, AS_FunktionsManger.ElementProperties.NurMarkierElementTyp, pControls, False, True, 0, pEnabled, pAnimateFrames)
                pSingleValue = 83
                pDoubleValue = 180
                ' The colour picker's choice arrives as ID 16 and is stored in NurMarkierFarbe.
                _ControlDesigner.AddControls(16, AS_ControlDesigner.AS_InputType.ColorAll, pSingleValue, pDoubleValue, 0, 0, "", -5, AS_FunktionsManger.ElementProperties.NurMarkierFarbe, pControls, True, True, 0, True, pAnimateFrames)
                pSingleValue = 12
                pDoubleValue = 184
                _ControlDesigner.AddControls(17, AS_ControlDesigner.AS_InputType.Label, pSingleValue, pDoubleValue, 0, 0, AS_MultiLing.Text("Element", 17, "Nur Farbe", "", ""), 150, 0, pControls, False, True, 0, pEnabled, pAnimateFrames)

                pSingleValue = 123
                pDoubleValue = 52
                ' Buttons 19 and 20 are handled in ControlDesigner_Button_Clicked, which calls
                ' AS_Element.Neu_Clicked and AS_Element.WiederMarkieren_Clicked.
                _ControlDesigner.AddControls(19, AS_ControlDesigner.AS_InputType.Button, pSingleValue, pDoubleValue, 0, 0, AS_MultiLing.Text("Element", 19, "Neu", "", ""), 60, AS_FunktionsManger.TextProperties.WithBox, pControls, False, True, 0, pEnabled, pAnimateFrames)
                pSingleValue = 123
                pDoubleValue = 77
                _ControlDesigner.AddControls(20, AS_ControlDesigner.AS_InputType.Button, pSingleValue, pDoubleValue, 0, 0, AS_MultiLing.Text("Element", 20, "2.Mal", "", ""), 60, AS_FunktionsManger.TextProperties.WithBox, pControls, False, True, 0, pEnabled, pAnimateFrames)
                '#################################################################################################################################################################

                '#################################################################################################################################################################
                'GroupBox Editieren
                '#################################################################################################################################################################
                pSingleValue = 7
                pDoubleValue = 242

                ' Reassigning pControls here moves all following controls into the second group
                ' box, ID 6.
                _ControlDesigner.AddGroupBox(6, pSingleValue, pDoubleValue, 200, 226, AS_MultiLing.Text("Element", 10, "Editieren", "", ""), Me.Controls, True, pControls)
                If AS_FunktionsManger.ElementProperties.EntityIsSelected = True Then
                    pEnabled = False
                Else
                    pEnabled = True
                End If
                pDoubleValue = 10
                pSingleValue = 15
                ' Radios 7 to 14 bind to FunktionImmediate with the values 1 to 8. From ID 10 on,
                ' the text index is one higher than the control ID (ID 10 uses text 11, up to ID
                ' 14 with text 15), so keep that offset when adding entries.
                _ControlDesigner.AddControls(7, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 100, 23, AS_MultiLing.Text("Element", 7, "Eigeschaften (e)", "", ""), 100, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 1, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 44
                _ControlDesigner.AddControls(8, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 100, 23, AS_MultiLing.Text("Element", 8, "Kopieren (c)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 2, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 66
                _ControlDesigner.AddControls(9, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 100, 23, AS_MultiLing.Text("Element", 9, "In Bibliothek (b)", "", ""), 100, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 3, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 95
                _ControlDesigner.AddControls(10, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 100, 23, AS_MultiLing.Text("Element", 11, "Verschieben (v)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 4, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 117
                _ControlDesigner.AddControls(11, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 100, 23, AS_MultiLing.Text("Element", 12, "Trimmen (t)", "", ""), 100, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 5, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 139
                _ControlDesigner.AddControls(12, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 100, 23, AS_MultiLing.Text("Element", 13, "Stoß (s)", "", ""), 100, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 6, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 168
                _ControlDesigner.AddControls(13, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 100, 23, AS_MultiLing.Text("Element", 14, "Löschen (entf)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 7, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 190
                _ControlDesigner.AddControls(14, AS_ControlDesigner.AS_InputType.RadioFlat, pDoubleValue, pSingleValue, 100, 23, AS_MultiLing.Text("Element", 15, "Unsichtbar (u)", "", ""), 100, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 8, pEnabled, pAnimateFrames)


                ' Inverts the earlier enable state for the button set.
                If AS_FunktionsManger.ElementProperties.EntityIsSelected = True Then
                    'hier wird der button angezeigt der einen neuen vorgang startet nachdem das ändern rückgäng gemacht wurde
                    pEnabled = True
                Else
                    pEnabled = False
                End If
                pDoubleValue = 10
                pSingleValue = 15
                ' Buttons 23 to 30 sit at the same positions and show the same texts as radios 7
                ' to 14. ControlDesigner_Button_Clicked turns each into Funktion = ID − 22; for
                ' example, 26 gives 4 for moving.
                _ControlDesigner.AddControls(23, AS_ControlDesigner.AS_InputType.Button, pDoubleValue, pSingleValue, 0, 4, AS_MultiLing.Text("Element", 7, "Eigeschaften (e)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 1, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 44
                _ControlDesigner.AddControls(24, AS_ControlDesigner.AS_InputType.Button, pDoubleValue, pSingleValue, 0, 4, AS_MultiLing.Text("Element", 8, "Kopieren (c)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 2, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 66
                _ControlDesigner.AddControls(25, AS_ControlDesigner.AS_InputType.Button, pDoubleValue, pSingleValue, 0, 4, AS_MultiLing.Text("Element", 9, "In Bibliothek (b)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 3, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 95
                _ControlDesigner.AddControls(26, AS_ControlDesigner.AS_InputType.Button, pDoubleValue, pSingleValue, 0, 4, AS_MultiLing.Text("Element", 11, "Verschieben (v)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 4, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 117
                _ControlDesigner.AddControls(27, AS_ControlDesigner.AS_InputType.Button, pDoubleValue, pSingleValue, 0, 4, AS_MultiLing.Text("Element", 12, "Trimmen (t)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 5, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 139
                _ControlDesigner.AddControls(28, AS_ControlDesigner.AS_InputType.Button, pDoubleValue, pSingleValue, 0, 4, AS_MultiLing.Text("Element", 13, "Stoß (s)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 6, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 168
                _ControlDesigner.AddControls(29, AS_ControlDesigner.AS_InputType.Button, pDoubleValue, pSingleValue, 0, 4, AS_MultiLing.Text("Element", 14, "Löschen (entf)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 7, pEnabled, pAnimateFrames)
                pDoubleValue = 10
                pSingleValue = 190
                _ControlDesigner.AddControls(30, AS_ControlDesigner.AS_InputType.Button, pDoubleValue, pSingleValue, 0, 4, AS_MultiLing.Text("Element", 15, "Unsichtbar (u)", "", ""), 110, AS_FunktionsManger.ElementProperties.FunktionImmediate, pControls, False, True, 8, pEnabled, pAnimateFrames)

                ' Repaints once after all controls have been added, so the new layout is shown.
                Me.Refresh()
                '#################################################################################################################################################################
        End Select
    End Sub

    ''' <summary>
    ''' Handles only the five mark-type radios (3, 4, 5, 21, 22). The incoming value (0 to 4)
    ''' replaces MarkierTyp, and AS_Element is told to apply the new mode to the model view.
    ''' pUpdateControls asks the caller to rebuild the panel afterwards.
    ''' </summary>
    Public Sub ControlDesigner_Radio_Changed(ByVal pID As Integer, ByVal pValue As Double, ByRef pUpdateControls As Boolean, ByVal pDrawEngine As AS_DrawEngine)
        Select Case AS_FunktionsManger.Funktion
            Case AS_FunktionsManger.AS_Funktion.Element
                Select Case pID
                    Case 3, 4, 5, 21, 22
                        AS_FunktionsManger.ElementProperties.MarkierTyp = pValue
                        AS_Element.MarkierTyp_Changed(pDrawEngine.ModelSpace.ModelView)
                        pUpdateControls = True
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' IDs 0 and 1 set the demark status and flag a display update. IDs 7 to 14 toggle the
    ''' immediate edit function and then rebuild the controls directly, without setting a flag.
    ''' </summary>
    Public Sub ControlDesigner_RadioFlat_Changed(ByVal pID As Integer, ByVal pValue As Double, _
                           ByRef pUpdateDisplay As Boolean, ByVal pDrawEngine As AS_DrawEngine)
        Select Case AS_FunktionsManger.Funktion
            Case AS_FunktionsManger.AS_Funktion.Element
                Select Case pID
                    Case 0, 1
                        AS_FunktionsManger.ElementProperties.DemarkStatus = pValue
                        AS_Element.DemarkStatus_Changed(pDrawEngine.ModelSpace.ModelView)
                        pUpdateDisplay = True
                    Case 7 To 14
                        ' Clicking the option that is already active clears it to 0; any other
                        ' option becomes the new selection. For example, with FunktionImmediate at
                        ' 3, clicking ID 9 (value 3) gives 0, while clicking ID 10 (value 4) gives
                        ' 4.
                        If AS_FunktionsManger.ElementProperties.FunktionImmediate = pValue Then
                            AS_FunktionsManger.ElementProperties.FunktionImmediate = 0
                        Else
                            AS_FunktionsManger.ElementProperties.FunktionImmediate = pValue
                        End If
                        ' Called directly so the radio states reflect the new FunktionImmediate at
                        ' once.
                        UpdateControls()
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Dispatches the panel's buttons. Whatever the AS_Element calls leave in pUpdateDisplay, each
    ''' handled branch sets it to True afterwards. pUpdateDrawStatus is changed only through
    ''' StartFunction and pUpdateFunctionForm only through the AS_Element calls.
    ''' </summary>
    Public Sub ControlDesigner_Button_Clicked(ByVal pID As Integer, ByRef pUpdateDisplay As Boolean, ByRef pUpdateDrawStatus As Boolean, ByRef pUpdateFunctionForm As Boolean, ByVal pDrawEngine As AS_DrawEngine)
        Select Case AS_FunktionsManger.Funktion
            Case AS_FunktionsManger.AS_Funktion.Element
                Select Case pID
                    Case 19 'Neu
                        AS_Element.Neu_Clicked(pDrawEngine.ModelSpace, pUpdateDisplay, pUpdateFunctionForm)
                        pUpdateDisplay = True
                    Case 20 'Wieder markieren
                        AS_Element.WiederMarkieren_Clicked(pDrawEngine.ModelSpace, pUpdateDisplay, pUpdateFunctionForm)
                        pUpdateDisplay = True
                    ' The inner Select maps IDs 23 to 30 onto Funktion 1 to 8, the same numbers
                    ' given to these buttons and to radios 7 to 14 in UpdateControls. Funktion has
                    ' to be set before StartFunction runs.
                    Case 23 To 30
                        Select Case pID
                            Case 23 'Bearbeiten
                                AS_FunktionsManger.ElementProperties.Funktion = 1
                            Case 24 'Kopieren
                                AS_FunktionsManger.ElementProperties.Funktion = 2
                            Case 25 'Block Speichern
                                AS_FunktionsManger.ElementProperties.Funktion = 3
                            Case 26 'Verschieben
                                AS_FunktionsManger.ElementProperties.Funktion = 4
                            Case 27 'Trimmen 
                                AS_FunktionsManger.ElementProperties.Funktion = 5
                            Case 28 'Unterbrechen
                                AS_FunktionsManger.ElementProperties.Funktion = 6
                            Case 29 'Löschen
                                AS_FunktionsManger.ElementProperties.Funktion = 7
                            Case 30 'Ausblenden
                                AS_FunktionsManger.ElementProperties.Funktion = 8
                        End Select
                        AS_Element.StartFunction(pDrawEngine, pUpdateFunctionForm, pUpdateDrawStatus)
                        pUpdateDisplay = True
                End Select

        End Select
    End Sub

    ''' <summary>
    ''' Only stores the combo index (ID 15) or colour value (ID 16) in ElementProperties. It calls
    ''' nothing and sets no refresh flag, so these values take effect when other code reads them
    ''' later.
    ''' </summary>
    Public Sub ControlDesigner_SelectedItemChanged(ByVal pID As Integer, ByVal pValue As Double)
        Select Case AS_FunktionsManger.Funktion
            Case AS_FunktionsManger.AS_Funktion.Element
                Select Case pID
                    Case 15
                        AS_FunktionsManger.ElementProperties.NurMarkierElementTyp = pValue
                    Case 16
                        AS_FunktionsManger.ElementProperties.NurMarkierFarbe = pValue
                End Select
        End Select
    End Sub

#End Region

End Class
