''' <summary>
''' Edits four text snippets, CSS, JavaScript, body and head, kept in shared fields of common.
''' Loading fills the boxes from those fields; saving writes each box to its own file beside the
''' executable and back into common, while cancel closes without changing either. Reset only refills
''' the boxes from the base values, so nothing persists until save is pressed.
''' </summary>
Public Class Form2

    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CssTextBox.Text = common.mycss
        JavaScriptTextBox.Text = common.MyJs
        BodyTextBox.Text = common.mybody
        txhead.Text = common.myhead
    End Sub
    Public Overloads Sub Createfrm(ByVal frm As Form)


        ' ShowDialog blocks until the form closes, so Dispose runs only afterwards and the
        ' instance cannot be shown again.
        Me.ShowDialog(frm)
        Me.Dispose()

    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Each file is overwritten, not appended, in code page 932, and WriteLine adds a line
        ' break that the common field does not get. If a write throws, the files and fields
        ' written before it are already updated and the form stays open.
        Dim sw As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\css.txt", False, System.Text.Encoding.GetEncoding(932))
        ' CssTextBox.Textの内容をファイルに書き込む
        sw.WriteLine(CssTextBox.Text)
        common.mycss = CssTextBox.Text
        'ファイルを閉じる
        sw.Dispose()

        '------------------------------------------
        Dim sw2 As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\js.txt", False, System.Text.Encoding.GetEncoding(932))
        ' JavaScriptTextBox.Textの内容をファイルに書き込む
        sw2.WriteLine(JavaScriptTextBox.Text)
        common.MyJs = JavaScriptTextBox.Text
        'ファイルを閉じる
        sw2.Dispose()
        '------------------------------------------
        Dim sw3 As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\body.txt", False, System.Text.Encoding.GetEncoding(932))
        ' BodyTextBox.Textの内容をファイルに書き込む
        sw3.WriteLine(BodyTextBox.Text)
        common.mybody = BodyTextBox.Text
        'ファイルを閉じる
        sw3.Dispose()
        '------------------------------------------
        Dim sw4 As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\header.txt", False, System.Text.Encoding.GetEncoding(932))
        ' txhead.Textの内容をファイルに書き込む
        sw4.WriteLine(txhead.Text)
        common.myhead = txhead.Text
        'ファイルを閉じる
        sw4.Dispose()

        Me.Close()

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        CssTextBox.Text = common.basecss
        JavaScriptTextBox.Text = common.basejs
        BodyTextBox.Text = common.basebody
        txhead.Text = common.basehead
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub HelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuItem.Click
        Try
            ' Opens the PDF with its associated program; any failure, such as a missing file, is
            ' silently ignored.
            System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath & "\html.pdf")
        Catch ex As Exception
        End Try
    End Sub
End Class
