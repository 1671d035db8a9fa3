Partial Class ScreenCaptureDialog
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
    Friend WithEvents labelTitle As System.Windows.Forms.Label
    Friend WithEvents pictureSymbol As System.Windows.Forms.PictureBox
    Friend WithEvents FormPictureEffect1 As FormPictureEffect
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents buttonCapture As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Friend WithEvents NotifyTimer As System.Windows.Forms.NotifyIcon
    Friend WithEvents radioEntireScreen As System.Windows.Forms.RadioButton
    Friend WithEvents radioCustom As System.Windows.Forms.RadioButton
    Friend WithEvents radioActiveApp As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ScreenCaptureDialog))
        Me.labelTitle = New System.Windows.Forms.Label
        Me.pictureSymbol = New System.Windows.Forms.PictureBox
        Me.FormPictureEffect1 = New FormPictureEffect
        Me.Label1 = New System.Windows.Forms.Label
        Me.radioEntireScreen = New System.Windows.Forms.RadioButton
        Me.radioCustom = New System.Windows.Forms.RadioButton
        Me.buttonCapture = New System.Windows.Forms.Button
        Me.radioActiveApp = New System.Windows.Forms.RadioButton
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.NotifyTimer = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'labelTitle
        '
        Me.labelTitle.AutoSize = True
        Me.labelTitle.BackColor = System.Drawing.Color.Transparent
        Me.labelTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTitle.Location = New System.Drawing.Point(64, 13)
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.TabIndex = 8
        Me.labelTitle.Text = "Screen Capture"
        '
        'pictureSymbol
        '
        Me.pictureSymbol.Image = CType(resources.GetObject("pictureSymbol.Image"), System.Drawing.Image)
        Me.pictureSymbol.Location = New System.Drawing.Point(5, 5)
        Me.pictureSymbol.Name = "pictureSymbol"
        Me.pictureSymbol.Size = New System.Drawing.Size(48, 48)
        Me.pictureSymbol.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pictureSymbol.TabIndex = 7
        Me.pictureSymbol.TabStop = False
        '
        'FormPictureEffect1
        '
        Me.FormPictureEffect1.Blend = 0.45!
        Me.FormPictureEffect1.Effect = Me
        Me.FormPictureEffect1.Image = CType(resources.GetObject("FormPictureEffect1.Image"), System.Drawing.Bitmap)
        Me.FormPictureEffect1.Size = New System.Drawing.Size(160, 160)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(64, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 18)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "I want to..."
        '
        'radioEntireScreen
        '
        Me.radioEntireScreen.BackColor = System.Drawing.Color.Transparent
        Me.radioEntireScreen.Checked = True
        Me.radioEntireScreen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioEntireScreen.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioEntireScreen.Location = New System.Drawing.Point(24, 64)
        Me.radioEntireScreen.Name = "radioEntireScreen"
        Me.radioEntireScreen.Size = New System.Drawing.Size(256, 16)
        Me.radioEntireScreen.TabIndex = 10
        Me.radioEntireScreen.TabStop = True
        Me.radioEntireScreen.Text = "... capture my entire screen."
        '
        'radioCustom
        '
        Me.radioCustom.BackColor = System.Drawing.Color.Transparent
        Me.radioCustom.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioCustom.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioCustom.Location = New System.Drawing.Point(24, 88)
        Me.radioCustom.Name = "radioCustom"
        Me.radioCustom.Size = New System.Drawing.Size(256, 16)
        Me.radioCustom.TabIndex = 11
        Me.radioCustom.Text = "... select an area of my screen to capture."
        '
        'buttonCapture
        '
        Me.buttonCapture.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.buttonCapture.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonCapture.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCapture.Location = New System.Drawing.Point(272, 176)
        Me.buttonCapture.Name = "buttonCapture"
        Me.buttonCapture.Size = New System.Drawing.Size(72, 24)
        Me.buttonCapture.TabIndex = 12
        Me.buttonCapture.Text = "Capture!"
        '
        'radioActiveApp
        '
        Me.radioActiveApp.BackColor = System.Drawing.Color.Transparent
        Me.radioActiveApp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioActiveApp.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioActiveApp.Location = New System.Drawing.Point(24, 112)
        Me.radioActiveApp.Name = "radioActiveApp"
        Me.radioActiveApp.Size = New System.Drawing.Size(256, 16)
        Me.radioActiveApp.TabIndex = 13
        Me.radioActiveApp.Text = "... capture the active application window."
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancel.Location = New System.Drawing.Point(8, 176)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(72, 24)
        Me.buttonCancel.TabIndex = 14
        Me.buttonCancel.Text = "Cancel"
        '
        'NotifyTimer
        '
        Me.NotifyTimer.Text = "Screen Capture"
        Me.NotifyTimer.Visible = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(0, 144)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(344, 32)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "You will be given 5 seconds before the screen is captured.  Look in the system tra" & _
        "y for a countdown."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ScreenCaptureDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(352, 206)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.radioActiveApp)
        Me.Controls.Add(Me.buttonCapture)
        Me.Controls.Add(Me.radioCustom)
        Me.Controls.Add(Me.radioEntireScreen)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.pictureSymbol)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "ScreenCaptureDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Screen Capture"
        Me.ResumeLayout(False)

    End Sub

End Class
