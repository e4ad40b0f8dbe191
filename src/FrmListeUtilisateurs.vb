''' <summary>
''' Lists users through M_Traitements for the base named in CBNomBase, starting with the value
''' "_TOUTES_" when the form loads. CBNomBase gets its items from M_Traitements each time it gains
''' focus and is emptied when it loses focus, so the dropdown is rebuilt on every entry. After a
''' refresh or a change of selection, BtLiberation is enabled only when the user count is 0.
''' BtLiberation then passes the chosen base name to S_LiberationUtilisateur.
''' </summary>
Public Class FrmListeUtilisateurs

    Private Sub BtFermer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtFermer.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' BtLiberation starts disabled, and a literal 0 is passed in place of a count variable. The
    ''' button therefore stays off until a refresh or a selection runs the count test.
    ''' </summary>
    Private Sub FrmListeUtilisateurs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Désactivation des boutons
        Me.BtLiberation.Enabled = False

        'Affichage des utilisateurs
        M_Traitements.S_AfficheListeUtilisateurs("_TOUTES_", 0)

        'Valorisation de la liste de validation
        Me.CBNomBase.Text = "_TOUTES_"

    End Sub

    Private Sub BtRaffraichir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtRaffraichir.Click

        ' Starts at 0. If S_AfficheListeUtilisateurs writes no count back, the test below still
        ' sees 0 and enables BtLiberation.
        Dim NombreUtilisateurs As Integer

        '   Rafraichissement de la liste
        M_Traitements.S_AfficheListeUtilisateurs(Me.CBNomBase.Text, NombreUtilisateurs)

        '   Gestion du bouton
        If NombreUtilisateurs = 0 Then

            Me.BtLiberation.Enabled = True

        Else

            Me.BtLiberation.Enabled = False

        End If

    End Sub

    Private Sub CBNomBase_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBNomBase.GotFocus

        ' Set from CB_ListeReduite on every focus, so the rebuilt list follows the checkbox's
        ' current state.
        Dim ListeReduite As Boolean

        Try

            If Me.CB_ListeReduite.Checked Then

                ListeReduite = True

            Else

                ListeReduite = False

            End If


            '---------------------------------------------------------------
            '   Remplissage de la ComboBox
            '---------------------------------------------------------------
            M_Traitements.S_MajListeBasesListeDeroulante("ListeUtilisateur", ListeReduite)

        Catch Ex As Exception

            'Gestion des erreurs
            M04_GestionErreurs.F_InterceptionErreurs(Ex, "", "")

        End Try

    End Sub

    Private Sub CBNomBase_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBNomBase.LostFocus

        Try


            '---------------------------------------------------------------
            '   Effacement du contenu de la ComboBox
            '---------------------------------------------------------------
            Me.CBNomBase.Items.Clear()

        Catch Ex As Exception

            'Gestion des erreurs
            M04_GestionErreurs.F_InterceptionErreurs(Ex, "", "")

        End Try

    End Sub

    Private Sub CBNomBase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBNomBase.SelectedIndexChanged

        ' Same steps as BtRaffraichir_Click, run when a base is picked in the dropdown.
        Dim NombreUtilisateurs As Integer

        '   Rafraichissement de la liste
        M_Traitements.S_AfficheListeUtilisateurs(Me.CBNomBase.Text, NombreUtilisateurs)

        '   Gestion du bouton
        If NombreUtilisateurs = 0 Then

            Me.BtLiberation.Enabled = True

        Else

            Me.BtLiberation.Enabled = False

        End If

    End Sub

    Private Sub BtLiberation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtLiberation.Click

        '   Libération de la base
        M_Traitements.S_LiberationUtilisateur(Me.CBNomBase.Text)

        ' Shown once the call returns; no result from it is checked here.
        MsgBox("Traitement effectué avec succès.", MsgBoxStyle.Information)

    End Sub

End Class
