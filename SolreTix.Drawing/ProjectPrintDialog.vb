' Modal dialog that lets the user choose a printer, a number of copies and a print layout for a
' project. ShowDialog stores the project and the caller's PrinterSettings, then fills the printer
' list and the copies box from those settings before showing the form. Choosing a printer or
' changing the copies writes straight into that same settings object, so the caller reads the
' result through PrinterSettings, while Copies and PrintStyle are read from the controls. The
' printer-settings link opens a standard PrintDialog on the same object and then refreshes the
' controls.
Partial Public Class ProjectPrintDialog
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private _Settings As System.Drawing.Printing.PrinterSettings
    Private _Project As Project

    Public Function ShowDialog(ByVal Project As Project, ByVal Settings As System.Drawing.Printing.PrinterSettings) As System.Windows.Forms.DialogResult
        labelProjectName.Text = Project.Name
        _Project = Project
        _Settings = Settings
        ' The fields must be set first, because RefreshOptions reads the settings through the
        ' PrinterSettings property.
        RefreshOptions()
        Return MyBase.ShowDialog()
    End Function

    Private Sub linkPrinterSettings_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkPrinterSettings.LinkClicked
        Dim PDialog As New PrintDialog
        PDialog.PrinterSettings = _Settings
        If PDialog.ShowDialog() = DialogResult.OK Then
            ' PrintDialog edited the shared settings object, so the printer list and copies box
            ' are reloaded to match it.
            RefreshOptions()
        End If
    End Sub

    Public ReadOnly Property Project() As Project
        Get
            Return _Project
        End Get
    End Property

    Public ReadOnly Property PrinterSettings() As System.Drawing.Printing.PrinterSettings
        Get
            Return _Settings
        End Get
    End Property

    Private Sub RefreshOptions()
        'update printer list
        comboPrinters.Items.Clear()
        Dim I As Integer
        For I = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            comboPrinters.Items.Add(System.Drawing.Printing.PrinterSettings.InstalledPrinters(I))
            ' Selecting the matching entry fires comboPrinters_SelectedIndexChanged, which writes
            ' the same name back into the settings.
            If PrinterSettings.PrinterName = System.Drawing.Printing.PrinterSettings.InstalledPrinters(I) Then comboPrinters.SelectedIndex = I
        Next

        'update number of copies
        numCopies.Text = CStr(PrinterSettings.Copies)

    End Sub

    Private Sub radioMultiplePerPage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioMultiplePerPage.CheckedChanged
        numPerPage.Enabled = radioMultiplePerPage.Checked
        labelPerPage.Enabled = radioMultiplePerPage.Checked
        linkSelectWorkspaces.Enabled = radioMultiplePerPage.Checked
    End Sub

    Private Sub comboPrinters_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPrinters.SelectedIndexChanged
        ' The chosen printer goes into the settings that Print uses; clearing the list chooses none.
        If comboPrinters.SelectedIndex >= 0 Then PrinterSettings.PrinterName = CStr(comboPrinters.SelectedItem)
    End Sub

    Private Sub numCopies_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numCopies.ValueChanged
        ' ValueChanged can fire while no settings have been given yet, so the write is skipped
        ' then; CShort limits copies to 32767, and a larger value throws an overflow.
        If Not PrinterSettings Is Nothing Then
            PrinterSettings.Copies = CShort(numCopies.Value)
        End If
    End Sub

    Public ReadOnly Property Copies() As Integer
        Get
            Return CInt(numCopies.Value)
        End Get
    End Property

    Public Enum PrintStyles
        ScaleToPage
        FitToPage
        Multiple
    End Enum

    Public ReadOnly Property PrintStyle() As PrintStyles
        Get
            ' The radios are tested in this order and the first checked one wins.
            If radioScaleToPage.Checked Then Return PrintStyles.ScaleToPage
            If radioFitToPage.Checked Then Return ProjectPrintDialog.PrintStyles.FitToPage
            If radioMultiplePerPage.Checked Then Return ProjectPrintDialog.PrintStyles.Multiple
        End Get
    End Property
End Class
