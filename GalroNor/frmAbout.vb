''' <summary>
''' Help > About: names the program and shows the assembly's version.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblTitle.Text = "GalroNor"
        ' The title keeps the form's own typeface and only changes its size and weight.
        Me.lblTitle.Font = New System.Drawing.Font(Me.Font.FontFamily, 14, System.Drawing.FontStyle.Bold)
        Me.lblTitle.SetBounds(12, 12, 260, 30)
        ' The version is read from the assembly that contains this form.
        Me.lblVersion.Text = "Version " & GetType(frmAbout).Assembly.GetName().Version.ToString()
        Me.lblVersion.SetBounds(12, 48, 260, 20)
        Me.btnOK.Text = "OK"
        ' Setting DialogResult closes the form when it was opened with ShowDialog, and that call
        ' returns OK.
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        ' The button's right edge is 197 + 75 = 272, the same as the labels' right edge (12 +
        ' 260).
        Me.btnOK.SetBounds(197, 80, 75, 23)
        Me.AcceptButton = Me.btnOK
        ' This leaves a 12 px right margin, and 115 - (80 + 23) = 12 px below the button.
        Me.ClientSize = New System.Drawing.Size(284, 115)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitle, Me.lblVersion, Me.btnOK})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About GalroNor"
    End Sub

End Class
