Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Aide aux tests : le code du programme tourne sur un seul fil d'interface, comme dans le
''' programme, et les feuilles modales qu'il ouvre y sont lues puis fermées par un minuteur.
''' </summary>
Friend Module AideTests

    Private FilUI As Thread
    Private ReadOnly Travaux As New BlockingCollection(Of Action)
    Private Minuteur As Windows.Forms.Timer
    Private ReadOnly FeuillesTraitees As New HashSet(Of Form)

    ''' <summary>Textes des boîtes de message fermées par le minuteur.</summary>
    Public ReadOnly BoitesVues As New List(Of String)
    ''' <summary>Réponse donnée aux boîtes de message (OK, Yes, Cancel...).</summary>
    Public ReponseBoite As DialogResult = DialogResult.OK
    ''' <summary>Réponses données, dans l'ordre, aux InputBox.</summary>
    Public ReadOnly ReponsesSaisie As New Queue(Of String)
    ''' <summary>Action du test sur une autre feuille modale (FrmChoixBasesPlanif...).</summary>
    Public ActionFeuille As Action(Of Form)

    ''' <summary>Exécute Travail sur le fil d'interface et attend sa fin.</summary>
    Public Sub S_SurFilUI(ByVal Travail As Action)
        If FilUI Is Nothing Then
            FilUI = New Thread(AddressOf S_BoucleUI)
            FilUI.SetApartmentState(ApartmentState.STA)
            FilUI.IsBackground = True
            FilUI.Start()
        End If
        Dim Erreur As Exception = Nothing
        Using Fin As New ManualResetEventSlim(False)
            Travaux.Add(Sub()
                            Try
                                Travail()
                            Catch ex As Exception
                                Erreur = ex
                            Finally
                                Fin.Set()
                            End Try
                        End Sub)
            If Not Fin.Wait(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("Le fil d'interface ne répond plus.")
        End Using
        If Erreur IsNot Nothing Then Throw New Exception(Erreur.Message, Erreur)
    End Sub

    Private Sub S_BoucleUI()
        Minuteur = New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Minuteur.Tick, AddressOf S_RepondreAuxFeuilles
        Minuteur.Start()
        For Each Travail As Action In Travaux.GetConsumingEnumerable()
            Travail()
            Application.DoEvents()
            FeuillesTraitees.Clear()
        Next
    End Sub

    Private Sub S_RepondreAuxFeuilles(sender As Object, e As EventArgs)
        For Each Feuille As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not Feuille.Visible OrElse Not Feuille.Modal OrElse FeuillesTraitees.Contains(Feuille) Then Continue For
            Dim Boutons As List(Of Button) = Feuille.Controls.OfType(Of Button).ToList()
            FeuillesTraitees.Add(Feuille)
            If Feuille.GetType().Name = "MessageBoxForm" Then
                BoitesVues.Add(CStr(Feuille.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Feuille)))
                Dim Bouton As Button = Boutons.FirstOrDefault(Function(b) b.Text = ReponseBoite.ToString())
                If Bouton Is Nothing Then Bouton = Boutons.First()
                Bouton.PerformClick()
            ElseIf Feuille.GetType() Is GetType(Form) AndAlso Feuille.Controls.OfType(Of TextBox).Any() Then
                If ReponsesSaisie.Count > 0 Then Feuille.Controls.OfType(Of TextBox).First().Text = ReponsesSaisie.Dequeue()
                Boutons.First(Function(b) b.Text = "OK").PerformClick()
            ElseIf ActionFeuille IsNot Nothing Then
                Dim Action As Action(Of Form) = ActionFeuille
                Feuille.BeginInvoke(Sub()
                                        Try
                                            Action(Feuille)
                                        Catch ex As Exception
                                            BoitesVues.Add("Erreur du test : " & ex.ToString())
                                            Feuille.Close()
                                        End Try
                                    End Sub)
            Else
                FeuillesTraitees.Remove(Feuille)
            End If
        Next
    End Sub

    ''' <summary>Les instances par défaut des feuilles du programme (My.Forms).</summary>
    Public Function Menu() As FrmMenu
        Return SauveBaseSQL.My.MyProject.Forms.FrmMenu
    End Function

    ''' <summary>
    ''' Un évènement d'un contrôle d'une feuille que les tests n'affichent pas (l'afficher lancerait
    ''' S_Main avec les arguments du lanceur de tests), levé par sa méthode On... (OnKeyDown...).
    ''' </summary>
    Public Sub S_Evenement(ByVal Controle As Control, ByVal NomMethode As String, ByVal Args As EventArgs)
        GetType(Control).GetMethod(NomMethode, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Controle, {Args})
    End Sub

    ''' <summary>Un clic sur un bouton : son évènement Click.</summary>
    Public Sub S_Clic(ByVal Bouton As Button)
        S_Evenement(Bouton, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Le fichier INI du programme, à côté de l'exe chargé par les tests.</summary>
    Public Function F_FichierIni() As String
        Return F_EmplacementNomCompletFichier("Ini")
    End Function

End Module
