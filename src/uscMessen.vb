''' <summary>
''' Zeigt MessenProperties: Status 0 ersten Punkt waehlen, 2 zweiten Punkt waehlen, 1 Ergebnis
''' bzw. der Fehler (ResultError 1..4).
''' </summary>
Public Class uscMessen

    Public Sub New(ByVal pDrawInterface As AS_DrawInterface)
        InitializeComponent()
        lblDraw.Text = AS_MultiLing.Text("uscMessen", 1, " Messen", "", "lblDraw")
        ' The shared MessenProperties are shown once here. Later changes appear only when
        ' UpdateControls is called again.
        UpdateControls()
    End Sub

    Public Sub UpdateControls()
        ' The result is cleared first, so a number shows only for Status 1 with ResultError 0.
        lblErgebnis.Text = ""
        ' A Status other than 0, 1 or 2 leaves lblStatus with its previous text but still clears
        ' lblErgebnis.
        Select Case AS_FunktionsManger.MessenProperties.Status
            Case 0
                lblStatus.Text = AS_MultiLing.Text("uscMessen", 2, "Ersten Punkt wählen", "", "lblStatus")
            Case 2
                lblStatus.Text = AS_MultiLing.Text("uscMessen", 3, "Zweiten Punkt wählen", "", "lblStatus")
            Case 1
                Select Case AS_FunktionsManger.MessenProperties.ResultError
                    Case 0
                        lblStatus.Text = AS_MultiLing.Text("uscMessen", 4, "Abstand", "", "lblStatus")
                        ' The format "0.000" gives three decimals, e.g. 0.6 becomes "0.600". It
                        ' uses the current culture's decimal separator.
                        lblErgebnis.Text = AS_FunktionsManger.MessenProperties.Result.ToString("0.000")
                    Case 1
                        lblStatus.Text = AS_MultiLing.Text("uscMessen", 5, "Linie zu Linie nicht messbar", "", "lblStatus")
                    Case 2
                        lblStatus.Text = AS_MultiLing.Text("uscMessen", 6, "Linie nicht parallel zur Ebene", "", "lblStatus")
                    Case 3
                        lblStatus.Text = AS_MultiLing.Text("uscMessen", 7, "Ebenen nicht parallel", "", "lblStatus")
                    ' ResultError 4, and any other value not matched above, ends here.
                    Case Else
                        lblStatus.Text = AS_MultiLing.Text("uscMessen", 8, "Keine gültige Auswahl", "", "lblStatus")
                End Select
        End Select
    End Sub
End Class
