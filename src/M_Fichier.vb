' Provides file and folder helpers for a Windows Forms program. They clean file names, list, move,
' rename and purge files, and build paths to the .ini, .Log or .Mdb files that share the
' executable's name. They also read and write text in several encodings and open the log or ini
' file in Notepad. Most functions return the text "OK" on success, or the message that
' F_InterceptionErreurs gives back for a caught exception, and callers chain them by stopping at
' the first result that is not "OK". The Boolean and string helpers return False or "" on error
' instead. The Sub procedures have no error handling, so their exceptions reach the caller. The
' keyboard handler must record key state in shared flags before the double-click handler reads
' those flags to choose between showing the log, showing the ini file, or deleting the log.
Imports System
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Collections.ObjectModel
Imports System.Data.DataSet
Imports System.Data.DataTable
Imports System.Data.DataColumn


Module M_Fichier

    ''' <summary>
    ''' Trims the name, then replaces each of the nine characters \ / : * ? " &lt; &gt; | with an
    ''' underscore. The cleaned name comes back through the ByRef NomFiltrer, and the return value
    ''' carries only the status. For example " a/b:c.txt " becomes "a_b_c.txt". Dots and inner
    ''' spaces are kept, and an empty input gives an empty name with "OK".
    ''' </summary>
    Public Function F_FiltreNomFichierInterdit(ByVal NomOrigine As String, ByRef NomFiltrer As String) As String
        Dim Msg As String
        Msg = "OK"

        Try
            NomFiltrer = Replace(Trim(NomOrigine), "\", "_")
            NomFiltrer = Replace(NomFiltrer, "/", "_")
            NomFiltrer = Replace(NomFiltrer, ":", "_")
            NomFiltrer = Replace(NomFiltrer, "*", "_")
            NomFiltrer = Replace(NomFiltrer, "?", "_")
            NomFiltrer = Replace(NomFiltrer, """", "_")
            NomFiltrer = Replace(NomFiltrer, "<", "_")
            NomFiltrer = Replace(NomFiltrer, ">", "_")
            NomFiltrer = Replace(NomFiltrer, "|", "_")

            F_FiltreNomFichierInterdit = Msg

            Exit Function

        Catch ex As Exception
            F_FiltreNomFichierInterdit = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Renames the file described by the shared TypFichImport record, putting a timestamp before
    ''' its name and a lower-cased extension after it. RenameFile takes a bare name, so the file
    ''' stays in its folder. With NomFichier "rapport" and ExtensionFichier "CSV", the new name has
    ''' the form yyyyMMdd_HHmmss_rapport.csv. The two branches avoid a doubled dot when NomFichier
    ''' already ends with ".", as in "rapport.".
    ''' </summary>
    Public Function F_RenommageFichierTelecharger() As String
        Dim Msg As String
        Dim NomCompletFichier As String
        Msg = "OK"

        Try

            If Right(TypFichImport.NomFichier, 1) = "." Then
                NomCompletFichier = Format(Now, "yyyyMMdd_HHmmss") & "_" & TypFichImport.NomFichier & LCase(TypFichImport.ExtensionFichier)
            Else
                NomCompletFichier = Format(Now, "yyyyMMdd_HHmmss") & "_" & TypFichImport.NomFichier & "." & LCase(TypFichImport.ExtensionFichier)
            End If

            ' TypFichImport.NomCompletFichier must hold the current full path. The record is not
            ' changed here, so after the rename it still names the old path.
            My.Computer.FileSystem.RenameFile(TypFichImport.NomCompletFichier, NomCompletFichier)

            F_RenommageFichierTelecharger = Msg

            Exit Function

        Catch ex As Exception
            F_RenommageFichierTelecharger = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Fills the ByRef TabFichier with the bare names of the top-level files in DossierSource that
    ''' match "*." plus the extension. Subfolders are not searched. These names are the form
    ''' F_DeplacementListeFichier expects.
    ''' </summary>
    Public Function F_RechercheListeFichier(ByVal DossierSource As String, ByVal ExtensionFichier As String, ByRef TabFichier() As String) As String
        Dim Msg As String
        Dim ListeFichiers As ReadOnlyCollection(Of String)
        Dim indice As Integer

        Msg = "OK"
        ' indice starts at -1 so that the first increment in the loop writes slot 0.
        indice = -1
        Try
            ListeFichiers = My.Computer.FileSystem.GetFiles(DossierSource, FileIO.SearchOption.SearchTopLevelOnly, "*." & ExtensionFichier)
            ' An empty folder gives Count 0, so the ReDim sets an upper bound of -1 and leaves an
            ' empty array. For loops using UBound on that array then run zero times.
            ReDim TabFichier(ListeFichiers.Count - 1)
            For Each NomCompletFichier As String In ListeFichiers
                indice = indice + 1
                TabFichier(indice) = F_DecrypteNomFichierSeul(NomCompletFichier)
            Next
            F_RechercheListeFichier = Msg
            Exit Function

        Catch ex As Exception
            F_RechercheListeFichier = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Deletes the top-level files in CheminFichierLocal whose name contains PrefixeFichier
    ''' anywhere (the pattern starts with *) and that have the given extension, once they are older
    ''' than NbJoursHistoriqueAGarder days. If one deletion fails, the loop stops and the remaining
    ''' files are left unchecked.
    ''' </summary>
    Public Function F_SuppressionAncienFichier(ByVal PrefixeFichier As String, ByVal CheminFichierLocal As String, ByVal NbJoursHistoriqueAGarder As Integer, ByVal ExtensionFichier As String) As String
        Dim Msg As String
        Dim TypFileDossier As FileInfo

        Try
            Msg = "OK"

            If NbJoursHistoriqueAGarder = -1 Then                               'Le -1 permet de ne pas supprimer les anciens fichiers
                F_SuppressionAncienFichier = Msg
                Exit Function
            End If

            For Each NomCompletFichier As String In My.Computer.FileSystem.GetFiles(CheminFichierLocal, FileIO.SearchOption.SearchTopLevelOnly, "*" & PrefixeFichier & "*." & ExtensionFichier)

                TypFileDossier = My.Computer.FileSystem.GetFileInfo(NomCompletFichier)

                ' DateDiff with DateInterval.Day counts calendar-day boundaries, not 24-hour
                ' spans, and reads the age from CreationTime. With 7 days to keep, a file created
                ' eight calendar days ago is deleted and one created seven days ago stays. With 0,
                ' every matching file created before today is deleted.
                If DateDiff(DateInterval.Day, TypFileDossier.CreationTime, Now) > NbJoursHistoriqueAGarder Then
                    My.Computer.FileSystem.DeleteFile(NomCompletFichier)
                End If
            Next

            F_SuppressionAncienFichier = Msg
            Exit Function

        Catch ex As Exception
            F_SuppressionAncienFichier = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Returns a Boolean rather than a status text. An error is logged through
    ''' F_InterceptionErreurs and reported as False, the same answer as for a missing file.
    ''' </summary>
    Public Function F_TestExistenceFichier(ByVal NomFichier As String) As Boolean
        Dim Ok As Boolean
        Try
            Ok = My.Computer.FileSystem.FileExists(NomFichier)
            F_TestExistenceFichier = Ok
            Exit Function
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
            F_TestExistenceFichier = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Puts the status in the return value and the answer in the ByRef DossierExiste. If an
    ''' exception occurs, DossierExiste keeps whatever value the caller gave it, which is why
    ''' F_ConfirmeDossier sets it to False first.
    ''' </summary>
    Public Function F_TestExistenceDossier(ByVal NomDossier As String, ByRef DossierExiste As Boolean) As String
        Dim Msg As String
        Try
            Msg = "OK"

            DossierExiste = My.Computer.FileSystem.DirectoryExists(NomDossier)

            F_TestExistenceDossier = Msg
            Exit Function
        Catch ex As Exception
            F_TestExistenceDossier = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Makes sure NomDossier exists and creates it when absent. CreateDirectory also creates any
    ''' missing parent folders. If the existence check fails, its message is returned and no folder
    ''' is created.
    ''' </summary>
    Public Function F_ConfirmeDossier(ByVal NomDossier As String) As String
        Dim Msg As String
        Dim DossierExiste As Boolean

        Try
            Msg = "OK"
            DossierExiste = False

            Msg = F_TestExistenceDossier(NomDossier, DossierExiste)
            If Msg <> "OK" Then
                F_ConfirmeDossier = Msg
                Exit Function
            End If
            If DossierExiste = False Then
                My.Computer.FileSystem.CreateDirectory(NomDossier)
            End If
            F_ConfirmeDossier = Msg
            Exit Function
        Catch ex As Exception
            F_ConfirmeDossier = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Moves each bare name in TabFichier from the source folder to the target folder, joining
    ''' folder and name with a backslash. The loop stops at the first failed move and returns that
    ''' message. Files moved before the failure stay in the target. An array with upper bound -1
    ''' moves nothing and returns "OK".
    ''' </summary>
    Public Function F_DeplacementListeFichier(ByVal NomDossierSource As String, ByVal NomDossierCible As String, ByVal TabFichier() As String) As String
        Dim Msg As String
        Dim NomCompletFichierSource As String
        Dim NomCompletFichierCible As String
        Dim i As Integer

        Msg = "OK"
        Try
            For i = 0 To UBound(TabFichier)
                NomCompletFichierSource = NomDossierSource & "\" & TabFichier(i)
                NomCompletFichierCible = NomDossierCible & "\" & TabFichier(i)
                Msg = F_DeplacementFichier(NomCompletFichierSource, NomCompletFichierCible)
                If Msg <> "OK" Then
                    F_DeplacementListeFichier = Msg
                    Exit Function
                End If
            Next
            F_DeplacementListeFichier = Msg
            Exit Function
        Catch ex As Exception
            F_DeplacementListeFichier = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' With the overwrite flag set to True, MoveFile replaces a file already at the target path.
    ''' Any failure, such as a missing source, comes back as the text from F_InterceptionErreurs.
    ''' </summary>
    Public Function F_DeplacementFichier(ByVal FichierSource As String, ByVal FichierCible As String) As String
        Dim Msg As String

        Try
            Msg = "OK"
            My.Computer.FileSystem.MoveFile(FichierSource, FichierCible, True)
            F_DeplacementFichier = Msg
            Exit Function
        Catch ex As Exception
            F_DeplacementFichier = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' FileInfo.Name is the last segment of the path, so "C:\In\a.csv" gives "a.csv". FileInfo does
    ''' not need the file to exist. The empty-string test returns "" before FileInfo is built.
    ''' </summary>
    Public Function F_DecrypteNomFichierSeul(ByVal NomCompletFichier As String) As String
        Dim NomFich As String
        Dim TypeFich As FileInfo

        Try
            If NomCompletFichier = "" Then
                F_DecrypteNomFichierSeul = ""
                Exit Function
            End If
            TypeFich = My.Computer.FileSystem.GetFileInfo(NomCompletFichier)
            NomFich = TypeFich.Name
            F_DecrypteNomFichierSeul = NomFich
            Exit Function
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
            F_DecrypteNomFichierSeul = ""
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Returns the full parent folder of the path, not a file name: "C:\In\a.csv" gives "C:\In". An
    ''' empty input or an error gives "".
    ''' </summary>
    Public Function F_DecrypteNomDossierSeul(ByVal NomCompletFichier As String) As String
        Dim NomDossierSeul As String
        Dim TypeFich As FileInfo

        Try
            If NomCompletFichier = "" Then
                F_DecrypteNomDossierSeul = ""
                Exit Function
            End If
            TypeFich = My.Computer.FileSystem.GetFileInfo(NomCompletFichier)
            NomDossierSeul = TypeFich.DirectoryName
            F_DecrypteNomDossierSeul = NomDossierSeul
            Exit Function
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
            F_DecrypteNomDossierSeul = ""
            Exit Function
        End Try

    End Function

    Public Function F_EmplacementNomCompletFichier(ByVal TypeFichier As String) As String
        'Donne le nom complet d'un fichier créé à côté de l'exe et qui porte le nom de l'Exe
        'sous la forme : NOMEXE.Log, NOMEXE.ini ou NOMEXE.Mdb
        Dim NomCompletFichier As String
        Dim Ou As String
        Dim NomEXE As String
        NomCompletFichier = ""

        Try

            Ou = System.Reflection.Assembly.GetExecutingAssembly.Location()
            ' Cuts the last four characters of the assembly's full path, the extension with its
            ' dot. For example "C:\Appli\Outil.exe" becomes "C:\Appli\Outil", and the chosen
            ' suffix is then appended.
            NomEXE = Left(Ou, Len(Ou) - 4)

            ' UCase makes "Log", "log" and "LOG" equivalent. Any other type matches no case and
            ' leaves NomCompletFichier at "", the same value returned on error.
            Select Case UCase(TypeFichier)
                Case "INI"
                    NomCompletFichier = NomEXE & ".ini"
                Case "LOG"
                    NomCompletFichier = NomEXE & ".Log"
                Case "MDB"
                    NomCompletFichier = NomEXE & ".Mdb"
            End Select

            F_EmplacementNomCompletFichier = NomCompletFichier
            Exit Function

        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
            F_EmplacementNomCompletFichier = ""
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Starts the ODBC data source administrator, odbcad32.exe, and returns "OK" even when neither
    ''' copy of the program is found and nothing is started.
    ''' </summary>
    Public Function F_OuvertureGestionnaireConfigurationODBC() As String
        Dim NomCompletFichier32, NomCompletFichierNon32 As String
        Dim Msg As String
        Dim ExisteNon32, Existe32 As Boolean
        Dim WinDirectory As String
        Dim ExeODBC As String

        Msg = "OK"
        ExeODBC = "odbcad32.exe"
        Try
            ' SystemDirectory is the System32 folder, so its parent is the Windows folder from
            ' which both candidate paths are built.
            WinDirectory = Path.GetDirectoryName(Environment.SystemDirectory)
            NomCompletFichierNon32 = WinDirectory & "\System32\" & ExeODBC
            NomCompletFichier32 = WinDirectory & "\SysWOW64\" & ExeODBC

            ' The copy under SysWOW64, the 32-bit one on 64-bit Windows, is tried first. The
            ' System32 copy is used only when the SysWOW64 copy is absent.
            Existe32 = My.Computer.FileSystem.FileExists(NomCompletFichier32)
            If Existe32 = True Then
                Process.Start(NomCompletFichier32)
            Else
                ExisteNon32 = My.Computer.FileSystem.FileExists(NomCompletFichierNon32)
                If ExisteNon32 = True Then
                    Process.Start(NomCompletFichierNon32)
                End If
            End If
            F_OuvertureGestionnaireConfigurationODBC = Msg
            Exit Function
        Catch ex As Exception
            F_OuvertureGestionnaireConfigurationODBC = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns "" both for a missing file and on error. An existing empty file also gives "". The
    ''' existence check comes first because F_LectureFichierBinaire opens its stream before its own
    ''' Try. An exception from that opening is caught and logged by this function's Try.
    ''' </summary>
    Public Function F_TestEtLectureFichierBinaire(ByVal NomFichier As String) As String
        Dim Ok As Boolean
        Dim Lecture As String
        Try
            Ok = My.Computer.FileSystem.FileExists(NomFichier)
            If Ok = False Then
                F_TestEtLectureFichierBinaire = ""
                Exit Function
            End If
            Lecture = F_LectureFichierBinaire(NomFichier)
            F_TestEtLectureFichierBinaire = Lecture
            Exit Function
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
            F_TestEtLectureFichierBinaire = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file byte by byte and turns each byte into the character with the same code
    ''' (0 to 255), so the string length equals the byte count and no text decoding takes place. For
    ''' example, bytes 65 and 66 give "AB".
    ''' </summary>
    Public Function F_LectureFichierBinaire(ByVal NomFichier As String) As String
        'Binaire
        Dim FichImport As IO.FileStream
        Dim FichTemplate As IO.BinaryReader
        ' The stream is opened before the Try with FileShare.ReadWrite, so a file that another
        ' process holds open for writing can still be read. A failure to open reaches the caller
        ' uncaught.
        FichImport = New FileStream(NomFichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        FichTemplate = New BinaryReader(FichImport)

        Try

            Dim Taille As Long
            Taille = FichImport.Length

            FichTemplate.BaseStream.Seek(0, SeekOrigin.Begin)
            Dim indice As Long
            Dim Lecture As String
            Dim Octet As Byte

            Lecture = ""
            For indice = 0 To Taille - 1
                Octet = FichTemplate.ReadByte()
                Lecture = Lecture & ChrW(Octet)
            Next

            FichTemplate.Close()
            FichImport.Close()

            F_LectureFichierBinaire = Lecture

            Exit Function
        Catch ex As Exception
            ' Closing the BinaryReader also closes the FileStream under it, so the file is
            ' released on this path too.
            FichTemplate.Close()
            F_InterceptionErreurs(ex, "", "")
            F_LectureFichierBinaire = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Reads a text file line by line with the reader's default encoding, UTF-8 unless a byte order
    ''' mark says otherwise. ReadLine accepts CR, LF or CRLF, so every line ending in the result
    ''' becomes vbCrLf.
    ''' </summary>
    Public Function F_LectureFichier(ByVal NomFichier As String) As String
        Dim FichImport As IO.FileStream
        Dim FichTemplate As IO.StreamReader
        FichImport = New FileStream(NomFichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        FichTemplate = New StreamReader(FichImport)

        Dim Lecture As String

        Try
            Lecture = ""
            Dim MaLigne As String
            Dim Indice As Long
            MaLigne = ""
            Indice = 0
            ' The loop tests its condition after the body, so the last pass, where ReadLine
            ' returns Nothing, still appends a vbCrLf and still reports progress. For a file with
            ' lines "a" and "b", Lecture becomes "a" & vbCrLf & "b" & vbCrLf & vbCrLf, and the
            ' last counter shown is 3.
            Do
                Indice = Indice + 1
                MaLigne = FichTemplate.ReadLine
                Lecture = Lecture & MaLigne & vbCrLf
                S_EnCoursLabel(TraitementEnCours & " : Lignes traitées ", Indice, 0)
            Loop While (Not MaLigne Is Nothing)
            FichTemplate.Close()
            FichImport.Close()

            Lecture = F_EnleveDernierSeparateurDonnee(Lecture, vbCrLf) 'Car enleve le dernier crlf
            F_LectureFichier = Lecture

            Exit Function
        Catch ex As Exception
            FichTemplate.Close()
            F_InterceptionErreurs(ex, "", "")
            F_LectureFichier = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Uses the same loop as F_LectureFichier but decodes as UTF-7. A byte order mark in the file
    ''' still takes priority over the encoding given here.
    ''' </summary>
    Public Function F_LectureFichierUTF7(ByVal NomFichier As String) As String
        'UTF7
        Dim FichImport As IO.FileStream
        Dim FichTemplate As IO.StreamReader
        FichImport = New FileStream(NomFichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        FichTemplate = New StreamReader(FichImport, System.Text.Encoding.UTF7)

        Dim Lecture As String

        Try
            Lecture = ""
            Dim MaLigne As String
            Dim Indice As Long
            MaLigne = ""
            Indice = 0
            Do
                Indice = Indice + 1
                MaLigne = FichTemplate.ReadLine
                Lecture = Lecture & MaLigne & vbCrLf
                S_EnCoursLabel(TraitementEnCours & " : Lignes traitées ", Indice, 0)
            Loop While (Not MaLigne Is Nothing)
            FichTemplate.Close()
            FichImport.Close()

            Lecture = F_EnleveDernierSeparateurDonnee(Lecture, vbCrLf) 'Car enleve le dernier crlf
            F_LectureFichierUTF7 = Lecture

            Exit Function
        Catch ex As Exception
            FichTemplate.Close()
            F_InterceptionErreurs(ex, "", "")
            F_LectureFichierUTF7 = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Uses the same loop, decoding with Encoding.Default, which is the system ANSI code page on
    ''' the .NET Framework.
    ''' </summary>
    Public Function F_LectureFichierAnsiDefaut(ByVal NomFichier As String) As String
        'ANSI
        Dim FichImport As IO.FileStream
        Dim FichTemplate As IO.StreamReader
        FichImport = New FileStream(NomFichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        FichTemplate = New StreamReader(FichImport, System.Text.Encoding.Default)

        Dim Lecture As String

        Try
            Lecture = ""
            Dim MaLigne As String
            Dim Indice As Long
            MaLigne = ""
            Indice = 0
            Do
                Indice = Indice + 1
                MaLigne = FichTemplate.ReadLine
                Lecture = Lecture & MaLigne & vbCrLf
                S_EnCoursLabel(TraitementEnCours & " : Lignes traitées ", Indice, 0)
            Loop While (Not MaLigne Is Nothing)
            FichTemplate.Close()
            FichImport.Close()

            Lecture = F_EnleveDernierSeparateurDonnee(Lecture, vbCrLf) 'Car enleve le dernier crlf
            F_LectureFichierAnsiDefaut = Lecture

            Exit Function
        Catch ex As Exception
            FichTemplate.Close()
            F_InterceptionErreurs(ex, "", "")
            F_LectureFichierAnsiDefaut = ""
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Decodes UTF-16 little-endian. Unlike the readers above, it shows no progress and does not
    ''' remove the final separator, so the lines "a" and "b" give "a" &amp; vbCrLf &amp; "b" &amp;
    ''' vbCrLf &amp; vbCrLf.
    ''' </summary>
    Public Function F_LectureFichierUnicode(ByVal NomFichier As String) As String
        'Unicode
        Dim FichImport As IO.FileStream
        Dim FichTemplate As IO.StreamReader
        FichImport = New FileStream(NomFichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        FichTemplate = New StreamReader(FichImport, System.Text.Encoding.Unicode)

        Dim Lecture As String

        Try
            Lecture = ""
            Dim MaLigne As String
            MaLigne = ""
            Do
                MaLigne = FichTemplate.ReadLine
                Lecture = Lecture & MaLigne & vbCrLf
            Loop While (Not MaLigne Is Nothing)
            FichTemplate.Close()
            FichImport.Close()
            F_LectureFichierUnicode = Lecture

            Exit Function
        Catch ex As Exception
            FichTemplate.Close()
            F_InterceptionErreurs(ex, "", "")
            F_LectureFichierUnicode = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern as F_LectureFichierUnicode, decoding UTF-32 little-endian and keeping
    ''' the trailing separators in the result.
    ''' </summary>
    Public Function F_LectureFichierUTF32(ByVal NomFichier As String) As String
        Dim FichImport As IO.FileStream
        Dim FichTemplate As IO.StreamReader
        FichImport = New FileStream(NomFichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        FichTemplate = New StreamReader(FichImport, System.Text.Encoding.UTF32)

        Dim Lecture As String

        Try
            Lecture = ""
            Dim MaLigne As String
            MaLigne = ""
            Do
                MaLigne = FichTemplate.ReadLine
                Lecture = Lecture & MaLigne & vbCrLf
            Loop While (Not MaLigne Is Nothing)
            FichTemplate.Close()
            FichImport.Close()
            F_LectureFichierUTF32 = Lecture

            Exit Function
        Catch ex As Exception
            FichTemplate.Close()
            F_InterceptionErreurs(ex, "", "")
            F_LectureFichierUTF32 = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns "" for a missing file or on error. Otherwise it returns the lines read, each
    ''' followed by vbCrLf, with no trailing separator removed.
    ''' </summary>
    Public Function F_LectureFichierAvecTest(ByVal NomFichier As String, Optional ByVal Nblignes As Long = -1) As String
        Dim FichImport As IO.FileStream
        Dim FichTemplate As IO.StreamReader

        Dim Lecture As String
        Dim IndiceLigne As Long

        Try
            Dim Ok As Boolean

            IndiceLigne = 0

            Ok = My.Computer.FileSystem.FileExists(NomFichier)
            If Ok = True Then
                FichImport = New FileStream(NomFichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                FichTemplate = New StreamReader(FichImport)
                Lecture = ""
                Dim MaLigne As String
                MaLigne = ""
                Do
                    ' With -1, the default, the whole file is read. Any other value stops the
                    ' loop once Nblignes lines have been read.
                    If Not Nblignes = -1 Then
                        ' With Nblignes set to 2, passes 1 and 2 read lines and pass 3 leaves at
                        ' IndiceLigne 3. A value of 0, or any negative value other than -1, leaves
                        ' on the first pass and returns "". A file shorter than the limit ends
                        ' through the Nothing test instead.
                        IndiceLigne = IndiceLigne + 1
                        If IndiceLigne > Nblignes Then Exit Do
                    End If
                    MaLigne = FichTemplate.ReadLine
                    Lecture = Lecture & MaLigne & vbCrLf
                Loop While (Not MaLigne Is Nothing)
                FichTemplate.Close()
                FichImport.Close()
                F_LectureFichierAvecTest = Lecture
            Else
                F_LectureFichierAvecTest = ""
            End If
            Exit Function
        Catch ex As Exception
            ' FichImport is Nothing when the failure happened before the stream was created, hence
            ' the test. Closing the stream releases the file.
            If Not FichImport Is Nothing Then FichImport.Close()
            F_InterceptionErreurs(ex, "", "")
            F_LectureFichierAvecTest = ""
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Reads with the default-encoding reader, removes every double quote, then applies
    ''' F_AntiAccent and then F_AntiCarac. A read error is already logged inside F_LectureFichier,
    ''' which returns "", so the filters then run on an empty string.
    ''' </summary>
    Public Function F_LectureFichierAvecFiltre(ByVal NomCompletFichier As String) As String
        Dim Lecture As String
        Try
            Lecture = F_LectureFichier(NomCompletFichier)
            Dim Filtre As String
            Filtre = Replace(Lecture, """", "")
            Filtre = F_AntiAccent(Filtre)
            Filtre = F_AntiCarac(Filtre)
            F_LectureFichierAvecFiltre = Filtre
            Exit Function
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
            F_LectureFichierAvecFiltre = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Follows the same chain of steps as F_LectureFichierAvecFiltre, but the text comes from the
    ''' UTF-7 reader.
    ''' </summary>
    Public Function F_LectureFichierAvecFiltreUTF7(ByVal NomCompletFichier As String) As String
        Dim Lecture As String
        Try
            Lecture = F_LectureFichierUTF7(NomCompletFichier)
            Dim Filtre As String
            Filtre = Replace(Lecture, """", "")
            Filtre = F_AntiAccent(Filtre)
            Filtre = F_AntiCarac(Filtre)
            F_LectureFichierAvecFiltreUTF7 = Filtre
            Exit Function
        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
            F_LectureFichierAvecFiltreUTF7 = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds NomFichier from scratch: it deletes any existing file, then appends the first line,
    ''' each array element and the last line in that order. F_EcritureVBFichier adds no separator,
    ''' so each piece must carry its own line break. An empty first or last line is skipped, but
    ''' empty array elements are still written. A failed write stops the process and leaves a
    ''' partial file.
    ''' </summary>
    Public Function F_PreparationEcritureFichierTab(ByVal PremiereLigne As String, ByVal TabDonnee() As String, ByVal DerniereLigne As String, ByVal NomFichier As String) As String
        Dim Ok As Boolean
        Dim Msg As String
        Msg = "OK"
        Dim i As Integer

        Try
            Ok = My.Computer.FileSystem.FileExists(NomFichier)
            If Ok = True Then My.Computer.FileSystem.DeleteFile(NomFichier)
            If Not PremiereLigne = "" Then
                Msg = F_EcritureVBFichier(PremiereLigne, NomFichier)
                If Not Msg = "OK" Then
                    F_PreparationEcritureFichierTab = Msg
                    Exit Function
                End If
            End If
            ' TabDonnee must be a dimensioned array. An upper bound of -1 writes only the first
            ' and last lines.
            For i = 0 To UBound(TabDonnee)
                Msg = F_EcritureVBFichier(TabDonnee(i), NomFichier)
                If Not Msg = "OK" Then
                    F_PreparationEcritureFichierTab = Msg
                    Exit Function
                End If
            Next
            If Not DerniereLigne = "" Then
                Msg = F_EcritureVBFichier(DerniereLigne, NomFichier)
                If Not Msg = "OK" Then
                    F_PreparationEcritureFichierTab = Msg
                    Exit Function
                End If
            End If
            F_PreparationEcritureFichierTab = Msg
            Exit Function
        Catch ex As Exception
            F_PreparationEcritureFichierTab = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try
    End Function


    Public Function F_PreparationEcritureFichier(ByVal Contenu As String, ByVal NomFichier As String) As String
        Dim Ok As Boolean
        Dim Msg As String

        Msg = "OK"
        Try
            Ok = My.Computer.FileSystem.FileExists(NomFichier)
            ' The deletion is needed because F_EcritureFichier opens with OpenOrCreate, which
            ' writes from offset 0 without truncating. Without it, content shorter than the old
            ' file would leave the old file's tail bytes after the new text.
            If Ok = True Then My.Computer.FileSystem.DeleteFile(NomFichier)
            Msg = F_EcritureFichier(Contenu, NomFichier)
            F_PreparationEcritureFichier = Msg
            Exit Function
        Catch ex As Exception
            F_PreparationEcritureFichier = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Deletes first for the same truncation reason as F_PreparationEcritureFichier. This Sub and
    ''' the three that follow have no Try, so an exception from the deletion or the write reaches
    ''' the caller.
    ''' </summary>
    Public Sub S_PreparationEcritureFichierUTF7(ByVal Contenu As String, ByVal NomFichier As String)
        Dim Ok As Boolean

        Ok = My.Computer.FileSystem.FileExists(NomFichier)
        If Ok = True Then My.Computer.FileSystem.DeleteFile(NomFichier)
        Call S_EcritureFichierUTF7(Contenu, NomFichier)
    End Sub

    ''' <summary>
    ''' Encoding.UTF8 writes a byte order mark at the start of the file.
    ''' </summary>
    Public Sub S_PreparationEcritureFichierUTF8(ByVal Contenu As String, ByVal NomFichier As String)
        Dim Ok As Boolean

        Ok = My.Computer.FileSystem.FileExists(NomFichier)
        If Ok = True Then My.Computer.FileSystem.DeleteFile(NomFichier)
        Call S_EcritureFichierUTF8(Contenu, NomFichier)
    End Sub

    ''' <summary>
    ''' Writes UTF-16 little-endian text, which F_LectureFichierUnicode reads back.
    ''' </summary>
    Public Sub S_PreparationEcritureFichierUnicode(ByVal Contenu As String, ByVal NomFichier As String)
        Dim Ok As Boolean

        Ok = My.Computer.FileSystem.FileExists(NomFichier)
        If Ok = True Then My.Computer.FileSystem.DeleteFile(NomFichier)
        Call S_EcritureFichierUnicode(Contenu, NomFichier)
    End Sub

    Public Sub S_PreparationEcritureFichierAnsiDefaut(ByVal Contenu As String, ByVal NomFichier As String)
        Dim Ok As Boolean

        Ok = My.Computer.FileSystem.FileExists(NomFichier)
        If Ok = True Then My.Computer.FileSystem.DeleteFile(NomFichier)
        Call S_EcritureFichierAnsiDefaut(Contenu, NomFichier)
    End Sub

    '*****************************************************************************
    '* PROCEDURE 'EcritureFichier' :                                             *
    '* --------------------------               *
    '* Entrées : Fichier source (et destination), Contenu du fichier
    '* Sorties :    Aucune
    '*****************************************************************************
    '
    Public Sub S_EcritureFichierBinaire(ByVal asContenu As String, ByVal asFichDest As String)
        ' BinaryWriter.Write(String) writes a 7-bit encoded length prefix followed by UTF-8 bytes,
        ' not the bare text. F_LectureFichierBinaire therefore returns that prefix as leading
        ' characters. OpenOrCreate does not truncate an existing file.
        Dim lStreamWriter As IO.BinaryWriter
        Dim lFileStream As FileStream
        lFileStream = New FileStream(asFichDest, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        lStreamWriter = New BinaryWriter(lFileStream)
        lStreamWriter.Write(asContenu)
        lStreamWriter.Flush()
        lStreamWriter.Close()
        lFileStream.Close()
    End Sub
    '
    '*****************************************************************************
    Public Function F_EcritureVBFichier(ByVal asContenu As String, ByVal asFichDest As String) As String
        Dim Msg As String

        Msg = "OK"

        Try

            ' With the append flag set to True, WriteAllText creates the file when it is missing
            ' and otherwise adds to its end. This is what lets F_PreparationEcritureFichierTab
            ' build a file piece by piece.
            My.Computer.FileSystem.WriteAllText(asFichDest, asContenu, True)

            F_EcritureVBFichier = Msg

            Exit Function
        Catch ex As Exception
            F_EcritureVBFichier = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try
    End Function

    Public Function F_EcritureFichier(ByVal asContenu As String, ByVal asFichDest As String) As String
        Dim Msg As String
        Dim lStreamWriter As IO.StreamWriter
        Dim lFileStream As FileStream

        ' The stream is opened before the Try, so an open failure such as a missing folder reaches
        ' the caller. F_PreparationEcritureFichier catches it there. The StreamWriter encodes
        ' UTF-8 without a byte order mark, and FileShare.ReadWrite lets other processes read the
        ' file while it is being written.
        lFileStream = New FileStream(asFichDest, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
        lStreamWriter = New StreamWriter(lFileStream)

        Msg = "OK"

        Try

            lStreamWriter.Write(asContenu)
            lStreamWriter.Flush()
            lStreamWriter.Close()
            lFileStream.Close()

            F_EcritureFichier = Msg

            Exit Function
        Catch ex As Exception
            ' Closing the writer flushes it and closes the FileStream under it.
            lStreamWriter.Close()
            F_EcritureFichier = F_InterceptionErreurs(ex, "", "")
            Exit Function
        End Try
    End Function

    '
    '*****************************************************************************
    Public Sub S_EcritureFichierUTF7(ByVal asContenu As String, ByVal asFichDest As String)
        ' Writes UTF-7 without truncating. On an existing file, only F_LectureFichierUTF7, or a
        ' reader given UTF-7, will decode the result as intended.
        Dim lStreamWriter As IO.StreamWriter
        Dim lFileStream As FileStream
        lFileStream = New FileStream(asFichDest, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        lStreamWriter = New StreamWriter(lFileStream, System.Text.Encoding.UTF7)
        lStreamWriter.Write(asContenu)
        lStreamWriter.Flush()
        lStreamWriter.Close()
        lFileStream.Close()
    End Sub

    ''' <summary>
    ''' Follows the same pattern with UTF-8. Use S_PreparationEcritureFichierUTF8 to start from an
    ''' empty file.
    ''' </summary>
    Public Sub S_EcritureFichierUTF8(ByVal asContenu As String, ByVal asFichDest As String)
        Dim lStreamWriter As IO.StreamWriter
        Dim lFileStream As FileStream
        lFileStream = New FileStream(asFichDest, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        lStreamWriter = New StreamWriter(lFileStream, System.Text.Encoding.UTF8)
        lStreamWriter.Write(asContenu)
        lStreamWriter.Flush()
        lStreamWriter.Close()
        lFileStream.Close()
    End Sub

    ''' <summary>
    ''' Encodes with the system ANSI code page, which matches F_LectureFichierAnsiDefaut.
    ''' </summary>
    Public Sub S_EcritureFichierAnsiDefaut(ByVal asContenu As String, ByVal asFichDest As String)
        Dim lStreamWriter As IO.StreamWriter
        Dim lFileStream As FileStream
        lFileStream = New FileStream(asFichDest, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        lStreamWriter = New StreamWriter(lFileStream, System.Text.Encoding.Default)
        lStreamWriter.Write(asContenu)
        lStreamWriter.Flush()
        lStreamWriter.Close()
        lFileStream.Close()
    End Sub


    ''' <summary>
    ''' Writes UTF-16 little-endian with a byte order mark.
    ''' </summary>
    Public Sub S_EcritureFichierUnicode(ByVal asContenu As String, ByVal asFichDest As String)
        Dim lStreamWriter As IO.StreamWriter
        Dim lFileStream As FileStream
        lFileStream = New FileStream(asFichDest, FileMode.OpenOrCreate, FileAccess.ReadWrite)
        lStreamWriter = New StreamWriter(lFileStream, System.Text.Encoding.Unicode)
        lStreamWriter.Write(asContenu)
        lStreamWriter.Flush()
        lStreamWriter.Close()
        lFileStream.Close()
    End Sub



    ''' <summary>
    ''' Opens the file that F_EmplacementNomCompletFichier gives for TypeFichier in Notepad, or
    ''' shows a message when that file does not exist.
    ''' </summary>
    Public Sub S_AfficheFichierProgrammeSpecif(ByVal TypeFichier As String)
        Dim CheminCompletNomFichier As String
        Dim Ok As Boolean

        CheminCompletNomFichier = F_EmplacementNomCompletFichier(TypeFichier)
        Ok = My.Computer.FileSystem.FileExists(CheminCompletNomFichier)
        If Ok = False Then
            MsgBox("Pas de fichier Log pour l'instant...", MsgBoxStyle.OkOnly)
        Else
            Dim ExisteNon32, Existe32 As Boolean

            Dim NomCompletFichier32, NomCompletFichierNon32, CommandeNotepad As String
            Dim WinDirectory As String

            ' The Windows folder is found the same way as for the ODBC tool, and the SysWOW64
            ' Notepad is preferred over the System32 one.
            WinDirectory = Path.GetDirectoryName(Environment.SystemDirectory)
            NomCompletFichierNon32 = WinDirectory & "\System32\Notepad.exe"
            NomCompletFichier32 = WinDirectory & "\SysWOW64\Notepad.exe"

            Existe32 = My.Computer.FileSystem.FileExists(NomCompletFichier32)
            If Existe32 = True Then
                ' The file path is passed to Notepad as a command-line argument after a space.
                ' Shell starts Notepad with the focus and returns without waiting for it.
                CommandeNotepad = NomCompletFichier32 & " " & CheminCompletNomFichier
                Shell(CommandeNotepad, AppWinStyle.NormalFocus)
            Else
                ExisteNon32 = My.Computer.FileSystem.FileExists(NomCompletFichierNon32)
                If ExisteNon32 = True Then
                    CommandeNotepad = NomCompletFichierNon32 & " " & CheminCompletNomFichier
                    Shell(CommandeNotepad, AppWinStyle.NormalFocus)
                End If
            End If

        End If

    End Sub

    Public Sub S_EffaceLog()
        Dim CheminCompletNomFichier As String
        Dim Recherche As String

        CheminCompletNomFichier = F_EmplacementNomCompletFichier("Log")
        ' Dir with FileAttribute.Normal returns the file name when the log exists and "" when it
        ' does not. That result decides between the message and the deletion.
        Recherche = Dir(CheminCompletNomFichier, FileAttribute.Normal)
        If Recherche = "" Then
            MsgBox("Pas de fichier Log à effacer...", MsgBoxStyle.OkOnly)
        Else
            My.Computer.FileSystem.DeleteFile(CheminCompletNomFichier)
            MsgBox("Fichier Log effacer", MsgBoxStyle.OkOnly)

        End If
    End Sub
    ''' <summary>
    ''' Handles a double-click on the menu form using the key flags kept by S_FrmMenu_GestionTouche.
    ''' Control must be held for any action. The tests run in order, so Control+Alt shows the log
    ''' even if Shift or Delete is also held. Control+Shift shows the ini file, and Control+Delete
    ''' erases the log.
    ''' </summary>
    Public Sub S_FrmMenu_MouseDoubleClick()

        If ToucheControle And ToucheAlt Then
            Call S_AfficheFichierProgrammeSpecif("Log")
            Exit Sub
        End If

        If ToucheControle And ToucheShift Then
            Call S_AfficheFichierProgrammeSpecif("Ini")
            Exit Sub
        End If

        If ToucheControle And ToucheSuppression Then
            Call S_EffaceLog()
            Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' Records which of Control, Alt (Keys.Menu), Shift and Delete are held, in shared flags read
    ''' by S_FrmMenu_MouseDoubleClick. "KeyDown" sets the matching flag, and any other value of
    ''' EtatTouche clears it. Other keys change nothing.
    ''' </summary>
    Public Sub S_FrmMenu_GestionTouche(ByVal Touche As System.Windows.Forms.KeyEventArgs, ByVal EtatTouche As String)

        If EtatTouche = "KeyDown" Then
            If Touche.KeyCode = Keys.ControlKey Then
                ToucheControle = True
            End If

            If Touche.KeyCode = Keys.Menu Then
                ToucheAlt = True
            End If

            If Touche.KeyCode = Keys.ShiftKey Then
                ToucheShift = True
            End If


            If Touche.KeyCode = Keys.Delete Then
                ToucheSuppression = True
            End If


        Else

            If Touche.KeyCode = Keys.ControlKey Then
                ToucheControle = False
            End If

            If Touche.KeyCode = Keys.Menu Then
                ToucheAlt = False
            End If

            If Touche.KeyCode = Keys.ShiftKey Then
                ToucheShift = False
            End If

            If Touche.KeyCode = Keys.Delete Then
                ToucheSuppression = False
            End If


        End If

    End Sub

End Module
