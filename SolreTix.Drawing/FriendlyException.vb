''' <summary>An exception with a notice and MessageBox-ready Message.</summary>
''' <remarks>This is synonymous with <b>AlertException</b> or <b>PopupMessageException</b>.</remarks>
Public MustInherit Class FriendlyException : Inherits Exception
    ''' <summary>
    ''' The base Exception gets no message. Message is therefore overridden below to return Info, so
    ''' the popup text and Message always match.
    ''' </summary>
    Public Sub New(ByVal Title As String, ByVal Info As String)
        _Title = Title
        _Info = Info
    End Sub
    Public Sub New(ByVal Title As String, ByVal InfoLines() As String)
        ' Joins the lines with CRLF; an empty entry becomes a blank line, so {"a","","b"} turns
        ' into two lines with a blank line between them.
        Me.New(Title, String.Join(vbCrLf, InfoLines))
    End Sub
    Private _Title As String
    Private _Info As String
    Public Sub New(ByVal message As String)
        Me.New("An unspecific error has occured.", message)
    End Sub
    Public Sub ShowExceptionDialog()
        ExceptionNotifier.Show(Title, Info, False)
    End Sub
    ReadOnly Property Title() As String
        Get
            Return _Title
        End Get
    End Property
    ReadOnly Property Info() As String
        Get
            Return _Info
        End Get
    End Property
    ''' <summary>
    ''' Returns Info, not the base message, which stays unset.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return _Info
        End Get
    End Property
End Class
