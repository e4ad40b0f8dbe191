' Generates one-line batch files that call the backup executable with base and type arguments, for
' the base chosen on the main form and for the system bases. S_Fichiers_BAT_ParBase drives the
' optional scheduling step. F_CreationFichiersBAT_ParBase derives the executable names and passes
' them down through F_GenerationFichiersBAT_ParBase, F_GenerationBATParBase_Base and
' F_FichierBATParBase. Each of these returns "OK" or an error text and stops at the first failure.
' F_FichierBATParBase reads the shared PlanificationDemande answer to decide whether to also
' record scheduled tasks.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.Directory

Module M_Fichiers_BAT_ParBase
    ''' <summary>
    ''' Asks for the scheduling choice and builds scheduled tasks only when the answer was Yes. Any
    ''' non-OK status exits without a message, so the success message appears only when every step
    ''' returned OK.
    ''' </summary>
    Public Sub S_Fichiers_BAT_ParBase()
        Dim Res As String = "OK"

        Try

            'Mémo
            Res = F_MemoPlanificationDemande()
            If Res <> "OK" Then
                Exit Sub
            End If
            If Res <> "OK" Then
                Exit Sub
            End If

            'Planification
            If PlanificationDemande = MsgBoxResult.Yes Then
                Res = F_Planification_BAT()
                If Res <> "OK" Then
                    Exit Sub
                End If
            End If

            'Temps
            If Res = "OK" Then
                MsgBox("Fichiers BAT généré.", MsgBoxStyle.Information)
            Else
                MsgBox("Problème lors de la génération des Fichiers BAT", MsgBoxStyle.Critical)
            End If

        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    Public Function F_CreationFichiersBAT_ParBase(ByVal EmplacementFichierExe As String, ByVal NomDossierComplet As String) As String
        Dim NomComplet As String
        Dim Res As String = "OK"

        Dim Fichier As FileInfo

        ' This call sits outside the Try, so a failure here reaches the caller instead of
        ' F_InterceptionErreurs.
        Fichier = My.Computer.FileSystem.GetFileInfo(EmplacementFichierExe)

        ' Dropping the last four characters removes a three-letter extension: Sauve.exe gives
        ' Sauve. The full path loses .exe the same way, so the batch lines call the executable
        ' path without its extension.
        Dim NomFichierExeSeul As String = Left(Fichier.Name, Len(Fichier.Name) - 4)
        NomComplet = Left(Fichier.FullName, Len(Fichier.FullName) - 4)

        Try

            Res = F_GenerationFichiersBAT_ParBase(NomDossierComplet, NomFichierExeSeul, NomComplet)
            If Res <> "OK" Then
                Return Res
            End If

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    Private Function F_GenerationFichiersBAT_ParBase(ByVal NomDossierComplet As String, ByVal NomFichierExeSeul As String, ByVal NomFichierExeComplet As String) As String
        Dim BaseExiste As Boolean
        Dim NomBaseDS As String
        Dim Res As String = "OK"
        Dim NomBase As String

        Try

            ' The base name is trimmed and upper-cased, so file names and batch arguments use the
            ' upper-case form.
            NomBase = Trim(UCase(FrmMenu.CBNomBase.Text))

            'Base pricipale
            Res = F_GenerationBATParBase_Base(NomBase, NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet)
            If Res <> "OK" Then
                Return Res
            End If

            'Base DS
            NomBaseDS = NomBase & "_DS"
            ' The companion base <BASE>_DS is processed only when F_TestExistenceBaseSQL reports
            ' that it exists.
            Res = F_TestExistenceBaseSQL(NomBaseDS, BaseExiste)
            If Res <> "OK" Then
                Return Res
            End If
            If BaseExiste Then
                Res = F_GenerationBATParBase_Base(NomBaseDS, NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet)
                If Res <> "OK" Then
                    Return Res
                End If
            End If

            'Master
            Res = F_GenerationBATParBase_Base("master", NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet)
            If Res <> "OK" Then
                Return Res
            End If

            'Model
            Res = F_GenerationBATParBase_Base("model", NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet)
            If Res <> "OK" Then
                Return Res
            End If

            'msdb
            Res = F_GenerationBATParBase_Base("msdb", NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet)
            If Res <> "OK" Then
                Return Res
            End If

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Writes five files for a user base: a plain full backup, full and differential for Paire, and
    ''' full and differential for Impaire. Master, model and msdb get three files each, since they
    ''' have no differential.
    ''' </summary>
    Private Function F_GenerationBATParBase_Base(ByVal NomBase As String, ByVal NomDossierComplet As String, ByVal NomFichierExeSeul As String, ByVal NomFichierExeComplet As String) As String
        Dim Res As String

        Try
            Res = "OK"

            'Sauve
            Res = F_FichierBATParBase(NomBase, NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet, "Complet", "")
            If Res <> "OK" Then
                Return Res
            End If
            'Pair
            Res = F_FichierBATParBase(NomBase, NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet, "Complet", "Paire")
            If Res <> "OK" Then
                Return Res
            End If
            ' The comparison is case-sensitive, so only these exact lower-case names skip the
            ' differential files; an upper-cased user base named MASTER would still get them.
            If NomBase <> "master" And NomBase <> "model" And NomBase <> "msdb" Then
                Res = F_FichierBATParBase(NomBase, NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet, "Differentielle", "Paire")
                If Res <> "OK" Then
                    Return Res
                End If
            End If


            'Impair
            Res = F_FichierBATParBase(NomBase, NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet, "Complet", "Impaire")
            If Res <> "OK" Then
                Return Res
            End If
            If NomBase <> "master" And NomBase <> "model" And NomBase <> "msdb" Then
                Res = F_FichierBATParBase(NomBase, NomDossierComplet, NomFichierExeSeul, NomFichierExeComplet, "Differentielle", "Impaire")
                If Res <> "OK" Then
                    Return Res
                End If
            End If

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Builds the file name and its one-line content, records a scheduled task when required, then
    ''' writes the file.
    ''' </summary>
    Private Function F_FichierBATParBase(ByVal NomBase As String, ByVal NomDossierComplet As String, ByVal NomFichierExeSeul As String, ByVal NomFichierExeComplet As String, _
                                         ByVal TypeSauvegarde As String, ByVal SuffixeNomFichier As String) As String

        Dim Res As String

        Try

            Res = "OK"
            Dim Cont As String = ""
            Dim NomFichier As String = ""

            'Fichier 
            If SuffixeNomFichier <> "" Then
                ' Example: folder D, executable Sauve, base PAIE, type Complet and suffix Paire
                ' give D\Sauve_PAIE_Complet_Paire.bat.
                NomFichier = NomDossierComplet & "\" & NomFichierExeSeul & "_" & NomBase & "_" & TypeSauvegarde & "_" & SuffixeNomFichier & ".bat"
            Else
                If SuffixeNomFichier = "" Then
                    ' An empty suffix gives the x prefix, so the same inputs without a suffix give
                    ' D\xSauve_PAIE_Complet.bat.
                    NomFichier = NomDossierComplet & "\x" & NomFichierExeSeul & "_" & NomBase & "_" & TypeSauvegarde & ".bat"
                Else
                    NomFichier = NomDossierComplet & "\" & NomFichierExeSeul & "_" & NomBase & "_" & TypeSauvegarde & ".bat"
                End If
            End If

            If TypeSauvegarde = "Differentielle" Then
                ' Only Differentielle maps to DIF; every other type, here Complet, maps to COMP.
                Cont = """" & NomFichierExeComplet & """ " & NomBase & " ; DIF"
            Else
                Cont = """" & NomFichierExeComplet & """ " & NomBase & " ; COMP"
            End If

            ' The suffix is added as a third argument only when scheduling was requested, and the
            ' scheduling entry receives the path with .exe restored.
            If SuffixeNomFichier <> "" And PlanificationDemande = MsgBoxResult.Yes Then
                Cont = Cont & " ; " & SuffixeNomFichier

                Res = F_PreparationMemoTraitementPlanif_BAT_Lie(NomFichierExeComplet & ".exe", NomFichierExeSeul, NomBase, _
                                                                TypeSauvegarde, SuffixeNomFichier)
                If Res <> "OK" Then
                    Return Res
                End If
            End If

            'Ecriture fichier
            Res = F_PreparationEcritureFichier(Cont, NomFichier)
            If Res <> "OK" Then
                Return Res
            End If

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function


End Module
