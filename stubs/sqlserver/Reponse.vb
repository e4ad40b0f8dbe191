' Stand-in for SQL Server: writes the tokens of a TDS 7.1 response (DONE, ERROR/INFO, ENVCHANGE,
' LOGINACK, COLMETADATA/ROW, RETURNSTATUS).
Imports System.IO
Imports System.Text

''' <summary>
''' Builds a TDS response in memory, holding each statement's DONE until the next token decides its
''' more-results bit.
''' </summary>
Public Class Reponse

    Private ReadOnly Sortie As New MemoryStream
    Private ReadOnly Ecrivain As New BinaryWriter(Sortie, Encoding.Unicode)
    Private ReadOnly DansProcedure As Boolean
    Private FinEnAttente As Boolean
    Private StatutEnAttente As Integer
    Private CompteEnAttente As Integer
    Public EnErreur As Boolean

    Public Sub New(ByVal ReponseProcedure As Boolean)
        DansProcedure = ReponseProcedure
    End Sub

    Public Function F_Octets() As Byte()
        Return Sortie.ToArray()
    End Function

    ''' <summary>La fin d'une instruction : le DONE attend de savoir si une autre suit.</summary>
    Public Sub S_FinInstruction(ByVal AvecCompte As Boolean, ByVal Compte As Integer)
        S_Vider()
        FinEnAttente = True
        StatutEnAttente = If(AvecCompte, &H10, 0) Or If(EnErreur, 2, 0)
        CompteEnAttente = Compte
    End Sub

    Private Sub S_Vider()
        If FinEnAttente Then
            FinEnAttente = False
            S_Done(If(DansProcedure, &HFF, &HFD), StatutEnAttente Or 1, CompteEnAttente)
        End If
    End Sub

    Public Function F_Terminer() As Byte()
        If FinEnAttente Then
            FinEnAttente = False
            S_Done(&HFD, StatutEnAttente, CompteEnAttente)
        ElseIf Not DansProcedure Then
            S_Done(&HFD, If(EnErreur, 2, 0), 0)
        End If
        Return F_Octets()
    End Function

    Public Sub S_FinProcedure()
        S_Vider()
        Ecrivain.Write(CByte(&H79))
        Ecrivain.Write(0)
        S_Done(&HFE, If(EnErreur, 2, 0), 0)
    End Sub

    Public Sub S_Done(ByVal Jeton As Integer, ByVal Statut As Integer, ByVal Compte As Integer)
        Ecrivain.Write(CByte(Jeton))
        Ecrivain.Write(CUShort(Statut))
        ' The current-command field is the same fixed value for every statement, whereas SQL
        ' Server sets it according to the statement that ran.
        Ecrivain.Write(CUShort(&HC1))
        Ecrivain.Write(Compte)
    End Sub

    Private Shared Sub S_BVarchar(ByVal Ecr As BinaryWriter, ByVal Texte As String)
        Ecr.Write(CByte(Texte.Length))
        Ecr.Write(Encoding.Unicode.GetBytes(Texte))
    End Sub

    Private Sub S_Jeton(ByVal Jeton As Byte, ByVal Contenu As MemoryStream)
        S_Vider()
        Ecrivain.Write(Jeton)
        Ecrivain.Write(CUShort(Contenu.Length))
        Ecrivain.Write(Contenu.ToArray())
    End Sub

    ''' <summary>ERROR (&amp;HAA) ou INFO (&amp;HAB).</summary>
    Public Sub S_Message(ByVal Jeton As Byte, ByVal Numero As Integer, ByVal Etat As Byte, ByVal Classe As Byte, ByVal Texte As String)
        Dim Contenu As New MemoryStream
        Dim Ecr As New BinaryWriter(Contenu)
        Ecr.Write(Numero)
        Ecr.Write(Etat)
        Ecr.Write(Classe)
        Ecr.Write(CUShort(Texte.Length))
        Ecr.Write(Encoding.Unicode.GetBytes(Texte))
        ' Server name is the machine name, the procedure name is empty and the line number is
        ' always 1, unlike SQL Server, which reports the line where the message arose.
        S_BVarchar(Ecr, Environment.MachineName)
        S_BVarchar(Ecr, "")
        Ecr.Write(CUShort(1))
        S_Jeton(Jeton, Contenu)
    End Sub

    Public Sub S_Erreur(ByVal Numero As Integer, ByVal Texte As String)
        S_Message(&HAA, Numero, 1, 16, Texte)
        EnErreur = True
    End Sub

    Public Sub S_EnvChange(ByVal TypeChangement As Byte, ByVal Nouveau As String, ByVal Ancien As String)
        Dim Contenu As New MemoryStream
        Dim Ecr As New BinaryWriter(Contenu)
        Ecr.Write(TypeChangement)
        S_BVarchar(Ecr, Nouveau)
        S_BVarchar(Ecr, Ancien)
        S_Jeton(&HE3, Contenu)
    End Sub

    Public Sub S_LoginAck()
        Dim Contenu As New MemoryStream
        Dim Ecr As New BinaryWriter(Contenu)
        Ecr.Write(CByte(1))
        Ecr.Write(New Byte() {&H71, 0, 0, 1})
        S_BVarchar(Ecr, "Microsoft SQL Server")
        Ecr.Write(New Byte() {8, 0, 7, &HF7})
        S_Jeton(&HAD, Contenu)
    End Sub

    ''' <summary>
    ''' COLMETADATA puis une ROW par ligne : une colonne dont toutes les valeurs sont des entiers
    ''' 32 bits est INT, les autres NVARCHAR.
    ''' </summary>
    Public Sub S_Resultat(ByVal Noms As List(Of String), ByVal Lignes As List(Of Object()))
        S_Vider()
        ' Only INT or NVARCHAR columns are declared, never the real column types SQL Server would
        ' send.
        Dim Entiers(Noms.Count - 1) As Boolean
        For c As Integer = 0 To Noms.Count - 1
            Entiers(c) = Lignes.All(Function(l) IsDBNull(l(c)) OrElse (TypeOf l(c) Is Long AndAlso CLng(l(c)) >= Integer.MinValue AndAlso CLng(l(c)) <= Integer.MaxValue))
        Next
        Ecrivain.Write(CByte(&H81))
        Ecrivain.Write(CUShort(Noms.Count))
        For c As Integer = 0 To Noms.Count - 1
            Ecrivain.Write(CUShort(0))
            Ecrivain.Write(CUShort(1))
            If Entiers(c) Then
                Ecrivain.Write(New Byte() {&H26, 4})
            Else
                Ecrivain.Write(CByte(&HE7))
                Ecrivain.Write(CUShort(8000))
                Ecrivain.Write(New Byte() {9, 4, &HD0, 0, &H34})
            End If
            S_BVarchar(Ecrivain, Noms(c))
        Next
        For Each Ligne As Object() In Lignes
            Ecrivain.Write(CByte(&HD1))
            For c As Integer = 0 To Noms.Count - 1
                If Entiers(c) Then
                    If IsDBNull(Ligne(c)) Then
                        Ecrivain.Write(CByte(0))
                    Else
                        Ecrivain.Write(CByte(4))
                        Ecrivain.Write(CInt(Ligne(c)))
                    End If
                ElseIf IsDBNull(Ligne(c)) Then
                    Ecrivain.Write(CUShort(&HFFFF))
                Else
                    Dim Octets As Byte() = Encoding.Unicode.GetBytes(Left(Convert.ToString(Ligne(c), Globalization.CultureInfo.InvariantCulture), 4000))
                    Ecrivain.Write(CUShort(Octets.Length))
                    Ecrivain.Write(Octets)
                End If
            Next
        Next
    End Sub

End Class
