Imports System.Linq
Imports System.Reflection

' Windows Forms tests share one UI state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers that drive the UI. Answer answers the next window that opens (a dialog or a message box) from a UI timer,
''' so that a modal call made by the code under test returns and nothing is left waiting.
''' </summary>
Public Module Modal

    ''' <summary>Runs answer on the first visible form that opens after this call.</summary>
    Public Sub Answer(ByVal answer As Action(Of Form))
        Dim before As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If Not before.Contains(f) AndAlso f.Visible Then
                                       t.Stop()
                                       t.Dispose()
                                       answer(f)
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>The text that a message box shows.</summary>
    Public Function MessageText(ByVal box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
    End Function

    ''' <summary>The control as it paints itself.</summary>
    Public Function Snap(ByVal c As Control) As Bitmap
        Dim b As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(b, New Rectangle(Point.Empty, c.Size))
        Return b
    End Function

    ''' <summary>A left-button mouse event (name: MouseDown, MouseMove, MouseUp...) at x, y on the control.</summary>
    Public Sub Mouse(ByVal c As Control, ByVal name As String, ByVal x As Integer, ByVal y As Integer)
        GetType(Control).GetMethod("On" & name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ''' <summary>Clicks the button captioned text anywhere on the form.</summary>
    Public Sub ClickButton(ByVal form As Control, ByVal text As String)
        For Each c As Control In form.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then
                CType(c, Button).PerformClick()
                Return
            End If
            ClickButton(c, text)
        Next
    End Sub

End Module
