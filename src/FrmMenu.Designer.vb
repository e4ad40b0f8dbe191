<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMenu
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMenu))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtEmplacementDonnees = New System.Windows.Forms.TextBox()
        Me.BtLireParam = New System.Windows.Forms.Button()
        Me.BtEcrireParam = New System.Windows.Forms.Button()
        Me.CBNomBase = New System.Windows.Forms.ComboBox()
        Me.BtEmplacementSauvegarde = New System.Windows.Forms.Button()
        Me.BoiteSelectionEmplacement = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RBDuplication = New System.Windows.Forms.RadioButton()
        Me.RBRestauration = New System.Windows.Forms.RadioButton()
        Me.RBSauvegarde = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TxtNomSauvegarde = New System.Windows.Forms.TextBox()
        Me.RBNomLibre = New System.Windows.Forms.RadioButton()
        Me.RBTest = New System.Windows.Forms.RadioButton()
        Me.RB12 = New System.Windows.Forms.RadioButton()
        Me.RB11 = New System.Windows.Forms.RadioButton()
        Me.RB10 = New System.Windows.Forms.RadioButton()
        Me.RB09 = New System.Windows.Forms.RadioButton()
        Me.RB06 = New System.Windows.Forms.RadioButton()
        Me.RB03 = New System.Windows.Forms.RadioButton()
        Me.RB08 = New System.Windows.Forms.RadioButton()
        Me.RB05 = New System.Windows.Forms.RadioButton()
        Me.RB02 = New System.Windows.Forms.RadioButton()
        Me.RB07 = New System.Windows.Forms.RadioButton()
        Me.RB04 = New System.Windows.Forms.RadioButton()
        Me.RB01 = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TxtDuplicationLibre = New System.Windows.Forms.TextBox()
        Me.RBDuplicationLibre = New System.Windows.Forms.RadioButton()
        Me.RBDuplicationTest = New System.Windows.Forms.RadioButton()
        Me.BtGo = New System.Windows.Forms.Button()
        Me.BtQuitter = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtEmplacementSauvegarde = New System.Windows.Forms.TextBox()
        Me.BtEmplacementDonnees = New System.Windows.Forms.Button()
        Me.LblEnCours = New System.Windows.Forms.Label()
        Me.TxtInfo = New System.Windows.Forms.TextBox()
        Me.BtAfficheFichLog = New System.Windows.Forms.Button()
        Me.BtAfficheFichIni = New System.Windows.Forms.Button()
        Me.BtTestMsgErreur = New System.Windows.Forms.Button()
        Me.BtBAT_Lie = New System.Windows.Forms.Button()
        Me.CB_ListeReduite = New System.Windows.Forms.CheckBox()
        Me.BtBAT_Independant = New System.Windows.Forms.Button()
        Me.BtListeUtilisateurs = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(21, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(180, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Nom de la base de donnée"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(21, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(181, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Emplacement des données"
        '
        'TxtEmplacementDonnees
        '
        Me.TxtEmplacementDonnees.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtEmplacementDonnees.Location = New System.Drawing.Point(236, 49)
        Me.TxtEmplacementDonnees.Name = "TxtEmplacementDonnees"
        Me.TxtEmplacementDonnees.Size = New System.Drawing.Size(395, 21)
        Me.TxtEmplacementDonnees.TabIndex = 5
        '
        'BtLireParam
        '
        Me.BtLireParam.Location = New System.Drawing.Point(24, 456)
        Me.BtLireParam.Name = "BtLireParam"
        Me.BtLireParam.Size = New System.Drawing.Size(66, 38)
        Me.BtLireParam.TabIndex = 27
        Me.BtLireParam.Text = "Lecture Param"
        Me.BtLireParam.UseVisualStyleBackColor = True
        '
        'BtEcrireParam
        '
        Me.BtEcrireParam.Location = New System.Drawing.Point(24, 505)
        Me.BtEcrireParam.Name = "BtEcrireParam"
        Me.BtEcrireParam.Size = New System.Drawing.Size(66, 38)
        Me.BtEcrireParam.TabIndex = 28
        Me.BtEcrireParam.Text = "Ecriture Param"
        Me.BtEcrireParam.UseVisualStyleBackColor = True
        '
        'CBNomBase
        '
        Me.CBNomBase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CBNomBase.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CBNomBase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CBNomBase.FormattingEnabled = True
        Me.CBNomBase.Location = New System.Drawing.Point(236, 20)
        Me.CBNomBase.Name = "CBNomBase"
        Me.CBNomBase.Size = New System.Drawing.Size(269, 23)
        Me.CBNomBase.Sorted = True
        Me.CBNomBase.TabIndex = 1
        '
        'BtEmplacementSauvegarde
        '
        Me.BtEmplacementSauvegarde.Location = New System.Drawing.Point(96, 505)
        Me.BtEmplacementSauvegarde.Name = "BtEmplacementSauvegarde"
        Me.BtEmplacementSauvegarde.Size = New System.Drawing.Size(84, 38)
        Me.BtEmplacementSauvegarde.TabIndex = 30
        Me.BtEmplacementSauvegarde.Text = "Emplacement Sauvegarde"
        Me.BtEmplacementSauvegarde.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RBDuplication)
        Me.GroupBox1.Controls.Add(Me.RBRestauration)
        Me.GroupBox1.Controls.Add(Me.RBSauvegarde)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(24, 113)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(460, 66)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Type de Traitements"
        '
        'RBDuplication
        '
        Me.RBDuplication.AutoSize = True
        Me.RBDuplication.Location = New System.Drawing.Point(338, 29)
        Me.RBDuplication.Name = "RBDuplication"
        Me.RBDuplication.Size = New System.Drawing.Size(98, 19)
        Me.RBDuplication.TabIndex = 10
        Me.RBDuplication.TabStop = True
        Me.RBDuplication.Text = "Duplication"
        Me.RBDuplication.UseVisualStyleBackColor = True
        '
        'RBRestauration
        '
        Me.RBRestauration.AutoSize = True
        Me.RBRestauration.Location = New System.Drawing.Point(176, 29)
        Me.RBRestauration.Name = "RBRestauration"
        Me.RBRestauration.Size = New System.Drawing.Size(107, 19)
        Me.RBRestauration.TabIndex = 9
        Me.RBRestauration.TabStop = True
        Me.RBRestauration.Text = "Restauration"
        Me.RBRestauration.UseVisualStyleBackColor = True
        '
        'RBSauvegarde
        '
        Me.RBSauvegarde.AutoSize = True
        Me.RBSauvegarde.Location = New System.Drawing.Point(32, 29)
        Me.RBSauvegarde.Name = "RBSauvegarde"
        Me.RBSauvegarde.Size = New System.Drawing.Size(101, 19)
        Me.RBSauvegarde.TabIndex = 8
        Me.RBSauvegarde.TabStop = True
        Me.RBSauvegarde.Text = "Sauvegarde"
        Me.RBSauvegarde.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TxtNomSauvegarde)
        Me.GroupBox2.Controls.Add(Me.RBNomLibre)
        Me.GroupBox2.Controls.Add(Me.RBTest)
        Me.GroupBox2.Controls.Add(Me.RB12)
        Me.GroupBox2.Controls.Add(Me.RB11)
        Me.GroupBox2.Controls.Add(Me.RB10)
        Me.GroupBox2.Controls.Add(Me.RB09)
        Me.GroupBox2.Controls.Add(Me.RB06)
        Me.GroupBox2.Controls.Add(Me.RB03)
        Me.GroupBox2.Controls.Add(Me.RB08)
        Me.GroupBox2.Controls.Add(Me.RB05)
        Me.GroupBox2.Controls.Add(Me.RB02)
        Me.GroupBox2.Controls.Add(Me.RB07)
        Me.GroupBox2.Controls.Add(Me.RB04)
        Me.GroupBox2.Controls.Add(Me.RB01)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(24, 185)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(607, 185)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        '
        'TxtNomSauvegarde
        '
        Me.TxtNomSauvegarde.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNomSauvegarde.Location = New System.Drawing.Point(491, 141)
        Me.TxtNomSauvegarde.Name = "TxtNomSauvegarde"
        Me.TxtNomSauvegarde.Size = New System.Drawing.Size(96, 21)
        Me.TxtNomSauvegarde.TabIndex = 25
        '
        'RBNomLibre
        '
        Me.RBNomLibre.AutoSize = True
        Me.RBNomLibre.Location = New System.Drawing.Point(467, 144)
        Me.RBNomLibre.Name = "RBNomLibre"
        Me.RBNomLibre.Size = New System.Drawing.Size(14, 13)
        Me.RBNomLibre.TabIndex = 24
        Me.RBNomLibre.TabStop = True
        Me.RBNomLibre.UseVisualStyleBackColor = True
        '
        'RBTest
        '
        Me.RBTest.AutoSize = True
        Me.RBTest.Location = New System.Drawing.Point(311, 141)
        Me.RBTest.Name = "RBTest"
        Me.RBTest.Size = New System.Drawing.Size(88, 19)
        Me.RBTest.TabIndex = 21
        Me.RBTest.TabStop = True
        Me.RBTest.Text = "Base Test"
        Me.RBTest.UseVisualStyleBackColor = True
        '
        'RB12
        '
        Me.RB12.AutoSize = True
        Me.RB12.Location = New System.Drawing.Point(467, 105)
        Me.RB12.Name = "RB12"
        Me.RB12.Size = New System.Drawing.Size(120, 19)
        Me.RB12.TabIndex = 20
        Me.RB12.TabStop = True
        Me.RB12.Text = "12 - Décembre"
        Me.RB12.UseVisualStyleBackColor = True
        '
        'RB11
        '
        Me.RB11.AutoSize = True
        Me.RB11.Location = New System.Drawing.Point(467, 67)
        Me.RB11.Name = "RB11"
        Me.RB11.Size = New System.Drawing.Size(119, 19)
        Me.RB11.TabIndex = 19
        Me.RB11.TabStop = True
        Me.RB11.Text = "11 - Novembre"
        Me.RB11.UseVisualStyleBackColor = True
        '
        'RB10
        '
        Me.RB10.AutoSize = True
        Me.RB10.Location = New System.Drawing.Point(467, 29)
        Me.RB10.Name = "RB10"
        Me.RB10.Size = New System.Drawing.Size(102, 19)
        Me.RB10.TabIndex = 18
        Me.RB10.TabStop = True
        Me.RB10.Text = "10 - octobre"
        Me.RB10.UseVisualStyleBackColor = True
        '
        'RB09
        '
        Me.RB09.AutoSize = True
        Me.RB09.Location = New System.Drawing.Point(311, 105)
        Me.RB09.Name = "RB09"
        Me.RB09.Size = New System.Drawing.Size(124, 19)
        Me.RB09.TabIndex = 17
        Me.RB09.TabStop = True
        Me.RB09.Text = "09 - Septembre"
        Me.RB09.UseVisualStyleBackColor = True
        '
        'RB06
        '
        Me.RB06.AutoSize = True
        Me.RB06.Location = New System.Drawing.Point(176, 105)
        Me.RB06.Name = "RB06"
        Me.RB06.Size = New System.Drawing.Size(81, 19)
        Me.RB06.TabIndex = 14
        Me.RB06.TabStop = True
        Me.RB06.Text = "06 - Juin"
        Me.RB06.UseVisualStyleBackColor = True
        '
        'RB03
        '
        Me.RB03.AutoSize = True
        Me.RB03.Location = New System.Drawing.Point(32, 105)
        Me.RB03.Name = "RB03"
        Me.RB03.Size = New System.Drawing.Size(86, 19)
        Me.RB03.TabIndex = 11
        Me.RB03.TabStop = True
        Me.RB03.Text = "03 - Mars"
        Me.RB03.UseVisualStyleBackColor = True
        '
        'RB08
        '
        Me.RB08.AutoSize = True
        Me.RB08.Location = New System.Drawing.Point(311, 67)
        Me.RB08.Name = "RB08"
        Me.RB08.Size = New System.Drawing.Size(82, 19)
        Me.RB08.TabIndex = 16
        Me.RB08.TabStop = True
        Me.RB08.Text = "08 - Août"
        Me.RB08.UseVisualStyleBackColor = True
        '
        'RB05
        '
        Me.RB05.AutoSize = True
        Me.RB05.Location = New System.Drawing.Point(176, 67)
        Me.RB05.Name = "RB05"
        Me.RB05.Size = New System.Drawing.Size(78, 19)
        Me.RB05.TabIndex = 13
        Me.RB05.TabStop = True
        Me.RB05.Text = "05 - Mai"
        Me.RB05.UseVisualStyleBackColor = True
        '
        'RB02
        '
        Me.RB02.AutoSize = True
        Me.RB02.Location = New System.Drawing.Point(32, 67)
        Me.RB02.Name = "RB02"
        Me.RB02.Size = New System.Drawing.Size(98, 19)
        Me.RB02.TabIndex = 10
        Me.RB02.TabStop = True
        Me.RB02.Text = "02 - Février"
        Me.RB02.UseVisualStyleBackColor = True
        '
        'RB07
        '
        Me.RB07.AutoSize = True
        Me.RB07.Location = New System.Drawing.Point(311, 29)
        Me.RB07.Name = "RB07"
        Me.RB07.Size = New System.Drawing.Size(93, 19)
        Me.RB07.TabIndex = 15
        Me.RB07.TabStop = True
        Me.RB07.Text = "07 - Juillet"
        Me.RB07.UseVisualStyleBackColor = True
        '
        'RB04
        '
        Me.RB04.AutoSize = True
        Me.RB04.Location = New System.Drawing.Point(176, 29)
        Me.RB04.Name = "RB04"
        Me.RB04.Size = New System.Drawing.Size(81, 19)
        Me.RB04.TabIndex = 12
        Me.RB04.TabStop = True
        Me.RB04.Text = "04 - Avril"
        Me.RB04.UseVisualStyleBackColor = True
        '
        'RB01
        '
        Me.RB01.AutoSize = True
        Me.RB01.Location = New System.Drawing.Point(32, 29)
        Me.RB01.Name = "RB01"
        Me.RB01.Size = New System.Drawing.Size(100, 19)
        Me.RB01.TabIndex = 9
        Me.RB01.TabStop = True
        Me.RB01.Text = "01 - Janvier"
        Me.RB01.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TxtDuplicationLibre)
        Me.GroupBox3.Controls.Add(Me.RBDuplicationLibre)
        Me.GroupBox3.Controls.Add(Me.RBDuplicationTest)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(24, 376)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(460, 74)
        Me.GroupBox3.TabIndex = 24
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Type de Duplication"
        '
        'TxtDuplicationLibre
        '
        Me.TxtDuplicationLibre.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDuplicationLibre.Location = New System.Drawing.Point(196, 31)
        Me.TxtDuplicationLibre.Name = "TxtDuplicationLibre"
        Me.TxtDuplicationLibre.Size = New System.Drawing.Size(68, 21)
        Me.TxtDuplicationLibre.TabIndex = 27
        '
        'RBDuplicationLibre
        '
        Me.RBDuplicationLibre.AutoSize = True
        Me.RBDuplicationLibre.Location = New System.Drawing.Point(176, 32)
        Me.RBDuplicationLibre.Name = "RBDuplicationLibre"
        Me.RBDuplicationLibre.Size = New System.Drawing.Size(14, 13)
        Me.RBDuplicationLibre.TabIndex = 26
        Me.RBDuplicationLibre.TabStop = True
        Me.RBDuplicationLibre.UseVisualStyleBackColor = True
        '
        'RBDuplicationTest
        '
        Me.RBDuplicationTest.AutoSize = True
        Me.RBDuplicationTest.Location = New System.Drawing.Point(32, 32)
        Me.RBDuplicationTest.Name = "RBDuplicationTest"
        Me.RBDuplicationTest.Size = New System.Drawing.Size(88, 19)
        Me.RBDuplicationTest.TabIndex = 25
        Me.RBDuplicationTest.TabStop = True
        Me.RBDuplicationTest.Text = "Base Test"
        Me.RBDuplicationTest.UseVisualStyleBackColor = True
        '
        'BtGo
        '
        Me.BtGo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtGo.ForeColor = System.Drawing.Color.Green
        Me.BtGo.Location = New System.Drawing.Point(502, 113)
        Me.BtGo.Name = "BtGo"
        Me.BtGo.Size = New System.Drawing.Size(129, 65)
        Me.BtGo.TabIndex = 32
        Me.BtGo.Text = "Lancer le traitement"
        Me.BtGo.UseVisualStyleBackColor = True
        '
        'BtQuitter
        '
        Me.BtQuitter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtQuitter.Location = New System.Drawing.Point(518, 490)
        Me.BtQuitter.Name = "BtQuitter"
        Me.BtQuitter.Size = New System.Drawing.Size(112, 38)
        Me.BtQuitter.TabIndex = 31
        Me.BtQuitter.Text = "Quitter"
        Me.BtQuitter.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(21, 79)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(209, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Emplacement de la sauvegarde"
        '
        'TxtEmplacementSauvegarde
        '
        Me.TxtEmplacementSauvegarde.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtEmplacementSauvegarde.Location = New System.Drawing.Point(236, 76)
        Me.TxtEmplacementSauvegarde.Name = "TxtEmplacementSauvegarde"
        Me.TxtEmplacementSauvegarde.Size = New System.Drawing.Size(395, 21)
        Me.TxtEmplacementSauvegarde.TabIndex = 7
        '
        'BtEmplacementDonnees
        '
        Me.BtEmplacementDonnees.Location = New System.Drawing.Point(96, 456)
        Me.BtEmplacementDonnees.Name = "BtEmplacementDonnees"
        Me.BtEmplacementDonnees.Size = New System.Drawing.Size(84, 38)
        Me.BtEmplacementDonnees.TabIndex = 29
        Me.BtEmplacementDonnees.Text = "Emplacement Données"
        Me.BtEmplacementDonnees.UseVisualStyleBackColor = True
        '
        'LblEnCours
        '
        Me.LblEnCours.Location = New System.Drawing.Point(655, 490)
        Me.LblEnCours.Name = "LblEnCours"
        Me.LblEnCours.Size = New System.Drawing.Size(492, 23)
        Me.LblEnCours.TabIndex = 36
        '
        'TxtInfo
        '
        Me.TxtInfo.Location = New System.Drawing.Point(655, 20)
        Me.TxtInfo.Multiline = True
        Me.TxtInfo.Name = "TxtInfo"
        Me.TxtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtInfo.Size = New System.Drawing.Size(492, 460)
        Me.TxtInfo.TabIndex = 35
        '
        'BtAfficheFichLog
        '
        Me.BtAfficheFichLog.Location = New System.Drawing.Point(517, 420)
        Me.BtAfficheFichLog.Name = "BtAfficheFichLog"
        Me.BtAfficheFichLog.Size = New System.Drawing.Size(114, 26)
        Me.BtAfficheFichLog.TabIndex = 40
        Me.BtAfficheFichLog.Text = "Voir Fich LOG"
        Me.BtAfficheFichLog.UseVisualStyleBackColor = True
        '
        'BtAfficheFichIni
        '
        Me.BtAfficheFichIni.Location = New System.Drawing.Point(517, 388)
        Me.BtAfficheFichIni.Name = "BtAfficheFichIni"
        Me.BtAfficheFichIni.Size = New System.Drawing.Size(114, 26)
        Me.BtAfficheFichIni.TabIndex = 39
        Me.BtAfficheFichIni.Text = "Voir Fich INI"
        Me.BtAfficheFichIni.UseVisualStyleBackColor = True
        '
        'BtTestMsgErreur
        '
        Me.BtTestMsgErreur.Location = New System.Drawing.Point(518, 452)
        Me.BtTestMsgErreur.Name = "BtTestMsgErreur"
        Me.BtTestMsgErreur.Size = New System.Drawing.Size(113, 27)
        Me.BtTestMsgErreur.TabIndex = 38
        Me.BtTestMsgErreur.Text = "Test msg erreur"
        Me.BtTestMsgErreur.UseVisualStyleBackColor = True
        '
        'BtBAT_Lie
        '
        Me.BtBAT_Lie.Location = New System.Drawing.Point(192, 456)
        Me.BtBAT_Lie.Name = "BtBAT_Lie"
        Me.BtBAT_Lie.Size = New System.Drawing.Size(86, 38)
        Me.BtBAT_Lie.TabIndex = 41
        Me.BtBAT_Lie.Text = "BAT Liés"
        Me.BtBAT_Lie.UseVisualStyleBackColor = True
        '
        'CB_ListeReduite
        '
        Me.CB_ListeReduite.AutoSize = True
        Me.CB_ListeReduite.Checked = True
        Me.CB_ListeReduite.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CB_ListeReduite.Location = New System.Drawing.Point(518, 26)
        Me.CB_ListeReduite.Name = "CB_ListeReduite"
        Me.CB_ListeReduite.Size = New System.Drawing.Size(117, 17)
        Me.CB_ListeReduite.TabIndex = 42
        Me.CB_ListeReduite.Text = "Liste sans base DS"
        Me.CB_ListeReduite.UseVisualStyleBackColor = True
        '
        'BtBAT_Independant
        '
        Me.BtBAT_Independant.Location = New System.Drawing.Point(192, 505)
        Me.BtBAT_Independant.Name = "BtBAT_Independant"
        Me.BtBAT_Independant.Size = New System.Drawing.Size(86, 38)
        Me.BtBAT_Independant.TabIndex = 43
        Me.BtBAT_Independant.Text = "BAT Independants"
        Me.BtBAT_Independant.UseVisualStyleBackColor = True
        '
        'BtListeUtilisateurs
        '
        Me.BtListeUtilisateurs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtListeUtilisateurs.Location = New System.Drawing.Point(331, 456)
        Me.BtListeUtilisateurs.Name = "BtListeUtilisateurs"
        Me.BtListeUtilisateurs.Size = New System.Drawing.Size(128, 38)
        Me.BtListeUtilisateurs.TabIndex = 44
        Me.BtListeUtilisateurs.Text = "Liste Utilisateurs"
        Me.BtListeUtilisateurs.UseVisualStyleBackColor = True
        '
        'FrmMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1160, 555)
        Me.Controls.Add(Me.BtListeUtilisateurs)
        Me.Controls.Add(Me.BtBAT_Independant)
        Me.Controls.Add(Me.CB_ListeReduite)
        Me.Controls.Add(Me.BtBAT_Lie)
        Me.Controls.Add(Me.BtAfficheFichLog)
        Me.Controls.Add(Me.BtAfficheFichIni)
        Me.Controls.Add(Me.BtTestMsgErreur)
        Me.Controls.Add(Me.LblEnCours)
        Me.Controls.Add(Me.TxtInfo)
        Me.Controls.Add(Me.BtEmplacementDonnees)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtEmplacementSauvegarde)
        Me.Controls.Add(Me.BtQuitter)
        Me.Controls.Add(Me.BtGo)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.BtEmplacementSauvegarde)
        Me.Controls.Add(Me.CBNomBase)
        Me.Controls.Add(Me.BtEcrireParam)
        Me.Controls.Add(Me.BtLireParam)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtEmplacementDonnees)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FrmMenu"
        Me.Text = "01/12/2016 - SauveBaseSQL"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtEmplacementDonnees As System.Windows.Forms.TextBox
    Friend WithEvents BtLireParam As System.Windows.Forms.Button
    Friend WithEvents BtEcrireParam As System.Windows.Forms.Button
    Friend WithEvents CBNomBase As System.Windows.Forms.ComboBox
    Friend WithEvents BtEmplacementSauvegarde As System.Windows.Forms.Button
    Friend WithEvents BoiteSelectionEmplacement As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RBDuplication As System.Windows.Forms.RadioButton
    Friend WithEvents RBRestauration As System.Windows.Forms.RadioButton
    Friend WithEvents RBSauvegarde As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RB12 As System.Windows.Forms.RadioButton
    Friend WithEvents RB11 As System.Windows.Forms.RadioButton
    Friend WithEvents RB10 As System.Windows.Forms.RadioButton
    Friend WithEvents RB09 As System.Windows.Forms.RadioButton
    Friend WithEvents RB06 As System.Windows.Forms.RadioButton
    Friend WithEvents RB03 As System.Windows.Forms.RadioButton
    Friend WithEvents RB08 As System.Windows.Forms.RadioButton
    Friend WithEvents RB05 As System.Windows.Forms.RadioButton
    Friend WithEvents RB02 As System.Windows.Forms.RadioButton
    Friend WithEvents RB07 As System.Windows.Forms.RadioButton
    Friend WithEvents RB04 As System.Windows.Forms.RadioButton
    Friend WithEvents RB01 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents RBDuplicationLibre As System.Windows.Forms.RadioButton
    Friend WithEvents RBDuplicationTest As System.Windows.Forms.RadioButton
    Friend WithEvents RBTest As System.Windows.Forms.RadioButton
    Friend WithEvents BtGo As System.Windows.Forms.Button
    Friend WithEvents BtQuitter As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtEmplacementSauvegarde As System.Windows.Forms.TextBox
    Friend WithEvents BtEmplacementDonnees As System.Windows.Forms.Button
    Friend WithEvents TxtDuplicationLibre As System.Windows.Forms.TextBox
    Friend WithEvents TxtNomSauvegarde As System.Windows.Forms.TextBox
    Friend WithEvents RBNomLibre As System.Windows.Forms.RadioButton
    Friend WithEvents LblEnCours As System.Windows.Forms.Label
    Friend WithEvents TxtInfo As System.Windows.Forms.TextBox
    Friend WithEvents BtAfficheFichLog As System.Windows.Forms.Button
    Friend WithEvents BtAfficheFichIni As System.Windows.Forms.Button
    Friend WithEvents BtTestMsgErreur As System.Windows.Forms.Button
    Friend WithEvents BtBAT_Lie As System.Windows.Forms.Button
    Friend WithEvents CB_ListeReduite As System.Windows.Forms.CheckBox
    Friend WithEvents BtBAT_Independant As System.Windows.Forms.Button
    Friend WithEvents BtListeUtilisateurs As System.Windows.Forms.Button

End Class
