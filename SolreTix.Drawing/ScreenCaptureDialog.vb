Public Class ScreenCaptureDialog

    Enum ScreenCaptureTypes
        ActiveScreen
        ActiveWindow
        UserSelection
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Determines the capture type given user input.
    ''' </summary>
    Public ReadOnly Property CaptureType() As ScreenCaptureTypes
        Get
            ' If no button is checked, no branch returns and the property yields the enum default,
            ' ActiveScreen. The designer checks radioEntireScreen at start.
            If Me.radioEntireScreen.Checked Then
                Return ScreenCaptureTypes.ActiveScreen
            ElseIf Me.radioActiveApp.Checked Then
                Return ScreenCaptureTypes.ActiveWindow
            ElseIf Me.radioCustom.Checked Then
                Return ScreenCaptureTypes.UserSelection
            End If
        End Get
    End Property

End Class
