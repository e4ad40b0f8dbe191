Imports System.Data.Odbc

Module M_ConnexionAdo

    Friend Structure ParamConnexion
        Dim BDD As String
        Dim UID As String
        Dim PWD As String
        Dim DSN As String
    End Structure
    'Déclaration des Instances public
    Friend TypConnexSQL As ParamConnexion
    Friend TypConnexSage As ParamConnexion
    Friend TypConnexOM As ParamConnexion

    '*********************************************************
    '*********     Déclaration des objets de connexion
    '*********************************************************
    Public ConnexSQL As OdbcConnection       'Déclaration du Chemin de connexion ODBC
    Public ConnexSage As OdbcConnection       'Déclaration du Chemin de connexion ODBC

    '===============================================
    Private Sub S_LectureParamConnexion()
        Try
            'Déclaration des Variables
            Dim VsFichierIni As String

            'Recherche si il existe un fichier $.ini
            VsFichierIni = F_EmplacementNomCompletFichier("Ini")

            Dim ConfigFile As INIReader = New INIReader(VsFichierIni)

            With TypConnexSQL
                ' A missing key reads as an empty string.
                .UID = ConfigFile.ReadString("BASE", "SQL_UID", "")
                .PWD = ConfigFile.ReadString("BASE", "SQL_PWD", "")
                .DSN = ConfigFile.ReadString("BASE", "SQL_DSN", "")
            End With
            With TypConnexSage
                .UID = ConfigFile.ReadString("BASE", "Sage_UID", "")
                .PWD = ConfigFile.ReadString("BASE", "Sage_PWD", "")
                .DSN = ConfigFile.ReadString("BASE", "Sage_DSN", "")
            End With
            With TypConnexOM
                .UID = ConfigFile.ReadString("BASE", "OM_UID", "")
                .PWD = ConfigFile.ReadString("BASE", "OM_PWD", "")
                ' OM keeps a database name instead of a DSN and gets no connection object.
                .BDD = ConfigFile.ReadString("BASE", "OM_BDD", "")
            End With

        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
    '=========================================================================
    'Connexions à la BDD
    Public Sub S_ConnexionAdoEtTitre()
        'Déclaration des Variables
        Dim VsRes As String = "OK"

        Try
            ' Must run first, since the connection strings below are built from the structures it
            ' fills.
            S_LectureParamConnexion()

            With TypConnexSQL
                ' A new, unopened connection object replaces the previous one on each call.
                ConnexSQL = New OdbcConnection
                ConnexSQL.ConnectionString = "DSN=" & .DSN & ";UID=" & .UID & ";PWD=" & .PWD & ";"
            End With
            With TypConnexSage
                ConnexSage = New OdbcConnection
                ConnexSage.ConnectionString = "DSN=" & .DSN & ";UID=" & .UID & ";PWD=" & .PWD & ";"
            End With

            ' This is the string built when DSN, UID and PWD are all empty; then nothing is tested
            ' and the title is left as is.
            If Not ConnexSQL.ConnectionString = "DSN=;UID=;PWD=;" Then
                VsRes = F_TestToutesConnectionSQL()
                ' End stops the whole application at once if the SQL test does not return "OK".
                If Not VsRes = "OK" Then End
                S_MajTitreProgramme(ConnexSQL)
            End If

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, "", "")
        End Try
    End Sub

    Private Function F_TestToutesConnectionSQL() As String
        'Déclaration des variables
        Dim VsRes As String = "OK"  'Variable qui récupère le résultat des fonctions de tests des connexions

        Try
            ' Only the SQL connection is tested here; Sage is tested in
            ' F_TestToutesConnectionSage.
            VsRes = F_TestConnection(ConnexSQL, TypConnexSQL)

            F_TestToutesConnectionSQL = VsRes

        Catch Ex As Exception
            F_TestToutesConnectionSQL = F_InterceptionErreurs(Ex, "", "")
        End Try
    End Function
    '
    '  Si fichier Paramétres & Si le Test Parametre de l'import est égale a NON
    '  ===> Test Connexion BDD ou pas
    '
    Public Function F_TestToutesConnectionSage() As String
        'Déclaration des variables
        Dim VsRes As String = "OK"  'Variable qui récupère le résultat des fonctions de tests des connexions

        Try
            'Il n'existe pas de connexion pour OM il n'y a que SQL ou Sage
            If (Not TypFichImport.NomCompletFichier = "" And TypFichImport.PhaseTest = "NON") _
             Or (Not TypFichExport.NomCompletFichier = "" And TypFichImport.PhaseTest = "NON") Then


                ' Runs only when an import or export file name is set and the import PhaseTest is
                ' "NON"; otherwise the result stays "OK".
                VsRes = F_TestConnection(ConnexSage, TypConnexSage)
            End If

            F_TestToutesConnectionSage = VsRes

        Catch Ex As Exception
            F_TestToutesConnectionSage = F_InterceptionErreurs(Ex, "", "")
        End Try
    End Function
End Module
