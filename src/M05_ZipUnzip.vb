' Zips a single file and unzips an archive with the DotNetZip library. Each function returns "OK"
' on success, or the text from F_InterceptionErreurs when any exception is raised.
Imports Ionic.Zip

Module M05_ZipUnzip

    '
    '****** Compression d'un fichier ******
    '
    Function F_CompressionFichier(ByVal FichierSource As String _
                                  , ByVal FichierCompresser As String _
                                  ) As String
        Try
            'Déclaration de la fonction & des Variables
            Dim VsRes As String = "OK"

            Using MyZip As New ZipFile
                ' An empty archive directory puts the file at the archive root, without its source
                ' folder path.
                MyZip.AddFile(FichierSource, "")
                MyZip.Save(FichierCompresser)
            End Using

            F_CompressionFichier = VsRes

        Catch ex As Exception
            F_CompressionFichier = F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

    '
    '****** Décompression d'un fichier ******
    '
    Function F_DecompressionFichier(ByVal FichierCompresser As String _
                                    , ByVal DossierCible As String _
                                    , ByRef FichierExtrait As String _
                                   ) As String
        Try
            'Déclaration de la fonction & des Variables
            Dim VsRes As String = "OK"

            Using zip As ZipFile = ZipFile.Read(FichierCompresser)
                For Each e As ZipEntry In zip
                    ' Files that already exist in the target folder are replaced without raising
                    ' an error.
                    e.Extract(DossierCible, ExtractExistingFileAction.OverwriteSilently)
                    ' Only the last entry's name is kept, so earlier names are lost. An empty
                    ' archive leaves the caller's value unchanged.
                    FichierExtrait = e.FileName
                Next
            End Using

            F_DecompressionFichier = VsRes

        Catch ex As Exception
            F_DecompressionFichier = F_InterceptionErreurs(ex, "", "")
        End Try
    End Function


    ''' <summary>
    ''' This routine only runs compression, on fixed paths, and discards the returned result.
    ''' </summary>
    Sub S_Test()
        'Déclaration de la fonction & des Variables
        Dim VsFichierExtrait As String = ""
        'Compression Fichier
        F_CompressionFichier("C:\_Sources\Codes\Clients\Solridor\FluxArticles.csv", "C:\_Sources\Codes\Clients\Solridor\FluxArticles.zip")

    End Sub


End Module
