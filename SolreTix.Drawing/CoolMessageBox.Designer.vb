Partial Public Class CoolMessageBox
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
    Friend WithEvents labelBody As System.Windows.Forms.Label
    Friend WithEvents FormPictureEffect As SolreTix.Drawing.FormPictureEffect
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents buttonNo As System.Windows.Forms.Button
    Friend WithEvents buttonYes As System.Windows.Forms.Button
    Friend WithEvents UltraFlowLayoutManager1 As Infragistics.Win.Misc.UltraFlowLayoutManager
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CoolMessageBox))
        Me.pictureSymbol = New System.Windows.Forms.PictureBox
        Me.labelTitle = New System.Windows.Forms.Label
        Me.labelBody = New System.Windows.Forms.Label
        Me.FormPictureEffect = New SolreTix.Drawing.FormPictureEffect
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.buttonNo = New System.Windows.Forms.Button
        Me.buttonYes = New System.Windows.Forms.Button
        Me.UltraFlowLayoutManager1 = New Infragistics.Win.Misc.UltraFlowLayoutManager(Me.components)
        Me.Panel1.SuspendLayout()
        CType(Me.UltraFlowLayoutManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pictureSymbol
        '
        Me.pictureSymbol.Image = CType(resources.GetObject("pictureSymbol.Image"), System.Drawing.Image)
        Me.pictureSymbol.Location = New System.Drawing.Point(5, 5)
        Me.pictureSymbol.Name = "pictureSymbol"
        Me.pictureSymbol.Size = New System.Drawing.Size(48, 48)
        Me.pictureSymbol.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pictureSymbol.TabIndex = 0
        Me.pictureSymbol.TabStop = False
        '
        'labelTitle
        '
        Me.labelTitle.AutoSize = True
        Me.labelTitle.BackColor = System.Drawing.Color.Transparent
        Me.labelTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTitle.Location = New System.Drawing.Point(56, 12)
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.Size = New System.Drawing.Size(201, 18)
        Me.labelTitle.TabIndex = 1
        Me.labelTitle.Text = "Title of message box goes here."
        '
        'labelBody
        '
        Me.labelBody.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelBody.BackColor = System.Drawing.Color.Transparent
        Me.labelBody.Location = New System.Drawing.Point(56, 32)
        Me.labelBody.Name = "labelBody"
        Me.labelBody.Size = New System.Drawing.Size(256, 32)
        Me.labelBody.TabIndex = 2
        Me.labelBody.Text = "The body of the message box will appear here."
        '
        'FormPictureEffect
        '
        Me.FormPictureEffect.Blend = 0.5!
        Me.FormPictureEffect.Effect = Me
        Me.FormPictureEffect.Image = CType(resources.GetObject("FormPictureEffect.Image"), System.Drawing.Bitmap)
        Me.FormPictureEffect.Size = New System.Drawing.Size(190, 170)
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.buttonCancel)
        Me.Panel1.Controls.Add(Me.buttonNo)
        Me.Panel1.Controls.Add(Me.buttonYes)
        Me.Panel1.Location = New System.Drawing.Point(0, 72)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(328, 32)
        Me.Panel1.TabIndex = 6
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.buttonCancel.BackColor = System.Drawing.Color.Transparent
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buttonCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancel.Location = New System.Drawing.Point(92, 5)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(72, 24)
        Me.buttonCancel.TabIndex = 8
        Me.buttonCancel.Text = "Cancel"
        Me.buttonCancel.Visible = False
        '
        'buttonNo
        '
        Me.buttonNo.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.buttonNo.BackColor = System.Drawing.Color.Transparent
        Me.buttonNo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buttonNo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonNo.Location = New System.Drawing.Point(169, 5)
        Me.buttonNo.Name = "buttonNo"
        Me.buttonNo.Size = New System.Drawing.Size(72, 24)
        Me.buttonNo.TabIndex = 7
        Me.buttonNo.Text = "No"
        Me.buttonNo.Visible = False
        '
        'buttonYes
        '
        Me.buttonYes.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.buttonYes.BackColor = System.Drawing.Color.Transparent
        Me.buttonYes.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buttonYes.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonYes.Location = New System.Drawing.Point(246, 5)
        Me.buttonYes.Name = "buttonYes"
        Me.buttonYes.Size = New System.Drawing.Size(72, 24)
        Me.buttonYes.TabIndex = 6
        Me.buttonYes.Text = "Yes"
        Me.buttonYes.Visible = False
        '
        'UltraFlowLayoutManager1
        '
        Me.UltraFlowLayoutManager1.Alignment = Infragistics.Win.Layout.FlowLayoutAlignment.Far
        Me.UltraFlowLayoutManager1.ContainerControl = Me.Panel1
        Me.UltraFlowLayoutManager1.Margins.Right = 5
        '
        'CoolMessageBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(322, 104)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.labelBody)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.pictureSymbol)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MinimumSize = New System.Drawing.Size(320, 128)
        Me.Name = "CoolMessageBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SolreTix"
        Me.Panel1.ResumeLayout(False)
        CType(Me.UltraFlowLayoutManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
