''' <summary>
''' Main window for editing the base name and the data and backup folder paths, loading and saving
''' them through the ini routines, and launching the database job. Before saving or running, the
''' control values are trimmed and copied into the shared TypMemoIni structure, whereas reading
''' fills the controls from TypSpecifIni. The run button gets the job type and its file suffix, asks
''' for confirmation of a restore only when MemoPlanifier is False, then hands off to
''' F_TraitementSQL and treats any result other than "OK" as a failure. Most handlers wrap their
''' work in Try and pass exceptions to F_InterceptionErreurs, while the rest open modal dialogs or
''' route key and mouse events to shared routines.
''' </summary>
Public Class FrmMenu

#Region "Chargement de la page"
    Private Sub FrmMenu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' All start-up work is delegated here, so an exception during start-up goes to
            ' F_InterceptionErreurs and the form still loads.
            S_Main()
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
#End Region

#Region " Gestion des paramètres du fichier ini "
#Region "1/ Lecture des paramètres"
    Private Sub BtLireParam_Click(sender As System.Object, e As System.EventArgs) Handles BtLireParam.Click
        Try
            ' The read must come first, because the controls below are filled from TypSpecifIni as
            ' it stands after this call.
            S_LectureParamIniDivers()
            CBNomBase.Text = TypSpecifIni.NomBase
            TxtEmplacementDonnees.Text = TypSpecifIni.EmplacementDonnees
            TxtEmplacementSauvegarde.Text = TypSpecifIni.EmplacementSauvegarde
            ' The free backup name and free duplication fields are emptied so that values typed
            ' before the reload are not mixed with the reloaded settings.
            TxtNomSauvegarde.Text = ""
            TxtDuplicationLibre.Text = ""
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
#End Region

#Region "2/ Ecriture des paramètres Divers"
    Private Sub BtEcrireParam_Click(sender As System.Object, e As System.EventArgs) Handles BtEcrireParam.Click
        Try
            With TypMemoIni
                ' TypMemoIni must hold the trimmed values before the write call below, since the
                ' write routine is called with no arguments and only the shared structure carries
                ' them.
                .NomBase = Trim(CBNomBase.Text)
                .EmplacementDonnees = Trim(TxtEmplacementDonnees.Text)
                .EmplacementSauvegarde = Trim(TxtEmplacementSauvegarde.Text)
            End With
            S_EcritureParamIniDivers()
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
#End Region

#Region "3/ Selection des emplacements données et/ou des emplacements sauvegarde"
#Region "Selection emplacement sauvegarde"
    Private Sub BtEmplacementSauvegarde_Click(sender As System.Object, e As System.EventArgs) Handles BtEmplacementSauvegarde.Click
        Try
            If BoiteSelectionEmplacement.ShowDialog() <> DialogResult.OK Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            ' A chosen SelectedPath overwrites both the memory structure and the text box, so the
            ' choice takes effect at once without a save. A cancelled dialog changes nothing.
            TypMemoIni.EmplacementSauvegarde = BoiteSelectionEmplacement.SelectedPath
            TxtEmplacementSauvegarde.Text = TypMemoIni.EmplacementSauvegarde
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
#End Region

#Region "Selection emplacement données"
    Private Sub BtEmplacementDonnees_Click(sender As System.Object, e As System.EventArgs) Handles BtEmplacementDonnees.Click
        Try
            If BoiteSelectionEmplacement.ShowDialog() <> DialogResult.OK Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            ' Mirrors the backup-folder handler: only an OK result updates TypMemoIni and the text
            ' box together.
            TypMemoIni.EmplacementDonnees = BoiteSelectionEmplacement.SelectedPath
            TxtEmplacementDonnees.Text = TypMemoIni.EmplacementDonnees
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
#End Region
#End Region
#End Region

#Region "Quitter"
    Private Sub BtQuitter_Click(sender As System.Object, e As System.EventArgs) Handles BtQuitter.Click
        Try
            Me.Close()
            End
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
#End Region

#Region "Lancer le traitement"
    Private Sub BtGo_Click(sender As System.Object, e As System.EventArgs) Handles BtGo.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim TypeTraitementEnCours As String
            Dim Decision As MsgBoxResult
            Dim SuffixeNomFichier As String
            Dim MsgErreur As String = "OK"
            Dim TypeBase As String
            Dim MsgInfo As String

            With TypMemoIni
                ' The same trimmed copy as in the save handler is made here, so a run uses what is
                ' on screen even if the user never clicked save.
                .NomBase = Trim(CBNomBase.Text)
                .EmplacementDonnees = Trim(TxtEmplacementDonnees.Text)
                .EmplacementSauvegarde = Trim(TxtEmplacementSauvegarde.Text)
            End With


            TypeTraitementEnCours = ""
            SuffixeNomFichier = ""

            '' Acquisition du traitement à effectuer
            TypeTraitementEnCours = F_RechercheTypeTraitements()

            '' Confirmation avant restauration
            If TypeTraitementEnCours = "Restauration" And MemoPlanifier = False Then
                Decision = MsgBox("La restauration va remplacer votre base actuelle." & vbCrLf & vbCrLf & "Etes-vous sûr de vouloir continuer ?", MsgBoxStyle.Critical + MsgBoxStyle.OkCancel, "Attention !!!")
                If Decision = MsgBoxResult.Cancel Then
                    Me.Cursor = Cursors.Default
                    ' The wait cursor set at the top is reset before leaving, because this exit
                    ' skips the reset at the end of the Try block.
                    Exit Sub
                End If
            End If

            '' Acquisition du suffixe à utiliser (suivant le traitement à effectuer)
            SuffixeNomFichier = F_RechercheSuffixeNomFichier(TypeTraitementEnCours)

            '' Acquisition du type de base à traiter (Complete, Calculs, Test)
            TypeBase = "Complete"

            '' Traitements et affichages SGBD
            MsgErreur = F_TraitementSQL(TypeTraitementEnCours, SuffixeNomFichier, TypeBase, "INIT")

            'Gestion du message d'erreur
            '---------------------------
            If MsgErreur <> "OK" Then
                ' The failure message box is shown only for manual runs, matching the silent
                ' confirmation rule above.
                If MemoPlanifier = False Then
                    MsgInfo = "Le traitement à échoué." & vbCrLf & vbCrLf & _
                        "Merci de contacter Société Exemple au 00.00.00.00.00" & vbCrLf & _
                        "ou par mail en écrivant à ""contact@societe-exemple.example"" en précisant le contenu du message d'erreur."
                    MsgBox(MsgInfo, MsgBoxStyle.Critical)
                End If
            End If

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            ' The cursor is reset before the error handler runs, so the form is not left showing
            ' the wait cursor after a failure.
            Me.Cursor = Cursors.Default
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
#End Region

