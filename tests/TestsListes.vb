Imports System.Data.Odbc

''' <summary>
''' La liste des bases (CBNomBase, réduite ou non) et la liste des utilisateurs d'une base avec sa
''' libération (FrmListeUtilisateurs).
''' </summary>
Public Class TestsListes

    ''' <summary>
    ''' The default instance of the form, the same one the program fills.
    ''' </summary>
    Private Shared Function Utilisateurs() As FrmListeUtilisateurs
        Return SauveBaseSQL.My.MyProject.Forms.FrmListeUtilisateurs
    End Function

    <Fact>
    Public Sub ListeDesBases_SansBasesSysteme_LaListeReduiteSansBasesDS_EtLeTexteSaisiReste()
        ' LISTE_A_DS is created beside LISTE_A so the reduced list has a base ending in _DS to
        ' leave out.
        S_NouvellesBases("LISTE", "LISTE_A", "LISTE_A_DS")
        F_IniProgramme("LISTE_A")
        Dim Listes As New List(Of String())
        Dim Texte As String = ""
        S_SurFilUI(Sub()
                       S_MenuPret()
                       ' Text is typed before each reload; the test later requires it to be
                       ' unchanged.
                       Menu.CBNomBase.Text = "LIST"
                       S_MajListeBasesListeDeroulante("MenuPrincipal", False)
                       Listes.Add(Menu.CBNomBase.Items.Cast(Of String).ToArray())
                       ' True asks for the reduced list, which the assert below expects to be the
                       ' full list without any _DS bases.
                       S_MajListeBasesListeDeroulante("MenuPrincipal", True)
                       Listes.Add(Menu.CBNomBase.Items.Cast(Of String).ToArray())
                       Texte = Menu.CBNomBase.Text
                       ' The user-list form gets the same reduced list, with "_TOUTES_" added at
                       ' its head.
                       S_MajListeBasesListeDeroulante("ListeUtilisateur", True)
                       Listes.Add(Utilisateurs().CBNomBase.Items.Cast(Of String).ToArray())
                   End Sub)

        Assert.Contains("LISTE_A", Listes(0))
        Assert.Contains("LISTE_A_DS", Listes(0))
        Assert.DoesNotContain("master", Listes(0))
        Assert.DoesNotContain("msdb", Listes(0))
        Assert.Equal(Listes(0).Where(Function(b) Not b.EndsWith("_DS")).ToArray(), Listes(1))
        Assert.Equal("LIST", Texte)
        Assert.Equal({"_TOUTES_"}.Concat(Listes(1)).ToArray(), Listes(2))
    End Sub

    <Fact>
    Public Sub ListeUtilisateurs_MontreLesAutresSessionsDeLaBase_LibereUneBaseSansUtilisateur()
        S_NouvellesBases("GESCOM", "GESCOM")
        S_BaseSage("GESCOM")
        F_IniProgramme("GESCOM")
        Dim Releves As New List(Of String)
        ' This connection, opened outside the program, is the other session the list must show. It
        ' is closed part way through so the list can be seen empty.
        Using Autre As OdbcConnection = F_ConnexionTest("GESCOM")
            S_SurFilUI(Sub()
                           S_MenuPret()
                           ActionFeuille = Sub(Feuille)
                                               Dim Liste As FrmListeUtilisateurs = CType(Feuille, FrmListeUtilisateurs)
                                               ' Lignes reads the grid's DataTable again on each
                                               ' call and gives each row as "base|spid", so each
                                               ' record reflects the last refresh.
                                               Dim Lignes = Function() CType(Liste.DataListe.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r("NomBase") & "|" & r("spid")).ToList()
                                               Releves.Add(String.Join(",", Lignes()))
                                               Liste.CBNomBase.Text = "GESCOM"
                                               S_Clic(Liste.BtRaffraichir)
                                               ' With the other session open, the GESCOM row is
                                               ' shown and BtLiberation stays disabled.
                                               Releves.Add(String.Join(",", Lignes()) & "|" & Liste.BtLiberation.Enabled)
                                               ' Once the outside session is closed, a refresh
                                               ' finds no row and enables BtLiberation.
                                               Autre.Close()
                                               S_Clic(Liste.BtRaffraichir)
                                               Releves.Add(String.Join(",", Lignes()) & "|" & Liste.BtLiberation.Enabled)
                                               ' Releasing the base shows the success message and
                                               ' empties the cbRegUser and cbUserSession tables,
                                               ' checked after the UI work.
                                               S_Clic(Liste.BtLiberation)
                                               S_Clic(Liste.BtRaffraichir)
                                               Releves.Add(String.Join(",", Lignes()) & "|" & Liste.BtLiberation.Enabled)
                                               Liste.Close()
                                           End Sub
                           S_Clic(Menu.BtListeUtilisateurs)
                       End Sub)
        End Using

        ' The spid is taken from the second record, whose form is "GESCOM|spid|False"; the first,
        ' unfiltered record must contain the same session.
        Dim SpidAutre As String = Releves(1).Split("|"c)(1)
        Assert.Contains("GESCOM|" & SpidAutre, Releves(0))
        Assert.Equal("GESCOM|" & SpidAutre & "|False", Releves(1))
        ' "|True" means no rows remain and BtLiberation is enabled.
        Assert.Equal("|True", Releves(2))
        Assert.Equal("|True", Releves(3))
        Assert.Equal({"Traitement effectué avec succès."}, BoitesVues.ToArray())
        Assert.Empty(F_Lignes("GESCOM", "SELECT * FROM cbRegUser"))
        Assert.Empty(F_Lignes("GESCOM", "SELECT * FROM cbUserSession"))
    End Sub

End Class
