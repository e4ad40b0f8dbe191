''' <summary>
''' Converts values between database reads, SQL literal text, and delimited or fixed-width text
''' lines. The F_…Null functions turn DBNull or empty reads into "", 0 or a 1 January 1900
''' placeholder. The F_SQL family turns values into SQL literals by runtime type and maps that
''' placeholder to NULL in one date format. F_CSV_W and F_CSV_W_DblQ write delimited fields ending
''' with TypParam.SeparateurDeChamps, while F_CSV_R, F_CSV_Rafale, F_EnleveDernierSeparateurDonnee
''' and S_AffecteElement read or trim such lines. F_CSV_Rafale and F_CarRafale keep read cursors in
''' module fields, so their calls must come in order, with Position passed to start or restart.
''' </summary>
Module M07_TraiteChaine

    ''' <summary>
    ''' Index of the last element read by F_CSV_Rafale, shared by every caller in the process. It
    ''' starts at 0 and is pre-incremented, so a first call without Position reads element 1, not
    ''' element 0.
    ''' </summary>
    Dim FF_CptIndEle As Integer
    ''' <summary>
    ''' 1-based character position where the next F_CarRafale read starts. It starts at 0, which Mid
    ''' rejects, so the first F_CarRafale call must pass Position.
    ''' </summary>
    Dim FF_CptPosCar As Integer

    ''' <summary>
    ''' Pads on the right with spaces to exactly Longueur characters, or cuts to the first Longueur
    ''' characters. Example: ("AB", 4) gives "AB  " and ("ABCDEF", 4) gives "ABCD", which suits
    ''' fixed-width left-aligned fields.
    ''' </summary>
    Public Function F_EspaceGauche(ByVal Chaine As String, ByVal Longueur As Integer) As String

        If Len(Chaine) < Longueur Then

            Return Chaine & Space(Longueur - Len(Chaine))

        Else

            Return Left(Chaine, Longueur)

        End If

    End Function

    ''' <summary>
    ''' Pads on the left so the text is right-aligned in Longueur characters, e.g. ("42", 5) gives "
    ''' 42". Longer text is still cut with Left, keeping the first Longueur characters, the same as
    ''' F_EspaceGauche.
    ''' </summary>
    Public Function F_EspaceDroite(ByVal Chaine As String, ByVal Longueur As Integer) As String

        If Len(Chaine) < Longueur Then

            Return Space(Longueur - Len(Chaine)) & Chaine

        Else

            Return Left(Chaine, Longueur)

        End If

    End Function

    Public Function F_TNull(ByVal Resultat As Object) As String

        ' Début
        ' 21/02/2007

        ' 13/02/09 : GESTION DES APOSTROPHES ET VALEUR '

        Dim TX As String

        ' Both DBNull and an empty ToString give "". Any other value is turned into text with each
        ' apostrophe doubled, e.g. d'or becomes d''or, ready to sit inside a quoted SQL literal.
        ' Unlike the F_SQL functions, there is no second pass here, so text already holding ''
        ' comes out as ''''.
        If Resultat Is DBNull.Value Or Resultat.ToString = "" Then
            Return ""
        Else
            ' 13/02/09 : GESTION DES APOSTROPHES ET VALEUR '
            TX = Replace(Resultat.ToString, "'", "''")
            If TX Is Nothing Then
                TX = ""
            End If
            Return TX
        End If

        ' Fin

    End Function

    Public Function F_DblNull(ByVal Resultat As Object) As Double

        ' Début
        ' 21/02/2007

        If Resultat Is DBNull.Value Or Resultat.ToString = "" Then
            ' DBNull or empty text gives 0. Any other value is rendered with ToString and
            ' converted implicitly to Double under the current culture, and text that does not
            ' parse throws to the caller because there is no Try block.
            Return 0
        Else
            Return Resultat.ToString
        End If

        ' Fin

    End Function

    Public Function F_INull(ByVal Resultat As Object) As Integer

        ' Début
        ' 21/02/2007

        If Resultat Is DBNull.Value Or Resultat.ToString = "" Then
            ' Same rule as F_DblNull, but the text is converted to Integer, so fractional text is
            ' rounded rather than rejected and values outside the Integer range throw to the
            ' caller.
            Return 0
        Else
            Return Resultat.ToString
        End If

        ' Fin

    End Function

    Public Function F_LngNull(ByVal Resultat As Object) As Long

        ' Début
        ' 21/02/2007

        If Resultat Is DBNull.Value Or Resultat.ToString = "" Then
            ' Same rule as F_INull, with a Long result for values beyond the Integer range.
            Return 0
        Else
            Return Resultat.ToString
        End If

        ' Fin

    End Function

    Public Function F_TDateNull(ByVal Resultat As Object) As Date

        ' Début
        ' 21/02/2007

        If Resultat Is DBNull.Value Or Resultat.ToString = "" Then
            ' Missing dates become 1 January 1900 instead of Nothing. F_SQL, F_SQL_V and F_SQL_E
            ' recognise that exact date and emit NULL in their special date format. Any other
            ' value is converted implicitly to Date, so a string is parsed under the current
            ' culture.
            Return CDate("01/01/1900")
        Else
            Return Resultat
        End If

        ' Fin

    End Function

    Public Function F_ConvertDBL(ByVal Donnee As String) As Double

        Try

            ' F_TestRegional is compared with a comma to decide which decimal mark CDbl should
            ' see. Both dots and commas in the input are moved to that mark, e.g. " 12.5 " becomes
            ' "12,5" when the comma is reported, before CDbl parses it.
            Select Case F_TestRegional()

                Case ","

                    ' En France
                    Return CDbl(Replace(Trim(Donnee), ".", ","))

                Case Else

                    ' Dans les autres pays
                    Return CDbl(Replace(Trim(Donnee), ",", "."))

            End Select

        Catch ex As Exception

            ' Text that cannot be parsed is reported and read as 0, so callers cannot tell a
            ' failure from a real zero.
            F_InterceptionErreurs(ex, "", "")
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Builds one SQL literal followed by ", ", for chaining values in a VALUES or SET list. The
    ''' text depends on the runtime type name of Donnee. DBNull has type name DBNull, so it falls
    ''' into Case Else and yields an empty literal followed by ", ".
    ''' </summary>
    Public Function F_SQL_V(ByVal Donnee As Object, Optional ByVal FormatDate As String = "NonSage", Optional ByVal SeparateurDecimal As String = ".") As String

        ' Avec Virgule + Espace

        Dim FX_resultat As String
        Dim Resultat As String = ""

        Try

            If Donnee Is Nothing Then

                ' Nothing becomes an empty quoted string, not NULL.
                Return "'', "

            Else

                Select Case Donnee.GetType.Name

                    Case "String"

                        Resultat = Donnee.ToString

                        '02-03-2015 Correction Insertion '
                        Resultat = Replace(Resultat, "'", "''")
                        ' Apostrophes are doubled, then any run of four is collapsed back to two,
                        ' so input that was already escaped is not escaped twice. Example: l'eau
                        ' gives l''eau, and l''eau first gives l''''eau, then l''eau.
                        Resultat = Replace(Resultat, "''''", "''")

                        Resultat = "'" + Resultat + "'"

                    Case "Double", "Decimal"

                        ' ToString follows the current culture, so 3.5 may come out as "3,5". The
                        ' comma is turned into a dot only when both the caller's SeparateurDecimal
                        ' and TypParam.SeparateurDecimal are ".". Otherwise the culture's mark is
                        ' kept.
                        Resultat = Donnee.ToString
                        ' Si le paramétre pointé
                        If SeparateurDecimal = "." And TypParam.SeparateurDecimal = "." Then

                            Resultat = Replace(Resultat, ",", ".")

                        End If

                    ' Only Int32 is listed. Other integer types such as Int64 reach Case Else,
                    ' which gives the same unquoted ToString.
                    Case "Int32"

                        Resultat = Donnee.ToString

                    Case "DateTime"

                        ' MAJ 15/05/2020
                        ' Ajout Test StringUcase...

                        If UCase(FormatDate) = "SAGE" Then
                            ' MAJ 18/03/2023
                            ' CorrectionQui Place par Défaut 01.01.1900 A des endroits ou NECESSAIRE
                            ' EXEMPLE EBP Familles SQL
                            '   Modif 17/01/2021
                            If CDate(Donnee.ToString) = CDate("#1/1/1900#") Then
                                ' In the special date format, checked without regard to case, the
                                ' 1 January 1900 placeholder produced by F_TDateNull is written as
                                ' NULL. Any other date becomes an ODBC date escape inside quotes,
                                ' e.g. '{d 2021-03-05}'.
                                Resultat = "NULL"
                            Else
                                Resultat = "'{d " + Format(CDate(Donnee.ToString), "yyyy-MM-dd") + "}'"
                            End If
                        Else

                            ' Outside the special format, the date is quoted as its
                            ' culture-dependent ToString, time part included.
                            Resultat = Donnee.ToString
                            Resultat = "'" + Resultat + "'"

                        End If

                    Case Else

                        Resultat = Donnee.ToString

                End Select

                ' On an exception, the catch block returns whatever Resultat held, without the
                ' trailing ", ".
                FX_resultat = Resultat + ", "
                Return FX_resultat

            End If

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return Resultat

        End Try

    End Function

    ''' <summary>
    ''' Same conversion rules as F_SQL_V, but each literal is followed by a single space instead of
    ''' ", ". This suits values written before a keyword or the end of a statement.
    ''' </summary>
    Public Function F_SQL_E(ByVal Donnee As Object, Optional ByVal FormatDate As String = "NonSage", Optional ByVal SeparateurDecimal As String = ".") As String

        ' Avec Espace

        ' Changer le retour de ", " par " "

        Dim FX_resultat As String
        Dim Resultat As String = ""

        Try

            If Donnee Is Nothing Then

                Return "'' "

            Else

                Select Case Donnee.GetType.Name

                    Case "String"

                        Resultat = Donnee.ToString

                        '02-03-2015 Correction Insertion '
                        Resultat = Replace(Resultat, "'", "''")
                        Resultat = Replace(Resultat, "''''", "''")

                        Resultat = "'" + Resultat + "'"

                    Case "Double", "Decimal"

                        Resultat = Donnee.ToString

                        ' Si le paramètre pointe
                        If SeparateurDecimal = "." And TypParam.SeparateurDecimal = "." Then

                            Resultat = Replace(Resultat, ",", ".")

                        End If

                    Case "Int32"

                        Resultat = Donnee.ToString

                    Case "DateTime"

                        ' MAJ 15/05/2020
                        ' Ajout Test StringUcase...

                        If UCase(FormatDate) = "SAGE" Then

                            ' MAJ 18/03/2023
                            ' CorrectionQui Place par Défaut 01.01.1900 A des endroits ou NECESSAIRE
                            ' EXEMPLE EBP Familles SQL
                            '   Modif 17/01/2021
                            If CDate(Donnee.ToString) = CDate("#1/1/1900#") Then
                                Resultat = "NULL"
                            Else
                                Resultat = "'{d " + Format(CDate(Donnee.ToString), "yyyy-MM-dd") + "}'"
                            End If
                        Else

                            Resultat = Donnee.ToString
                            Resultat = "'" + Resultat + "'"

                        End If

                    Case Else

                        Resultat = Donnee.ToString

                End Select

                ' A space is the only suffix here. Nothing gives '' followed by a space, and the
                ' catch block returns Resultat with no suffix.
                FX_resultat = Resultat + " "
                Return FX_resultat

            End If

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return Resultat

        End Try

    End Function

    ''' <summary>
    ''' Same conversion rules as F_SQL_V, with nothing appended. The optional parameters are in the
    ''' reverse order here, SeparateurDecimal before FormatDate, so positional calls copied from
    ''' F_SQL_V or F_SQL_E would swap them.
    ''' </summary>
    Public Function F_SQL(ByVal Donnee As Object, Optional ByVal SeparateurDecimal As String = ".", Optional ByVal FormatDate As String = "NonSage") As String

        ' Sans Virgule + Espace

        Dim FX_resultat As String
        Dim Resultat As String = ""

        Try

            If Donnee Is Nothing Then

                Return "''"

            Else

                Select Case Donnee.GetType.Name

                    Case "String"

                        Resultat = Donnee.ToString

                        '02-03-2015 Correction Insertion '
                        Resultat = Replace(Resultat, "'", "''")
                        Resultat = Replace(Resultat, "''''", "''")

                        Resultat = "'" + Resultat + "'"

                    Case "Double", "Decimal"

                        Resultat = Donnee.ToString
                        ' Si le paramétre pointé
                        If SeparateurDecimal = "." And TypParam.SeparateurDecimal = "." Then

                            Resultat = Replace(Resultat, ",", ".")

                        End If

                    Case "Int32"

                        Resultat = Donnee.ToString

                    Case "DateTime"

                        ' MAJ 15/05/2020
                        ' Ajout Test StringUcase...

                        If UCase(FormatDate) = "SAGE" Then

                            ' MAJ 18/03/2023
                            ' CorrectionQui Place par Défaut 01.01.1900 A des endroits ou NECESSAIRE
                            ' EXEMPLE EBP Familles SQL
                            '   Modif 17/01/2021
                            If CDate(Donnee.ToString) = CDate("#1/1/1900#") Then
                                Resultat = "NULL"
                            Else
                                Resultat = "'{d " + Format(CDate(Donnee.ToString), "yyyy-MM-dd") + "}'"
                            End If
                        Else

                            Resultat = Donnee.ToString

                            Resultat = "'" + Resultat + "'"

                        End If

                    Case Else

                        Resultat = Donnee.ToString

                End Select

                FX_resultat = Resultat
                Return FX_resultat

            End If

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return Resultat

        End Try

    End Function

    ''' <summary>
    ''' Builds a header of numbered column names, each followed by TypParam.SeparateurDeChamps. The
    ''' numbers come from Format "00", so with a ";" separator, Prefixe "X_" and NbRepetition 3 give
    ''' "X_01;X_02;X_03;", and 100 or more gives three digits. A count of 0 or less gives "".
    ''' </summary>
    Public Function F_EnteteRafale(ByVal Prefixe As String, ByVal NbRepetition As Integer) As String

        ' Renvoie une entete de fichier CSV
        ' Preffixe est le nom de base du champs
        ' NbRepetition est le nombre de fois que nous devons le lister'

        ' Exemple d'utilisation Rafale : Prefixe = ECR_DOS_ , NbRepetition = 9

        Dim FF_Boucle As Integer
        Dim FF_Num As String
        Dim FF_Resultat As String = ""

        Try

            For FF_Boucle = 1 To NbRepetition

                FF_Num = Format(FF_Boucle, "00")
                FF_Resultat = FF_Resultat + Prefixe + FF_Num + TypParam.SeparateurDeChamps

            Next FF_Boucle

            Return FF_Resultat

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Returns the next element of ContenuLigne, cleaned by F_CSV_R, using the shared FF_CptIndEle
    ''' cursor. Position sets the cursor directly. Otherwise the cursor moves forward one step, so
    ''' repeated calls walk the array in order.
    ''' </summary>
    Public Function F_CSV_Rafale(ByVal ContenuLigne() As String, Optional ByVal LongueurChaine As Integer = 9999, Optional ByVal Position As Integer = -1) As String

        ' Reecris ligne par ligne le fichier CSV Base
        ' 16/06/08 : Envoi d'une position si nécessaire. Par exemple pour Wincash
        ' 19/02/09 : Ajout Parametre la longueur de la chaine Par rapport a F_CSV_R
        ' 19/02/09 : Passage de F_CSV(PX_fichier, LigneAReecrire, LigneEnsembleTriee)
        ' Par F_CSV_Rafale(LigneAReecrire, LigneEnsembleTriee) car pas reutilisee ailleurs

        Try

            If Position <> -1 Then

                FF_CptIndEle = Position

            Else

                FF_CptIndEle = FF_CptIndEle + 1

            End If

            ' An index past the end of the array throws into the catch block and yields "". The
            ' cursor has already moved by then, so following calls keep failing until Position
            ' resets it.
            Return F_CSV_R(ContenuLigne(FF_CptIndEle), LongueurChaine)

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Cleans one field read from a delimited line. An empty string or Nothing gives "" (Nothing
    ''' equals "" in Visual Basic). Numeric text keeps only its decimal-mark normalisation, dates
    ''' pass through unchanged, and other text is trimmed, unquoted, cut to length and escaped for
    ''' SQL.
    ''' </summary>
    Public Function F_CSV_R(ByVal Donnee As String, Optional ByVal LongueurChaine As Integer = 9999) As String

        ' Donnee avec UN SEUL SEPARATEUR A LA FIN
        ' Permet d'eviter que deux séparateurs aille a la suite 2 séparateurs
        ' Il y a aussi la formulation " , " qui devient " . " et elle meme
        ' Test de la longueur puis des 2 apostrophes "''"

        Dim PX_resultat As String
        Dim PX_retour As String = ""

        Try

            If Donnee = "" Or Donnee Is Nothing Then
                Return ""
            End If

            ' Idem F_ConvertDBL, mais l'appel serait trop long
            Select Case F_TestRegional()
                ' Like F_ConvertDBL, dots and commas are moved to the decimal mark reported by
                ' F_TestRegional. This normalised copy is used only for the numeric test and the
                ' numeric result, not for the text branch.
                Case ","
                    ' En France
                    PX_resultat = Replace(Donnee, ".", ",")

                Case Else
                    ' Dans les autres pays
                    PX_resultat = Replace(Donnee, ",", ".")

            End Select

            ' Si c'est deja un Nombre et qu'il n'y a pas de reduction de la longueur de la chaine
            If IsNumeric(PX_resultat) And LongueurChaine = 9999 Then

                ' On transmet le Double ou Nombre
                PX_retour = PX_resultat

            Else

                ' On transmet la chaine sans espaces lateraux
                ' Remplacement des double quote par single quote
                ' Test sur le nombre de caracteres precises

                If IsDate(Donnee) Then

                    ' Dates are returned as the original Donnee, not the normalised copy, so their
                    ' dots or commas are kept as they were.
                    PX_retour = Donnee

                Else

                    ' Parametrage de la longueur de la chaine

                    PX_retour = Trim(Donnee)

                    ' A value wrapped in apostrophes, such as 'abc', loses the outer pair before
                    ' the length limit is applied.
                    If Left(PX_retour, 1) = "'" And Right(PX_retour, 1) = "'" Then

                        PX_retour = Mid(PX_retour, 2, Len(PX_retour) - 2)

                    Else

                        PX_retour = Trim(Donnee)

                    End If

                    ' The length limit is applied before the apostrophes are escaped, so the
                    ' result can be longer than LongueurChaine. Example: "'O\'Neil'" becomes
                    ' O\'Neil, then O'Neil, then O''Neil.
                    PX_retour = Left(PX_retour, LongueurChaine)

                    ' Enleve le \'
                    PX_retour = Replace(PX_retour, "\'", "'")
                    PX_retour = Replace(PX_retour, "'", "''")

                    PX_retour = Replace(PX_retour, "''''", "''")

                End If

            End If

            Return PX_retour

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Writes one delimited field followed by TypParam.SeparateurDeChamps. It reverses SQL escaping
    ''' on text so stored values come out readable.
    ''' </summary>
    Public Function F_CSV_W(ByVal Donnee As Object, Optional ByVal FormatDeDate As String = "yyyy-MM-dd", Optional ByVal SeparateurDecimal As String = ".") As String

        Dim FX_resultat As String
        Dim Resultat As String = ""

        Try

            If Donnee Is Nothing Then

                ' 05/10/06 : Parade au message 13 - Incompatibilite de type a la fin de la base'

                Return TypParam.SeparateurDeChamps

            Else

                Select Case Donnee.GetType.Name

                    Case "String"

                        ' Semicolons become spaces so they cannot split the field, and a doubled
                        ' apostrophe is written back as a single one.
                        Resultat = Donnee.ToString
                        ' Remplacement du SQL vers le texte normal car les enregistrement sont sauvé
                        ' Avec des '' entre '
                        Resultat = Replace(Resultat, ";", " ")
                        Resultat = Replace(Resultat, "''", "'")

                    Case "Double"

                        ' Doubles always get two decimals, e.g. 1234.5 gives "1234.50" and 0.005
                        ' is rounded by Format. The culture's comma becomes a dot under the same
                        ' two-"." rule as F_SQL_V. Decimal is not listed here, so it goes to Case
                        ' Else with plain ToString.
                        Resultat = Format(Donnee, "###0.00")
                        ' Si le paramétre pointé
                        If SeparateurDecimal = "." And TypParam.SeparateurDecimal = "." Then

                            Resultat = Replace(Resultat, ",", ".")

                        End If

                    Case "Int32"

                        Resultat = Donnee.ToString

                    Case "DateTime"

                        ' Dates use FormatDeDate, by default year-month-day, independent of the
                        ' culture.
                        Resultat = Format(Donnee, FormatDeDate)

                    Case Else

                        Resultat = Donnee.ToString

                End Select

                FX_resultat = Resultat + TypParam.SeparateurDeChamps
                Return FX_resultat

            End If

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return Resultat

        End Try

    End Function

    ''' <summary>
    ''' Same conversion as F_CSV_W, but every field is wrapped in double quotes and any double quote
    ''' inside text is doubled. Example: He said "hi" is written as "He said ""hi""" followed by the
    ''' separator. Nothing gives an empty quoted field.
    ''' </summary>
    Public Function F_CSV_W_DblQ(ByVal Donnee As Object, Optional ByVal FormatDeDate As String = "yyyy-MM-dd", Optional ByVal SeparateurDecimal As String = ".") As String

        Dim FX_resultat As String
        Dim Resultat As String = ""

        Try

            If Donnee Is Nothing Then

                ' 05/10/06 : Parade au message 13 - Incompatibilite de type a la fin de la base'

                Return """""" + TypParam.SeparateurDeChamps

            Else

                Select Case Donnee.GetType.Name

                    Case "String"

                        Resultat = Donnee.ToString
                        ' Remplacement du SQL vers le texte normal car les enregistrement sont sauvé
                        ' Avec des '' entre '
                        Resultat = Replace(Resultat, ";", " ")
                        Resultat = Replace(Resultat, "''", "'")
                        Resultat = Replace(Resultat, Chr(34), Chr(34) + Chr(34))

                    Case "Double"

                        Resultat = Format(Donnee, "###0.00")
                        ' Si le paramétre pointé
                        If SeparateurDecimal = "." And TypParam.SeparateurDecimal = "." Then

                            Resultat = Replace(Resultat, ",", ".")

                        End If

                    Case "Int32"

                        Resultat = Donnee.ToString

                    Case "DateTime"

                        Resultat = Format(Donnee, FormatDeDate)

                    Case Else

                        Resultat = Donnee.ToString

                End Select

                ' Non-text values are quoted too, so numbers and dates also appear between double
                ' quotes.
                FX_resultat = """" + Resultat + """" + TypParam.SeparateurDeChamps
                Return FX_resultat

            End If

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return Resultat

        End Try

    End Function

    ''' <summary>
    ''' Removes the last separator from a line built with F_CSV_W or F_EnteteRafale by dropping as
    ''' many trailing characters as the separator has. The end is not checked, so the line must
    ''' really end with that separator: "a;b;" gives "a;b", but "a;b" would give "a;".
    ''' </summary>
    Public Function F_EnleveDernierSeparateurDonnee(ByVal Ligne As String, Optional ByVal ParamSeparateurSpecif As String = "") As String

        ' 07/12/06 : Ajout Virgule de Fin '

        ' On consideere ici que le séparateur est unique'

        Dim FF_ResultatFonction As String = ""

        Dim PF_SeparateurUtilise As String
        Dim PN_LongSep As Integer
        Dim PN_LongLig As Integer
        Dim PN_LongNouv As Integer

        Try

            ' On n'execute pas la fonction si la chaine vient d'etre vidée

            If Trim(Ligne) = "" Then
                ' A blank or all-space line gives "", which also avoids cutting into an empty
                ' string.
                Return FF_ResultatFonction
            End If

            If ParamSeparateurSpecif = "" Then

                PF_SeparateurUtilise = TypParam.SeparateurDeChamps
            Else

                PF_SeparateurUtilise = ParamSeparateurSpecif

            End If

            PN_LongSep = Len(PF_SeparateurUtilise)
            PN_LongLig = Len(Ligne)
            PN_LongNouv = PN_LongLig - PN_LongSep

            FF_ResultatFonction = Left(Ligne, PN_LongNouv)

            Return FF_ResultatFonction

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return FF_ResultatFonction

        End Try

    End Function

    ''' <summary>
    ''' Reads fixed-width fields: each call returns NbCar characters starting at FF_CptPosCar
    ''' (1-based), then moves the cursor past them. Example: on "ABCDEF", (2, Position 1) gives
    ''' "AB", then a call with NbCar 2 alone gives "CD".
    ''' </summary>
    Public Function F_CarRafale(ByVal Donnee As String, ByVal NbCar As Integer, Optional ByVal Position As Integer = -1) As String

        Dim FX_valeur As String

        Try

            If Position <> -1 Then

                FF_CptPosCar = Position

            End If

            ' If this Mid throws, for example on position 0 before any Position was given, the
            ' cursor is not advanced and "" is returned. Reading past the end gives a short or
            ' empty string without error.
            FX_valeur = Mid(Donnee, FF_CptPosCar, NbCar)

            FF_CptPosCar = FF_CptPosCar + NbCar

            Return FX_valeur

        Catch ex As Exception

            F_InterceptionErreurs(ex, "", "")
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Replaces upper-case accented and extended Latin capitals with their base ASCII letter, one
    ''' Replace per character. Replace compares in binary mode by default, so lower-case letters are
    ''' untouched here; F_AntiCaracAccent handles some of them. Ligatures become a single letter: Æ
    ''' gives A, Œ gives O.
    ''' </summary>
    Public Function F_AntiCarac(ByVal Chaine As String) As String

        ' Transforme tous les caracteres spéciaux possibles'

        Dim FF_chaine As String = Chaine

        FF_chaine = Replace(FF_chaine, "À", "A")
        FF_chaine = Replace(FF_chaine, "Á", "A")
        FF_chaine = Replace(FF_chaine, "Â", "A")
        FF_chaine = Replace(FF_chaine, "Ã", "A")
        FF_chaine = Replace(FF_chaine, "Ä", "A")
        FF_chaine = Replace(FF_chaine, "Å", "A")
        FF_chaine = Replace(FF_chaine, "Æ", "A")
        FF_chaine = Replace(FF_chaine, "Ā", "A")
        FF_chaine = Replace(FF_chaine, "Ă", "A")
        FF_chaine = Replace(FF_chaine, "Ą", "A")
        FF_chaine = Replace(FF_chaine, "Ç", "C")
        FF_chaine = Replace(FF_chaine, "Ĉ", "C")
        FF_chaine = Replace(FF_chaine, "Ć", "C")
        FF_chaine = Replace(FF_chaine, "Ċ", "C")
        FF_chaine = Replace(FF_chaine, "Č", "C")
        FF_chaine = Replace(FF_chaine, "Ð", "D")
        FF_chaine = Replace(FF_chaine, "Ď", "D")
        FF_chaine = Replace(FF_chaine, "È", "E")
        FF_chaine = Replace(FF_chaine, "É", "E")
        FF_chaine = Replace(FF_chaine, "Ê", "E")
        FF_chaine = Replace(FF_chaine, "Ë", "E")
        FF_chaine = Replace(FF_chaine, "Ē", "E")
        FF_chaine = Replace(FF_chaine, "Ĕ", "E")
        FF_chaine = Replace(FF_chaine, "Ė", "E")
        FF_chaine = Replace(FF_chaine, "Ę", "E")
        FF_chaine = Replace(FF_chaine, "Ě", "E")
        FF_chaine = Replace(FF_chaine, "Ĝ", "G")
        FF_chaine = Replace(FF_chaine, "Ğ", "G")
        FF_chaine = Replace(FF_chaine, "Ġ", "G")
        FF_chaine = Replace(FF_chaine, "Ģ", "G")
        FF_chaine = Replace(FF_chaine, "Ĥ", "H")
        FF_chaine = Replace(FF_chaine, "Ì", "I")
        FF_chaine = Replace(FF_chaine, "Í", "I")
        FF_chaine = Replace(FF_chaine, "Î", "I")
        FF_chaine = Replace(FF_chaine, "Ï", "I")
        FF_chaine = Replace(FF_chaine, "Ĩ", "I")
        FF_chaine = Replace(FF_chaine, "Ī", "I")
        FF_chaine = Replace(FF_chaine, "Ĭ", "I")
        FF_chaine = Replace(FF_chaine, "Į", "I")
        FF_chaine = Replace(FF_chaine, "İ", "I")
        FF_chaine = Replace(FF_chaine, "Ĳ", "I")
        FF_chaine = Replace(FF_chaine, "Ĵ", "J")
        FF_chaine = Replace(FF_chaine, "Ķ", "K")
        FF_chaine = Replace(FF_chaine, "Ĺ", "L")
        FF_chaine = Replace(FF_chaine, "Ļ", "L")
        FF_chaine = Replace(FF_chaine, "Ľ", "L")
        FF_chaine = Replace(FF_chaine, "Ŀ", "L")
        FF_chaine = Replace(FF_chaine, "Ł", "L")
        FF_chaine = Replace(FF_chaine, "Ñ", "N")
        FF_chaine = Replace(FF_chaine, "Ń", "N")
        FF_chaine = Replace(FF_chaine, "Ņ", "N")
        FF_chaine = Replace(FF_chaine, "Ň", "N")
        FF_chaine = Replace(FF_chaine, "Ó", "O")
        FF_chaine = Replace(FF_chaine, "Ò", "O")
        FF_chaine = Replace(FF_chaine, "Ô", "O")
        FF_chaine = Replace(FF_chaine, "Õ", "O")
        FF_chaine = Replace(FF_chaine, "Ö", "O")
        FF_chaine = Replace(FF_chaine, "Ō", "O")
        FF_chaine = Replace(FF_chaine, "Ŏ", "O")
        FF_chaine = Replace(FF_chaine, "Ő", "O")
        FF_chaine = Replace(FF_chaine, "Œ", "O")
        FF_chaine = Replace(FF_chaine, "Ŕ", "R")
        FF_chaine = Replace(FF_chaine, "Ŗ", "R")
        FF_chaine = Replace(FF_chaine, "Ř", "R")
        FF_chaine = Replace(FF_chaine, "Ś", "S")
        FF_chaine = Replace(FF_chaine, "Ŝ", "S")
        FF_chaine = Replace(FF_chaine, "Ş", "S")
        FF_chaine = Replace(FF_chaine, "Š", "S")
        FF_chaine = Replace(FF_chaine, "Ţ", "T")
        FF_chaine = Replace(FF_chaine, "Ť", "T")
        FF_chaine = Replace(FF_chaine, "Ŧ", "T")
        FF_chaine = Replace(FF_chaine, "Ù", "U")
        FF_chaine = Replace(FF_chaine, "Ú", "U")
        FF_chaine = Replace(FF_chaine, "Û", "U")
        FF_chaine = Replace(FF_chaine, "Ü", "U")
        FF_chaine = Replace(FF_chaine, "Ũ", "U")
        FF_chaine = Replace(FF_chaine, "Ū", "U")
        FF_chaine = Replace(FF_chaine, "Ŭ", "U")
        FF_chaine = Replace(FF_chaine, "Ů", "U")
        FF_chaine = Replace(FF_chaine, "Ű", "U")
        FF_chaine = Replace(FF_chaine, "Ų", "U")
        FF_chaine = Replace(FF_chaine, "Ŵ", "W")
        FF_chaine = Replace(FF_chaine, "Ý", "Y")
        FF_chaine = Replace(FF_chaine, "Ŷ", "Y")
        FF_chaine = Replace(FF_chaine, "Ÿ", "Y")
        FF_chaine = Replace(FF_chaine, "Ź", "Z")
        FF_chaine = Replace(FF_chaine, "Ż", "Z")
        FF_chaine = Replace(FF_chaine, "Ž", "Z")

        Return FF_chaine

    End Function

    ''' <summary>
    ''' Turns each semicolon into a space, so the text keeps its length and cannot split a
    ''' semicolon-separated line.
    ''' </summary>
    Public Function F_AntiPointVirgule(ByVal Chaine As String) As String

        ' Enleve les points virgules
        ' 20/02/08 : Creation de la fonction

        Dim FF_chaine As String = Chaine

        FF_chaine = Replace(FF_chaine, ";", " ")

        Return FF_chaine

    End Function

    ''' <summary>
    ''' Turns apostrophes, commas and semicolons into spaces, so the text can sit inside a quoted
    ''' SQL literal or a comma- or semicolon-separated field without escaping. Length is unchanged,
    ''' e.g. l'eau, sel becomes l eau  sel.
    ''' </summary>
    Public Function F_AntiSQL(ByVal Chaine As String) As String

        ' Rempliace l'apostrophe par 1 espace ' par une espace
        '
        ' 20/03/08 : Virgule par Espace
        ' 20/03/08 : Antislash toujours transparent
        ' 21/02/08 : Ajout Point virgule Pour le poiur PDC
        ' Création de la fonction 02/01/07

        ' Pour les mp, il n'est pas normal de remplacer les antislash

        Dim FF_chaine As String = Chaine

        FF_chaine = Replace(FF_chaine, "'", " ")
        ' 20/03/08 : Virgule par Espace
        FF_chaine = Replace(FF_chaine, ",", " ")
        FF_chaine = Replace(FF_chaine, ";", " ")

        Return FF_chaine

    End Function

    ''' <summary>
    ''' Collapses each doubled apostrophe into one, undoing the doubling done by F_TNull or the
    ''' F_SQL functions. Replace does not rescan its output, so '''' gives ''.
    ''' </summary>
    Public Function F_AntiQuoteDouble(ByVal Chaine As String) As String

        ' Création de la fonction 02/01/07 '

        Dim FF_chaine As String = Chaine

        FF_chaine = Replace(FF_chaine, "''", "'")

        Return FF_chaine

    End Function

    ''' <summary>
    ''' Decodes only these three HTML entities into accented letters; any other entity stays as it
    ''' is.
    ''' </summary>
    Public Function F_AntiAccent(ByVal Chaine As String) As String

        ' Création de la fonction 02/01/07

        Dim FF_chaine As String = Chaine

        FF_chaine = Replace(FF_chaine, "&egrave;", "è")
        FF_chaine = Replace(FF_chaine, "&agrave;", "à")
        FF_chaine = Replace(FF_chaine, "&eacute;", "é")

        Return FF_chaine

    End Function

    ''' <summary>
    ''' Strips accents from the capitals through F_AntiCarac, then from the listed lower-case
    ''' letters only. Letters outside both lists, such as ñ or á, are kept.
    ''' </summary>
    Public Function F_AntiCaracAccent(ByVal Chaine As String) As String

        ' 02/02/08 : Creation de la fonction

        Dim FF_chaine As String

        FF_chaine = F_AntiCarac(Chaine)

        FF_chaine = Replace(FF_chaine, "ç", "c")
        FF_chaine = Replace(FF_chaine, "ü", "u")
        FF_chaine = Replace(FF_chaine, "é", "e")
        FF_chaine = Replace(FF_chaine, "â", "a")
        FF_chaine = Replace(FF_chaine, "ä", "a")
        FF_chaine = Replace(FF_chaine, "à", "a")
        FF_chaine = Replace(FF_chaine, "ê", "e")
        FF_chaine = Replace(FF_chaine, "ë", "e")
        FF_chaine = Replace(FF_chaine, "è", "e")
        FF_chaine = Replace(FF_chaine, "ï", "i")
        FF_chaine = Replace(FF_chaine, "î", "i")
        FF_chaine = Replace(FF_chaine, "ô", "o")
        FF_chaine = Replace(FF_chaine, "ö", "o")
        FF_chaine = Replace(FF_chaine, "û", "u")
        FF_chaine = Replace(FF_chaine, "ÿ", "y")

        Return FF_chaine

    End Function

    ''' <summary>
    ''' Turns every comma into a dot, both decimal commas and text commas, so the value cannot split
    ''' a comma-separated field.
    ''' </summary>
    Public Function F_AntiVirgule(ByVal Chaine As String) As String

        ' 16/01/07

        ' Devient la function Transcode_Csv'

        Dim FF_chaine As String = Chaine

        FF_chaine = Replace(FF_chaine, ",", ".")

        Return FF_chaine

    End Function

    ''' <summary>
    ''' Splits ChaineDepart on Separateur into TabDestination, replacing whatever array the caller
    ''' passed. Separators may be several characters long. The result always has at least one
    ''' element: empty input gives one empty element, and adjacent or trailing separators give empty
    ''' elements. Example: "a;;b;" with ";" gives "a", "", "b", "".
    ''' </summary>
    Public Sub S_AffecteElement(ByVal ChaineDepart As String, ByRef TabDestination() As String, ByVal Separateur As String)

        ' Met la chaine de depart sous forme de tableau

        Dim P_IndTab As Integer = 0
        Dim P_ValElementTab As String = ""
        Dim PN_LongSeparateur As Integer
        Dim PX_ChaineLue As String
        Dim PX_CarLu As String
        Dim PN_CptCar As Integer
        Dim PN_LongChaineDepart As Integer

        Try

            ReDim TabDestination(0)

            PN_LongSeparateur = Len(Separateur)

            PN_LongChaineDepart = Len(ChaineDepart)

            For PN_CptCar = 1 To PN_LongChaineDepart

                ' At each position, the text is compared with the whole separator while only one
                ' character is taken for the current element, so a separator is recognised before
                ' any of its characters are added.
                PX_ChaineLue = Mid(ChaineDepart, PN_CptCar, PN_LongSeparateur)
                PX_CarLu = Mid(ChaineDepart, PN_CptCar, 1)

                If PX_ChaineLue <> Separateur Then

                    P_ValElementTab = P_ValElementTab + PX_CarLu
                Else

                    ' Skips the rest of the separator. The For loop adds the final 1, so scanning
                    ' resumes just after it.
                    PN_CptCar = PN_CptCar + PN_LongSeparateur - 1

                    ' The array grows one slot per element found, keeping what was already stored.
                    ReDim Preserve TabDestination(P_IndTab)
                    TabDestination(P_IndTab) = P_ValElementTab
                    P_IndTab = P_IndTab + 1
                    P_ValElementTab = ""

                End If

            Next PN_CptCar

            ' The text after the last separator, possibly empty, becomes the final element.
            ReDim Preserve TabDestination(P_IndTab)
            TabDestination(P_IndTab) = P_ValElementTab

        Catch ex As Exception

            ' After an error the caller keeps whatever elements were stored before it.
            F_InterceptionErreurs(ex, "", "")

        End Try

    End Sub

End Module
