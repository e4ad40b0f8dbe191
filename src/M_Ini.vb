' Reads the Divers section of the program's INI file into TypSpecifIni and writes it back from
' TypMemoIni, using INIReader in both directions.
Option Explicit On
Option Strict On

Imports System.IO.Directory

Module M_Ini

    Public Sub S_LectureParamIniDivers()
        Try
            Dim EmplacementFichierIni As String

            EmplacementFichierIni = F_EmplacementNomCompletFichier("Ini")
            Dim iniReader As INIReader

            iniReader = New INIReader(EmplacementFichierIni)

            With TypSpecifIni
                .NomBase = iniReader.ReadString("Divers", "NomBase", "")
                .EmplacementDonnees = iniReader.ReadString("Divers", "EmplacementDonnees", "")
                .EmplacementSauvegarde = iniReader.ReadString("Divers", "EmplacementSauvegarde", "")
                ' Compression defaults to NON and is upper-cased, so comparisons can rely on upper
                ' case; S_EcritureParamIniDivers does not write it back.
                .Compression = UCase(iniReader.ReadString("Divers", "Compression", "NON"))
            End With

        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub

    Public Sub S_EcritureParamIniDivers()
        Try
            Dim EmplacementFichierIni As String

            EmplacementFichierIni = F_EmplacementNomCompletFichier("Ini")
            Dim iniReader As INIReader

            iniReader = New INIReader(EmplacementFichierIni)

            ' Each value is written with one leading space before the text held in TypMemoIni.
            iniReader.Write("Divers", "NomBase", " " & TypMemoIni.NomBase)
            iniReader.Write("Divers", "EmplacementDonnees", " " & TypMemoIni.EmplacementDonnees)
            iniReader.Write("Divers", "EmplacementSauvegarde", " " & TypMemoIni.EmplacementSauvegarde)

        Catch ex As Exception
            F_InterceptionErreurs(ex, "", "")
        End Try
    End Sub
End Module
