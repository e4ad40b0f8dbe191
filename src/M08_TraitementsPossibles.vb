' Keeps a shared list of treatment names and writes one .bat launcher per name into a LanceAuto
' folder beside the running assembly. S_MemoTypeTraitements fills TabTypeTraitements, so the list
' should be built, starting with a Position 0 call, before F_GestionFichiersTraitementsAutomatique
' runs. Errors travel back as strings, with "OK" meaning success.
Imports System.io

Module M08_TraitementsPossibles

    ''' <summary>
    ''' Index of the last stored name, kept between calls so that each new name lands in the next
    ''' slot.
    ''' </summary>
    Dim i As Integer

    Public Sub S_MemoTypeTraitements(ByVal NomTraitement As String, Optional ByVal Position As Integer = -1)
        Try
            ' Only 0 resets the array; any other value, including the default -1, appends. Calls
            ' with 0, then the default, then the default fill indices 0, 1 and 2.
            If Position = 0 Then
                i = 0
                ReDim TabTypeTraitements(i)
            Else
                i = i + 1
                ReDim Preserve TabTypeTraitements(i)
            End If
            TabTypeTraitements(i) = NomTraitement
        Catch Ex As Exception
            F_InterceptionErreurs(Ex, "", "")
        End Try
    End Sub

#Region "Création fichiers .bat"

    Public Function F_GestionFichiersTraitementsAutomatique() As String
        'But : Lors du lancement des traitements avec le paramètre s, création des fichiers qui seront utilisés pour des lancements avec l'ordonnanceur de windows
        Dim Erreur As String = "OK"
        Dim DossierCree As Boolean = False
        Try
            'Test si le dossier lance auto existe
            Erreur = F_TestDossierLanceAutoExiste(DossierCree)
            If Erreur <> "OK" Then
                Return Erreur
            End If
            Return Erreur
        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try
    End Function
    Private Function F_TestDossierLanceAutoExiste(ByRef DossierExiste As Boolean) As String
        'But : Tester si le dossier Lance automatique existe
        Dim Erreur As String = "OK"
        DossierExiste = False
        Dim RepExe As String
        Dim NomDossier As String = "LanceAuto"
        Dim Emplacement As String
        Dim Dossier As String
        Try
            'Récupération emplacement complet du fichier exe
            RepExe = System.Reflection.Assembly.GetExecutingAssembly().Location
            'Recup du dossier classique
            Dossier = F_DecrypteNomDossierSeul(RepExe)
            Emplacement = Dossier & "\" & NomDossier
            DossierExiste = My.Computer.FileSystem.DirectoryExists(Emplacement)
            ' When the folder already exists, nothing is written, so existing launchers are never
            ' regenerated or overwritten.
            If DossierExiste Then
                Return Erreur
            Else
                My.Computer.FileSystem.CreateDirectory(Emplacement)
            End If
            'Création des fichiers bat
            Erreur = F_CreationFichiersBAT(RepExe, Dossier, Emplacement)
            If Erreur <> "OK" Then
                Return Erreur
            End If
            Return Erreur
        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try
    End Function
    Private Function F_CreationFichiersBAT(ByVal EmplacementFichierExe As String, ByVal NomDossierExe As String, ByVal NomDossierComplet As String) As String
        'But : Créer le fichier bat
        Dim Erreur As String = "OK"
        Dim Contenu As String = ""
        Dim NomFichier As String = ""
        Dim Info As FileInfo = My.Computer.FileSystem.GetFileInfo(EmplacementFichierExe)
        Dim Emplacement As String
        ' Dropping the last four characters turns "Outil.exe" into "Outil".
        Dim Nom As String = Microsoft.VisualBasic.Left(Info.Name, Len(Info.Name) - 4)
        Emplacement = Microsoft.VisualBasic.Left(Info.FullName, Len(Info.FullName) - 4) 'sans les 4 derniers caractères (.exe)
        Try
            Dim J As Integer
            For J = 0 To UBound(TabTypeTraitements)
                ' For the name "Nom", this gives LanceAuto\Outil_Nom.bat.
                NomFichier = NomDossierComplet & "\" & Nom & "_" & TabTypeTraitements(J) & ".bat"
                ' The executable path is quoted so spaces survive. The treatment name follows as
                ' its argument.
                Contenu = """" & Emplacement & """ " & TabTypeTraitements(J)
                ' The first failed write stops the loop, so later launchers are not created.
                Erreur = F_PreparationEcritureFichier(Contenu, NomFichier)
                If Erreur <> "OK" Then
                    Return Erreur
                End If
            Next
            Return Erreur
        Catch Ex As Exception
            Return F_InterceptionErreurs(Ex, "", "")
        End Try
    End Function

#End Region

End Module
