Partial Class PDFBrowser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents labelTitle As System.Windows.Forms.Label
    Friend WithEvents pictureSymbol As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PDFBrowser))
        Me.labelTitle = New System.Windows.Forms.Label()
        Me.pictureSymbol = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'labelTitle
        '
        Me.labelTitle.AutoSize = True
        Me.labelTitle.BackColor = System.Drawing.Color.Transparent
        Me.labelTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTitle.Location = New System.Drawing.Point(56, 24)
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.Size = New System.Drawing.Size(136, 18)
        Me.labelTitle.TabIndex = 11
        Me.labelTitle.Text = "Acrobat PDF Browser"
        '
        'pictureSymbol
        '
        Me.pictureSymbol.Image = CType(resources.GetObject("pictureSymbol.Image"), System.Drawing.Image)
        Me.pictureSymbol.Location = New System.Drawing.Point(5, 5)
        Me.pictureSymbol.Name = "pictureSymbol"
        Me.pictureSymbol.Size = New System.Drawing.Size(48, 48)
        Me.pictureSymbol.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pictureSymbol.TabIndex = 10
        Me.pictureSymbol.TabStop = False
        '
        'PDFBrowser
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(504, 318)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.pictureSymbol)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "PDFBrowser"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PDF Browser"
        Me.ResumeLayout(False)

    End Sub

End Class
