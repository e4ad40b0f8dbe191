' Miscellaneous helpers for a batch program that reports progress on the main form, controls
' running instances through an SQL history table, and builds SQL filter clauses, dates, durations
' and display labels. Most functions return "OK" on success; on an exception they return the
' message produced by F_InterceptionErreurs, so callers must test the result before going on. The
' functions share module-wide state: NomTableSuivi, ConnexSQL, TypParam, TraitementEnCours,
' TempsDebutTraitements and FrmMenu. F_MemoNomTableSuivi must run before
' F_MemoTraitementEtSuppressionTraitementsAnterieurs, because the second one reads the table name
' that the first one sets.
Imports Ionic.Zip
Imports System.Diagnostics.Process
Imports System.Environment

Module M03_Divers

    ''' <summary>
    ''' Template for the module's return convention: "OK" on success, or the text from
    ''' F_InterceptionErreurs when an exception is caught.
    ''' </summary>
    Private Function F_Test() As String

        Dim RetourFct As String = "OK"

        Try

            If RetourFct <> "OK" Then
                Return RetourFct
            End If

            Return RetourFct

        Catch Ex As Exception

            Return F_InterceptionErreurs(Ex, "", "")

        End Try

    End Function

    ''' <summary>
    ''' Derives the history table name from the running executable's location and stores it in the
    ''' shared NomTableSuivi. It does not return the name.
    ''' </summary>
    Public Function F_MemoNomTableSuivi() As String

        Dim RetourFct As String = "OK"
        Dim NomExe As String

        Try

            NomExe = F_DecrypteNomFichierSeul(System.Reflection.Assembly.GetExecutingAssembly().Location)

            'Recherche du nom du programme
            NomExe = Left(NomExe, Len(NomExe) - 4)

            ' The Left call above drops the last four characters, so a name such as "Outil.exe"
            ' becomes "Outil" and the table becomes "T_Outil_Suivi". Every SQL history call in
            ' this module uses this value.
            NomTableSuivi = "T_" & NomExe & "_Suivi"

            Return RetourFct

        Catch Ex As Exception

            Return F_InterceptionErreurs(Ex, "", "")

        End Try

    End Function



    ''' <summary>
    ''' Runs at the start of a treatment. When history is enabled it purges old rows and records
    ''' this run. Unless several instances are allowed, it then kills earlier copies of the program.
    ''' The first failing step stops the sequence and returns its message.
    ''' </summary>
    Public Function F_MemoTraitementEtSuppressionTraitementsAnterieurs(ByVal HistoriqueTraitementsSQL As String, ByVal NbJoursHistoriqueAGarder As Integer) As String

        Dim RetourFct As String = "OK"
        Dim IdProcess As Integer

        Try

            ' The test is an exact, case-sensitive comparison with "OUI", so any other value, such
            ' as "oui" or "NON", skips both history steps.
            If HistoriqueTraitementsSQL = "OUI" Then

                'Suppression des lignes d'historisation ayant plus de X jours
                RetourFct = F_EffaceLignesTableHistorisation(ConnexSQL, NomTableSuivi, NbJoursHistoriqueAGarder)
                If RetourFct <> "OK" Then
                    Return RetourFct
                End If

                'Ajout d'une ligne sur la table Historisation contenant : nom traitement(NomExe), et Date et Heure debut traitement
                IdProcess = GetCurrentProcess.Id
                ' This process's own start row is written before the other instances are examined.
                ' TempsDebutTraitements must already hold the start time.
                RetourFct = F_MemoriseDebutTraitements(ConnexSQL, NomTableSuivi, TraitementEnCours, IdProcess, TempsDebutTraitements)
                If RetourFct <> "OK" Then
                    Return RetourFct
                End If

            End If

            'Suppression des traitements antérieurs
            If TypParam.InstanceMultiple = "NON" Then
                ' The history flag is passed on so that F_SuppressionProcessPrecedent can spare
                ' instances that the history table reports as busy.
                RetourFct = F_SuppressionProcessPrecedent(GetCurrentProcess.Id, HistoriqueTraitementsSQL)
                If RetourFct <> "OK" Then
                    Return RetourFct
                End If
            End If

            Return RetourFct

        Catch Ex As Exception

            Return F_InterceptionErreurs(Ex, "", "")

        End Try

    End Function


    ''' <summary>
    ''' Kills every other process that has the same process name as this one. With history enabled,
    ''' a process is killed only when F_TestTraitementManuelEnCours leaves IdTransfertEnCours False
    ''' for its id. If a history check fails, the function returns at once and later processes are
    ''' left running.
    ''' </summary>
    Private Function F_SuppressionProcessPrecedent(ByVal IdProcessCourant As Integer, Optional ByVal HistoriqueTraitementsSQL As String = "NON") As String

        Dim RetourFct As String = "OK"
        Dim IdTransfertEnCours As Boolean = False

        Dim ListProcess() As System.Diagnostics.Process
        Dim P As System.Diagnostics.Process
        Dim ProcessFerme As Boolean = False

        Try

            ' A count of 1 means only this process is running, so nothing is done and "OK" is
            ' returned.
            If (GetProcessesByName(GetCurrentProcess.ProcessName)).Length > 1 Then

                ListProcess = Process.GetProcessesByName(GetCurrentProcess.ProcessName)

                For Each P In ListProcess

                    ' The current process is identified by the id passed in, not by comparing
                    ' process objects.
                    If P.Id <> IdProcessCourant Then

                        If HistoriqueTraitementsSQL = "OUI" Then
                            'Test de l'Id du Process dans SuiviSauveBase afin de savoir si le traitement est en cours
                            RetourFct = F_TestTraitementManuelEnCours(ConnexSQL, NomTableSuivi, P.Id, IdTransfertEnCours)
                            If RetourFct <> "OK" Then
                                Return RetourFct
                            Else
                                ' IdTransfertEnCours is read after the call; a True value keeps
                                ' that process alive.
                                If Not IdTransfertEnCours Then
                                    P.Kill()
                                    ProcessFerme = True
                                End If
                            End If

                        Else
                            P.Kill()
                            ProcessFerme = True
                        End If

                    End If

                Next

                ' Ceci sert simplement à afficher dans le log, le nom du traitement dont on vient de fermer les process
                If ProcessFerme Then
                    ' A log line is written only when at least one process was killed.
                    Dim Msg As String = "Traitement en cours - " & TraitementEnCours & " - Fermeture des traitements antérieurs."
                    'Mise à jour du Log des erreurs avec les infos détaillées
                    S_GestionConfirmErreur(Msg, True, False)
                End If

            End If

            Return RetourFct

        Catch Ex As Exception

            Return F_InterceptionErreurs(Ex, "", "")

        End Try

    End Function


    ''' <summary>
    ''' Adapts a query to the configured version number. Below 16 the text is returned unchanged.
    ''' From 16 on, one table name and one column token are renamed, so "SELECT RE_NO FROM
    ''' F_REPRESENT" becomes "SELECT CO_NO FROM F_COLLABORATEUR".
    ''' </summary>
    Public Function F_ValideSynthaxeVersionSage(ByVal RequeteSQL As String) As String

        Dim RetourFct As String = ""
        Dim RequeteFinale As String

        RequeteFinale = RequeteSQL

        Try

            Select Case TypParam.VersionSage

                Case Is < 16
                    ' => Version inférieure à 16
                    RetourFct = RequeteFinale

                Case Is >= 16
                    '  => Version supérieure à 16
                    RequeteFinale = Replace(RequeteFinale, "F_REPRESENT", "F_COLLABORATEUR")
                    ' Replace here is a plain, case-sensitive substring replacement, so "RE_NO" is
                    ' changed wherever it occurs, including inside longer identifiers.
                    RequeteFinale = Replace(RequeteFinale, "RE_NO", "CO_NO")
                    RetourFct = RequeteFinale

            End Select

            Return RetourFct

        Catch Ex As Exception

            ' On failure the caller gets an empty string, not an error message, so an empty result
            ' has to be treated as an error.
            F_InterceptionErreurs(Ex, RetourFct, "")

            Return ""

        End Try

    End Function



    ''' <summary>
    ''' Appends the elapsed time since TempsDebutTraitements, in the short format, to the form's
    ''' original title TitreOrigine.
    ''' </summary>
    Public Sub S_EnCoursTitre()

        Try

            Dim TempsEcoule As String = F_TempsPasserLight(TempsDebutTraitements, Now)
            FrmMenu.Text = TitreOrigine & "      -      Temps passé : " & TempsEcoule

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

        End Try

    End Sub


    ''' <summary>
    ''' Shows progress in the status label. Indice is zero-based and Ensemble is the last index, so
    ''' both are shown plus one. The default of -99 means no counter, and an Ensemble of 0 means no
    ''' total.
    ''' </summary>
    Public Sub S_EnCoursLabel(ByVal Texte As String, Optional ByVal Indice As Long = -99, Optional ByVal Ensemble As Long = 0)

        Dim T As Double

        Try

            If Ensemble <> 0 Then
                ' For example, Indice 49 and Ensemble 199 give 50/200*100 = 25, so the label shows
                ' 50 / 200 and 25 %.
                T = Math.Round(CDbl(Indice + 1) / (Ensemble + 1) * 100, 2)
                FrmMenu.LblEnCours.Text = Texte & "   -   " & Format((Indice + 1), "# ###") & " / " & Format((Ensemble + 1), "# ###") & "   -   " & T & " %"
            Else
                ' When Ensemble is 0 but Indice is given, only the running count is shown, with no
                ' total or percentage.
                If Indice <> -99 Then
                    FrmMenu.LblEnCours.Text = Texte & "   -   " & Format((Indice + 1), "# ###")
                Else
                    FrmMenu.LblEnCours.Text = Texte
                End If
            End If

            FrmMenu.LblEnCours.Refresh()

            ' DoEvents lets the form repaint and handle input while a long loop keeps the UI
            ' thread busy.
            System.Windows.Forms.Application.DoEvents()

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' Adds a timestamped progress line at the top of the information box, so the newest entry
    ''' comes first. The counter and percentage rules match S_EnCoursLabel.
    ''' </summary>
    Public Sub S_EnCoursMenu(ByVal Texte As String, Optional ByVal Indice As Long = -99, Optional ByVal Ensemble As Long = 0)

        Dim T As Double

        Try

            If Ensemble <> 0 Then
                T = Math.Round(CDbl(Indice + 1) / (Ensemble + 1) * 100, 2)
                ' A nonzero LimiteAffichage caps the whole text at that many characters. Left
                ' keeps the start, so the oldest lines at the end are cut off first.
                If TypParam.LimiteAffichage <> 0 Then
                    FrmMenu.TxtInfo.Text = Left(Now & "   #   " & Texte & "   -   " & Format((Indice + 1), "# ###") & " / " & Format((Ensemble + 1), "# ###") & "   -   " & T & " %" & vbCrLf & FrmMenu.TxtInfo.Text, TypParam.LimiteAffichage)
                Else
                    If TypParam.LimiteAffichage <> 0 Then
                        FrmMenu.TxtInfo.Text = Left(Now & "   #   " & Texte & "   -   " & Format((Indice + 1), "# ###") & " / " & Format((Ensemble + 1), "# ###") & "   -   " & T & " %" & vbCrLf & FrmMenu.TxtInfo.Text, TypParam.LimiteAffichage)
                    Else
                        FrmMenu.TxtInfo.Text = Now & "   #   " & Texte & "   -   " & Format((Indice + 1), "# ###") & " / " & Format((Ensemble + 1), "# ###") & "   -   " & T & " %" & vbCrLf & FrmMenu.TxtInfo.Text
                    End If
                End If


            Else
                ' The three variants (total, counter only, text only) each add the line with or
                ' without the LimiteAffichage truncation.
                If Indice <> -99 Then
                    If TypParam.LimiteAffichage <> 0 Then
                        FrmMenu.TxtInfo.Text = Left(Now & "   #   " & Texte & "   -   " & Format((Indice + 1), "# ###") & vbCrLf & FrmMenu.TxtInfo.Text, TypParam.LimiteAffichage)
                    Else
                        FrmMenu.TxtInfo.Text = Now & "   #   " & Texte & "   -   " & Format((Indice + 1), "# ###") & vbCrLf & FrmMenu.TxtInfo.Text
                    End If
                Else
                    If TypParam.LimiteAffichage <> 0 Then
                        FrmMenu.TxtInfo.Text = Left(Now & "   #   " & Texte & vbCrLf & FrmMenu.TxtInfo.Text, TypParam.LimiteAffichage)
                    Else
                        FrmMenu.TxtInfo.Text = Now & "   #   " & Texte & vbCrLf & FrmMenu.TxtInfo.Text
                    End If
                End If
            End If

            ' Only the form is refreshed here. Unlike S_EnCoursLabel, pending messages are not
            ' pumped.
            FrmMenu.Refresh()

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

        End Try

    End Sub


    ''' <summary>
    ''' Appends an OR group of equality tests built from a semicolon-separated list. Text fields get
    ''' quoted values with embedded quotes doubled. An empty first item leaves the SQL unchanged.
    ''' </summary>
    Public Function F_FiltreSelection(ByVal SQL As String, ByVal Filtre As String, ByVal NomChamp As String, ByVal TypeChamp As String) As String

        Dim TableauFiltre() As String
        Dim i As Integer
        Dim Delimiteur As String
        Dim PositionWhere As Integer = 0

        Try

            TableauFiltre = Split(Filtre, ";")

            ' Only the first item is checked for blankness; a later blank item still produces a
            ' comparison with an empty value.
            If Trim(TableauFiltre(0)) <> "" Then
                If Right(SQL, 1) <> "" Then
                    SQL = SQL & " "
                End If

                ' Any occurrence of WHERE, in any letter case, decides whether the group is joined
                ' with AND or starts a new WHERE clause.
                PositionWhere = InStr(SQL, "WHERE", CompareMethod.Text)
                If PositionWhere = 0 Then
                    SQL = SQL & "WHERE ( "
                Else
                    SQL = SQL & "AND ( "
                End If

                If UCase(TypeChamp) = "TEXTE" Then
                    Delimiteur = "'"
                Else
                    Delimiteur = ""
                End If

                For i = 0 To UBound(TableauFiltre)
                    SQL = SQL & NomChamp & " = " & Delimiteur & Replace(Trim(TableauFiltre(i)), "'", "''") & Delimiteur & " OR "
                Next i

                ' This strips the trailing "OR ". For example, "SELECT * FROM T" with filter "A;B"
                ' on text field X gives "SELECT * FROM T WHERE ( X = 'A' OR X = 'B' ) ".
                SQL = Left(SQL, Len(SQL) - 3)

                SQL = SQL & ") "

            End If

            Return SQL

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, SQL, "")

            Return ""

        End Try

    End Function


    ''' <summary>
    ''' Appends one inequality test per item of a semicolon-separated list, joined with AND, using
    ''' the same quoting and WHERE detection as F_FiltreSelection.
    ''' </summary>
    Public Function F_FiltreExclusion(ByVal SQL As String, ByVal Filtre As String, ByVal NomChamp As String, ByVal TypeChamp As String) As String

        Dim TableauFiltre() As String
        Dim i As Integer
        Dim Delimiteur As String
        Dim PositionWhere As Integer = 0

        Try

            TableauFiltre = Split(Filtre, ";")

            If Trim(TableauFiltre(0)) <> "" Then

                If Right(SQL, 1) <> "" Then
                    SQL = SQL & " "
                End If

                PositionWhere = InStr(SQL, "WHERE", CompareMethod.Text)

                If UCase(TypeChamp) = "TEXTE" Then
                    Delimiteur = "'"
                Else
                    Delimiteur = ""
                End If

                For i = 0 To UBound(TableauFiltre)

                    ' Only the first item may open the clause. For example, "SELECT * FROM T" with
                    ' "A;B" on text field X gives "... WHERE X <> 'A' AND X <> 'B' ".
                    If PositionWhere = 0 And i = 0 Then
                        SQL = SQL & "WHERE " & NomChamp & " <> " & Delimiteur & Replace(Trim(TableauFiltre(i)), "'", "''") & Delimiteur & " "
                    Else
                        SQL = SQL & "AND " & NomChamp & " <> " & Delimiteur & Replace(Trim(TableauFiltre(i)), "'", "''") & Delimiteur & " "
                    End If

                Next i

            End If

            Return SQL

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, SQL, "")

            Return ""

        End Try

    End Function


    ''' <summary>
    ''' Returns the command-line text after the program name, split on semicolons. An empty command
    ''' line yields an array holding one empty string.
    ''' </summary>
    Public Function F_LectureArguments() As String()

        Try

            Dim Args As String
            Dim Separator As String
            Dim Strings() As String

            Separator = ";" ' Set the character(s) used for splitting.
            Args = Command()
            Strings = Args.Split(Separator.ToCharArray)

            Return Strings

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Detects the decimal separator of the current culture by formatting 0.5. It falls back to "."
    ''' on error.
    ''' </summary>
    Public Function F_TestRegional() As String

        Dim NumDec As String

        Try

            If Format(0.5, "") = "0,5" Then
                NumDec = "," 'France
            Else
                NumDec = "." 'USA
            End If

            Return NumDec

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return "."

        End Try

    End Function

    ''' <summary>
    ''' Turns a date string into an SQL date literal, or into NULL for the 1900 sentinel that
    ''' F_CompenseDate produces. Parsing follows the current culture. On a parse failure it returns
    ''' "".
    ''' </summary>
    Public Function F_FormatDateSage(ByVal ChaineDate As String) As String

        Dim RetourFct As String

        Try

            If CDate(ChaineDate) = CDate("#1/1/1900#") Then
                RetourFct = "NULL"
            Else
                ' The result includes its own surrounding quotes, so it can be concatenated
                ' directly into a query.
                RetourFct = "'{d " & Format(CDate(ChaineDate), "yyyy-MM-dd") & "}'"
            End If

            Return RetourFct

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return ""

        End Try

    End Function


    ''' <summary>
    ''' Builds a readable duration from the days, hours, minutes and seconds of the difference, with
    ''' singular or plural words. Milliseconds are ignored, so a result of 1 day 2 hours and 5
    ''' seconds reads "1 Jour 2 Heures 5 Secondes " with a trailing space.
    ''' </summary>
    Public Function F_TempsPasser(ByVal TempsDebut As Date, ByVal TempsFin As Date) As String

        Dim RetourFct As String

        Try

            Dim ts As TimeSpan = TempsFin - TempsDebut

            Dim intJours As Integer = ts.Days
            Dim intHrs As Integer = ts.Hours
            Dim intMinutes As Integer = ts.Minutes
            Dim intSecondes As Integer = ts.Seconds

            RetourFct = ""

            If intJours <> 0 Then
                If intJours = 1 Then
                    RetourFct = RetourFct & intJours & " Jour "
                Else
                    RetourFct = RetourFct & intJours & " Jours "
                End If
            End If

            If intHrs <> 0 Then
                If intHrs = 1 Then
                    RetourFct = RetourFct & intHrs & " Heure "
                Else
                    RetourFct = RetourFct & intHrs & " Heures "
                End If
            End If

            If intMinutes <> 0 Then
                If intMinutes = 1 Then
                    RetourFct = RetourFct & intMinutes & " Minute "
                Else
                    RetourFct = RetourFct & intMinutes & " Minutes "
                End If
            End If

            If intSecondes <> 0 Then
                If intSecondes = 1 Then
                    RetourFct = RetourFct & intSecondes & " Seconde "
                Else
                    RetourFct = RetourFct & intSecondes & " Secondes "
                End If
            End If

            ' The string stays empty only when all four components are zero, meaning the
            ' difference is under one second.
            If RetourFct = "" Then
                RetourFct = "Moins d'une seconde"
            End If

            Return RetourFct

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Shorter form of F_TempsPasser, used for the window title. For example, 1 hour 5 minutes 3
    ''' seconds gives "1 H 5 Min 3 Sec". Only hours have a distinct plural form.
    ''' </summary>
    Public Function F_TempsPasserLight(ByVal TempsDebut As Date, ByVal TempsFin As Date) As String

        Dim RetourFct As String

        Try

            Dim ts As TimeSpan = TempsFin - TempsDebut

            Dim intJours As Integer = ts.Days
            Dim intHrs As Integer = ts.Hours
            Dim intMinutes As Integer = ts.Minutes
            Dim intSecondes As Integer = ts.Seconds

            RetourFct = ""

            If intJours <> 0 Then
                RetourFct = RetourFct & intJours & " J "
            End If

            If intHrs <> 0 Then
                If intHrs = 1 Then
                    RetourFct = RetourFct & intHrs & " H "
                Else
                    RetourFct = RetourFct & intHrs & " Hrs "
                End If
            End If

            If intMinutes <> 0 Then
                RetourFct = RetourFct & intMinutes & " Min "
            End If

            If intSecondes <> 0 Then
                RetourFct = RetourFct & intSecondes & " Sec"
            End If

            If RetourFct = "" Then
                RetourFct = "Moins d'une seconde"
            End If

            Return RetourFct

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Maps the default (minimum) date to the 1900 sentinel and returns any other date unchanged,
    ''' so that F_FormatDateSage can later emit NULL for it.
    ''' </summary>
    Public Function F_CompenseDate(ByVal DateATester As Date) As Date

        Try

            ' The comparison and the returned value go through implicit string-to-date conversion,
            ' which depends on the current culture.
            If DateATester = "01/01/0001" Then
                Return "01/01/1900"
            Else
                Return DateATester
            End If

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return "01/01/1900"

        End Try

    End Function

    ''' <summary>
    ''' Checks an article reference. It must be 1 to 18 characters long, and every character must be
    ''' an uppercase letter, a digit or one of / - % + $ . _. The function returns "OK" or a message
    ''' naming the first rejected character.
    ''' </summary>
    Public Function F_ValidationRefsage(ByVal AR_REF As String) As String

        Dim RetourFct As String = "OK"

        Dim Caractere As String
        Dim valeurAsc As Integer
        Dim LgrReference As Integer
        Dim j As Integer
        Dim AutorisationCar As Boolean

        Try

            LgrReference = Len(AR_REF)

            If LgrReference > 18 Then
                Return "La référence doit faire 18 caractères au maximum !"
            End If

            If LgrReference = 0 Then
                Return "La référence ne peut pas être vide !"
            End If

            ' The length checks run first, so an empty or overlong reference never reaches the
            ' character loop.
            For j = 1 To LgrReference Step 1

                Caractere = Mid(AR_REF, j, 1)
                valeurAsc = Asc(Caractere)

                Select Case valeurAsc

                    Case 65 To 90
                        'Majuscules acceptées
                        AutorisationCar = True

                    Case 48 To 57
                        'Chiffres 0 à 9 acceptés
                        AutorisationCar = True

                    Case 47
                        '"/" accepté
                        AutorisationCar = True

                    Case 45
                        '"-" accepté
                        AutorisationCar = True

                    Case 37
                        '"%" accepté
                        AutorisationCar = True

                    Case 43
                        '"+" accepté
                        AutorisationCar = True

                    Case 36
                        '"$" accepté
                        AutorisationCar = True

                    Case 46
                        '"." accepté
                        AutorisationCar = True

                    Case 95
                        '"_" accepté
                        AutorisationCar = True

                    ' Lowercase letters, spaces and accented characters all land here. For
                    ' example, "AB-12x" stops at "x".
                    Case Else
                        AutorisationCar = False
                        RetourFct = "Le caractère < " & Caractere & " > est interdit !"

                        Exit For

                End Select

            Next

            Return RetourFct

        Catch Ex As Exception

            ' The reference is added to the message so that the logged error shows which value
            ' failed.
            Dim Msg As String = "Problême Référence : " & AR_REF
            Return F_InterceptionErreurs(Ex, "", Msg)

        End Try

    End Function

    ''' <summary>
    ''' Returns True when the text contains at least one "@".
    ''' </summary>
    Public Function F_RechercheArobase(ByVal Chaine As String) As Boolean

        Dim Valeur As Integer = 0

        Try

            Valeur = InStr(Chaine, "@", CompareMethod.Text)

            If Valeur = 0 Then
                Return False
            Else
                Return True
            End If

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Always returns "OK" unless an exception occurs. Validity is reported through the ByRef
    ''' argument, which is replaced by "PasBon" when it has no "@" or more than one; otherwise it is
    ''' trimmed.
    ''' </summary>
    Public Function F_ValideMail(ByRef AdresseEMail As String) As String

        Dim RetourFct As String = "OK"
        Dim pos As Integer

        Try

            pos = InStr(AdresseEMail, "@")
            If pos = 0 Then
                AdresseEMail = "PasBon"
                Return RetourFct
            End If

            ' The second search starts just after the first "@", so for "a@b@c" it finds the
            ' second one and marks the address as rejected.
            pos = InStr(pos + 1, AdresseEMail, "@")
            If pos <> 0 Then
                AdresseEMail = "PasBon"
                Return RetourFct
            End If

            ' Trimming happens only after the "@" checks, so surrounding spaces do not affect
            ' them.
            AdresseEMail = Trim(AdresseEMail)

            Return RetourFct

        Catch Ex As Exception

            Return F_InterceptionErreurs(Ex, "", "")

        End Try

    End Function

    ''' <summary>
    ''' Builds a payment-terms label from a delay, a condition code, up to six day-of-month values
    ''' and a payment mode. It returns "" when no mode is given.
    ''' </summary>
    Public Function F_ConstructionLibelleReglement(ByVal Jour_Reglement As Integer,
                                                    ByVal Condition_Reglement_C14 As String,
                                                    ByVal RT_JourTb01 As Integer,
                                                    ByVal RT_JourTb02 As Integer,
                                                    ByVal RT_JourTb03 As Integer,
                                                    ByVal RT_JourTb04 As Integer,
                                                    ByVal RT_JourTb05 As Integer,
                                                    ByVal RT_JourTb06 As Integer,
                                                    ByVal Mode_Reglement_C35 As String) As String

        Dim LibelleReglement As String = ""

        Try

            If Mode_Reglement_C35 = "" Then
                Return ""
            End If

            LibelleReglement = "Paiement"

            If Jour_Reglement <> 0 Then
                LibelleReglement = LibelleReglement & " à " & Jour_Reglement & " jours"
            End If

            ' Codes other than "0", "1" and "2" add no condition text.
            Select Case Condition_Reglement_C14

                Case "0"
                    LibelleReglement = LibelleReglement & " net"

                Case "1"
                    LibelleReglement = LibelleReglement & " fin mois civil"

                Case "2"
                    LibelleReglement = LibelleReglement & " fin mois"

            End Select

            ' " le " is added only with the first day value. If the first is 0 and a later one is
            ' not, the label continues with ", " directly.
            If RT_JourTb01 <> 0 Then
                LibelleReglement = LibelleReglement & " le " & RT_JourTb01
            End If

            If RT_JourTb02 <> 0 Then
                LibelleReglement = LibelleReglement & ", " & RT_JourTb02
            End If

            If RT_JourTb03 <> 0 Then
                LibelleReglement = LibelleReglement & ", " & RT_JourTb03
            End If

            If RT_JourTb04 <> 0 Then
                LibelleReglement = LibelleReglement & ", " & RT_JourTb04
            End If

            If RT_JourTb05 <> 0 Then
                LibelleReglement = LibelleReglement & ", " & RT_JourTb05
            End If

            If RT_JourTb06 <> 0 Then
                LibelleReglement = LibelleReglement & ", " & RT_JourTb06
            End If

            ' For example, 30 days, code "2", days 10 and 25, and mode "Virement" give "Paiement à
            ' 30 jours fin mois le 10, 25 par Virement".
            LibelleReglement = LibelleReglement & " par " & Mode_Reglement_C35

            Return LibelleReglement

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return ""

        End Try

    End Function


    ''' <summary>
    ''' An empty or Nothing code defaults to "FR"; otherwise the first two characters of the trimmed
    ''' code are returned. A code made only of spaces yields "".
    ''' </summary>
    Public Function F_RechercheCodePays(ByVal CodePays As String) As String

        Dim CodeISO As String = ""

        Try

            If CodePays = "" Then
                CodeISO = "FR"
            Else
                CodeISO = Left(Trim(CodePays), 2)
            End If

            Return CodeISO

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Same rule as F_RechercheCodePays: empty gives "FR", otherwise the first two characters of
    ''' the trimmed value.
    ''' </summary>
    Public Function F_RechercheCodeLangue(ByVal CodeLangue As String) As String

        Dim CodeISO As String = ""

        Try

            If CodeLangue = "" Then
                CodeISO = "FR"
            Else
                CodeISO = Left(Trim(CodeLangue), 2)
            End If

            Return CodeISO

        Catch Ex As Exception

            Call F_InterceptionErreurs(Ex, "", "")

            Return ""

        End Try

    End Function

End Module
