' Stand-in for SQL Server: the catalogue of databases (one SQLite file each), the sessions, and
' the statements SauveBaseSQL and its tests send: USE, CREATE/DROP/ALTER DATABASE, BACKUP,
' RESTORE, IF EXISTS, the accepted Sage rights and release commands, and plain SQL run by SQLite.
Imports System.IO
Imports System.Text
Imports Microsoft.Data.Sqlite

Public Class ErreurSql
    Inherits Exception
    Public ReadOnly Numero As Integer
    Public ReadOnly Suite As New List(Of (Numero As Integer, Texte As String))

    Public Sub New(ByVal NumeroErreur As Integer, ByVal Texte As String, Optional ByVal Terminaison As String = "")
        MyBase.New(Texte)
        Numero = NumeroErreur
        If Terminaison <> "" Then Suite.Add((3013, Terminaison & " is terminating abnormally."))
    End Sub
End Class

Public Class BaseSql
    Public Nom As String
    Public Dbid As Integer
    Public Fichier As String
    Public FichierLog As String
    Public Logique As String
    Public LogiqueLog As String
    Public Recuperation As String = "SIMPLE"
    Public SauvegardeComplete As Boolean
End Class

Public Class SessionSql
    Public Spid As Integer
    Public Base As String
    Public Utilisateur As String
    Public Poste As String
    Public Programme As String
    Public Connexion As Date
End Class

Public Module Moteur

    Public DossierDonnees As String
    Private ReadOnly Verrou As New Object
    Private ReadOnly Bases As New List(Of BaseSql)
    Private ReadOnly Sessions As New List(Of SessionSql)
    Private ProchainSpid As Integer = 51
    Private ReadOnly Systeme As String() = {"master", "tempdb", "model", "msdb"}

