''' <summary>
''' Choix des bases pour lesquelles les fichiers BAT (liés ou indépendants, suivant
''' TraitementEnCours) sont générés.
''' </summary>
Public Class FrmChoixBasesPlanif

    Private Sub FrmChoixBasesPlanif_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            S_AfficheListeBasesTotal_BAT()
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    Private Sub BtValider_Click(sender As Object, e As EventArgs) Handles BtValider.Click
        Try
            S_Fichiers_BAT(TraitementEnCours)
            Me.Close()
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    Private Sub BtFermer_Click(sender As Object, e As EventArgs) Handles BtFermer.Click
        Me.Close()
    End Sub

End Class
