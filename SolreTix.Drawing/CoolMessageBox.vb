' Shows a modal message box whose button captions come from the caller. Each shared Show function
' goes through ShowYesNoCancelDialog, which builds a form, hides any button with an empty caption,
' sizes the body and buttons to their text, shows the form modally and disposes it. The
' constructor records layout values that ResizeFormToFit needs later, and each button click sets
' the matching DialogResult before closing.
Partial Public Class CoolMessageBox
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MaxWidth = labelBody.Width
        ' These are read from the designed layout, before any resize, so the form can later keep
        ' the same height above the label's size.
        HeightFromBottom = Height - labelBody.ClientRectangle.Bottom

    End Sub

#Region " Public Members "

    Public Shared Function ShowYesNoCancelDialog(ByVal Title As String, _
                                           ByVal Body As String, _
                                           ByVal YesButtonText As String, _
                                           ByVal NoButtonText As String, _
                                           ByVal CancelButtonText As String) As DialogResult

        With New CoolMessageBox
            ' setup
            .buttonYes.Text = YesButtonText
            .buttonNo.Text = NoButtonText
            .buttonCancel.Text = CancelButtonText

            ' A button shows only when its caption is non-empty, so passing "" removes that
            ' choice.
            .buttonYes.Visible = .buttonYes.Text <> ""
            .buttonNo.Visible = .buttonNo.Text <> ""
            .buttonCancel.Visible = .buttonCancel.Text <> ""

            .labelTitle.Text = Title
            .labelBody.Text = Body

            ' resize
            .ResizeFormToFit()

            ' display
            Dim Result As DialogResult = .ShowDialog()
            ' The result is kept in a local first so it can still be returned once the form is
            ' disposed.
            .Dispose()
            Return Result
        End With

    End Function

    Public Shared Function ShowOKDialog(ByVal Title As String, _
                                        ByVal Body As String, _
                                        Optional ByVal OKButtonText As String = "OK") As DialogResult

        ' The OK caption is on the Yes button, so its Yes is returned as OK.
        Dim Result As DialogResult = ShowYesNoCancelDialog(Title, Body, OKButtonText, "", "")
        If Result = DialogResult.Yes Then Return DialogResult.OK
        Return Result

    End Function

    Public Shared Function ShowYesNoDialog(ByVal Title As String, _
                                           ByVal Body As String, _
                                           Optional ByVal YesButtonText As String = "Yes", _
                                           Optional ByVal NoButtonText As String = "No") As DialogResult

        ' The empty Cancel caption hides that button, leaving two choices.
        Return ShowYesNoCancelDialog(Title, Body, YesButtonText, NoButtonText, "")

    End Function

#End Region

#Region " Private Members "

    Private Sub buttonYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonYes.Click
        Me.DialogResult = DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub buttonNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonNo.Click
        Me.DialogResult = DialogResult.No
        Me.Close()
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Dim MaxWidth As Integer
    Dim HeightFromBottom As Integer

    Private Sub ResizeFormToFit()
        Dim g As Graphics = Me.CreateGraphics()
        ' The body is wrapped at the designed label width and measured with the form's font, not
        ' the label's.
        Dim size As SizeF = g.MeasureString(labelBody.Text, Me.Font, MaxWidth)

        labelBody.Height = CInt(size.Height)
        ' The form keeps its original gap: with a designed form of 200 and label of 50, the gap is
        ' 150, so a measured 80 gives a form of 230.
        Me.Height = labelBody.ClientRectangle.Bottom + HeightFromBottom

        For Each c As Control In Panel1.Controls
            If TypeOf c Is Button Then
                Dim b As Button = CType(c, Button)
                size = g.MeasureString(b.Text, b.Font)
                ' Only buttons inside Panel1 are resized, each to its caption width plus 15
                ' pixels.
                b.Width = CInt(size.Width + 15)
            End If
        Next
        g.Dispose()
    End Sub

#End Region

End Class
