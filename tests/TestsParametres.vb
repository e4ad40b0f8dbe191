''' <summary>
''' Lecture Param / Ecriture Param : la section [Divers] du fichier INI du programme.
''' </summary>
Public Class TestsParametres

    <Fact>
    Public Sub EcritureParamPuisLectureParam_RendLesValeursSansEspacesEtGardeLesAutresLignes()
        File.WriteAllLines(F_FichierIni(), {"[BASE]", "SQL_DSN=SauveBaseSQL", "; commentaire", "[Divers]", "NomBase=ANCIENNE", "[FTP]", "Site="})
        S_SurFilUI(Sub()
                       TypMemoIni.NomBase = "COMPTA"
                       TypMemoIni.EmplacementDonnees = "/srv/donnees"
                       TypMemoIni.EmplacementSauvegarde = "/srv/sauvegardes"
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
        Assert.Equal("NON", TypSpecifIni.Compression)
    End Sub

    <Fact>
    Public Sub LectureParam_SansRegardALaCasse_EtValeurParDefautPourUnNombreIllisibleOuUneCleAbsente()
        File.WriteAllLines(F_FichierIni(), {"[divers]", "nombase = Paie ", "compression=oui", "[PARAMDIVERS]", "TimeOutRequete=abc"})
        S_SurFilUI(Sub()
                       S_LectureParamIniDivers()
                       S_LectureParamIni()
                   End Sub)

        Assert.Equal("Paie", TypSpecifIni.NomBase)
        Assert.Equal("OUI", TypSpecifIni.Compression)
        Assert.Equal("", TypSpecifIni.EmplacementDonnees)
        Assert.Equal(120, TypParam.TimeOutRequete)
        Assert.Equal(16384, TypParam.LimiteAffichage)
    End Sub

End Class
