<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmListeUtilisateurs
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DataListe = New System.Windows.Forms.DataGridView
        Me.BtFermer = New System.Windows.Forms.Button
        Me.BtRaffraichir = New System.Windows.Forms.Button
        Me.CB_ListeReduite = New System.Windows.Forms.CheckBox
        Me.CBNomBase = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.BtLiberation = New System.Windows.Forms.Button
        CType(Me.DataListe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataListe
        '
        Me.DataListe.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataListe.Location = New System.Drawing.Point(38, 56)
        Me.DataListe.Name = "DataListe"
        Me.DataListe.Size = New System.Drawing.Size(832, 388)
        Me.DataListe.TabIndex = 35
        '
        'BtFermer
        '
        Me.BtFermer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtFermer.Location = New System.Drawing.Point(758, 464)
        Me.BtFermer.Name = "BtFermer"
        Me.BtFermer.Size = New System.Drawing.Size(112, 26)
        Me.BtFermer.TabIndex = 36
        Me.BtFermer.Text = "Fermer"
        Me.BtFermer.UseVisualStyleBackColor = True
        '
        'BtRaffraichir
        '
        Me.BtRaffraichir.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtRaffraichir.Location = New System.Drawing.Point(276, 464)
        Me.BtRaffraichir.Name = "BtRaffraichir"
        Me.BtRaffraichir.Size = New System.Drawing.Size(112, 26)
        Me.BtRaffraichir.TabIndex = 37
        Me.BtRaffraichir.Text = "Raffraichir"
        Me.BtRaffraichir.UseVisualStyleBackColor = True
        '
        'CB_ListeReduite
        '
        Me.CB_ListeReduite.AutoSize = True
        Me.CB_ListeReduite.Checked = True
        Me.CB_ListeReduite.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CB_ListeReduite.Location = New System.Drawing.Point(578, 21)
        Me.CB_ListeReduite.Name = "CB_ListeReduite"
        Me.CB_ListeReduite.Size = New System.Drawing.Size(117, 17)
        Me.CB_ListeReduite.TabIndex = 45
        Me.CB_ListeReduite.Text = "Liste sans base DS"
        Me.CB_ListeReduite.UseVisualStyleBackColor = True
        '
        'CBNomBase
        '
        Me.CBNomBase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CBNomBase.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CBNomBase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CBNomBase.FormattingEnabled = True
        Me.CBNomBase.Location = New System.Drawing.Point(296, 15)
        Me.CBNomBase.Name = "CBNomBase"
        Me.CBNomBase.Size = New System.Drawing.Size(269, 23)
        Me.CBNomBase.Sorted = True
        Me.CBNomBase.TabIndex = 44
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(81, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(180, 15)
        Me.Label1.TabIndex = 43
        Me.Label1.Text = "Nom de la base de donnée"
        '
        'BtLiberation
        '
        Me.BtLiberation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtLiberation.Location = New System.Drawing.Point(436, 464)
        Me.BtLiberation.Name = "BtLiberation"
        Me.BtLiberation.Size = New System.Drawing.Size(142, 26)
        Me.BtLiberation.TabIndex = 46
        Me.BtLiberation.Text = "Libération Utilisateurs"
        Me.BtLiberation.UseVisualStyleBackColor = True
        '
        'FrmListeUtilisateurs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(896, 502)
        Me.Controls.Add(Me.BtLiberation)
        Me.Controls.Add(Me.CB_ListeReduite)
        Me.Controls.Add(Me.CBNomBase)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtRaffraichir)
        Me.Controls.Add(Me.BtFermer)
        Me.Controls.Add(Me.DataListe)
        Me.Name = "FrmListeUtilisateurs"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Liste Utilisateurs Base SQL"
        CType(Me.DataListe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataListe As System.Windows.Forms.DataGridView
    Friend WithEvents BtFermer As System.Windows.Forms.Button
    Friend WithEvents BtRaffraichir As System.Windows.Forms.Button
    Friend WithEvents CB_ListeReduite As System.Windows.Forms.CheckBox
    Friend WithEvents CBNomBase As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtLiberation As System.Windows.Forms.Button
End Class
