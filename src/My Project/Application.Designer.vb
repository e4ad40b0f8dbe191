Namespace My

    ''' <summary>
    ''' Démarrage du programme : FrmMenu est la feuille principale (FrmMenu_Load appelle S_Main).
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SauveBaseSQL.FrmMenu
        End Sub

    End Class

End Namespace
