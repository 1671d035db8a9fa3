Partial Public Class ExceptionNotifier
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub buttonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOK.Click
        Me.Close()
    End Sub

    'when showing your exception, you should always show it in its own thread, since you don't want
    'your application to fail just because your exception display failed!
    Public Shared Sub Show(ByVal Title As String, ByVal Body As String, Optional ByVal Fatal As Boolean = False)

        With New ExceptionNotifier
            .labelTitle.Text = Title
            .textInfo.Text = Body
            ' Fatal only relabels the button, and what happens after closing is left to the
            ' caller.
            If Fatal Then
                .buttonOK.Text = "Close"
            End If
            ' This blocks the calling thread until the user closes the window.
            .ShowDialog()
            .Dispose()
        End With

    End Sub

End Class
