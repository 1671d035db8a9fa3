Imports System.Drawing.Printing
''' <summary>
''' Prints the project's selected workspace through a PrintDocument. The choice made in
''' ProjectPrintDialog decides how the workspace is scaled before it is drawn.
''' </summary>
Public Class ProjectPrinter
    ''' <summary>
    ''' Set by Print from the dialog and read by PrintPage, so it must be set before the document
    ''' prints.
    ''' </summary>
    Private PrintStyle As ProjectPrintDialog.PrintStyles

    ''' <summary>
    ''' The four handlers are attached only here, so a document assigned later through Document
    ''' raises none of them.
    ''' </summary>
    Public Sub New(ByVal Project As Project)
        _Project = Project
        _Document = New PrintDocument
        AddHandler Document.BeginPrint, AddressOf BeginPrint
        AddHandler Document.PrintPage, AddressOf PrintPage
        AddHandler Document.EndPrint, AddressOf EndPrint
        AddHandler Document.QueryPageSettings, AddressOf QueryPageSettings
    End Sub

#Region " Private Instance Fields "

    Private _Project As Project
    Private _Document As PrintDocument

#End Region

#Region " Public Properties "

    Public Property Project() As Project
        Get
            Return _Project
        End Get
        Set(ByVal Value As Project)
            _Project = Value
        End Set
    End Property


    Public Property Document() As PrintDocument
        Get
            Return _Document
        End Get
        Set(ByVal Value As PrintDocument)
            _Document = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' OK prints and returns True; Cancel returns False. Any other dialog result falls through to
    ''' the Boolean default, False.
    ''' </summary>
    Public Function Print() As Boolean
        Using PrintDialog As New ProjectPrintDialog
            Dim Result As System.Windows.Forms.DialogResult = PrintDialog.ShowDialog(Me.Project, Me.Document.PrinterSettings)
            Select Case Result
                Case Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Retry
                    PrintStyle = PrintDialog.PrintStyle
                    ' Retry shows a preview, then reopens the dialog by calling Print again and
                    ' returns that call's result.
                    If Result = System.Windows.Forms.DialogResult.Retry Then
                        ShowPreview()
                        Return Print()
                    End If
                    Me.Document.Print()
                    Return True
                Case Windows.Forms.DialogResult.Cancel

                    Return False

            End Select
        End Using
    End Function

    Public Sub ShowPreview()
        Dim PrintPreviewDialog As New PrintPreviewDialog
        PrintPreviewDialog.Document = Me.Document
        PrintPreviewDialog.ShowDialog()
        PrintPreviewDialog.Dispose()
    End Sub

    Protected Overridable Sub BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs)

    End Sub

    ''' <summary>
    ''' ScaleToPage calls ScaleToFit and FitToPage calls ScaleToSize, each with the page bounds.
    ''' Other styles draw without scaling. HasMorePages is never set, so one page is printed.
    ''' </summary>
    Protected Overridable Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Select Case PrintStyle
            Case ProjectPrintDialog.PrintStyles.ScaleToPage
                Me.Project.SelectedWorkspace.ScaleToFit(New Size(e.PageSettings.Bounds.Width, e.PageSettings.Bounds.Height))

            Case ProjectPrintDialog.PrintStyles.FitToPage
                Me.Project.SelectedWorkspace.ScaleToSize(New Size(e.PageSettings.Bounds.Width, e.PageSettings.Bounds.Height))
        End Select
        Me.Project.SelectedWorkspace.Draw(e.Graphics, False, True, Layer.RenderDestinations.Screen)
        ' Repaints the on-screen surface after the page is drawn.
        Me.Project.Refresh()
    End Sub

    Protected Overridable Sub EndPrint(ByVal sender As Object, ByVal e As PrintEventArgs)

    End Sub

    Protected Overridable Sub QueryPageSettings(ByVal sender As Object, ByVal e As QueryPageSettingsEventArgs)

    End Sub

End Class
