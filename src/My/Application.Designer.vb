Namespace My
    ' Startformular: die Standardinstanz von frmMain (AS_DrawInterface erreicht frmMain.splFunction2 darueber)
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.CyviNor.frmMain
        End Sub
    End Class
End Namespace
