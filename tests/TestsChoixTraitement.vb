''' <summary>
''' Le traitement et le suffixe que BtGo passe à F_TraitementSQL, lus sur les boutons de Menu.
''' </summary>
Public Class TestsChoixTraitement

    ''' <summary>
    ''' Each radio button is checked before the function that reads it, so Resultats holds the
    ''' answers in call order; the suffix is read from the group that the argument names, so
    ''' "Restauration" picks up RB07 as "_07" while "Sauvegarde" reads RB12, RBTest or the free
    ''' name.
    ''' </summary>
    <Fact>
    Public Sub TypeEtSuffixe_SuiventLesBoutonsDeChaqueGroupe()
        Dim Resultats As New List(Of String)
        S_SurFilUI(Sub()
                       Menu.RBRestauration.Checked = True
                       Resultats.Add(F_RechercheTypeTraitements())
                       Menu.RB07.Checked = True
                       Resultats.Add(F_RechercheSuffixeNomFichier("Restauration"))
                       Menu.RB12.Checked = True
                       Resultats.Add(F_RechercheSuffixeNomFichier("Sauvegarde"))
                       Menu.RBTest.Checked = True
                       Resultats.Add(F_RechercheSuffixeNomFichier("Sauvegarde"))
                       ' The free name is given with leading and trailing spaces, and the expected
                       ' "_Avant Cloture" requires the suffix to be trimmed and prefixed with an
                       ' underscore.
                       Menu.TxtNomSauvegarde.Text = "  Avant Cloture  "
                       Menu.RBNomLibre.Checked = True
                       Resultats.Add(F_RechercheSuffixeNomFichier("Sauvegarde"))

                       Menu.RBDuplication.Checked = True
                       Resultats.Add(F_RechercheTypeTraitements())
                       Menu.RBDuplicationTest.Checked = True
                       Resultats.Add(F_RechercheSuffixeNomFichier("Duplication"))
                       Menu.TxtDuplicationLibre.Text = " Formation "
                       Menu.RBDuplicationLibre.Checked = True
                       Resultats.Add(F_RechercheSuffixeNomFichier("Duplication"))

                       ' Checking RBSauvegarde last shows that the type follows whichever main
                       ' button is checked now, not the first one chosen.
                       Menu.RBSauvegarde.Checked = True
                       Resultats.Add(F_RechercheTypeTraitements())
                   End Sub)

        Assert.Equal({"Restauration", "_07", "_12", "_Test", "_Avant Cloture", "Duplication", "_Test", "_Formation", "Sauvegarde"}, Resultats.ToArray())
    End Sub

End Class
