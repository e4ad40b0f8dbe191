' Builds the text of Windows batch files that back up SQL Server databases and hands it back
' through the ByRef Cont argument. There are two styles: an independent style that writes SET
' variables and sqlcmd BACKUP DATABASE / BACKUP LOG commands directly, and a linked style that
' writes a quoted executable path followed by semicolon-separated arguments. Pairs of functions
' cover periodic backups of every base in TabListeBase, a manual backup of one base, and a backup
' of master. Each function clears Cont first and returns "OK" on success, or whatever
' F_InterceptionErreurs yields for the caught exception, so callers must check that status before
' writing Cont to disk.
Option Strict Off
Option Explicit On

Imports System.IO.Directory

Module M_Fichiers_BAT_Independant
    ''' <summary>
    ''' Periodic independent script for every base in TabListeBase. Periode "Matin" gives INIT on
    ''' the data step and any other value gives NOINIT. TypeSauvegarde "Differentielle" adds
    ''' DIFFERENTIAL to the data step. The log step always appends with NOINIT. Because the data and
    ''' log steps of one base target the same FICHIER, a Matin run restarts that .bak file and later
    ''' runs append to it.
    ''' </summary>
    Public Function F_ContenuFichierSauveSQLPeriodiqueIndependant(ByVal NomDossierCourt As String, ByVal Periode As String, _
                                                                  ByVal TypeSauvegarde As String, _
                                                                  ByVal SuffixeNomFichier As String, _
                                                                  ByRef Cont As String) As String

        Dim Res As String = "OK"
        Dim NomMoteurSQL As String = ""
        Dim NumeroBase As String
        Dim ii As Integer

        Cont = ""
        Try

            ' The server name comes from the current connection's DataSource, whereas the manual
            ' and master variants take it as a parameter.
            NomMoteurSQL = ConnexSQL.DataSource

            'Information à mémoriser:
            Cont = Cont & "SET TRAITEMENT=" & SuffixeNomFichier & vbCrLf & vbCrLf
            Cont = Cont & "SET SERVEUR_SQL=" & NomMoteurSQL & vbCrLf
            Cont = Cont & "SET DOSSIER_SAUVEGARDE=" & NomDossierCourt & vbCrLf & vbCrLf
            For i = 0 To UBound(TabListeBase)
                ' The two-digit number keeps variable names aligned with the second loop: index 0
                ' gives NOM_BASE01 and index 11 gives NOM_BASE12.
                NumeroBase = Format(i + 1, "00")
                Cont = Cont & "SET NOM_BASE" & NumeroBase & "=" & TabListeBase(i) & vbCrLf
            Next
            Cont = Cont & vbCrLf

            ' The same index-to-number mapping must be reused here so that each command refers to
            ' a NOM_BASEnn variable declared by the first loop.
            For ii = 0 To UBound(TabListeBase)
                'Initialisation Fichier
                Cont = Cont & "rem --------------------------------------------------------------------------------------" & vbCrLf
                Cont = Cont & vbCrLf

                'Definition du fichier
                NumeroBase = Format(ii + 1, "00")
                ' This expands at run time to <dossier>\<base>_<suffix>.bak, so the
                ' SuffixeNomFichier value keeps the files of different runs apart.
                Cont = Cont & "SET FICHIER=%DOSSIER_SAUVEGARDE%\%NOM_BASE" & NumeroBase & "%_%TRAITEMENT%.bak" & vbCrLf
                Cont = Cont & vbCrLf

                Cont = Cont & "sqlcmd -S %SERVEUR_SQL% -Q """ & "BACKUP DATABASE %NOM_BASE" & NumeroBase & "% "
                Cont = Cont & "TO DISK = N'%FICHIER%' "
                If Periode = "Matin" Then
                    Cont = Cont & "WITH INIT, "
                Else
                    Cont = Cont & "WITH NOINIT, "
                End If
                If TypeSauvegarde = "Differentielle" Then
                    Cont = Cont & "DIFFERENTIAL, "
                End If
                Cont = Cont & "NAME = N'Sauvegarde Complete Donnees', "
                ' The doubled quote closes the -Q query string that was opened at the start of the
                ' sqlcmd line.
                Cont = Cont & "SKIP, NOREWIND, NOUNLOAD, STATS = 10"" " & vbCrLf

                'Etape Log
                Cont = Cont & "sqlcmd -S %SERVEUR_SQL% -Q """ & "BACKUP LOG %NOM_BASE" & NumeroBase & "% "
                Cont = Cont & "TO DISK = N'%FICHIER%' WITH NOINIT, "
                Cont = Cont & "NAME = N'Sauvegarde Complete Logs', "
                Cont = Cont & "SKIP, NOREWIND, NOUNLOAD, STATS = 10"" " & vbCrLf
                Cont = Cont & vbCrLf
            Next

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Linked periodic content writes one line per base, calling the executable with base ; COMP or
    ''' DIF ; suffix ; INIT or NOINIT. Matin gives a full backup that restarts the file, Jour a
    ''' differential that appends, and Soir a full backup that appends. Any other Periode writes
    ''' nothing for any base, which leaves Cont empty while the function still returns "OK".
    ''' </summary>
    Public Function F_ContenuFichierSauveSQLPeriodiqueLie(ByVal NomFichierExeComplet As String, ByVal Periode As String, _
                                                          ByVal SuffixeNomFichier As String, _
                                                          ByRef Cont As String) As String

        Dim Res As String = "OK"

        Cont = ""
        Try

            'Definition du fichier
            For i = 0 To UBound(TabListeBase)
                Select Case Periode
                    Case "Matin"
                        Cont = Cont & """" & NomFichierExeComplet & """ "
                        Cont = Cont & TabListeBase(i) & " ; COMP" & " ; " & SuffixeNomFichier & " ; INIT" & vbCrLf

                    Case "Jour"
                        Cont = Cont & """" & NomFichierExeComplet & """ "
                        Cont = Cont & TabListeBase(i) & " ; DIF" & " ; " & SuffixeNomFichier & " ; NOINIT" & vbCrLf

                    Case "Soir"
                        Cont = Cont & """" & NomFichierExeComplet & """ "
                        Cont = Cont & TabListeBase(i) & " ; COMP" & " ; " & SuffixeNomFichier & " ; NOINIT" & vbCrLf
                End Select
            Next

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    Public Function F_ContenuFichierSauveSQLManuelleIndependant(ByVal NomBase As String, ByVal NomDossierCourt As String, ByVal NomMoteurSQL As String, _
                                                                ByRef Cont As String) As String

        Dim Res As String = "OK"


        Cont = ""
        Try

            Cont = Cont & "SET SERVEUR_SQL=" & NomMoteurSQL & vbCrLf
            Cont = Cont & "SET DOSSIER_SAUVEGARDE=" & NomDossierCourt & vbCrLf & vbCrLf

            'Base
            Cont = Cont & "SET NOM_BASE=" & NomBase & vbCrLf
            Cont = Cont & vbCrLf

            Cont = Cont & "rem ;Ajout de la date au nom du fichier" & vbCrLf
            ' This takes 4 characters from offset 6, then 2 from offset 3, then 2 from offset 0 of
            ' %date%. With a day/month/year layout and a four-digit year, the result is year,
            ' month and day run together. The file name therefore changes daily and depends on the
            ' machine's date format.
            Cont = Cont & "SET DATETIME=%date:~6,4%%date:~3,2%%date:~0,2%" & vbCrLf
            Cont = Cont & vbCrLf

            'Nom complet du fichier
            Cont = Cont & "rem ;Nom complet du fichier" & vbCrLf
            Cont = Cont & "SET NOM_BACKUP=%NOM_BASE%" & vbCrLf
            Cont = Cont & "SET FICHIER=%DOSSIER_SAUVEGARDE%\%NOM_BACKUP%_%DATETIME%.bak" & vbCrLf
            Cont = Cont & vbCrLf

            Cont = Cont & "rem ;/* BACKUP TRANSACT-SQL */" & vbCrLf
            Cont = Cont & "sqlcmd -S %SERVEUR_SQL% -Q """ & "BACKUP DATABASE %NOM_BASE% "
            ' Unlike the periodic script, the data step always uses INIT, so running it again on
            ' the same day overwrites that day's file; the log step then appends to it.
            Cont = Cont & "TO DISK = N'%FICHIER%' WITH INIT, NAME = N'Sauvegarde Complete Donnees', "
            Cont = Cont & "SKIP, NOREWIND, NOUNLOAD, STATS = 10"" "
            Cont = Cont & vbCrLf

            Cont = Cont & "sqlcmd -S %SERVEUR_SQL% -Q """ & "BACKUP LOG %NOM_BASE% "
            Cont = Cont & "TO DISK = N'%FICHIER%' WITH NOINIT, NAME = N'Sauvegarde Complete Logs', "
            Cont = Cont & "SKIP, NOREWIND, NOUNLOAD, STATS = 10"" "

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Linked manual content is a single line, base ; COMP, with no suffix and no INIT/NOINIT
    ''' field.
    ''' </summary>
    Public Function F_ContenuFichierSauveSQLManuelleLie(ByVal NomBase As String, ByVal NomFichierExeComplet As String, _
                                                        ByRef Cont As String) As String

        Dim Res As String = "OK"

        Cont = ""
        Try

            'Definition du fichier
            Cont = """" & NomFichierExeComplet & """ "
            Cont = Cont & NomBase & " ; COMP"

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Backs up master only and has no log step; the target file is named from TRAITEMENT and is
    ''' restarted with INIT on every run.
    ''' </summary>
    Public Function F_ContenuFichierSauveSQLMasterIndependant(ByVal NomDossierCourt As String, ByVal NomMoteurSQL As String, ByVal SuffixeNomFichier As String, _
                                                              ByRef Cont As String) As String

        Dim Res As String = "OK"


        Cont = ""
        Try
            'Information à mémoriser:
            Cont = Cont & "SET TRAITEMENT=" & SuffixeNomFichier & vbCrLf & vbCrLf

            Cont = Cont & "SET SERVEUR_SQL=" & NomMoteurSQL & vbCrLf
            Cont = Cont & "SET DOSSIER_SAUVEGARDE=" & NomDossierCourt & vbCrLf & vbCrLf

            'Base
            Cont = Cont & "SET NOM_BASE=Master" & vbCrLf
            Cont = Cont & vbCrLf

            'Nom complet du fichier
            Cont = Cont & "rem ;Nom complet du fichier" & vbCrLf
            Cont = Cont & "SET NOM_BACKUP=%NOM_BASE%" & vbCrLf
            Cont = Cont & "SET FICHIER=%DOSSIER_SAUVEGARDE%\%NOM_BACKUP%_%TRAITEMENT%.bak" & vbCrLf
            Cont = Cont & vbCrLf

            Cont = Cont & "rem ;/* BACKUP TRANSACT-SQL */" & vbCrLf
            Cont = Cont & "sqlcmd -S %SERVEUR_SQL% -Q """ & "BACKUP DATABASE %NOM_BASE% "
            Cont = Cont & "TO DISK = N'%FICHIER%' WITH INIT, NAME = N'Sauvegarde Systeme', "
            Cont = Cont & "SKIP, NOREWIND, NOUNLOAD, STATS = 10"" "

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Linked form of the master backup: Master ; COMP ; suffix, with no INIT/NOINIT field.
    ''' </summary>
    Public Function F_ContenuFichierSauveSQLMasterLie(ByVal NomFichierExeComplet As String, ByVal SuffixeNomFichier As String, _
                                                      ByRef Cont As String) As String

        Dim Res As String = "OK"

        Cont = ""
        Try
            'Definition du fichier
            Cont = """" & NomFichierExeComplet & """ "
            Cont = Cont & "Master ; COMP" & " ; " & SuffixeNomFichier

            Return Res

        Catch ex As Exception
            Return F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

End Module
