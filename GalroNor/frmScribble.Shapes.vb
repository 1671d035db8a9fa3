' Prepares a shape for insertion by applying the current format color, when one is valid, then
' switching the stylus to a mode that inserts that shape.
Option Explicit On 
Option Strict On

Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win.UltraWinToolbars

Imports Microsoft.Ink
Imports Agilix.Ink
Imports Agilix.Ink.Scribble

Partial Public Class frmScribble
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region


    Private Sub InsertShape(ByVal shape As ShapeElement)
        Dim fmt As New FormatCommand
        Me.Scribble1.Scribble.GetCommandStatus(fmt)
        ' Without a valid color, the shape keeps the line color it already had.
        If fmt.State.ColorValid Then
            shape.LineColor = fmt.State.Color
        End If
        Me.Scribble1.StylusMode = New InsertShapeMode(shape)
    End Sub

End Class
