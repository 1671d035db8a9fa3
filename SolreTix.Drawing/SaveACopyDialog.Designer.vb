Partial Public Class SaveACopyDialog
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


    Friend WithEvents labelTitle As System.Windows.Forms.Label
    Friend WithEvents pictureSymbol As System.Windows.Forms.PictureBox
    Friend WithEvents labelStepDesc As System.Windows.Forms.Label
    Friend WithEvents Workspaces As SolreTix.Drawing.WorkspaceBrowser
    Friend WithEvents FormPictureEffect1 As SolreTix.Drawing.FormPictureEffect
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents buttonDeselectAll As System.Windows.Forms.Button
    Friend WithEvents buttonSelectAll As System.Windows.Forms.Button
    Protected WithEvents buttonSave As System.Windows.Forms.Button
    Friend WithEvents expandFormat As Infragistics.Win.Misc.UltraExpandableGroupBox
    Friend WithEvents UltraExpandableGroupBoxPanel1 As Infragistics.Win.Misc.UltraExpandableGroupBoxPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comboFormats As System.Windows.Forms.ComboBox
    Friend WithEvents optionMultipage As Infragistics.Win.UltraWinEditors.UltraOptionSet

    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SaveACopyDialog))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.labelStepDesc = New System.Windows.Forms.Label
        Me.labelTitle = New System.Windows.Forms.Label
        Me.pictureSymbol = New System.Windows.Forms.PictureBox
        Me.Workspaces = New SolreTix.Drawing.WorkspaceBrowser
        Me.FormPictureEffect1 = New SolreTix.Drawing.FormPictureEffect
        Me.buttonSave = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.buttonDeselectAll = New System.Windows.Forms.Button
        Me.buttonSelectAll = New System.Windows.Forms.Button
        Me.expandFormat = New Infragistics.Win.Misc.UltraExpandableGroupBox
        Me.UltraExpandableGroupBoxPanel1 = New Infragistics.Win.Misc.UltraExpandableGroupBoxPanel
        Me.optionMultipage = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.comboFormats = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        CType(Me.expandFormat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.expandFormat.SuspendLayout()
        Me.UltraExpandableGroupBoxPanel1.SuspendLayout()
        CType(Me.optionMultipage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelStepDesc
        '
        Me.labelStepDesc.AutoSize = True
        Me.labelStepDesc.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.labelStepDesc.Location = New System.Drawing.Point(56, 24)
        Me.labelStepDesc.Name = "labelStepDesc"
        Me.labelStepDesc.Size = New System.Drawing.Size(240, 16)
        Me.labelStepDesc.TabIndex = 7
        Me.labelStepDesc.Text = "Please choose the workspaces to save a copy of."
        '
        'labelTitle
        '
        Me.labelTitle.AutoSize = True
        Me.labelTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTitle.Location = New System.Drawing.Point(56, 8)
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.Size = New System.Drawing.Size(80, 18)
        Me.labelTitle.TabIndex = 6
        Me.labelTitle.Text = "Save a Copy"
        '
        'pictureSymbol
        '
        Me.pictureSymbol.Image = CType(resources.GetObject("pictureSymbol.Image"), System.Drawing.Image)
        Me.pictureSymbol.Location = New System.Drawing.Point(0, 0)
        Me.pictureSymbol.Name = "pictureSymbol"
        Me.pictureSymbol.Size = New System.Drawing.Size(48, 48)
        Me.pictureSymbol.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pictureSymbol.TabIndex = 5
        Me.pictureSymbol.TabStop = False
        '
        'Workspaces
        '
        Me.Workspaces.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Workspaces.BackColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Workspaces.DisplayProject = Nothing
        Me.Workspaces.Location = New System.Drawing.Point(8, 48)
        Me.Workspaces.Name = "Workspaces"
        Me.Workspaces.Size = New System.Drawing.Size(464, 184)
        Me.Workspaces.Style = SolreTix.Drawing.WorkspaceBrowser.Styles.Check
        Me.Workspaces.TabIndex = 8
        Me.Workspaces.Text = "WorkspaceBrowser1"
        Me.Workspaces.ThumbnailSize = New System.Drawing.Size(112, 112)
        '
        'FormPictureEffect1
        '
        Me.FormPictureEffect1.Blend = 0.5!
        Me.FormPictureEffect1.Effect = Me
        Me.FormPictureEffect1.Image = CType(resources.GetObject("FormPictureEffect1.Image"), System.Drawing.Bitmap)
        Me.FormPictureEffect1.Size = New System.Drawing.Size(200, 200)
        '
        'buttonSave
        '
        Me.buttonSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonSave.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonSave.Location = New System.Drawing.Point(400, 368)
        Me.buttonSave.Name = "buttonSave"
        Me.buttonSave.Size = New System.Drawing.Size(72, 24)
        Me.buttonSave.TabIndex = 9
        Me.buttonSave.Text = "Save"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(8, 368)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(72, 24)
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "Cancel"
        '
        'buttonDeselectAll
        '
        Me.buttonDeselectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonDeselectAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonDeselectAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonDeselectAll.Location = New System.Drawing.Point(312, 368)
        Me.buttonDeselectAll.Name = "buttonDeselectAll"
        Me.buttonDeselectAll.Size = New System.Drawing.Size(72, 24)
        Me.buttonDeselectAll.TabIndex = 11
        Me.buttonDeselectAll.Text = "Deselect All"
        '
        'buttonSelectAll
        '
        Me.buttonSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonSelectAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonSelectAll.Location = New System.Drawing.Point(232, 368)
        Me.buttonSelectAll.Name = "buttonSelectAll"
        Me.buttonSelectAll.Size = New System.Drawing.Size(72, 24)
        Me.buttonSelectAll.TabIndex = 12
        Me.buttonSelectAll.Text = "Select All"
        '
        'expandFormat
        '
        Me.expandFormat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.expandFormat.BackColor = System.Drawing.Color.Transparent
        Me.expandFormat.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.Solid
        Appearance1.AlphaLevel = CType(100, Short)
        Appearance1.BackColor = System.Drawing.Color.White
        Appearance1.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Appearance1.BorderAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Me.expandFormat.ContentAreaAppearance = Appearance1
        Me.expandFormat.Controls.Add(Me.UltraExpandableGroupBoxPanel1)
        Me.expandFormat.ExpandedSize = New System.Drawing.Size(464, 72)
        Appearance2.AlphaLevel = CType(200, Short)
        Appearance2.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Appearance2.BorderAlpha = Infragistics.Win.Alpha.UseAlphaLevel
        Me.expandFormat.HeaderAppearance = Appearance2
        Me.expandFormat.Location = New System.Drawing.Point(8, 240)
        Me.expandFormat.Name = "expandFormat"
        Me.expandFormat.Size = New System.Drawing.Size(464, 120)
        Me.expandFormat.SupportThemes = False
        Me.expandFormat.TabIndex = 13
        Me.expandFormat.Text = "Image Format Options"
        Me.expandFormat.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2003
        '
        'UltraExpandableGroupBoxPanel1
        '
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.optionMultipage)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.comboFormats)
        Me.UltraExpandableGroupBoxPanel1.Controls.Add(Me.Label1)
        Me.UltraExpandableGroupBoxPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraExpandableGroupBoxPanel1.Location = New System.Drawing.Point(3, 22)
        Me.UltraExpandableGroupBoxPanel1.Name = "UltraExpandableGroupBoxPanel1"
        Me.UltraExpandableGroupBoxPanel1.Size = New System.Drawing.Size(458, 95)
        Me.UltraExpandableGroupBoxPanel1.TabIndex = 0
        '
        'optionMultipage
        '
        Me.optionMultipage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance3.BackColor = System.Drawing.Color.Transparent
        Appearance3.BackColor2 = System.Drawing.Color.Transparent
        Appearance3.BackColorDisabled = System.Drawing.Color.Transparent
        Appearance3.BackColorDisabled2 = System.Drawing.Color.Transparent
        Me.optionMultipage.Appearance = Appearance3
        Me.optionMultipage.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.optionMultipage.CheckedIndex = 0
        Me.optionMultipage.ItemAppearance = Appearance4
        ValueListItem1.DataValue = 0
        ValueListItem1.DisplayText = "Save workspaces in a single image file (multipage image)."
        ValueListItem2.DataValue = 1
        ValueListItem2.DisplayText = "Save workspaces in a seperate file."
        Me.optionMultipage.Items.Add(ValueListItem1)
        Me.optionMultipage.Items.Add(ValueListItem2)
        Me.optionMultipage.ItemSpacingVertical = 4
        Me.optionMultipage.Location = New System.Drawing.Point(8, 50)
        Me.optionMultipage.Name = "optionMultipage"
        Me.optionMultipage.Size = New System.Drawing.Size(440, 40)
        Me.optionMultipage.TabIndex = 4
        Me.optionMultipage.Text = "Save workspaces in a single image file (multipage image)."
        '
        'comboFormats
        '
        Me.comboFormats.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboFormats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFormats.Location = New System.Drawing.Point(8, 24)
        Me.comboFormats.Name = "comboFormats"
        Me.comboFormats.Size = New System.Drawing.Size(444, 21)
        Me.comboFormats.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Save using image format:"
        '
        'SaveACopyDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(480, 398)
        Me.Controls.Add(Me.expandFormat)
        Me.Controls.Add(Me.buttonSelectAll)
        Me.Controls.Add(Me.buttonDeselectAll)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.buttonSave)
        Me.Controls.Add(Me.Workspaces)
        Me.Controls.Add(Me.labelStepDesc)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.pictureSymbol)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "SaveACopyDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Save a Copy"
        CType(Me.expandFormat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.expandFormat.ResumeLayout(False)
        Me.UltraExpandableGroupBoxPanel1.ResumeLayout(False)
        CType(Me.optionMultipage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
