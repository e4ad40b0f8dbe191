' Runs SQL Server backup, restore and duplication of a database and its companion databases over
' the shared ODBC connection ConnexSQL. F_TraitementSQL records the job in TraitementEnCours and
' dispatches. Backup and restore each handle the main base, then "<name>_DS" if it exists, then
' "Orchestra_DS" when asked. Backup also saves "Etendue" under a prefixed file name, and
' duplication chains a backup, a restore under a suffixed name, then fixes applied only to copies
' holding a P_DOSSIER table. Each step returns a code, and callers stop at the first one that is
' not "OK".
Imports System.Data.Odbc
Module M_CmdSQL
	'================================================================================================================
	'= Lancement Traitement Sauvegarde, Restauration et Duplication
	'================================================================================================================
	Public Function F_TraitementSQL(ByVal TypeTraitements As String, ByVal SuffixeNomFichier As String, Optional ByVal TypeSauvegarde As String = "Complete", Optional ByVal ModeInitialisation As String = "INIT") As String
		Try
			' Supplies the base name and the data and backup folders used by all three jobs.
			Dim TypMemoIniLoc As StrucParamSpecif = TypMemoIni
			Dim ReturnCode As String = "OK"

			' F_RestaurationBaseSQL reads TraitementEnCours to choose between restoring in place
			' and restoring under a suffixed name, so it must be set before any restore runs;
			' during a Duplication it stays "Duplication" through the inner backup and restore.
			TraitementEnCours = TypeTraitements
			' A TypeTraitements matching no case does nothing and returns "OK".
			Select Case TypeTraitements
			Case "Sauvegarde"
				ReturnCode = F_SauvegardeSQL(TypMemoIniLoc.NomBase, TypMemoIniLoc.EmplacementSauvegarde, SuffixeNomFichier, TypeSauvegarde, ModeInitialisation, "AvecOrchestra")
				' The confirmation box appears only when MemoPlanifier is False and the job
				' returned "OK"; otherwise the run stays silent.
				If MemoPlanifier = False And ReturnCode = "OK" Then MsgBox("Sauvegarde Terminée", MsgBoxStyle.Information)

			Case "Restauration"
				ReturnCode = F_RestaurationSQL(TypMemoIniLoc.NomBase, TypMemoIniLoc.EmplacementDonnees, TypMemoIniLoc.EmplacementSauvegarde, SuffixeNomFichier, "AvecOrchestra")
				If MemoPlanifier = False And ReturnCode = "OK" Then MsgBox("Restauration Terminée", MsgBoxStyle.Information)

			Case "Duplication"
				' Duplication passes "SansOrchestra", so Orchestra_DS is neither saved nor
				' restored on this path.
				ReturnCode = F_DuplicationSQL(TypMemoIniLoc.NomBase, TypMemoIniLoc.EmplacementDonnees, TypMemoIniLoc.EmplacementSauvegarde, SuffixeNomFichier, TypeSauvegarde, ModeInitialisation, "SansOrchestra")
				If MemoPlanifier = False And ReturnCode = "OK" Then MsgBox("Duplication Terminée", MsgBoxStyle.Information)

			End Select

			Return ReturnCode
		Catch Ex As Exception
			' On an exception the error is reported and an empty string is returned, which callers
			' treat as a failure because it is not "OK".
			Call F_InterceptionErreurs(Ex, "", "")
			Return ""
		End Try
	End Function

	'================================================================================================================
	'= Passage de la base en mode de recuperation complet
	'================================================================================================================
	Private Function F_ModeRecuperation(ByVal NomBase As String) As String
		Dim MyCmd As OdbcCommand
		Dim ReturnCode As String
		Dim CmdSQL As String = ""

		ReturnCode = "OK"
		Try
			' Sets FULL recovery so that the BACKUP LOG sent later in the same batch is accepted,
			' since SQL Server refuses log backups under simple recovery.
			CmdSQL = "ALTER DATABASE [" & F_SQL_Identifiant(NomBase) & "] SET RECOVERY FULL"
			MyCmd = F_InitConnexionOdbc(ConnexSQL, CmdSQL)
			MyCmd.ExecuteNonQuery()
			Return ReturnCode
		Catch Ex As Exception
			' On failure the code from F_InterceptionErreurs, given the failed command text,
			' becomes the return value.
			Return F_InterceptionErreurs(Ex, CmdSQL, "")
		End Try
	End Function

	'****************************************************************************************************************
	'************************************************ PROG GENERIQUES ***********************************************
	'****************************************************************************************************************

	'================================================================================================================
	'= Test existence d'une base
	'================================================================================================================
	Function F_TestExistenceBaseSQL(ByVal NomBaseSQL As String, ByRef BaseExiste As Boolean) As String
		Try
			Dim ReturnCode As String = "OK"
			Dim Req As String = ""

			Req = ""
			Req &= "SELECT DB_NAME(dbid) AS NomBase "
			Req &= "FROM MASTER..SYSDATABASES "
			' BaseExiste only reflects whether master..sysdatabases returns at least one row for
			' the name. No column value is read.
			Req &= "WHERE DB_NAME(dbid) = " & F_SQL_E(NomBaseSQL, "NonSage", ".")

			Dim MyCmd As OdbcCommand = F_InitConnexionOdbc(ConnexSQL, Req)
			Dim MyReader As OdbcDataReader = MyCmd.ExecuteReader()
			With MyReader
				If .HasRows Then
					BaseExiste = True
				Else
					BaseExiste = False
				End If
				.Close()
			End With
			MyCmd.Dispose()
			MyCmd = Nothing

			Return ReturnCode
		Catch Ex As Exception
			' BaseExiste is left untouched when an exception occurs, so callers must check the
			' return code before trusting it.
			Return F_InterceptionErreurs(Ex, "", "")
		End Try
	End Function

	'================================================================================================================
	'= Protection des valeurs inserees dans les commandes SQL
	'================================================================================================================
	Private Function F_SQL_Identifiant(ByVal Valeur As String) As String
		' Doubling "]" keeps a name inside its [ ] delimiters. For example, "A]B" becomes "A]]B",
		' giving [A]]B].
		Return Replace(Valeur, "]", "]]")
	End Function

	Private Function F_SQL_Texte(ByVal Valeur As String) As String
		' Doubling single quotes keeps a value inside a '...' literal. For example, "O'Neil"
		' becomes "O''Neil".
		Return Replace(Valeur, "'", "''")
	End Function

	'****************************************************************************************************************
	'************************************************ PROG SAUVEGARDE ***********************************************
	'****************************************************************************************************************
	Private Function F_SauvegardeSQL(ByVal NomBase As String, ByVal EmplacementSauvegarde As String, ByVal SuffixeNomFichier As String, ByVal TypeSauvegarde As String, ByVal ModeInitialisation As String, ByVal GestionOrchestra As String) As String
		Try
			Dim ReturnCode As String = "OK"
			Dim NomBaseDS As String
			Dim BaseExiste As Boolean = False
			Dim SauveEtendueNomBase As String = "Etendue"

			' The main base is saved first, and a failure stops before any companion base is
			' touched.
			ReturnCode = F_SauvegardeBaseSQL(NomBase, EmplacementSauvegarde, SuffixeNomFichier, TypeSauvegarde, ModeInitialisation)
			If ReturnCode <> "OK" Then Return ReturnCode

			'Sauvegarde DS de la base
			NomBaseDS = NomBase & "_DS"
			ReturnCode = F_TestExistenceBaseSQL(NomBaseDS, BaseExiste)
			If ReturnCode <> "OK" Then Return ReturnCode
			' Orchestra_DS and Etendue are considered only when the _DS base exists.
			If BaseExiste = True Then
				ReturnCode = F_SauvegardeBaseSQL(NomBaseDS, EmplacementSauvegarde, SuffixeNomFichier, TypeSauvegarde, ModeInitialisation)
				If ReturnCode <> "OK" Then Return ReturnCode

				If GestionOrchestra = "AvecOrchestra" Then
					ReturnCode = F_TestExistenceBaseSQL("Orchestra_DS", BaseExiste)
					If ReturnCode <> "OK" Then Return ReturnCode
					If BaseExiste = True Then
						ReturnCode = F_SauvegardeBaseSQL("Orchestra_DS", EmplacementSauvegarde, SuffixeNomFichier, TypeSauvegarde, ModeInitialisation)
						If ReturnCode <> "OK" Then Return ReturnCode
					End If
				End If

				'Sauvegarde Etendue
				ReturnCode = F_TestExistenceBaseSQL(SauveEtendueNomBase, BaseExiste)
				If ReturnCode <> "OK" Then Return ReturnCode
				If BaseExiste = True Then
					' Etendue is saved with NomBase & "_" as prefix. For base "Compta" and suffix
					' "_1" this gives Sauve_Compta_Etendue_1.BAK, so extended backups of different
					' bases do not collide.
					ReturnCode = F_SauvegardeBaseSQL(SauveEtendueNomBase, EmplacementSauvegarde, SuffixeNomFichier, TypeSauvegarde, ModeInitialisation, NomBase & "_")
					If ReturnCode <> "OK" Then Return ReturnCode
				End If
			End If

			Return ReturnCode
		Catch Ex As Exception
			Return F_InterceptionErreurs(Ex, "", "")
		End Try
	End Function

	Private Function F_SauvegardeBaseSQL(ByVal NomBase As String, ByVal EmplacementSauvegarde As String, ByVal SuffixeNomFichier As String, ByVal TypeSauvegarde As String, _
	ByVal ModeInitialisation As String, Optional ByVal Prefixe As String = "") As String
		' For example, folder "D:\Bak", base "Compta" and suffix "_1" give
		' D:\Bak\Sauve_Compta_1.BAK. The restore rebuilds the same pattern to find the file.
		Dim NomFichier As String = EmplacementSauvegarde & "\Sauve_" & Prefixe & NomBase & SuffixeNomFichier & ".BAK"
		Dim CmdSQL As String = ""
		Dim ReturnCode As String = "OK"

		' Recovery mode is changed before the Try block, and its failure code is returned
		' unchanged with no backup attempted.
		ReturnCode = F_ModeRecuperation(NomBase)
		If ReturnCode <> "OK" Then Return ReturnCode

		Try
			Call S_EnCoursMenu("-----------------------------------------------------------------------------------------------------", -99, 0)
			Call S_EnCoursMenu("Sauvegarde de la Base " & NomBase, -99, 0)

			'Lancement de la commande de sauvegarde de la base
			CmdSQL = ""
			CmdSQL &= "BACKUP DATABASE [" & F_SQL_Identifiant(NomBase) & "] "
			CmdSQL &= "TO DISK = '" & F_SQL_Texte(NomFichier) & "' "
			' ModeInitialisation is inserted unescaped as a WITH option; with the default "INIT",
			' the backup sets already in the file are overwritten.
			CmdSQL &= "WITH " & ModeInitialisation & ", "
			' Any TypeSauvegarde other than "Differentielle" produces a full backup; the value
			' itself is only used in the backup set name.
			If TypeSauvegarde = "Differentielle" Then CmdSQL &= "DIFFERENTIAL, "
			CmdSQL &= "NAME = N'Sauvegarde " & F_SQL_Texte(TypeSauvegarde) & " BASE " & F_SQL_Texte(NomBase) & "' "

			'Sauvegarde du log de la base
			If NomBase <> "MASTER" Then
				CmdSQL &= "BACKUP LOG [" & F_SQL_Identifiant(NomBase) & "] "
				CmdSQL &= "TO DISK = '" & F_SQL_Texte(NomFichier) & "' "
				CmdSQL &= "WITH NOINIT, "
				CmdSQL &= "NAME = N'Sauvegarde " & F_SQL_Texte(TypeSauvegarde) & " LOG " & F_SQL_Texte(NomBase) & "' "
			End If

			'Execution de la commande construite
			Dim MyCmd As OdbcCommand = F_InitConnexionOdbc(ConnexSQL, CmdSQL)
			MyCmd.ExecuteNonQuery()

			'Compression du fichier de sauvegarde
			If TypSpecifIni.Compression = "OUI" Then
				Call S_EnCoursMenu("", -99, 0)
				Call S_EnCoursMenu("Compression sauvegarde", -99, 0)
				' Mid drops the trailing "BAK" and appends "zip", so ...\Sauve_Compta_1.BAK
				' becomes ...\Sauve_Compta_1.zip.
				Dim FichierZip As String = Mid(NomFichier, 1, Len(NomFichier) - 3) & "zip"
				ReturnCode = F_CompressionFichier(NomFichier, FichierZip)
				If ReturnCode <> "OK" Then Return ReturnCode

				' The .BAK file is deleted only after compression returned "OK", which leaves just
				' the zip.
				My.Computer.FileSystem.DeleteFile(NomFichier)
			End If

			Return ReturnCode
		Catch Ex As Exception
			Return F_InterceptionErreurs(Ex, CmdSQL, "")
		End Try
	End Function

	'****************************************************************************************************************
	'************************************************ PROG RESTAURATION *********************************************
	'****************************************************************************************************************
	Private Function F_RestaurationSQL(ByVal NomBase As String, ByVal EmplacementDonnees As String, ByVal EmplacementSauvegarde As String, ByVal SuffixeNomFichier As String, ByVal GestionOrchestra As String) As String
		Try
			Dim ReturnCode As String = "OK"
			Dim NomBaseDS As String
			Dim BaseExiste As Boolean = False

			' Follows the backup order: main base, then _DS if it exists on the server, then
			' Orchestra_DS when requested. Etendue is not part of this sequence.
			ReturnCode = F_RestaurationBaseSQL(NomBase, EmplacementDonnees, EmplacementSauvegarde, SuffixeNomFichier)
			If ReturnCode <> "OK" Then Return ReturnCode

			'Restauration DS de la base
			NomBaseDS = NomBase & "_DS"
			' The _DS check uses the source name NomBase & "_DS" on the server, even when
			' duplicating under a new name.
			ReturnCode = F_TestExistenceBaseSQL(NomBaseDS, BaseExiste)
			If ReturnCode <> "OK" Then Return ReturnCode
			If BaseExiste = True Then
				ReturnCode = F_RestaurationBaseSQL(NomBaseDS, EmplacementDonnees, EmplacementSauvegarde, SuffixeNomFichier)
				If ReturnCode <> "OK" Then Return ReturnCode
				If GestionOrchestra = "AvecOrchestra" Then
					ReturnCode = F_TestExistenceBaseSQL("Orchestra_DS", BaseExiste)
					If ReturnCode <> "OK" Then Return ReturnCode
					If BaseExiste = True Then
						ReturnCode = F_RestaurationBaseSQL("Orchestra_DS", EmplacementDonnees, EmplacementSauvegarde, SuffixeNomFichier)
						If ReturnCode <> "OK" Then Return ReturnCode
					End If
				End If
			End If
			Return ReturnCode
		Catch Ex As Exception
			Return F_InterceptionErreurs(Ex, "", "")
		End Try
	End Function

	'================================================================================================================
	'= Lancement de la restauration physique
	'================================================================================================================
	Private Function F_RestaurationBaseSQL(ByVal NomBasePhysique As String, ByVal EmplacementDonnees As String, ByVal EmplacementSauvegarde As String, ByVal SuffixeNomFichier As String) As String
		Try
			Dim CmdSQL As String = ""
			Dim NomBaseLogique As String
			Dim ReturnCode As String = "OK"
			Dim FichierExtrait As String
			Dim FichierZip As String
			Dim FichierSauvegarde As String
			Dim NomFichierDonnees As String
			Dim NomFichierLog As String
			Dim Position As Integer = 0

			FichierExtrait = ""
			' In "Restauration" mode the database is restored over itself from
			' Sauve_<name><suffix>. In any other mode the suffix is appended to the physical name,
			' so a new database NomBase & suffix is created.
			If TraitementEnCours = "Restauration" Then
				NomBaseLogique = NomBasePhysique

				'Decompression fichier ZIP
				If TypSpecifIni.Compression = "OUI" Then
					Call S_EnCoursMenu("", -99, 0)
					Call S_EnCoursMenu("Décompression sauvegarde", -99, 0)
					FichierZip = EmplacementSauvegarde & "\Sauve_" & NomBasePhysique & SuffixeNomFichier & ".zip"
					FichierSauvegarde = EmplacementSauvegarde & "\Sauve_" & NomBasePhysique & SuffixeNomFichier & ".BAK"
					' FichierExtrait is not used afterwards. The restore reads FichierSauvegarde,
					' so the extracted file must carry that .BAK name.
					ReturnCode = F_DecompressionFichier(FichierZip, EmplacementSauvegarde, FichierExtrait)
					If ReturnCode <> "OK" Then Return ReturnCode
				Else
					'Recuperation fichier BAK
					FichierSauvegarde = EmplacementSauvegarde & "\Sauve_" & NomBasePhysique & SuffixeNomFichier & ".BAK"
				End If
			Else
				NomBaseLogique = NomBasePhysique

				'SuffixeNomFichier
				NomBasePhysique &= SuffixeNomFichier

				'Decompression fichier ZIP
				If TypSpecifIni.Compression = "OUI" Then
					Call S_EnCoursMenu("", -99, 0)
					Call S_EnCoursMenu("Décompression sauvegarde", -99, 0)
					FichierZip = EmplacementSauvegarde & "\Sauve_" & NomBasePhysique & ".zip"
					FichierSauvegarde = EmplacementSauvegarde & "\Sauve_" & NomBasePhysique & ".BAK"
					ReturnCode = F_DecompressionFichier(FichierZip, EmplacementSauvegarde, FichierExtrait)
					If ReturnCode <> "OK" Then Return ReturnCode
				Else
					'Recuperation fichier BAK
					FichierSauvegarde = EmplacementSauvegarde & "\Sauve_" & NomBasePhysique & ".BAK"
				End If

				'Gestion cas base DS restaurer en_Base de Donnees
				Position = InStr(NomBasePhysique, "_DS", CompareMethod.Text)
				If Position <> 0 Then
					NomBasePhysique = Replace(NomBasePhysique, "_DS", "")
					NomBasePhysique = NomBasePhysique & "_DS"
				End If
			End If

			'Calcul nom des fichiers de donnees
			NomFichierDonnees = EmplacementDonnees & "\" & NomBasePhysique & ".MDF"
			NomFichierLog = EmplacementDonnees & "\" & NomBasePhysique & ".LDF"

			Call S_EnCoursMenu("-----------------------------------------------------------------------------------------------------", -99, 0)
			Call S_EnCoursMenu("Restauration de la Base " & NomBasePhysique, -99, 0)

			'Lancement de la commande de restauration de la base
			CmdSQL = ""
			' USE MASTER keeps the batch out of the database being replaced.
			CmdSQL &= "USE MASTER "
			CmdSQL &= "RESTORE DATABASE [" & F_SQL_Identifiant(NomBasePhysique) & "] "
			CmdSQL &= "FROM DISK = '" & F_SQL_Texte(FichierSauvegarde) & "' "
			CmdSQL &= "WITH "
			' The MOVE clauses expect the backup's logical file names to be the original base name
			' and that name plus "_LOG". If the backup's names differ, the restore raises an
			' error.
			CmdSQL &= "MOVE '" & F_SQL_Texte(NomBaseLogique) & "' TO '" & F_SQL_Texte(NomFichierDonnees) & "', "
			CmdSQL &= "MOVE '" & F_SQL_Texte(NomBaseLogique) & "_LOG' TO '" & F_SQL_Texte(NomFichierLog) & "', "
			' REPLACE lets the restore overwrite an existing database of the target name.
			CmdSQL &= "REPLACE "
			' RESTART is added only when restoring in place, so an interrupted restore of that
			' database can resume.
			If TraitementEnCours = "Restauration" Then CmdSQL &= ", RESTART "

			Dim MyCmd As OdbcCommand = F_InitConnexionOdbc(ConnexSQL, CmdSQL)
			MyCmd.ExecuteNonQuery()
			' With compression on, the extracted .BAK is deleted after the restore, while the zip
			' is kept.
			If TypSpecifIni.Compression = "OUI" Then My.Computer.FileSystem.DeleteFile(FichierSauvegarde)

			Return ReturnCode
		Catch Ex As Exception
			Return F_InterceptionErreurs(Ex, "", "")
		End Try
	End Function

	'****************************************************************************************************************
	'************************************************* PROG DUPLICATION *********************************************
	'****************************************************************************************************************
	Private Function F_DuplicationSQL(ByVal NomBase As String, ByVal EmplacementDonnees As String, ByVal EmplacementSauvegarde As String, ByVal SuffixeNomFichier As String, ByVal TypeSauvegarde As String, ByVal ModeInitialisation As String, ByVal GestionOrchestra As String) As String
		Try
			Dim ReturnCode As String = "OK"

			Call S_EnCoursMenu("-----------------------------------------------------------------------------------------------------", -99, 0)
			Call S_EnCoursMenu("Duplication de la Base " & NomBase, -99, 0)

			'Sauvegarde
			ReturnCode = F_SauvegardeSQL(NomBase, EmplacementSauvegarde, SuffixeNomFichier, TypeSauvegarde, ModeInitialisation, GestionOrchestra)
			If ReturnCode <> "OK" Then Return ReturnCode

			'Restauration
			ReturnCode = F_RestaurationSQL(NomBase, EmplacementDonnees, EmplacementSauvegarde, SuffixeNomFichier, GestionOrchestra)
			If ReturnCode <> "OK" Then Return ReturnCode

			'Gestion Dossier Ligne 100
			ReturnCode = F_GestioBaseLigne100Sage(NomBase, SuffixeNomFichier)
			If ReturnCode <> "OK" Then Return ReturnCode

			Return ReturnCode
		Catch Ex As Exception
			Return F_InterceptionErreurs(Ex, "", "")
		End Try
	End Function

	Private Function F_GestioBaseLigne100Sage(ByVal NomBase As String, ByVal SuffixeNomFichier As String) As String
		Try
			Dim ReturnCode As String = "OK"
			Dim NomBaseDuppliquer As String
			Dim DonneesExiste As Boolean = False

			'Recuperation du Nom de la base
			NomBaseDuppliquer = NomBase & SuffixeNomFichier

			'Test de l'existence de la base Sage PARAMETRE
			ReturnCode = F_TableP_DossierExiste(NomBaseDuppliquer, DonneesExiste)
			If ReturnCode <> "OK" Then Return ReturnCode
			' A copy without a P_DOSSIER table is left as restored, and "OK" is returned.
			If DonneesExiste = False Then Return ReturnCode

			'Gestion des droits et de la liberation d'une base Sage PARAMETRE
			Call S_EnCoursMenu("-----------------------------------------------------------------------------------------------------", -99, 0)
			Call S_EnCoursMenu("Gestion des droits " & NomBaseDuppliquer, -99, 0)
			ReturnCode = F_DroitsEtLiberation(NomBaseDuppliquer)
			If ReturnCode <> "OK" Then Return ReturnCode

			'Gestion des liens d'une base Sage PARAMETRE
			Call S_EnCoursMenu("-----------------------------------------------------------------------------------------------------", -99, 0)
			Call S_EnCoursMenu("Fichiers Liés " & NomBaseDuppliquer, -99, 0)
			ReturnCode = F_FichierLies(NomBaseDuppliquer)
			If ReturnCode <> "OK" Then Return ReturnCode

			Return ReturnCode
		Catch Ex As Exception
			Return F_InterceptionErreurs(Ex, "", "")
		End Try
	End Function

	'================================================================================================================
	'= Controle existence table P_DOSSIER
	'================================================================================================================
	Private Function F_TableP_DossierExiste(ByVal NomBaseDuppliquer As String, ByRef DonneesExiste As Boolean) As String
		Dim ReturnCode As String = "OK"
		Dim Req As String = ""

		Try
			Req = ""
			' USE switches the batch to the copy before the sysobjects lookup. DonneesExiste is
			' set by F_DataExiste from this query's result.
			Req &= "USE [" & F_SQL_Identifiant(NomBaseDuppliquer) & "] "
			Req &= "SELECT * FROM DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'[DBO].[P_DOSSIER]') AND OBJECTPROPERTY(ID, N'IsTable') = 1 "

			ReturnCode = F_DataExiste(ConnexSQL, Req, DonneesExiste)
			Return ReturnCode
		Catch Ex As Exception
			Return F_InterceptionErreurs(Ex, Req, "")
		End Try
	End Function

	'================================================================================================================
	'= Liberation des positions
	'================================================================================================================
	Function F_DroitsEtLiberation(ByVal NomBaseDuppliquer As String) As String
		Dim ReturnCode As String = "OK"
		Dim Req As String = ""

		Try
			Req = ""
			Req &= "USE [" & F_SQL_Identifiant(NomBaseDuppliquer) & "] "
			' The copy is set to FULL recovery like the bases handled by the backup path.
			Req &= "ALTER DATABASE [" & F_SQL_Identifiant(NomBaseDuppliquer) & "] SET RECOVERY FULL "

			'Début Replace Gestion des droits
			Req &= "EXEC dbo.sp_changedbowner @loginame = N'sa' "
			Req &= "ALTER USER [USER_CBASE] WITH LOGIN = [APPL_CBASE] "
			Req &= "EXEC SP_CHANGE_USERS_LOGIN 'UPDATE_ONE', 'USER_CBASE', 'APPL_CBASE' "
			'Fin Replace Gestion des droits

			Req &= "DBCC CBSQLXP(FREE) "
			' Each DELETE is guarded by an existence test on the table, so the batch also runs on
			' bases lacking some of these tables.
			Req &= "IF EXISTS (SELECT * FROM DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'[DBO].[cbMessage]') AND OBJECTPROPERTY(ID, N'IsTable') = 1) DELETE cbMessage "
			Req &= "IF EXISTS (SELECT * FROM DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'[DBO].[cbNotification]') AND OBJECTPROPERTY(ID, N'IsTable') = 1) DELETE cbNotification "
			Req &= "IF EXISTS (SELECT * FROM DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'[DBO].[cbRegFile]') AND OBJECTPROPERTY(ID, N'IsTable') = 1) DELETE cbRegFile "
			Req &= "IF EXISTS (SELECT * FROM DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'[DBO].[cbRegMessage]') AND OBJECTPROPERTY(ID, N'IsTable') = 1) DELETE cbRegMessage "
			Req &= "IF EXISTS (SELECT * FROM DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'[DBO].[cbRegUser]') AND OBJECTPROPERTY(ID, N'IsTable') = 1) DELETE cbRegUser "
			Req &= "IF EXISTS (SELECT * FROM DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'[DBO].[cbUserSession]') AND OBJECTPROPERTY(ID, N'IsTable') = 1) DELETE cbUserSession "
			Req &= "IF EXISTS (SELECT * FROM DBO.SYSOBJECTS WHERE ID = OBJECT_ID(N'[DBO].[T_INSTANCES]') AND OBJECTPROPERTY(ID, N'IsTable') = 1) DELETE T_INSTANCES "

			' Everything runs as one batch. Any error raises an exception, and the full request
			' text is passed to F_InterceptionErreurs.
			Dim MyCmd As OdbcCommand = F_InitConnexionOdbc(ConnexSQL, Req)
			MyCmd.ExecuteNonQuery()
			Return ReturnCode
		Catch Ex As Exception
			Return F_InterceptionErreurs(Ex, Req, "")
		End Try
	End Function

	'================================================================================================================
	'= Fichiers lies
	'================================================================================================================
	Private Function F_FichierLies(ByVal NomBaseDuppliquer As String) As String
		Dim ReturnCode As String = "OK"
		Dim Req As String = ""

		Try
			Req = ""
			Req &= "USE [" & F_SQL_Identifiant(NomBaseDuppliquer) & "] "
			' Each cbSysLink path is rewritten to a relative ".\<copy name>" with an extension
			' chosen by CB_Type. For example, copy "Compta_1" gets ".\Compta_1.mae" on CPTA rows.
			Req &= "UPDATE cbSysLink SET CB_Path = '.\" & F_SQL_Texte(NomBaseDuppliquer) & ".mae' WHERE CB_Type = 'CPTA' "
			Req &= "UPDATE cbSysLink SET CB_Path = '.\" & F_SQL_Texte(NomBaseDuppliquer) & ".gcm' WHERE CB_Type = 'CIAL' "
			Req &= "UPDATE cbSysLink SET CB_Path = '.\" & F_SQL_Texte(NomBaseDuppliquer) & ".mdp' WHERE CB_Type = 'TRES' "
			Req &= "UPDATE cbSysLink SET CB_Path = '.\" & F_SQL_Texte(NomBaseDuppliquer) & ".imo' WHERE CB_Type = 'IMMO' "

			Dim MyCmd As OdbcCommand = F_InitConnexionOdbc(ConnexSQL, Req)
			MyCmd.ExecuteNonQuery()

			Return ReturnCode
		Catch Ex As Exception
			Return F_InterceptionErreurs(Ex, Req, "")
		End Try
	End Function
End Module
