<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pbSplash = New System.Windows.Forms.PictureBox()
        CType(Me.pbSplash, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbSplash
        '
        Me.pbSplash.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbSplash.Image = My.Resources.Resources.לוגו_רשות_המיסים
        Me.pbSplash.Name = "pbSplash"
        Me.pbSplash.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbSplash.TabIndex = 0
        Me.pbSplash.TabStop = False
        '
        'SplashScreen
        '
        Me.ClientSize = New System.Drawing.Size(400, 240)
        Me.Controls.Add(Me.pbSplash)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "SplashScreen"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.pbSplash, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pbSplash As PictureBox
End Class
