' Stand-in for SQL Server (SauveBaseSQL tests and tries): listens on 127.0.0.1 and speaks TDS 7.1
' to the FreeTDS ODBC driver. Settings: --port N (14330) and --donnees FOLDER (the databases, the
' catalogue). It is not SQL Server: it does only what SauveBaseSQL and its tests send.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Programme

    Sub Main(ByVal Arguments As String())
        Dim Port As Integer = 14330
        Dim DossierDonnees As String = "donnees"
        For i As Integer = 0 To Arguments.Length - 2
            If Arguments(i) = "--port" Then Port = CInt(Arguments(i + 1))
            If Arguments(i) = "--donnees" Then DossierDonnees = Arguments(i + 1)
        Next

        Moteur.S_Initialisation(DossierDonnees)
        Dim Ecoute As New TcpListener(IPAddress.Loopback, Port)
        Ecoute.Start()
        Console.WriteLine("Stand-in SQL Server à l'écoute sur 127.0.0.1:" & Port & ", données dans " & Moteur.DossierDonnees)

        Do
            Dim Client As TcpClient = Ecoute.AcceptTcpClient()
            Dim Fil As New Thread(Sub() Call New SessionTds(Client).S_Servir())
            Fil.IsBackground = True
            Fil.Start()
        Loop
    End Sub

End Module