#Region "Duplication"
    Private Sub TxtDuplicationLibre_GotFocus(sender As Object, e As EventArgs) Handles TxtDuplicationLibre.GotFocus
        Try
            ' Focusing the free-text box selects its radio button, so typing a duplication name
            ' also picks that option.
            RBDuplicationLibre.Checked = True
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
#End Region

#Region "Gestion de la liste déroulante des bases"
    Private Sub CBNomBase_GotFocus(sender As Object, e As EventArgs) Handles CBNomBase.GotFocus
        Try
            Dim ListeReduite As Boolean
            ' The checkbox state is passed through as a plain Boolean to choose between the
            ' reduced and full base list.
            If CB_ListeReduite.Checked = True Then
                ListeReduite = True
            Else
                ListeReduite = False
            End If
            ' The list is rebuilt each time the combo box gains focus and emptied again when it
            ' loses focus, so it always reflects the checkbox state at the moment it is opened.
            S_MajListeBasesListeDeroulante("MenuPrincipal", ListeReduite)
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    Private Sub CBNomBase_LostFocus(sender As Object, e As EventArgs) Handles CBNomBase.LostFocus
        Try
            CBNomBase.Items.Clear()
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
#End Region

#Region "Acces au aux repertoires des fichiers INI et LOG"
    Private Sub FrmMenu_MouseDoubleClick(sender As Object, e As Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        Try
            S_FrmMenu_MouseDoubleClick()
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    Private Sub FrmMenu_KeyDown(sender As Object, Touche As KeyEventArgs) Handles Me.KeyDown
        Try
            ' KeyDown and KeyUp share one routine and are told apart only by the event-name string
            ' passed as the second argument.
            S_FrmMenu_GestionTouche(Touche, "KeyDown")
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    Private Sub FrmMenu_KeyUp(sender As Object, Touche As KeyEventArgs) Handles Me.KeyUp
        Try
            S_FrmMenu_GestionTouche(Touche, "KeyUp")
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    Private Sub BtAfficheFichIni_Click(sender As Object, e As EventArgs) Handles BtAfficheFichIni.Click
        ' Unlike most handlers here, this one has no Try, so an exception is not routed to
        ' F_InterceptionErreurs.
        S_AfficheFichierProgrammeSpecif("Ini")
    End Sub

    Private Sub BtAfficheFichLog_Click(sender As Object, e As EventArgs) Handles BtAfficheFichLog.Click
        S_AfficheFichierProgrammeSpecif("Log")
    End Sub
#End Region

#Region "Tests divers"
    Private Sub BtTestMsgErreur_Click(sender As Object, e As EventArgs) Handles BtTestMsgErreur.Click
        Try
            Dim Message As String
            Message = "Test de message d'erreur." & vbCrLf & vbCrLf & _
                        "Le message est le suivant... Blablabla, ceci est un test de message d'erreur que je fais assez long pour être affiché sur plusieurs lignes car autant tester jusqu'au bout."
            ' The confirmation box afterwards shows that the error routine returned control to the
            ' form.
            S_GestionConfirmErreur(Message, True, False)
            MsgBox("Message envoyé")
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

#End Region

#Region "Planifications"
    Private Sub BtBAT_Lie_Click(sender As Object, e As EventArgs) Handles BtBAT_Lie.Click
        ' TraitementEnCours is set before the modal dialog opens, so the value is already in place
        ' while FrmChoixBasesPlanif runs. The two buttons differ only in this value.
        TraitementEnCours = "BAT_Lie"
        FrmChoixBasesPlanif.ShowDialog()
    End Sub
    Private Sub BtBAT_Independant_Click(sender As Object, e As EventArgs) Handles BtBAT_Independant.Click
        TraitementEnCours = "BAT_Independant"
        FrmChoixBasesPlanif.ShowDialog()
    End Sub
#End Region

    Private Sub TxtNomSauvegarde_GotFocus(sender As Object, e As EventArgs) Handles TxtNomSauvegarde.GotFocus
        ' Focusing the free backup-name box selects RBNomLibre, in the same way as the duplication
        ' text box.
        RBNomLibre.Checked = True
    End Sub

    Private Sub BtListeUtilisateurs_Click(sender As Object, e As EventArgs) Handles BtListeUtilisateurs.Click
        FrmListeUtilisateurs.ShowDialog()
    End Sub
End Class
