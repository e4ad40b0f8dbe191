Module M_TVA
    ''' <summary>
    ''' Returns "OK" or an error message, and the rate goes out through TauxTVA. An item with no VAT
    ''' code for this category, domain and rate number gives rate 0 and "OK", so a zero rate does
    ''' not by itself mean an error.
    ''' </summary>
    Function F_RechercheTauxTVA(ByVal ConnexODBC As Odbc.OdbcConnection, _
                                           ByVal RefArticle As String, _
                                           ByVal CategorieComptable As Integer, ByVal Domaine As Integer, ByRef TauxTVA As Double, _
                                           Optional ByVal NumOrdreTVA As Integer = 1) As String
        '____________________________________________________________________________________________________
        '
        '   Libellé     :   Fonction de recherche du taux de TVA d'un article par sa 
        '                   catégorie comptable
        '
        '   Remarques   :   Type de ligne :
        '                   Type: 
        '                   0   -   Ligne de compte général seul normal
        '                   1   -   Ligne de montant de la comptabilité analytique
        '                   2   -   Ligne de compte général porteur d'analytique
        '                   Catégorie comptable:
        '                   0   -   Compte associé au client (débiteurs)
        '                   1   -   Compte associé au client (créditeurs)
        '                   2   -   Compte associé au fournisseur (débiteurs)
        '                   3   -   Compte associé au fournisseur (créditeurs)
        '                   TVA:
        '                   1   -   Taux de TVA 1
        '                   2   -   Taux de TVA 2
        '                   3   -   Taux de TVA 3
        '                   Domaine d'application :
        '                   0   -   Comptabilité
        '                   1   -   Commerciale
        '
        '   Paramètres  :
        '
        '   ConnexODBC          (R/-) (Odbc.OdbcConnexion) Connexion au module de connexion ODBC Sage
        '   RefArticle          (R/-) (Sring) Code de référence de l'article
        '   CategorieComptable  (R/W) (Integer) Catégorie comptable
        '   Domaine             (R/W) (Integer) Type de domaine :
        '   TauxTVA             (-/W) (Double) Pourentage de TVA
        '   NumOrdreTVA         (R/W) (Integer) Indique le taux de TVA recherché :
        '                           Valeurs possibles :
        '                           1   -   Taux de TVA 1
        '                           2   -   Taux de TVA 2
        '                           3   -   Taux de TVA 3
        '
        '   Retour      :   "OK" si le traitement s'est effectué sans erreur
        '               :   Message d'erreur en cas de problème
        '
        '   Modifications   :   
        '                       10.01.2012  -   Ajout des conditions sur le domaine 
        '                                       (module commercial ou compta) 
        '____________________________________________________________________________________________________

        '---------------------------------------------------------------
        '   Déclarations des variables
        '---------------------------------------------------------------

        'Variables de fonctionnement
        Dim ResultatFonction As String = "OK"
        Dim CodeTVA As String = ""

        '---------------------------------------------------------------
        '   Début du code exécutable
        '---------------------------------------------------------------
        TauxTVA = 0

        ' TauxTVA is zeroed before the Try, so every early exit and every caught error leaves it
        ' at 0 for the caller.
        Try

            '   Construction de la requête de recherche du code TVA
            ResultatFonction = F_RechercheCodeTVA(ConnexODBC, RefArticle, CategorieComptable, Domaine, CodeTVA, NumOrdreTVA)

            If ResultatFonction <> "OK" Then

                ' A failed code lookup ends here with its own message. F_TAXE is then never
                ' queried and TauxTVA stays 0.
                F_RechercheTauxTVA = ResultatFonction
                Exit Function

            End If

            ' An empty code means neither the item nor its family has one for this category and
            ' domain. No F_TAXE query is made for it.
            If CodeTVA <> "" Then

                '   Recherche du taux de TVA
                ResultatFonction = F_TauxTVA(ConnexODBC, CodeTVA, TauxTVA)

            Else

                '   Pas de code TVA, donc le taux de TVA est à 0
                TauxTVA = 0

            End If

            ' This carries the message of F_TauxTVA, which is "OK" even when the code is absent
            ' from F_TAXE.
            F_RechercheTauxTVA = ResultatFonction

        Catch Ex As Exception

            ' No SQL is passed here because the queries run inside the called functions, which
            ' report their own SQL.
            F_RechercheTauxTVA = M04_GestionErreurs.F_InterceptionErreurs(Ex, "", "")

        End Try

    End Function

    ''' <summary>
    ''' Looks up the code in two steps, family then item, and keeps the item's code when it is not
    ''' empty. Both queries filter on the same category, domain and rate number, so the two values
    ''' always come from the same rate column.
    ''' </summary>
    Function F_RechercheCodeTVA(ByVal ConnexODBC As Odbc.OdbcConnection, _
                               ByVal RefArticle As String, _
                               ByVal CategorieComptable As Integer, ByVal Domaine As Integer, ByRef CodeTVA As String, _
                               Optional ByVal NumOrdreTVA As Integer = 1) As String
        '____________________________________________________________________________________________________
        '
        '   Libellé     :   Fonction de recherche du code TVA d'un article par sa 
        '               :   catégorie comptable
        '
        '   Remarques   :   Type de ligne :
        '                   Type: 
        '                   0   -   Ligne de compte général seul normal
        '                   1   -   Ligne de montant de la comptabilité analytique
        '                   2   -   Ligne de compte général porteur d'analytique
        '                   Catégorie comptable:
        '                   0   -   Compte associé au client (débiteurs)
        '                   1   -   Compte associé au client (créditeurs)
        '                   2   -   Compte associé au fournisseur (débiteurs)
        '                   3   -   Compte associé au fournisseur (créditeurs)
        '                   TVA:
        '                   1   -   Taux de TVA 1
        '                   2   -   Taux de TVA 2
        '                   3   -   Taux de TVA 3
        '                   Domaine d'application :
        '                   0   -   Comptabilité
        '                   1   -   Commerciale
        '
        '   Paramètres  :
        '
        '   ConnexODBC          (R/-) (Odbc.OdbcConnexion) Connexion au module de connexion ODBC Sage
        '   RefArticle          (R/-) (Sring) Code de référence de l'article
        '   CategorieComptable  (R/W) (Integer) Catégorie comptable
        '   Domaine             (R/W) (Integer) Type de domaine :
        '   CodeTVA             (-/W) (String) Code TVA
        '   NumOrdreTVA         (R/W) (Integer) Indique le taux de TVA recherché :
        '                           Valeurs possibles :
        '                           1   -   Taux de TVA 1
        '                           2   -   Taux de TVA 2
        '                           3   -   Taux de TVA 3
        '
        '   Retour      :   "OK" si le traitement s'est effectué sans erreur
        '               :   Message d'erreur en cas de problème
        '
        '   Modifications   :   
        '                       10.01.2012  -   Ajout des conditions sur le domaine 
        '                                       (module commercial ou compta) 
        '____________________________________________________________________________________________________

        '---------------------------------------------------------------
        '   Déclarations des variables
        '---------------------------------------------------------------

        'Variables de fonctionnement
        Dim ResultatFonction As String = "OK"
        Dim OdbcCmd As Odbc.OdbcCommand
        Dim SynthaxeSQL As String = ""
        Dim CodeTVAFamille As String
        Dim CodeTVAArticle As String
        Dim CodeTVARecherche As String

        '---------------------------------------------------------------
        '   Début du code exécutable
        '---------------------------------------------------------------

        Try

            '   Initialisation
            ResultatFonction = "OK"

            '---------------------------------------------------------------
            '   Etape 1 : Lecture de la famille
            '---------------------------------------------------------------

            '   Construction de la requête de recherche
            Dim OdbcDataReader As Odbc.OdbcDataReader
            CodeTVAFamille = ""
            CodeTVAArticle = ""
            CodeTVARecherche = ""
            ' CodeTVA is cleared first so a caller that ignores the returned message sees an empty
            ' code rather than an earlier value.
            CodeTVA = ""
            SynthaxeSQL = ""
            SynthaxeSQL = SynthaxeSQL & "SELECT "

            ' Only 1, 2 or 3 add a column. Any other value leaves the SELECT without one, so the
            ' command fails and the Catch returns the error text.
            Select Case NumOrdreTVA

                Case 1

                    SynthaxeSQL = SynthaxeSQL & "F_FAMCOMPTA.FCP_ComptaCPT_Taxe1 AS CodeTVAFamille "

                Case 2

                    SynthaxeSQL = SynthaxeSQL & "F_FAMCOMPTA.FCP_ComptaCPT_Taxe2 AS CodeTVAFamille "

                Case 3

                    SynthaxeSQL = SynthaxeSQL & "F_FAMCOMPTA.FCP_ComptaCPT_Taxe3 AS CodeTVAFamille "

            End Select

            ' The inner join ties the family row to the item. An item whose family has no row for
            ' this category and domain yields no row and an empty family code.
            SynthaxeSQL = SynthaxeSQL & "FROM F_FAMCOMPTA INNER JOIN F_ARTICLE ON F_FAMCOMPTA.FA_CodeFamille = F_ARTICLE.FA_CodeFamille "
            SynthaxeSQL = SynthaxeSQL & "WHERE F_ARTICLE.AR_Ref = " & F_SQL_E(RefArticle, "NonSage", ".")
            SynthaxeSQL = SynthaxeSQL & "AND F_FAMCOMPTA.FCP_Champ = " & F_SQL_E(CategorieComptable, "NonSage", ".")
            SynthaxeSQL = SynthaxeSQL & "AND F_FAMCOMPTA.FCP_Type = " & F_SQL_E(Domaine, "NonSage", ".")

            OdbcCmd = M_SQL.F_InitConnexionOdbc(ConnexODBC, SynthaxeSQL)
            OdbcDataReader = OdbcCmd.ExecuteReader

            'Traitement de rupture
            If OdbcDataReader.Read() Then

                CodeTVAFamille = F_TNull(OdbcDataReader("CodeTVAFamille"))

            End If

            'Libération
            OdbcDataReader.Close()
            ' The reader and command of the family query are released before the item query runs
            ' on the same connection.
            OdbcCmd.Dispose()
            OdbcCmd = Nothing

            '---------------------------------------------------------------
            '   Etape 2 : Lecture de l'article
            '--------------------------------------------------------------- 

            '   Construction de la requête de recherche
            SynthaxeSQL = ""
            SynthaxeSQL = SynthaxeSQL & "SELECT "

            ' This must pick the same column number as the family query above, or the fallback
            ' would mix two different rates.
            Select Case NumOrdreTVA

                Case 1

                    SynthaxeSQL = SynthaxeSQL & "F_ARTCOMPTA.ACP_ComptaCPT_Taxe1 AS CodeTVAArticle "

                Case 2

                    SynthaxeSQL = SynthaxeSQL & "F_ARTCOMPTA.ACP_ComptaCPT_Taxe2 AS CodeTVAArticle "

                Case 3

                    SynthaxeSQL = SynthaxeSQL & "F_ARTCOMPTA.ACP_ComptaCPT_Taxe3 AS CodeTVAArticle "

            End Select

            ' This reads F_ARTCOMPTA alone, with no join, so an item with no row here still falls
            ' back to its family's code.
            SynthaxeSQL = SynthaxeSQL & "FROM F_ARTCOMPTA "
            SynthaxeSQL = SynthaxeSQL & "WHERE F_ARTCOMPTA.AR_Ref = " & F_SQL_E(RefArticle, "NonSage", ".")
            SynthaxeSQL = SynthaxeSQL & "AND F_ARTCOMPTA.ACP_Champ = " & F_SQL_E(CategorieComptable, "NonSage", ".")
            SynthaxeSQL = SynthaxeSQL & "AND F_ARTCOMPTA.ACP_Type = " & F_SQL_E(Domaine, "NonSage", ".")

            OdbcCmd = M_SQL.F_InitConnexionOdbc(ConnexODBC, SynthaxeSQL)
            OdbcDataReader = OdbcCmd.ExecuteReader

            'Traitement de rupture
            If OdbcDataReader.Read() Then

                CodeTVAArticle = F_TNull(OdbcDataReader("CodeTVAArticle"))

            End If

            'Libération
            OdbcDataReader.Close()
            OdbcCmd.Dispose()
            OdbcCmd = Nothing

            '---------------------------------------------------------------
            '   Etape 3 : Maj de la variable de retour
            '--------------------------------------------------------------- 
            If CodeTVAArticle <> "" Then

                ' The item's own code wins whenever it is not empty. Example: item "" with family
                ' "X" gives "X"; item "Y" with family "X" gives "Y".
                CodeTVARecherche = CodeTVAArticle

            Else

                ' The family code may itself be empty, in which case CodeTVA ends up empty and the
                ' rate lookup gives 0.
                CodeTVARecherche = CodeTVAFamille

            End If

            CodeTVA = CodeTVARecherche

            '   Fin du traitement
            F_RechercheCodeTVA = ResultatFonction

        Catch Ex As Exception

            ' The last SQL built is passed, so the message shows the family query or the item
            ' query depending on which step failed.
            F_RechercheCodeTVA = M04_GestionErreurs.F_InterceptionErreurs(Ex, SynthaxeSQL, "")

        End Try

    End Function

    ''' <summary>
    ''' Reads TA_TAUX from F_TAXE for one code. An unknown code gives 0 and still returns "OK", the
    ''' same as a code whose stored rate is 0.
    ''' </summary>
    Function F_TauxTVA(ByVal ConnexODBC As Odbc.OdbcConnection, ByVal CodeTVA As String, ByRef TauxTVA As Double) As String
        '____________________________________________________________________________________________________
        '
        '   Libellé     :   Fonction de récupération du taux de TVA à partir de son code
        '
        '   Paramètres  :
        '
        '   ConnexODBC      (R/-) (Odbc.OdbcConnexion) Connexion au module de connexion ODBC Sage
        '   CodeTVA         (R/W) (String) Code TVA
        '   TauxTVA         (R/W) (Double) Pourentage de TVA
        '
        '   Retour      :   "OK" si le traitement s'est effectué sans erreur
        '               :   Message d'erreur en cas de problème
        '____________________________________________________________________________________________________

        '---------------------------------------------------------------
        '   Déclarations des variables
        '---------------------------------------------------------------

        'Variables de fonctionnement
        Dim ResultatFonction As String = "OK"
        Dim OdbcCmd As Odbc.OdbcCommand
        Dim SynthaxeSQL As String = ""
        Dim OdbcDataReader As Odbc.OdbcDataReader
        ' TauxTVA is zeroed before the Try so a failed query also leaves 0.
        TauxTVA = 0

        '---------------------------------------------------------------
        '   Début du code exécutable
        '---------------------------------------------------------------

        Try

            '   Construction de la requête de recherche
            SynthaxeSQL = ""
            SynthaxeSQL = SynthaxeSQL & "SELECT TA_TAUX "
            SynthaxeSQL = SynthaxeSQL & "FROM F_TAXE "
            SynthaxeSQL = SynthaxeSQL & "WHERE TA_CODE = " & F_SQL_E(CodeTVA, "NonSage", ".")

            OdbcCmd = M_SQL.F_InitConnexionOdbc(ConnexODBC, SynthaxeSQL)
            OdbcDataReader = OdbcCmd.ExecuteReader

            'Traitement de rupture
            If OdbcDataReader.Read() Then

                TauxTVA = F_DblNull(OdbcDataReader("TA_TAUX"))

            Else

                TauxTVA = 0

            End If

            'Libération
            OdbcDataReader.Close()
            OdbcCmd.Dispose()
            OdbcCmd = Nothing

            '   Fin du traitement
            F_TauxTVA = ResultatFonction

        Catch Ex As Exception

            If Not OdbcDataReader Is Nothing Then OdbcDataReader.Close()
            If Not OdbcCmd Is Nothing Then OdbcCmd.Dispose()
            F_TauxTVA = M04_GestionErreurs.F_InterceptionErreurs(Ex, SynthaxeSQL, "")

        End Try

    End Function

    ''' <summary>
    ''' This follows the same pattern as F_TauxTVA for TA_Type. It returns 0 with "OK" both for an
    ''' unknown code and for a stored type of 0.
    ''' </summary>
    Function F_RechercheTypeTVA(ByVal ConnexODBC As Odbc.OdbcConnection, ByVal CodeTVA As String, ByRef TA_Type As Integer) As String

        '---------------------------------------------------------------
        '   Déclarations des variables
        '---------------------------------------------------------------

        'Variables de fonctionnement
        Dim ResultatFonction As String = "OK"
        Dim OdbcCmd As Odbc.OdbcCommand
        Dim SynthaxeSQL As String = ""
        Dim OdbcDataReader As Odbc.OdbcDataReader
        TA_Type = 0

        '---------------------------------------------------------------
        '   Début du code exécutable
        '---------------------------------------------------------------

        Try

            '   Construction de la requête de recherche
            SynthaxeSQL = ""
            SynthaxeSQL = SynthaxeSQL & "SELECT TA_Type "
            SynthaxeSQL = SynthaxeSQL & "FROM F_TAXE "
            SynthaxeSQL = SynthaxeSQL & "WHERE TA_CODE = " & F_SQL_E(CodeTVA, "NonSage", ".")

            OdbcCmd = M_SQL.F_InitConnexionOdbc(ConnexODBC, SynthaxeSQL)
            OdbcDataReader = OdbcCmd.ExecuteReader

            'Traitement de rupture
            If OdbcDataReader.Read() Then

                TA_Type = F_INull(OdbcDataReader("TA_Type"))

            Else

                TA_Type = 0

            End If

            'Libération
            OdbcDataReader.Close()
            OdbcCmd.Dispose()
            OdbcCmd = Nothing

            '   Fin du traitement
            F_RechercheTypeTVA = ResultatFonction

        Catch Ex As Exception

            If Not OdbcDataReader Is Nothing Then OdbcDataReader.Close()
            If Not OdbcCmd Is Nothing Then OdbcCmd.Dispose()
            F_RechercheTypeTVA = M04_GestionErreurs.F_InterceptionErreurs(Ex, SynthaxeSQL, "")

        End Try

    End Function

End Module