#Region "Catalogue et sessions"
    Public Sub S_Initialisation(ByVal Dossier As String)
        DossierDonnees = Path.GetFullPath(Dossier)
        Directory.CreateDirectory(DossierDonnees)
        Dim Catalogue As String = Path.Combine(DossierDonnees, "catalogue.txt")
        If File.Exists(Catalogue) Then
            For Each Ligne As String In File.ReadAllLines(Catalogue)
                Dim Champs As String() = Ligne.Split(vbTab)
                Bases.Add(New BaseSql With {.Nom = Champs(0), .Dbid = CInt(Champs(1)), .Fichier = Champs(2), .FichierLog = Champs(3), .Logique = Champs(4), .LogiqueLog = Champs(5), .Recuperation = Champs(6), .SauvegardeComplete = Champs(7) = "1"})
            Next
        End If
        For Each Nom As String In Systeme
            If F_Base(Nom) Is Nothing Then S_CreationBase(Nom)
        Next
    End Sub

    Private Sub S_EcritureCatalogue()
        File.WriteAllLines(Path.Combine(DossierDonnees, "catalogue.txt"), Bases.Select(Function(b) String.Join(vbTab, b.Nom, b.Dbid, b.Fichier, b.FichierLog, b.Logique, b.LogiqueLog, b.Recuperation, If(b.SauvegardeComplete, "1", "0"))))
    End Sub

    Public Function F_Base(ByVal Nom As String) As BaseSql
        SyncLock Verrou
            Return Bases.FirstOrDefault(Function(b) String.Equals(b.Nom, Nom, StringComparison.OrdinalIgnoreCase))
        End SyncLock
    End Function

    Private Function F_BaseExistante(ByVal Nom As String) As BaseSql
        Dim Base As BaseSql = F_Base(Nom)
        If Base Is Nothing Then Throw New ErreurSql(911, "Database '" & Nom & "' does not exist. Make sure that the name is entered correctly.")
        Return Base
    End Function

    Private Sub S_CreationBase(ByVal Nom As String)
        Dim Base As New BaseSql With {.Nom = Nom, .Dbid = If(Bases.Count = 0, 1, Bases.Max(Function(b) b.Dbid) + 1),
            .Fichier = Path.Combine(DossierDonnees, Nom & ".mdf"), .FichierLog = Path.Combine(DossierDonnees, Nom & "_log.ldf"), .Logique = Nom, .LogiqueLog = Nom & "_log"}
        File.WriteAllBytes(Base.Fichier, Array.Empty(Of Byte)())
        File.WriteAllBytes(Base.FichierLog, Array.Empty(Of Byte)())
        Bases.Add(Base)
        S_EcritureCatalogue()
    End Sub

    Public Function F_NouvelleSession(ByVal Base As String, ByVal Utilisateur As String, ByVal Poste As String, ByVal Programme As String) As SessionSql
        SyncLock Verrou
            Dim Session As New SessionSql With {.Spid = ProchainSpid, .Base = Base, .Utilisateur = Utilisateur, .Poste = Poste, .Programme = Programme, .Connexion = Now}
            ProchainSpid += 1
            Sessions.Add(Session)
            Return Session
        End SyncLock
    End Function

    Public Sub S_FinSession(ByVal Session As SessionSql)
        SyncLock Verrou
            Sessions.Remove(Session)
        End SyncLock
    End Sub

    ''' <summary>Un chemin de la commande : '\' y sépare les dossiers.</summary>
    Private Function F_Chemin(ByVal Chemin As String) As String
        Return Chemin.Replace("\"c, Path.DirectorySeparatorChar)
    End Function
#End Region

#Region "Lot"
    ''' <summary>
    ''' Exécute un lot : les instructions l'une après l'autre ; la première erreur envoie ses
    ''' messages et arrête le lot.
    ''' </summary>
    Public Sub S_ExecutionLot(ByVal Session As SessionSql, ByVal Lot As String, ByVal Parametres As Dictionary(Of String, Object), ByVal Rep As Reponse)
        ' One lock spans every batch of every session, so batches never run side by side as they
        ' can on SQL Server.
        SyncLock Verrou
            Try
                ' Statements run one by one as they are cut, so those before a syntax error have
                ' already run, while SQL Server compiles the whole batch first and runs none of
                ' it; any error here also ends the batch, where SQL Server ends only the statement
                ' for many errors.
                Dim Instructions As List(Of List(Of Jeton)) = F_Instructions(F_Jetons(Lot))
                Dim i As Integer = 0
                While i < Instructions.Count
                    Dim Instruction As List(Of Jeton) = Instructions(i)
                    ' Only IF [NOT] EXISTS (query) followed by one statement is handled; ELSE and
                    ' BEGIN ... END, which SQL Server accepts, are not.
                    If Instruction(0).Majuscule = "IF" Then
                        If Not F_Condition(Session, Instruction, Parametres) Then i += 1
                    Else
                        S_Instruction(Session, Instruction, Parametres, Rep)
                    End If
                    i += 1
                End While
            Catch ex As ErreurSql
                Rep.S_Erreur(ex.Numero, ex.Message)
                For Each Autre In ex.Suite
                    Rep.S_Erreur(Autre.Numero, Autre.Texte)
                Next
                Rep.S_FinInstruction(False, 0)
            End Try
        End SyncLock
    End Sub

    Private Function F_Condition(ByVal Session As SessionSql, ByVal Instruction As List(Of Jeton), ByVal Parametres As Dictionary(Of String, Object)) As Boolean
        Dim Negation As Boolean = Instruction.Count > 1 AndAlso Instruction(1).Majuscule = "NOT"
        Dim Debut As Integer = If(Negation, 2, 1)
        If Instruction.Count < Debut + 4 OrElse Instruction(Debut).Majuscule <> "EXISTS" OrElse Instruction(Debut + 1).Texte <> "(" Then S_ErreurSyntaxe(Instruction, Debut)
        Dim Requete As List(Of Jeton) = Instruction.GetRange(Debut + 2, Instruction.Count - Debut - 3)
        Dim Noms As New List(Of String)
        Dim Lignes As New List(Of Object())
        F_Sqlite(Session, Requete, Parametres, Noms, Lignes)
        Return (Lignes.Count > 0) Xor Negation
    End Function

    Private Sub S_ErreurSyntaxe(ByVal Instruction As List(Of Jeton), ByVal Position As Integer)
        Dim Pres As String = If(Position < Instruction.Count, Instruction(Position).Texte, Instruction(Instruction.Count - 1).Texte)
        Throw New ErreurSql(102, "Incorrect syntax near '" & Pres & "'.")
    End Sub

    Private Sub S_Instruction(ByVal Session As SessionSql, ByVal I As List(Of Jeton), ByVal Parametres As Dictionary(Of String, Object), ByVal Rep As Reponse)
        Dim Mot1 As String = If(I.Count > 1, I(1).Majuscule, "")
        Select Case I(0).Majuscule
            Case "USE"
                If I.Count <> 2 Then S_ErreurSyntaxe(I, 2)
                Dim Base As BaseSql = F_BaseExistante(I(1).Nom)
                Dim Ancienne As String = Session.Base
                Session.Base = Base.Nom
                Rep.S_EnvChange(1, Base.Nom, Ancienne)
                Rep.S_FinInstruction(False, 0)
            Case "CREATE", "DROP"
                If Mot1 = "DATABASE" Then
                    ' Only the bare CREATE|DROP DATABASE name is accepted; SQL Server clauses such
                    ' as ON, LOG ON or COLLATE give a syntax error here.
                    If I.Count <> 3 Then S_ErreurSyntaxe(I, 3)
                    If I(0).Majuscule = "CREATE" Then
                        If F_Base(I(2).Nom) IsNot Nothing Then Throw New ErreurSql(1801, "Database '" & I(2).Nom & "' already exists. Choose a different database name.")
                        S_CreationBase(I(2).Nom)
                    Else
                        Dim Base As BaseSql = F_Base(I(2).Nom)
                        If Base Is Nothing Then Throw New ErreurSql(3701, "Cannot drop the database '" & I(2).Nom & "', because it does not exist or you do not have permission.")
                        ' The files go even when sessions use the database or when it is a system
                        ' database; SQL Server refuses to drop a database in use, and refuses to
                        ' drop master, model, msdb and tempdb.
                        File.Delete(Base.Fichier)
                        File.Delete(Base.FichierLog)
                        Bases.Remove(Base)
                        S_EcritureCatalogue()
                    End If
                    Rep.S_FinInstruction(False, 0)
                Else
                    S_InstructionSqlite(Session, I, Parametres, Rep)
                End If
            Case "ALTER"
                If Mot1 = "USER" Then
                    ' ALTER USER succeeds whatever follows and changes nothing, unlike SQL Server.
                    Rep.S_FinInstruction(False, 0)
                ElseIf Mot1 = "DATABASE" AndAlso I.Count = 6 AndAlso I(3).Majuscule = "SET" AndAlso I(4).Majuscule = "RECOVERY" AndAlso (I(5).Majuscule = "FULL" OrElse I(5).Majuscule = "SIMPLE") Then
                    Dim Base As BaseSql = F_Base(I(2).Nom)
                    If Base Is Nothing Then Throw New ErreurSql(5011, "User does not have permission to alter database '" & I(2).Nom & "', the database does not exist, or the database is not in a state that allows access checks.")
                    Base.Recuperation = I(5).Majuscule
                    S_EcritureCatalogue()
                    Rep.S_FinInstruction(False, 0)
                Else
                    S_ErreurSyntaxe(I, 1)
                End If
            Case "BACKUP"
                S_Sauvegarde(I)
                Rep.S_FinInstruction(False, 0)
            Case "RESTORE"
                S_Restauration(I, Rep)
            Case "EXEC", "EXECUTE"
                Dim Procedure As Jeton = I.FirstOrDefault(Function(j) j.Genre = GenreJeton.Mot AndAlso j.Majuscule.StartsWith("SP_"))
                ' These two procedures succeed without doing anything and their arguments are
                ' never read, whereas SQL Server would change the owner or remap the user.
                If Procedure Is Nothing OrElse (Procedure.Majuscule <> "SP_CHANGEDBOWNER" AndAlso Procedure.Majuscule <> "SP_CHANGE_USERS_LOGIN") Then
                    Throw New ErreurSql(2812, "Could not find stored procedure '" & If(Procedure Is Nothing, Mot1, Procedure.Texte) & "'.")
                End If
                Rep.S_FinInstruction(False, 0)
            Case "DBCC"
                ' The one DBCC name tested succeeds and does nothing; others, even ones SQL Server
                ' has such as CHECKDB, fail with 2526.
                If Mot1 <> "CBSQLXP" Then Throw New ErreurSql(2526, "Incorrect DBCC statement. Check the documentation for the correct DBCC syntax and options.")
                Rep.S_FinInstruction(False, 0)
            Case "SET"
                Rep.S_FinInstruction(False, 0)
            Case "SELECT", "INSERT", "UPDATE", "DELETE"
                S_InstructionSqlite(Session, I, Parametres, Rep)
            Case Else
                S_ErreurSyntaxe(I, 0)
        End Select
    End Sub
#End Region

#Region "Sauvegarde et restauration"
    ''' <summary>Un jeu de sauvegarde : son genre, son nom, la base, ses noms logiques, son contenu.</summary>
    Private Class JeuSauvegarde
        Public Genre As String
        Public Nom As String
        Public Base As String
        Public Logique As String
        Public LogiqueLog As String
        Public Recuperation As String
        Public Contenu As Byte()
    End Class

    Private Function F_LectureJeux(ByVal Fichier As String, ByVal Instruction As String) As List(Of JeuSauvegarde)
        If Not File.Exists(Fichier) Then Throw New ErreurSql(3201, "Cannot open backup device '" & Fichier & "'. Operating system error 2(The system cannot find the file specified.).", Instruction)
        Dim Jeux As New List(Of JeuSauvegarde)
        Using Lecteur As New BinaryReader(File.OpenRead(Fichier), Encoding.UTF8)
            While Lecteur.BaseStream.Position < Lecteur.BaseStream.Length
                If Lecteur.ReadString() <> "SauveBaseSQL-standin-jeu" Then Throw New ErreurSql(3241, "The media family on device '" & Fichier & "' is incorrectly formed. SQL Server cannot process this media family.", Instruction)
                Jeux.Add(New JeuSauvegarde With {.Genre = Lecteur.ReadString(), .Nom = Lecteur.ReadString(), .Base = Lecteur.ReadString(), .Logique = Lecteur.ReadString(), .LogiqueLog = Lecteur.ReadString(), .Recuperation = Lecteur.ReadString(), .Contenu = Lecteur.ReadBytes(Lecteur.ReadInt32())})
            End While
        End Using
        Return Jeux
    End Function

    ''' <summary>Rend les options qui suivent WITH (NOM ou NOM = valeur, MOVE 'l' TO 'p').</summary>
    Private Function F_Options(ByVal I As List(Of Jeton), ByVal Debut As Integer) As List(Of (Nom As String, Valeur As String, Cible As String))
        Dim Options As New List(Of (Nom As String, Valeur As String, Cible As String))
        Dim p As Integer = Debut
        While p < I.Count
            Dim Nom As String = I(p).Majuscule
            If Nom = "" Then S_ErreurSyntaxe(I, p)
            If Nom = "MOVE" AndAlso p + 3 < I.Count AndAlso I(p + 2).Majuscule = "TO" Then
                Options.Add((Nom, I(p + 1).Valeur, I(p + 3).Valeur))
                p += 4
            ElseIf p + 2 < I.Count AndAlso I(p + 1).Texte = "=" Then
                Options.Add((Nom, I(p + 2).Valeur, ""))
                p += 3
            Else
                Options.Add((Nom, "", ""))
                p += 1
            End If
            If p < I.Count Then
                If I(p).Texte <> "," Then S_ErreurSyntaxe(I, p)
                p += 1
            End If
        End While
        Return Options
    End Function

    ''' <summary>BACKUP DATABASE|LOG base TO DISK = 'fichier' WITH INIT|NOINIT[, DIFFERENTIAL], NAME = N'...'</summary>
    Private Sub S_Sauvegarde(ByVal I As List(Of Jeton))
        If I.Count < 7 OrElse (I(1).Majuscule <> "DATABASE" AndAlso I(1).Majuscule <> "LOG") OrElse I(3).Majuscule <> "TO" OrElse I(4).Majuscule <> "DISK" OrElse I(5).Texte <> "=" OrElse I(6).Genre <> GenreJeton.Chaine Then S_ErreurSyntaxe(I, 1)
        If I.Count > 7 AndAlso I(7).Majuscule <> "WITH" Then S_ErreurSyntaxe(I, 7)
        Dim Journal As Boolean = I(1).Majuscule = "LOG"
        Dim Terminaison As String = If(Journal, "BACKUP LOG", "BACKUP DATABASE")
        Dim Base As BaseSql = F_BaseExistante(I(2).Nom)
        Dim Options = F_Options(I, 8)
        Dim Differentielle As Boolean = Options.Any(Function(o) o.Nom = "DIFFERENTIAL")
        Dim Fichier As String = F_Chemin(I(6).Valeur)

        ' Only SIMPLE recovery blocks a log backup here; SQL Server also refuses one until a full
        ' backup exists, and its log sets hold log records, while this one holds nothing.
        If Journal AndAlso Base.Recuperation = "SIMPLE" Then Throw New ErreurSql(4208, "The statement BACKUP LOG is not allowed while the recovery model is SIMPLE. Use BACKUP DATABASE or change the recovery model using ALTER DATABASE.", Terminaison)
        If Differentielle AndAlso Not Base.SauvegardeComplete Then Throw New ErreurSql(3035, "Cannot perform a differential backup for database """ & Base.Nom & """, because a current database backup does not exist. Perform a full database backup by reissuing BACKUP DATABASE, omitting the WITH DIFFERENTIAL option.", Terminaison)
        If Not Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(Fichier))) Then Throw New ErreurSql(3201, "Cannot open backup device '" & I(6).Valeur & "'. Operating system error 3(The system cannot find the path specified.).", Terminaison)

        Dim Genre As String = If(Journal, "LOG", If(Differentielle, "DIFFERENTIELLE", "COMPLETE"))
        Dim Contenu As Byte() = Array.Empty(Of Byte)()
        ' A differential set holds the whole data file, not only the changed extents SQL Server
        ' writes.
        If Not Journal Then Contenu = File.ReadAllBytes(Base.Fichier)
        Dim NomJeu As String = Options.Where(Function(o) o.Nom = "NAME").Select(Function(o) o.Valeur).FirstOrDefault()
        Using Ecrivain As New BinaryWriter(New FileStream(Fichier, If(Options.Any(Function(o) o.Nom = "INIT"), FileMode.Create, FileMode.Append)), Encoding.UTF8)
            For Each Texte As String In {"SauveBaseSQL-standin-jeu", Genre, If(NomJeu, ""), Base.Nom, Base.Logique, Base.LogiqueLog, Base.Recuperation}
                Ecrivain.Write(Texte)
            Next
            Ecrivain.Write(Contenu.Length)
            Ecrivain.Write(Contenu)
        End Using
        If Genre = "COMPLETE" Then
            Base.SauvegardeComplete = True
            S_EcritureCatalogue()
        End If
    End Sub

    ''' <summary>
    ''' RESTORE HEADERONLY FROM DISK = 'f' (les jeux du fichier) ou RESTORE DATABASE base FROM
    ''' DISK = 'f' WITH MOVE 'logique' TO 'chemin', ..., REPLACE[, RESTART] : le premier jeu.
    ''' </summary>
    Private Sub S_Restauration(ByVal I As List(Of Jeton), ByVal Rep As Reponse)
        If I.Count >= 6 AndAlso I(1).Majuscule = "HEADERONLY" AndAlso I(2).Majuscule = "FROM" AndAlso I(3).Majuscule = "DISK" AndAlso I(5).Genre = GenreJeton.Chaine Then
            Dim Lignes As New List(Of Object())
            For Each JeuLu As JeuSauvegarde In F_LectureJeux(F_Chemin(I(5).Valeur), "RESTORE HEADERONLY")
                Lignes.Add(New Object() {JeuLu.Nom, CLng(If(JeuLu.Genre = "COMPLETE", 1, If(JeuLu.Genre = "LOG", 2, 5))), JeuLu.Base})
            Next
            Rep.S_Resultat(New List(Of String) From {"BackupName", "BackupType", "DatabaseName"}, Lignes)
            Rep.S_FinInstruction(True, Lignes.Count)
            Return
        End If
        If I.Count < 7 OrElse I(1).Majuscule <> "DATABASE" OrElse I(3).Majuscule <> "FROM" OrElse I(4).Majuscule <> "DISK" OrElse I(5).Texte <> "=" OrElse I(6).Genre <> GenreJeton.Chaine Then S_ErreurSyntaxe(I, 1)
        If I.Count > 7 AndAlso I(7).Majuscule <> "WITH" Then S_ErreurSyntaxe(I, 7)
        Const Terminaison As String = "RESTORE DATABASE"
        Dim NomBase As String = I(2).Nom
        Dim Options = F_Options(I, 8)
        ' The first full set is always restored and FILE, NORECOVERY and STOPAT are not read;
        ' differential and log sets are never applied, unlike SQL Server, which restores the set
        ' FILE names (default 1).
        Dim Jeu As JeuSauvegarde = F_LectureJeux(F_Chemin(I(6).Valeur), Terminaison).FirstOrDefault(Function(j) j.Genre = "COMPLETE")
        If Jeu Is Nothing Then Throw New ErreurSql(3013, "RESTORE DATABASE is terminating abnormally.")

        Dim FichierDonnees As String = Path.Combine(DossierDonnees, NomBase & ".mdf")
        Dim FichierLog As String = Path.Combine(DossierDonnees, NomBase & "_log.ldf")
        For Each Deplacement In Options.Where(Function(o) o.Nom = "MOVE")
            If String.Equals(Deplacement.Valeur, Jeu.Logique, StringComparison.OrdinalIgnoreCase) Then
                FichierDonnees = F_Chemin(Deplacement.Cible)
            ElseIf String.Equals(Deplacement.Valeur, Jeu.LogiqueLog, StringComparison.OrdinalIgnoreCase) Then
                FichierLog = F_Chemin(Deplacement.Cible)
            Else
                Throw New ErreurSql(3234, "Logical file '" & Deplacement.Valeur & "' is not part of database '" & NomBase & "'. Use RESTORE FILELISTONLY to list the logical file names.", Terminaison)
            End If
        Next

        Dim Existante As BaseSql = F_Base(NomBase)
        If Existante IsNot Nothing AndAlso Not Options.Any(Function(o) o.Nom = "REPLACE") Then
            Throw New ErreurSql(3159, "The tail of the log for the database """ & Existante.Nom & """ has not been backed up. Use BACKUP LOG WITH NORECOVERY to backup the log if it contains work you do not want to lose. Use the WITH REPLACE or WITH STOPAT clause of the RESTORE statement to just overwrite the contents of the log.", Terminaison)
        End If
        For Each Autre As BaseSql In Bases
            If Autre IsNot Existante AndAlso {Autre.Fichier, Autre.FichierLog}.Any(Function(f) f = Path.GetFullPath(FichierDonnees) OrElse f = Path.GetFullPath(FichierLog)) Then
                Throw New ErreurSql(1834, "The file '" & FichierDonnees & "' cannot be overwritten.  It is being used by database '" & Autre.Nom & "'.", Terminaison)
            End If
        Next
        For Each Chemin As String In {FichierDonnees, FichierLog}
            If Not Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(Chemin))) Then Throw New ErreurSql(5133, "Directory lookup for the file """ & Chemin & """ failed with the operating system error 3(The system cannot find the path specified.).", Terminaison)
        Next

        Dim Base As BaseSql = Existante
        If Base Is Nothing Then
            Base = New BaseSql With {.Nom = NomBase, .Dbid = Bases.Max(Function(b) b.Dbid) + 1}
            Bases.Add(Base)
        Else
            ' Sessions using the database are not checked; SQL Server refuses the restore until it
            ' gets exclusive access.
            If Base.Fichier <> Path.GetFullPath(FichierDonnees) Then File.Delete(Base.Fichier)
            If Base.FichierLog <> Path.GetFullPath(FichierLog) Then File.Delete(Base.FichierLog)
        End If
        File.WriteAllBytes(FichierDonnees, Jeu.Contenu)
        File.WriteAllBytes(FichierLog, Array.Empty(Of Byte)())
        With Base
            .Fichier = Path.GetFullPath(FichierDonnees)
            .FichierLog = Path.GetFullPath(FichierLog)
            .Logique = Jeu.Logique
            .LogiqueLog = Jeu.LogiqueLog
            .Recuperation = Jeu.Recuperation
            .SauvegardeComplete = True
        End With
        S_EcritureCatalogue()
        Rep.S_FinInstruction(False, 0)
    End Sub
#End Region

#Region "SQL ordinaire, par SQLite"
    Private Sub S_InstructionSqlite(ByVal Session As SessionSql, ByVal I As List(Of Jeton), ByVal Parametres As Dictionary(Of String, Object), ByVal Rep As Reponse)
        Dim Noms As New List(Of String)
        Dim Lignes As New List(Of Object())
        Dim Compte As Integer = F_Sqlite(Session, I, Parametres, Noms, Lignes)
        If I(0).Majuscule = "SELECT" Then
            Rep.S_Resultat(Noms, Lignes)
            Rep.S_FinInstruction(True, Lignes.Count)
        Else
            Rep.S_FinInstruction(I(0).Majuscule <> "CREATE" AndAlso I(0).Majuscule <> "DROP", Compte)
        End If
    End Sub

    ''' <summary>
    ''' Traduit l'instruction pour SQLite et l'exécute dans la base courante : tables système en
    ''' tables temporaires, DB_NAME, OBJECT_ID, OBJECTPROPERTY en fonctions, @@SPID, @@SERVERNAME.
    ''' </summary>
    Private Function F_Sqlite(ByVal Session As SessionSql, ByVal I As List(Of Jeton), ByVal Parametres As Dictionary(Of String, Object), ByVal Noms As List(Of String), ByVal Lignes As List(Of Object())) As Integer
        Dim Texte As New StringBuilder
        Dim Fermetures As New Stack(Of Integer)
        Dim Profondeur As Integer = 0
        Dim p As Integer = 0
        While p < I.Count
            Dim J As Jeton = I(p)
            ' A master.. or dbo. prefix is dropped and the query runs in the current database's
            ' file, so a name such as otherdb.dbo.table is not resolved as SQL Server would
            ' resolve it.
            If J.Majuscule = "MASTER" AndAlso p + 2 < I.Count AndAlso I(p + 1).Texte = "." AndAlso I(p + 2).Texte = "." Then
                p += 3 : Continue While
            ElseIf J.Majuscule = "DBO" AndAlso p + 1 < I.Count AndAlso I(p + 1).Texte = "." Then
                p += 2 : Continue While
            End If
            Select Case J.Genre
                Case GenreJeton.Chaine
                    Texte.Append("'" & J.Valeur.Replace("'", "''") & "'")
                Case GenreJeton.Crochet
                    Texte.Append("""" & J.Valeur.Replace("""", """""") & """")
                Case GenreJeton.Variable
                    Select Case J.Texte.ToUpperInvariant()
                        Case "@@SPID" : Texte.Append(Session.Spid)
                        Case "@@SERVERNAME" : Texte.Append("'" & Environment.MachineName & "'")
                        Case Else : Texte.Append(J.Texte)
                    End Select
                Case Else
                    If J.Majuscule = "DB_NAME" Then
                        Texte.Append("(")
                        Fermetures.Push(Profondeur)
                    End If
                    Texte.Append(J.Texte)
                    If J.Texte = "(" Then Profondeur += 1
                    If J.Texte = ")" Then
                        Profondeur -= 1
                        If Fermetures.Count > 0 AndAlso Fermetures.Peek() = Profondeur Then
                            Fermetures.Pop()
                            Texte.Append(" COLLATE NOCASE)")
                        End If
                    End If
                    If p = 0 AndAlso J.Majuscule = "DELETE" AndAlso I.Count > 1 AndAlso I(1).Majuscule <> "FROM" Then Texte.Append(" FROM")
            End Select
            Texte.Append(" ")
            p += 1
        End While

        Dim Courante As BaseSql = F_BaseExistante(Session.Base)
        Try
            Using Cnx As New SqliteConnection("Data Source=" & Courante.Fichier & ";Pooling=False")
                Cnx.Open()
                Dim Tables As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
                Using Cmd As New SqliteCommand("SELECT name, rootpage FROM sqlite_master WHERE type = 'table'", Cnx)
                    Using Lecteur = Cmd.ExecuteReader()
                        While Lecteur.Read()
                            Tables(Lecteur.GetString(0)) = Lecteur.GetInt64(1)
                        End While
                    End Using
                End Using
                S_FonctionsEtTablesSysteme(Cnx, Session, Tables, Texte.ToString())

                Using Cmd As New SqliteCommand(Texte.ToString(), Cnx)
                    If Parametres IsNot Nothing Then
                        For Each Parametre In Parametres
                            If Texte.ToString().IndexOf(Parametre.Key, StringComparison.OrdinalIgnoreCase) >= 0 Then Cmd.Parameters.AddWithValue(Parametre.Key, Parametre.Value)
                        Next
                    End If
                    If I(0).Majuscule <> "SELECT" Then Return Cmd.ExecuteNonQuery()
                    Using Lecteur = Cmd.ExecuteReader()
                        For c As Integer = 0 To Lecteur.FieldCount - 1
                            Noms.Add(Lecteur.GetName(c))
                        Next
                        While Lecteur.Read()
                            Dim Ligne(Lecteur.FieldCount - 1) As Object
                            Lecteur.GetValues(Ligne)
                            Lignes.Add(Ligne)
                        End While
                    End Using
                    Return Lignes.Count
                End Using
            End Using
        Catch ex As SqliteException
            Dim Message As String = ex.Message
            If Message.Contains("no such table: ") Then Throw New ErreurSql(208, "Invalid object name '" & F_Apres(Message, "no such table: ") & "'.")
            If Message.Contains("no such column: ") Then Throw New ErreurSql(207, "Invalid column name '" & F_Apres(Message, "no such column: ") & "'.")
            If Message.Contains("already exists") Then Throw New ErreurSql(2714, "There is already an object named '" & F_Apres(Message, "table ").Split(" "c)(0).Trim(""""c) & "' in the database.")
            ' Every other SQLite error becomes 102 carrying the SQLite message, where SQL Server
            ' would give its own specific error.
            Throw New ErreurSql(102, "Incorrect syntax near '" & I(0).Texte & "'. (" & Message & ")")
        End Try
    End Function

    Private Function F_Apres(ByVal Message As String, ByVal Marque As String) As String
        Return Message.Substring(Message.IndexOf(Marque) + Marque.Length).TrimEnd("'"c, "."c)
    End Function

    Private Sub S_FonctionsEtTablesSysteme(ByVal Cnx As SqliteConnection, ByVal Session As SessionSql, ByVal Tables As Dictionary(Of String, Long), ByVal Requete As String)
        Cnx.CreateFunction("DB_NAME", Function() Session.Base)
        Cnx.CreateFunction("DB_NAME", Function(Id As Long) Bases.Where(Function(b) b.Dbid = Id).Select(Function(b) b.Nom).FirstOrDefault())
        Cnx.CreateFunction("OBJECT_ID", Function(Nom As String)
                                              Dim Court As String = Nom.Split("."c).Last().Trim("["c, "]"c)
                                              Return If(Tables.ContainsKey(Court), CType(Tables(Court), Long?), Nothing)
                                          End Function)
        ' OBJECT_ID takes one argument, so the two-argument form SQL Server allows fails here;
        ' OBJECTPROPERTY knows only IsTable and gives 0 for any other property.
        Cnx.CreateFunction("OBJECTPROPERTY", Function(Id As Long?, Propriete As String) If(Id.HasValue AndAlso String.Equals(Propriete, "IsTable", StringComparison.OrdinalIgnoreCase) AndAlso Tables.ContainsValue(Id.Value), 1L, 0L))

        Dim Creations As New List(Of (Nom As String, Colonnes As String, Lignes As IEnumerable(Of Object())))
        Creations.Add(("sysdatabases", "name TEXT COLLATE NOCASE, dbid INTEGER, filename TEXT", Bases.Select(Function(b) New Object() {b.Nom, b.Dbid, b.Fichier})))
        Creations.Add(("sysprocesses", "spid INTEGER, dbid INTEGER, loginame TEXT, hostname TEXT, program_name TEXT, login_time TEXT",
                       Sessions.Select(Function(s) New Object() {s.Spid, F_Base(s.Base)?.Dbid, s.Utilisateur, s.Poste, s.Programme, s.Connexion.ToString("yyyy-MM-dd HH:mm:ss")})))
        ' sysobjects lists only user tables, all typed U, and all three tables have few columns,
        ' whereas SQL Server's versions also list system objects and have many more columns.
        Creations.Add(("sysobjects", "id INTEGER, name TEXT COLLATE NOCASE, xtype TEXT", Tables.Select(Function(t) New Object() {t.Value, t.Key, "U"})))
        For Each Table In Creations
            If Requete.IndexOf(Table.Nom, StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
            Using Cmd As New SqliteCommand("CREATE TEMP TABLE " & Table.Nom & " (" & Table.Colonnes & ")", Cnx)
                Cmd.ExecuteNonQuery()
            End Using
            Dim Nombre As Integer = Table.Colonnes.Split(","c).Length
            For Each Ligne As Object() In Table.Lignes
                Using Cmd As New SqliteCommand("INSERT INTO temp." & Table.Nom & " VALUES (" & String.Join(", ", Enumerable.Range(0, Nombre).Select(Function(n) "$v" & n)) & ")", Cnx)
                    For n As Integer = 0 To Nombre - 1
                        Cmd.Parameters.AddWithValue("$v" & n, If(Ligne(n), DBNull.Value))
                    Next
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        Next
    End Sub
#End Region

End Module
