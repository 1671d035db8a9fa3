Partial Public Class ExceptionNotifier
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pictureSymbol As System.Windows.Forms.PictureBox
    Friend WithEvents labelTitle As System.Windows.Forms.Label
    Friend WithEvents textInfo As System.Windows.Forms.TextBox
    Friend WithEvents buttonOK As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ExceptionNotifier))
        Me.pictureSymbol = New System.Windows.Forms.PictureBox
        Me.labelTitle = New System.Windows.Forms.Label
        Me.textInfo = New System.Windows.Forms.TextBox
        Me.buttonOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'pictureSymbol
        '
        Me.pictureSymbol.Image = CType(resources.GetObject("pictureSymbol.Image"), System.Drawing.Image)
        Me.pictureSymbol.Location = New System.Drawing.Point(5, 8)
        Me.pictureSymbol.Name = "pictureSymbol"
        Me.pictureSymbol.Size = New System.Drawing.Size(48, 48)
        Me.pictureSymbol.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pictureSymbol.TabIndex = 1
        Me.pictureSymbol.TabStop = False
        '
        'labelTitle
        '
        Me.labelTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTitle.Location = New System.Drawing.Point(56, 8)
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.Size = New System.Drawing.Size(286, 48)
        Me.labelTitle.TabIndex = 2
        Me.labelTitle.Text = "Title of the exception goes here."
        Me.labelTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'textInfo
        '
        Me.textInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textInfo.AutoSize = False
        Me.textInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.textInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textInfo.Location = New System.Drawing.Point(8, 64)
        Me.textInfo.Multiline = True
        Me.textInfo.Name = "textInfo"
        Me.textInfo.ReadOnly = True
        Me.textInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textInfo.Size = New System.Drawing.Size(328, 240)
        Me.textInfo.TabIndex = 3
        Me.textInfo.Text = "More information about the exception goes here."
        '
        'buttonOK
        '
        Me.buttonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buttonOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonOK.Location = New System.Drawing.Point(256, 312)
        Me.buttonOK.Name = "buttonOK"
        Me.buttonOK.Size = New System.Drawing.Size(80, 24)
        Me.buttonOK.TabIndex = 4
        Me.buttonOK.Text = "OK"
        '
        'ExceptionNotifier
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(346, 344)
        Me.Controls.Add(Me.buttonOK)
        Me.Controls.Add(Me.textInfo)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.pictureSymbol)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ExceptionNotifier"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SolreTix"
        Me.ResumeLayout(False)

    End Sub

End Class
