' Starts the program and chooses between interactive and scheduled operation. S_Main checks
' prerequisites, opens the connection, reads the INI settings, fills the main form and TypMemoIni,
' and only then looks at the launch arguments. When arguments are present,
' S_GestionModePlanification runs one backup through F_TraitementSQL and ends the process.
Option Explicit On
Option Strict On

Imports System.IO.Directory
Imports SauveBaseSQL.M_CmdSQL
Imports SauveBaseSQL.M02_Declarations

Module M_Main

    Public Sub S_Main()
        Dim Res As String = "OK"

        Try


            TraitementEnCours = "Initialisation"

            'Validation Pre requis
            Res = F_ValidePreRequis("AvecOdbc")
            ' A failed prerequisite check ends the process at once with End, without passing
            ' through the error handler.
            If Res <> "OK" Then
                End
            End If

            S_ConnexionAdoEtTitre()

            'Lecture Ini
            S_LectureParamIni()
            ' The Divers settings must be loaded before S_InitialisationEcran copies them to the
            ' form and to TypMemoIni.
            S_LectureParamIniDivers()

            'Ecran Principal
            S_InitialisationEcran()

            'Gestion de la planification
            S_GestionModePlanification()

        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    Public Sub S_GestionListeTraitementsPossibles()
        Dim Res As String = "OK"

        Try


        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Argument fields are, in order, base name, backup type, file suffix and INIT/NOINIT, which is
    ''' the order the linked batch generators write. An empty first field means no arguments, so
    ''' MemoPlanifier stays False and the form is used interactively. Otherwise one backup runs, and
    ''' End then terminates the process whatever Res holds.
    ''' </summary>
    Private Sub S_GestionModePlanification()
        Dim TypeSauvegarde As String = ""
        Dim SuffixeNomFichier As String = ""
        Dim TabParam() As String
        Dim Res As String
        Dim PeriodeTemp As String = ""
        Dim NomParam As String

        Try

            NomParam = ""

            'Y a til des parametres de lancement ?
            TabParam = F_LectureArguments()
            If TabParam(0) = "" Then
                MemoPlanifier = False
                Exit Sub
            End If

            'Y avait des parametres
            'Lecture param et positionnement variables
            MemoPlanifier = True
            ' UBound is the field count minus one. With more than four fields no case matches, so
            ' the base name stays empty and the type falls back to Complete.
            Select Case UBound(TabParam)
                Case 0
                    NomParam = Trim(UCase(TabParam(0)))
                    TypeSauvegarde = "Complete"
                    SuffixeNomFichier = ""

                Case 1
                    NomParam = Trim(UCase(TabParam(0)))
                    TypeSauvegarde = Trim(UCase(TabParam(1)))
                    SuffixeNomFichier = ""

                Case 2
                    NomParam = Trim(UCase(TabParam(0)))
                    TypeSauvegarde = Trim(UCase(TabParam(1)))
                    SuffixeNomFichier = Trim(TabParam(2))

                Case 3
                    NomParam = Trim(UCase(TabParam(0)))
                    TypeSauvegarde = Trim(UCase(TabParam(1)))
                    SuffixeNomFichier = Trim(TabParam(2))
                    PeriodeTemp = Trim(TabParam(3))

            End Select

            ' DIF becomes Differentielle and anything else Complete, whatever the field count. A
            ' missing period defaults to NOINIT for DIF and INIT otherwise.
            If TypeSauvegarde = "DIF" Then
                TypeSauvegarde = "Differentielle"
                If PeriodeTemp = "" Then PeriodeTemp = "NOINIT"
            Else
                TypeSauvegarde = "Complete"
                If PeriodeTemp = "" Then PeriodeTemp = "INIT"
            End If

            ' A suffix such as Paire becomes _Paire. The base name then replaces the one
            ' S_InitialisationEcran placed in TypMemoIni, which is why that routine runs first in
            ' S_Main.
            If SuffixeNomFichier <> "" Then
                SuffixeNomFichier = "_" & SuffixeNomFichier
            End If

            'Affectation Memoire specif
            '-------------------------------------
            TypMemoIni.NomBase = NomParam

            'Determination du type demandé 
            Res = F_TraitementSQL("Sauvegarde", SuffixeNomFichier, TypeSauvegarde, PeriodeTemp)

            'Fin
            End

        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the INI values to the form and to TypMemoIni, clears the editable text fields, and
    ''' selects the default radio buttons.
    ''' </summary>
    Private Sub S_InitialisationEcran()

        Try


            'Champ non modifiable
            FrmMenu.CBNomBase.Text = TypSpecifIni.NomBase
            FrmMenu.TxtEmplacementDonnees.Text = TypSpecifIni.EmplacementDonnees
            FrmMenu.TxtEmplacementSauvegarde.Text = TypSpecifIni.EmplacementSauvegarde

            'Champs modifiables
            FrmMenu.TxtNomSauvegarde.Text = ""
            FrmMenu.TxtDuplicationLibre.Text = ""

            'Memoire
            With TypMemoIni
                .NomBase = TypSpecifIni.NomBase
                .EmplacementDonnees = TypSpecifIni.EmplacementDonnees
                .EmplacementSauvegarde = TypSpecifIni.EmplacementSauvegarde
            End With

            'Valeurs par defaut
            FrmMenu.RBSauvegarde.Checked = True
            FrmMenu.RB01.Checked = True
            FrmMenu.RBDuplicationTest.Checked = True

        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

End Module
