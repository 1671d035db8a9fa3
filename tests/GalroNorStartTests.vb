''' <summary>
''' Constructs frmScribble directly and checks that it shows a box containing "No licence", which
''' the queued Modal answer records and closes, and that it leaves the form without controls.
''' </summary>
Public Class GalroNorStartTests

    <Fact>
    Public Sub StartingAsSubMainEndsInTheLicenceRefusal()
        Dim shown As String = Nothing
        Modal.Answer(Sub(box)
                         shown = Modal.MessageText(box)
                         box.Close()
                     End Sub)
        Using form As New GalroNor.frmScribble()
            Assert.Contains("No licence", shown)
            Assert.Equal(0, form.Controls.Count)
        End Using
    End Sub

End Class
