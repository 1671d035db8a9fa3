' Stands in for a commercial ink note editor control and its converters: here its Define Flags
' dialog. Written from this code's calls (GalroNor's frmScribble), holding only the members it calls
' or sets.
Imports Agilix.Ink.Scribble

Namespace Agilix.Ink.Dialogs

    ''' <summary>Lets the user add, remove, rename and re-icon flags. The edit is made on a copy;
    ''' OK puts it into the list given as Flags, Cancel leaves that list as it was.</summary>
    Public Class DefineFlags
        Inherits Form

        Private fFlags As List(Of Flag)
        Private ReadOnly fEdit As New List(Of Flag)
        Private fShowing As Boolean

        Private ReadOnly lstFlags As New ListBox With {.Name = "lstFlags"}
        Private ReadOnly txtName As New TextBox With {.Name = "txtName"}
        Private ReadOnly numIcon As New NumericUpDown With {.Name = "numIcon", .Minimum = 0, .Maximum = FlagImages.Count - 1}
        Private ReadOnly picIcon As New PictureBox With {.Name = "picIcon", .SizeMode = PictureBoxSizeMode.CenterImage}
        Private ReadOnly btnAdd As New Button With {.Name = "btnAdd", .Text = "Add"}
        Private ReadOnly btnRemove As New Button With {.Name = "btnRemove", .Text = "Remove"}
        Private ReadOnly btnOK As New Button With {.Name = "btnOK", .Text = "OK", .DialogResult = System.Windows.Forms.DialogResult.OK}
        Private ReadOnly btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = System.Windows.Forms.DialogResult.Cancel}

        Public Sub New()
            Text = "Define Flags"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(360, 200)
            lstFlags.SetBounds(10, 10, 160, 180)
            Dim nameLabel As New Label With {.Text = "Name"}
            nameLabel.SetBounds(180, 12, 50, 20)
            txtName.SetBounds(230, 10, 120, 20)
            Dim iconLabel As New Label With {.Text = "Icon"}
            iconLabel.SetBounds(180, 42, 50, 20)
            numIcon.SetBounds(230, 40, 60, 20)
            picIcon.SetBounds(300, 38, 24, 24)
            btnAdd.SetBounds(180, 80, 80, 23)
            btnRemove.SetBounds(270, 80, 80, 23)
            btnOK.SetBounds(180, 167, 80, 23)
            btnCancel.SetBounds(270, 167, 80, 23)
            Controls.AddRange(New Control() {lstFlags, nameLabel, txtName, iconLabel, numIcon, picIcon, btnAdd, btnRemove, btnOK, btnCancel})
            AcceptButton = btnOK
            CancelButton = btnCancel
            AddHandler lstFlags.SelectedIndexChanged, AddressOf ShowSelected
            AddHandler txtName.TextChanged, AddressOf EditSelected
            AddHandler numIcon.ValueChanged, AddressOf EditSelected
            AddHandler btnAdd.Click, AddressOf AddFlag
            AddHandler btnRemove.Click, AddressOf RemoveFlag
            AddHandler btnOK.Click, AddressOf KeepEdit
            ShowSelected(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>The flags to edit; the dialog works on a copy until OK.</summary>
        Public Property Flags() As List(Of Flag)
            Get
                Return fFlags
            End Get
            Set(ByVal value As List(Of Flag))
                fFlags = value
                fEdit.Clear()
                For Each f As Flag In value
                    fEdit.Add(New Flag(f.Name, f.IconIndex))
                Next
                FillList(0)
            End Set
        End Property

        Private Sub FillList(ByVal selected As Integer)
            lstFlags.Items.Clear()
            For Each f As Flag In fEdit
                lstFlags.Items.Add(f.Name)
            Next
            lstFlags.SelectedIndex = Math.Min(selected, fEdit.Count - 1)
            ShowSelected(Nothing, EventArgs.Empty)
        End Sub

        Private Sub ShowSelected(ByVal sender As Object, ByVal e As EventArgs)
            Dim i As Integer = lstFlags.SelectedIndex
            If fShowing Then Return
            fShowing = True
            txtName.Enabled = i >= 0
            numIcon.Enabled = i >= 0
            btnRemove.Enabled = i >= 0
            txtName.Text = If(i >= 0, fEdit(i).Name, "")
            numIcon.Value = If(i >= 0, fEdit(i).IconIndex Mod FlagImages.Count, 0)
            picIcon.Image = If(i >= 0, FlagImages.GetImage(fEdit(i).IconIndex), Nothing)
            fShowing = False
        End Sub

        Private Sub EditSelected(ByVal sender As Object, ByVal e As EventArgs)
            Dim i As Integer = lstFlags.SelectedIndex
            If fShowing OrElse i < 0 Then Return
            fEdit(i).Name = txtName.Text
            fEdit(i).IconIndex = CInt(numIcon.Value)
            picIcon.Image = FlagImages.GetImage(fEdit(i).IconIndex)
            fShowing = True
            lstFlags.Items(i) = txtName.Text
            lstFlags.SelectedIndex = i
            fShowing = False
        End Sub

        Private Sub AddFlag(ByVal sender As Object, ByVal e As EventArgs)
            fEdit.Add(New Flag("Flag " & CStr(fEdit.Count + 1), fEdit.Count Mod FlagImages.Count))
            FillList(fEdit.Count - 1)
        End Sub

        Private Sub RemoveFlag(ByVal sender As Object, ByVal e As EventArgs)
            Dim i As Integer = lstFlags.SelectedIndex
            If i < 0 Then Return
            fEdit.RemoveAt(i)
            FillList(i)
        End Sub

        Private Sub KeepEdit(ByVal sender As Object, ByVal e As EventArgs)
            If fFlags Is Nothing Then fFlags = New List(Of Flag)
            fFlags.Clear()
            fFlags.AddRange(fEdit)
        End Sub
    End Class

End Namespace
