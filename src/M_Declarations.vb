' Holds shared module-level state for scheduled runs and per-database backup settings, with no
' methods. The import makes the other declarations module's members usable here without
' qualification.
Imports SauveBaseSQL.M02_Declarations

Module M_Declarations
    Public PlanificationDemande As Integer

#Region "Modules de planification"

    Structure StrucPlanif
        Dim NomTraitement As String         '"V4+/V5+/V7+ SAGE DbMigration"
        Dim NomFichierExeComplet As String  '"C:\Program Files\SAGE\Sage Line 50 Compta\Scripts\VBS\SauveBaseSQL\SauveBaseSQL.exe"
        Dim TypeSauvegarde As String        '" Sauvegarde standard "
        Dim SuffixeNomFichier As String     '" "
        Dim Arguments As String             '" "
        Dim Horaire As String               '"14:03"
        Dim DatePlanif As String            '"22/11/2018"
        Dim Utilisateur As String           '"DOMAIN\Users"
        Dim MotDePasse As String            '" Ton mot de passe"

    End Structure

    ''' <summary>
    ''' Dynamic array that stays Nothing until it is sized with ReDim; each element describes one
    ''' scheduled run.
    ''' </summary>
    Friend TypPlanif() As StrucPlanif

#End Region

#Region "INI Longueur"
    Structure StrucParamSpecif
        Dim NomBase As String
        Dim EmplacementDonnees As String
        Dim EmplacementSauvegarde As String
        Dim Compression As String
    End Structure

    ''' <summary>
    ''' StrucParamSpecif is a value type, so assigning one of these fields to the other copies every
    ''' field rather than sharing them.
    ''' </summary>
    Friend TypSpecifIni As StrucParamSpecif
    Friend TypMemoIni As StrucParamSpecif

#End Region

#Region "Divers"

    Public Utilisateur As String            '"DOMAIN\Users"
    Public MotDePasse As String             ' Ton mot de passe"

    ' Pour la ListeDéroulante
    Public TabListeBase() As String

#End Region

End Module
