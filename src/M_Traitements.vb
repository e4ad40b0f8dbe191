Imports System.Data.Odbc

''' <summary>
''' Lecture des choix de l'écran principal (traitement, suffixe), liste des bases du serveur et
''' liste ou libération des utilisateurs connectés à une base.
''' </summary>
Module M_Traitements

    ''' <summary>
    ''' Rend "Sauvegarde", "Restauration" ou "Duplication" suivant le bouton coché de FrmMenu.
    ''' </summary>
    Public Function F_RechercheTypeTraitements() As String
        Try
            If FrmMenu.RBRestauration.Checked Then Return "Restauration"
            If FrmMenu.RBDuplication.Checked Then Return "Duplication"
            Return "Sauvegarde"
        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Suffixe des fichiers de sauvegarde (et, en duplication, de la base copiée) : "_01" à
    ''' "_12", "_Test" ou "_" suivi du nom libre.
    ''' </summary>
    Public Function F_RechercheSuffixeNomFichier(ByVal TypeTraitement As String) As String
        Try
            If TypeTraitement = "Duplication" Then
                If FrmMenu.RBDuplicationLibre.Checked Then Return "_" & Trim(FrmMenu.TxtDuplicationLibre.Text)
                Return "_Test"
            End If

            If FrmMenu.RBNomLibre.Checked Then Return "_" & Trim(FrmMenu.TxtNomSauvegarde.Text)
            If FrmMenu.RBTest.Checked Then Return "_Test"
            For Each Controle As Control In FrmMenu.GroupBox2.Controls
                If TypeOf Controle Is RadioButton AndAlso CType(Controle, RadioButton).Checked Then Return "_" & Mid(Controle.Name, 3)
            Next
            Return ""
        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Remplit la liste déroulante des bases de la feuille d'origine ("MenuPrincipal" ou
    ''' "ListeUtilisateur") ; la liste réduite laisse de côté les bases _DS. Le texte saisi reste.
    ''' </summary>
    Public Sub S_MajListeBasesListeDeroulante(ByVal Origine As String, ByVal ListeReduite As Boolean)
        Dim Query As String = ""
        Try
            Dim Liste As ComboBox
            If Origine = "ListeUtilisateur" Then
                Liste = FrmListeUtilisateurs.CBNomBase
            Else
                Liste = FrmMenu.CBNomBase
            End If
            Dim TexteSaisi As String = Liste.Text

            Query = F_RequeteListeBases()

            Liste.Items.Clear()
            If Origine = "ListeUtilisateur" Then Liste.Items.Add("_TOUTES_")

            Dim MyCmd As OdbcCommand = F_InitConnexionOdbc(ConnexSQL, Query)
            Dim MyReader As OdbcDataReader = MyCmd.ExecuteReader()
            Dim NomBase As String
            While MyReader.Read()
                NomBase = F_TNull(MyReader.Item("NomBase"))
                ' Liste sans base DS
                If Not (ListeReduite And UCase(Right(NomBase, 3)) = "_DS") Then Liste.Items.Add(NomBase)
            End While
            MyReader.Close()
            MyCmd.Dispose()

            Liste.Text = TexteSaisi
        Catch ex As Exception
            F_InterceptionErreurs(ex, Query, "")
        End Try
    End Sub

    ''' <summary>
    ''' Affiche dans FrmListeUtilisateurs.DataListe les sessions connectées à NomBase, ou à toutes
    ''' les bases hors système pour "_TOUTES_", sans la session du programme.
    ''' </summary>
    Public Sub S_AfficheListeUtilisateurs(ByVal NomBase As String, ByRef NombreUtilisateurs As Integer)
        Dim Query As String = ""
        Try
            Query = ""
            Query &= "SELECT spid, DB_NAME(dbid) AS NomBase, loginame, hostname, program_name, login_time "
            Query &= "FROM MASTER..SYSPROCESSES "
            Query &= "WHERE spid <> @@SPID "
            If NomBase = "_TOUTES_" Then
                Query &= "AND dbid > 4 "
            Else
                Query &= "AND DB_NAME(dbid) = ? "
            End If
            Query &= "ORDER BY DB_NAME(dbid), spid "

            Dim MyCmd As OdbcCommand = F_InitConnexionOdbc(ConnexSQL, Query)
            If NomBase <> "_TOUTES_" Then MyCmd.Parameters.Add(New OdbcParameter("NomBase", NomBase))
            Dim Table As New DataTable
            Dim Adaptateur As New OdbcDataAdapter(MyCmd)
            Adaptateur.Fill(Table)
            MyCmd.Dispose()

            FrmListeUtilisateurs.DataListe.DataSource = Table
            NombreUtilisateurs = Table.Rows.Count
        Catch ex As Exception
            F_InterceptionErreurs(ex, Query, "")
        End Try
    End Sub

    ''' <summary>
    ''' Libère la base (sessions et enregistrements Sage vidés) par F_DroitsEtLiberation.
    ''' </summary>
    Public Sub S_LiberationUtilisateur(ByVal NomBase As String)
        Try
            F_DroitsEtLiberation(NomBase)
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

End Module
