Module M02_Declarations
    Public ProblemeFTP As Boolean
    Public MemoPlanifier As Boolean

#Region "Ini ParamDivers"
    ' Structure pour les paramétres généraux regroupés dans la liste déroulante
    Structure StructParamDivers
        Dim LimiteAffichage As Integer
        Dim TimeOutRequete As Integer
        Dim InstanceMultiple As String
        Dim SeparateurDeChamps As String
        Dim SeparateurDecimal As String
        Dim Cryptage As String
        Dim VersionSage As Integer
    End Structure
    Friend TypParam As StructParamDivers

#End Region

#Region "Ini Ftp"

    Structure StructParamFtp
        Dim Site As String
        Dim Login As String
        Dim Pwd As String
        Dim NbEssaiMax As Integer
    End Structure

    ''' <summary>
    ''' Structures are value types, so assigning TypFtpDefaut to TypFtp copies the fields; editing
    ''' TypFtp afterwards leaves the defaults unchanged.
    ''' </summary>
    Friend TypFtpDefaut As StructParamFtp
    Friend TypFtp As StructParamFtp

#End Region

#Region "Export"

    Structure StructFichExport
        Dim NomFichier As String
        Dim ExtensionFichier As String
        Dim SeparateurDeChamps As String

        Dim NomFichierAvecDateHeure As String

        Dim NomCompletFichier As String
        Dim EnteteFichier As String
        Dim DerniereLigneFichier As String
        Dim CheminFichierLocal As String

        ' Filtres Codes tiers
        Dim Select_CodeTiers As String
        Dim Exclus_CodeTiers As String
        Dim Except_CodeTiers As String

        ' Filtres CodeFamille
        Dim Select_CodeFamille As String
        Dim Exclus_CodeFamille As String

        ' Filtres Références
        Dim Select_Reference As String
        Dim Exclus_Reference As String

        ' Filtres Document
        Dim Select_Document As String
        Dim Exclus_Document As String

        ' Fichiers log
        Dim HistoriqueTraitementsSQL As String          ' O/N
        Dim NbJoursHistoriqueSQLAGarder As Integer

        Dim NbJoursHistoriqueFichierAGarder As Integer

        Dim EnvoiFTP As String  ' O/N

        Dim Site As String
        Dim Login As String
        Dim Pwd As String
        Dim NbEssaiMax As Integer

        Dim PhaseTest As String ' O/N
    End Structure

    Friend TypFichExport As StructFichExport

#End Region

#Region "Import"
    Structure StructFichImport
        Dim NomFichier As String
        Dim ExtensionFichier As String
        Dim SeparateurDeChamps As String

        Dim NomFichierEnCours As String

        Dim EnteteFichier As String
        Dim DerniereLigneFichier As String
        Dim CheminFichierLocal As String

        ' Filtres Codes tiers
        Dim Select_CodeTiers As String
        Dim Exclus_CodeTiers As String
        Dim Except_CodeTiers As String

        ' Filtres CodeFamille
        Dim Select_CodeFamille As String
        Dim Exclus_CodeFamille As String

        ' Filtres Références
        Dim Select_Reference As String
        Dim Exclus_Reference As String

        ' Filtres Document
        Dim Select_Document As String
        Dim Exclus_Document As String

        Dim NomCompletFichier As String

        ''' <summary>
        ''' Declared as String; nothing in the type limits it to the three choices listed below.
        ''' </summary>
        Dim PrendreTousFichiers As String '" Prendre tous les fichiers " = Tous les fichiers présents dans le dossier sont importés;       = 0
        '" Prendre uniquement le fichier le plus récent "               = Uniquement le fichier le + récent;    = 1
        '" Prendre uniquement les fichiers selon filtre de l'Export "   = Uniquement les fichiers selon filtre = 2

        Dim HistoriqueTraitementsSQL As String          ' O/N
        Dim NbJoursHistoriqueSQLAGarder As Integer

        Dim NbJoursHistoriqueFichierAGarder As Integer

        Dim Site As String
        Dim Login As String
        Dim Pwd As String
        Dim NbEssaiMax As Integer

        Dim PhaseTest As String ' O/N
    End Structure
    Friend TypFichImport As StructFichImport

#End Region

    ' Déclaration de la clé de cryptage
    Public Const cstMasterKey As String = "CHANGE_ME_MASTER_KEY_32_CHARS_00"

    ''' <summary>
    ''' Until assigned, both times hold the Date default of midnight on 1 January 0001, not the
    ''' times shown in the comments.
    ''' </summary>
    Public TempsDebutTraitements As Date ' = " 08:20 "
    Public TempsFinTraitements As Date '= "23:20 "
    Public NbIncidentsTraitements As Long '= 0

    Public TitreOrigine As String
    Public TraitementEnCours As String
    Public NomTableSuivi As String

    ''' <summary>
    ''' No bounds are declared, so it is Nothing until sized.
    ''' </summary>
    Public TabTypeTraitements() As String

    ''<Summary>
    '' Déclaration des variables des codes Sage ( Code journal, Compte généraux, ...)
    ''</Summary>
    Structure StructInfosComptable
        Dim CodeJournal As String
        Dim CompteGeneral As String
        Dim CompteContrepartie As String
        ''' <summary>
        ''' Periode, DateEcriture and DateEcheance hold 1 January 0001 when a structure is used
        ''' without setting them.
        ''' </summary>
        Dim Periode As Date
        Dim JourEcriture As Integer
        Dim DateEcriture As Date
        Dim Piece As String
        Dim NumFacture As String
        Dim IntitulePiece As String
        Dim CompteTiers As String
        Dim DateEcheance As Date
        ''' <summary>
        ''' Double stores binary fractions, so amounts such as 0.10 are approximate; round before
        ''' comparing or displaying totals.
        ''' </summary>
        Dim Montant As Double
        Dim MontantContrepartie As Double
        ''' <summary>
        ''' An unset field is 0, which matches neither -1 nor 1. Multiplying an amount by it gives
        ''' the signed value: a credit of 150 becomes -150.
        ''' </summary>
        Dim SensEcriture As Integer		' ( -1 = Crédit, 1= Débit )
    End Structure

    ''' <summary>
    ''' One module-wide instance: every caller reads and writes the same fields, while copying it
    ''' into a local variable gives an independent copy.
    ''' </summary>
    Friend TypInfosComptable As StructInfosComptable
End Module
