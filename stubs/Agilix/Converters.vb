' Stands in for a commercial ink note editor control and its converters: here the file converters.
' Written from this code's calls (GalroNor's frmScribble), holding only the members it calls. Text
' formats carry the pages' text; pictures and ink go to and from a page; a Windows Journal note
' cannot be read here.
Imports System.IO
Imports System.Text
Imports Agilix.Ink.Scribble

Namespace Agilix.Ink.Converters

    Public NotInheritable Class PlainText
        Private Sub New()
        End Sub

        ''' <summary>A one-page document of pageSize holding the stream's text.</summary>
        Public Shared Function ImportScribble(ByVal stream As Stream, ByVal pageSize As Size, ByVal options As Object) As Document
            Return NewDocument(New StreamReader(stream).ReadToEnd(), pageSize)
        End Function

        Public Shared Sub ExportScribble(ByVal document As Document, ByVal stream As Stream)
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(AllText(document))
            stream.Write(bytes, 0, bytes.Length)
        End Sub

        Friend Shared Function NewDocument(ByVal text As String, ByVal pageSize As Size) As Document
            Dim doc As New Document
            Dim page As New Page(doc)
            page.Size = pageSize
            page.Text = text
            doc.Pages.Add(page)
            Return doc
        End Function

        ''' <summary>The pages' text, a blank line between pages.</summary>
        Friend Shared Function AllText(ByVal document As Document) As String
            Dim texts As New List(Of String)
            For Each page As Page In document.Pages
                texts.Add(page.Text)
            Next
            Return String.Join(vbCrLf & vbCrLf, texts.ToArray())
        End Function
    End Class

    ''' <summary>Rich text is read and written by a RichTextBox; the document's format is applied to
    ''' the whole text on export.</summary>
    Public NotInheritable Class RichText
        Private Sub New()
        End Sub

        Public Shared Function ImportScribble(ByVal stream As Stream, ByVal pageSize As Size, ByVal options As Object) As Document
            Using box As New RichTextBox
                box.Rtf = New StreamReader(stream).ReadToEnd()
                Return PlainText.NewDocument(box.Text, pageSize)
            End Using
        End Function

        Public Shared Sub ExportScribble(ByVal document As Document, ByVal stream As Stream)
            Dim f As FormatState = document.Format
            Dim style As FontStyle = FontStyle.Regular
            If f.Bold Then style = style Or FontStyle.Bold
            If f.Italic Then style = style Or FontStyle.Italic
            If f.Underline Then style = style Or FontStyle.Underline
            Using box As New RichTextBox
                box.Text = PlainText.AllText(document)
                box.SelectAll()
                box.SelectionFont = New Font(f.FontName, f.FontSize, style)
                box.SelectionColor = f.Color
                box.SelectionAlignment = If(f.Alignment = Alignment.Center, HorizontalAlignment.Center, If(f.Alignment = Alignment.Right, HorizontalAlignment.Right, HorizontalAlignment.Left))
                box.SelectionBullet = f.ListFormat <> ListFormat.None
                Dim bytes As Byte() = Encoding.ASCII.GetBytes(box.Rtf)
                stream.Write(bytes, 0, bytes.Length)
            End Using
        End Sub
    End Class

    Public NotInheritable Class Image
        Private Sub New()
        End Sub

        ''' <summary>Sets the page's image to the picture in the stream (its first or only frame).</summary>
        Public Shared Sub ImportPage(ByVal page As Page, ByVal stream As Stream, ByVal options As Object)
            Using picture As New Bitmap(stream)
                page.Image = Copy(picture)
            End Using
        End Sub

        ''' <summary>Writes the page, drawn at 96 dpi, as PNG.</summary>
        Public Shared Sub ExportPage(ByVal document As Document, ByVal pageIndex As Integer, ByVal stream As Stream)
            Using picture As Bitmap = Draw(document.Pages(pageIndex))
                picture.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
            End Using
        End Sub

        ''' <summary>A copy that holds nothing open and keeps the picture's resolution.</summary>
        Friend Shared Function Copy(ByVal picture As System.Drawing.Image) As Bitmap
            Dim result As New Bitmap(picture)
            If picture.HorizontalResolution > 0 AndAlso picture.VerticalResolution > 0 Then
                result.SetResolution(picture.HorizontalResolution, picture.VerticalResolution)
            End If
            Return result
        End Function

        Friend Shared Function Draw(ByVal page As Page) As Bitmap
            Const Dpi As Single = 96
            Dim result As New Bitmap(Math.Max(1, CInt(page.Size.Width * Dpi / 2540)), Math.Max(1, CInt(page.Size.Height * Dpi / 2540)))
            result.SetResolution(Dpi, Dpi)
            Using g As Graphics = Graphics.FromImage(result)
                g.ScaleTransform(Dpi / 2540, Dpi / 2540)
                Renderer.DrawPage(g, page, page.Size)
            End Using
            Return result
        End Function
    End Class

    ''' <summary>A page's ink as bytes, through the ink platform's own save and load.</summary>
    Public NotInheritable Class Isf
        Private Sub New()
        End Sub

        Public Shared Sub ImportPage(ByVal page As Page, ByVal stream As Stream, ByVal options As Object)
            Dim buffer As New MemoryStream
            stream.CopyTo(buffer)
            Dim ink As New Global.Microsoft.Ink.Ink
            ink.Load(buffer.ToArray())
            page.Ink = ink
        End Sub

        Public Shared Sub ExportPage(ByVal document As Document, ByVal pageIndex As Integer, ByVal stream As Stream)
            Dim bytes As Byte() = document.Pages(pageIndex).Ink.Save(Global.Microsoft.Ink.PersistenceFormat.InkSerializedFormat)
            stream.Write(bytes, 0, bytes.Length)
        End Sub
    End Class

    ''' <summary>A MIME HTML file: one HTML part with each page's text and picture, and a PNG part
    ''' per page drawn.</summary>
    Public NotInheritable Class Mhtml
        Private Sub New()
        End Sub

        Public Shared Sub ExportScribble(ByVal document As Document, ByVal stream As Stream)
            Const Boundary As String = "----=_ScribblePage"
            Dim html As New StringBuilder("<html><body>" & vbCrLf)
            Dim parts As New StringBuilder
            For i As Integer = 0 To document.Pages.Count - 1
                Dim name As String = "page" & CStr(i + 1) & ".png"
                html.Append("<div><img src=""" & name & """ alt=""Page " & CStr(i + 1) & """><pre>" & System.Net.WebUtility.HtmlEncode(document.Pages(i).Text) & "</pre></div>" & vbCrLf)
                Using picture As Bitmap = Image.Draw(document.Pages(i)), buffer As New MemoryStream
                    picture.Save(buffer, System.Drawing.Imaging.ImageFormat.Png)
                    parts.Append("--" & Boundary & vbCrLf & "Content-Type: image/png" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & "Content-Location: " & name & vbCrLf & vbCrLf)
                    parts.Append(Convert.ToBase64String(buffer.ToArray(), Base64FormattingOptions.InsertLineBreaks) & vbCrLf)
                End Using
            Next
            html.Append("</body></html>" & vbCrLf)
            Dim text As New StringBuilder
            text.Append("MIME-Version: 1.0" & vbCrLf & "Content-Type: multipart/related; boundary=""" & Boundary & """; type=""text/html""" & vbCrLf & vbCrLf)
            text.Append("--" & Boundary & vbCrLf & "Content-Type: text/html; charset=utf-8" & vbCrLf & "Content-Transfer-Encoding: 8bit" & vbCrLf & "Content-Location: note.htm" & vbCrLf & vbCrLf)
            text.Append(html.ToString())
            text.Append(parts.ToString())
            text.Append("--" & Boundary & "--" & vbCrLf)
            Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(text.ToString())
            stream.Write(bytes, 0, bytes.Length)
        End Sub
    End Class

    ''' <summary>A printed page kept as a metafile becomes a one-page document showing it.</summary>
    Public NotInheritable Class PrintJob
        Private Sub New()
        End Sub

        Public Shared Function ImportScribble(ByVal stream As Stream, ByVal options As Object) As Document
            Using picture As New System.Drawing.Imaging.Metafile(stream)
                Dim doc As New Document
                Dim page As New Page(doc)
                page.Image = Image.Copy(picture)
                doc.Pages.Add(page)
                Return doc
            End Using
        End Function
    End Class

    ''' <summary>Windows Journal notes are in a format this machine cannot read.</summary>
    Public NotInheritable Class Journal
        Private Sub New()
        End Sub

        Public Shared Function ImportScribble(ByVal stream As Stream, ByVal options As Object) As Document
            Throw New NotSupportedException("Windows Journal notes cannot be read on this machine.")
        End Function
    End Class

End Namespace
