<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmChoixBasesPlanif
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ChkListeBase = New System.Windows.Forms.CheckedListBox()
        Me.BtValider = New System.Windows.Forms.Button()
        Me.BtFermer = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ChkListeBase
        '
        Me.ChkListeBase.CheckOnClick = True
        Me.ChkListeBase.Location = New System.Drawing.Point(12, 12)
        Me.ChkListeBase.Name = "ChkListeBase"
        Me.ChkListeBase.Size = New System.Drawing.Size(300, 244)
        Me.ChkListeBase.TabIndex = 0
        '
        'BtValider
        '
        Me.BtValider.Location = New System.Drawing.Point(12, 266)
        Me.BtValider.Name = "BtValider"
        Me.BtValider.Size = New System.Drawing.Size(145, 30)
        Me.BtValider.TabIndex = 1
        Me.BtValider.Text = "Générer les BAT"
        Me.BtValider.UseVisualStyleBackColor = True
        '
        'BtFermer
        '
        Me.BtFermer.Location = New System.Drawing.Point(167, 266)
        Me.BtFermer.Name = "BtFermer"
        Me.BtFermer.Size = New System.Drawing.Size(145, 30)
        Me.BtFermer.TabIndex = 2
        Me.BtFermer.Text = "Fermer"
        Me.BtFermer.UseVisualStyleBackColor = True
        '
        'FrmChoixBasesPlanif
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(324, 308)
        Me.Controls.Add(Me.BtFermer)
        Me.Controls.Add(Me.BtValider)
        Me.Controls.Add(Me.ChkListeBase)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmChoixBasesPlanif"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Choix des bases à sauvegarder"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ChkListeBase As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtValider As System.Windows.Forms.Button
    Friend WithEvents BtFermer As System.Windows.Forms.Button
End Class
