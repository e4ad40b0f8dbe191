Module M_Fichier_Export

    ''' <summary>
    '''  génération d'un fichier d'export avec des lignes écrites à partir d'un tableau de données 
    ''' </summary>
    ''' <param name="PremiereLigneFichier">Ligne de titre du tableau de données</param>
    ''' <param name="TabDonnee">Tableau de données à export</param>
    ''' <returns>String - Statuts de retour de traitement</returns>
    ''' <remarks>Jira LWA_778 - 01/10/2013</remarks>
    Public Function F_GestionTabFichierExport(ByVal PremiereLigneFichier As String, ByVal TabDonnee() As String) As String
        ' Stays "OK" unless a step fails, and a failed FTP upload does not change it. Upload
        ' failure is reported only through ProblemeFTP.
        Dim RetourFonction As String = "OK"

        Try
            Dim NomFichier As String
            Dim NomCompletFichierCsv As String
            Dim ChemNomFichZip As String 'LWA_875 - 30/07/2014
            Dim DerniereLigneFichier As String 'LWA_875 - 04/08/2014

            With TypFichExport
                'Gestion contenu fichier
                'Intégration Date & Heure dans nom du fichier : LWA_795 02/05/2014
                If .NomFichierAvecDateHeure = "OUI" Then
                    ' Appends 14 digits, year down to second, with no separator, so two exports in
                    ' the same second get the same name.
                    NomFichier = .NomFichier & Format(Now, "yyyyMMddHHmmss")
                Else
                    NomFichier = .NomFichier
                End If
                ' For ZIP the file is first written locally as .CSV and only then compressed, so
                ' NomFichier keeps a three-letter extension that later steps rely on.
                If .ExtensionFichier <> "ZIP" Then
                    NomFichier = NomFichier & "." & .ExtensionFichier
                Else
                    NomFichier = NomFichier & ".CSV"
                End If
                ' Stored in the shared TypFichExport, so it stays visible after this call returns.
                .NomCompletFichier = .CheminFichierLocal & "\" & NomFichier

                'Ajout de la derniere ligne du fichier (cas d'une réécriture de la dernière ligne entièrement audité) - LWA_1047 - 30/06/2015
                DerniereLigneFichier = F_RenvoieDerniereLigneExport(.DerniereLigneFichier)

                'Ecriture du fichier csv  pour intégration 
                RetourFonction = M_Fichier.F_PreparationEcritureFichierTab(PremiereLigneFichier, TabDonnee, DerniereLigneFichier, .NomCompletFichier)
                ' Stops before compression and upload, so a failed write never reaches the FTP
                ' server.
                If RetourFonction <> "OK" Then Return RetourFonction

                'Compression si besoin 
                If .ExtensionFichier = "ZIP" Then
                    'Nom du fichier en-tête à compresser 
                    ChemNomFichZip = Mid(.NomCompletFichier, 1, Len(.NomCompletFichier) - 3) & "zip"
                    ' The zip path is the CSV path with its last three characters replaced, e.g.
                    ' "D:\Exp\VENTE.CSV" gives "D:\Exp\VENTE.zip". This only works while the
                    ' extension is exactly three letters.
                    RetourFonction = M05_ZipUnzip.F_CompressionFichier(.NomCompletFichier, ChemNomFichZip)
                    If RetourFonction <> "OK" Then Return RetourFonction
                    'Suppression du fichier CSV
                    My.Computer.FileSystem.DeleteFile(.NomCompletFichier)
                    ' The CSV has just been deleted, so from here on the zip is the only local
                    ' file to upload.
                    NomCompletFichierCsv = ChemNomFichZip
                Else
                    NomCompletFichierCsv = .NomCompletFichier
                End If

                'Recherche des infos FTP à utiliser pour l'envoi du fichier d'export 
                TypFtp = F_ChoixFTP_A_Utiliser(.Site, .Login, .Pwd, .NbEssaiMax)

                'Envoi du fichier sur le FTP 
                If .EnvoiFTP = "NON" Then
                    ' Only the exact value "NON" skips the upload, and old files are then never
                    ' purged. Any other value, including empty, sends the file.
                    S_EnCoursMenu(TraitementEnCours & " - PAS D'ENVOI du fichier sur le FTP")
                Else
                    S_EnCoursMenu(TraitementEnCours & " - Envoi du fichier sur le FTP")
                    'Gestion du nom du fichier à charger sur le FTP
                    Dim NomCompletFichierFTP As String
                    'Intégration Date & Heure dans nom du fichier : LWA_795 02/05/2014
                    If (.NomFichierAvecDateHeure = "OUI") Then
                        If (.ExtensionFichier = "ZIP") Then
                            ' Built from the local timestamped name so the remote zip matches the
                            ' local one.
                            NomCompletFichierFTP = TypFtp.Site & "/" & Mid(NomFichier, 1, Len(NomFichier) - 3) & "zip"
                        Else
                            NomCompletFichierFTP = TypFtp.Site & "/" & NomFichier
                        End If
                    Else
                        If (.ExtensionFichier = "ZIP") Then
                            ' Without a timestamp the remote name is the fixed base name, the same
                            ' on every export.
                            NomCompletFichierFTP = TypFtp.Site & "/" & .NomFichier & ".zip"
                        Else
                            ' NomFichier already ends with the configured extension here.
                            NomCompletFichierFTP = TypFtp.Site & "/" & NomFichier
                        End If
                    End If

                    S_EnCoursMenu("Traitement Envoi du fichier")
                    ' Overwrites the shared ProblemeFTP; True means the upload still failed after
                    ' NbEssaiMax attempts.
                    ProblemeFTP = F_UploadFichierAvecEssai(NomCompletFichierCsv, NomCompletFichierFTP, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier)

                    ' Old files are purged only after a successful upload, so a failed send leaves
                    ' the local history intact.
                    If ProblemeFTP = False Then
                        'Si on est en mode phase test : on ne supprime pas les fichiers obsolètes 
                        If TypFichExport.PhaseTest = "NON" Then
                            'Supression des anciens fichiers CSV y compris les fichiers des colaborateurs exclus - LWA_1113 - 27/07/2015
                            RetourFonction = F_SuppressionAncienFichier(.NomFichier, .CheminFichierLocal, .NbJoursHistoriqueFichierAGarder, "CSV")
                            ' Both the CSV and the ZIP history are purged with the same day count;
                            ' a CSV purge failure skips the ZIP purge.
                            If RetourFonction <> "OK" Then Return RetourFonction

                            'Suppression des anciens fichiers ZIP
                            RetourFonction = F_SuppressionAncienFichier(.NomFichier, .CheminFichierLocal, .NbJoursHistoriqueFichierAGarder, "ZIP")
                            If RetourFonction <> "OK" Then Return RetourFonction
                        End If
                    End If

                End If
            End With

            Return RetourFonction

        Catch ex As Exception
            'Interception de l'erreur et écriture dans log 
            Return F_InterceptionErreurs(ex)
        End Try

    End Function


    ''' <summary>
    '''  génération d'un fichier d'export avec 1 ligne toute faite 
    ''' </summary>
    ''' <param name="PremiereLigneFichier">Ligne de titre du tableau de données</param>
    ''' <param name="DonneesSage">Tableau de données à export</param>
    ''' <returns>String - Statuts de retour de traitement</returns>
    ''' <remarks>Jira LWA_775 - 02/10/2013</remarks>
    Public Function F_GestionFichierExport(ByVal PremiereLigneFichier As String, ByVal DonneesSage As String) As String
        Dim RetourFonction As String = "OK"

        Try
            Dim NomFichier As String
            Dim NomCompletFichierCsv As String
            'LWA_875 - 30/07/2014
            Dim ChemNomFichZip As String
            Dim DerniereLigneFichier As String ' LWA_875 - 04/08/2014
            Dim ContenuFichier As String 'LWA_883 - 04/08/2014

            With TypFichExport
                'Gestion contenu fichier
                'Note : nom du fichier sera formé du nom de fichier + YYYMMDDHHMMss
                NomFichier = .NomFichier & Format(Now, "yyyyMMddHHmmss") & ".CSV"
                ' Unlike the table export, the local name here always carries the timestamp and
                ' always ends in .CSV, whatever NomFichierAvecDateHeure says.
                .NomCompletFichier = .CheminFichierLocal & "\" & NomFichier

                'Formation du  contenu du fichier 
                DerniereLigneFichier = F_RenvoieDerniereLigneExport(.DerniereLigneFichier)
                ' Parts are joined with no separator, so the header and DonneesSage must already
                ' end with their own line breaks. Only the last line gets its CRLF from the
                ' helper.
                ContenuFichier = PremiereLigneFichier & DonneesSage & DerniereLigneFichier
                RetourFonction = M_Fichier.F_PreparationEcritureFichier(ContenuFichier, .NomCompletFichier)
                If RetourFonction <> "OK" Then Return RetourFonction

                'Compression si besoin 
                If .ExtensionFichier = "ZIP" Then
                    'Nom du fichier en-tête à compresser 
                    ChemNomFichZip = Mid(.NomCompletFichier, 1, Len(.NomCompletFichier) - 3) & "zip"
                    RetourFonction = M05_ZipUnzip.F_CompressionFichier(.NomCompletFichier, ChemNomFichZip)
                    If RetourFonction <> "OK" Then Return RetourFonction
                    ' The CSV is not deleted after zipping, so both files remain locally until the
                    ' history purge removes them.
                    NomCompletFichierCsv = ChemNomFichZip
                Else
                    NomCompletFichierCsv = .NomCompletFichier
                End If

                'Recherche des infos FTP à utiliser pour l'envoi du fichier d'export 
                TypFtp = F_ChoixFTP_A_Utiliser(.Site, .Login, .Pwd, .NbEssaiMax)

                'Envoi du fichier sur le FTP 
                If .EnvoiFTP = "NON" Then
                    S_EnCoursMenu(TraitementEnCours & " - PAS D'ENVOI du fichier sur le FTP")
                Else
                    S_EnCoursMenu(TraitementEnCours & " - Envoi du fichier sur le FTP")
                    'Gestion du nom du fichier à charger sur le FTP
                    Dim NomCompletFichierFTP As String
                    'MAJ LWA_775 
                    If (.NomFichierAvecDateHeure = "OUI") Then
                        If (.ExtensionFichier = "ZIP") Then
                            NomCompletFichierFTP = TypFtp.Site & "/" & Mid(NomFichier, 1, Len(NomFichier) - 3) & "zip"
                        Else
                            NomCompletFichierFTP = TypFtp.Site & "/" & NomFichier
                        End If
                    Else
                        If (.ExtensionFichier = "ZIP") Then
                            NomCompletFichierFTP = TypFtp.Site & "/" & .NomFichier & ".zip"
                        Else
                            ' The remote name drops the timestamp the local file carries, so every
                            ' send uses the same remote name.
                            NomCompletFichierFTP = TypFtp.Site & "/" & .NomFichier & ".CSV"
                        End If
                    End If

                    S_EnCoursMenu("Traitement Envoi du fichier")
                    ProblemeFTP = F_UploadFichierAvecEssai(NomCompletFichierCsv, NomCompletFichierFTP, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier)

                    If ProblemeFTP = False Then
                        'Si on est en mode phase test : on ne supprime pas les fichiers obsolètes 
                        If TypFichExport.PhaseTest = "NON" Then
                            'Supression des anciens fichiers CSV y compris les fichiers des colaborateurs exclus - LWA_1113 - 27/07/2015
                            RetourFonction = F_SuppressionAncienFichier(.NomFichier, .CheminFichierLocal, .NbJoursHistoriqueFichierAGarder, "CSV")
                            If RetourFonction <> "OK" Then Return RetourFonction

                            'Suppression des anciens fichiers ZIP
                            RetourFonction = F_SuppressionAncienFichier(.NomFichier, .CheminFichierLocal, .NbJoursHistoriqueFichierAGarder, "ZIP") '' LWA_875 - 30/07/2014
                            If RetourFonction <> "OK" Then Return RetourFonction
                        End If
                    End If
                End If
            End With

            Return RetourFonction

        Catch ex As Exception
            'Interception de l'erreur et écriture dans log 
            Return F_InterceptionErreurs(ex)
        End Try

    End Function

    ''' <summary>
    ''' Renvoi la définiton de la derniere ligne de fichier
    ''' </summary>
    ''' <param name="DerniereLigneFichier">Derniere ligne du fichier traitée en format CSV</param>
    ''' <returns>Chaine de la derniere definition traitée</returns>
    ''' <remarks>Jira LWA_875 - 04/08/2014</remarks>
    ''' <remarks>LWA_1047 - 30/06/2015 - Modif de la définition de la derniere ligne du fichier avec suppression du controle de la taille de la ligne </remarks>
    Private Function F_RenvoieDerniereLigneExport(ByVal DerniereLigneFichier As String) As String
        Try
            Dim DerniereLigne As String = ""
            ' An empty setting adds nothing, so no blank line is appended. Otherwise the value is
            ' trimmed and given CRLF, e.g. "  FIN " gives "FIN" & vbCrLf.
            If (DerniereLigneFichier <> "") Then DerniereLigne = Trim(DerniereLigneFichier) & vbCrLf
            Return DerniereLigne
        Catch ex As Exception
            Call F_InterceptionErreurs(ex)
            ' On error the export goes on without a last line instead of failing.
            Return ""
        End Try
    End Function

End Module
