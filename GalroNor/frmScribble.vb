' Declares the main ink-drawing form. Main starts it on a single-threaded apartment thread, and
' the constructor checks the class license before building any controls. Fields hold the toolbar,
' ink container, dialogs and print components, along with file, mode, print and pen/brush
' selection state that the form's other members share.
Option Strict Off
Option Explicit On 
Imports Agilix.Ink
Imports Agilix.Ink.Scribble
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<LicenseProvider(GetType(Xheo.Licensing.ExtendedLicenseProvider)), _
Xheo.Licensing.LicenseHelp("Valnotix", "support@inkvendor.example", "www.inkvendor.example", "1-800-555-0100")> _
Partial Public Class frmScribble
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend WithEvents toolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents Form1_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _frmScribble_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmScribble_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmScribble_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmScribble_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents Scribble1 As Agilix.Ink.Scribble.ScribbleContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ScribbleToolbar1 As Agilix.Ink.Scribble.ScribbleToolbar
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


#End Region

#Region "Global var"

    Private fFileName As String
    Private fFilePath As String
    ''' <summary>
    ''' Starts at zero for each new form instance.
    ''' </summary>
    Private fFileNumber As Int32 = 0

#End Region

    Private CurrentMode As ScribbleMode
    Private CurrentFileID As Int32
    Private currentPatientCode As String
    Private currentFolder As String

    ''' <summary>
    ''' Stays Nothing when license validation throws in the constructor.
    ''' </summary>
    Private _license As License = Nothing
    Private templateName As String
    Private doNotLoad As Boolean


    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for its controls and dialogs, so Main must
    ''' keep this attribute.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New frmScribble())
    End Sub

    Public Sub New()
        MyBase.New()

        ' LicenseManager.Validate throws when no valid license is granted. The catch shows the
        ' message and returns early, so InitializeComponent is skipped and every control field
        ' stays Nothing.
        Try
            Me._license = LicenseManager.Validate(GetType(frmScribble), Me)
            ' Set only after validation succeeds; the failure path leaves it False.
            Me.doNotLoad = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return
        End Try

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Disposes the designer's component container only on an explicit Dispose, not during
    ''' finalization, then lets the base form release its own resources.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


    ''' <summary>
    ''' Win32 GetDeviceCaps returns the capability value selected by nIndex for the given device
    ''' context handle.
    ''' </summary>
    <DllImport("gdi32.dll")> _
    Public Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    Private fPrintPage As Int32
    Private fPrintRectangle As Int32

    ''' <summary>
    ''' Starts empty for each new form instance.
    ''' </summary>
    Private fPrintPhysicalRectangles As New ArrayList()

    Private selectedPenColor As Color
    Private selectedBrushColor As Color
    Private penmode As New Agilix.Ink.PenMode
    Private highmode As New Agilix.Ink.HighlighterMode

    Private pencolorkey As String
    Private brushcolorkey As String
    Private selectedpen As String
    Private selectedbrush As String
    Private selectederaser As String
End Class
