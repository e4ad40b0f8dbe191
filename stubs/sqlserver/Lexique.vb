' Stand-in for SQL Server: cuts a T-SQL batch into tokens and statements (several statements with
' no separator, a keyword glued to a literal, [brackets], N'...' literals).
Imports System.Text

Public Enum GenreJeton
    Mot
    Crochet
    Chaine
    Nombre
    Variable
    Symbole
End Enum

Public Class Jeton
    Public Genre As GenreJeton
    Public Texte As String
    Public Valeur As String

    Public ReadOnly Property Majuscule As String
        Get
            Return If(Genre = GenreJeton.Mot, Texte.ToUpperInvariant(), "")
        End Get
    End Property

    ''' <summary>Un nom : mot, [crochet] ou chaîne, sans regard à la casse.</summary>
    Public ReadOnly Property Nom As String
        Get
            Return Valeur
        End Get
    End Property
End Class

Public Module Lexique

    Private ReadOnly Debuts As New HashSet(Of String) From {"USE", "CREATE", "DROP", "ALTER", "BACKUP", "RESTORE", "SELECT", "INSERT", "UPDATE", "DELETE", "IF", "EXEC", "EXECUTE", "DBCC", "SET"}

    Public Function F_Jetons(ByVal Lot As String) As List(Of Jeton)
        Dim Liste As New List(Of Jeton)
        Dim i As Integer = 0
        While i < Lot.Length
            Dim c As Char = Lot(i)
            Dim Debut As Integer = i
            If Char.IsWhiteSpace(c) Then
                i += 1
                Continue While
            ElseIf c = "-"c AndAlso i + 1 < Lot.Length AndAlso Lot(i + 1) = "-"c Then
                While i < Lot.Length AndAlso Lot(i) <> vbLf : i += 1 : End While
                Continue While
            ElseIf c = "'"c OrElse ((c = "N"c Or c = "n"c) AndAlso i + 1 < Lot.Length AndAlso Lot(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim Valeur As New StringBuilder
                i += 1
                Do
                    If i >= Lot.Length Then Throw New ErreurSql(105, "Unclosed quotation mark after the character string '" & Valeur.ToString() & "'.")
                    If Lot(i) = "'"c Then
                        If i + 1 < Lot.Length AndAlso Lot(i + 1) = "'"c Then
                            Valeur.Append("'"c) : i += 2
                        Else
                            i += 1 : Exit Do
                        End If
                    Else
                        Valeur.Append(Lot(i)) : i += 1
                    End If
                Loop
                Liste.Add(New Jeton With {.Genre = GenreJeton.Chaine, .Texte = Lot.Substring(Debut, i - Debut), .Valeur = Valeur.ToString()})
            ElseIf c = "["c Then
                Dim Fin As Integer = Lot.IndexOf("]"c, i)
                While Fin + 1 < Lot.Length AndAlso Lot(Fin + 1) = "]"c
                    Fin = Lot.IndexOf("]"c, Fin + 2)
                End While
                If Fin < 0 Then Throw New ErreurSql(105, "Unclosed quotation mark after the character string '" & Lot.Substring(i) & "'.")
                Liste.Add(New Jeton With {.Genre = GenreJeton.Crochet, .Texte = Lot.Substring(i, Fin + 1 - i), .Valeur = Lot.Substring(i + 1, Fin - i - 1).Replace("]]", "]")})
                i = Fin + 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                While i < Lot.Length AndAlso (Char.IsLetterOrDigit(Lot(i)) OrElse Lot(i) = "_"c OrElse Lot(i) = "$"c OrElse Lot(i) = "#"c) : i += 1 : End While
                Liste.Add(New Jeton With {.Genre = GenreJeton.Mot, .Texte = Lot.Substring(Debut, i - Debut), .Valeur = Lot.Substring(Debut, i - Debut)})
            ElseIf c = "@"c Then
                i += 1
                While i < Lot.Length AndAlso (Char.IsLetterOrDigit(Lot(i)) OrElse Lot(i) = "_"c OrElse Lot(i) = "@"c) : i += 1 : End While
                Liste.Add(New Jeton With {.Genre = GenreJeton.Variable, .Texte = Lot.Substring(Debut, i - Debut), .Valeur = Lot.Substring(Debut, i - Debut)})
            ElseIf Char.IsDigit(c) Then
                ' A binary constant such as 0x1F becomes the number 0 followed by the word x1F
                ' here, whereas SQL Server reads it as one literal.
                While i < Lot.Length AndAlso (Char.IsDigit(Lot(i)) OrElse Lot(i) = "."c) : i += 1 : End While
                Liste.Add(New Jeton With {.Genre = GenreJeton.Nombre, .Texte = Lot.Substring(Debut, i - Debut), .Valeur = Lot.Substring(Debut, i - Debut)})
            Else
                Dim Deux As String = If(i + 1 < Lot.Length, Lot.Substring(i, 2), "")
                Dim Longueur As Integer = If(Deux = "<>" OrElse Deux = "<=" OrElse Deux = ">=" OrElse Deux = "!=", 2, 1)
                ' A double-quoted name falls here and its quote marks become one-character
                ' symbols, whereas SQL Server with QUOTED_IDENTIFIER ON reads "name" as one
                ' identifier.
                Liste.Add(New Jeton With {.Genre = GenreJeton.Symbole, .Texte = Lot.Substring(i, Longueur), .Valeur = Lot.Substring(i, Longueur)})
                i += Longueur
            End If
        End While
        Return Liste
    End Function

    ''' <summary>
    ''' Coupe le lot en instructions : un mot de début au niveau 0 des parenthèses en ouvre une
    ''' nouvelle, sauf SET dans UPDATE ou ALTER. "IF EXISTS (...)" forme une instruction, celle qui
    ''' suit est son corps.
    ''' </summary>
    Public Function F_Instructions(ByVal Jetons As List(Of Jeton)) As List(Of List(Of Jeton))
        Dim Instructions As New List(Of List(Of Jeton))
        Dim Courante As New List(Of Jeton)
        Dim Profondeur As Integer = 0
        For Each J As Jeton In Jetons
            If J.Texte = ";" AndAlso Profondeur = 0 Then
                If Courante.Count > 0 Then Instructions.Add(Courante)
                Courante = New List(Of Jeton)
                Continue For
            End If
            If Profondeur = 0 AndAlso Courante.Count > 0 AndAlso Debuts.Contains(J.Majuscule) Then
                Dim Premier As String = Courante(0).Majuscule
                Dim Suite As Boolean = J.Majuscule = "SET" AndAlso (Premier = "UPDATE" OrElse Premier = "ALTER")
                If Not Suite Then
                    Instructions.Add(Courante)
                    Courante = New List(Of Jeton)
                End If
            End If
            If J.Texte = "(" Then Profondeur += 1
            If J.Texte = ")" Then Profondeur -= 1
            Courante.Add(J)
        Next
        If Courante.Count > 0 Then Instructions.Add(Courante)
        Return Instructions
    End Function

End Module
