''' <summary>
''' La sauvegarde en ligne de commande, comme les fichiers BAT l'appellent :
''' SauveBaseSQL.exe "BASE ; COMP|DIF ; Suffixe ; INIT|NOINIT".
''' </summary>
Public Class TestsLigneDeCommande

    ''' <summary>
    ''' Writes an INI for NomBase with new folders, copies the program, and places the INI beside
    ''' the copy as SauveBaseSQL.ini so the launched program reads it. Returns the copy folder and
    ''' the backup folder.
    ''' </summary>
    Private Shared Function F_ProgrammeAvecIni(ByVal NomBase As String) As (Programme As String, Sauvegardes As String)
        Dim Dossiers = F_IniProgramme(NomBase)
        Dim Programme As String = F_CopieProgramme()
        File.Copy(F_FichierIni(), Path.Combine(Programme, "SauveBaseSQL.ini"))
        Return (Programme, Dossiers.Sauvegardes)
    End Function

    <Fact>
    Public Sub LigneDeCommande_Complete_EcritUneSauvegardeComplete_DifferentielleYAjouteSonJeu()
        S_NouvellesBases("PAIE", "PAIE")
        Dim Essai = F_ProgrammeAvecIni("PAIE")
        Dim Fichier As String = Path.Combine(Essai.Sauvegardes, "Sauve_PAIE_Paire.BAK")

        Assert.True(F_Lancement(Essai.Programme, "PAIE ; COMP ; Paire ; INIT"))
        ' A full backup with INIT writes two sets to the file, type 1 for the database and type 2
        ' for its log.
        Assert.Equal({"1|Sauvegarde Complete BASE PAIE", "2|Sauvegarde Complete LOG PAIE"}, F_JeuxSauvegarde(Fichier).ToArray())

        Assert.True(F_Lancement(Essai.Programme, "PAIE ; DIF ; Paire ; NOINIT"))
        ' A differential run with NOINIT appends to the same file, adding a type 5 set and another
        ' log set, which gives 1, 2, 5, 2.
        Assert.Equal({"1", "2", "5", "2"}, F_JeuxSauvegarde(Fichier).Select(Function(j) j.Split("|"c)(0)).ToArray())
        Assert.False(File.Exists(Path.Combine(Essai.Programme, "SauveBaseSQL.Log")))
    End Sub

    <Fact>
    Public Sub LigneDeCommande_DifferentielleSansSauvegardeComplete_EchoueEtLeNoteDansLeJournal()
        S_NouvellesBases("NEUVE", "NEUVE")
        Dim Essai = F_ProgrammeAvecIni("NEUVE")

        ' The launch returns True because the program exits on its own. The failure appears only
        ' in the log, and no backup file is left.
        Assert.True(F_Lancement(Essai.Programme, "NEUVE ; DIF ; Impaire ; NOINIT"))

        Assert.Contains("Cannot perform a differential backup for database ""NEUVE""", File.ReadAllText(Path.Combine(Essai.Programme, "SauveBaseSQL.Log")))
        Assert.Empty(Directory.GetFiles(Essai.Sauvegardes))
    End Sub

End Class
