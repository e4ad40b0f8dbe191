Imports System.Data.Odbc

''' <summary>
''' Aide aux tests des traitements SQL : connexion propre aux tests (DSN SauveBaseSQL, le stand-in
''' SQL Server de stubs/), bases d'essai, fichier INI du programme et démarrage de FrmMenu.
''' </summary>
Friend Module AideSql

    Public Const ChaineConnexion As String = "DSN=SauveBaseSQL;UID=sa;PWD=;"

    Public Function F_ConnexionTest(Optional ByVal NomBase As String = "master") As OdbcConnection
        Dim Connexion As New OdbcConnection(ChaineConnexion)
        Connexion.Open()
        Using Cmd As New OdbcCommand("USE [" & NomBase & "]", Connexion)
            Cmd.ExecuteNonQuery()
        End Using
        Return Connexion
    End Function

    Public Sub S_Execution(ByVal NomBase As String, ByVal ParamArray Requetes As String())
        Using Connexion As OdbcConnection = F_ConnexionTest(NomBase)
            For Each Requete As String In Requetes
                Using Cmd As New OdbcCommand(Requete, Connexion)
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Function F_Lignes(ByVal NomBase As String, ByVal Requete As String) As List(Of String)
        Dim Lignes As New List(Of String)
        Using Connexion As OdbcConnection = F_ConnexionTest(NomBase), Cmd As New OdbcCommand(Requete, Connexion), Lecteur As OdbcDataReader = Cmd.ExecuteReader()
            While Lecteur.Read()
                Lignes.Add(String.Join("|", Enumerable.Range(0, Lecteur.FieldCount).Select(Function(c) Convert.ToString(Lecteur.GetValue(c)))))
            End While
        End Using
        Return Lignes
    End Function

    Public Function F_Bases() As List(Of String)
        Return F_Lignes("master", "SELECT name FROM MASTER..SYSDATABASES ORDER BY name")
    End Function

    ''' <summary>Les jeux d'un fichier de sauvegarde : "type|nom", 1 complète, 2 journal, 5 différentielle.</summary>
    Public Function F_JeuxSauvegarde(ByVal Fichier As String) As List(Of String)
        Return F_Lignes("master", "RESTORE HEADERONLY FROM DISK = '" & Fichier & "'").Select(Function(l) l.Split("|"c)(1) & "|" & l.Split("|"c)(0)).ToList()
    End Function

    ''' <summary>Supprime les bases nommées (et celles qui en dérivent) puis crée les bases données.</summary>
    Public Sub S_NouvellesBases(ByVal Prefixe As String, ByVal ParamArray Noms As String())
        For Each Existante As String In F_Bases().Where(Function(b) b.StartsWith(Prefixe, StringComparison.OrdinalIgnoreCase))
            S_Execution("master", "DROP DATABASE [" & Existante & "]")
        Next
        For Each Nom As String In Noms
            S_Execution("master", "CREATE DATABASE [" & Nom & "]")
        Next
    End Sub

    ''' <summary>Une base Sage d'essai : P_DOSSIER, liens, sessions et enregistrements, une écriture.</summary>
    Public Sub S_BaseSage(ByVal Nom As String)
        S_Execution(Nom,
            "CREATE TABLE P_DOSSIER (D_RaisonSoc NVARCHAR(35))",
            "INSERT INTO P_DOSSIER VALUES ('Société Essai')",
            "CREATE TABLE cbSysLink (CB_Type NVARCHAR(4), CB_Path NVARCHAR(255))",
            "INSERT INTO cbSysLink VALUES ('CPTA', 'C:\Sage\" & Nom & ".mae'), ('CIAL', 'C:\Sage\" & Nom & ".gcm'), ('TRES', 'C:\Sage\" & Nom & ".mdp'), ('IMMO', 'C:\Sage\" & Nom & ".imo')",
            "CREATE TABLE cbRegUser (cbUserName NVARCHAR(35))",
            "INSERT INTO cbRegUser VALUES ('ADMIN')",
            "CREATE TABLE cbUserSession (cbSession INT)",
            "INSERT INTO cbUserSession VALUES (12)",
            "CREATE TABLE cbMessage (cbTexte NVARCHAR(69))",
            "INSERT INTO cbMessage VALUES ('Bonjour')",
            "CREATE TABLE F_COMPTEG (CG_Num NVARCHAR(13), CG_Intitule NVARCHAR(35))",
            "INSERT INTO F_COMPTEG VALUES ('401000', 'Fournisseurs')")
    End Sub

    ''' <summary>
    ''' Écrit le fichier INI du programme (DSN du stand-in, dossiers neufs) et rend les dossiers de
    ''' données et de sauvegarde.
    ''' </summary>
    Public Function F_IniProgramme(ByVal NomBase As String, Optional ByVal Compression As String = "NON") As (Donnees As String, Sauvegardes As String)
        Dim Racine As String = Path.Combine(Path.GetTempPath(), "SauveBaseSQL-" & Guid.NewGuid().ToString("N"))
        Dim Dossiers = (Donnees:=Path.Combine(Racine, "donnees"), Sauvegardes:=Path.Combine(Racine, "sauvegardes"))
        Directory.CreateDirectory(Dossiers.Donnees)
        Directory.CreateDirectory(Dossiers.Sauvegardes)
        File.WriteAllLines(F_FichierIni(), {
            "[BASE]", "SQL_DSN=SauveBaseSQL", "SQL_UID=sa", "SQL_PWD=",
            "[Divers]", "NomBase=" & NomBase, "EmplacementDonnees=" & Dossiers.Donnees, "EmplacementSauvegarde=" & Dossiers.Sauvegardes, "Compression=" & Compression,
            "[GestionConfirmErreur]", "CreationFichier=OUI", "EnvoiMail=NON"})
        Return Dossiers
    End Function

    ''' <summary>
    ''' Sur le fil d'interface : la connexion et les paramètres du démarrage (S_Main sans ses
    ''' arguments de ligne de commande, ceux du lanceur de tests), puis Lecture Param.
    ''' </summary>
    Public Sub S_MenuPret()
        MemoPlanifier = False
        S_ConnexionAdoEtTitre()
        S_LectureParamIni()
        S_Clic(Menu.BtLireParam)
        BoitesVues.Clear()
        ReponseBoite = DialogResult.OK
        ActionFeuille = Nothing
    End Sub

    ''' <summary>Copie le programme compilé (exe, bibliothèques, configuration) dans un dossier neuf.</summary>
    Public Function F_CopieProgramme() As String
        Dim Dossier As String = Path.Combine(Path.GetTempPath(), "SauveBaseSQL-programme-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dossier)
        Dim Source As String = AppDomain.CurrentDomain.BaseDirectory
        For Each Fichier As String In Directory.GetFiles(Source).Where(Function(f) Path.GetFileName(f).StartsWith("SauveBaseSQL.exe") OrElse f.EndsWith("_ADW.Ini") OrElse Path.GetFileName(f).StartsWith("System.") OrElse f.EndsWith("DotNetZip.dll"))
            File.Copy(Fichier, Path.Combine(Dossier, Path.GetFileName(Fichier)))
        Next
        Return Dossier
    End Function

    ''' <summary>
    ''' Lance le programme copié (mono SauveBaseSQL.exe arguments) et attend sa fin, ou que
    ''' Condition soit vraie : le programme est alors arrêté. Rend True si la condition a été vue.
    ''' </summary>
    Public Function F_Lancement(ByVal Dossier As String, ByVal Arguments As String, Optional ByVal Condition As Func(Of Boolean) = Nothing) As Boolean
        Dim Infos As New ProcessStartInfo("mono", """" & Path.Combine(Dossier, "SauveBaseSQL.exe") & """" & If(Arguments = "", "", " " & Arguments)) With {.UseShellExecute = False, .WorkingDirectory = Dossier}
        Using Programme As Process = Process.Start(Infos)
            Dim Limite As Date = Now.AddSeconds(90)
            While Now < Limite
                If Condition IsNot Nothing AndAlso Condition() Then
                    Programme.Kill()
                    Return True
                End If
                If Programme.WaitForExit(250) Then Return Condition Is Nothing
            End While
            Programme.Kill()
            Return False
        End Using
    End Function

End Module
