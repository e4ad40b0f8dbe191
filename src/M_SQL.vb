' Runs the program's database work over ODBC: existence tests, single-value lookups, deletes,
' processing-log rows, a named transaction, document-number counters and accounting-entry inserts.
' Every command is built by F_InitConnexionOdbc, which opens the given connection when it reports
' Closed and sets the timeout from TypParam. Each caller then executes the command, reads the rows
' it needs and disposes it. Status-returning methods give "OK" or the text from
' F_InterceptionErreurs and hand data back through ByRef arguments; direct-value lookups fall back
' to 0 or an empty string when no row matches or the query fails. Values reach the SQL text
' through F_SQL_E and F_SQL_V, while table names are concatenated as given. Some calls come in
' ordered pairs: start and end log rows, begin and end of the FUSION_REF transaction, and
' disabling then restoring table protections.
Imports System.Data.Odbc

Module M_SQL

    ''' <summary>
    ''' Returns "OK" without using the connection, running any SQL or assigning
    ''' ValeurRetourParReference. Its shape is the one the status-returning functions below repeat:
    ''' a status set to "OK", a Try that returns it, and a Catch that returns the
    ''' F_InterceptionErreurs text.
    ''' </summary>
    Public Function F_Modele(ByVal ConnexODBC As OdbcConnection, ByRef ValeurRetourParReference As String) As String

        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader


        'Initialisation de la fonction.
        MsgRetour = "OK"


        Try
            If MsgRetour <> "OK" Then Return MsgRetour

            Return MsgRetour

        Catch Ex As Exception
            F_Modele = F_InterceptionErreurs(Ex, "", "")
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Looks up the EG_ENUMERE text of one range entry in F_ARTGAMME from the article reference,
    ''' the range number and which of the two range types is meant. It returns that text, or an
    ''' empty string when no row matches or the query fails, so callers cannot tell "not found" from
    ''' an error by the result alone. F_RechecheNumGamme performs the reverse lookup on the same
    ''' table.
    ''' </summary>
    Public Function F_RechecheEnumereGamme(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal NumGamme As Long, ByVal TypeGamme As String) As String

        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        SQL = ""
        MsgRetour = ""

        Try

            ' Only the exact string "Gamme_1" maps to AG_TYPE 0; every other value maps to 1.
            ' Example: "Gamme_2" and "" both give "1".
            If TypeGamme = "Gamme_1" Then
                TypeGamme = "0"
            Else
                TypeGamme = "1"
            End If

            SQL = ""
            SQL = SQL & "SELECT EG_ENUMERE "
            SQL = SQL & "FROM F_ARTGAMME "
            ' No space is added between the value and the next "AND", so the statement is only
            ' well formed when the text F_SQL_E returns ends with a separator. Every WHERE clause
            ' in this module that chains a further condition after F_SQL_E relies on the same
            ' thing.
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND AG_NO = " & F_SQL_E(NumGamme, "NonSage", ".")
            ' After the mapping above, TypeGamme can only be "0" or "1". It is therefore appended
            ' as bare text with a trailing space instead of going through F_SQL_E.
            SQL = SQL & "AND AG_TYPE = " & TypeGamme & " "

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()
            'La table SAGE F_ARTGAMME ne peut avoir qu'un seul enregistrement avec la même Ref_Article-N°_Gamme-Type_Gamme.
            If Rs.Read() Then
                ' Only the first row is read; per the note above there is at most one per
                ' reference, number and type. The column value goes through F_TNull before it is
                ' returned.
                MsgRetour = F_TNull(Rs("EG_ENUMERE"))  'Trouvé un seul enregistrement.
            Else
                MsgRetour = ""        'Pas trouvé d'enregistrement.
            End If
            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing


            Return MsgRetour

        Catch Ex As Exception
            ' The F_InterceptionErreurs result is discarded and MsgRetour is returned instead.
            ' MsgRetour is still the empty string from the initialization unless the read had
            ' already filled it.
            F_InterceptionErreurs(Ex, SQL, "")
            Return MsgRetour
        End Try

    End Function


    ''' <summary>
    ''' Does the reverse of F_RechecheEnumereGamme: it finds the AG_NO of the F_ARTGAMME row whose
    ''' EG_ENUMERE equals Enumere for the article and range type. TypeGamme is mapped the same way
    ''' ("Gamme_1" to 0, anything else to 1). It returns 0 when nothing matches or the query fails.
    ''' The filter is on the enumerated text, so if two entries of one range shared a text, only the
    ''' first row the server returns is used. Example: article "A1", Enumere "ROUGE" and TypeGamme
    ''' "Gamme_2" query AG_TYPE 1 and return that row's AG_NO.
    ''' </summary>
    Public Function F_RechecheNumGamme(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal Enumere As String, ByVal TypeGamme As String) As Integer

        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As Integer


        'Initialisation de la fonction.
        SQL = ""
        MsgRetour = 0

        Try

            If TypeGamme = "Gamme_1" Then
                TypeGamme = "0"
            Else
                TypeGamme = "1"
            End If

            SQL = ""
            SQL = SQL & "SELECT AG_NO "
            SQL = SQL & "FROM F_ARTGAMME "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND EG_ENUMERE = " & F_SQL_E(Enumere, "NonSage", ".")
            SQL = SQL & "AND AG_TYPE = " & TypeGamme & " "

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()
            'La table SAGE F_ARTGAMME ne peut avoir qu'un seul enregistrement avec la même Ref_Article-N°_Gamme-Type_Gamme.
            If Rs.Read() Then
                ' A result of 0 covers three cases the caller cannot tell apart: no match, a
                ' failed query, or a stored AG_NO of 0.
                MsgRetour = F_INull(Rs("AG_NO"))  'Trouvé un seul enregistrement.
            Else
                MsgRetour = 0        'Pas trouvé d'enregistrement.
            End If
            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing


            Return MsgRetour

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            Return MsgRetour
        End Try

    End Function


    ''' <summary>
    ''' Appends "     -     Base " and the connection's Database name to the FrmMenu title, then
    ''' stores the whole title in TitreOrigine. The connection is opened if it is closed, and it is
    ''' closed again on every successful path, even when it was open on entry; later commands reopen
    ''' it through F_InitConnexionOdbc. Each call appends again, so calling it twice gives the
    ''' suffix twice.
    ''' </summary>
    Public Sub S_MajTitreProgramme(ByVal ConnexODBC As OdbcConnection)
        'Déclaration des variables de la procédure.
        Dim ChaineBase As String

        'RECHERCHE DU NOM DE LA BASE SAGE.
        Try
            ChaineBase = ""

            'Ouvre la connection ODBC.
            If ConnexODBC.State.ToString = "Closed" Then ConnexODBC.Open()
            ' Example: with a database named DEMO and a title of "Menu", the title ends as "Menu
            ' -     Base DEMO".
            ChaineBase = "Base " & ConnexODBC.Database

            'Ferme la connection ODBC.
            ConnexODBC.Close()

            'Ajout du nom du dossier sage sur la feuille.
            FrmMenu.Text = FrmMenu.Text & "     -     " & ChaineBase

            'Mémorise le contenu original du titre de la feuille.
            TitreOrigine = FrmMenu.Text

        Catch Ex As Exception
            ' Only an exception whose first 99 characters equal this driver text is handled here.
            ' In that case TitreOrigine is cleared, nothing is reported, and the title stays
            ' unchanged. Any other message, including the same error worded in another language or
            ' by another driver, goes to F_InterceptionErreurs.
            If Left(Ex.Message, 99) = "ERROR [42000] [Microsoft][ODBC SQL Server Driver][SQL Server]Impossible d'ouvrir la base de données" Then
                TitreOrigine = ""
            Else
                F_InterceptionErreurs(Ex, "", "")
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Sends SET ARITHABORT with Mode appended as is, so Mode is expected to be "ON" or "OFF". The
    ''' setting applies to the server session behind that connection and stays in force for later
    ''' commands until it is changed; F_DataWrite and S_RemetDernierNumeroPiece therefore bracket
    ''' their update with ON and OFF. Errors are reported, but the caller gets no status.
    ''' </summary>
    Public Sub S_SetArithabort(ByVal ConnexODBC As OdbcConnection, ByVal Mode As String)
        'Déclaration des variables de la procédure.
        Dim SQL As String
        Dim Cmd As OdbcCommand

        'Initialisaiton de la fonction.
        SQL = ""
        Cmd = Nothing

        Try
            SQL = "SET ARITHABORT " & Mode
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()

            Cmd.Dispose()
            Cmd = Nothing

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Removes every row of NomTable with a plain DELETE, so delete triggers on the table fire and
    ''' foreign keys referencing it are checked. NomTable goes into the text unquoted, so it must be
    ''' a table name exactly as SQL Server expects it. Failures go to F_InterceptionErreurs and are
    ''' not returned.
    ''' </summary>
    Public Sub S_EffaceContenuTable(ByVal ConnexODBC As OdbcConnection, ByVal NomTable As String)
        'Déclaration des variables de la procédure.
        Dim SQL As String
        Dim Cmd As OdbcCommand

        'Initialisaiton de la fonction.
        SQL = ""


        Try
            SQL = "DELETE FROM " & NomTable
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing
            Exit Sub

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Inserts one log row into NomTable marking the start of a processing step. The row holds the
    ''' launch mode, the process id, the step name, the start time, an empty error text and the
    ''' server time in DATE_MAJ. Fin is not written here; F_MemoriseFinTraitements later finds the
    ''' row by Traitement and Debut, so the same TraitementEnCours and TempsDebutTraitementsEnCours
    ''' must be passed to both. F_TestTraitementManuelEnCours treats a row whose Fin is still NULL
    ''' as a run in progress.
    ''' </summary>
    Public Function F_MemoriseDebutTraitements(ByVal ConnexODBC As OdbcConnection, ByVal NomTable As String, ByVal TraitementEnCours As String, ByVal IdProcessCourant As Integer, ByVal TempsDebutTraitementsEnCours As Date) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "INSERT INTO " & NomTable & " ( "
            SQL = SQL & "Lancement, IdProcessus, Traitement, Debut, MsgErreur, DATE_MAJ "
            SQL = SQL & ") VALUES ( "
            If MemoPlanifier Then
                ' MemoPlanifier selects the Lancement text: "Auto" when it is set, "Manuel"
                ' otherwise. Only "Manuel" rows are seen by F_TestTraitementManuelEnCours.
                SQL = SQL & F_SQL_V("Auto", "NonSage", ".")
            Else
                SQL = SQL & F_SQL_V("Manuel", "NonSage", ".")
            End If
            ' The value list has no commas of its own, so each F_SQL_V result must carry the
            ' separator. The last column is written directly as GETDATE(), so the value before it
            ' also goes through F_SQL_V.
            SQL = SQL & F_SQL_V(IdProcessCourant, "NonSage", ".")
            SQL = SQL & F_SQL_V(TraitementEnCours, "NonSage", ".")
            SQL = SQL & F_SQL_V(TempsDebutTraitementsEnCours, "NonSage", ".")
            SQL = SQL & F_SQL_V("", "NonSage", ".")
            SQL = SQL & "GETDATE() "
            SQL = SQL & " ) "

            ' The write goes through F_DataWrite without ARITHABORT, and its status string is
            ' returned unchanged.
            MsgRetour = F_DataWrite(ConnexODBC, SQL, False)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Completes the log row opened by F_MemoriseDebutTraitements: it sets Fin, Nb_Elements,
    ''' MsgErreur, Duree and DATE_MAJ on the rows whose Traitement and Debut match. MsgRetour here
    ''' is the outcome of the step being logged; this function's own status is MsgEcriture. If no
    ''' row matches, for instance because a different start time was passed, the UPDATE changes
    ''' nothing and still returns "OK".
    ''' </summary>
    Public Function F_MemoriseFinTraitements(ByVal ConnexODBC As OdbcConnection, ByVal NomTable As String, ByVal TraitementEnCours As String, ByVal NbElements As Long, ByVal MsgRetour As String, ByVal TempsDebutTraitementsEnCours As Date, ByVal TempsFinTraitementsEnCours As Date) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgEcriture As String
        Dim DureeTraitements As TimeSpan

        'Initialisaiton de la fonction.
        MsgEcriture = "OK"
        SQL = ""

        Try
            ' Example: a start of 10:00:00 and an end of 10:02:30.5 give 2 minutes 30.5 seconds,
            ' stored through ToString as "00:02:30.5000000". A 26-hour run is written as
            ' "1.02:00:00", and an end before the start gives a leading minus sign.
            DureeTraitements = TempsFinTraitementsEnCours - TempsDebutTraitementsEnCours

            SQL = ""
            SQL = SQL & "UPDATE " & NomTable & " "
            SQL = SQL & "SET Fin = " & F_SQL_V(TempsFinTraitementsEnCours, "NonSage", ".")
            SQL = SQL & "Nb_Elements = " & F_SQL_V(NbElements, "NonSage", ".")
            ' Only the exact status "OK" counts as success and writes an empty MsgErreur. Any
            ' other text is cut to its first 2000 characters, so a 2500-character message keeps
            ' characters 1 to 2000.
            If MsgRetour = "OK" Then
                SQL = SQL & "MsgErreur = " & F_SQL_V("", "NonSage", ".")
            Else
                SQL = SQL & "MsgErreur = " & F_SQL_V(Left(MsgRetour, 2000), "NonSage", ".")
            End If
            SQL = SQL & "Duree = " & F_SQL_V(DureeTraitements.ToString, "NonSage", ".")
            SQL = SQL & "DATE_MAJ = GETDATE() "
            SQL = SQL & "WHERE Traitement = " & F_SQL_E(TraitementEnCours, "NonSage", ".")
            ' Debut is matched with equality against the rendered start time. The row is found
            ' only when F_SQL_E renders TempsDebutTraitementsEnCours to the same stored value that
            ' F_SQL_V wrote at the start.
            SQL = SQL & "AND Debut = " & F_SQL_E(TempsDebutTraitementsEnCours, "NonSage", ".")

            MsgEcriture = F_DataWrite(ConnexODBC, SQL, False)
            Return MsgEcriture

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Sets ProgrammeManuel to True when NomTable holds a "Manuel" row for IdProcessus whose Fin is
    ''' still NULL: a manual run logged by F_MemoriseDebutTraitements and not yet closed by
    ''' F_MemoriseFinTraitements. Rows launched as "Auto" are ignored. The flag comes from
    ''' F_DataExiste, which resets it to False first, so it is False on error as well as when
    ''' nothing matches.
    ''' </summary>
    Public Function F_TestTraitementManuelEnCours(ByVal ConnexODBC As OdbcConnection, ByVal NomTable As String, ByVal IdProcessus As Integer, ByRef ProgrammeManuel As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT IdProcessus "
            SQL = SQL & "FROM " & NomTable & " "
            SQL = SQL & "WHERE Lancement = 'Manuel' "
            SQL = SQL & "AND Fin IS NULL "
            SQL = SQL & "AND IdProcessus = " & F_SQL_E(IdProcessus, "NonSage", ".")

            MsgRetour = F_DataExiste(ConnexODBC, SQL, ProgrammeManuel)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Deletes the log rows of NomTable whose DATE_MAJ is older than the given number of days
    ''' before the server time. Example: 30 builds DATEADD(Day, -30, GETDATE()) and removes rows
    ''' last updated more than 30 days ago, while 0 removes every row updated before the statement
    ''' runs. F_MemoriseFinTraitements refreshes DATE_MAJ, so a row's age counts from its last
    ''' update, not from its start.
    ''' </summary>
    Public Function F_EffaceLignesTableHistorisation(ByVal ConnexODBC As OdbcConnection, ByVal NomTable As String, ByVal NbJoursHistoriqueAGarder As Integer) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "DELETE FROM " & NomTable & " "
            SQL = SQL & "WHERE DATE_MAJ < DATEADD(Day, -" & NbJoursHistoriqueAGarder & ", GETDATE()) "

            MsgRetour = F_DataWrite(ConnexODBC, SQL, False)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Returns a ready text command on ConnexODBC, with CommandTimeout taken from
    ''' TypParam.TimeOutRequete. The connection is opened only when its State text is "Closed";
    ''' otherwise it is used as it is. Nothing is executed here; callers execute the command, read
    ''' the results and dispose it. On failure the error is reported with the SQL text and Nothing
    ''' is returned, so the caller's next member call on the command throws and lands in the
    ''' caller's own Catch.
    ''' </summary>
    Public Function F_InitConnexionOdbc(ByVal ConnexODBC As OdbcConnection, ByVal SQL As String) As OdbcCommand

        Try
            'Ouvre la connection ODBC.
            If ConnexODBC.State.ToString = "Closed" Then ConnexODBC.Open()

            Dim Cmd As New OdbcCommand
            Cmd.Connection = ConnexODBC
            Cmd.CommandText = SQL
            Cmd.CommandType = CommandType.Text
            ' For ADO.NET commands, a TimeOutRequete of 0 means no time limit.
            Cmd.CommandTimeout = TypParam.TimeOutRequete

            Return Cmd

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' This overload takes ModeSilencieux. It opens the connection itself before building the
    ''' command, then deletes every row of NomTable like the two-argument version. Errors are
    ''' reported and not returned.
    ''' </summary>
    Public Sub S_EffaceContenuTable(ByVal ConnexODBC As OdbcConnection, ByVal NomTable As String, ByVal ModeSilencieux As Boolean)
        'Déclaration des variables de la procédure.
        Dim SQL As String
        Dim Cmd As OdbcCommand

        'Initialisaiton de la fonction.
        SQL = ""

        Try
            'Ouvre la connection ODBC.
            If ConnexODBC.State.ToString = "Closed" Then ConnexODBC.Open()

            SQL = "DELETE FROM " & NomTable
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Sub


    ''' <summary>
    ''' Tests that the ODBC connection can be opened, closes it, and returns "OK". This close also
    ''' happens when the connection was open on entry. On failure, the SQLState of the first ODBC
    ''' error selects a French message. IM002 and 08001 name TypConnexion.DSN and, unless
    ''' MemoPlanifier is set, open the ODBC configuration tool through
    ''' F_OuvertureGestionnaireConfigurationODBC. 42000 asks the user to check SQL rights, and any
    ''' other state returns the F_InterceptionErreurs text.
    ''' </summary>
    Public Function F_TestConnection(ByVal ConnexODBC As OdbcConnection, ByVal TypConnexion As M_ConnexionAdo.ParamConnexion) As String
        'Déclaration des variables de la fonction.
        Dim SQLState As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        F_TestConnection = "OK"
        MsgRetour = "OK"

        Try
            'ESSAI D'OUVERTURE DE LA CONNEXION (ODBC).
            'Ouvre la connection ODBC.
            If ConnexODBC.State.ToString = "Closed" Then ConnexODBC.Open()

            'Ferme la connection ODBC.
            ConnexODBC.Close()
            ' F_TestConnection still holds "OK" from the initialization, so this returns "OK".
            Return F_TestConnection


        Catch Ex As Exception
            'ERREUR LA PLUS COURANTE = LA CONNEXION ODBC N'EST PAS CREEE.
            'Récupération de l'état de l'erreur.
            SQLState = DirectCast(Ex, OdbcException).Errors.Item(0).SQLState

            'Test des erreurs courantes possibles.
            Select Case SQLState
                ' For the three known states, the message goes to F_InterceptionErreurs as its
                ' third argument and is also kept as the return value. The caller therefore gets
                ' this readable text rather than what F_InterceptionErreurs returns.
                Case "IM002"
                    F_TestConnection = "Source de données introuvable et nom de pilote non spécifié." _
                              & vbCrLf & vbCrLf & "Impossible d'ouvrir la base de données." _
                              & vbCrLf & vbCrLf & "Merci de vérifier si votre source Odbc """ & TypConnexion.DSN & """ est bien définie."
                    F_InterceptionErreurs(Ex, "", F_TestConnection)

                    'Lance le gestionnaire ODBC.
                    If MemoPlanifier = False Then
                        ' If opening the configuration tool fails, its message replaces the
                        ' connection message. If it succeeds, the connection message is still
                        ' returned, so the caller sees a failure and must test the connection
                        ' again once the data source is fixed.
                        MsgRetour = F_OuvertureGestionnaireConfigurationODBC()
                        If MsgRetour <> "OK" Then F_TestConnection = MsgRetour
                    End If
                    Exit Function

                Case "08001"
                    F_TestConnection = "Ce serveur SQL n'existe pas ou son accès est refusé." _
                               & vbCrLf & vbCrLf & "Impossible d'ouvrir la base de données." _
                               & vbCrLf & vbCrLf & "Merci de vérifier si votre source Odbc """ & TypConnexion.DSN & """ est bien définie."
                    F_InterceptionErreurs(Ex, "", F_TestConnection)

                    'Lance le gestionnaire ODBC.
                    If MemoPlanifier = False Then
                        MsgRetour = F_OuvertureGestionnaireConfigurationODBC()
                        If MsgRetour <> "OK" Then F_TestConnection = MsgRetour
                    End If
                    Exit Function

                Case "42000"
                    F_TestConnection = "Merci de vérifier si vous avez les droits SQL nécessaire." _
                               & vbCrLf & vbCrLf & "Impossible d'ouvrir la base de données."
                    F_InterceptionErreurs(Ex, "", F_TestConnection)
                    Exit Function

                Case Else
                    ' Unknown states get no custom text; the F_InterceptionErreurs result is
                    ' returned as it is.
                    F_TestConnection = F_InterceptionErreurs(Ex, "", "")
                    Exit Function

            End Select

        End Try

    End Function


    ''' <summary>
    ''' Starts a server-side transaction named FUSION_REF, with a mark, on the session of
    ''' ConnexODBC. Every statement meant to be inside it must run on that same connection, and
    ''' S_FinTransaction must be called on it to commit or roll back. Errors are reported to
    ''' F_InterceptionErreurs but not returned, so the caller goes on without knowing whether the
    ''' BEGIN succeeded.
    ''' </summary>
    Public Sub S_OuvreTransaction(ByVal ConnexODBC As OdbcConnection)
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand

        'Initialisaiton de la procedure.
        SQL = ""

        Try
            'Ouvre une transaction pour le traitement qui suit.
            SQL = "BEGIN TRANSACTION FUSION_REF WITH MARK N'Mise a jour des references'"
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Ends the transaction opened by S_OuvreTransaction. Only the exact value
    ''' "Confirmation_Traitements" commits; any other value, including an empty string or a
    ''' misspelling, rolls back. If no FUSION_REF transaction is open, the server raises an error,
    ''' which is reported here and not returned.
    ''' </summary>
    Public Sub S_FinTransaction(ByVal ConnexODBC As OdbcConnection, ByVal TypeDeDemande As String)
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand

        'Initialisaiton de la procedure.
        SQL = ""

        Try
            If TypeDeDemande = "Confirmation_Traitements" Then
                SQL = "COMMIT TRANSACTION FUSION_REF"
            Else
                SQL = "ROLLBACK TRANSACTION FUSION_REF"
            End If
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Disables all triggers, then all foreign key and check constraints, on NomTable. Until
    ''' S_RemetProtectionsTable is called with the same table name, later writes are neither checked
    ''' nor passed through triggers. If the first statement fails, the second is not attempted.
    ''' </summary>
    Public Sub S_NeutraliseProtectionsTable(ByVal ConnexODBC As OdbcConnection, ByVal NomTable As String)
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand

        SQL = ""

        Try
            SQL = "ALTER TABLE " & NomTable & " DISABLE TRIGGER ALL"
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

            SQL = "ALTER TABLE " & NomTable & " NOCHECK CONSTRAINT ALL"
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Reverses S_NeutraliseProtectionsTable: it re-enables all triggers, then all foreign key and
    ''' check constraints, on NomTable. CHECK CONSTRAINT without WITH CHECK does not validate rows
    ''' written while the constraints were off, and triggers are not replayed for those rows.
    ''' </summary>
    Public Sub S_RemetProtectionsTable(ByVal ConnexODBC As OdbcConnection, ByVal NomTable As String)
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand

        SQL = ""

        Try
            SQL = "ALTER TABLE " & NomTable & " ENABLE TRIGGER ALL"
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

            SQL = "ALTER TABLE " & NomTable & " CHECK CONSTRAINT ALL"
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Runs a caller-built SELECT and sets LigneExiste from HasRows without reading any row, so
    ''' only whether a row comes back matters, not which columns are selected. LigneExiste is set to
    ''' False before the query, so it is False both on error and when nothing matches; the returned
    ''' status tells the two apart. The *Existe and Test* wrappers in this module build a query and
    ''' call this.
    ''' </summary>
    Public Function F_DataExiste(ByVal ConnexODBC As OdbcConnection, ByVal SQL As String, ByRef LigneExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        LigneExiste = False

        Try
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.HasRows Then
                LigneExiste = True
            Else
                LigneExiste = False
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Executes one non-query statement and returns "OK" or the error text. With SetArithabort
    ''' True, the statement is bracketed by SET ARITHABORT ON and OFF on the same connection. Every
    ''' call in this module passes False.
    ''' </summary>
    Public Function F_DataWrite(ByVal ConnexODBC As OdbcConnection, ByVal SQL As String, Optional ByVal SetArithabort As Boolean = False) As String
        'Déclaration des variables de la fonction.
        Dim Cmd As OdbcCommand
        Dim MsgRetour As String


        'Initialisaiton de la fonction.
        MsgRetour = "OK"

        Try
            'Active le SET ARITHABORT (pour les écriture avec NOLOCK).
            If SetArithabort Then S_SetArithabort(ConnexODBC, "ON")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()

            Cmd.Dispose()
            Cmd = Nothing

            'Désactive le SET ARITHABORT (pour les écriture avec NOLOCK).
            If SetArithabort Then S_SetArithabort(ConnexODBC, "OFF")

            Return MsgRetour

        Catch Ex As Exception
            F_DataWrite = F_InterceptionErreurs(Ex, SQL, "")
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Reads every row of a caller-built SELECT into a jagged array, one String array per row. Each
    ''' row array has FieldCount + 1 slots: slot 0 stays Nothing, and slots 1 to FieldCount are
    ''' filled from columns looked up by a name built from "Contenu_" and NumColonne + 1 formatted
    ''' with "0#". The query must therefore alias its columns to those names. Each value goes
    ''' through F_TNull and Trim.
    ''' </summary>
    Public Function F_DataReadTable(ByVal ConnexODBC As OdbcConnection, ByVal SQL As String, ByRef TabContenu As String()()) As String
        'Déclaration des variables de la fonction.
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim NomColonne As String
        Dim MsgRetour As String
        Dim Cptr As Integer
        Dim NumColonne As Integer

        'Initialisaiton de la fonction.
        MsgRetour = "OK"

        Try
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()
            ' Cptr starts at -1 so the first row lands at index 0. When at least one row comes
            ' back, ReDim Preserve leaves TabContenu with exactly as many rows as were read, even
            ' if the caller's array was larger. When no row comes back, TabContenu stays as the
            ' caller passed it.
            Cptr = -1
            While (Rs.Read())
                Cptr = Cptr + 1
                'Redimensionne le tableau de stockage du résultat en augmentant d'1 sa taille de ligne à chaque boucle.
                ReDim Preserve TabContenu(Cptr)
                TabContenu(Cptr) = New String(Rs.FieldCount) {}

                For NumColonne = 1 To Rs.FieldCount
                    ' Example: with three columns, slot 1 is read by the name built from 2, slot 2
                    ' from 3 and slot 3 from 4. A name the reader lacks makes the indexer throw,
                    ' which ends the read with the rows filled so far.
                    NomColonne = "Contenu_" & Format(CStr(NumColonne + 1), "0#")
                    TabContenu(Cptr)(NumColonne) = Trim(F_TNull(Rs(NomColonne)))
                Next
            End While
            Rs.Close()
            Rs = Nothing

            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            F_DataReadTable = F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Reports through DonneesExiste whether the article reference exists in F_ARTICLE;
    ''' F_DataExiste does the test.
    ''' </summary>
    Public Function F_RefArticleExiste(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByRef DonneesExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT AR_REF "
            SQL = SQL & "FROM F_ARTICLE "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            MsgRetour = F_DataExiste(ConnexODBC, SQL, DonneesExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Tests for an F_ARTCLIENT row for the article and category number AC_Categorie.
    ''' F_RenvoiePrixCategorieTarifaires reads AC_PRIXVEN from the same row.
    ''' </summary>
    Public Function F_F_ARTCLIENT_Categorie_Existe(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal NumCategorie As Integer, ByRef DonneesExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT AR_REF "
            SQL = SQL & "FROM F_ARTCLIENT "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND AC_Categorie = " & F_SQL_E(NumCategorie, "NonSage", ".")
            MsgRetour = F_DataExiste(ConnexODBC, SQL, DonneesExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Tests for an F_TARIFGAM row matching the article, both range numbers and TG_RefCF =
    ''' Categorie. F_TestTarifFournissGammeExiste builds the same filter with a supplier code in
    ''' TG_RefCF.
    ''' </summary>
    Public Function F_F_TARIFGAM_Categorie_Existe(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal NumGamme1 As Integer, ByVal NumGamme2 As Integer, ByVal Categorie As String, ByRef DonneesExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT AR_REF "
            SQL = SQL & "FROM F_TARIFGAM "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND AG_No1 = " & F_SQL_E(NumGamme1, "NonSage", ".")
            SQL = SQL & "AND AG_No2 = " & F_SQL_E(NumGamme2, "NonSage", ".")
            SQL = SQL & "AND TG_RefCF = " & F_SQL_E(Categorie, "NonSage", ".")
            MsgRetour = F_DataExiste(ConnexODBC, SQL, DonneesExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Returns CT_Taux02 of account CodeClient in F_COMPTET. The result is 0 when the account is
    ''' missing, when the value reads as 0, or when the query fails.
    ''' </summary>
    Public Function F_RechercheTauxEscompte(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient As String) As Double
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim TauxEscompte As Double


        'Initialisation de la fonction.
        TauxEscompte = 0
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT CT_Taux02 "
            SQL = SQL & "FROM F_COMPTET "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeClient, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                TauxEscompte = F_DblNull(Rs("CT_Taux02"))
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            F_RechercheTauxEscompte = TauxEscompte

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            F_RechercheTauxEscompte = 0
            Exit Function
        End Try


    End Function


    ''' <summary>
    ''' Sets SYNCHRO to 'OK' on every row of NomTable whose ORIGINE equals Origine, however many
    ''' there are. Zero matches is not an error.
    ''' </summary>
    Public Function F_MajSuiviPublication(ByVal ConnexODBC As OdbcConnection, ByVal NomTable As String, ByVal Origine As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String
        Dim Cmd As OdbcCommand

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""


        Try
            SQL = ""
            SQL = SQL & "UPDATE " & NomTable & " "
            SQL = SQL & "SET SYNCHRO = 'OK' "
            SQL = SQL & "WHERE ORIGINE = " & F_SQL_E(Origine, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Tests whether account CodeTiers exists in F_COMPTET. TiersExiste is cleared here and again
    ''' inside F_DataExiste.
    ''' </summary>
    Public Function F_TestTiersExiste(ByVal ConnexODBC As OdbcConnection, ByVal CodeTiers As String, ByRef TiersExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""
        TiersExiste = False

        Try
            SQL = ""
            SQL = SQL & "SELECT CT_NUM "
            SQL = SQL & "FROM F_COMPTET "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeTiers, "NonSage", ".")

            MsgRetour = F_DataExiste(ConnexODBC, SQL, TiersExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Tests for an F_ARTFOURNISS row linking the article to supplier CodeTiers, in any currency.
    ''' F_RechercheTarifFournissArticle also filters the same pair by AF_Devise.
    ''' </summary>
    Public Function F_TestTarifFournissExiste(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal CodeTiers As String, ByRef TarifFournissExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""
        TarifFournissExiste = False

        Try
            SQL = ""
            SQL = SQL & "SELECT CT_NUM "
            SQL = SQL & "FROM F_ARTFOURNISS "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND CT_NUM = " & F_SQL_E(CodeTiers, "NonSage", ".")

            MsgRetour = F_DataExiste(ConnexODBC, SQL, TarifFournissExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Tests for a range price row in F_TARIFGAM for the article, both range numbers and CodeTiers
    ''' in TG_RefCF. The selected columns are never read, because F_DataExiste only checks that a
    ''' row exists. F_RechecheTarifFournissGamme reads TG_Prix from the same row.
    ''' </summary>
    Public Function F_TestTarifFournissGammeExiste(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal NumGamme1 As Integer, ByVal NumGamme2 As Integer, ByVal CodeTiers As String, ByRef TarifFournissExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""
        TarifFournissExiste = False

        Try
            SQL = ""
            SQL = SQL & "SELECT TG_Prix, TG_Ref, TG_CodeBarre, TG_PrixNouv "
            SQL = SQL & "FROM F_TARIFGAM "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND AG_No1 = " & F_SQL_E(NumGamme1, "NonSage", ".")
            SQL = SQL & "AND AG_No2 = " & F_SQL_E(NumGamme2, "NonSage", ".")
            SQL = SQL & "AND TG_RefCF = " & F_SQL_E(CodeTiers, "NonSage", ".")
            MsgRetour = F_DataExiste(ConnexODBC, SQL, TarifFournissExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Tests whether piece NumCommande exists in F_DOCENTETE with DO_DOMAINE 0 and DO_TYPE 1.
    ''' F_TestDocumentExiste takes the domain and type as arguments instead, and the two deletion
    ''' functions below use this same fixed pair.
    ''' </summary>
    Public Function F_TestCommandeExiste(ByVal ConnexODBC As OdbcConnection, ByVal NumCommande As String, ByRef DonneesExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""


        Try
            SQL = ""
            SQL = SQL & "SELECT DO_PIECE "
            SQL = SQL & "FROM F_DOCENTETE "
            SQL = SQL & "WHERE DO_DOMAINE = 0 "
            SQL = SQL & "AND DO_TYPE = 1 "
            SQL = SQL & "AND DO_PIECE = " & F_SQL_E(NumCommande, "NonSage", ".")
            MsgRetour = F_DataExiste(ConnexODBC, SQL, DonneesExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Tests whether a document exists in F_DOCENTETE for any domain, type and piece number the
    ''' caller gives.
    ''' </summary>
    Public Function F_TestDocumentExiste(ByVal ConnexODBC As OdbcConnection, ByVal Domaine As Integer, ByVal TypeDoc As Integer, ByVal NumDocument As String, ByRef DonneesExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""


        Try
            SQL = ""
            SQL = SQL & "SELECT DO_PIECE "
            SQL = SQL & "FROM F_DOCENTETE "
            SQL = SQL & "WHERE DO_DOMAINE = " & F_SQL_E(Domaine, "NonSage", ".")
            SQL = SQL & "AND DO_TYPE = " & F_SQL_E(TypeDoc, "NonSage", ".")
            SQL = SQL & "AND DO_PIECE = " & F_SQL_E(NumDocument, "NonSage", ".")
            MsgRetour = F_DataExiste(ConnexODBC, SQL, DonneesExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Deletes every F_DOCLIGNE row of piece NumCommande with DO_DOMAINE 0 and DO_TYPE 1. This
    ''' function and F_SuppressionEnteteCommande run separate statements with no transaction of
    ''' their own. Removing lines and header together is atomic only between S_OuvreTransaction and
    ''' S_FinTransaction on the same connection. On error the handler receives an empty SQL text.
    ''' </summary>
    Public Function F_SuppressionLignesCommande(ByVal ConnexODBC As OdbcConnection, ByVal NumCommande As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String
        Dim Cmd As OdbcCommand

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""


        Try
            SQL = ""
            SQL = SQL & "DELETE FROM F_DOCLIGNE "
            SQL = SQL & "WHERE DO_DOMAINE = 0 "
            SQL = SQL & "AND DO_TYPE = 1 "
            SQL = SQL & "AND DO_PIECE = " & F_SQL_E(NumCommande, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Deletes the F_DOCENTETE header of that same piece. Zero matches is not an error, and the
    ''' handler receives an empty SQL text on failure.
    ''' </summary>
    Public Function F_SuppressionEnteteCommande(ByVal ConnexODBC As OdbcConnection, ByVal NumCommande As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String
        Dim Cmd As OdbcCommand

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "DELETE FROM F_DOCENTETE "
            SQL = SQL & "WHERE DO_DOMAINE = 0 "
            SQL = SQL & "AND DO_TYPE = 1 "
            SQL = SQL & "AND DO_PIECE = " & F_SQL_E(NumCommande, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Returns in Cours the D_Cours of currency NumDevise from P_DEVISE. Number 0 is answered with
    ''' Cours 0 without any query, and an unknown number also leaves 0.
    ''' F_RecherchePrixUnitaireAvecDeviseArticle divides by the rate, and a Double division by 0
    ''' gives infinity rather than an exception.
    ''' </summary>
    Public Function F_RechercheCoursDevise(ByVal ConnexODBC As OdbcConnection, ByVal NumDevise As Integer, ByRef Cours As Double) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        Cours = 0

        Try
            'Devise Euro.
            If NumDevise = 0 Then
                Cours = 0
                Return MsgRetour
            End If

            SQL = ""
            SQL = SQL & "SELECT D_Cours "
            SQL = SQL & "FROM P_DEVISE "
            SQL = SQL & "WHERE CbIndice = " & F_SQL_E(NumDevise, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()
            If Rs.Read() Then
                Cours = F_DblNull(Rs("D_Cours"))
            End If
            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Sums DL_QteBC, a quantity, over the F_DOCLIGNE lines of the article with DO_Domaine 1 and
    ''' DO_Type 12 whose DO_Date falls between N days ago and now. It returns 0 on error.
    ''' </summary>
    Public Function F_RechercheMontantEnCommande(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal NbJoursAnalyseCommandeAchat As String) As Double
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim TotalEnCommandes As Double

        'Initialisaiton de la fonction.
        TotalEnCommandes = 0
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT SUM(DL_QteBC) AS TotalCommandeAchat "
            SQL = SQL & "FROM F_DOCLIGNE "
            SQL = SQL & "WHERE DO_Domaine = 1 "
            SQL = SQL & "AND DO_Type = 12 "
            ' The day count text goes through Val, then CLng. "30" and "30 days" both give 30;
            ' "7.6" gives 8; "abc" gives 0, which makes a window from now to now. BETWEEN includes
            ' both ends.
            SQL = SQL & "AND DO_Date BETWEEN DATEADD(Day, -" & CLng(Val(NbJoursAnalyseCommandeAchat)) & ", GETDATE()) AND GETDATE() "
            SQL = SQL & "AND AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                ' A SUM without GROUP BY always returns one row, so Read succeeds even when there
                ' are no lines. The SUM is then NULL, and the result is whatever F_DblNull gives
                ' for it.
                TotalEnCommandes = F_DblNull(Rs("TotalCommandeAchat"))
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            F_RechercheMontantEnCommande = TotalEnCommandes

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            F_RechercheMontantEnCommande = TotalEnCommandes
            Exit Function
        End Try


    End Function


    ''' <summary>
    ''' Returns AC_PRIXVEN for the article and category, from the row F_F_ARTCLIENT_Categorie_Existe
    ''' tests for. It gives 0 when there is no row or on error.
    ''' </summary>
    Public Function F_RenvoiePrixCategorieTarifaires(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal IndiceCategorie As Integer) As Double
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim PrixHT As Double

        'Initialisaiton de la fonction.
        PrixHT = 0
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT AC_PRIXVEN "
            SQL = SQL & "FROM F_ARTCLIENT "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND AC_Categorie = " & F_SQL_E(IndiceCategorie, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then PrixHT = F_DblNull(Rs("AC_PRIXVEN"))

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            'Renvoie le prix HT.
            F_RenvoiePrixCategorieTarifaires = PrixHT

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            F_RenvoiePrixCategorieTarifaires = 0
            Exit Function
        End Try


    End Function


    ''' <summary>
    ''' Returns in NumCompteGeneral the CG_NumPrinc of account CodeClient, or an empty string when
    ''' the account is not found.
    ''' </summary>
    Public Function F_RechercheCompteComptablePrincipal(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient As String, ByRef NumCompteGeneral As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        NumCompteGeneral = ""
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT CG_NumPrinc "
            SQL = SQL & "FROM F_COMPTET "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeClient, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then NumCompteGeneral = F_TNull(Rs("CG_NumPrinc"))

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Returns AR_SuiviStock for the article. The result is 0 both when the article is missing and
    ''' when its stored value is 0.
    ''' </summary>
    Public Function F_RechercheModeSuiviStock(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByRef AR_SuiviStock As Integer) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        AR_SuiviStock = 0
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT AR_SuiviStock "
            SQL = SQL & "FROM F_ARTICLE "
            SQL = SQL & "WHERE AR_Ref = " & F_SQL_E(RefArticle, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then AR_SuiviStock = F_INull(Rs("AR_SuiviStock"))

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Reads the sales unit label and the gross and net weights of an article. The query
    ''' inner-joins F_ARTICLE to P_UNITE on AR_UniteVen = cbIndice, so an article whose unit has no
    ''' P_UNITE row returns nothing. The weights are reset to 0 first, but UniteVenteIntitule is
    ''' not, so with no row it keeps the value the caller passed in.
    ''' </summary>
    Public Function F_RecherchePoidUnitesArticle(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByRef UniteVenteIntitule As String, ByRef AR_PoidsBrut As Double, ByRef AR_PoidsNet As Double) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        AR_PoidsBrut = 0
        AR_PoidsNet = 0
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT P_UNITE.U_Intitule, F_ARTICLE.AR_PoidsBrut, F_ARTICLE.AR_PoidsNet "
            SQL = SQL & "FROM F_ARTICLE, P_UNITE "
            SQL = SQL & "WHERE F_ARTICLE.AR_UniteVen = P_UNITE.cbIndice "
            SQL = SQL & "AND F_ARTICLE.AR_Ref = " & F_SQL_E(RefArticle, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                UniteVenteIntitule = F_TNull(Rs("U_Intitule"))
                AR_PoidsBrut = F_DblNull(Rs("AR_PoidsBrut"))
                AR_PoidsNet = F_DblNull(Rs("AR_PoidsNet"))
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Returns N_CatCompta of the account, or 0 when the account is not found.
    ''' </summary>
    Public Function F_RechercheCategorieComptable(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient As String, ByRef CategorieComptable As Integer) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        CategorieComptable = 0
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT N_CatCompta "
            SQL = SQL & "FROM F_COMPTET "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeClient, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then _
                CategorieComptable = F_INull(Rs("N_CatCompta"))

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Returns the CT_NumPayeur of the account directly rather than a status. The result is an
    ''' empty string when the account is missing, when the field is empty, or on error.
    ''' </summary>
    Public Function F_RecherchePayeur(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim NumPayeur As String


        'Initialisation de la fonction.
        NumPayeur = ""
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT CT_NumPayeur "
            SQL = SQL & "FROM F_COMPTET "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeClient, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then _
                NumPayeur = F_TNull(Rs("CT_NumPayeur"))

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            F_RecherchePayeur = NumPayeur

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            F_RecherchePayeur = ""
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Returns CO_No of the account directly, with 0 for a missing account, an empty field or an
    ''' error.
    ''' </summary>
    Public Function F_RechercheNumRepresentant(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient As String) As Integer
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim NumRepresentant As Integer

        'Initialisation de la fonction.
        NumRepresentant = 0
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT CO_No "
            SQL = SQL & "FROM F_COMPTET "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeClient, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then _
                NumRepresentant = F_INull(Rs("CO_No"))

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            F_RechercheNumRepresentant = NumRepresentant

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            F_RechercheNumRepresentant = 0
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Reads the client's own reference AC_RefClient for the article from F_ARTCLIENT. When
    ''' CodeCentrale is not empty, it replaces CodeClient as the account searched. Example:
    ''' CodeClient "C001" with CodeCentrale "" queries C001; with CodeCentrale "CENT1" it queries
    ''' CENT1, and C001's own row is not consulted.
    ''' </summary>
    Public Function F_RechercheRefArticleClient(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal CodeClient As String, ByVal CodeCentrale As String, ByRef RefArticleClient As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim CodeFacture As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        RefArticleClient = ""
        SQL = ""

        Try
            If CodeCentrale = "" Then
                CodeFacture = CodeClient
            Else
                CodeFacture = CodeCentrale
            End If

            SQL = ""
            SQL = SQL & "SELECT AC_RefClient "
            SQL = SQL & "FROM F_ARTCLIENT "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND CT_NUM = " & F_SQL_E(CodeFacture, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then RefArticleClient = F_TNull(Rs("AC_RefClient"))

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            F_RechercheRefArticleClient = F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Gathers what a document line needs for an article: designation, unit label, the AR_PrixTTC
    ''' price flag, unit price, discount and its type, stock tracking mode, and the first VAT code
    ''' and rate. The VAT code and rate come first from F_RechercheCodeTVA and F_RechercheTauxTVA. A
    ''' non-"OK" from either returns at once, before the price query, with the other outputs at
    ''' their reset values. Domaine 0 prices the article for the client through F_ARTCLIENT and
    ''' AR_PrixVen; any other value prices it for the supplier through F_ARTFOURNISS and AR_PrixAch.
    ''' </summary>
    Public Function F_TrouveInfoArticle(ByVal ConnexODBC As OdbcConnection, ByVal Domaine As Integer, ByVal CodeTiers As String, _
                                              ByVal RefArticle As String, _
                                              ByRef Designation As String, ByRef UniteVen As String, ByRef TypeMontant As Integer, _
                                              ByRef PrixUnitaire As Double, ByRef CodeTVA1 As String, ByRef TauxTaxe1 As Double, _
                                              ByRef ValeurRemise As Double, ByRef TypeRemise As Integer, ByRef SuiviStock As Integer) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String
        Dim PrixUnitaireArticle As Double

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        Designation = ""
        TypeMontant = 0
        PrixUnitaire = 0
        CodeTVA1 = ""
        TauxTaxe1 = 0
        ValeurRemise = 0
        TypeRemise = 0
        SuiviStock = 0
        SQL = ""
        PrixUnitaireArticle = 0

        'Recherche les codes de TVA courant.
        MsgRetour = F_RechercheCodeTVA(ConnexODBC, RefArticle, 1, Domaine, CodeTVA1, 1)
        If MsgRetour <> "OK" Then Return MsgRetour

        'Recherche taux de TVA courant.
        MsgRetour = F_RechercheTauxTVA(ConnexODBC, RefArticle, 1, Domaine, TauxTaxe1, 1)
        If MsgRetour <> "OK" Then Return MsgRetour

        'Recherche le couple prix des articles.
        Try
            If Domaine = 0 Then
                'Devis/Commandes.
                SQL = ""
                SQL = SQL & "SELECT F_ARTICLE.AR_Ref, F_ARTICLE.AR_Design, F_ARTICLE.AR_PrixTTC, "
                SQL = SQL & "F_ARTICLE.AR_PrixVen AS Prix_Article, F_ARTICLE.AR_SuiviStock, "
                SQL = SQL & "P_UNITE.U_Intitule, F_ARTCLIENT.AC_Remise AS Tiers_Remise, "
                ' When no F_ARTCLIENT row matches, AC_PrixVen is NULL. CASE NULL matches no WHEN,
                ' so the ELSE ISNULL falls back to the sale price AR_PrixVen. A stored client price
                ' of 0 also gives AR_PrixVen. In this branch Tiers_Prix is therefore never NULL
                ' while F_ARTICLE has the row.
                SQL = SQL & "CASE F_ARTCLIENT.AC_PrixVen "
                SQL = SQL & "WHEN 0 THEN F_ARTICLE.AR_PrixVen "
                SQL = SQL & "ELSE ISNULL(F_ARTCLIENT.AC_PrixVen, F_ARTICLE.AR_PrixVen) "
                SQL = SQL & "END AS Tiers_Prix "
                SQL = SQL & "FROM F_ARTICLE LEFT JOIN P_UNITE ON "
                SQL = SQL & "( F_ARTICLE.AR_UniteVen = P_UNITE.cbMarq ) "
                SQL = SQL & "LEFT JOIN F_ARTCLIENT ON "
                SQL = SQL & "(F_ARTICLE.AR_Ref = F_ARTCLIENT.AR_Ref "
                SQL = SQL & "AND F_ARTCLIENT.CT_Num = " & F_SQL_E(CodeTiers, "NonSage", ".") & ") "
                SQL = SQL & "WHERE F_ARTICLE.AR_Ref = " & F_SQL_E(RefArticle, "NonSage", ".")

            Else
                'Factures/Livraisons/Avoirs.
                SQL = ""
                SQL = SQL & "SELECT F_ARTICLE.AR_Ref, F_ARTICLE.AR_Design, F_ARTICLE.AR_PrixTTC, "
                SQL = SQL & "F_ARTICLE.AR_PrixAch AS Prix_Article, F_ARTICLE.AR_SuiviStock, "
                ' Here Tiers_Prix is AF_PrixAch from the left join, so it is NULL when the
                ' supplier has no F_ARTFOURNISS row for the article. The fallback to Prix_Article
                ' below covers that case when F_DblNull turns the NULL into 0.
                SQL = SQL & "P_UNITE.U_Intitule, F_ARTFOURNISS.AF_PrixAch AS Tiers_Prix, "
                SQL = SQL & "F_ARTFOURNISS.AF_Remise AS Tiers_Remise "
                SQL = SQL & "FROM F_ARTICLE LEFT JOIN P_UNITE ON "
                SQL = SQL & "( F_ARTICLE.AR_UniteVen = P_UNITE.cbMarq ) "
                SQL = SQL & "LEFT JOIN F_ARTFOURNISS ON "
                SQL = SQL & "(F_ARTICLE.AR_Ref = F_ARTFOURNISS.AR_Ref "
                SQL = SQL & "AND F_ARTFOURNISS.CT_Num = " & F_SQL_E(CodeTiers, "NonSage", ".") & ") "
                SQL = SQL & "WHERE F_ARTICLE.AR_Ref = " & F_SQL_E(RefArticle, "NonSage", ".")

            End If

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            ' UniteVen is not reset at the start. When no article row comes back, it keeps the
            ' caller's value while the other outputs stay at 0 or "".
            If Rs.Read() Then
                Designation = F_TNull(Rs("AR_Design"))
                UniteVen = F_TNull(Rs("U_Intitule"))
                PrixUnitaireArticle = F_DblNull(Rs("Prix_Article"))
                TypeMontant = F_INull(Rs("AR_PrixTTC"))
                PrixUnitaire = F_DblNull(Rs("Tiers_Prix"))
                ValeurRemise = F_DblNull(Rs("Tiers_Remise"))
                SuiviStock = F_INull(Rs("AR_SuiviStock"))
            End If
            ' TypeRemise becomes 1 for any non-zero discount, negative included; the discount
            ' value itself is passed through unchanged. A unit price of 0 is then replaced by the
            ' article price. Example: with Domaine 1, AF_PrixAch 0 and AR_PrixAch 12.5 give 12.5,
            ' while AF_PrixAch 11 keeps 11.
            If ValeurRemise <> 0 Then TypeRemise = 1
            'Si pas de tarif spécifique client, prend le prix article.
            If PrixUnitaire = 0 Then PrixUnitaire = PrixUnitaireArticle
            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Returns an article's gross and net unit weights converted to UnitePoidsDemande, which is
    ''' matched only as "Gramme" or "Kilogramme". Any other text, or an AR_UnitePoids outside 0 to
    ''' 4, returns the stored values unconverted. For each code, the Gramme factor is 1000 times the
    ''' Kilogramme factor. Both outputs are 0 when the article is missing.
    ''' </summary>
    Public Function F_RecherchePoidsArticle(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, _
                                            ByRef PoidsBrutUnitaire As Double, ByRef PoidsNetunitaire As Double, _
                                            ByVal UnitePoidsDemande As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String
        Dim AR_UnitePoids As Integer


        'Initialisation de la fonction.
        MsgRetour = "OK"
        PoidsBrutUnitaire = 0
        PoidsNetunitaire = 0
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT AR_PoidsBrut, AR_PoidsNet, AR_UnitePoids "
            SQL = SQL & "FROM F_ARTICLE "
            SQL = SQL & "WHERE AR_Ref = " & F_SQL_E(RefArticle, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                'Recupère le poids d'origine de l'article.
                PoidsBrutUnitaire = F_DblNull(Rs("AR_PoidsBrut"))
                PoidsNetunitaire = F_DblNull(Rs("AR_PoidsNet"))
                AR_UnitePoids = F_INull(Rs("AR_UnitePoids"))

                'Convertit le poids d'origine dans l'unité de poids demandée.
                Select Case UnitePoidsDemande
                    ' Factors in this branch: code 0 multiplies by 1,000,000, code 1 by 100,000,
                    ' code 2 by 1000, code 3 keeps the value and code 4 divides by 1000. Example:
                    ' a stored 1.5 with code 2 becomes 1500.
                    Case "Gramme"
                        Select Case AR_UnitePoids
                            Case 0
                                PoidsBrutUnitaire = PoidsBrutUnitaire * 1000 * 1000
                                PoidsNetunitaire = PoidsNetunitaire * 1000 * 1000
                            Case 1
                                PoidsBrutUnitaire = PoidsBrutUnitaire * 1000 * 100
                                PoidsNetunitaire = PoidsNetunitaire * 1000 * 100
                            Case 2
                                PoidsBrutUnitaire = PoidsBrutUnitaire * 1000
                                PoidsNetunitaire = PoidsNetunitaire * 1000
                            Case 3
                                PoidsBrutUnitaire = PoidsBrutUnitaire
                                PoidsNetunitaire = PoidsNetunitaire
                            Case 4
                                PoidsBrutUnitaire = PoidsBrutUnitaire / 1000
                                PoidsNetunitaire = PoidsNetunitaire / 1000
                        End Select

                    ' Factors in this branch: code 0 multiplies by 1000, code 1 by 100, code 2
                    ' keeps the value, code 3 divides by 1000 and code 4 divides by 1,000,000.
                    ' Example: a stored 2 with code 1 becomes 200 here and 200000 in the Gramme
                    ' branch.
                    Case "Kilogramme"
                        Select Case AR_UnitePoids
                            Case 0
                                PoidsBrutUnitaire = PoidsBrutUnitaire * 1000
                                PoidsNetunitaire = PoidsNetunitaire * 1000
                            Case 1
                                PoidsBrutUnitaire = PoidsBrutUnitaire * 100
                                PoidsNetunitaire = PoidsNetunitaire * 100
                            Case 2
                                PoidsBrutUnitaire = PoidsBrutUnitaire
                                PoidsNetunitaire = PoidsNetunitaire
                            Case 3
                                ' Example: AR_UnitePoids 3 with a stored 250 gives 0.25 here, and
                                ' the same article gives 250 in the "Gramme" branch.
                                PoidsBrutUnitaire = PoidsBrutUnitaire / 1000
                                PoidsNetunitaire = PoidsNetunitaire / 1000
                            Case 4
                                PoidsBrutUnitaire = PoidsBrutUnitaire / 1000 / 1000
                                PoidsNetunitaire = PoidsNetunitaire / 1000 / 1000
                        End Select
                End Select
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Works out a supplier purchase price in base currency and, when it applies, in the supplier's
    ''' currency. An article with either range number non-zero takes TG_Prix from F_TARIFGAM and
    ''' returns without consulting F_ARTFOURNISS, even when that price is 0. Other articles take
    ''' AF_PrixAch and AF_PrixDev from the F_ARTFOURNISS row whose AF_Devise equals DeviseTiers.
    ''' Both outputs start at 0, so a missing tariff yields zeros with status "OK".
    ''' </summary>
    Public Function F_RecherchePrixUnitaireAvecDeviseArticle(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, ByVal NumGamme1 As Integer, ByVal NumGamme2 As Integer, ByVal CodeTiers As String, ByVal DeviseTiers As Integer, ByVal DeviseCours As Double, ByRef PrixUnitaire As Double, ByRef PrixUnitaireDevise As Double) As String
        'Déclaration des variables de la fonction.
        Dim MsgRetour As String
        Dim PrixUnitaireGamme As Double
        Dim PrixUnitaireArticle_Euro As Double
        Dim PrixUnitaireArticle_Dev As Double

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        PrixUnitaire = 0
        PrixUnitaireDevise = 0
        PrixUnitaireGamme = 0
        PrixUnitaireArticle_Euro = 0
        PrixUnitaireArticle_Dev = 0

        Try
            'ARTICLE GAMME 1/2:
            If NumGamme1 <> 0 Or NumGamme2 <> 0 Then
                'Tarif article/fournisseur en cours pour l'article gamme avec le tiers fournisseur.
                MsgRetour = F_RechecheTarifFournissGamme(ConnexODBC, RefArticle, NumGamme1, NumGamme2, CodeTiers, _
                                                         PrixUnitaireGamme)
                If MsgRetour <> "OK" Then Return MsgRetour
                'Détermine quel prix prendre.
                If PrixUnitaireGamme <> 0 And DeviseTiers <> 0 Then
                    ' When the range price is non-zero and the supplier has a currency, TG_Prix is
                    ' treated as the currency price and converted by dividing by DeviseCours.
                    ' Example: TG_Prix 110 and DeviseCours 1.1 give PrixUnitaireDevise 110 and
                    ' PrixUnitaire 100.
                    PrixUnitaireDevise = PrixUnitaireGamme
                    PrixUnitaire = PrixUnitaireDevise / DeviseCours
                Else
                    ' With DeviseTiers 0 or a range price of 0, the range price is used directly
                    ' as the base price, and PrixUnitaireDevise stays 0.
                    PrixUnitaire = PrixUnitaireGamme
                End If
                Return MsgRetour
            End If

            'ARTICLE SIMPLE SANS GAMME 1/2:
            'Tarif article/fournisseur en cours pour l'article simple (en ref pivot).
            MsgRetour = F_RechercheTarifFournissArticle(ConnexODBC, RefArticle, CodeTiers, DeviseTiers, _
                                                        PrixUnitaireArticle_Euro, PrixUnitaireArticle_Dev)
            If MsgRetour <> "OK" Then Return MsgRetour
            'Détermine quel prix prendre.
            PrixUnitaire = PrixUnitaireArticle_Euro
            PrixUnitaireDevise = PrixUnitaireArticle_Dev

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Returns TG_Prix of the F_TARIFGAM row for the article, both range numbers and the supplier
    ''' in TG_RefCF, or 0 when there is no such row.
    ''' </summary>
    Public Function F_RechecheTarifFournissGamme(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, _
                                                 ByVal NumGamme1 As Integer, ByVal NumGamme2 As Integer, ByVal CodeTiers As String, _
                                                 ByRef PrixUnitaireGamme As Double) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        SQL = ""
        PrixUnitaireGamme = 0

        Try
            SQL = ""
            SQL = SQL & "SELECT TG_Prix "
            SQL = SQL & "FROM F_TARIFGAM "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND AG_No1 = " & F_SQL_E(NumGamme1, "NonSage", ".")
            SQL = SQL & "AND AG_No2 = " & F_SQL_E(NumGamme2, "NonSage", ".")
            SQL = SQL & "AND TG_RefCF = " & F_SQL_E(CodeTiers, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()
            If Rs.Read() Then
                PrixUnitaireGamme = F_DblNull(Rs("TG_Prix"))
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour


        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Returns AF_PrixAch and AF_PrixDev for the article, the supplier and the currency number.
    ''' Both are 0 when no row has that currency, even if the supplier has a row in another
    ''' currency.
    ''' </summary>
    Public Function F_RechercheTarifFournissArticle(ByVal ConnexODBC As OdbcConnection, ByVal RefArticle As String, _
                                                    ByVal CodeTiers As String, ByVal DeviseTiers As Integer, _
                                                    ByRef PrixUnitaireArticle As Double, _
                                                    ByRef PrixUnitaireArticleDevise As Double) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        SQL = ""
        PrixUnitaireArticle = 0
        PrixUnitaireArticleDevise = 0

        Try
            SQL = ""
            SQL = SQL & "SELECT AF_PrixAch, AF_PrixDev "
            SQL = SQL & "FROM F_ARTFOURNISS "
            SQL = SQL & "WHERE AR_REF = " & F_SQL_E(RefArticle, "NonSage", ".")
            SQL = SQL & "AND CT_Num = " & F_SQL_E(CodeTiers, "NonSage", ".")
            SQL = SQL & "AND AF_Devise = " & F_SQL_E(DeviseTiers, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                PrixUnitaireArticle = F_DblNull(Rs("AF_PrixAch"))
                PrixUnitaireArticleDevise = F_DblNull(Rs("AF_PrixDev"))
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Finds the client's main delivery address, the F_LIVRAISON row with LI_PRINCIPAL 1, and
    ''' returns its LI_NO, or -1 when there is none. F_RechercheNumAdresseLivraison runs the same
    ''' query but returns 0 for that case, so the two "none" values differ. On error,
    ''' NumAdresseLivraison is left as the caller passed it.
    ''' </summary>
    Public Function F_ChercheAdresseLivraisonDefaut(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient_C17 As String, ByRef NumAdresseLivraison As Integer) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT LI_NO "
            SQL = SQL & "FROM F_LIVRAISON "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeClient_C17, "NonSage", ".")
            SQL = SQL & "AND LI_PRINCIPAL = 1 "

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                NumAdresseLivraison = F_INull(Rs("LI_NO"))
            Else
                'Adresse comme coordonnée facturation.
                NumAdresseLivraison = -1
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Looks for a delivery address of the client whose title, upper-cased and cut to 17 characters
    ''' on the server, equals IntitulerAVerifier. The argument is not transformed, so it must be at
    ''' most 17 characters, and under a case-sensitive collation also upper case. Example: a stored
    ''' "Entrepot Nord Lyon Est" compares as "ENTREPOT NORD LYO". The function returns the first
    ''' matching LI_NO, or -1 when none matches.
    ''' </summary>
    Public Function F_VerifieIntituleLivraisonUnique(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient As String, ByVal IntitulerAVerifier As String, ByRef NumAdresseLivraison As Integer) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT F_LIVRAISON.LI_NO "
            SQL = SQL & "FROM F_LIVRAISON "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeClient, "NonSage", ".")
            SQL = SQL & "AND LEFT(UPPER(LI_INTITULE),17) = " & F_SQL_E(IntitulerAVerifier, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()
            'Si une réponse, le numéro d'adresse est mémorisé.
            If Rs.Read() Then
                NumAdresseLivraison = F_INull(Rs("LI_NO"))
            Else
                NumAdresseLivraison = -1
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Sets AutreAdresseExiste when the client has at least one F_LIVRAISON row of any kind, the
    ''' main address included. The query runs on the module-level ConnexSQL connection, not on
    ''' ConnexODBC.
    ''' </summary>
    Public Function F_AutreAdresseExiste(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient As String, ByRef AutreAdresseExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""


        Try
            SQL = ""
            SQL = SQL & "SELECT LI_No "
            SQL = SQL & "FROM F_LIVRAISON "
            SQL = SQL & "WHERE CT_Num = " & F_SQL_E(CodeClient, "NonSage", ".")

            MsgRetour = F_DataExiste(ConnexSQL, SQL, AutreAdresseExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Returns the LI_NO of the client address whose LI_INTITULE equals the full title, or -1 when
    ''' there is none. Unlike F_VerifieIntituleLivraisonUnique, it compares the whole stored title,
    ''' with no UPPER and no truncation.
    ''' </summary>
    Public Function F_RenvoieNumAdresseLivraison(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient As String, ByVal IntitulerLivraison As String, ByRef NumAdresseLivraison As Integer) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader


        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""


        Try
            SQL = ""
            SQL = SQL & "SELECT LI_NO "
            SQL = SQL & "FROM F_LIVRAISON "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeClient, "NonSage", ".")
            SQL = SQL & "AND LI_INTITULE = " & F_SQL_E(IntitulerLivraison, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                NumAdresseLivraison = F_INull(Rs("LI_NO"))
            Else
                NumAdresseLivraison = -1
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Runs the same main-address query as F_ChercheAdresseLivraisonDefaut and returns the result
    ''' as a Long through F_LngNull. It gives 0 when there is no main address or on error.
    ''' </summary>
    Public Function F_RechercheNumAdresseLivraison(ByVal ConnexODBC As OdbcConnection, ByVal CodeClient As String) As Long
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim NumAdresseLivraison As Long

        'Initialisation de la fonction.
        NumAdresseLivraison = 0
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT LI_No "
            SQL = SQL & "FROM F_LIVRAISON "
            SQL = SQL & "WHERE CT_NUM = " & F_SQL_E(CodeClient, "NonSage", ".")
            SQL = SQL & "AND LI_Principal = 1 "

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                NumAdresseLivraison = F_LngNull(Rs("LI_No"))
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return NumAdresseLivraison

        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
            Return 0

        End Try

    End Function


    ''' <summary>
    ''' Computes the next document number from the F_DOCCURRENTPIECE counter without writing it
    ''' back. The counter changes only when F_MemoriseNumeroDocumentUtiliser stores the number used,
    ''' so two calls without that write in between return the same number. The current number is
    ''' split at its first digit into a text prefix and a numeric tail, and the tail is incremented
    ''' and padded to six digits.
    ''' </summary>
    Public Function F_RenvoieProchainNumeroDocument(ByVal ConnexODBC As OdbcConnection, ByVal Domaine As Integer, ByVal IdCol As Integer, ByVal Souche As Integer, ByRef ProchainNumeroCommande As String) As String
        'Déclaration des variables de la fonction.
        Dim MsgRetour As String
        Dim NumeroCommandeEnCours As String
        Dim Cptr As Integer
        Dim ChrTest As String
        Dim Chaine As String
        Dim ChaineADoubler As String
        Dim Resultat As Integer
        Dim NumeroCommandeIncrementee As Integer
        Dim TailleChaine As Integer

        'Initialisation de la procédure.
        MsgRetour = "OK"
        NumeroCommandeEnCours = ""
        ProchainNumeroCommande = ""
        Chaine = ""

        Try
            MsgRetour = F_RenvoieNumeroDocumentEnCours(ConnexODBC, Domaine, IdCol, Souche, NumeroCommandeEnCours)
            If MsgRetour <> "OK" Then Return MsgRetour

            'Récupère la chaine de caractère à doubler (indéterminée à priori).
            For Cptr = 1 To Len(NumeroCommandeEnCours)
                ' The scan stops at the first character IsNumeric accepts, and everything before
                ' it becomes the prefix. The whole remainder must then convert with CInt, so
                ' letters after the first digit make the conversion fail.
                ChrTest = Mid(NumeroCommandeEnCours, Cptr, 1)
                If IsNumeric(ChrTest) Then Exit For
                Chaine = Chaine & ChrTest
            Next Cptr

            'Récupère la dernière partie numérique à doubler.
            TailleChaine = Len(Chaine)
            ChaineADoubler = Mid(NumeroCommandeEnCours, TailleChaine + 1)
            ' Example: "FA000123" gives prefix "FA", tail "000123", value 123 and result
            ' "FA000124"; "BC999999" gives "BC1000000", because Format pads but never cuts. An
            ' empty or all-letter number leaves an empty tail, so CInt throws and the Catch
            ' returns the error text with ProchainNumeroCommande still empty.
            NumeroCommandeIncrementee = CInt(ChaineADoubler)

            'Incrémente le numéro de commande.
            Resultat = NumeroCommandeIncrementee + 1

            'Rajoute la partie incrémentée au numéro de commande de base récupérée précédemment.
            ProchainNumeroCommande = Chaine & Format(Resultat, "000000")

            Return MsgRetour

        Catch Ex As Exception
            F_RenvoieProchainNumeroDocument = F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Reads the current piece number DC_PIECE from F_DOCCURRENTPIECE for the domain, IdCol and
    ''' souche. It leaves an empty string when there is no row or on error.
    ''' </summary>
    Public Function F_RenvoieNumeroDocumentEnCours(ByVal ConnexODBC As OdbcConnection, ByVal Domaine As Integer, ByVal IdCol As Integer, ByVal Souche As Integer, ByRef NumeroDeCommande As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        NumeroDeCommande = ""
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT DC_PIECE "
            SQL = SQL & "FROM F_DOCCURRENTPIECE "
            SQL = SQL & "WHERE DC_DOMAINE = " & F_SQL_E(Domaine, "NonSage", ".")
            SQL = SQL & "AND DC_IDCOL = " & F_SQL_E(IdCol, "NonSage", ".")
            SQL = SQL & "AND DC_SOUCHE = " & F_SQL_E(Souche, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then NumeroDeCommande = F_TNull(Rs("DC_PIECE"))

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            NumeroDeCommande = ""
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Writes NumeroDeDocument back as the current number for the same domain, IdCol and souche. If
    ''' no such row exists, the UPDATE changes nothing and still returns "OK".
    ''' </summary>
    Public Function F_MemoriseNumeroDocumentUtiliser(ByVal ConnexODBC As OdbcConnection, ByVal Domaine As Integer, ByVal IdCol As Integer, ByVal Souche As Integer, ByVal NumeroDeDocument As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "UPDATE F_DOCCURRENTPIECE "
            SQL = SQL & "SET DC_PIECE = " & F_SQL_E(NumeroDeDocument, "NonSage", ".")
            SQL = SQL & "WHERE DC_DOMAINE = " & F_SQL_E(Domaine, "NonSage", ".")
            SQL = SQL & "AND DC_IDCOL = " & F_SQL_E(IdCol, "NonSage", ".")
            SQL = SQL & "AND DC_SOUCHE = " & F_SQL_E(Souche, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()

            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Saves the current number of the fixed counter row (domain 0, IdCol 1, souche 0) so that
    ''' S_RemetDernierNumeroPiece can put it back later.
    ''' </summary>
    Public Function F_RenvoieDernierNumeroPiece(ByVal ConnexODBC As OdbcConnection, ByRef DernierNumeroCommandeBase As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        DernierNumeroCommandeBase = ""
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT DC_PIECE "
            SQL = SQL & "FROM F_DOCCURRENTPIECE "
            SQL = SQL & "WHERE DC_DOMAINE = 0 "
            SQL = SQL & "AND DC_IDCOL = 1 "
            SQL = SQL & "AND DC_SOUCHE = 0 "

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then DernierNumeroCommandeBase = F_TNull(Rs("DC_PIECE"))

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Puts a number saved by F_RenvoieDernierNumeroPiece back into the same fixed counter row,
    ''' setting ARITHABORT ON before the update and OFF after it. Errors are reported and not
    ''' returned.
    ''' </summary>
    Public Sub S_RemetDernierNumeroPiece(ByVal ConnexODBC As OdbcConnection, ByVal DernierNumeroCommandeBase As String)
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand

        'Initialisation de la fonction.
        SQL = ""

        Try
            S_SetArithabort(ConnexODBC, "ON")

            SQL = ""
            SQL = SQL & "UPDATE F_DOCCURRENTPIECE "
            SQL = SQL & "SET DC_PIECE = " & F_SQL_E(DernierNumeroCommandeBase, "NonSage", ".")
            SQL = SQL & "WHERE DC_DOMAINE = 0 "
            SQL = SQL & "AND DC_IDCOL = 1 "
            SQL = SQL & "AND DC_SOUCHE = 0 "

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()

            S_SetArithabort(ConnexODBC, "OFF")

            Cmd.Dispose()
            Cmd = Nothing


        Catch Ex As Exception
            F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Sub


    ''' <summary>
    ''' Makes sure F_JMOUV has a row for the journal and period, inserting one when it is missing.
    ''' The check runs through F_PeriodeJournalExiste on the module-level ConnexSQL connection,
    ''' while the insert uses ConnexODBC. F_EcritureGenerale calls this before every insert it
    ''' makes.
    ''' </summary>
    Public Function F_GestionJournalComptableOuvert(ByVal ConnexODBC As OdbcConnection, ByVal CodeJournal As String, ByVal Periode As Date) As String
        'Déclaration des variables de la fonction.
        Dim MsgRetour As String
        Dim DonneesExiste As Boolean

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        DonneesExiste = False

        Try
            MsgRetour = F_PeriodeJournalExiste(ConnexSQL, CodeJournal, Periode, DonneesExiste)
            If MsgRetour <> "OK" Then Return MsgRetour

            'Si la période comptable n'existe pas dans F_JMOUV, la crée.
            If DonneesExiste = False Then
                MsgRetour = F_OuverturePeriodeJournal(ConnexODBC, CodeJournal, Periode)
                If MsgRetour <> "OK" Then Return MsgRetour
            End If

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    Private Function F_PeriodeJournalExiste(ByVal ConnexODBC As OdbcConnection, ByVal CodeJournal As String, ByVal Periode As Date, ByRef DonneesExiste As Boolean) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT JO_Num, JM_Date "
            SQL = SQL & "FROM F_JMOUV "
            SQL = SQL & "WHERE JO_Num = " & F_SQL_E(CodeJournal, "NonSage", ".")
            ' The lookup formats Periode with the "NonSage" mode, while F_OuverturePeriodeJournal
            ' inserts it with "SAGE". A row inserted there is found here only when both renderings
            ' give the same stored date.
            SQL = SQL & "AND JM_Date = " & F_SQL_E(Periode, "NonSage", ".")

            MsgRetour = F_DataExiste(ConnexODBC, SQL, DonneesExiste)
            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    Private Function F_OuverturePeriodeJournal(ByVal ConnexODBC As OdbcConnection, ByVal CodeJournal As String, ByVal Periode As Date) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim MsgRetour As String
        Dim Cmd As OdbcCommand

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""


        Try
            SQL = ""
            SQL = SQL & "INSERT INTO F_JMOUV (JO_Num, JM_Date "
            SQL = SQL & ") VALUES ( "
            SQL = SQL & F_SQL_V(CodeJournal, "NonSage", ".")
            ' The last value goes through F_SQL_E, so no separator appears before the closing
            ' parenthesis.
            SQL = SQL & F_SQL_E(Periode, "SAGE", ".")
            SQL = SQL & " )"

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()

            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Proposes the next free piece number for a journal as one more than the largest numeric
    ''' EC_Piece in F_ECRITUREC; non-numeric pieces are ignored. Example: pieces "12", "7" and "A3"
    ''' give "13".
    ''' </summary>
    Public Function F_ProchainNumPieceComptableLibre(ByVal ConnexODBC As OdbcConnection, ByVal CodeJournal As String, ByRef ProchainNumPiece As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String


        'Initialisation de la fonction.
        MsgRetour = "OK"
        ProchainNumPiece = ""
        SQL = ""

        Try
            SQL = ""
            SQL = SQL & "SELECT MAX(CONVERT(INT, EC_Piece)) AS PieceMax "
            SQL = SQL & "FROM F_ECRITUREC "
            SQL = SQL & "WHERE JO_Num = " & F_SQL_E(CodeJournal, "NonSage", ".")
            SQL = SQL & "AND ISNUMERIC(EC_Piece) = 1 "

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                ' An aggregate without GROUP BY always yields one row, so Read is True and the
                ' Else branch is not reached. With no numeric piece, MAX is NULL and the result is
                ' whatever F_INull returns for it, plus one.
                ProchainNumPiece = CStr(F_INull(Rs("PieceMax")) + 1)
            Else
                ProchainNumPiece = "1"
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Inserts one general-account line into F_ECRITUREC from TypInfosComptable, with EC_Sens 1,
    ''' the tiers account and the invoice reference. A zero Montant returns "OK" with nothing
    ''' written; any other amount, negative included, is written. The journal period is created
    ''' first through F_GestionJournalComptableOuvert.
    ''' </summary>
    Public Function F_EcritureGenerale(ByVal ConnexODBC As OdbcConnection, ByVal TypInfosComptable As StructInfosComptable) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim MsgRetour As String


        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""


        Try
            'Ne traite pas les montants à 0.
            If TypInfosComptable.Montant = 0 Then Return MsgRetour

            'Création d'une période comptable si besoin.
            MsgRetour = F_GestionJournalComptableOuvert(ConnexODBC, TypInfosComptable.CodeJournal, TypInfosComptable.Periode)
            If MsgRetour <> "OK" Then Return MsgRetour

            'Table F_ECRITUREC - Poste Général.
            SQL = ""
            SQL = SQL & "INSERT INTO F_ECRITUREC ( "
            SQL = SQL & "JO_Num, EC_No, JM_Date, EC_Jour, EC_Date, EC_Piece, EC_RefPiece, "
            SQL = SQL & "EC_Intitule, CT_Num, CG_Num, EC_Echeance, EC_Montant, EC_Sens "
            SQL = SQL & ") VALUES ( "
            SQL = SQL & F_SQL_V(TypInfosComptable.CodeJournal, "NonSage", ".")        'Code journal.
            ' EC_No is written as 0 on every line. The dates go through the "SAGE" mode, and all
            ' other values through "NonSage".
            SQL = SQL & F_SQL_V(0, "NonSage", ".")                      'N° Ecritures.
            SQL = SQL & F_SQL_V(TypInfosComptable.Periode, "SAGE", ".")            'N° Période.
            SQL = SQL & F_SQL_V(TypInfosComptable.JourEcriture, "NonSage", ".")       'Jour.
            SQL = SQL & F_SQL_V(TypInfosComptable.DateEcriture, "SAGE", ".") 'Date Ecriture.
            SQL = SQL & F_SQL_V(TypInfosComptable.Piece, "NonSage", ".")               'N° Pièces.
            SQL = SQL & F_SQL_V(TypInfosComptable.NumFacture, "NonSage", ".")   'Référence Pièces.
            SQL = SQL & F_SQL_V(TypInfosComptable.IntitulePiece, "NonSage", ".")  'Intitulé de la pièce.
            SQL = SQL & F_SQL_V(TypInfosComptable.CompteTiers, "NonSage", ".")        'N° Compte tiers.
            SQL = SQL & F_SQL_V(TypInfosComptable.CompteGeneral, "NonSage", ".")      'Compte général.
            SQL = SQL & F_SQL_V(TypInfosComptable.DateEcheance, "SAGE", ".") 'Date Echéance.
            SQL = SQL & F_SQL_V(TypInfosComptable.Montant, "NonSage", ".")             'Montant.
            ' The sense goes through F_SQL_E because it is the last value, so no separator may
            ' precede the closing parenthesis.
            SQL = SQL & F_SQL_E(1, "NonSage", ".")                       'Sens du montant.
            SQL = SQL & " )"

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()

            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Inserts the counterpart line. It reuses the general line's journal, period, day, dates,
    ''' piece and title, but uses account CompteContrepartie, EC_Sens 0 and the amount passed
    ''' separately, with no tiers account and no reference. It does not create the journal period
    ''' itself; that happens only through F_EcritureGenerale or F_GestionJournalComptableOuvert. A
    ''' zero MontantTotalTTC_Encours writes nothing.
    ''' </summary>
    Public Function F_EcritureContrepartie(ByVal ConnexODBC As OdbcConnection, ByVal TypInfosComptable As StructInfosComptable, ByVal MontantTotalTTC_Encours As Double) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        SQL = ""

        Try
            'Ne traite pas les montants à 0.
            If MontantTotalTTC_Encours = 0 Then Return MsgRetour

            'Table F_ECRITUREC - Contrepartie.
            SQL = ""
            SQL = SQL & "INSERT INTO F_ECRITUREC ( "
            SQL = SQL & "JO_Num, EC_No, JM_Date, EC_Jour, EC_Date, EC_Piece, EC_Intitule, "
            SQL = SQL & "CG_Num, EC_Echeance, EC_Montant, EC_Sens "
            SQL = SQL & ") VALUES ( "
            SQL = SQL & F_SQL_V(TypInfosComptable.CodeJournal, "NonSage", ".")        'Code journal.
            SQL = SQL & F_SQL_V(0, "NonSage", ".")                      'N° Ecritures.
            SQL = SQL & F_SQL_V(TypInfosComptable.Periode, "SAGE", ".")            'N° Période.
            SQL = SQL & F_SQL_V(TypInfosComptable.JourEcriture, "NonSage", ".")       'Jours.
            SQL = SQL & F_SQL_V(TypInfosComptable.DateEcriture, "SAGE", ".") 'Date Ecriture.
            SQL = SQL & F_SQL_V(TypInfosComptable.Piece, "NonSage", ".")              'N° Pièces.
            SQL = SQL & F_SQL_V(TypInfosComptable.IntitulePiece, "NonSage", ".") 'Intitulé de la pièce.
            SQL = SQL & F_SQL_V(TypInfosComptable.CompteContrepartie, "NonSage", ".") 'Compte Général.
            SQL = SQL & F_SQL_V(TypInfosComptable.DateEcheance, "SAGE", ".")  'Date Echéance.
            SQL = SQL & F_SQL_V(MontantTotalTTC_Encours, "NonSage", ".")         'Montant.
            SQL = SQL & F_SQL_E(0, "NonSage", ".")                      'Sens du montant.
            SQL = SQL & " )"

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()

            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Reads the code and title of storage location NumEmplacement in depot NumDepot.
    ''' NumEmplacement 0 returns blank values without a query, and an unknown pair also leaves them
    ''' blank.
    ''' </summary>
    Public Function F_RechercheCodeLibelleEmplacement(ByVal ConnexODBC As OdbcConnection, ByVal NumDepot As Integer, ByVal NumEmplacement As Integer, ByRef CodeEmplacement_C13 As String, ByRef IntituleEmplacement_C35 As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim Rs As OdbcDataReader
        Dim MsgRetour As String

        'Initialisaiton de la fonction.
        MsgRetour = "OK"
        CodeEmplacement_C13 = ""
        IntituleEmplacement_C35 = ""
        SQL = ""

        Try
            If NumEmplacement = 0 Then Return MsgRetour

            SQL = ""
            SQL = SQL & "SELECT DP_Code, DP_Intitule "
            SQL = SQL & "FROM F_DEPOTEMPL "
            SQL = SQL & "WHERE DE_No = " & F_SQL_E(NumDepot, "NonSage", ".")
            SQL = SQL & "AND DP_No = " & F_SQL_E(NumEmplacement, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Rs = Cmd.ExecuteReader()

            If Rs.Read() Then
                CodeEmplacement_C13 = F_TNull(Rs("DP_Code"))
                IntituleEmplacement_C35 = F_TNull(Rs("DP_Intitule"))
            End If

            Rs.Close()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, SQL, "")
        End Try

    End Function


    ''' <summary>
    ''' Clears the barcode by setting it to NULL on every F_ARTFOURNISS row that holds it, whatever
    ''' the article or supplier. An empty barcode does nothing and returns "OK". The three functions
    ''' that follow do the same for F_ARTICLE, F_ARTENUMREF and F_TARIFGAM, so clearing a barcode
    ''' everywhere takes all four calls.
    ''' </summary>
    Public Function F_EffaceCodeBarreF_ARTFOURNISS(ByVal ConnexODBC As OdbcConnection, ByVal CodeBarreArticleFourniss As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim MsgRetour As String

        'Initialisaiton de la procedure.
        MsgRetour = "OK"
        SQL = ""

        Try
            'Teste la présence d'un code barre référencé.
            If CodeBarreArticleFourniss = "" Then Return MsgRetour

            'Efface le code barre dans la table F_ARTFOURNISS si celui-ci y était référencé.
            SQL = ""
            SQL = SQL & "UPDATE F_ARTFOURNISS "
            SQL = SQL & "SET AF_CodeBarre = Null "
            SQL = SQL & "WHERE AF_CodeBarre = " & F_SQL_E(CodeBarreArticleFourniss, "NonSage", ".")
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Sets AR_CODEBARRE to NULL on every F_ARTICLE row holding this barcode; an empty barcode
    ''' returns "OK" without a query.
    ''' </summary>
    Public Function F_EffaceCodeBarreF_ARTICLE(ByVal ConnexODBC As OdbcConnection, ByVal CodeBarreArticle As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim MsgRetour As String

        'Initialisaiton de la procedure.
        MsgRetour = "OK"
        SQL = ""

        Try
            'Teste la présence d'un code barre référencé.
            If CodeBarreArticle = "" Then Return MsgRetour

            'Efface le code barre dans la table F_ARTICLE si celui-ci y était référencé.
            SQL = ""
            SQL = SQL & "UPDATE F_ARTICLE "
            SQL = SQL & "SET AR_CODEBARRE = Null "
            SQL = SQL & "WHERE AR_CODEBARRE = " & F_SQL_E(CodeBarreArticle, "NonSage", ".")
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Sets AE_CODEBARRE to NULL on every F_ARTENUMREF row holding this barcode; an empty barcode
    ''' returns "OK" without a query.
    ''' </summary>
    Public Function F_EffaceCodeBarreF_ARTENUMREF(ByVal ConnexODBC As OdbcConnection, ByVal CodeBarreGammeArticle As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim MsgRetour As String

        'Initialisaiton de la procedure.
        MsgRetour = "OK"
        SQL = ""

        Try
            'Teste la présence d'un code barre référencé.
            If CodeBarreGammeArticle = "" Then Return MsgRetour

            'Efface le code barre dans la table F_ARTENUMREF si celui-ci y était référencé.
            SQL = ""
            SQL = SQL & "UPDATE F_ARTENUMREF "
            SQL = SQL & "SET AE_CODEBARRE = Null "
            SQL = SQL & "WHERE AE_CODEBARRE = " & F_SQL_E(CodeBarreGammeArticle, "NonSage", ".")

            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


    ''' <summary>
    ''' Returns a status string like the other three and sets TG_CODEBARRE to NULL on every
    ''' F_TARIFGAM row holding this barcode. An empty barcode returns "OK" without a query.
    ''' </summary>
    Public Function S_EffaceCodeBarreF_TARIFGAM(ByVal ConnexODBC As OdbcConnection, ByVal CodeBarreGammeTarif As String) As String
        'Déclaration des variables de la fonction.
        Dim SQL As String
        Dim Cmd As OdbcCommand
        Dim MsgRetour As String

        'Initialisaiton de la procedure.
        MsgRetour = "OK"
        SQL = ""

        Try
            'Teste la présence d'un code barre dans la table F_TARIFGAM référencé.
            If CodeBarreGammeTarif = "" Then Return MsgRetour

            'Efface le code barre dans la table F_TARIFGAM en mettant "Null" dans la colone.
            SQL = ""
            SQL = SQL & "UPDATE F_TARIFGAM "
            SQL = SQL & "SET TG_CODEBARRE = Null "
            SQL = SQL & "WHERE TG_CODEBARRE = " & F_SQL_E(CodeBarreGammeTarif, "NonSage", ".")
            Cmd = F_InitConnexionOdbc(ConnexODBC, SQL)
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Cmd = Nothing

            Return MsgRetour

        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try

    End Function


End Module
