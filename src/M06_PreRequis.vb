Module M06_PreRequis

   ''' <summary>
   ''' Returns "OK" when every check passes, otherwise the message from the first step that fails.
   ''' </summary>
   Function F_ValidePreRequis(Optional ConnexionOdbc As String = "AvecOdbc") As String

      ' Objet : cette procédure porte tous les test préalables d'exécution de la Procédure

      Dim Msg As String = "OK"


      Try

         ' 1 - Déclaration des constantes définissant les noms de Table de gestion
         Msg = F_MemoNomTableSuivi()
         If Msg <> "OK" Then Return Msg


         ' 2 - prérequis en fonction des types de traitement disponibles

         ' 2.1 - controle des fichiers obligatoires : présence, version datation, taille 
         ' cette goutte d'huile n'a qu'un objectif : vérifier la présence du fichier "Ini", 
         ' sachant que s'il ne manque rien d'autre c'est que l'essentiel du traitement est passé ou va passer sans soucis
         Msg = F_ValidePresenceIni(ConnexionOdbc)
         If Msg <> "OK" Then Return Msg

         ' 2.2 - définition des types de traitement disponibles
         S_GestionListeTraitementsPossibles()
         ' With no processing types defined, this returns "OK" and skips the per-type file check.
         If TabTypeTraitements Is Nothing Then Return Msg

         ' 2.3 - contrôle de présence des fichiers nécessaires à chaque traitement possible
         Msg = F_GestionFichiersTraitementsAutomatique()
         If Msg <> "OK" Then Return Msg

         Return Msg


      Catch Ex As Exception

         Return F_InterceptionErreurs(Ex, "", "")

      End Try


   End Function

   Private Function F_ValidePresenceIni(ConnexionOdbc As String) As String


      ' Objet : controle de présence du fichier Ini

      ' Remarque : ce fichier Ini est indispensable et a forcément était copié 
      '            dans le dossier designé par la gestinnaire de configuration ODBC
      '            on ne va donc pas chercher dans le dossier Outils.


      Dim Msg As String = "OK"
      Dim MsgErreur As String

      Dim NomCompletFichIni As String
      Dim FichIniDefaut As String

      Try

         '--------------------------------
         ' controle de présence du fichier "Ini"

         NomCompletFichIni = F_EmplacementNomCompletFichier("Ini")
         If Not F_TestExistenceFichier(NomCompletFichIni) Then

            MsgErreur = "Il n'existe pas de fichier ""Ini"" associé au programme." & vbCrLf & vbCrLf

            ' Builds the default file name by replacing the last four characters with "_ADW.Ini",
            ' e.g. "C:\App\Prog.Ini" becomes "C:\App\Prog_ADW.Ini". This assumes a four-character
            ' extension.
            FichIniDefaut = Left(NomCompletFichIni, Len(NomCompletFichIni) - 4) & "_ADW.Ini"
            If F_TestExistenceFichier(FichIniDefaut) Then
               ' The target was just found missing, so this copy does not need to overwrite.
               My.Computer.FileSystem.CopyFile(FichIniDefaut, NomCompletFichIni)
               S_AfficheFichierProgrammeSpecif("Ini")
               MsgErreur &= "Ouverture du fichier Ini par défaut." & vbCrLf & vbCrLf
            End If

            ' Only the exact value "AvecOdbc", the default, opens the ODBC configuration manager.
            If ConnexionOdbc = "AvecOdbc" Then F_OuvertureGestionnaireConfigurationODBC()

            MsgErreur &= "Merci de vérifier le paramétrage..."
            MsgBox(MsgErreur, MsgBoxStyle.Critical, "Attention...")


            ' Returns the warning text instead of "OK", so the caller stops before listing
            ' processing types.
            Return MsgErreur

         End If

         Return Msg


      Catch Ex As Exception

         Return F_InterceptionErreurs(Ex, "", "")

      End Try


   End Function


End Module
