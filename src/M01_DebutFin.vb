''' <summary>
''' Frames a processing run. F_TraitementsDebut stamps the start time, zeroes the shared incident
''' counter, clears the FTP problem flag and both file descriptors, and shows the wait cursor. It
''' must run first, because the closing functions read the start time and the incident count.
''' F_TraitementsFinauxAvecOuSansHistorisation then optionally logs the run to SQL, renames the
''' imported FTP file if the run failed, and hands over to F_TraitementsFin. F_TraitementsFin builds
''' the summary, restores the cursor and shows the summary unless the run is scheduled. Each
''' function returns "OK" or whatever F_InterceptionErreurs returns.
''' </summary>
Module M01_DebutFin
    Public Function F_TraitementsDebut() As String
        Try
            Dim Rep As String = "OK"

            TempsDebutTraitements = Now
            FrmMenu.Cursor = Cursors.WaitCursor
            NbIncidentsTraitements = 0
            ProblemeFTP = False

            ' The descriptors are reset so that F_NeutralisationFTP only acts on a file set during
            ' this run.
            TypFichImport = Nothing
            TypFichExport = Nothing

            S_EnCoursLabel("", -99, 0)

            Return Rep
        Catch Except As Exception
            Return F_InterceptionErreurs(Except, "", "")
        End Try

    End Function

    Public Function F_TraitementsFinauxAvecOuSansHistorisation(ByVal NbElements As Long, _
                                                      ByVal TraitementEnCours As String, _
                                                      ByVal HistoriqueTraitementsSQL As String, _
                                                      ByVal MsgRetour As String) As String
        Try
            '' Sauvegarde de la ligne de suivi en Base de Données ou Access 
            Dim Rep As String = "OK"

            TempsFinTraitements = Now
            ' Logging happens only for the exact text "OUI". A logging failure returns at once,
            ' skipping FTP neutralisation and the summary.
            If HistoriqueTraitementsSQL = "OUI" Then
                Rep = F_MemoriseFinTraitements(ConnexSQL, NomTableSuivi, TraitementEnCours, _
                                                      NbElements, MsgRetour, TempsDebutTraitements, TempsFinTraitements)
                If Rep <> "OK" Then Return Rep
            End If

            ''''''''''''''''''''''''''''''''' Neutralisation FTP si Erreur Traitement
            Rep = F_NeutralisationFTP(MsgRetour)
            If Rep <> "OK" Then Return (Rep)

            Rep = F_TraitementsFin(NbElements, TraitementEnCours, MsgRetour, TempsFinTraitements)
            If Rep <> "OK" Then Return (Rep)

            Return (Rep)

        Catch Except As Exception
            Return F_InterceptionErreurs(Except, "", "")
        End Try

    End Function
    Public Function F_NeutralisationFTP(ByVal MsgRetour As String) As String
        Try
            ''''''''''''''''''''''''''''''''' Neutralisation FTP si Erreur Traitement
            Dim Rep = "OK"
            If MsgRetour <> "OK" And Not ProblemeFTP And TypFtp.Site <> "" And TypFichImport.NomCompletFichier <> "" Then
                Dim FichFtp As String = TypFtp.Site + "/" + TypFichImport.NomFichierEnCours
                Dim NewFichFtp As String = TypFichImport.NomFichierEnCours + ".Prob"
                F_RenommeFichierFTP(FichFtp, NewFichFtp)
            End If

            ' The rename's result is not checked, so this returns "OK" unless an exception is
            ' thrown.
            Return Rep

        Catch Except As Exception
            Return F_InterceptionErreurs(Except, "", "")
        End Try

    End Function

    Public Function F_TraitementsFin(ByVal NbElements As Long, _
                                     ByVal TraitementEnCours As String, _
                                     ByVal MsgRetour As String, _
                                     Optional ByVal TempsFinTraitements As Date = #1/1/1900#) As String
        Try
            Dim Rep As String = "OK"

            ' Both the default 1/1/1900 and Date.MinValue mean no end time was given, so the
            ' current time is used instead.
            If TempsFinTraitements = #1/1/1900# Or TempsFinTraitements = Date.MinValue Then TempsFinTraitements = Now
            Dim TmpsPasser As String = F_TempsPasser(TempsDebutTraitements, TempsFinTraitements)

            Dim MessFinal As String = TraitementEnCours + vbCrLf + vbCrLf
            MessFinal = MessFinal & NbIncidentsTraitements & " Incident(s) - Traitements Terminé." + vbCrLf + vbCrLf
            ' A count of zero or less produces the "Aucun Elément" line.
            If NbElements > 0 _
                Then MessFinal = MessFinal & NbElements & " Eléments traités." & vbCrLf + vbCrLf _
                Else MessFinal = MessFinal & "Aucun Elément à traiter." & vbCrLf + vbCrLf
            If MsgRetour <> "OK" Then MessFinal = MessFinal & "Problème : " & MsgRetour & vbCrLf + vbCrLf
            MessFinal = MessFinal & "Durée : " & TmpsPasser

            S_GestionConfirmErreur(MessFinal, True, True)
            FrmMenu.Cursor = Cursors.Default
            ' Scheduled runs show no box. The error icon depends only on the incident counter, not
            ' on MsgRetour.
            If Not MemoPlanifier _
            Then If NbIncidentsTraitements = 0 _
                     Then MessageBox.Show(MessFinal, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information) _
                     Else MessageBox.Show(MessFinal, "Attention", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return (Rep)

        Catch Except As Exception
            Return F_InterceptionErreurs(Except, "", "")
        End Try

    End Function
End Module
