''' <summary>
''' Zeigt ProjektProperties (Projektart, Bauherr, Projekt, Ort, Strasse aus den Schluesseln 900-904).
''' </summary>
Public Class uscProjekt

    Public Sub New(ByVal pDrawInterface As AS_DrawInterface)
        InitializeComponent()
        lblDraw.Text = AS_MultiLing.Text("uscProjekt", 1, " Projekt", "", "lblDraw")
        lblType.Text = AS_MultiLing.Text("uscProjekt", 2, "Projektart", "", "lblType")
        lblBauherr.Text = AS_MultiLing.Text("uscProjekt", 3, "Bauherr", "", "lblBauherr")
        lblProjekt.Text = AS_MultiLing.Text("uscProjekt", 4, "Projekt", "", "lblProjekt")
        lblOrt.Text = AS_MultiLing.Text("uscProjekt", 5, "Ort", "", "lblOrt")
        lblStrasse.Text = AS_MultiLing.Text("uscProjekt", 6, "Straße", "", "lblStrasse")
        ' The constructor fills the value labels at once from the shared ProjektProperties. A
        ' project loaded later needs another UpdateControls call.
        UpdateControls()
    End Sub

    Public Sub UpdateControls()
        With AS_FunktionsManger.ProjektProperties
            ' Every type other than Treppe, whatever its value, is shown as Geschossbau.
            If .Type = AS_FunktionsManger.AS_ProjektProperties.ENUM_ProjektType.Treppe Then
                lblTypeWert.Text = AS_MultiLing.Text("uscProjekt", 7, "Treppe", "", "lblTypeWert")
            Else
                lblTypeWert.Text = AS_MultiLing.Text("uscProjekt", 8, "Geschossbau", "", "lblTypeWert")
            End If
            ' These four values are shown as stored, without translation. Setting a Label's Text
            ' to Nothing shows an empty label.
            lblBauherrWert.Text = .Bauherr
            lblProjektWert.Text = .Projekt
            lblOrtWert.Text = .Ort
            lblStrasseWert.Text = .Strasse
        End With
    End Sub
End Class
