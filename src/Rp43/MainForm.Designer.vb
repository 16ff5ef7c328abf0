Namespace Rp43
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private WithEvents btnGenerate As Button
    Private WithEvents btnSave As Button
    Private WithEvents btnClear As Button
	Private txtOutput As TextBox
	Private cmbMarketSegment As ComboBox
	Private picVisualIdentity As PictureBox
	Private lblStatus As Label
    Private components As System.ComponentModel.IContainer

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Branscooti
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1251, 895)
        Me.Name = "Branscooti"
        Me.Text = "Branscooti Dashboard"
        Me.ResumeLayout(False)

End Sub
End Class
End Namespace
