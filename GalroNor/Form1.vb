' Defines an empty Windows form that only runs its designer initialization.
Option Strict Off
Option Explicit On
Public Class Form1
    Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

End Class
