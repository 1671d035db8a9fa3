Partial Public Class ProjectPrintDialog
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

    Friend WithEvents pictureSymbol As System.Windows.Forms.PictureBox
    Friend WithEvents labelTitle As System.Windows.Forms.Label
    Friend WithEvents comboPrinters As System.Windows.Forms.ComboBox
    Friend WithEvents labelProjectName As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents linkPrinterSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents radioScaleToPage As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents numPerPage As System.Windows.Forms.NumericUpDown
    Friend WithEvents labelPerPage As System.Windows.Forms.Label
    Friend WithEvents linkSelectWorkspaces As System.Windows.Forms.LinkLabel
    Friend WithEvents radioFitToPage As System.Windows.Forms.RadioButton
    Friend WithEvents radioMultiplePerPage As System.Windows.Forms.RadioButton
    Friend WithEvents numCopies As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents buttonPrint As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents buttonShowPreview As System.Windows.Forms.Button
    Friend WithEvents FormPictureEffect1 As SolreTix.Drawing.FormPictureEffect
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ProjectPrintDialog))
        Me.pictureSymbol = New System.Windows.Forms.PictureBox
        Me.labelTitle = New System.Windows.Forms.Label
        Me.comboPrinters = New System.Windows.Forms.ComboBox
        Me.labelProjectName = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.linkPrinterSettings = New System.Windows.Forms.LinkLabel
        Me.radioScaleToPage = New System.Windows.Forms.RadioButton
        Me.radioFitToPage = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.radioMultiplePerPage = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.numPerPage = New System.Windows.Forms.NumericUpDown
        Me.labelPerPage = New System.Windows.Forms.Label
        Me.linkSelectWorkspaces = New System.Windows.Forms.LinkLabel
        Me.numCopies = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.buttonPrint = New System.Windows.Forms.Button
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.buttonShowPreview = New System.Windows.Forms.Button
        Me.FormPictureEffect1 = New SolreTix.Drawing.FormPictureEffect
        CType(Me.numPerPage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pictureSymbol
        '
        Me.pictureSymbol.Image = CType(resources.GetObject("pictureSymbol.Image"), System.Drawing.Image)
        Me.pictureSymbol.Location = New System.Drawing.Point(8, 8)
        Me.pictureSymbol.Name = "pictureSymbol"
        Me.pictureSymbol.Size = New System.Drawing.Size(48, 48)
        Me.pictureSymbol.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pictureSymbol.TabIndex = 2
        Me.pictureSymbol.TabStop = False
        '
        'labelTitle
        '
        Me.labelTitle.AutoSize = True
        Me.labelTitle.BackColor = System.Drawing.Color.Transparent
        Me.labelTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTitle.Location = New System.Drawing.Point(72, 16)
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.Size = New System.Drawing.Size(179, 18)
        Me.labelTitle.TabIndex = 3
        Me.labelTitle.Text = "Please choose print options."
        '
        'comboPrinters
        '
        Me.comboPrinters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPrinters.Location = New System.Drawing.Point(8, 88)
        Me.comboPrinters.Name = "comboPrinters"
        Me.comboPrinters.Size = New System.Drawing.Size(360, 21)
        Me.comboPrinters.TabIndex = 4
        '
        'labelProjectName
        '
        Me.labelProjectName.AutoSize = True
        Me.labelProjectName.BackColor = System.Drawing.Color.Transparent
        Me.labelProjectName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelProjectName.Location = New System.Drawing.Point(72, 32)
        Me.labelProjectName.Name = "labelProjectName"
        Me.labelProjectName.Size = New System.Drawing.Size(76, 18)
        Me.labelProjectName.TabIndex = 5
        Me.labelProjectName.Text = "Project name"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(8, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(176, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Print using this printer:"
        '
        'linkPrinterSettings
        '
        Me.linkPrinterSettings.BackColor = System.Drawing.Color.Transparent
        Me.linkPrinterSettings.Location = New System.Drawing.Point(8, 112)
        Me.linkPrinterSettings.Name = "linkPrinterSettings"
        Me.linkPrinterSettings.Size = New System.Drawing.Size(104, 16)
        Me.linkPrinterSettings.TabIndex = 7
        Me.linkPrinterSettings.TabStop = True
        Me.linkPrinterSettings.Text = "Printer Settings..."
        Me.linkPrinterSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'radioScaleToPage
        '
        Me.radioScaleToPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.radioScaleToPage.BackColor = System.Drawing.Color.Transparent
        Me.radioScaleToPage.Checked = True
        Me.radioScaleToPage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioScaleToPage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioScaleToPage.Location = New System.Drawing.Point(24, 182)
        Me.radioScaleToPage.Name = "radioScaleToPage"
        Me.radioScaleToPage.Size = New System.Drawing.Size(328, 16)
        Me.radioScaleToPage.TabIndex = 8
        Me.radioScaleToPage.TabStop = True
        Me.radioScaleToPage.Text = "Print the active workspace to the center of the page."
        '
        'radioFitToPage
        '
        Me.radioFitToPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.radioFitToPage.BackColor = System.Drawing.Color.Transparent
        Me.radioFitToPage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioFitToPage.Location = New System.Drawing.Point(24, 222)
        Me.radioFitToPage.Name = "radioFitToPage"
        Me.radioFitToPage.Size = New System.Drawing.Size(328, 16)
        Me.radioFitToPage.TabIndex = 9
        Me.radioFitToPage.Text = "Print the active workspace to fit the page."
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Enabled = False
        Me.Label1.Location = New System.Drawing.Point(40, 198)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 16)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "If the workspace is larger than the page, it will be scaled to fit."
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Enabled = False
        Me.Label3.Location = New System.Drawing.Point(40, 238)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(320, 16)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "The active workspace will be scaled to fit the page."
        '
        'radioMultiplePerPage
        '
        Me.radioMultiplePerPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.radioMultiplePerPage.BackColor = System.Drawing.Color.Transparent
        Me.radioMultiplePerPage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioMultiplePerPage.Location = New System.Drawing.Point(24, 262)
        Me.radioMultiplePerPage.Name = "radioMultiplePerPage"
        Me.radioMultiplePerPage.Size = New System.Drawing.Size(328, 16)
        Me.radioMultiplePerPage.TabIndex = 12
        Me.radioMultiplePerPage.Text = "Print multiple workspaces on a page."
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(16, 166)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(256, 16)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "How would you like to print?"
        '
        'numPerPage
        '
        Me.numPerPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.numPerPage.Enabled = False
        Me.numPerPage.Location = New System.Drawing.Point(40, 278)
        Me.numPerPage.Name = "numPerPage"
        Me.numPerPage.Size = New System.Drawing.Size(40, 21)
        Me.numPerPage.TabIndex = 14
        Me.numPerPage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numPerPage.UpDownAlign = System.Windows.Forms.LeftRightAlignment.Left
        Me.numPerPage.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'labelPerPage
        '
        Me.labelPerPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelPerPage.BackColor = System.Drawing.Color.Transparent
        Me.labelPerPage.Enabled = False
        Me.labelPerPage.Location = New System.Drawing.Point(88, 278)
        Me.labelPerPage.Name = "labelPerPage"
        Me.labelPerPage.Size = New System.Drawing.Size(72, 16)
        Me.labelPerPage.TabIndex = 15
        Me.labelPerPage.Text = "per page."
        Me.labelPerPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'linkSelectWorkspaces
        '
        Me.linkSelectWorkspaces.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkSelectWorkspaces.BackColor = System.Drawing.Color.Transparent
        Me.linkSelectWorkspaces.Enabled = False
        Me.linkSelectWorkspaces.Location = New System.Drawing.Point(152, 278)
        Me.linkSelectWorkspaces.Name = "linkSelectWorkspaces"
        Me.linkSelectWorkspaces.Size = New System.Drawing.Size(120, 16)
        Me.linkSelectWorkspaces.TabIndex = 16
        Me.linkSelectWorkspaces.TabStop = True
        Me.linkSelectWorkspaces.Text = "Select Workspaces..."
        Me.linkSelectWorkspaces.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'numCopies
        '
        Me.numCopies.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.numCopies.Location = New System.Drawing.Point(16, 134)
        Me.numCopies.Name = "numCopies"
        Me.numCopies.Size = New System.Drawing.Size(56, 21)
        Me.numCopies.TabIndex = 17
        Me.numCopies.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numCopies.UpDownAlign = System.Windows.Forms.LeftRightAlignment.Left
        Me.numCopies.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.Enabled = False
        Me.Label5.Location = New System.Drawing.Point(80, 134)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 16)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "copies."
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'buttonPrint
        '
        Me.buttonPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonPrint.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonPrint.Location = New System.Drawing.Point(280, 310)
        Me.buttonPrint.Name = "buttonPrint"
        Me.buttonPrint.Size = New System.Drawing.Size(80, 24)
        Me.buttonPrint.TabIndex = 19
        Me.buttonPrint.Text = "Print"
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancel.Location = New System.Drawing.Point(8, 310)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(80, 24)
        Me.buttonCancel.TabIndex = 20
        Me.buttonCancel.Text = "Cancel"
        '
        'buttonShowPreview
        '
        Me.buttonShowPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonShowPreview.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.buttonShowPreview.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonShowPreview.Location = New System.Drawing.Point(160, 312)
        Me.buttonShowPreview.Name = "buttonShowPreview"
        Me.buttonShowPreview.Size = New System.Drawing.Size(112, 24)
        Me.buttonShowPreview.TabIndex = 21
        Me.buttonShowPreview.Text = "Show Preview..."
        '
        'FormPictureEffect1
        '
        Me.FormPictureEffect1.Blend = 0.5!
        Me.FormPictureEffect1.Effect = Me
        Me.FormPictureEffect1.Image = CType(resources.GetObject("FormPictureEffect1.Image"), System.Drawing.Bitmap)
        Me.FormPictureEffect1.Size = New System.Drawing.Size(180, 180)
        '
        'ProjectPrintDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(370, 342)
        Me.Controls.Add(Me.buttonShowPreview)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonPrint)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.numCopies)
        Me.Controls.Add(Me.linkSelectWorkspaces)
        Me.Controls.Add(Me.labelPerPage)
        Me.Controls.Add(Me.numPerPage)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.radioMultiplePerPage)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.radioFitToPage)
        Me.Controls.Add(Me.radioScaleToPage)
        Me.Controls.Add(Me.linkPrinterSettings)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.labelProjectName)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.comboPrinters)
        Me.Controls.Add(Me.pictureSymbol)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ProjectPrintDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Print"
        CType(Me.numPerPage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCopies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
