Module M_Fichier_Import

    ''' <summary>
    ''' Retourne le nombre de fichiers à traiter 
    ''' </summary>
    ''' <param name="NbFichiersATraiter">Par référence Nombre de fichiers à traiter</param>
    ''' <returns>String - Statuts de retour de traitement</returns>
    ''' <remarks>Jira LWA_774 - 02/10/2013</remarks>
    Public Function F_NbFichiers(ByRef NbFichiersATraiter As Integer) As String
        Dim RetourFonction As String
        Const MsgCtrl As String = "Comptage des fichiers"

        Try
            Dim Trt As String = "OK"
            ' Reset first so every early exit leaves the caller with 0.
            NbFichiersATraiter = 0

            With TypFichImport
                ' Only "OUI" counts files on the FTP server. Any other value assumes exactly one
                ' file without contacting the server.
                If .PrendreTousFichiers = "OUI" Then
                    'Traitement de tous les fichiers 
                    S_EnCoursMenu(TraitementEnCours & " : " & MsgCtrl, -99, 0)
                    'Recherche des infos FTP à utiliser pour lire les fichiers d'import 
                    TypFtp = F_ChoixFTP_A_Utiliser(.Site, .Login, .Pwd, .NbEssaiMax)

                    ' Recherche du nombre de fichiers à traiter - LWA_1213 - 01/03/2016
                    RetourFonction = F_NbFichierFTP(.NomFichier, TypFtp.Site, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier, NbFichiersATraiter)
                    If RetourFonction <> "OK" Then
                        NbFichiersATraiter = 0
                        Return RetourFonction
                    End If

                    ' A connection problem still returns "OK" with 0 files, so callers must test
                    ' ProblemeFTP or the count.
                    If ProblemeFTP = True Then
                        S_EnCoursMenu("Problème de connection au site FTP")
                        NbFichiersATraiter = 0
                    Else
                        S_EnCoursMenu(TraitementEnCours & " : " & NbFichiersATraiter & " fichier(s) à traiter")
                    End If
                Else
                    'Traitement d'un seul fichier 
                    NbFichiersATraiter = 1
                End If
            End With

            ' Always "OK" on this path; failures return earlier or through the Catch.
            Return Trt

        Catch ex As Exception
            'Interception de l'erreur et écriture dans log 
            NbFichiersATraiter = 0
            Return F_InterceptionErreurs(ex)
        End Try

    End Function


    ''' <summary>
    ''' Download le fichier 
    ''' </summary>
    ''' <param name="NomFichierTrouve">Nom du fichier à download (récupéré du FTP et / ou décompressé)</param>
    ''' <param name="ExtensionFichier">Extension à traiter : CSV ou ZIP</param>
    ''' <returns>String - Contenu du fichier lu, vide en cas d'erreur</returns>
    ''' <remarks>Jira LWA_774 - 02/10/2013</remarks>
    ''' <remarks>Jira LWA_1037 - 27/05/2015 - Lecture des fichiers FTP en UTF7 </remarks>
    Public Function F_DownloadLectureContenuFichier(ByRef NomFichierTrouve As String, ByVal ExtensionFichier As String, Optional ByVal TypeCodage As String = "UTF8") As String

        Try
            Dim RetourFonction As String = "OK"
            Dim ContenuFichier As String
            Dim NomCompletFichier As String
            ' Starts empty and only the archive branch passes it to the decompression call before
            ' it is used in the path.
            Dim NomFichierFTP As String = ""

            'LANCEMENT DU DOWNLOAD
            NomFichierTrouve = F_Download(ExtensionFichier)
            'FIN DU DOWNLOAD

            'Pas de fichier download 
            If NomFichierTrouve = "" Then Return ""

            'controle du  downlaod
            If ProblemeFTP = True Then
                ' Returns the same empty string as "no file found", so only ProblemeFTP tells the
                ' two cases apart.
                S_EnCoursMenu("Problème de connection au site FTP")
                Return ""
            End If

            'Traitement du fichier downloadé et décompression si besoin 

            With TypFichImport
                'Gestion contenu fichier
                If (ExtensionFichier = "CSV" Or ExtensionFichier = "TXT") Then
                    ' Only CSV and TXT are read as downloaded; any other extension is treated as
                    ' an archive to unpack.
                    NomCompletFichier = .NomCompletFichier
                Else
                    'Décompression dans le répertoire local 
                    RetourFonction = F_DecompressionFichier(.NomCompletFichier, .CheminFichierLocal, NomFichierFTP)
                    If RetourFonction <> "OK" Then Return ""
                    'Suppression du fichier téléchargé sur le dossier local 
                    My.Computer.FileSystem.DeleteFile(.NomCompletFichier)
                    'Definition du fichier en-tête décompressé localement 
                    NomCompletFichier = .CheminFichierLocal & "\" & NomFichierFTP
                End If
            End With

            'Lecture des donnees du fichier and nettoyages des chaines - LWA_1037 - 27/05/2015
            S_EnCoursMenu(TraitementEnCours & " : Lecture du fichier")
            ContenuFichier = F_LectureFichierImport(NomCompletFichier, TypeCodage)

            Return ContenuFichier

        Catch ex As Exception
            'Interception de l'erreur et écriture dans log 
            Call F_InterceptionErreurs(ex)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Fonction de download
    ''' </summary>
    ''' <param name="ExtensionFichier">Extension du fichier à télécharger : CSV ou ZIP - Par défaut - CSV</param>
    ''' <returns>String - Nom du fichier download / vide = erreur</returns>
    ''' <remarks>Jira LWA_774 - 02/10/2013</remarks>
    Private Function F_Download(Optional ByVal ExtensionFichier As String = "CSV") As String
        Dim NomCompletFichier As String
        Dim NomCompletFichierFTP As String

        Try
            'Recherche des infos FTP à utiliser pour lire les fichiers d'import
            With TypFichImport
                TypFtp = F_ChoixFTP_A_Utiliser(.Site, .Login, .Pwd, .NbEssaiMax)

                'MAJ FTP
                Dim NomFichier As String
                Dim FichierDowloadOk As Boolean
                ' The lookup returns "Probleme FTP" on connection failure, an empty string when no
                ' file matches, otherwise the file name.
                NomFichier = F_RenvoieNomFichierCorrespondantFTP(.NomFichier, TypFtp.Site, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier, ExtensionFichier)

                If NomFichier = "Probleme FTP" Then
                    ProblemeFTP = True
                    FichierDowloadOk = False
                Else
                    ProblemeFTP = False
                    If NomFichier <> "" Then
                        FichierDowloadOk = True
                        NomCompletFichierFTP = TypFtp.Site & "/" & NomFichier
                        ' Sets the shared TypFichImport.NomCompletFichier, which
                        ' F_DownloadLectureContenuFichier reads right after this call, so the
                        ' download must run first.
                        .NomCompletFichier = .CheminFichierLocal & "\" & NomFichier
                        NomCompletFichier = .NomCompletFichier
                        ' ProblemeFTP is replaced by the download result, so the file name is
                        ' returned even when the transfer failed.
                        ProblemeFTP = F_DownloadFichierAvecEssai(NomCompletFichierFTP, NomCompletFichier, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier)
                    Else
                        FichierDowloadOk = False
                    End If
                End If

                ' On FTP failure this returns "Probleme FTP", not empty. Callers catch it only
                ' through the ProblemeFTP check that follows.
                Return NomFichier
            End With

        Catch ex As Exception
            'Interception de l'erreur et écriture dans log 
            Call F_InterceptionErreurs(ex)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Download le fichier 
    ''' </summary>
    ''' <param name="NomFichierSource">Chemin et nom du fichier source download</param>
    ''' <param name="NomFichierCible">Chemin et nom du fichier cible download</param>
    ''' <returns>String - Statuts de retour de traitement</returns>
    ''' <remarks>Jira LWA_774 - 02/10/2013</remarks>
    Public Function F_DownloadFichier(ByVal NomFichierSource As String, ByVal NomFichierCible As String) As String

        Try
            Dim RetourFonction As String = "OK"

            'Recherche des infos FTP à utiliser pour lire les fichiers d'import
            With TypFichImport
                TypFtp = F_ChoixFTP_A_Utiliser(.Site, .Login, .Pwd, .NbEssaiMax)

                ' The return value stays "OK"; a failed transfer shows only in ProblemeFTP.
                ProblemeFTP = F_DownloadFichierAvecEssai(NomFichierSource, NomFichierCible, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier)
            End With

            Return RetourFonction

        Catch ex As Exception
            'Interception de l'erreur et écriture dans log 
            Dim vMsgSuppl As String = ""
            ' Both paths are added to the log so a failed transfer can be traced to its files.
            vMsgSuppl = vMsgSuppl & "NomFichierSource : " & NomFichierSource & vbCrLf
            vMsgSuppl = vMsgSuppl & "NomFichierCible : " & NomFichierCible

            Return F_InterceptionErreurs(ex, , vMsgSuppl)
        End Try

    End Function

    ''' <summary>
    ''' Lecture du fichier FTP 
    ''' </summary>
    ''' <param name="NomCompletFichier">Nom complet du fichier à lire</param>
    ''' <returns>String - Contenu du fichier</returns>
    ''' <remarks>Jira LWA_1036 Lecture des fichiers FTP en UTF7 - 27/05/2015</remarks>
    Private Function F_LectureFichierImport(ByVal NomCompletFichier As String, ByVal TypeCodage As String) As String

        Try
            Dim ContenuFichier As String
            Dim ContenuFichierNettoye As String
            ' Any encoding other than UTF7 or AnsiDefaut falls back to the UTF8 reader.
            Select Case TypeCodage
                Case "UTF7"
                    ContenuFichier = F_LectureFichierUTF7(NomCompletFichier)

                Case "UTF8"
                    ContenuFichier = F_LectureFichier(NomCompletFichier)
                Case "AnsiDefaut"
                    'LWA_1609 - ANO 1526 - 19/10/2016 - Ajout d'une lecture spéciale pour les fichiers contenant des accents
                    ContenuFichier = F_LectureFichierAnsiDefaut(NomCompletFichier)

                Case Else
                    ContenuFichier = F_LectureFichier(NomCompletFichier)
            End Select

            'Supression des quotes éventuelles 
            ContenuFichierNettoye = Replace(ContenuFichier, """", "")
            ' Runs after every double quote has been removed, including quotes that delimited
            ' fields, so separators inside a field are no longer protected. Accent replacement
            ' comes before control-character removal.
            ContenuFichierNettoye = F_AntiAccent(ContenuFichierNettoye) ' LWA_1541 - ANO 1829 - 16/12/2016 - Remplacement des caracteres acccentués, spéciaux et ponctuation
            ContenuFichierNettoye = F_AntiCarac(ContenuFichierNettoye) 'LWA_1441 - ANO 1813 - 05/12/2016 - Suppression des caractères de controle

            Return ContenuFichierNettoye
        Catch ex As Exception
            'Interception de l'erreur et écriture dans log 
            Call F_InterceptionErreurs(ex)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Deletes the file on the FTP server with retries. Errors are only logged, and the caller gets
    ''' no status.
    ''' </summary>
    Public Sub S_SupFichier(ByVal NomFichier As String)
        Try
            Dim NbEssai As Integer = 1

            'Recherche des infos FTP à utiliser pour lire les fichiers d'import 
            TypFtp = F_ChoixFTP_A_Utiliser(TypFichImport.Site, TypFichImport.Login, TypFichImport.Pwd, TypFichImport.NbEssaiMax)

            'Suppression du fichier FTP avec essai 
            F_EffaceFichierFTPAvecEssai(NomFichier, TypFtp.Site, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier)

        Catch ex As Exception
            'Interception de l'erreur et écriture dans log 
            Call F_InterceptionErreurs(ex)
        End Try
    End Sub

End Module
