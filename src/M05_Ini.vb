''' <summary>
''' Loads settings from the program's INI file into shared structures: the general parameters plus
''' default FTP settings, one section's export or import settings, or a single arbitrary key. Each
''' routine opens the file through F_EmplacementNomCompletFichier("Ini") and INIReader, gives every
''' absent key a default, and upper-cases flag-style values so callers can compare them with
''' upper-case words. The export and import readers both reset TypFichImport and TypFichExport
''' first. A separator given in their section replaces the general one in TypParam, so they must run
''' after S_LectureParamIni or it is overwritten. Errors are reported through F_InterceptionErreurs.
''' </summary>
Module M05_Ini

    ''' <summary>
    ''' Fills TypParam and TypFtpDefaut. Keys missing from ParamDivers fall back to 16384, 120,
    ''' "OUI", ";", "." and "AES256". This must run before any export or import reader, because
    ''' those may replace TypParam.SeparateurDeChamps afterwards.
    ''' </summary>
    Public Sub S_LectureParamIni()
        '-------------------------------------------------------------------
        ' Lecture des paramètres INI sur la gestion des classes
        '-------------------------------------------------------------------
        Try

            Dim FichIni As String = F_EmplacementNomCompletFichier("Ini")
            Dim MyIni As New INIReader(FichIni)

            With TypParam
                .LimiteAffichage = MyIni.ReadInteger("ParamDivers", "LimiteAffichage", 16384)
                .TimeOutRequete = MyIni.ReadInteger("ParamDivers", "TimeOutRequete", 120)
                ' Upper-cased so that "oui" in the INI still matches "OUI".
                .InstanceMultiple = UCase(MyIni.ReadString("ParamDivers", "InstanceMultiple", "OUI"))
                .SeparateurDeChamps = MyIni.ReadString("ParamDivers", "SeparateurDeChamps", ";")
                .SeparateurDecimal = MyIni.ReadString("ParamDivers", "SeparateurDecimal", ".")
                .Cryptage = MyIni.ReadString("ParamDivers", "Cryptage", "AES256")
                ' 10/03/2016
                .VersionSage = MyIni.ReadInteger("ParamDivers", "VersionSage", 0)
            End With

            ' Param FTP par défaut
            With TypFtpDefaut
                .Site = MyIni.ReadString("FTP", "Site", "")
                .Login = MyIni.ReadString("FTP", "Login", "")
                .Pwd = MyIni.ReadString("FTP", "Pwd", "")
                ' The FTP section has no separator or flag keys, so nothing here is upper-cased
                ' except by the reader's caller.
                .NbEssaiMax = MyIni.ReadInteger("FTP", "NbEssaiMax", 1)
            End With

        Catch ex As Exception
            F_InterceptionErreurs(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Resets both the import and export structures. This way a file name left from an earlier
    ''' import no longer appears in messages built by F_InterceptionErreurs.
    ''' </summary>
    Public Sub S_LectureParamIniExport(ByVal NomClePrincipale As String)
        '-------------------------------------------------------------------
        ' Lecture des paramètres INI pour les imports / exports
        '-------------------------------------------------------------------
        Try
            ' RAZ des Struct de param
            TypFichImport = New StructFichImport
            TypFichExport = New StructFichExport

            Dim FichIni As String = F_EmplacementNomCompletFichier("Ini")
            Dim MyIni As New INIReader(FichIni)

            ' Param export spécifique (nécessite ParamDivers)
            With TypFichExport
                ' 03/09/2019
                .NomFichier = MyIni.ReadString(NomClePrincipale, "NomFichier", "")
                ' 31/03/2020 on prend plutôt l'extension précisée en dur dans l'ini
                .ExtensionFichier = MyIni.ReadString(NomClePrincipale, "ExtensionFichier", "CSV")
                ' An empty value means keep the general separator; the check after the With block
                ' applies this rule.
                .SeparateurDeChamps = MyIni.ReadString(NomClePrincipale, "SeparateurDeChamps", "")
                ' Flag-style keys are upper-cased, so callers compare them with upper-case words
                ' only.
                .NomFichierAvecDateHeure = UCase(MyIni.ReadString(NomClePrincipale, "NomFichierAvecDateHeure", ""))
                .EnteteFichier = UCase(MyIni.ReadString(NomClePrincipale, "EnteteFichier", ""))
                ' Trimmed, unlike the import reader, which keeps surrounding spaces in this value.
                .DerniereLigneFichier = Trim(MyIni.ReadString(NomClePrincipale, "DerniereLigneFichier", ""))
                .CheminFichierLocal = MyIni.ReadString(NomClePrincipale, "CheminFichierLocal", "")

                ' Sélection / exclusion
                .Select_CodeTiers = UCase(MyIni.ReadString(NomClePrincipale, "Select_CodeTiers", ""))
                .Exclus_CodeTiers = UCase(MyIni.ReadString(NomClePrincipale, "Exclus_CodeTiers", ""))
                .Except_CodeTiers = UCase(MyIni.ReadString(NomClePrincipale, "Except_CodeTiers", ""))
                .Select_CodeFamille = UCase(MyIni.ReadString(NomClePrincipale, "Select_CodeFamille", ""))
                .Exclus_CodeFamille = UCase(MyIni.ReadString(NomClePrincipale, "Exclus_CodeFamille", ""))

                ' 30/08/2019
                .Select_Reference = UCase(MyIni.ReadString(NomClePrincipale, "Select_Reference", ""))
                .Exclus_Reference = UCase(MyIni.ReadString(NomClePrincipale, "Exclus_Reference", ""))

                ' 27/02/2020
                .Select_Document = UCase(MyIni.ReadString(NomClePrincipale, "Select_Document", ""))
                .Exclus_Document = UCase(MyIni.ReadString(NomClePrincipale, "Exclus_Document", ""))


                ' Defaults to "NON". The two retention counts that follow default to 730 and 14.
                .HistoriqueTraitementsSQL = UCase(MyIni.ReadString(NomClePrincipale, "HistoriqueTraitementsSQL", "NON"))
                .NbJoursHistoriqueSQLAGarder = MyIni.ReadInteger(NomClePrincipale, "NbJoursHistoriqueSQLAGarder", 730)
                .NbJoursHistoriqueFichierAGarder = MyIni.ReadInteger(NomClePrincipale, "NbJoursHistoriqueFichierAGarder", 14)

                ' Gestion FTP
                .EnvoiFTP = UCase(MyIni.ReadString(NomClePrincipale, "EnvoiFTP", ""))
                .Site = MyIni.ReadString(NomClePrincipale, "Site", "")
                .Login = MyIni.ReadString(NomClePrincipale, "Login", "")
                .Pwd = MyIni.ReadString(NomClePrincipale, "Pwd", "")
                .NbEssaiMax = MyIni.ReadInteger(NomClePrincipale, "NbEssaiMax", 1)

                ' Gestion des phases de test
                .PhaseTest = UCase(MyIni.ReadString(NomClePrincipale, "PhaseTest", ""))
            End With

            ' The section's separator stays in the shared TypParam until S_LectureParamIni reads
            ' the INI again, so later code uses it too.
            If TypFichExport.SeparateurDeChamps <> "" Then
                TypParam.SeparateurDeChamps = TypFichExport.SeparateurDeChamps
            End If

        Catch ex As Exception
            F_InterceptionErreurs(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same reset and separator rules as the export reader, but fills TypFichImport and
    ''' adds PrendreTousFichiers. This section has no EnvoiFTP key.
    ''' </summary>
    Public Sub S_LectureParamIniImport(ByVal NomClePrincipale As String)
        '-------------------------------------------------------------------
        ' Lecture des paramètres INI pour les imports / exports
        '-------------------------------------------------------------------
        Try

            ' RAZ des Struct de param
            TypFichImport = New StructFichImport
            TypFichExport = New StructFichExport

            Dim FichIni As String = F_EmplacementNomCompletFichier("Ini")
            Dim MyIni As New INIReader(FichIni)

            ' Param import spécifique
            With TypFichImport
                .NomFichier = MyIni.ReadString(NomClePrincipale, "NomFichier", "")
                ' Upper-cased here, so an INI value "csv" yields "CSV"; the export reader keeps
                ' the case as written.
                .ExtensionFichier = UCase(MyIni.ReadString(NomClePrincipale, "ExtensionFichier", "CSV"))   ' Import, Normalement OBLIGATOIRE
                .SeparateurDeChamps = MyIni.ReadString(NomClePrincipale, "SeparateurDeChamps", "")
                .EnteteFichier = UCase(MyIni.ReadString(NomClePrincipale, "EnteteFichier", ""))
                ' Not trimmed, so spaces around the value remain part of it.
                .DerniereLigneFichier = MyIni.ReadString(NomClePrincipale, "DerniereLigneFichier", "")
                .CheminFichierLocal = MyIni.ReadString(NomClePrincipale, "CheminFichierLocal", "")

                ' Sélection / exclusion
                .Select_CodeTiers = UCase(MyIni.ReadString(NomClePrincipale, "Select_CodeTiers", ""))
                .Exclus_CodeTiers = UCase(MyIni.ReadString(NomClePrincipale, "Exclus_CodeTiers", ""))
                .Except_CodeTiers = UCase(MyIni.ReadString(NomClePrincipale, "Except_CodeTiers", ""))
                .Select_CodeFamille = UCase(MyIni.ReadString(NomClePrincipale, "Select_CodeFamille", ""))
                .Exclus_CodeFamille = UCase(MyIni.ReadString(NomClePrincipale, "Exclus_CodeFamille", ""))

                ' 30/08/2019
                .Select_Reference = UCase(MyIni.ReadString(NomClePrincipale, "Select_Reference", ""))
                .Exclus_Reference = UCase(MyIni.ReadString(NomClePrincipale, "Exclus_Reference", ""))

                ' 27/02/2020
                .Select_Document = UCase(MyIni.ReadString(NomClePrincipale, "Select_Document", ""))
                .Exclus_Document = UCase(MyIni.ReadString(NomClePrincipale, "Exclus_Document", ""))


                .PrendreTousFichiers = UCase(MyIni.ReadString(NomClePrincipale, "PrendreTousFichiers", ""))
                .HistoriqueTraitementsSQL = UCase(MyIni.ReadString(NomClePrincipale, "HistoriqueTraitementsSQL", "NON"))
                .NbJoursHistoriqueSQLAGarder = MyIni.ReadInteger(NomClePrincipale, "NbJoursHistoriqueSQLAGarder", 730)
                .NbJoursHistoriqueFichierAGarder = MyIni.ReadInteger(NomClePrincipale, "NbJoursHistoriqueFichierAGarder", 14)

                ' Gestion FTP
                .Site = MyIni.ReadString(NomClePrincipale, "Site", "")
                .Login = MyIni.ReadString(NomClePrincipale, "Login", "")
                .Pwd = MyIni.ReadString(NomClePrincipale, "Pwd", "")
                .NbEssaiMax = MyIni.ReadInteger(NomClePrincipale, "NbEssaiMax", 1)

                ' Gestion des phases de test
                .PhaseTest = UCase(MyIni.ReadString(NomClePrincipale, "PhaseTest", ""))
            End With

            ' This override lasts for the rest of the run unless S_LectureParamIni is called
            ' again.
            If TypFichImport.SeparateurDeChamps <> "" Then
                TypParam.SeparateurDeChamps = TypFichImport.SeparateurDeChamps
            End If

        Catch ex As Exception
            F_InterceptionErreurs(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Returns one key's raw value through ChaineRetour, neither upper-cased nor trimmed.
    ''' ChaineRetour is cleared before the Try, so an absent key and a read failure both leave an
    ''' empty string.
    ''' </summary>
    Public Sub S_LectureParamIniSpecif(ByVal Section As String, ByVal Clef As String, ByRef ChaineRetour As String)
        '-------------------------------------------------------------------
        ' Lecture d'un paramètre de Section  Clef  quelconque
        '-------------------------------------------------------------------
        ChaineRetour = ""
        Try

            Dim FichIni As String = F_EmplacementNomCompletFichier("Ini")
            Dim MyIni As New INIReader(FichIni)

            ChaineRetour = MyIni.ReadString(Section, Clef, "")

        Catch ex As Exception
            F_InterceptionErreurs(ex)
        End Try
    End Sub


End Module
