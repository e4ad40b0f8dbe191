''' <summary>
''' Centralises error reporting. F_InterceptionErreurs turns an exception into a text: the shortened
''' message, then the current processing, the import and export file names, caller text and query,
''' then the stack trace. It hands that text to S_GestionConfirmErreur and, unless MemoPlanifier is
''' set, shows it in a message box. S_GestionConfirmErreur rereads the GestionConfirmErreur INI
''' section on every call, puts the message at the head of the log file and, when enabled, mails it
''' through S_MailConfirmErreur. The last message handled is kept in a module field, so the same
''' message passed twice in a row is dropped. Mail failures are logged with mail turned off.
''' </summary>
Module M04_GestionErreurs

    Public ToucheControle, ToucheAlt, ToucheSuppression, ToucheShift As Boolean


    '-------------------------------------------------------------------------------------------------------------
    ' Tableau pour la gestion du confirmErreur suivant param INI
    '-------------------------------------------------------------------------------------------------------------
    ' static pour le Gestionnaire des confirmErreurs
    Private MsgConfirmErreurPrec As String
    ''' <summary>
    ''' Filled by S_ParamGestionConfirmErreur at the start of each S_GestionConfirmErreur call.
    ''' S_MailConfirmErreur reads MailDirect, Login, Mdp, Port and SSL straight from it, so it
    ''' relies on that reload having run first.
    ''' </summary>
    Friend TypGestionConfirmErreur As ParamGestionConfirmErreur
    ''' <summary>
    ''' Flag fields hold upper-cased INI text that is compared with "OUI" or "NON". Login, Mdp and
    ''' the two address lists keep their original case.
    ''' </summary>
    Friend Structure ParamGestionConfirmErreur
        Dim EnvoiMail As String
        Dim MailFinTraitement As String
        Dim CreationFichier As String
        Dim LimiteLigneLog As Long
        Dim EnvoiPieceJointe As String
        Dim MailDirect As String
        Dim Smtp As String
        Dim Port As String
        Dim SSL As String
        Dim Login As String
        Dim Mdp As String
        Dim MailEmetteur As String
        Dim MailDestinataire As String
    End Structure

    ''' <summary>
    ''' Overwrites every field of TypGestionConfirmErreur on each call, so INI edits take effect at
    ''' the next logged message without a restart. Flag values are upper-cased here, so an INI value
    ''' such as "oui" still matches the "OUI" tests.
    ''' </summary>
    Private Sub S_ParamGestionConfirmErreur()
        '-------------------------------------------------------------------
        ' Lecture des paramètres INI sur la gestion des classes
        '-------------------------------------------------------------------
        Dim FichIni As String = F_EmplacementNomCompletFichier("Ini")
        Dim MyIni As New INIReader(FichIni)
        With TypGestionConfirmErreur
            .EnvoiMail = UCase(MyIni.ReadString("GestionConfirmErreur", "EnvoiMail", ""))
            .MailFinTraitement = UCase(MyIni.ReadString("GestionConfirmErreur", "MailFinTraitement", ""))
            .CreationFichier = UCase(MyIni.ReadString("GestionConfirmErreur", "CreationFichier", ""))
            ' Gives -1 when the key is absent. The value is passed unchanged to
            ' F_LectureFichierAvecTest as the line limit for the existing log.
            .LimiteLigneLog = MyIni.ReadLong("GestionConfirmErreur", "LimiteLigneLog", -1)
            .EnvoiPieceJointe = UCase(MyIni.ReadString("GestionConfirmErreur", "EnvoiPieceJointe", ""))
            ' An absent key gives "NON" after UCase, so authenticated sending stays off unless the
            ' INI says OUI.
            .MailDirect = UCase(MyIni.ReadString("GestionConfirmErreur", "MailDirect", "Non"))
            .Smtp = UCase(MyIni.ReadString("GestionConfirmErreur", "Smtp", ""))
            .Port = UCase(MyIni.ReadString("GestionConfirmErreur", "Port", ""))
            .SSL = UCase(MyIni.ReadString("GestionConfirmErreur", "SSL", "Non"))
            ' Not upper-cased, because the login is sent as written. When the key is absent, the
            ' default "Non" itself becomes the login. The sender-address fallback in
            ' S_MailConfirmErreur applies only when this field reads back empty.
            .Login = MyIni.ReadString("GestionConfirmErreur", "Login", "Non")
            .Mdp = MyIni.ReadString("GestionConfirmErreur", "Mdp", "Non")
            .MailEmetteur = MyIni.ReadString("GestionConfirmErreur", "MailEmetteur", "")
            .MailDestinataire = MyIni.ReadString("GestionConfirmErreur", "MailDestinataire", "")
        End With
    End Sub

    '-------------------------------------------------------------------------------------------------------------
    Public Function F_InterceptionErreurs(ByVal Except As Exception, Optional ByVal Requete As String = "", Optional ByVal MsgSpecifique As String = "") As String
        '-------------------------------------------------------------------------------------------------------------
        ' Gestion centralisée de l'affichage des messages d'anomalie
        ' API  -  FaireLog (Option d'inscription dans le FichierLog et/ou d'envoi par Mail)
        '-------------------------------------------------------------------------------------------------------------
        Try

            ' Counts each intercepted error first, before any formatting step that could throw.
            NbIncidentsTraitements += 1

            Dim MsgAffich As String
            MsgAffich = ""

            MsgAffich = MsgAffich & "Message: " & Except.Message & vbCrLf & vbCrLf

            '-------------------------------------------------------------------------------------------
            ' Gestion de la longueur du Libellé des erreurs (pour les logs notamment) 
            '-------------------------------------------------------------------------------------------
            MsgAffich = F_DiminutionLibelleErreur(MsgAffich)

            ' Only the exception message has been shortened. Context lines are added after it,
            ' each only when non-empty and each followed by a blank line, in this order:
            ' processing, import file, export file, caller text, query.
            If TraitementEnCours <> "" Then MsgAffich = MsgAffich & "Traitement en cours : " & TraitementEnCours & vbCrLf & vbCrLf
            If TypFichImport.NomCompletFichier <> "" Then MsgAffich = MsgAffich & "Import Fichier : " & TypFichImport.NomCompletFichier & vbCrLf & vbCrLf
            If TypFichExport.NomCompletFichier <> "" Then MsgAffich = MsgAffich & "Export Fichier : " & TypFichExport.NomCompletFichier & vbCrLf & vbCrLf
            If MsgSpecifique <> "" Then MsgAffich = MsgAffich & MsgSpecifique & vbCrLf & vbCrLf
            If Requete <> "" Then MsgAffich = MsgAffich & "Requete : " & Requete & vbCrLf & vbCrLf

            ' The stack trace goes last and has no trailing blank line.
            MsgAffich = MsgAffich & "Trace: " & Except.StackTrace

            ' Logged and possibly mailed before the dialog appears, so the record exists even
            ' while the box waits for the user.
            S_GestionConfirmErreur(MsgAffich)

            ' When MemoPlanifier is True the box is skipped, so the call returns without waiting
            ' for anyone to click.
            If Not MemoPlanifier Then
                Windows.Forms.MessageBox.Show(MsgAffich)
            End If

            ' Returns the full text so that callers such as F_MailDirect can hand it back as their
            ' own result.
            F_InterceptionErreurs = MsgAffich

        Catch ex As Exception

            Dim MsgAffich As String

            ' The fallback keeps only the original exception's message. Nothing is logged, mailed
            ' or displayed on this path.
            MsgAffich = "Message: " & Except.Message

            F_InterceptionErreurs = MsgAffich    'ConfirmErreur en erreur, je ne fais pas grand chose

        End Try
    End Function

    '-------------------------------------------------------------------------------------------------------------
    Public Function F_DiminutionLibelleErreur(ByVal MsgEntree As String) As String
        '-------------------------------------------------------------------------------------------------------------
        ' Gestion des remplacements permettant de réduire la taille d'une erreur saisie
        '-------------------------------------------------------------------------------------------------------------
        Try
            ' Swaps long ODBC driver prefixes for short tags. CompareMethod.Binary makes the match
            ' case-sensitive. For example, "Message: ERROR [42000] [Microsoft][ODBC SQL Server
            ' Driver][SQL Server]Invalid column" becomes "Message: OdbcSQL - Invalid column".
            Dim MsgSortie As String
            MsgSortie = Replace(MsgEntree, "ERROR [23000] [Microsoft][Pilote ODBC Microsoft Access]", "OdbcAccess - ", , , CompareMethod.Binary)
            MsgSortie = Replace(MsgSortie, "ERROR [42000] [Microsoft][ODBC SQL Server Driver][SQL Server]", "OdbcSQL - ", , , CompareMethod.Binary)

            ' 10/12/2015 changement de libellé suite à changement de version ODBC SAGE
            MsgSortie = Replace(MsgSortie, "ERROR [HY000] [Simba][Simba ODBC Driver][CBase]", "OdbcSage - ", , , CompareMethod.Binary)
            ' Both of these prefixes map to the same tag, so errors from either driver form read
            ' alike in the log.
            MsgSortie = Replace(MsgSortie, "ERROR [HY000] [Simba][SimbaEngine ODBC Driver][DRM File Library]", "OdbcSage - ", , , CompareMethod.Binary)

            F_DiminutionLibelleErreur = MsgSortie

        Catch ex As Exception

            ' The failure is reported through the normal interception path. The empty return then
            ' leaves F_InterceptionErreurs with an empty message head, followed by its context
            ' lines.
            F_InterceptionErreurs(ex)

            F_DiminutionLibelleErreur = ""    'ConfirmErreur en erreur, je ne fais pas grand chose, je retourne une chaine vide !

        End Try
    End Function

    '-------------------------------------------------------------------------------------------------------------
    Public Sub S_GestionConfirmErreur(ByVal MsgConfirmErreur As String, Optional ByVal EnvoieMail As Boolean = True, Optional ByVal FinTraitements As Boolean = False)
        '-------------------------------------------------------------------------------------------------------------
        ' Gestionnaire de log   (par ini, conf, dll ?)
        '-------------------------------------------------------------------------------------------------------------
        Try

            Dim Reponse, SujetMail As String
            Reponse = "OK"
            ' Stays empty when CreationFichier is not OUI. In that case the mail gets no
            ' attachment even if EnvoiPieceJointe is OUI.
            Dim NomCompletFichierLog As String = ""

            '-------------------------------------------------------------------------------------------------------------------------
            ' Evite de renvoyer l'envoi de mails d'erreur quand il y a répétition (Simulation de Gestion des IncidentsTraitements)
            If MsgConfirmErreurPrec = MsgConfirmErreur Then
                ' A message equal to the previous one is neither logged nor mailed. Only
                ' back-to-back repeats are caught: the sequence A, B, A handles A twice.
                Exit Sub
            Else
                ' Stored before any logging or mailing, so the message counts as seen even if
                ' those steps fail.
                MsgConfirmErreurPrec = MsgConfirmErreur
            End If

            ' Lecture Gestion des Confirm Erreur suivant paramètres du fichier Ini
            S_ParamGestionConfirmErreur()

            Dim MsgLigneSep, MsgAffich, Sujet As String

            If TypGestionConfirmErreur.CreationFichier = "OUI" Then

                '------------------------------------------------------
                ' inscription dans le fichier Log
                '------------------------------------------------------
                NomCompletFichierLog = F_EmplacementNomCompletFichier("Log")

                ' Reads the existing log content, using LimiteLigneLog as the line limit. The new
                ' entry is placed before it, so the file reads newest first.
                Dim MsgFichLog As String = F_LectureFichierAvecTest(NomCompletFichierLog, TypGestionConfirmErreur.LimiteLigneLog)

                MsgLigneSep = "-----------------------------------------------------------------------------"
                ' Entry layout: timestamp, "   #   ", message, a blank line, the separator line, a
                ' blank line, then the older content.
                MsgAffich = Now & "   #   " & MsgConfirmErreur & vbCrLf & vbCrLf & MsgLigneSep & vbCrLf & vbCrLf & MsgFichLog

                Reponse = F_PreparationEcritureFichier(MsgAffich, NomCompletFichierLog)

            End If

            ' S_MailConfirmErreur passes False when reporting its own failure, so a failed mail is
            ' logged but never mailed again.
            If EnvoieMail Then

                '------------------------------------------------------
                ' Envoi par mail
                '------------------------------------------------------

                If TypGestionConfirmErreur.EnvoiMail = "OUI" Then

                    ' Only an explicit NON stops end-of-run messages; an empty value still lets
                    ' them through. Leaving here is harmless because the log entry is already
                    ' written.
                    If FinTraitements And TypGestionConfirmErreur.MailFinTraitement = "NON" Then Exit Sub


                    SujetMail = "[" & Application.ProductName & "] - " & MsgConfirmErreur
                    ' The subject is the product name in brackets plus the first line of the
                    ' message, cut to 150 characters. For example, "Message: Timeout" followed by
                    ' a line break and further lines gives "[ProductName] - Message: Timeout".
                    Dim TabMsgAffich() As String = Split(SujetMail, vbCrLf)
                    Sujet = TabMsgAffich(0)
                    Sujet = Left(Sujet, 150)

                    ' The attachment is the log path set in this same call, so it is empty when no
                    ' log entry was written.
                    If TypGestionConfirmErreur.EnvoiPieceJointe = "OUI" Then
                        S_MailConfirmErreur(TypGestionConfirmErreur.MailEmetteur, TypGestionConfirmErreur.MailDestinataire, Sujet, MsgConfirmErreur, TypGestionConfirmErreur.Smtp, NomCompletFichierLog)
                    Else
                        S_MailConfirmErreur(TypGestionConfirmErreur.MailEmetteur, TypGestionConfirmErreur.MailDestinataire, Sujet, MsgConfirmErreur, TypGestionConfirmErreur.Smtp, "")
                    End If

                End If

            End If

        Catch ex As Exception
            ' The failure goes to F_InterceptionErreurs, which calls this Sub again with a text
            ' describing the failure.
            F_InterceptionErreurs(ex)
        End Try

    End Sub

    '-------------------------------------------------------------------------------------------------------------
    Public Sub S_MailConfirmErreur(ByVal MailEmetteur As String, ByVal MailDestinataire As String, ByVal Sujet As String, ByVal Corps As String, ByVal Smtp As String, Optional ByVal PieceJointe As String = "", Optional ByVal MailCopie As String = "", Optional ByVal MailCopieInvisible As String = "")
        '-------------------------------------------------------------------------------------------------------------
        ' Mail Erreur avec Try Mail
        '-------------------------------------------------------------------------------------------------------------
        ' Declared before the Try, so that the catch block too can let go of the attached log.
        Dim MyNewMailMsg As Net.Mail.MailMessage = New Net.Mail.MailMessage()
        Try


            ' 08/11/2014 plusieurs mailsEmetteur possibles, j'ai mis en ligne le 1er en émetteur
            Dim TabMailEmetteur() As String  ' mail (ou LibelléMail)
            ' MailEmetteur has the form "address,display name". Part 0 becomes the sender address
            ' and part 1 its display name, both trimmed. Part 0 is reused below as the login when
            ' Login is empty.
            TabMailEmetteur = Split(Trim(MailEmetteur), ",")
            Dim MyNewMailFrom As New Net.Mail.MailAddress(Trim(TabMailEmetteur(0)), Trim(TabMailEmetteur(1)))
            MyNewMailMsg.From = MyNewMailFrom

            ' 08/11/2014 regroupement dans un tableau et boucle
            Dim TabMailDestinataire() As String
            ' Recipients are separated by ';', and each may be written "address,name". For
            ' example, "a;b,Name" yields two recipients: a without a display name and b shown as
            ' Name.
            TabMailDestinataire = Split(Trim(MailDestinataire), ";")
            For i As Integer = 0 To UBound(TabMailDestinataire)
                Dim TabMailDestinataireNew() As String  ' mail (ou LibelléMail)
                TabMailDestinataireNew = Split(Trim(TabMailDestinataire(i)), ",")
                ' Exactly two comma parts selects the display-name overload; any other count uses
                ' only part 0 as the address.
                If UBound(TabMailDestinataireNew) = 1 Then
                    Dim MyNewMailTo As New Net.Mail.MailAddress(Trim(TabMailDestinataireNew(0)), Trim(TabMailDestinataireNew(1)))
                    MyNewMailMsg.To.Add(MyNewMailTo)
                Else
                    Dim MyNewMailTo As New Net.Mail.MailAddress(Trim(TabMailDestinataireNew(0)))
                    MyNewMailMsg.To.Add(MyNewMailTo)
                End If
            Next

            ' The copy and blind-copy lists use the same ';' and ',' format and parsing as the
            ' recipients. Each list is skipped when empty.
            If MailCopie <> "" Then
                ' mailCopie sous la forme X.X@X.fr;Y.Y@X.com
                Dim TabMailCopie() As String
                TabMailCopie = Split(Trim(MailCopie), ";")
                For i As Integer = 0 To UBound(TabMailCopie)
                    Dim TabMailCopieNew() As String  ' mail (ou LibelléMail)
                    TabMailCopieNew = Split(Trim(TabMailCopie(i)), ",")
                    If UBound(TabMailCopieNew) = 1 Then
                        Dim MyNewMailCC As New Net.Mail.MailAddress(Trim(TabMailCopieNew(0)), Trim(TabMailCopieNew(1)))
                        MyNewMailMsg.CC.Add(MyNewMailCC)
                    Else
                        Dim MyNewMailTo As New Net.Mail.MailAddress(Trim(TabMailCopieNew(0)))
                        MyNewMailMsg.CC.Add(MyNewMailTo)
                    End If
                Next
            End If

            If MailCopieInvisible <> "" Then
                ' cf. MailCopie
                Dim TabMailCopieInvisible() As String
                TabMailCopieInvisible = Split(Trim(MailCopieInvisible), ";")
                For i As Integer = 0 To UBound(TabMailCopieInvisible)
                    Dim TabMailCopieInvisibleNew() As String  ' mail (ou LibelléMail)
                    TabMailCopieInvisibleNew = Split(Trim(TabMailCopieInvisible(i)), ",")
                    If UBound(TabMailCopieInvisibleNew) = 1 Then
                        Dim MyNewMailBCC As New Net.Mail.MailAddress(Trim(TabMailCopieInvisibleNew(0)), Trim(TabMailCopieInvisibleNew(1)))
                        MyNewMailMsg.Bcc.Add(MyNewMailBCC)
                    Else
                        Dim MyNewMailTo As New Net.Mail.MailAddress(Trim(TabMailCopieInvisibleNew(0)))
                        MyNewMailMsg.Bcc.Add(MyNewMailTo)
                    End If
                Next
            End If

            MyNewMailMsg.Subject = Sujet

            Dim MsgDebut As String
            ' The body starts with the send time, the Windows user name and the machine name,
            ' followed by two blank lines, then the caller's text.
            MsgDebut = "Message envoyé le " & Now() & " - Utilisateur " & Environment.UserName & " - Machine " & Environment.MachineName & vbCrLf & vbCrLf & vbCrLf

            Dim MsgAffich As String
            MsgAffich = MsgDebut & Corps

            MyNewMailMsg.Body = MsgAffich
            MyNewMailMsg.IsBodyHtml = False

            ' PieceJointe is a file path, and the Attachment keeps that file open until it is
            ' disposed after sending.
            If PieceJointe <> "" Then
                Dim Attach As New Net.Mail.Attachment(Trim(PieceJointe))
                MyNewMailMsg.Attachments.Add(Attach)
            End If

            ' Without MailDirect=OUI the client is built from the host name alone; no port, SSL or
            ' credentials are set here.
            Dim MySMTP As New Net.Mail.SmtpClient(Trim(Smtp))

            ' 17/02/2015 Si envoi du mail en mode authentifié (sinon le mail sera refusé par l'antispam de l'exploit) 
            If TypGestionConfirmErreur.MailDirect = "OUI" Then
                ' With an empty Login, the sender address is used as the user name with an empty
                ' password.
                If TypGestionConfirmErreur.Login = "" Then
                    ' si pas de login on use le MailEmetteur et pas de Mdp (!= Mdp Internet)
                    MySMTP.Credentials = New System.Net.NetworkCredential(Trim(TabMailEmetteur(0)), "")
                Else
                    ' si Login (Mdp)
                    MySMTP.Credentials = New System.Net.NetworkCredential(TypGestionConfirmErreur.Login, TypGestionConfirmErreur.Mdp)
                End If
                ' CInt throws on an empty or non-numeric Port. That exception goes to the Catch
                ' below and is logged without mail.
                MySMTP.Port = CInt(Trim(TypGestionConfirmErreur.Port))
                If TypGestionConfirmErreur.SSL = "OUI" Then
                    MySMTP.EnableSsl = True
                Else
                    MySMTP.EnableSsl = False
                End If
            End If

            MySMTP.Send(MyNewMailMsg)
            ' The attachment holds the log open until it is disposed, and the log is written again
            ' at the next error. Disposing the client ends its SMTP connection.
            MyNewMailMsg.Attachments.Dispose()
            MyNewMailMsg.Dispose()
            MySMTP.Dispose()

        Catch ex As Exception
            MyNewMailMsg.Attachments.Dispose()
            ' A failed mail counts as an incident, like an intercepted error.
            NbIncidentsTraitements += 1
            Dim MsgAffich As String
            ' The diagnostic text repeats every input, including the body and the inner
            ' exception's message, so the log shows exactly what could not be sent.
            MsgAffich = "Message : " & ex.Message & vbCrLf & vbCrLf & "InnerException : " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, "") & vbCrLf & vbCrLf & "Trace : " & ex.StackTrace & vbCrLf & vbCrLf & "MailEmetteur : " & MailEmetteur & vbCrLf & "MailDestinataire : " & MailDestinataire & vbCrLf & "Sujet : " & Sujet & vbCrLf & "Corps : " & Corps & vbCrLf & "Smtp : " & Smtp & vbCrLf & "PieceJointe : " & PieceJointe & vbCrLf & "MailCopie : " & MailCopie & vbCrLf & "MailCopieInvisible : " & MailCopieInvisible & vbCrLf & vbCrLf
            ' EnvoieMail is False here, so the failure is written to the log only and no further
            ' mail is attempted.
            S_GestionConfirmErreur(MsgAffich, False)

            If Not MemoPlanifier Then Windows.Forms.MessageBox.Show(MsgAffich)

        End Try
    End Sub

    ''' <summary>
    ''' Sends the given text, or a built-in multi-line sample, through the normal log and mail path,
    ''' then confirms with a box. Because of the duplicate check, a second call in a row with the
    ''' same text is not logged again.
    ''' </summary>
    Public Sub S_TestMessage(Optional ByVal Message As String = "")
        Dim MsgTest As String

        If Message <> "" Then
            MsgTest = Message
        Else
            MsgTest = "Test de message." & vbCrLf & vbCrLf & "Le message est le suivant... Blablabla, ceci est un test de message que je fais assez long pour être affiché sur plusieurs lignes car autant tester jusqu'au bout."
        End If

        S_GestionConfirmErreur(MsgTest)
        MsgBox("Test OK")
    End Sub


    ' Modèle utilisé pour envoi mail interne
    Public Function F_MailDirect() As String
        ' Sends one message using fixed host, port, addresses and credentials, independent of the
        ' INI settings. It returns "OK" on success or the text built by F_InterceptionErreurs on
        ' failure.
        Try
            Dim Reponse As String
            Reponse = "OK"

            Dim MySMTP As New Net.Mail.SmtpClient
            Dim MyNewMailMsg As Net.Mail.MailMessage = New Net.Mail.MailMessage()

            ' Envoi mail en mode authentifié (sinon mail refusé par l'antispam de l'exploit)
            MySMTP.Credentials = New System.Net.NetworkCredential("expediteur@mail.example", "")

            MySMTP.Port = 587
            MySMTP.Host = "smtp.free.fr"
            MySMTP.EnableSsl = False

            MyNewMailMsg.From = New Net.Mail.MailAddress("test@free.fr")
            MyNewMailMsg.To.Add("destinataire@societe.example")
            MyNewMailMsg.Subject = "Sujet"
            MyNewMailMsg.Body = "Corps de texte"

            MySMTP.Send(MyNewMailMsg)
            MyNewMailMsg.Dispose()

            F_MailDirect = Reponse

        Catch ex As Exception
            F_MailDirect = F_InterceptionErreurs(ex)
        End Try
    End Function

End Module
