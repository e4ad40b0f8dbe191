Option Explicit On
Option Strict On

Imports System.IO

''' <summary>
''' Lecture et écriture d'un fichier INI en code managé, à la manière des fichiers de profil
''' Windows : sections et clés sans regard à la casse, valeurs rendues sans espaces autour, valeur
''' par défaut pour un fichier, une section, une clé absente ou un nombre illisible.
''' </summary>
Public Class INIReader

    Private ReadOnly NomFichier As String

    Public Sub New(ByVal NomFichierIni As String)
        NomFichier = NomFichierIni
    End Sub

    Private Function F_LectureLignes() As List(Of String)
        If File.Exists(NomFichier) Then Return New List(Of String)(File.ReadAllLines(NomFichier, System.Text.Encoding.Default))
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Rend l'indice de la ligne de la clé (-1 si absente) ; FinSection reçoit l'indice où
    ''' insérer une clé nouvelle (-1 si la section est absente).
    ''' </summary>
    Private Function F_RechercheCle(ByVal Lignes As List(Of String), ByVal Section As String, ByVal Cle As String, ByRef FinSection As Integer) As Integer
        Dim DansSection As Boolean = False
        Dim Ligne As String
        FinSection = -1
        For i As Integer = 0 To Lignes.Count - 1
            Ligne = Lignes(i).Trim()
            If Ligne.StartsWith("[") AndAlso Ligne.Contains("]") Then
                DansSection = String.Equals(Ligne.Substring(1, Ligne.IndexOf("]") - 1).Trim(), Section, StringComparison.OrdinalIgnoreCase)
                If DansSection Then FinSection = i + 1
            ElseIf DansSection AndAlso Ligne <> "" AndAlso Not Ligne.StartsWith(";") Then
                FinSection = i + 1
                If Ligne.Contains("=") AndAlso String.Equals(Ligne.Substring(0, Ligne.IndexOf("=")).Trim(), Cle, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next
        Return -1
    End Function

    Public Function ReadString(ByVal Section As String, ByVal Cle As String, ByVal Defaut As String) As String
        Dim Lignes As List(Of String) = F_LectureLignes()
        Dim FinSection As Integer
        Dim Indice As Integer = F_RechercheCle(Lignes, Section, Cle, FinSection)
        If Indice < 0 Then Return Defaut
        Return Lignes(Indice).Substring(Lignes(Indice).IndexOf("=") + 1).Trim()
    End Function

    Public Function ReadInteger(ByVal Section As String, ByVal Cle As String, ByVal Defaut As Integer) As Integer
        Dim Valeur As Integer
        If Integer.TryParse(ReadString(Section, Cle, ""), Valeur) Then Return Valeur
        Return Defaut
    End Function

    Public Function ReadLong(ByVal Section As String, ByVal Cle As String, ByVal Defaut As Long) As Long
        Dim Valeur As Long
        If Long.TryParse(ReadString(Section, Cle, ""), Valeur) Then Return Valeur
        Return Defaut
    End Function

    ''' <summary>
    ''' Remplace la valeur de la clé sur place ; crée le fichier, la section ou la clé au besoin et
    ''' garde toutes les autres lignes.
    ''' </summary>
    Public Sub Write(ByVal Section As String, ByVal Cle As String, ByVal Valeur As String)
        Dim Lignes As List(Of String) = F_LectureLignes()
        Dim FinSection As Integer
        Dim Indice As Integer = F_RechercheCle(Lignes, Section, Cle, FinSection)
        If Indice >= 0 Then
            Lignes(Indice) = Lignes(Indice).Substring(0, Lignes(Indice).IndexOf("=") + 1) & Valeur
        ElseIf FinSection >= 0 Then
            Lignes.Insert(FinSection, Cle & "=" & Valeur)
        Else
            Lignes.Add("[" & Section & "]")
            Lignes.Add(Cle & "=" & Valeur)
        End If
        File.WriteAllLines(NomFichier, Lignes.ToArray(), System.Text.Encoding.Default)
    End Sub

End Class
