''' <summary>
''' Sauvegarde, Restauration et Duplication lancées par BtGo sur les choix de FrmMenu.
''' </summary>
Public Class TestsSauvegardeRestauration

    Private Shared Sub S_Go(ByVal Choix As Action)
        S_SurFilUI(Sub()
                       ' S_MenuPret runs before the choices. Choix can then set the radio buttons
                       ' on that menu, and BtGo is clicked on the same UI thread.
                       S_MenuPret()
                       Choix()
                       S_Clic(Menu.BtGo)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Sauvegarde_EcritLaBaseEtSesCompagnesPresentes_ChacuneAvecSonJournal()
        S_NouvellesBases("VENTES", "VENTES", "VENTES_DS")
        S_NouvellesBases("Etendue", "Etendue")
        S_NouvellesBases("Orchestra_DS")
        Dim Dossiers = F_IniProgramme("VENTES")

        S_Go(Sub()
                 Menu.RBSauvegarde.Checked = True
                 Menu.RB03.Checked = True
             End Sub)

        Assert.Equal({"Sauvegarde Terminée"}, BoitesVues.ToArray())
        ' RB03 adds the suffix _03. The "Etendue" base is saved under the name VENTES_Etendue,
        ' next to VENTES and VENTES_DS.
        For Each Fichier As String In {"Sauve_VENTES_03.BAK", "Sauve_VENTES_DS_03.BAK", "Sauve_VENTES_Etendue_03.BAK"}
            ' Each .BAK must hold two backup sets, numbered 1 and 2 in the first "|" field of
            ' F_JeuxSauvegarde.
            Assert.Equal({"1", "2"}, F_JeuxSauvegarde(Path.Combine(Dossiers.Sauvegardes, Fichier)).Select(Function(j) j.Split("|"c)(0)).ToArray())
        Next
        ' Exactly three files exist, so the Orchestra_DS base created above is not saved with
        ' VENTES.
        Assert.Equal(3, Directory.GetFiles(Dossiers.Sauvegardes).Length)
    End Sub

    <Fact>
    Public Sub Restauration_AnnuleeNeChangeRien_ConfirmeeRendLaBaseSauvegardee()
        S_NouvellesBases("STOCK", "STOCK")
        S_Execution("STOCK", "CREATE TABLE F_ARTICLE (AR_Ref NVARCHAR(18), AR_Design NVARCHAR(69))", "INSERT INTO F_ARTICLE VALUES ('BUREAU', 'Bureau chêne')")
        F_IniProgramme("STOCK")
        S_Go(Sub()
                 Menu.RBSauvegarde.Checked = True
                 Menu.RBTest.Checked = True
             End Sub)
        ' The row is changed after the backup, so only a real restoration can bring back "Bureau
        ' chêne".
        S_Execution("STOCK", "UPDATE F_ARTICLE SET AR_Design = 'Modifié'")

        S_Go(Sub()
                 Menu.RBRestauration.Checked = True
                 ' The confirmation is answered Cancel. The base stays "Modifié", and the only box
                 ' is that confirmation.
                 ReponseBoite = DialogResult.Cancel
             End Sub)
        Assert.Equal({"Modifié"}, F_Lignes("STOCK", "SELECT AR_Design FROM F_ARTICLE").ToArray())
        Assert.Single(BoitesVues)

        ' The list of boxes starts empty again, so box 0 is the accepted confirmation and box 1 is
        ' the end message.
        S_Go(Sub() Menu.RBRestauration.Checked = True)
        Assert.Equal({"Bureau chêne"}, F_Lignes("STOCK", "SELECT AR_Design FROM F_ARTICLE").ToArray())
        Assert.StartsWith("La restauration va remplacer votre base actuelle.", BoitesVues(0))
        Assert.Equal("Restauration Terminée", BoitesVues(1))
    End Sub

    <Fact>
    Public Sub SauvegardeCompressee_PuisRestauration_RendLaBase()
        S_NouvellesBases("TRESO", "TRESO")
        S_Execution("TRESO", "CREATE TABLE F_BANQUE (BQ_Intitule NVARCHAR(35))", "INSERT INTO F_BANQUE VALUES ('Banque Essai')")
        Dim Dossiers = F_IniProgramme("TRESO", "OUI")
        S_Go(Sub()
                 Menu.RBSauvegarde.Checked = True
                 Menu.RB05.Checked = True
             End Sub)
        ' With compression on, only the .zip remains in the backup folder, with no .BAK beside it.
        Assert.Equal({"Sauve_TRESO_05.zip"}, Directory.GetFiles(Dossiers.Sauvegardes).Select(Function(f) Path.GetFileName(f)).ToArray())
        ' The table is emptied, so the restore from the .zip must return "Banque Essai".
        S_Execution("TRESO", "DELETE FROM F_BANQUE")

        S_Go(Sub() Menu.RBRestauration.Checked = True)

        Assert.Equal("Restauration Terminée", BoitesVues.Last())
        Assert.Equal({"Banque Essai"}, F_Lignes("TRESO", "SELECT BQ_Intitule FROM F_BANQUE").ToArray())
    End Sub

    <Fact>
    Public Sub Duplication_BaseSage_CopieLaBaseEtSaBaseDS_LibereLaCopieEtReecritSesLiens()
        S_NouvellesBases("COMPTA", "COMPTA", "COMPTA_DS")
        S_BaseSage("COMPTA")
        S_Execution("COMPTA_DS", "CREATE TABLE DS_DOC (Nom NVARCHAR(20))", "INSERT INTO DS_DOC VALUES ('facture')")
        F_IniProgramme("COMPTA")

        S_Go(Sub()
                 Menu.RBDuplication.Checked = True
                 Menu.RBDuplicationTest.Checked = True
             End Sub)

        Assert.Equal({"Duplication Terminée"}, BoitesVues.ToArray())
        ' Duplication creates COMPTA_Test and a COMPTA_Test_DS that carries the DS_DOC row.
        Assert.Contains("COMPTA_Test", F_Bases())
        Assert.Equal({"facture"}, F_Lignes("COMPTA_Test_DS", "SELECT Nom FROM DS_DOC").ToArray())
        ' In the copy, the four links are rewritten as relative paths named after the copy.
        Assert.Equal({"CPTA|.\COMPTA_Test.mae", "CIAL|.\COMPTA_Test.gcm", "TRES|.\COMPTA_Test.mdp", "IMMO|.\COMPTA_Test.imo"}, F_Lignes("COMPTA_Test", "SELECT CB_Type, CB_Path FROM cbSysLink").ToArray())
        Assert.Empty(F_Lignes("COMPTA_Test", "SELECT * FROM cbRegUser"))
        Assert.Empty(F_Lignes("COMPTA_Test", "SELECT * FROM cbUserSession"))
        Assert.Empty(F_Lignes("COMPTA_Test", "SELECT * FROM cbMessage"))
        ' Business data such as F_COMPTEG is copied as it stands.
        Assert.Equal({"401000|Fournisseurs"}, F_Lignes("COMPTA_Test", "SELECT * FROM F_COMPTEG").ToArray())
        Assert.Equal({"ADMIN"}, F_Lignes("COMPTA", "SELECT * FROM cbRegUser").ToArray())
        Assert.Equal("CPTA|C:\Sage\COMPTA.mae", F_Lignes("COMPTA", "SELECT CB_Type, CB_Path FROM cbSysLink").First())
    End Sub

    <Fact>
    Public Sub Sauvegarde_DUneBaseAbsente_EchoueSansFichier()
        Dim Dossiers = F_IniProgramme("ABSENTE")
        S_Go(Sub() Menu.RBSauvegarde.Checked = True)

        Assert.Contains("ABSENTE", BoitesVues(0))
        Assert.StartsWith("Le traitement à échoué.", BoitesVues.Last())
        Assert.Empty(Directory.GetFiles(Dossiers.Sauvegardes))
    End Sub

    <Fact>
    Public Sub Restauration_SansFichierDeSauvegarde_EchoueEtLaisseLaBase()
        S_NouvellesBases("IMMO", "IMMO")
        S_Execution("IMMO", "CREATE TABLE F_IMMOBILISATION (IM_Code NVARCHAR(10))", "INSERT INTO F_IMMOBILISATION VALUES ('IM001')")
        F_IniProgramme("IMMO")
        S_Go(Sub()
                 Menu.RBRestauration.Checked = True
                 Menu.RB11.Checked = True
             End Sub)

        ' Box 0 is the restore confirmation. Box 1 carries the server's message about the missing
        ' backup file.
        Assert.Contains("Cannot open backup device", BoitesVues(1))
        Assert.StartsWith("Le traitement à échoué.", BoitesVues.Last())
        ' The failed restore leaves the IM001 row in place.
        Assert.Equal({"IM001"}, F_Lignes("IMMO", "SELECT IM_Code FROM F_IMMOBILISATION").ToArray())
    End Sub

End Class
