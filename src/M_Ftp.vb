Imports System.Net
Imports System.IO

''' <summary>
''' ProblemeFTP and TypFtp are shared state written by nearly every function here. True in
''' ProblemeFTP means the last FTP operation failed. Read it right after the call, before another
''' FTP function overwrites it.
''' </summary>
Module M_Ftp

    ' *********************************************************************************
    '   Fonction qui renvoie les paramètres du site FTP à utiliser suivant l'envirronement en cours
    ' *********************************************************************************
    Public Function F_ChoixFTP_A_Utiliser(ByVal Site As String, ByVal Login As String, ByVal Pwd As String, ByVal NbEssaiMax As Integer) As StructParamFtp

        Try
            ' An empty Site, Login or Pwd falls back to its TypFtpDefaut value. The result goes
            ' into the shared TypFtp and is also returned, so each call replaces what earlier
            ' callers set.
            If Site <> "" Then TypFtp.Site = Site Else TypFtp.Site = TypFtpDefaut.Site

            If Login <> "" Then TypFtp.Login = Login Else TypFtp.Login = TypFtpDefaut.Login

            If Pwd <> "" Then TypFtp.Pwd = Pwd Else TypFtp.Pwd = TypFtpDefaut.Pwd

            ' A count of 1 is treated as "not given", so passing 1 yields TypFtpDefaut.NbEssaiMax.
            ' Passing 3 keeps 3. Through this function, a single attempt comes only from a default
            ' of 1.
            If NbEssaiMax <> 1 Then TypFtp.NbEssaiMax = NbEssaiMax Else TypFtp.NbEssaiMax = TypFtpDefaut.NbEssaiMax

            Return TypFtp

        Catch tmpEx As Exception
            F_InterceptionErreurs(tmpEx, "", "")
            Return Nothing
        End Try
    End Function

    ' *********************************************************************************
    '   Fonctions de téléchargement de fichiers de FTP vers PC local
    ' *********************************************************************************
    Public Function F_DownloadFTP(ByVal NomFichier As String, ByVal CheminFichierLocal As String, ByVal Site As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssaiMax As Integer, ByVal ExtensionFichier As String) As String
        Try
            Dim NomFichierFTP As String
            Dim UrlFichier As String
            Dim NouveauNomFichierLocal As String
            Dim CheminCompletFichierFTP As String = ""

            ' On choisit le site FTP à utiliser
            TypFtp = F_ChoixFTP_A_Utiliser(Site, Identifiant, MotDePasse, NbEssaiMax)

            ' Désormais, on ne sait plus renommer un fichier FTP ou local. 
            ' --> on doit donc retrouver le libellé du fichier Ftp dans le cas où sa casse n'est pas celle attendue.
            NomFichierFTP = F_RenvoieNomFichierCorrespondantFTP(NomFichier, TypFtp.Site, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier, ExtensionFichier)

            ' This text is the failure value of F_RenvoieNomFichierCorrespondantFTP, not a file
            ' name.
            If NomFichierFTP = "Probleme FTP" Then
                ProblemeFTP = True
                ' On réaffiche le curseur en flèche
                FrmMenu.Cursor = Cursors.Default
                S_EnCoursMenu("Problème de connection au site FTP", -99, 0)
            Else
                ProblemeFTP = False
                ' On effectue le téléchargement
                If NomFichierFTP <> "" Then

                    ' NomFichierFTP comes from the listing, so the server's own case is used in
                    ' both the URL and the local name. Site ".../sauve" and "BASE.BAK" give
                    ' ".../sauve/BASE.BAK" and CheminFichierLocal & "\BASE.BAK".
                    UrlFichier = TypFtp.Site & "/" & NomFichierFTP
                    CheminCompletFichierFTP = CheminFichierLocal & "\" & NomFichierFTP
                    NouveauNomFichierLocal = CheminCompletFichierFTP

                    ' The result is True when the download failed after every attempt.
                    ProblemeFTP = F_DownloadFichierAvecEssai(UrlFichier, NouveauNomFichierLocal, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier)
                End If
            End If

            ' The local path is returned even if the download failed, so callers must check
            ' ProblemeFTP. It is "" when no server file matched or the listing failed.
            Return CheminCompletFichierFTP

        Catch tmpEx As Exception
            F_InterceptionErreurs(tmpEx, "", "")
            Return ""
        End Try
    End Function


    ' "Wrapper" pour la fonction de téléchargement gérant l'essai 
    Public Function F_DownloadFichierAvecEssai(ByVal UrlFichier As String, ByVal CheminDestinationFichier As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean
        ' Retry rule shared by all wrappers here. With NbEssaiMax = N of 2 or more, attempts 1 to
        ' N-1 run silent, and only attempt N passes MemoPlanifier and NbEssai = N, so only the
        ' last failure is reported. For example, N = 3 gives two silent tries and then a reported
        ' one. With N = 1 the single attempt has NbEssai = NbEssaiMax and reports, and the loop (1
        ' To 0) does not run. With N of 0 or less nothing is attempted and the current ProblemeFTP
        ' is returned.
        Try
            Dim CptEssai As Integer = 0

            ' Dans le cas où est demandé qu'un essai, pas de gestion de boucles
            If NbEssaiMax = 1 Then
                ProblemeFTP = F_DownloadFichier(UrlFichier, CheminDestinationFichier, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
                If Not ProblemeFTP Then Return ProblemeFTP
            End If

            For CptEssai = 1 To NbEssaiMax - 1
                ProblemeFTP = F_DownloadFichier(UrlFichier, CheminDestinationFichier, Identifiant, MotDePasse, CptEssai, NbEssaiMax, True)
                If Not ProblemeFTP Then Return ProblemeFTP
                ' At CptEssai = N-1, right after the silent try fails, the final reported attempt
                ' runs with NbEssai = N. The loop then ends and returns that result.
                If CptEssai = NbEssaiMax - 1 Then ProblemeFTP = F_DownloadFichier(UrlFichier, CheminDestinationFichier, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
            Next

            Return ProblemeFTP

        Catch tmpEx As Exception
            F_InterceptionErreurs(tmpEx, "", "")
            Return ProblemeFTP
        End Try
    End Function
    ' Cette fonction, copie un fichier FTP vers le PC local.
    Private Function F_DownloadFichier(ByVal UrlFichier As String, ByVal CheminDestinationFichier As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssai As Integer, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean

        ' These Uri constructors run outside the Try. A malformed URL or a relative local path
        ' throws UriFormatException up to the wrapper, whose general handler reports it and ends
        ' the retries. The UriFormatException catch below only sees errors raised inside the Try.
        Dim UriFichier As New Uri(UrlFichier)
        ' CheminDestinationFichier must be an absolute local path such as "C:\Sauve\BASE.BAK" for
        ' the Uri to get the file scheme. LocalPath turns it back into that path.
        Dim FichierLocal As New Uri(CheminDestinationFichier)
        Dim NomFichierLocal As String

        If UriFichier.Scheme <> Uri.UriSchemeFtp Then
            System.Windows.Forms.MessageBox.Show("Le chemin du fichier sur le serveur FTP n'est pas valide", "Une erreur est survenue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return True
        End If

        If FichierLocal.Scheme <> Uri.UriSchemeFile Then
            MessageBox.Show("Le chemin de destination n'est pas valide !", "Une erreur est survenue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return True
        End If

        ' Dans ce cas là, l'objet Uri représente un fichier local.

        Dim clientFtp As FtpWebRequest

        ' Buffer de lecture et d'écriture
        Dim ftpStream As Stream = Nothing
        Dim fileStream As FileStream = Nothing
        Dim sr As StreamReader = Nothing

        Try

            ' FTP
            clientFtp = DirectCast(WebRequest.Create(UriFichier), FtpWebRequest)

            ' Est-ce que l'on a un identifiant et un mot de passe défini ?
            If Identifiant.Length <> 0 Then
                ' Autrement, la connexion anonyme sera utilisée
                Dim nc As New NetworkCredential(Identifiant, MotDePasse)
                ' Credentials are set only when Identifiant is non-empty; otherwise the login is
                ' anonymous. Identifiant must not be Nothing: its Length would throw
                ' NullReferenceException, which no catch below takes, so it would reach the
                ' wrapper's general handler.
                clientFtp.Credentials = nc
            End If

            ' Contrairement à ce que l'on fait habituellement, aucun proxy n'est utilisé
            clientFtp.Proxy = Nothing

            ' Nous avons besoin d'indiquer que le flag PassivMode est à true
            clientFtp.UsePassive = True

            ' On indique le type de la requête
            clientFtp.Method = WebRequestMethods.Ftp.DownloadFile

            ' On garde la connexion
            clientFtp.KeepAlive = True

            ' Nous voulons avoir un objet FtpWebResponse qui est plus ajusté aux requêtes FTP
            Dim fwr As FtpWebResponse = DirectCast(clientFtp.GetResponse, FtpWebResponse)

            ' On récupère le flux de données du serveur...
            ftpStream = fwr.GetResponseStream
            ' ...et on le copie dans un fichier
            NomFichierLocal = FichierLocal.LocalPath.ToString
            ' File.Create replaces any local file of that name. It runs only after GetResponse
            ' succeeded, so a failed connection leaves an existing file untouched.
            fileStream = File.Create(NomFichierLocal)

            ' On utilise un buffer afin d'alléger le processus de copie
            Dim buffer(1024) As Byte ' 1kb
            Dim dataRead As Integer

            Do
                ' Note: L'appel se bloquera jusqu'à ce que la fin du fichier sera atteint
                dataRead = ftpStream.Read(buffer, 0, buffer.Length)

                ' Read returns 0 only at end of stream. Any other count, from 1 to 1025, is
                ' written as is, so the last short block is not padded.
                If dataRead = 0 Then
                    ' Note: Il est possible que Dotnet 2 est un bug qui fasse que la lecture ne retourne pas 0 à la fin du fichier
                    Exit Do
                Else
                    ' on écrit les données dans le fichier
                    fileStream.Write(buffer, 0, dataRead)
                End If
            Loop

            ' On ferme proprement la connexion
            fwr.Close()
            clientFtp.Abort()

            ' Success is set only after the whole stream has been copied.
            ProblemeFTP = False
            Return ProblemeFTP


        Catch tmpExUriFormatException As UriFormatException

            ' Only the last attempt (NbEssai = NbEssaiMax) is reported, so earlier failures stay
            ' silent while the wrapper retries. The password is always written as asterisks in the
            ' report.
            If NbEssai = NbEssaiMax Then
                Dim strMessUriFormatException As String = "Message: " & tmpExUriFormatException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExUriFormatException.StackTrace
                strMessUriFormatException = strMessUriFormatException & vbCrLf & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "strUrlFichier : " & UrlFichier & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "strCheminDestinationFichier : " & CheminDestinationFichier & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "Identifiant : " & Identifiant & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "MotDePasse : ********" & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExUriFormatException, "", strMessUriFormatException)
            End If

            ' True here means failure; the wrapper keeps retrying while it stays True.
            ProblemeFTP = True
            Return ProblemeFTP

        Catch tmpExWebException As WebException
            If NbEssai = NbEssaiMax Then
                Dim strMessWebException As String = "Message: " & tmpExWebException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExWebException.StackTrace
                strMessWebException = strMessWebException & vbCrLf & vbCrLf
                strMessWebException = strMessWebException & "strUrlFichier : " & UrlFichier & vbCrLf
                strMessWebException = strMessWebException & "strCheminDestinationFichier : " & CheminDestinationFichier & vbCrLf
                strMessWebException = strMessWebException & "Identifiant : " & Identifiant & vbCrLf
                strMessWebException = strMessWebException & "MotDePasse : ********" & vbCrLf
                strMessWebException = strMessWebException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessWebException = strMessWebException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExWebException, "", strMessWebException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        Catch tmpExIOException As IOException
            If NbEssai = NbEssaiMax Then
                Dim strMessIOException As String = "Message: " & tmpExIOException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExIOException.StackTrace
                strMessIOException = strMessIOException & vbCrLf & vbCrLf
                strMessIOException = strMessIOException & "strUrlFichier : " & UrlFichier & vbCrLf
                strMessIOException = strMessIOException & "strCheminDestinationFichier : " & CheminDestinationFichier & vbCrLf
                strMessIOException = strMessIOException & "Identifiant : " & Identifiant & vbCrLf
                strMessIOException = strMessIOException & "MotDePasse : ********" & vbCrLf
                strMessIOException = strMessIOException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessIOException = strMessIOException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExIOException, "", strMessIOException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        Finally
            If Not sr Is Nothing Then
                sr.Close()
            Else
                If Not ftpStream Is Nothing And Not ProblemeFTP Then ftpStream.Close()
                ' After a failed transfer, Abort releases the response stream and its connection
                ' (after a success it does nothing more).
                If Not ftpStream Is Nothing Then clientFtp.Abort()
                ' fileStream is closed on every path, writing out the bytes received so far. If
                ' the transfer failed midway, the partial file stays on disk.
                If Not fileStream Is Nothing Then fileStream.Close()
            End If
        End Try
    End Function
    ' *********************************************************************************
    '   Fonctions de création  d'un dossier sur le FTP
    ' *********************************************************************************
    ' "Wrapper" pour la fonction de création de dossier FTP gérant l'essai
    Public Function F_CreationDossierFTPAvecEssai(ByVal UrlDestination As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean
        ' This follows the same retry rule as F_DownloadFichierAvecEssai.
        Try
            Dim CptEssai As Integer = 0

            ' Dans le cas où est demandé qu'un essai, pas de gestion de boucles
            If NbEssaiMax = 1 Then
                ProblemeFTP = F_CreationDossierFTP(UrlDestination, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
                If Not ProblemeFTP Then Return ProblemeFTP
            End If

            For CptEssai = 1 To NbEssaiMax - 1
                ProblemeFTP = F_CreationDossierFTP(UrlDestination, Identifiant, MotDePasse, CptEssai, NbEssaiMax, True)
                If Not ProblemeFTP Then Return ProblemeFTP
                If CptEssai = NbEssaiMax - 1 Then ProblemeFTP = F_CreationDossierFTP(UrlDestination, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
            Next

            Return ProblemeFTP

        Catch tmpEx As Exception
            F_InterceptionErreurs(tmpEx, "", "")
            Return ProblemeFTP
        End Try

    End Function

    ' Créer un dossier FTP
    Private Function F_CreationDossierFTP(ByVal UrlDestination As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssai As Integer, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean
        ' Reponse is declared outside the Try so that Finally can close it on every path.
        Dim Reponse As FtpWebResponse = Nothing

        Try
            ' FTP
            Dim RequeteFtp As FtpWebRequest = DirectCast(WebRequest.Create(UrlDestination), FtpWebRequest)

            ' Est-ce que l'on a un identifiant et un mot de passe défini ?
            If Identifiant.Length <> 0 Then
                ' Autrement, la connexion anonyme sera utilisée
                Dim nc As New NetworkCredential(Identifiant, MotDePasse)
                RequeteFtp.Credentials = nc
            End If

            ' Passive mode, as for every request here: the client opens any data connection to the
            ' server, which works behind a client-side firewall or NAT.
            RequeteFtp.UsePassive = True
            ' On garde la connexion
            RequeteFtp.KeepAlive = True

            RequeteFtp.Method = WebRequestMethods.Ftp.MakeDirectory

            ' Contrairement à ce que l'on fait habituellement, aucun proxy n'est utilisé
            RequeteFtp.Proxy = Nothing

            ' A server error reply raises WebException, so reaching the next line means the folder
            ' was created.
            Reponse = DirectCast(RequeteFtp.GetResponse, FtpWebResponse)
            ProblemeFTP = False
            Return ProblemeFTP

        Catch tmpExUriFormatException As UriFormatException
            If NbEssai = NbEssaiMax Then
                Dim strMessUriFormatException As String = "Message: " & tmpExUriFormatException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExUriFormatException.StackTrace
                strMessUriFormatException = strMessUriFormatException & vbCrLf & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "UrlDestination : " & UrlDestination & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "Identifiant : " & Identifiant & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "MotDePasse : ********" & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExUriFormatException, "", strMessUriFormatException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        Catch tmpExWebException As WebException
            If NbEssai = NbEssaiMax Then
                Dim strMessWebException As String = "Message: " & tmpExWebException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExWebException.StackTrace
                strMessWebException = strMessWebException & vbCrLf & vbCrLf
                strMessWebException = strMessWebException & "UrlDestination : " & UrlDestination & vbCrLf
                strMessWebException = strMessWebException & "Identifiant : " & Identifiant & vbCrLf
                strMessWebException = strMessWebException & "MotDePasse : ********" & vbCrLf
                strMessWebException = strMessWebException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessWebException = strMessWebException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExWebException, "", strMessWebException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        Catch tmpExIOException As IOException
            If NbEssai = NbEssaiMax Then
                Dim strMessIOException As String = "Message: " & tmpExIOException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExIOException.StackTrace
                strMessIOException = strMessIOException & vbCrLf & vbCrLf
                strMessIOException = strMessIOException & "UrlDestination : " & UrlDestination & vbCrLf
                strMessIOException = strMessIOException & "Identifiant : " & Identifiant & vbCrLf
                strMessIOException = strMessIOException & "MotDePasse : ********" & vbCrLf
                strMessIOException = strMessIOException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessIOException = strMessIOException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExIOException, "", strMessIOException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        Finally

            If Not Reponse Is Nothing Then
                ' Closing the response releases the connection kept open by KeepAlive.
                Reponse.Close()
            End If
        End Try

    End Function

    ' *********************************************************************************
    '   Fonctions de téléchargement de fichiers de PC local vers FTP 
    ' *********************************************************************************
    ' "Wrapper" pour la fonction de téléchargement de fichier sur FTP gére l'essai
    Public Function F_UploadFichierAvecEssai(ByVal CheminSourceLocal As String, ByVal UrlDestination As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean

        ' This follows the same retry rule as F_DownloadFichierAvecEssai.
        Try
            Dim CptEssai As Integer = 0

            ' Dans le cas où est demandé qu'un essai, pas de gestion de boucles
            If NbEssaiMax = 1 Then
                ProblemeFTP = F_UploadFichier(CheminSourceLocal, UrlDestination, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
                If Not ProblemeFTP Then Return ProblemeFTP
            End If

            For CptEssai = 1 To NbEssaiMax - 1
                ProblemeFTP = F_UploadFichier(CheminSourceLocal, UrlDestination, Identifiant, MotDePasse, CptEssai, NbEssaiMax, True)
                If Not ProblemeFTP Then Return ProblemeFTP
                If CptEssai = NbEssaiMax - 1 Then ProblemeFTP = F_UploadFichier(CheminSourceLocal, UrlDestination, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
            Next


            Return ProblemeFTP

        Catch tmpEx As Exception
            F_InterceptionErreurs(tmpEx, "", "")
            Return ProblemeFTP
        End Try

    End Function
    ' Télécharge un fichier dans un répertoire FTP
    Private Function F_UploadFichier(ByVal CheminSourceLocal As String, ByVal UrlDestination As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssai As Integer, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean

        Dim ftpStream As Stream = Nothing
        Dim fileStream As FileStream = Nothing
        Dim reponse As FtpWebResponse = Nothing

        Try
            ' FTP
            Dim clientFtp As FtpWebRequest = DirectCast(WebRequest.Create(UrlDestination), FtpWebRequest)

            ' Est-ce que l'on a un identifiant et un mot de passe défini ?
            If Identifiant.Length <> 0 Then
                ' Autrement, la connexion anonyme sera utilisée
                Dim nc As New NetworkCredential(Identifiant, MotDePasse)
                clientFtp.Credentials = nc
            End If

            ' Nous avons besoin d'indiquer que le flag PassivMode est à true
            clientFtp.UsePassive = True
            ' On garde la connexion
            clientFtp.KeepAlive = True

            ' On indique le type de la requête
            clientFtp.Method = WebRequestMethods.Ftp.UploadFile

            ' Contrairement à ce que l'on fait habituellement, aucun proxy n'est utilisé
            clientFtp.Proxy = Nothing

            ' File.Open with only a mode asks for read/write access. A missing source raises
            ' FileNotFoundException, a locked one IOException, and both are caught and retried. A
            ' read-only source raises UnauthorizedAccessException, which reaches the wrapper's
            ' general handler. It is opened before the request stream, so a failed open sends
            ' no file to the server.
            fileStream = File.Open(CheminSourceLocal, FileMode.Open)

            ' On récupère le flux de données du serveur...
            ftpStream = clientFtp.GetRequestStream

            ' On utilise un buffer afin d'alléger le processus de copie
            Dim buffer(1024) As Byte ' 1kb
            Dim dataRead As Integer

            Do
                ' Read returns 0 only at end of file; the final block may be shorter than the
                ' buffer.
                dataRead = fileStream.Read(buffer, 0, buffer.Length)

                If dataRead = 0 Then
                    Exit Do
                Else
                    ftpStream.Write(buffer, 0, dataRead)
                End If
            Loop

            ' The upload ends only when the request stream is closed. GetResponse must come after
            ' this, so that it returns the server's status for the completed transfer; a refusal
            ' raises WebException.
            ftpStream.Close()

            ' On ferme proprement la connexion
            reponse = DirectCast(clientFtp.GetResponse, FtpWebResponse)

            ' Success is set only once the server has answered after the stream was closed.
            ProblemeFTP = False
            clientFtp = Nothing
            Return ProblemeFTP

        Catch tmpExUriFormatException As UriFormatException
            If NbEssai = NbEssaiMax Then
                Dim strMessUriFormatException As String = "Message: " & tmpExUriFormatException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExUriFormatException.StackTrace
                strMessUriFormatException = strMessUriFormatException & vbCrLf & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "CheminSourceLocal : " & CheminSourceLocal & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "UrlDestination : " & UrlDestination & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "Identifiant : " & Identifiant & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "MotDePasse : ********" & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExUriFormatException, "", strMessUriFormatException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        Catch tmpExWebException As WebException
            If NbEssai = NbEssaiMax Then
                Dim strMessWebException As String = "Message: " & tmpExWebException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExWebException.StackTrace
                strMessWebException = strMessWebException & vbCrLf & vbCrLf
                strMessWebException = strMessWebException & "CheminSourceLocal : " & CheminSourceLocal & vbCrLf
                strMessWebException = strMessWebException & "UrlDestination : " & UrlDestination & vbCrLf
                strMessWebException = strMessWebException & "Identifiant : " & Identifiant & vbCrLf
                strMessWebException = strMessWebException & "MotDePasse : ********" & vbCrLf
                strMessWebException = strMessWebException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessWebException = strMessWebException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExWebException, "", strMessWebException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        Catch tmpExIOException As IOException
            If NbEssai = NbEssaiMax Then
                Dim strMessIOException As String = "Message: " & tmpExIOException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExIOException.StackTrace
                strMessIOException = strMessIOException & vbCrLf & vbCrLf
                strMessIOException = strMessIOException & "CheminSourceLocal : " & CheminSourceLocal & vbCrLf
                strMessIOException = strMessIOException & "UrlDestination : " & UrlDestination & vbCrLf
                strMessIOException = strMessIOException & "Identifiant : " & Identifiant & vbCrLf
                strMessIOException = strMessIOException & "MotDePasse : ********" & vbCrLf
                strMessIOException = strMessIOException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessIOException = strMessIOException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExIOException, "", strMessIOException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        Finally
            If Not reponse Is Nothing Then reponse.Close()
            If Not fileStream Is Nothing Then fileStream.Close()
            If Not ftpStream Is Nothing Then ftpStream.Close()
        End Try

    End Function

    ' *********************************************************************************
    '   Fonction d'effacement de fichier dans un répertoire FTP
    ' *********************************************************************************
    ' "Wrapper" pour la fonction d'effacement de fichier sur FTP gére l'essai
    Public Function F_EffaceFichierFTPAvecEssai(ByVal NomFichier As String, ByVal Site As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean

        Try
            Dim CptEssai As Integer = 0
            Dim NomFichierSurFtp As String


            ' On choisit le site FTP à utiliser
            TypFtp = F_ChoixFTP_A_Utiliser(Site, Identifiant, MotDePasse, NbEssaiMax)

            ' NomFichier is appended to the chosen site with "/", so it is relative to the site
            ' folder.
            NomFichierSurFtp = TypFtp.Site & "/" & NomFichier

            ' Dans le cas où est demandé qu'un essai, pas de gestion de boucles
            If NbEssaiMax = 1 Then
                ProblemeFTP = F_EffaceFichierFTP(NomFichierSurFtp, TypFtp.Login, TypFtp.Pwd, CptEssai + 1, TypFtp.NbEssaiMax, ModeSilencieux)
                If Not ProblemeFTP Then Return ProblemeFTP
            End If

            For CptEssai = 1 To TypFtp.NbEssaiMax - 1
                ProblemeFTP = F_EffaceFichierFTP(NomFichierSurFtp, TypFtp.Login, TypFtp.Pwd, CptEssai, TypFtp.NbEssaiMax, True)
                If Not ProblemeFTP Then Return ProblemeFTP
                If CptEssai = NbEssaiMax - 1 Then ProblemeFTP = F_EffaceFichierFTP(NomFichierSurFtp, TypFtp.Login, TypFtp.Pwd, CptEssai + 1, TypFtp.NbEssaiMax, ModeSilencieux)
            Next


            Return ProblemeFTP

        Catch TmpEx As Exception
            F_InterceptionErreurs(TmpEx, "", "")
            Return ProblemeFTP
        End Try

    End Function

    ' Efface un fichier dans un répertoire FTP
    Private Function F_EffaceFichierFTP(ByVal UriFichierSurFTP As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssai As Integer, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean

        ' The Uri is built outside the Try, so a malformed address throws to the wrapper's general
        ' handler.
        Dim UriFichier As New Uri(UriFichierSurFTP)

        If UriFichier.Scheme <> Uri.UriSchemeFtp Then
            System.Windows.Forms.MessageBox.Show("L'URI du fichier à effacer n'est pas valide", "Une erreur est survenue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return True
        End If

        Try
            ' FTP
            Dim clientFtp As FtpWebRequest = DirectCast(WebRequest.Create(UriFichierSurFTP), FtpWebRequest)

            ' On indique le type de la requête
            clientFtp.Method = WebRequestMethods.Ftp.DeleteFile

            ' Nous avons besoin d'indiquer que le flag PassivMode est à true
            clientFtp.UsePassive = True
            ' On garde la connexion
            clientFtp.KeepAlive = True

            ' Est-ce que l'on a un identifiant et un mot de passe défini ?
            If Identifiant.Length <> 0 Then
                ' Autrement, la connexion anonyme sera utilisée
                Dim NC As New NetworkCredential(Identifiant, MotDePasse)
                clientFtp.Credentials = NC
            End If

            ' Nothing makes the request connect directly instead of through the system default
            ' proxy, as in every request of this module.
            clientFtp.Proxy = Nothing

            Dim response As FtpWebResponse = DirectCast(clientFtp.GetResponse, FtpWebResponse)
            response.Close()

            ' Reaching this point means the server accepted the delete; a refusal raises
            ' WebException.
            ProblemeFTP = False
            Return ProblemeFTP

        Catch ex As Exception
            ' Unlike the download and upload, every exception type is caught here, so any failure
            ' counts as a failed attempt.
            If NbEssai = NbEssaiMax Then
                Dim strMessAutreException As String = "Message: " & ex.Message & vbCrLf & vbCrLf & "Trace: " & ex.StackTrace
                strMessAutreException = strMessAutreException & vbCrLf & vbCrLf
                strMessAutreException = strMessAutreException & "UriFichierSurFTP : " & UriFichierSurFTP & vbCrLf
                strMessAutreException = strMessAutreException & "Identifiant : " & Identifiant & vbCrLf
                strMessAutreException = strMessAutreException & "MotDePasse : ********" & vbCrLf
                strMessAutreException = strMessAutreException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessAutreException = strMessAutreException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(ex, "", strMessAutreException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        End Try

    End Function

    ' ******************************************************************
    ' Fonction permettant de tester la présence d'un fichier sur un serveur FTP 
    ' ******************************************************************
    Public Function F_TestePresenceFichierFTP(ByVal NomFichier As String, ByVal Site As String, ByVal Login As String, ByVal Pwd As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean
        Dim listeDesFichiers As Array
        Dim Trouve As Boolean

        ' A failed listing returns False, the same as an absent file. Check ProblemeFTP to tell
        ' the two apart.
        listeDesFichiers = F_RenvoieListeFichiersFTPAvecEssai(Site, Login, Pwd, NbEssaiMax, ModeSilencieux)
        If listeDesFichiers Is Nothing Then Return False
        ' Contains compares whole strings with case, so "base.bak" does not match "BASE.BAK".
        Trouve = DirectCast(listeDesFichiers, IList).Contains(NomFichier)
        Return Trouve
    End Function

    ' *********************************************************************************
    '   Fonction qui renvoie la liste des fichiers contenu dans un répertoire d'un serveur FTP 
    ' *********************************************************************************
    'Wrapper pour la fonction qui liste les fichiers dans un répertoire ftp gére l'essai
    Public Function F_RenvoieListeFichiersFTPAvecEssai(ByVal ServeurCible As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Array

        ' This follows the same retry rule as F_DownloadFichierAvecEssai, but success is read from
        ' ProblemeFTP because the result is a list.
        Try
            Dim CptEssai As Integer = 0
            Dim ListeFichiers As Array = Nothing

            ' Dans le cas où est demandé qu'un essai, pas de gestion de boucles
            If NbEssaiMax = 1 Then
                ListeFichiers = F_RenvoieListeFichiersFTP(ServeurCible, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
                ' The listing function reports through ProblemeFTP rather than its return value,
                ' so that flag decides whether to stop retrying.
                If Not ProblemeFTP Then Return ListeFichiers
            End If

            For CptEssai = 1 To NbEssaiMax - 1
                ListeFichiers = F_RenvoieListeFichiersFTP(ServeurCible, Identifiant, MotDePasse, CptEssai, NbEssaiMax, True)
                If Not ProblemeFTP Then Return ListeFichiers
                If CptEssai = NbEssaiMax - 1 Then ListeFichiers = F_RenvoieListeFichiersFTP(ServeurCible, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
            Next

            ' After all attempts, Nothing means failure, while an empty array means a folder with
            ' no files.
            If Not ProblemeFTP Then Return ListeFichiers

            Return Nothing

        Catch tmpEx As Exception
            F_InterceptionErreurs(tmpEx, "", "")
            Return Nothing

        End Try

    End Function
    Private Function F_RenvoieListeFichiersFTP(ByVal ServeurCible As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssai As Integer, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Array

        Dim ftpStream As Stream = Nothing
        Dim sr As StreamReader = Nothing
        Dim listeFichiers As Array = Nothing

        ' On vérifie que le contenu de l'Uri est valide
        Dim uriServeur As New Uri(ServeurCible)

        ' A scheme other than ftp sets ProblemeFTP and returns Nothing without contacting the
        ' server.
        If uriServeur.Scheme <> Uri.UriSchemeFtp Then
            System.Windows.Forms.MessageBox.Show("L'Uri du serveur FTP n'est pas valide", "Une erreur est survenue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ProblemeFTP = True
            Return listeFichiers
        End If

        Try
            ' FTP
            Dim clientFTP As FtpWebRequest = DirectCast(WebRequest.Create(uriServeur), FtpWebRequest)

            ' ListDirectoryDetails returns the long listing, with the type letter first and the
            ' name last, and the parsing below relies on that. ListDirectory would return bare
            ' names with no "d" marker.
            clientFTP.Method = WebRequestMethods.Ftp.ListDirectoryDetails

            ' Nous avons besoin d'indiquer que le flag PassivMode est à true
            clientFTP.UsePassive = True
            ' On garde la connexion
            clientFTP.KeepAlive = True

            ' Est-ce que l'on a un identifiant et un mot de passe défini ?
            If Identifiant.Length <> 0 Then
                ' Autrement, la connexion anonyme sera utilisée
                Dim nc As New NetworkCredential(Identifiant, MotDePasse)
                clientFTP.Credentials = nc
            End If

            clientFTP.Proxy = Nothing

            Dim fwr As FtpWebResponse = DirectCast(clientFTP.GetResponse, FtpWebResponse)

            sr = New StreamReader(fwr.GetResponseStream)
            Dim Listing As String

            ' The whole listing is read into memory before being split.
            Listing = sr.ReadToEnd

            Dim sep() As String = {Environment.NewLine}
            ' Lines are split only on Environment.NewLine (CrLf on Windows), and empty lines are
            ' dropped. A listing whose lines end in LF alone would stay one single line.
            Dim lines() As String = Listing.Split(sep, StringSplitOptions.RemoveEmptyEntries)

            'ma collection qui contiendra la liste des noms des fichiers présents sur le serveur FTP
            Dim collectionFichiers As New ArrayList
            Dim i As Integer

            ' A line starting with "d" is a folder; every other line, including symbolic links, is
            ' taken as a file. The name is the text after the last space, so "Ma Base.bak" comes
            ' out as "Base.bak". A "total 8" summary line, if the server sends one, yields the
            ' entry "8".
            For i = 0 To lines.Length - 1
                ' Dans le cas où tu cherches des répertoires ce sera le contraire.
                ' S'il ne s'agissait pas d'un répertoire
                If Not lines(i).StartsWith("d") Then
                    'On a plus qu'à parcourir toutes les lignes de listing obtenus et à couper à chaque fois pour récupérer le dernier mot
                    collectionFichiers.Add(lines(i).Substring(lines(i).LastIndexOf(" ") + 1))
                End If
            Next

            'ton tableau contiendra la liste des fichiers
            listeFichiers = collectionFichiers.ToArray
            ' The flag is cleared only after parsing. An empty folder gives an empty array, not
            ' Nothing, so callers can tell an empty folder from a failed listing.
            ProblemeFTP = False
            fwr.Close()

        Catch tmpExUriFormatException As UriFormatException
            ' ProblemeFTP is set before reporting because the wrapper reads this flag, not the
            ' return value. Exception types other than the two caught here reach the wrapper's
            ' general handler, which returns Nothing.
            ProblemeFTP = True
            If NbEssai = NbEssaiMax Then
                Dim strMessUriFormatException As String = "Message: " & tmpExUriFormatException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExUriFormatException.StackTrace
                strMessUriFormatException = strMessUriFormatException & vbCrLf & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "ServeurCible : " & ServeurCible & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "Identifiant : " & Identifiant & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "MotDePasse : ********" & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExUriFormatException, "", strMessUriFormatException)
            End If

        Catch tmpExWebException As WebException
            ProblemeFTP = True
            If NbEssai = NbEssaiMax Then
                Dim strMessWebException As String = "Message: " & tmpExWebException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExWebException.StackTrace
                strMessWebException = strMessWebException & vbCrLf & vbCrLf
                strMessWebException = strMessWebException & "ServeurCible : " & ServeurCible & vbCrLf
                strMessWebException = strMessWebException & "Identifiant : " & Identifiant & vbCrLf
                strMessWebException = strMessWebException & "MotDePasse : ********" & vbCrLf
                strMessWebException = strMessWebException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessWebException = strMessWebException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExWebException, "", strMessWebException)
            End If

        Finally
            If Not ftpStream Is Nothing Then ftpStream.Close()
            If Not sr Is Nothing Then sr.Close()
        End Try

        ' This is Nothing whenever the listing failed.
        Return listeFichiers
    End Function


    ' *********************************************************************************
    '   Fonctions de gestion de dossier sur FTP
    ' *********************************************************************************
    ' Fonction permettant de tester la présence d'un repertoire sur un serveur FTP 
    Public Function F_GestionDossierFTP(ByVal NomDossier As String, ByVal Site As String, ByVal Login As String, ByVal Pwd As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean

        ' This reads TypFtp, so F_ChoixFTP_A_Utiliser must have filled it before this call. The
        ' site, login and retry count used are the ones stored there.
        Dim Trouve As Boolean = False

        ' Test d'existence du répertoire sur le serveur FTP 
        Trouve = F_TestePresenceDossierFTP(NomDossier, TypFtp.Site, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier)
        ' Here ProblemeFTP comes from the folder listing, and a listing failure stops before any
        ' creation is attempted.
        If ProblemeFTP Then
            S_EnCoursMenu("Problème de connection au site FTP", -99, 0)
            Return False
        End If
        If Not Trouve Then
            ' The folder is created one level under the site, as TypFtp.Site & "/" & NomDossier.
            ProblemeFTP = F_CreationDossierFTPAvecEssai(TypFtp.Site & "/" & NomDossier, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier)
            If ProblemeFTP Then
                S_EnCoursMenu("Problème de connection au site FTP", -99, 0)
                Return False
            End If
        Else
            ' Dossier déjà existant
        End If

        Return False

    End Function
    ' Fonction permettant de tester la présence d'un repertoire sur un serveur FTP 
    Public Function F_TestePresenceDossierFTP(ByVal NomDossier As String, ByVal Site As String, ByVal Login As String, ByVal Pwd As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean
        Dim listeDesDossiers As Array
        Dim Trouve As Boolean

        ' Thread.Sleep takes milliseconds, so 100000 blocks the calling thread for 100 seconds
        ' before each folder listing.
        Threading.Thread.Sleep(100000)

        listeDesDossiers = F_RenvoieListeDossiersFTPAvecEssai(Site, Login, Pwd, NbEssaiMax, ModeSilencieux)
        If listeDesDossiers Is Nothing Then Return False
        ' Contains compares whole names, case included, against the last word of each "d" line.
        Trouve = DirectCast(listeDesDossiers, IList).Contains(NomDossier)

        Return Trouve

    End Function

    ' *********************************************************************************
    '   Fonction qui renvoie la liste des dossiers contenu dans un répertoire d'un serveur FTP 
    ' *********************************************************************************
    'Wrapper pour la fonction qui liste les dossiers dans un répertoire ftp gére l'essai
    Private Function F_RenvoieListeDossiersFTPAvecEssai(ByVal ServeurCible As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Array


        ' This follows the same retry rule and flag reading as F_RenvoieListeFichiersFTPAvecEssai.
        Try
            Dim CptEssai As Integer = 0
            Dim listeDossiers As Array = Nothing


            ' Dans le cas où est demandé qu'un essai, pas de gestion de boucles
            If NbEssaiMax = 1 Then
                listeDossiers = F_RenvoieListeDossiersFTP(ServeurCible, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
                If Not ProblemeFTP Then Return listeDossiers
            End If

            For CptEssai = 1 To NbEssaiMax - 1
                listeDossiers = F_RenvoieListeDossiersFTP(ServeurCible, Identifiant, MotDePasse, CptEssai, NbEssaiMax, True)
                If Not ProblemeFTP Then Return listeDossiers
                If CptEssai = NbEssaiMax - 1 Then listeDossiers = F_RenvoieListeDossiersFTP(ServeurCible, Identifiant, MotDePasse, CptEssai + 1, NbEssaiMax, MemoPlanifier)
            Next

            If Not ProblemeFTP Then Return listeDossiers

            Return Nothing

        Catch tmpEx As Exception
            F_InterceptionErreurs(tmpEx, "", "")
            Return Nothing
        End Try


    End Function

    Private Function F_RenvoieListeDossiersFTP(ByVal ServeurCible As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssai As Integer, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Array

        Dim ftpStream As Stream = Nothing
        Dim sr As StreamReader = Nothing
        Dim listeDossiers As Array = Nothing

        ' On vérifie que le contenu de l'Uri est valide
        Dim uriServeur As New Uri(ServeurCible)

        If uriServeur.Scheme <> Uri.UriSchemeFtp Then
            System.Windows.Forms.MessageBox.Show("L'Uri du serveur FTP n'est pas valide", "Une erreur est survenue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ProblemeFTP = True
            Return listeDossiers
        End If

        Try
            ' FTP
            Dim clientFTP As FtpWebRequest = DirectCast(WebRequest.Create(uriServeur), FtpWebRequest)

            ' On indique le type de la requête
            clientFTP.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            ' Nous avons besoin d'indiquer que le flag PassivMode est à true
            clientFTP.UsePassive = True
            ' On garde la connexion
            clientFTP.KeepAlive = True

            ' Est-ce que l'on a un identifiant et un mot de passe défini ?
            If Identifiant.Length <> 0 Then
                ' Autrement, la connexion anonyme sera utilisée
                Dim nc As New NetworkCredential(Identifiant, MotDePasse)
                clientFTP.Credentials = nc
            End If

            clientFTP.Proxy = Nothing

            Dim fwr As FtpWebResponse = DirectCast(clientFTP.GetResponse, FtpWebResponse)
            sr = New StreamReader(fwr.GetResponseStream)
            Dim Listing As String

            Listing = sr.ReadToEnd


            Dim sep() As String = {Environment.NewLine}
            Dim lines() As String = Listing.Split(sep, StringSplitOptions.RemoveEmptyEntries)

            'ma collection qui contiendra la liste des noms des répertoires présents sur le serveur FTP
            Dim collectionDossiers As New ArrayList
            Dim i As Integer


            ' This uses the same parsing as the file listing but keeps only lines starting with
            ' "d". A folder name with spaces keeps only its last word, so it will not match
            ' NomDossier.
            For i = 0 To lines.Length - 1
                ' S'il s'agit d'un répertoire
                If lines(i).StartsWith("d") Then
                    'On a plus qu'à parcourir toutes les lignes de listing obtenus et à couper à chaque fois pour récupérer le dernier mot
                    collectionDossiers.Add(lines(i).Substring(lines(i).LastIndexOf(" ") + 1))
                End If
            Next

            'ton tableau contiendra la liste des répertoires
            listeDossiers = collectionDossiers.ToArray
            fwr.Close()
            ' The flag is cleared only after the folder list is built.
            ProblemeFTP = False

        Catch tmpExUriFormatException As UriFormatException
            ProblemeFTP = True
            If NbEssai = NbEssaiMax Then
                Dim strMessUriFormatException As String = "Message: " & tmpExUriFormatException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExUriFormatException.StackTrace
                strMessUriFormatException = strMessUriFormatException & vbCrLf & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "ServeurCible : " & ServeurCible & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "Identifiant : " & Identifiant & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "MotDePasse : ********" & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessUriFormatException = strMessUriFormatException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExUriFormatException, "", strMessUriFormatException)
            End If

        Catch tmpExWebException As WebException
            ProblemeFTP = True
            If NbEssai = NbEssaiMax Then
                Dim strMessWebException As String = "Message: " & tmpExWebException.Message & vbCrLf & vbCrLf & "Trace: " & tmpExWebException.StackTrace
                strMessWebException = strMessWebException & vbCrLf & vbCrLf
                strMessWebException = strMessWebException & "ServeurCible : " & ServeurCible & vbCrLf
                strMessWebException = strMessWebException & "Identifiant : " & Identifiant & vbCrLf
                strMessWebException = strMessWebException & "MotDePasse : ********" & vbCrLf
                strMessWebException = strMessWebException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessWebException = strMessWebException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(tmpExWebException, "", strMessWebException)
            End If

        Finally
            If Not ftpStream Is Nothing Then ftpStream.Close()
            If Not sr Is Nothing Then sr.Close()
        End Try

        Return listeDossiers
    End Function

    ' *********************************************************************************
    '   Fonction qui renvoie le nom effectif d'un fichier sur un site FTP suivant l'envirronement en cours
    ' *********************************************************************************
    Public Function F_RenvoieNomFichierCorrespondantFTP(ByVal NomFichier As String, ByVal Site As String, ByVal Login As String, ByVal Pwd As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean, ByVal ExtensionFichier As String) As String

        Try
            Dim Fichier As String = ""
            Dim Pos As Integer
            Dim i As Integer
            Dim listeDesFichiers As Array

            listeDesFichiers = F_RenvoieListeFichiersFTPAvecEssai(Site, Login, Pwd, NbEssaiMax, ModeSilencieux)
            If listeDesFichiers Is Nothing Then
                ' F_DownloadFTP compares against this exact text to detect a listing failure, so
                ' both strings must stay identical.
                Fichier = "Probleme FTP"
                Return Fichier
            End If
            ' Récupération du nom du fichier FTP
            For i = 0 To listeDesFichiers.Length - 1

                Fichier = listeDesFichiers(i).ToString
                ' InStr with CompareMethod.Text is a case-insensitive substring search, returning
                ' a 1-based position or 0. An empty NomFichier returns 1, so it matches the first
                ' file with the extension.
                Pos = InStr(Fichier, NomFichier, CompareMethod.Text)
                ' ExtensionFichier must be the last three letters in upper case without the dot,
                ' such as "BAK". With NomFichier "BASE", the entry "base_2.bak" matches, since Pos
                ' = 1 and Right gives "BAK". The first match in listing order wins.
                If Pos <> 0 And Right(UCase(Fichier), 3) = ExtensionFichier Then Exit For
                ' Clearing the name here means a listing with no match returns "".
                Fichier = ""
            Next

            Return Fichier

        Catch tmpEx As Exception
            F_InterceptionErreurs(tmpEx, "", "")
            Return ""
        End Try
    End Function


    ' *********************************************************************************
    '   Fonction qui renvoie le nombre de fichiers à traiter en mode automatique
    ' *********************************************************************************
    Public Function F_RenvoiNbFichierATraiter(ByVal PrendreTousFichiers As String, ByVal NomFichier As String, ByVal Site As String, ByVal Login As String, ByVal Pwd As String, ByVal NbEssaiMax As Integer, ByRef NbFichiersATraiter As Integer) As String
        Try
            Dim MessErr As String = "OK"
            NbFichiersATraiter = 0


            ' Only the exact upper-case "OUI" counts files on the server. Any other value, "oui"
            ' and "" included, means one file with no server access.
            If PrendreTousFichiers = "OUI" Then

                S_EnCoursMenu(TraitementEnCours & " - Comptage des fichiers", -99, 0)

                ' On choisit le site FTP à utiliser
                TypFtp = F_ChoixFTP_A_Utiliser(Site, Login, Pwd, NbEssaiMax)
                MessErr = F_NbFichierFTP(NomFichier, TypFtp.Site, TypFtp.Login, TypFtp.Pwd, TypFtp.NbEssaiMax, MemoPlanifier, NbFichiersATraiter)

                ' MessErr differs from "OK" only when F_NbFichierFTP raised an exception.
                If MessErr <> "OK" Then
                    NbFichiersATraiter = 0
                    Return MessErr
                End If

                ' ProblemeFTP was set by F_NbFichierFTP from the listing result.
                If ProblemeFTP Then
                    S_EnCoursMenu("Problème de connection au site FTP", -99, 0)
                    NbFichiersATraiter = 0
                Else
                    S_EnCoursMenu(TraitementEnCours & " - " & CStr(NbFichiersATraiter) & " fichier(s) à traiter", -99, 0)
                End If

            Else
                NbFichiersATraiter = 1
            End If

            Return MessErr

        Catch tmpEx As Exception
            NbFichiersATraiter = 0
            Return F_InterceptionErreurs(tmpEx, "", "")
        End Try
    End Function
    ' *********************************************************************************
    '   Fonction qui vérifie le nombre de fichiers à télécharger sur un FTP
    ' *********************************************************************************
    Public Function F_NbFichierFTP(ByVal NomFichier As String, ByVal Site As String, ByVal Login As String, ByVal Pwd As String, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean, ByRef NbFichiersATraiter As Integer) As String

        Try
            Dim MessErr As String = "OK"
            NbFichiersATraiter = 0

            Dim listeDesFichiers As Array = F_RenvoieListeFichiersFTPAvecEssai(Site, Login, Pwd, NbEssaiMax, ModeSilencieux)
            If listeDesFichiers Is Nothing Then
                NbFichiersATraiter = 0
                ProblemeFTP = True
            Else
                ProblemeFTP = False
                Dim NomFichier_Ftp As String
                Dim Pos As Integer
                Dim i As Integer

                For i = 0 To listeDesFichiers.Length - 1

                    NomFichier_Ftp = listeDesFichiers(i).ToString
                    ' Unlike F_RenvoieNomFichierCorrespondantFTP, there is no extension filter:
                    ' every file whose name contains NomFichier, case ignored, is counted. With
                    ' "BASE" and the files base1.bak, BASE2.zip and other.bak, the count is 2. An
                    ' empty NomFichier counts every file.
                    Pos = InStr(NomFichier_Ftp, NomFichier, CompareMethod.Text)
                    If Pos <> 0 Then NbFichiersATraiter += 1
                Next
            End If

            ' "OK" is returned even when the listing failed; that case shows only as ProblemeFTP =
            ' True with a count of 0.
            Return MessErr
        Catch tmpEx As Exception
            NbFichiersATraiter = 0
            Return F_InterceptionErreurs(tmpEx, "", "")
        End Try
    End Function

    ' *********************************************************************************
    '   Renommer un fichier FTP
    ' *********************************************************************************
    Public Function F_RenommeFichierFTP(ByVal AncienNomFichierSurFTP As String, ByVal NouveauNomFichierSurFTP As String) As String

        Try
            Dim CptEssai As Integer = 0
            ' On choisit le site FTP à utiliser
            TypFtp = F_ChoixFTP_A_Utiliser(TypFichImport.Site, TypFichImport.Login, TypFichImport.Pwd, TypFichImport.NbEssaiMax)

            ' Dans le cas où est demandé qu'un essai, pas de gestion de boucles
            If TypFtp.NbEssaiMax = 1 Then
                ' The Boolean is returned as its string form: "True" for failure and "False" for
                ' success.
                ProblemeFTP = F_RenommeFichierFTPAvecEssai(AncienNomFichierSurFTP, NouveauNomFichierSurFTP, TypFtp.Login, TypFtp.Pwd, CptEssai + 1, TypFtp.NbEssaiMax, MemoPlanifier)
                If Not ProblemeFTP Then Return ProblemeFTP
            End If

            For CptEssai = 1 To TypFtp.NbEssaiMax - 1
                ProblemeFTP = F_RenommeFichierFTPAvecEssai(AncienNomFichierSurFTP, NouveauNomFichierSurFTP, TypFtp.Login, TypFtp.Pwd, CptEssai, TypFtp.NbEssaiMax, True)
                If Not ProblemeFTP Then Return ProblemeFTP
                If CptEssai = TypFtp.NbEssaiMax - 1 Then ProblemeFTP = F_RenommeFichierFTPAvecEssai(AncienNomFichierSurFTP, NouveauNomFichierSurFTP, TypFtp.Login, TypFtp.Pwd, CptEssai + 1, TypFtp.NbEssaiMax, MemoPlanifier)
            Next

            Return ProblemeFTP

        Catch tmpEx As Exception
            F_InterceptionErreurs(tmpEx, "", "")
            Return ProblemeFTP
        End Try
    End Function

    Private Function F_RenommeFichierFTPAvecEssai(ByVal AncienNomFichierSurFTP As String, ByVal NouveauNomFichierSurFTP As String, ByVal Identifiant As String, ByVal MotDePasse As String, ByVal NbEssai As Integer, ByVal NbEssaiMax As Integer, ByVal ModeSilencieux As Boolean) As Boolean

        ' This Uri is built outside the Try, so a malformed old name throws to the caller's
        ' general handler.
        Dim UriFichier As New Uri(AncienNomFichierSurFTP)

        If UriFichier.Scheme <> Uri.UriSchemeFtp Then
            System.Windows.Forms.MessageBox.Show("L'URI du fichier à renommer n'est pas valide", "Une erreur est survenue", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return True
        End If

        Try
            ' FTP
            Dim clientFtp As FtpWebRequest = DirectCast(WebRequest.Create(AncienNomFichierSurFTP), FtpWebRequest)

            ' On indique le type de la requête
            clientFtp.Method = WebRequestMethods.Ftp.Rename
            ' The new name is passed to the server as given. The old name, by contrast, must be a
            ' full ftp URI, as checked above.
            clientFtp.RenameTo = NouveauNomFichierSurFTP

            ' Est-ce que l'on a un identifiant et un mot de passe défini ?
            If Identifiant.Length <> 0 Then
                ' Autrement, la connexion anonyme sera utilisée
                Dim nc As New NetworkCredential(Identifiant, MotDePasse)
                clientFtp.Credentials = nc
            End If

            clientFtp.Proxy = Nothing

            Dim response As FtpWebResponse = DirectCast(clientFtp.GetResponse, FtpWebResponse)
            response.Close()

            ProblemeFTP = False
            Return ProblemeFTP

        Catch ex As Exception
            ' Every exception type is caught here, so any failure counts as a failed attempt and
            ' is retried.
            If NbEssai = NbEssaiMax Then
                Dim strMessAutreException As String = "Message: " & ex.Message & vbCrLf & vbCrLf & "Trace: " & ex.StackTrace
                strMessAutreException = strMessAutreException & vbCrLf & vbCrLf
                strMessAutreException = strMessAutreException & "AncienNomFichierSurFTP : " & AncienNomFichierSurFTP & vbCrLf
                strMessAutreException = strMessAutreException & "NouveauNomFichierSurFTP : " & NouveauNomFichierSurFTP & vbCrLf
                strMessAutreException = strMessAutreException & "Identifiant : " & Identifiant & vbCrLf
                strMessAutreException = strMessAutreException & "MotDePasse : ********" & vbCrLf
                strMessAutreException = strMessAutreException & "ModeSilencieux : " & CStr(ModeSilencieux) & vbCrLf
                strMessAutreException = strMessAutreException & "NbEssaiMax : " & CStr(NbEssaiMax) & vbCrLf
                F_InterceptionErreurs(ex, "", strMessAutreException)
            End If

            ProblemeFTP = True
            Return ProblemeFTP

        End Try

    End Function

End Module
