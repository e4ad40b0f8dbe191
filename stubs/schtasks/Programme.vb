' Stand-in for the Windows Task Scheduler's command line (schtasks.exe), for SauveBaseSQL's tries
' and tests: "/Create" records the task, every switch but /RP, as one line of the tasks file named
' by the SCHTASKS_TACHES setting (default: taches.txt beside this program). It schedules nothing.
Imports System.IO

Module Programme

    Private ReadOnly SansValeur As String() = {"/F", "/Z", "/V1", "/NP", "/IT", "/HRESULT"}

    Function Main(ByVal Arguments As String()) As Integer
        If Arguments.Length = 0 OrElse Not String.Equals(Arguments(0), "/Create", StringComparison.OrdinalIgnoreCase) Then
            Console.Error.WriteLine("ERROR: Invalid argument/option - '" & String.Join(" ", Arguments) & "'.")
            Return 1
        End If

        Dim Options As New List(Of String)
        Dim Nom As String = Nothing
        Dim Commande As String = Nothing
        Dim i As Integer = 1
        While i < Arguments.Length
            Dim Option1 As String = Arguments(i).ToUpperInvariant()
            Dim Valeur As String = If(i + 1 < Arguments.Length AndAlso Not SansValeur.Contains(Option1), Arguments(i + 1), Nothing)
            If Valeur IsNot Nothing Then i += 1
            If Option1 = "/TN" Then Nom = Valeur
            If Option1 = "/TR" Then Commande = Valeur
            If Option1 <> "/RP" Then Options.Add(Option1 & If(Valeur Is Nothing, "", " " & Valeur))
            i += 1
        End While

        If Nom Is Nothing OrElse Commande Is Nothing Then
            Console.Error.WriteLine("ERROR: Invalid syntax. Mandatory option '" & If(Nom Is Nothing, "/TN", "/TR") & "' is missing.")
            Return 1
        End If

        Dim Fichier As String = Environment.GetEnvironmentVariable("SCHTASKS_TACHES")
        If String.IsNullOrEmpty(Fichier) Then Fichier = Path.Combine(AppContext.BaseDirectory, "taches.txt")
        File.AppendAllLines(Fichier, {String.Join(vbTab, Options)})
        Console.WriteLine("SUCCESS: The scheduled task """ & Nom & """ has successfully been created.")
        Return 0
    End Function

End Module
