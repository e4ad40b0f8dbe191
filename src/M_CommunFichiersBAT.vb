' Generates the backup batch files for the SQL Server databases and can hand them to scheduling.
' S_Fichiers_BAT drives the sequence. It asks whether to schedule, then copies the bases checked
' in FrmChoixBasesPlanif into TabListeBase. It then creates a subfolder beside the executable and
' writes into it six periodic files, one manual file per checked base and two master files, with
' content built by M_Fichiers_BAT_Independant in an independent or a linked variant. Every step
' returns the string "OK" on success, and each caller stops at the first other value.
' PlanificationDemande and TabListeBase are shared state and must be set before any file is built.
Imports System.IO
Imports System.Reflection
Imports System.Data.Odbc

''' <summary>
''' Ce module gère la création des fichiers BAT de sauvegarde
''' </summary>
''' <remarks>Gestion des Fichiers BAT</remarks>
Module M_CommunFichiersBAT

    ''' <summary>
    ''' Entry point for the generation; TraitementEnCours is either "BAT_Independant" or the linked
    ''' variant and decides the folder and the content. The order of the steps matters:
    ''' PlanificationDemande must be known before files are created so each scheduled file gets
    ''' recorded, and TabListeBase must be filled before the manual files are written.
    ''' </summary>
    Public Sub S_Fichiers_BAT(TraitementEnCours As String)
        '---------------------------------------------------------------------
        ' Procédure     : S_Fichiers_BAT
        ' Objet         : Gère la création des fichiers BAT
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Try
            'Gestion de la planification ----------------------------------------------
            ResultStr = F_MemoPlanificationDemande()
            If Not ResultStr = "OK" Then
                Exit Sub
            End If

            'Mémorisation de la liste des bases cochées --------------------------------
            ResultStr = M_CommunFichiersBAT.F_MemoListeBaseCocher()
            If Not ResultStr = "OK" Then
                Exit Sub
            End If

            'Gestion des Fichiers BAT --------------------------------------------------
            ResultStr = F_GestionFichiersBat(TraitementEnCours)
            If Not ResultStr = "OK" Then
                Exit Sub
            End If

            'Planification des traitements ---------------------------------------------
            If PlanificationDemande = MsgBoxResult.Yes Then    'Affichage de la frame de planification
                ResultStr = M_Planifications.F_Planification_BAT()
                If Not ResultStr = "OK" Then
                    Exit Sub
                End If
            End If

            If ResultStr = "OK" Then
                MsgBox("Fichiers BAT généré.", vbInformation)
            Else
                MsgBox("Problème lors de la génération des Fichiers BAT", vbCritical)
            End If

        Catch ex As Exception
            ' The string returned by F_InterceptionErreurs is discarded here, and no confirmation
            ' message is shown after an error.
            M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The answer is stored in PlanificationDemande, where the scheduling steps test it against Yes.
    ''' DefaultButton2 makes No the default, so pressing Enter does not schedule anything. The
    ''' function returns "OK" whatever the answer is.
    ''' </summary>
    Public Function F_MemoPlanificationDemande() As String
        '---------------------------------------------------------------------
        ' Procédure     : F_MemoPlanificationDemande
        ' Objet         : Gère la planification des tâches
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Try
            PlanificationDemande = MsgBox("Voulez-vous planifier les traitements ?", MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Planification automatique...")

            Return ResultStr
        Catch ex As Exception
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Returns "OK" once the folder exists and every file was written; otherwise it returns the
    ''' first error string from a later step or from F_InterceptionErreurs.
    ''' </summary>
    Private Function F_GestionFichiersBat(TraitementEnCours As String) As String
        '---------------------------------------------------------------------
        ' Procédure     : F_GestionFichiersBat
        ' Objet         : Gère la création des fichiers BAT
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Dim NomFichierExeComplet As String
        Dim BlnExiste As Boolean = False
        Dim NomDossier As String
        Dim TypeDossier As String
        ' "BAT_Independant" gives the folder LanceAutoIndependant, and any other value gives
        ' LanceAutoLie.
        If TraitementEnCours = "BAT_Independant" Then
            TypeDossier = "LanceAutoIndependant"
        Else
            TypeDossier = "LanceAutoLie"
        End If
        Try
            NomFichierExeComplet = Assembly.GetExecutingAssembly().Location
            ' The result is used as the application's folder, and the LanceAuto subfolder is
            ' appended to it below.
            Dim NomDossierSeul As String = M_Fichier.F_DecrypteNomDossierSeul(NomFichierExeComplet)
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            '------------------------------------------------------------------------------------------------------------------------------
            '---Vérifie s'il existe le dossier de traitement sous le dossier de l'application, le créer s'il n'existe pas
            '------------------------------------------------------------------------------------------------------------------------------
            NomDossier = NomDossierSeul + "\" + TypeDossier
            ' The subfolder is created only when it is missing, so later runs reuse the same
            ' folder.
            BlnExiste = My.Computer.FileSystem.DirectoryExists(NomDossier)
            If BlnExiste = False Then
                My.Computer.FileSystem.CreateDirectory(NomDossier)
            End If

            Dim FichierInfoApp As FileInfo = My.Computer.FileSystem.GetFileInfo(NomFichierExeComplet)
            ' Drops the last four characters, the extension: "C:\Appli\Sauve.exe" (18 characters)
            ' becomes "C:\Appli\Sauve" (14 characters). This path, without extension, is what the
            ' linked content functions receive as NomFichierExeComplet.
            Dim NomFichierExeCourt As String = Left(FichierInfoApp.FullName, Len(FichierInfoApp.FullName) - 4)

            '-------------------------------------------------------------------------------------
            '---Création de tous les types de fichiers BAT --------------------------------------
            '-------------------------------------------------------------------------------------
            ResultStr = F_ToutTypeFichiersBAT(NomDossier, NomFichierExeCourt, TraitementEnCours)
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If
            Return ResultStr
        Catch ex As Exception
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Creates the three families in a fixed order (periodic, manual, then master) and stops at the
    ''' first result other than "OK", so a failure leaves the later families unwritten.
    ''' </summary>
    Private Function F_ToutTypeFichiersBAT(NomDossierComplet As String, NomFichierExeComplet As String, TraitementEnCours As String) As String
        '---------------------------------------------------------------------
        ' Procédure     : F_ToutTypeFichiersBAT
        ' Objet         : Gestion des 3 fonctions en interne pour la création des fichiers BAT
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Try
            '---------------------------------------------------------------------
            '---Création des fichiers BAT périodiques ------------------------------------------
            '---------------------------------------------------------------------
            ResultStr = F_GestionFichierBAT_Periodique(NomDossierComplet, NomFichierExeComplet, TraitementEnCours)
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            '---------------------------------------------------------------------
            '---Création des fichiers BAT manuels -----------------------------------------------
            '---------------------------------------------------------------------
            ResultStr = F_GestionFichierBAT_Manuelle(NomDossierComplet, NomFichierExeComplet, TraitementEnCours)
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            '---------------------------------------------------------------------
            '---Création des fichiers BAT master --------------------------------------------
            '---------------------------------------------------------------------
            ResultStr = F_GestionFichierBAT_Master(NomDossierComplet, NomFichierExeComplet, TraitementEnCours)
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If
            Return ResultStr

        Catch ex As Exception
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Writes six files: Matin and Soir with a full backup and Jour with a differential one, each
    ''' in an odd-day and an even-day version. The TraitementEnCours parameter is not passed on;
    ''' each created file picks its content from M02_Declarations.TraitementEnCours.
    ''' </summary>
    Private Function F_GestionFichierBAT_Periodique(NomDossierComplet As String, NomFichierExeComplet As String, TraitementEnCours As String) As String
        '---------------------------------------------------------------------
        ' Procédure     : F_GestionFichierBAT_Periodique
        ' Objet         : Gestion des fichiers BAT Périodiques
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Try
            '---------------------------------------------------------------------
            '---Création du fichier periodique complet pour une journée impaire -------------
            '---------------------------------------------------------------------
            ResultStr = F_CreationFichierBAT_Periodique(NomDossierComplet, NomFichierExeComplet, "Matin", "Complet", "Impaire")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            '---------------------------------------------------------------------
            '---Création du fichier periodique complet pour une journée paire -------------
            '---------------------------------------------------------------------
            ResultStr = F_CreationFichierBAT_Periodique(NomDossierComplet, NomFichierExeComplet, "Matin", "Complet", "Paire")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            '---------------------------------------------------------------------
            '---Création du fichier periodique différentiel pour une journée impaire -------
            '---------------------------------------------------------------------
            ResultStr = F_CreationFichierBAT_Periodique(NomDossierComplet, NomFichierExeComplet, "Jour", "Differentielle", "Impaire")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            '---------------------------------------------------------------------
            '---Création du fichier periodique différentiel pour une journée paire -------
            '---------------------------------------------------------------------
            ResultStr = F_CreationFichierBAT_Periodique(NomDossierComplet, NomFichierExeComplet, "Jour", "Differentielle", "Paire")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            '---------------------------------------------------------------------
            '---Création du fichier periodique complet pour une journée Impaire -------------
            '---------------------------------------------------------------------
            ResultStr = F_CreationFichierBAT_Periodique(NomDossierComplet, NomFichierExeComplet, "Soir", "Complet", "Impaire")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            '---------------------------------------------------------------------
            '---Création du fichier periodique complet pour une journée Paire -------------
            '---------------------------------------------------------------------
            ResultStr = F_CreationFichierBAT_Periodique(NomDossierComplet, NomFichierExeComplet, "Soir", "Complet", "Paire")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            Return ResultStr
        Catch ex As Exception
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    Private Function F_CreationFichierBAT_Periodique(NomDossierComplet As String, NomFichierExeComplet As String, Periode As String, TypeSauvegarde As String, SuffixeNomFichier As String) As String
        '---------------------------------------------------------------------
        ' Procédure     : F_CreationFichierBAT_Periodique
        ' Objet         : création du fichier BAT périodique
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Dim NomFichierBat As String
        Dim NomFichierEtExt As String
        Dim TexteBat As String = ""
        Dim NomDossierCourt As String
        Dim StrFichierRacine As String
        Try
            ' The short 8.3 form of the backup location is used by the independent content;
            ' F_CheminCourt hands back the path unchanged when the call returns zero.
            NomDossierCourt = M_API.F_CheminCourt(TypSpecifIni.EmplacementSauvegarde)
            '----------------------------------------------------------
            '---Création du nom du fichier BAT périodique
            '----------------------------------------------------------
            StrFichierRacine = "SauveSQL_" + TypeSauvegarde + "_" + Periode + "_" + SuffixeNomFichier
            NomFichierEtExt = StrFichierRacine + ".bat"
            NomFichierBat = NomDossierComplet + "\" + NomFichierEtExt
            ' The root name, full path and labels are recorded for scheduling before the content
            ' is built; when scheduling was declined, ResultStr stays "OK" and nothing is
            ' recorded.
            If PlanificationDemande = MsgBoxResult.Yes Then ResultStr = M_Planifications.F_MemoTraitementPlanif(StrFichierRacine, NomFichierBat, Periode, TypeSauvegarde, SuffixeNomFichier, "")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            'Détermine le texte du fichier BAT en fonction du Traitement demandé en Indépendant ou en Lié
            If M02_Declarations.TraitementEnCours = "BAT_Independant" Then
                ResultStr = M_Fichiers_BAT_Independant.F_ContenuFichierSauveSQLPeriodiqueIndependant(NomDossierCourt, Periode, TypeSauvegarde, SuffixeNomFichier, TexteBat)
            Else
                ResultStr = M_Fichiers_BAT_Independant.F_ContenuFichierSauveSQLPeriodiqueLie(NomFichierExeComplet, Periode, SuffixeNomFichier, TexteBat)
            End If
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If
            ' The file is written only after scheduling was recorded and its content was built, so
            ' any earlier failure returns before NomFichierBat is touched.
            ResultStr = M_Fichier.F_PreparationEcritureFichier(TexteBat, NomFichierBat)
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If
            Return ResultStr
        Catch ex As Exception
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Content depends on this method's TraitementEnCours parameter. Independent files get the base
    ''' name, short backup folder and server name, and linked files get the base name and the
    ''' program path.
    ''' </summary>
    Private Function F_GestionFichierBAT_Manuelle(NomDossierComplet As String, NomFichierExeComplet As String, TraitementEnCours As String) As String
        '---------------------------------------------------------------------
        ' Procédure     : F_GestionFichierBAT_Manuelle
        ' Objet         : Gestion des fichiers BAT Manuels
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Dim NomFichierBat As String
        Dim NomFichierEtExt As String
        Dim TexteBat As String = ""
        Dim NomDossierCourt As String
        ' Server name taken from the shared connection; it is passed only to the independent
        ' manual content.
        Dim NomMoteurSQL As String = ConnexSQL.DataSource
        Dim TailleListe As Integer
        Dim Compteur As Integer
        Try
            NomDossierCourt = M_API.F_CheminCourt(TypSpecifIni.EmplacementSauvegarde)
            '---------------------------------------------------------------------
            '---Création d'un fichier BAT manuel pour chaque base cochée---
            '---------------------------------------------------------------------
            TailleListe = UBound(TabListeBase)
            For Compteur = 0 To TailleListe
                ' A base COMPTA gives xSauveSQL_COMPTA_Manuelle.bat; unlike periodic and master
                ' files, manual files are never recorded for scheduling.
                NomFichierEtExt = "xSauveSQL_" + TabListeBase(Compteur) + "_Manuelle.bat"
                NomFichierBat = NomDossierComplet + "\" + NomFichierEtExt
                'Détermine le texte du fichier BAT en fonction du Traitement demandé en Indépendant ou en Lié
                If TraitementEnCours = "BAT_Independant" Then
                    ResultStr = M_Fichiers_BAT_Independant.F_ContenuFichierSauveSQLManuelleIndependant(TabListeBase(Compteur), NomDossierCourt, NomMoteurSQL, TexteBat)
                Else
                    ResultStr = M_Fichiers_BAT_Independant.F_ContenuFichierSauveSQLManuelleLie(TabListeBase(Compteur), NomFichierExeComplet, TexteBat)
                End If
                ' The first failing base ends the loop, so later bases get no file while files
                ' already written for earlier bases stay in place.
                If Not ResultStr = "OK" Then
                    Return ResultStr
                End If
                ResultStr = M_Fichier.F_PreparationEcritureFichier(TexteBat, NomFichierBat)
                If Not ResultStr = "OK" Then
                    Return ResultStr
                End If
            Next
            Return ResultStr
        Catch ex As Exception
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Computes the short backup folder once and uses it for both the odd-day and the even-day
    ''' master file.
    ''' </summary>
    Private Function F_GestionFichierBAT_Master(NomDossierComplet As String, NomFichierExeComplet As String, TraitementEnCours As String) As String
        '---------------------------------------------------------------------
        ' Procédure     : F_GestionFichierBAT_Master
        ' Objet         : Gestion des fichiers BAT Master
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Try
            Dim NomDossierCourt As String = M_API.F_CheminCourt(TypSpecifIni.EmplacementSauvegarde)
            '---------------------------------------------------------------------
            '---Création du fichier master pour une journée impaire -------------
            '---------------------------------------------------------------------
            ResultStr = F_CreationBAT_Master(NomDossierComplet, NomDossierCourt, NomFichierExeComplet, "Impaire")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            '---------------------------------------------------------------------
            '---Création du fichier master pour une journée paire -------------
            '---------------------------------------------------------------------
            ResultStr = F_CreationBAT_Master(NomDossierComplet, NomDossierCourt, NomFichierExeComplet, "Paire")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If

            Return ResultStr
        Catch ex As Exception
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    Private Function F_CreationBAT_Master(NomDossierComplet As String, NomDossierCourt As String, NomFichierExeComplet As String, SuffixeNomFichier As String) As String
        '---------------------------------------------------------------------
        ' Procédure     : F_CreationBAT_Master
        ' Objet         : Création des fichiers BAT Master
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Dim NomFichierBat As String
        Dim NomFichierEtExt As String
        Dim TexteBat As String = ""
        Dim NomMoteurSQL As String = ConnexSQL.DataSource
        Dim StrFichierRacine As String
        Try
            '---------------------------------------------------------------------------------------------
            '---Création du fichier master pour une journée impaire/paire
            '---------------------------------------------------------------------------------------------
            StrFichierRacine = "SauveSQL_Master_" + SuffixeNomFichier
            NomFichierEtExt = StrFichierRacine + ".bat"
            NomFichierBat = NomDossierComplet + "\" + NomFichierEtExt
            ' Master files are recorded for scheduling under the period "Matin" with an empty
            ' backup type.
            If PlanificationDemande = MsgBoxResult.Yes Then ResultStr = M_Planifications.F_MemoTraitementPlanif(StrFichierRacine, NomFichierBat, "Matin", "", SuffixeNomFichier, "")
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If
            'Détermine le texte du fichier BAT en fonction du Traitement demandé en Indépendant ou en Lié
            If M02_Declarations.TraitementEnCours = "BAT_Independant" Then
                ResultStr = M_Fichiers_BAT_Independant.F_ContenuFichierSauveSQLMasterIndependant(NomDossierCourt, NomMoteurSQL, SuffixeNomFichier, TexteBat)
            Else
                ResultStr = M_Fichiers_BAT_Independant.F_ContenuFichierSauveSQLMasterLie(NomFichierExeComplet, SuffixeNomFichier, TexteBat)
            End If
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If
            ResultStr = M_Fichier.F_PreparationEcritureFichier(TexteBat, NomFichierBat)
            If Not ResultStr = "OK" Then
                Return ResultStr
            End If
            Return ResultStr
        Catch ex As Exception
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Fills the checklist in FrmChoixBasesPlanif with every base returned by F_RequeteListeBases,
    ''' all checked, so the user unticks the bases to leave out before F_MemoListeBaseCocher reads
    ''' the selection.
    ''' </summary>
    Public Sub S_AfficheListeBasesTotal_BAT()
        '---------------------------------------------------------------------
        ' Procédure     : S_AfficheListeBasesTotal_BAT
        ' Objet         : Récupère la liste des bases à sauvegarder
        '---------------------------------------------------------------------
        Dim MySQLcmd As OdbcCommand
        Dim MySQLdataRd As OdbcDataReader
        Dim Query As String = ""
        '' preparer la liste
        FrmChoixBasesPlanif.ChkListeBase.Items.Clear()
        Try
            Query = F_RequeteListeBases()
            ' The command is built from the shared ConnexSQL and the query; once all rows are
            ' read, the reader is closed and the command disposed.
            MySQLcmd = M_SQL.F_InitConnexionOdbc(ConnexSQL, Query)

            '' ajouter les listes
            Dim NomBase As String
            MySQLdataRd = MySQLcmd.ExecuteReader()
            While MySQLdataRd.Read()
                ' Reads the NomBase alias defined in F_RequeteListeBases; names are upper-cased
                ' before display, so TabListeBase and the manual file names hold them in capitals.
                NomBase = M07_TraiteChaine.F_TNull(MySQLdataRd.Item("NomBase"))
                FrmChoixBasesPlanif.ChkListeBase.Items.Add(UCase(NomBase), True)   'Coche les Cases
            End While
            MySQLdataRd.Close()

            MySQLcmd.Dispose()
            MySQLcmd = Nothing
        Catch ex As Exception
            ' On error the checklist keeps whatever rows were added before the failure.
            M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Every database except the system and sample databases, sorted by name. Also used for the
    ''' drop-down list of bases (M_Traitements).
    ''' </summary>
    Public Function F_RequeteListeBases() As String
        Dim Query As String = ""
        ' NomBase is the column alias read by S_AfficheListeBasesTotal_BAT, and the ORDER BY sets
        ' the order in which the checklist, and then TabListeBase, list the bases.
        Query &= "SELECT DB_NAME(dbid) AS NomBase "
        Query &= "FROM MASTER..SYSDATABASES "
        Query &= "WHERE DB_NAME(dbid) <> 'master'"
        Query &= "AND DB_NAME(dbid) <> 'tempdb' "
        Query &= "AND DB_NAME(dbid) <> 'model' "
        Query &= "AND DB_NAME(dbid) <> 'msdb' "
        Query &= "AND DB_NAME(dbid) <> 'pubs' "
        Query &= "AND DB_NAME(dbid) <> 'Northwind' "
        Query &= "AND DB_NAME(dbid) <> 'C_MODEL' "
        Query &= "ORDER BY DB_NAME(dbid) "
        Return Query
    End Function

    Public Function F_MemoListeBaseCocher() As String
        '---------------------------------------------------------------------
        ' Procédure     : F_MemoListeBaseCocher
        ' Objet         : Mémorise la liste des bases cochées
        '---------------------------------------------------------------------
        Dim ResultStr As String = "OK"
        Dim BaseCochee As Object
        Dim TailleTabListeBase As Integer
        ' Starts at -1 because it is incremented before each assignment, so the first checked item
        ' lands at index 0.
        Dim Compteur As Integer = -1
        ' Sized from the checked count so indices run from 0 to count - 1: three checked items
        ' give ReDim TabListeBase(2), and none gives an upper bound of -1, an empty array.
        TailleTabListeBase = FrmChoixBasesPlanif.ChkListeBase.CheckedItems.Count - 1
        ReDim TabListeBase(TailleTabListeBase)
        Try
            ' CheckedItems follows the list order, so TabListeBase keeps the sorted order returned
            ' by the query.
            For Each BaseCochee In FrmChoixBasesPlanif.ChkListeBase.CheckedItems
                Compteur += 1
                TabListeBase(Compteur) = BaseCochee.ToString
            Next
            Return ResultStr
        Catch ex As Exception
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

End Module
