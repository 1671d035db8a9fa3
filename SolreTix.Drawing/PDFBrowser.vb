''' <summary>
''' Layout, icon and title are all set in the designer part of this class.
''' </summary>
Public Class PDFBrowser
    Inherits System.Windows.Forms.Form

#Region " Declarations "

#End Region

#Region " Properties "

#End Region

#Region " Methods "

#End Region

#Region " Constructor & Destructor "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region " Windows Form Designer generated code "


#End Region

End Class
