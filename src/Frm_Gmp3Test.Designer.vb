<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Frm_Gmp3Test
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.lbl_sonuc = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl_sonuc
        '
        Me.lbl_sonuc.AutoSize = True
        Me.lbl_sonuc.Location = New System.Drawing.Point(12, 9)
        Me.lbl_sonuc.Name = "lbl_sonuc"
        Me.lbl_sonuc.Size = New System.Drawing.Size(50, 13)
        Me.lbl_sonuc.TabIndex = 0
        Me.lbl_sonuc.Text = "Sonuç : "
        '
        'Frm_Gmp3Test
        '
        Me.ClientSize = New System.Drawing.Size(384, 41)
        Me.Controls.Add(Me.lbl_sonuc)
        Me.Name = "Frm_Gmp3Test"
        Me.Text = "Frm_Gmp3Test"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbl_sonuc As System.Windows.Forms.Label
End Class
