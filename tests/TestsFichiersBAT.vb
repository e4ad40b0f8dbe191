''' <summary>
''' BAT Liés et BAT Indépendants : FrmChoixBasesPlanif, les fichiers écrits pour les bases cochées
''' et, sur Oui, les tâches créées par schtasks (le stand-in de stubs/ les note dans un fichier).
''' </summary>
Public Class TestsFichiersBAT

    ''' <summary>Clique le bouton, coche BAT_UN et BAT_DEUX dans FrmChoixBasesPlanif et valide ; rend la liste affichée.</summary>
    Private Shared Function F_GenerationBAT(ByVal Bouton As Func(Of Button), ByVal Reponse As DialogResult, ByVal Preparation As Action) As String()
        ' Runs everything on the UI thread in a set order: S_MenuPret clears BoitesVues, resets
        ' ReponseBoite to OK and ActionFeuille to Nothing, so the answer and the form action must
        ' be set after it, and Preparation runs after it so it can change what the INI reading
        ' set.
        Dim ListeAffichee As String() = Nothing
        S_SurFilUI(Sub()
                       S_MenuPret()
                       Preparation()
                       ReponseBoite = Reponse
                       ' The AideTests timer calls this when FrmChoixBasesPlanif opens modally. It
                       ' records every listed base as "name|checked" as first shown, then leaves
                       ' only BAT_UN and BAT_DEUX checked and validates.
                       ActionFeuille = Sub(Feuille)
                                           Dim Choix As FrmChoixBasesPlanif = CType(Feuille, FrmChoixBasesPlanif)
                                           ListeAffichee = Enumerable.Range(0, Choix.ChkListeBase.Items.Count).Select(Function(n) CStr(Choix.ChkListeBase.Items(n)) & "|" & Choix.ChkListeBase.GetItemChecked(n)).ToArray()
                                           For n As Integer = 0 To Choix.ChkListeBase.Items.Count - 1
                                               Choix.ChkListeBase.SetItemChecked(n, {"BAT_UN", "BAT_DEUX"}.Contains(CStr(Choix.ChkListeBase.Items(n))))
                                           Next
                                           S_Clic(Choix.BtValider)
                                       End Sub
                       ' Bouton is evaluated only here, on the UI thread, after the menu has been
                       ' prepared.
                       S_Clic(Bouton())
                   End Sub)
        Return ListeAffichee
    End Function

    ''' <summary>
    ''' The BAT files are written to a folder beside the INI file; any folder from an earlier run is
    ''' deleted, so the file counts and contents seen later come only from this test.
    ''' </summary>
    Private Shared Function F_DossierBAT(ByVal Nom As String) As String
        Dim Dossier As String = Path.Combine(Path.GetDirectoryName(F_FichierIni()), Nom)
        If Directory.Exists(Dossier) Then Directory.Delete(Dossier, True)
        Return Dossier
    End Function

    <Fact>
    Public Sub BATLies_AvecPlanification_EcritLesFichiersDesBasesCocheesEtCreeLesTaches()
        ' Every base whose name starts with BAT_ is dropped and the three are recreated; the INI
        ' then names BAT_UN as the current base.
        S_NouvellesBases("BAT_", "BAT_UN", "BAT_DEUX", "BAT_TROIS")
        F_IniProgramme("BAT_UN")
        Dim Dossier As String = F_DossierBAT("LanceAutoLie")
        ' schtasks writes each task it creates to the file named by SCHTASKS_TACHES, one line per
        ' task with arguments separated by tabs. A unique name keeps runs from mixing.
        Dim Taches As String = Path.Combine(Path.GetTempPath(), "taches-" & Guid.NewGuid().ToString("N") & ".txt")
        Environment.SetEnvironmentVariable("SCHTASKS_TACHES", Taches)

        Dim Liste As String() = F_GenerationBAT(Function() Menu.BtBAT_Lie, DialogResult.Yes,
                                                Sub()
                                                    ' Input boxes are answered in queue order: first the
                                                    ' account the tasks run as, then its password.
                                                    ReponsesSaisie.Enqueue("DOMAINE\Sauvegarde")
                                                    ReponsesSaisie.Enqueue("secret")
                                                End Sub)

        ' Every BAT_ base is listed as checked when the form opens. Only BAT_ entries are compared
        ' because the server also holds other bases.
        Assert.Equal({"BAT_DEUX|True", "BAT_TROIS|True", "BAT_UN|True"}, Liste.Where(Function(b) b.StartsWith("BAT_")).ToArray())
        ' Answering Yes to the planning question shows only one further message, the confirmation.
        Assert.Equal({"Voulez-vous planifier les traitements ?", "Fichiers BAT généré."}, BoitesVues.ToArray())
        Dim Exe As String = """" & Path.Combine(Path.GetDirectoryName(F_FichierIni()), "SauveBaseSQL") & """ "
        Assert.Equal(10, Directory.GetFiles(Dossier).Length)
        ' The even-day differential file holds one line per checked base, in alphabetical order,
        ' each running the program with "BASE ; DIF ; Paire ; NOINIT" and ending in CRLF.
        Assert.Equal(Exe & "BAT_DEUX ; DIF ; Paire ; NOINIT" & vbCrLf & Exe & "BAT_UN ; DIF ; Paire ; NOINIT" & vbCrLf, File.ReadAllText(Path.Combine(Dossier, "SauveSQL_Differentielle_Jour_Paire.bat")))
        Assert.Equal(Exe & "BAT_UN ; COMP", File.ReadAllText(Path.Combine(Dossier, "xSauveSQL_BAT_UN_Manuelle.bat")))
        Assert.Equal(Exe & "Master ; COMP ; Impaire", File.ReadAllText(Path.Combine(Dossier, "SauveSQL_Master_Impaire.bat")))

        ' Even-day tasks start on the next even day of the month: on the 14th that is the 14th,
        ' and on the 15th it is the 16th.
        Dim JourPair As Date = If(Today.Day Mod 2 = 0, Today, Today.AddDays(1))
        Dim LesTaches As String() = File.ReadAllLines(Taches)
        ' Eight tasks are expected. The fourth is the even-day differential, run daily with /MO 2
        ' (every second day) at 13:00 under the account from the first input box.
        Assert.Equal(8, LesTaches.Length)
        Assert.Equal(String.Join(vbTab, "/F", "/TN SauveSQL_Differentielle_Jour_Paire", "/TR " & Path.GetDirectoryName(F_FichierIni()) & "\LanceAutoLie\SauveSQL_Differentielle_Jour_Paire.bat", "/SC DAILY", "/MO 2",
                                 "/SD " & JourPair.ToString("dd/MM/yyyy"), "/ST 13:00", "/RU DOMAINE\Sauvegarde"), LesTaches(3))
        Assert.Contains("/TN SauveSQL_Master_Paire", LesTaches(7))
        Assert.Contains("/ST 07:00", LesTaches(7))
        ' The password from the second input box must not be written with any task.
        Assert.DoesNotContain("secret", File.ReadAllText(Taches))
    End Sub

    <Fact>
    Public Sub BATIndependants_SansPlanification_EcritLesCommandesSqlcmdVersLeDossierDeSauvegardeReel()
        ' There is no BAT_TROIS here, so both listed bases stay checked and No skips task
        ' creation.
        S_NouvellesBases("BAT_", "BAT_UN", "BAT_DEUX")
        Dim Dossiers = F_IniProgramme("BAT_UN")
        Dim Dossier As String = F_DossierBAT("LanceAutoIndependant")

        ' Preparation replaces the backup folder read from the INI with the same folder reached
        ' through "/../sauvegardes/."; the asserts below expect the BAT files to hold the plain
        ' folder path.
        F_GenerationBAT(Function() Menu.BtBAT_Independant, DialogResult.No,
                        Sub() TypSpecifIni.EmplacementSauvegarde = Dossiers.Sauvegardes & "/../sauvegardes/.")

        Assert.Equal({"Voulez-vous planifier les traitements ?", "Fichiers BAT généré."}, BoitesVues.ToArray())
        Dim Contenu As String = File.ReadAllText(Path.Combine(Dossier, "SauveSQL_Complet_Matin_Paire.bat"))
        ' The files set the server name to the machine name and the backup folder as batch
        ' variables that the sqlcmd lines use.
        Assert.Contains("SET SERVEUR_SQL=" & Environment.MachineName & vbCrLf & "SET DOSSIER_SAUVEGARDE=" & Dossiers.Sauvegardes & vbCrLf, Contenu)
        ' Checked bases are numbered in alphabetical order, so BAT_UN becomes NOM_BASE02 and is
        ' backed up through that variable.
        Assert.Contains("SET NOM_BASE01=BAT_DEUX" & vbCrLf & "SET NOM_BASE02=BAT_UN" & vbCrLf, Contenu)
        Assert.Contains("sqlcmd -S %SERVEUR_SQL% -Q ""BACKUP DATABASE %NOM_BASE02% TO DISK = N'%FICHIER%' WITH INIT, NAME = N'Sauvegarde Complete Donnees', SKIP, NOREWIND, NOUNLOAD, STATS = 10""", Contenu)
        Assert.Contains("SET DOSSIER_SAUVEGARDE=" & Dossiers.Sauvegardes & vbCrLf, File.ReadAllText(Path.Combine(Dossier, "xSauveSQL_BAT_UN_Manuelle.bat")))
        Assert.Equal(10, Directory.GetFiles(Dossier).Length)
    End Sub

End Class
