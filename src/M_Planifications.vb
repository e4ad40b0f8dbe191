''' <summary>
''' Mémorise les traitements à planifier (TypPlanif) et les crée dans le planificateur de tâches
''' Windows par sa ligne de commande (schtasks).
''' </summary>
Module M_Planifications

    ''' <summary>
    ''' Ajoute une tâche à TypPlanif : Matin 07:00, Jour 13:00, Soir 20:00 ; la date de départ est
    ''' le premier jour pair ("Paire") ou impair ("Impaire") à partir d'aujourd'hui.
    ''' </summary>
    Public Function F_MemoTraitementPlanif(ByVal NomTraitement As String, ByVal NomFichier As String, ByVal Periode As String, _
                                           ByVal TypeSauvegarde As String, ByVal SuffixeNomFichier As String, ByVal Arguments As String) As String
        Try
            Dim Indice As Integer = 0
            Dim DateDepart As Date = Today
            If TypPlanif IsNot Nothing Then Indice = TypPlanif.Length
            ReDim Preserve TypPlanif(Indice)

            If (SuffixeNomFichier = "Paire" And DateDepart.Day Mod 2 <> 0) Or (SuffixeNomFichier = "Impaire" And DateDepart.Day Mod 2 = 0) Then
                DateDepart = DateDepart.AddDays(1)
            End If

            With TypPlanif(Indice)
                .NomTraitement = NomTraitement
                .NomFichierExeComplet = NomFichier
                .TypeSauvegarde = TypeSauvegarde
                .SuffixeNomFichier = SuffixeNomFichier
                .Arguments = Arguments
                Select Case Periode
                    Case "Jour"
                        .Horaire = "13:00"
                    Case "Soir"
                        .Horaire = "20:00"
                    Case Else
                        .Horaire = "07:00"
                End Select
                .DatePlanif = Format(DateDepart, "dd/MM/yyyy")
            End With

            Return "OK"
        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Tâche qui lance le programme lui-même avec les arguments du BAT de la base :
    ''' "BASE ; COMP|DIF ; Suffixe", le matin en complet, le jour en différentielle.
    ''' </summary>
    Public Function F_PreparationMemoTraitementPlanif_BAT_Lie(ByVal NomFichierExeComplet As String, ByVal NomFichierExeSeul As String, ByVal NomBase As String, _
                                                              ByVal TypeSauvegarde As String, ByVal SuffixeNomFichier As String) As String
        Try
            Dim NomTraitement As String = NomFichierExeSeul & "_" & NomBase & "_" & TypeSauvegarde & "_" & SuffixeNomFichier
            If TypeSauvegarde = "Differentielle" Then
                Return F_MemoTraitementPlanif(NomTraitement, NomFichierExeComplet, "Jour", TypeSauvegarde, SuffixeNomFichier, NomBase & " ; DIF ; " & SuffixeNomFichier)
            End If
            Return F_MemoTraitementPlanif(NomTraitement, NomFichierExeComplet, "Matin", TypeSauvegarde, SuffixeNomFichier, NomBase & " ; COMP ; " & SuffixeNomFichier)
        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Demande une fois le compte Windows qui exécute les tâches, crée chaque tâche de TypPlanif
    ''' (tous les deux jours, à sa date et son heure) puis vide TypPlanif.
    ''' </summary>
    Public Function F_Planification_BAT() As String
        Dim Arguments As String = ""
        Try
            If TypPlanif Is Nothing Then Return "OK"

            Utilisateur = InputBox("Compte Windows qui exécute les tâches (DOMAINE\Utilisateur) :", "Planification automatique...", Environment.UserName)
            MotDePasse = InputBox("Mot de passe du compte " & Utilisateur & " :", "Planification automatique...")

            For Each Tache As StrucPlanif In TypPlanif
                Arguments = "/Create /F /TN """ & Tache.NomTraitement & """ /TR """ & Trim(Tache.NomFichierExeComplet & " " & Tache.Arguments) & """ " & _
                            "/SC DAILY /MO 2 /SD " & Tache.DatePlanif & " /ST " & Tache.Horaire & " /RU """ & Utilisateur & """ /RP """ & MotDePasse & """"
                Using Commande As Process = Process.Start(New ProcessStartInfo("schtasks", Arguments) With {.UseShellExecute = False, .CreateNoWindow = True})
                    Commande.WaitForExit()
                    If Commande.ExitCode <> 0 Then Throw New Exception("La planification de la tâche " & Tache.NomTraitement & " a échoué (code " & Commande.ExitCode & ").")
                End Using
            Next

            TypPlanif = Nothing
            Return "OK"
        Catch ex As Exception
            TypPlanif = Nothing
            Return F_InterceptionErreurs(ex, Replace(Arguments, MotDePasse, "****"), "")
        End Try
    End Function

End Module
