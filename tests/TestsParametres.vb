''' <summary>
''' Lecture Param / Ecriture Param : la section [Divers] du fichier INI du programme.
''' </summary>
Public Class TestsParametres

    <Fact>
    Public Sub EcritureParamPuisLectureParam_RendLesValeursSansEspacesEtGardeLesAutresLignes()
        ' The other sections, the comment line and the old NomBase surround [Divers], so the test
        ' shows that writing replaces only the values of that section.
        File.WriteAllLines(F_FichierIni(), {"[BASE]", "SQL_DSN=SauveBaseSQL", "; commentaire", "[Divers]", "NomBase=ANCIENNE", "[FTP]", "Site="})
        S_SurFilUI(Sub()
                       TypMemoIni.NomBase = "COMPTA"
                       TypMemoIni.EmplacementDonnees = "/srv/donnees"
                       TypMemoIni.EmplacementSauvegarde = "/srv/sauvegardes"
                       ' The values are written from TypMemoIni and read back into TypSpecifIni.
                       ' The asserts below check both the file and the values read.
                       S_EcritureParamIniDivers()
                       S_LectureParamIniDivers()
                   End Sub)

        Dim Lignes As String() = File.ReadAllLines(F_FichierIni())
        Assert.Equal("NomBase= COMPTA", Lignes(4))
        Assert.Equal({"[BASE]", "SQL_DSN=SauveBaseSQL", "; commentaire", "[Divers]"}, Lignes.Take(4).ToArray())
        Assert.Equal({"[FTP]", "Site="}, Lignes.Skip(Lignes.Length - 2).ToArray())
        Assert.Equal("COMPTA", TypSpecifIni.NomBase)
        Assert.Equal("/srv/donnees", TypSpecifIni.EmplacementDonnees)
        Assert.Equal("/srv/sauvegardes", TypSpecifIni.EmplacementSauvegarde)
        ' Compression is never set here, yet it reads back as "NON", the value used when the key
        ' is absent.
        Assert.Equal("NON", TypSpecifIni.Compression)
    End Sub

    <Fact>
    Public Sub LectureParam_SansRegardALaCasse_EtValeurParDefautPourUnNombreIllisibleOuUneCleAbsente()
        ' The section and key are in lower case and the value has spaces around it. The reader
        ' must match them case-insensitively, trim the value and return "oui" upper-cased.
        File.WriteAllLines(F_FichierIni(), {"[divers]", "nombase = Paie ", "compression=oui", "[PARAMDIVERS]", "TimeOutRequete=abc"})
        S_SurFilUI(Sub()
                       S_LectureParamIniDivers()
                       S_LectureParamIni()
                   End Sub)

        Assert.Equal("Paie", TypSpecifIni.NomBase)
        Assert.Equal("OUI", TypSpecifIni.Compression)
        Assert.Equal("", TypSpecifIni.EmplacementDonnees)
        ' "abc" cannot be read as a number, so TimeOutRequete falls back to 120. LimiteAffichage
        ' has no key at all and gets 16384.
        Assert.Equal(120, TypParam.TimeOutRequete)
        Assert.Equal(16384, TypParam.LimiteAffichage)
    End Sub

    ''' <summary>Un clic sur le bouton, la boîte de dossiers fermée par Resultat ; rend les deux emplacements affichés et mémorisés.</summary>
    Private Shared Function F_ChoixEmplacement(ByVal Bouton As Func(Of Button), ByVal Resultat As DialogResult) As String()
        ' Textes is filled inside the UI-thread delegate, then returned once S_SurFilUI has run
        ' it.
        Dim Textes As String() = Nothing
        ' Une ouverture par appel : la boîte resservie n'est répondue qu'une fois par travail.
        S_SurFilUI(Sub()
                       ' ActionFeuille closes the dialog with the chosen result as soon as it
                       ' opens. It is reset to Nothing right after the click, so no later dialog
                       ' gets the same answer.
                       ActionFeuille = Sub(Feuille) Feuille.DialogResult = Resultat
                       S_Clic(Bouton())
                       ActionFeuille = Nothing
                       ' The order is shown data text, stored data location, shown backup text,
                       ' stored backup location. A field and its text must always agree.
                       Textes = {Menu.TxtEmplacementDonnees.Text, TypMemoIni.EmplacementDonnees, Menu.TxtEmplacementSauvegarde.Text, TypMemoIni.EmplacementSauvegarde}
                   End Sub)
        Return Textes
    End Function

    <Fact>
    Public Sub EmplacementsDonneesEtSauvegarde_DossierChoisi_DialogueAnnuleGardeLeDossier()
        S_SurFilUI(Sub()
                       Menu.TxtEmplacementSauvegarde.Text = "/srv/sauvegardes"
                       TypMemoIni.EmplacementSauvegarde = "/srv/sauvegardes"
                       Menu.BoiteSelectionEmplacement.SelectedPath = "/srv/choisi"
                   End Sub)

        ' OK on the data button copies SelectedPath "/srv/choisi" into both data values and leaves
        ' the backup location alone.
        Assert.Equal({"/srv/choisi", "/srv/choisi", "/srv/sauvegardes", "/srv/sauvegardes"}, F_ChoixEmplacement(Function() Menu.BtEmplacementDonnees, DialogResult.OK))
        ' Cancel on the backup button leaves "/srv/sauvegardes", even though the dialog's
        ' SelectedPath is "/srv/choisi".
        Assert.Equal({"/srv/choisi", "/srv/choisi", "/srv/sauvegardes", "/srv/sauvegardes"}, F_ChoixEmplacement(Function() Menu.BtEmplacementSauvegarde, DialogResult.Cancel))
        S_SurFilUI(Sub() Menu.BoiteSelectionEmplacement.SelectedPath = "/srv/autre")
        ' SelectedPath becomes "/srv/autre", yet Cancel keeps "/srv/choisi". Only OK takes the
        ' dialog's path.
        Assert.Equal({"/srv/choisi", "/srv/choisi", "/srv/sauvegardes", "/srv/sauvegardes"}, F_ChoixEmplacement(Function() Menu.BtEmplacementDonnees, DialogResult.Cancel))
    End Sub

End Class
