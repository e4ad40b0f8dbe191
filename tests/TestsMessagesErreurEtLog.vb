Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Tasks

''' <summary>
''' Test msg erreur (fichier Log et mail suivant [GestionConfirmErreur]) et effacement du Log par
''' Ctrl+Suppr et double clic sur Menu.
''' </summary>
Public Class TestsMessagesErreurEtLog

    ''' <summary>
    ''' Un serveur SMTP d'essai sur la boucle locale : il accepte une connexion, répond 220, 250,
    ''' 354 puis 221, et rend les lignes reçues, commandes et contenu de DATA.
    ''' </summary>
    Private Shared Function F_ServeurSmtp(ByVal Ecoute As TcpListener) As Task(Of List(Of String))
        ' Task.Run keeps the blocking AcceptTcpClient and ReadLine calls off the calling thread,
        ' so the test can click the menu on the UI thread while this server waits for the mail
        ' client.
        Return Task.Run(Function()
                            Dim Recu As New List(Of String)
                            ' The writer's encoding has no byte order mark, so the 220 greeting
                            ' starts with its digits. The CRLF line ending matches what SMTP
                            ' expects. AutoFlush pushes each reply out before the next ReadLine
                            ' blocks, so the client never waits on a reply held in the buffer.
                            Using Client As TcpClient = Ecoute.AcceptTcpClient(), Flux As NetworkStream = Client.GetStream(),
                                  Lecteur As New StreamReader(Flux, Encoding.UTF8), Ecrivain As New StreamWriter(Flux, New UTF8Encoding(False)) With {.NewLine = vbCrLf, .AutoFlush = True}
                                Ecrivain.WriteLine("220 essai")
                                Dim Ligne As String = Lecteur.ReadLine()
                                While Ligne IsNot Nothing
                                    Recu.Add(Ligne)
                                    ' After DATA, the message lines are recorded until a line
                                    ' holding only ".". The dot itself is not recorded, so Recu
                                    ' holds the headers and the body of the mail, including the
                                    ' attachment part.
                                    If Ligne.StartsWith("DATA", StringComparison.OrdinalIgnoreCase) Then
                                        Ecrivain.WriteLine("354 suite")
                                        Ligne = Lecteur.ReadLine()
                                        While Ligne IsNot Nothing AndAlso Ligne <> "."
                                            Recu.Add(Ligne)
                                            Ligne = Lecteur.ReadLine()
                                        End While
                                        Ecrivain.WriteLine("250 ok")
                                    ElseIf Ligne.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase) Then
                                        Ecrivain.WriteLine("221 fin")
                                        ' QUIT ends the loop after 221. If the client closes
                                        ' without QUIT, ReadLine returns Nothing and the loop ends
                                        ' as well.
                                        Exit While
                                    Else
                                        Ecrivain.WriteLine("250 ok")
                                    End If
                                    Ligne = Lecteur.ReadLine()
                                End While
                            End Using
                            ' The listener is stopped after the first connection, so each server
                            ' answers exactly one mail.
                            Ecoute.Stop()
                            Return Recu
                        End Function)
    End Function

    <Fact>
    Public Sub TestMsgErreur_EcritLeLogEtEnvoieLeMailAvecLeLogJoint()
        ' Port 0 lets the system pick a free port. The port is read back from LocalEndpoint when
        ' the INI is written.
        Dim Ecoute As New TcpListener(IPAddress.Loopback, 0)
        Ecoute.Start()
        ' The server is started before the click so that it is already listening when the program
        ' connects.
        Dim Mail As Task(Of List(Of String)) = F_ServeurSmtp(Ecoute)
        File.WriteAllLines(F_FichierIni(), {"[GestionConfirmErreur]", "CreationFichier=OUI", "EnvoiMail=OUI", "MailDirect=OUI", "EnvoiPieceJointe=OUI",
                                            "Smtp=127.0.0.1", "Port=" & CType(Ecoute.LocalEndpoint, IPEndPoint).Port,
                                            "MailEmetteur=sauvegarde@exemple.fr,Sauvegarde", "MailDestinataire=admin@exemple.fr ; compta@exemple.fr,Compta"})
        Dim Log As String = F_EmplacementNomCompletFichier("Log")
        File.Delete(Log)

        S_SurFilUI(Sub()
                       BoitesVues.Clear()
                       S_Clic(Menu.BtTestMsgErreur)
                   End Sub)

        Assert.Equal({"Message envoyé"}, BoitesVues.ToArray())
        Assert.Contains("   #   Test de message d'erreur.", File.ReadAllLines(Log)(0))
        ' The wait is bounded at 30 seconds because Mail.Result would block forever if no mail
        ' arrived.
        Assert.True(Mail.Wait(TimeSpan.FromSeconds(30)), "Aucun mail reçu.")
        Assert.Contains("Subject: [SauveBaseSQL] - Test de message d'erreur.", Mail.Result)
        ' The recipient list " ; "-separated, with ",Compta" as a display name, must give one RCPT
        ' TO per address, each carrying only the address.
        Assert.Contains("RCPT TO:<admin@exemple.fr>", Mail.Result)
        Assert.Contains("RCPT TO:<compta@exemple.fr>", Mail.Result)
        Assert.Contains("content-disposition: attachment; filename=SauveBaseSQL.Log", Mail.Result)

        ' Le mail envoyé a rendu le Log : l'erreur suivante s'y inscrit, puis l'échec de son mail
        ' (port vide), qui joint aussi le Log.
        File.WriteAllLines(F_FichierIni(), File.ReadAllLines(F_FichierIni()).Select(Function(l) If(l.StartsWith("Port="), "Port=", l)))
        ' BoitesVues is not cleared here, so the box from this call is the second one after
        ' "Message envoyé".
        S_SurFilUI(Sub() S_GestionConfirmErreur("Erreur suivante."))
        Dim Lignes As String() = File.ReadAllLines(Log)
        Assert.Contains("   #   Message : ", Lignes(0))
        Assert.Contains(Lignes, Function(l) l.EndsWith("   #   Erreur suivante."))
        Assert.Equal(2, BoitesVues.Count)
        Assert.StartsWith("Message : ", BoitesVues(1))
    End Sub

    <Fact>
    Public Sub LogLimite_GardeLesPremieresLignesDeLAncienLogSousLaNouvelle()
        File.WriteAllLines(F_FichierIni(), {"[GestionConfirmErreur]", "CreationFichier=OUI", "EnvoiMail=NON", "LimiteLigneLog=5"})
        Dim Log As String = F_EmplacementNomCompletFichier("Log")
        Dim Ancien As String() = Enumerable.Range(1, 10).Select(Function(n) "ancienne ligne " & n & " " & New String("x"c, 100)).ToArray()
        File.WriteAllLines(Log, Ancien)

        S_SurFilUI(Sub() S_GestionConfirmErreur("Erreur à limiter."))

        Dim Lignes As String() = File.ReadAllLines(Log)
        Assert.EndsWith("   #   Erreur à limiter.", Lignes(0))
        Assert.Equal(Ancien.Take(5).ToArray(), Lignes.Skip(4).ToArray())
    End Sub

    ''' <summary>
    ''' Every key is pressed, then a left double click is sent (2 clicks at 20,20), then the keys
    ''' are released. The keys are therefore held during the double click, as a user would hold
    ''' them.
    ''' </summary>
    Private Shared Sub S_DoubleClic(ByVal ParamArray Touches As Keys())
        For Each Touche As Keys In Touches
            S_Evenement(Menu, "OnKeyDown", New KeyEventArgs(Touche))
        Next
        S_Evenement(Menu, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 20, 20, 0))
        For Each Touche As Keys In Touches
            S_Evenement(Menu, "OnKeyUp", New KeyEventArgs(Touche))
        Next
    End Sub

    <Fact>
    Public Sub CtrlSupprEtDoubleClic_EffaceLeLog_SansToucheLeLogReste()
        Dim Log As String = F_EmplacementNomCompletFichier("Log")
        File.WriteAllText(Log, "ancien log")

        S_SurFilUI(Sub()
                       BoitesVues.Clear()
                       ' Ctrl held with Delete during the double click is the combination that
                       ' deletes the Log.
                       S_DoubleClic(Keys.ControlKey, Keys.Delete)
                   End Sub)
        Assert.False(File.Exists(Log))

        ' The second Ctrl+Delete double click finds no Log. It only adds the "Pas de fichier Log à
        ' effacer..." box.
        S_SurFilUI(Sub() S_DoubleClic(Keys.ControlKey, Keys.Delete))
        Assert.Equal({"Fichier Log effacer", "Pas de fichier Log à effacer..."}, BoitesVues.ToArray())

        File.WriteAllText(Log, "ancien log")
        ' A double click with no key held leaves the Log in place and adds no box, so the count
        ' stays at 2.
        S_SurFilUI(Sub() S_DoubleClic())
        Assert.True(File.Exists(Log))
        Assert.Equal(2, BoitesVues.Count)
    End Sub

End Class
