Imports System.Data.Odbc

''' <summary>
''' Le démarrage du programme (FrmMenu_Load puis S_Main) et les cas d'échec de F_TestConnection.
''' </summary>
Public Class TestsDemarrage

    ''' <summary>
    ''' Runs xwininfo on the whole X window tree and returns its full text output, which quotes each
    ''' window's title. Reading to the end before WaitForExit keeps a full output pipe from blocking
    ''' the child process.
    ''' </summary>
    Private Shared Function F_TitresFenetres() As String
        Dim Infos As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using Commande As Process = Process.Start(Infos)
            Dim Sortie As String = Commande.StandardOutput.ReadToEnd()
            Commande.WaitForExit()
            Return Sortie
        End Using
    End Function

    <Fact>
    Public Sub PremierDemarrage_CopieLeFichierIniParDefaut_PuisDemarrageConnecteTitreLaFeuilleDeLaBase()
        Dim Dossier As String = F_CopieProgramme()
        Dim Ini As String = Path.Combine(Dossier, "SauveBaseSQL.ini")

        ' A fresh copy has no SauveBaseSQL.ini, so the first run is stopped as soon as that file
        ' appears; the next assert requires it to match the _ADW.Ini default copied beside the
        ' exe.
        Assert.True(F_Lancement(Dossier, "", Function() File.Exists(Ini)))
        Assert.Equal(File.ReadAllText(Path.Combine(Dossier, "SauveBaseSQL_ADW.Ini")), File.ReadAllText(Ini))
        ' The log is deleted so that the check after the second start proves that a normal start
        ' writes no log.
        File.Delete(Path.Combine(Dossier, "SauveBaseSQL.Log"))

        ' The second run is stopped once a window title naming Base master appears, which requires
        ' startup to have connected through the newly created INI.
        Assert.True(F_Lancement(Dossier, "", Function() F_TitresFenetres().Contains("""01/12/2016 - SauveBaseSQL     -     Base master""")))
        Assert.False(File.Exists(Path.Combine(Dossier, "SauveBaseSQL.Log")))
    End Sub

    <Fact>
    Public Sub TestConnexion_SourceAbsente_ServeurInconnu_ConnexionRefusee_RendLeMessageDeChaqueCas()
        Dim Messages As New List(Of String)
        S_SurFilUI(Sub()
                       MemoPlanifier = True
                       Dim Parametres As New M_ConnexionAdo.ParamConnexion With {.DSN = "SourceEssai"}
                       ' The three connections fail in different ways: an unknown DSN, a FreeTDS
                       ' server name that cannot be reached, and the test DSN pointed at a
                       ' database that does not exist; each message is kept for the asserts.
                       Messages.Add(F_TestConnection(New OdbcConnection("DSN=SourceAbsente;UID=sa;PWD=;"), Parametres))
                       Messages.Add(F_TestConnection(New OdbcConnection("Driver=FreeTDS;Server=serveur absent!;Port=1433;TDS_Version=7.1;UID=sa;PWD=;"), Parametres))
                       Messages.Add(F_TestConnection(New OdbcConnection(ChaineConnexion & "Database=BaseInconnue;"), Parametres))
                       MemoPlanifier = False
                   End Sub)

        Assert.StartsWith("Source de données introuvable", Messages(0))
        Assert.StartsWith("Ce serveur SQL n'existe pas ou son accès est refusé.", Messages(1))
        ' The server message ends by naming the DSN from Parametres (SourceEssai), not the one in
        ' the connection string.
        Assert.EndsWith("""SourceEssai"" est bien définie.", Messages(1))
        Assert.StartsWith("Merci de vérifier si vous avez les droits SQL nécessaire.", Messages(2))
    End Sub

End Class
