' Stand-in for SQL Server: one client connection, the TDS 7.1 packets and tokens as FreeTDS
' speaks them (PRELOGIN, LOGIN7, SQL batch, RPC sp_executesql, ATTENTION).
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Serves one connection on its own thread: each message is read whole, dispatched on its packet
''' type to login, batch or RPC handling, and answered through a Reponse; the session is released
''' when the client leaves.
''' </summary>
Public Class SessionTds

    Private ReadOnly Client As TcpClient
    Private ReadOnly Flux As NetworkStream
    Private TaillePaquet As Integer = 4096
    Private Session As SessionSql

    Public Sub New(ByVal ClientTcp As TcpClient)
        Client = ClientTcp
        Flux = Client.GetStream()
    End Sub

    Public Sub S_Servir()
        Try
            Do
                Dim TypePaquet As Byte
                Dim Message As Byte() = F_LectureMessage(TypePaquet)
                If Message Is Nothing Then Exit Do
                Select Case TypePaquet
                    Case &H12
                        S_EnvoiPrelogin()
                    Case &H10
                        If Not F_Login(Message) Then Exit Do
                    Case &H1
                        Dim Rep As New Reponse(False)
                        Moteur.S_ExecutionLot(Session, Encoding.Unicode.GetString(Message), Nothing, Rep)
                        S_Envoi(Rep.F_Terminer())
                    Case &H3
                        S_Rpc(Message)
                    Case &H6
                        Dim Rep As New Reponse(False)
                        Rep.S_Done(&HFD, &H20, 0)
                        S_Envoi(Rep.F_Octets())
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("Stand-in SQL Server : " & ex.ToString())
        Finally
            If Session IsNot Nothing Then Moteur.S_FinSession(Session)
            Client.Close()
        End Try
    End Sub

    ''' <summary>Lit un message entier (un ou plusieurs paquets jusqu'au bit EOM).</summary>
    Private Function F_LectureMessage(ByRef TypePaquet As Byte) As Byte()
        Dim Contenu As New MemoryStream
        Dim Entete(7) As Byte
        Do
            If Not F_LectureExacte(Entete, 8) Then Return Nothing
            TypePaquet = Entete(0)
            Dim Longueur As Integer = (CInt(Entete(2)) << 8) Or Entete(3)
            Dim Corps(Longueur - 9) As Byte
            If Not F_LectureExacte(Corps, Longueur - 8) Then Return Nothing
            Contenu.Write(Corps, 0, Longueur - 8)
            If (Entete(1) And 1) = 1 Then Return Contenu.ToArray()
        Loop
    End Function

    Private Function F_LectureExacte(ByVal Tampon As Byte(), ByVal Nombre As Integer) As Boolean
        Dim Lus As Integer = 0
        While Lus < Nombre
            Dim n As Integer = Flux.Read(Tampon, Lus, Nombre - Lus)
            If n = 0 Then Return False
            Lus += n
        End While
        Return True
    End Function

    ''' <summary>Envoie une réponse (type 4) découpée en paquets de la taille négociée.</summary>
    Private Sub S_Envoi(ByVal Donnees As Byte())
        Dim Position As Integer = 0
        Dim Numero As Byte = 1
        Do
            Dim Taille As Integer = Math.Min(TaillePaquet - 8, Donnees.Length - Position)
            Dim Dernier As Boolean = Position + Taille >= Donnees.Length
            Dim Paquet(Taille + 7) As Byte
            Paquet(0) = 4
            Paquet(1) = If(Dernier, CByte(1), CByte(0))
            Paquet(2) = CByte((Taille + 8) >> 8)
            Paquet(3) = CByte((Taille + 8) And &HFF)
            ' SPID bytes stay zero, whereas SQL Server puts the session's identifier in every
            ' response packet header.
            Paquet(6) = Numero
            Array.Copy(Donnees, Position, Paquet, 8, Taille)
            Flux.Write(Paquet, 0, Paquet.Length)
            Position += Taille
            Numero = CByte((Numero + 1) And &HFF)
            If Dernier Then Exit Do
        Loop
    End Sub

    Private Sub S_EnvoiPrelogin()
        ' VERSION, ENCRYPTION (2 = non prise en charge), INSTOPT, THREADID, MARS, fin.
        Dim Options As New MemoryStream
        Dim Valeurs As New MemoryStream
        Dim Liste = New(Jeton As Byte, Valeur As Byte())() {(0, New Byte() {8, 0, 7, &HF7, 0, 0}), (1, New Byte() {2}), (2, New Byte() {0}), (3, New Byte() {}), (4, New Byte() {0})}
        Dim Decalage As Integer = Liste.Length * 5 + 1
        For Each Opt In Liste
            Options.WriteByte(Opt.Jeton)
            Options.WriteByte(CByte(Decalage >> 8)) : Options.WriteByte(CByte(Decalage And &HFF))
            Options.WriteByte(0) : Options.WriteByte(CByte(Opt.Valeur.Length))
            Valeurs.Write(Opt.Valeur, 0, Opt.Valeur.Length)
            Decalage += Opt.Valeur.Length
        Next
        Options.WriteByte(&HFF)
        Valeurs.WriteTo(Options)
        S_Envoi(Options.ToArray())
    End Sub

    ''' <summary>LOGIN7 : tout utilisateur est accepté ; la base demandée devient la base courante.</summary>
    Private Function F_Login(ByVal Message As Byte()) As Boolean
        Dim Chaine = Function(Position As Integer) Encoding.Unicode.GetString(Message, BitConverter.ToUInt16(Message, Position), BitConverter.ToUInt16(Message, Position + 2) * 2)
        ' The client's packet size is simply adopted and no packet-size or collation ENVCHANGE is
        ' sent back, unlike SQL Server.
        TaillePaquet = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(Message, 8)))
        Dim Rep As New Reponse(False)
        Dim NomBase As String = Chaine(68)
        ' An empty database name falls back to master, not to the login's default database as in
        ' SQL Server.
        If NomBase = "" Then NomBase = "master"
        Dim Base As BaseSql = Moteur.F_Base(NomBase)
        If Base Is Nothing Then
            Rep.S_Message(&HAA, 4060, 1, 11, "Cannot open database """ & NomBase & """ requested by the login. The login failed.")
            Rep.S_Message(&HAA, 18456, 1, 14, "Login failed for user '" & Chaine(40) & "'.")
            Rep.S_Done(&HFD, 2, 0)
            S_Envoi(Rep.F_Octets())
            Return False
        End If
        Session = Moteur.F_NouvelleSession(Base.Nom, Chaine(40), Chaine(36), Chaine(48))
        Rep.S_EnvChange(1, Base.Nom, "master")
        Rep.S_Message(&HAB, 5701, 2, 0, "Changed database context to '" & Base.Nom & "'.")
        Rep.S_LoginAck()
        Rep.S_Done(&HFD, 0, 0)
        S_Envoi(Rep.F_Octets())
        Return True
    End Function

    ''' <summary>
    ''' RPC : sp_executesql (ProcID 10) avec l'instruction, la définition des paramètres puis
    ''' leurs valeurs, dans l'ordre de la définition.
    ''' </summary>
    Private Sub S_Rpc(ByVal Message As Byte())
        Dim Lecteur As New BinaryReader(New MemoryStream(Message), Encoding.Unicode)
        ' The procedure name or ID is read and discarded, so every RPC runs as sp_executesql,
        ' unlike SQL Server, which runs the procedure named.
        Dim LongueurNom As Integer = Lecteur.ReadUInt16()
        If LongueurNom = &HFFFF Then
            Lecteur.ReadUInt16()
        Else
            Lecteur.ReadBytes(LongueurNom * 2)
        End If
        Lecteur.ReadUInt16()
        Dim Valeurs As New List(Of Object)
        While Lecteur.BaseStream.Position < Lecteur.BaseStream.Length
            Lecteur.ReadBytes(Lecteur.ReadByte() * 2)
            Lecteur.ReadByte()
            Valeurs.Add(F_LectureValeurRpc(Lecteur))
        End While

        Dim Parametres As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If Valeurs.Count > 1 AndAlso Not IsDBNull(Valeurs(1)) Then
            Dim Noms As String() = CStr(Valeurs(1)).Split(","c)
            For i As Integer = 2 To Valeurs.Count - 1
                Parametres(Noms(i - 2).Trim().Split(" "c)(0)) = Valeurs(i)
            Next
        End If
        Dim Rep As New Reponse(True)
        Moteur.S_ExecutionLot(Session, CStr(Valeurs(0)), Parametres, Rep)
        Rep.S_FinProcedure()
        S_Envoi(Rep.F_Terminer())
    End Sub

    Private Shared Function F_LectureValeurRpc(ByVal Lecteur As BinaryReader) As Object
        Dim TypeDonnee As Byte = Lecteur.ReadByte()
        Select Case TypeDonnee
            Case &H63, &H23
                Lecteur.ReadInt32() : Lecteur.ReadBytes(5)
                Dim Longueur As Integer = Lecteur.ReadInt32()
                If Longueur < 0 Then Return DBNull.Value
                Dim Octets As Byte() = Lecteur.ReadBytes(Longueur)
                Return If(TypeDonnee = &H63, Encoding.Unicode.GetString(Octets), Encoding.Latin1.GetString(Octets))
            Case &HE7, &HA7, &HEF, &HAF
                Lecteur.ReadUInt16() : Lecteur.ReadBytes(5)
                Dim Longueur As Integer = Lecteur.ReadUInt16()
                If Longueur = &HFFFF Then Return DBNull.Value
                Dim Octets As Byte() = Lecteur.ReadBytes(Longueur)
                Return If(TypeDonnee = &HE7 Or TypeDonnee = &HEF, Encoding.Unicode.GetString(Octets), Encoding.Latin1.GetString(Octets))
            Case &H26
                Lecteur.ReadByte()
                Select Case Lecteur.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 1 : Return CLng(Lecteur.ReadByte())
                    Case 2 : Return CLng(Lecteur.ReadInt16())
                    Case 4 : Return CLng(Lecteur.ReadInt32())
                    Case Else : Return Lecteur.ReadInt64()
                End Select
            Case &H38
                Return CLng(Lecteur.ReadInt32())
            Case Else
                ' Parameter types other than these raise an error here, whereas SQL Server accepts
                ' them.
                Throw New NotSupportedException("Type de paramètre RPC non pris en charge : " & TypeDonnee)
        End Select
    End Function

End Class
