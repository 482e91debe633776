Imports System.Text
Imports System.IO
Imports UtfUnknown

''' <summary>
''' Form that turns every .txt file in a chosen folder into one HTML page each. exec2 cleans the
''' text into a sibling "_temp" folder, exec3 wraps those cleaned files into pages in a sibling
''' "_html" folder, and Button2_Click runs the two in that order and then deletes the temp folder.
''' </summary>
Public Class Form1
    Public Structure ST_DATA
        Public year As Integer
        Public month As Integer
        Public day As Integer
        Public hour As Integer
        Public minute As Integer
        Public accountname As String
        Public pcname As String
        Public ip As String
        Public Sub init()
            Me.year = 0
            Me.month = 0
            Me.day = 0
            Me.hour = 0
            Me.minute = 0
            Me.accountname = ""
            Me.pcname = ""
            Me.ip = ""
        End Sub
    End Structure
    Private st() As ST_DATA
    Private sts As Integer
    ''' <summary>
    ''' Copy of CheckBox1 taken at the start of exec2; when False, every pass of exec2 copies lines
    ''' unchanged and only re-encodes them as UTF-8.
    ''' </summary>
    Private faozora As Boolean
    Private pathmain As String
    ''' <summary>
    ''' path1 and path2 are set by exec2 from the folder in TextBox2 and then read by exec3 and
    ''' Button2_Click, so exec2 must run first; for "C:\books" they become "C:\books_temp" and
    ''' "C:\books_html".
    ''' </summary>
    Private path1 As String
    Private path2 As String

    Private Sub TextBox2_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TextBox2.DragDrop
        ' Only the first dropped item is looked at, and it is accepted only if it is a folder, so
        ' dropping a plain file leaves the text box unchanged.
        Dim fileName() As String = e.Data.GetData(DataFormats.FileDrop, False)

        If IO.Directory.Exists(fileName(0)) Then
            TextBox2.Text = fileName(0)
        End If
    End Sub

    Private Sub TextBox2_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TextBox2.DragEnter
        ' Allowing the Copy effect here is what lets a file drop reach TextBox2_DragDrop; data
        ' other than files is refused.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Function cleanfname(sz As String) As String
        ' Returns the name unchanged; exec2 uses the result as the output file name inside path1.
        Return sz
    End Function
    '事前・結果 作成
    Private Function exec2() As Boolean
        ' Runs each source file through three passes: source to temp.txt, temp.txt to temp2.txt,
        ' temp2.txt to path1, each later pass reading the previous output as UTF-8. Returns False
        ' only when the source folder is missing or a working folder cannot be created; a failure
        ' on one file jumps to UNEXEC and skips just that file.
        Dim ch As String
        Dim wline As String
        Dim pos As Integer
        Dim lb As String
        Dim clname As String

        faozora = CheckBox1.Checked

        pathmain = TextBox2.Text
        If Not IO.Directory.Exists(pathmain) Then Return False
        path1 = TextBox2.Text & "_temp"
        path2 = TextBox2.Text & "_html"
        '一時フォルダ作成
        Try
            ' Output from an earlier run is removed first; a delete error, such as the folder not
            ' existing yet, is ignored.
            IO.Directory.Delete(Me.path1, True)
        Catch ex As Exception
        End Try
        Try
            IO.Directory.Delete(Me.path2, True)
        Catch ex As Exception
        End Try

        Try
            IO.Directory.CreateDirectory(path1)
        Catch ex As Exception
            Return False
        End Try
        Try
            IO.Directory.CreateDirectory(path2)
        Catch ex As Exception
            Return False
        End Try
        ' Only .txt files directly in the source folder are processed; subfolders are not
        ' searched.
        For Each filename As String In IO.Directory.GetFiles(Me.TextBox2.Text, "*.txt")
            clname = Me.cleanfname(IO.Path.GetFileName(filename))
            If faozora = False Then
                Me.Label1.Text = "準備中 " & clname
            Else
                Me.Label1.Text = "事前処理中 " & clname

            End If

            ' Lets the form repaint so the label change shows while the loop runs.
            Application.DoEvents()

            'テキスト整理・行命令整理

            Try
                ' temp.txt and temp2.txt sit in the application folder and are overwritten for
                ' each source file.
                Using f As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\temp.txt", False, System.Text.Encoding.UTF8)
                ' The detected encoding is used when the detector finds one; otherwise the file is
                ' read as code page 932.
                Dim result As UtfUnknown.DetectionResult = CharsetDetector.DetectFromFile(filename)
                Dim enc As Encoding = Encoding.GetEncoding(932)
                If Not result.Detected Is Nothing Then
                    enc = result.Detected.Encoding
                End If
                Using sr As New StreamReader(filename, enc)
                    ' br1 and br2 live outside the line loop, so an annotation left open at the
                    ' end of one line keeps swallowing text on the following lines until its
                    ' closing bracket appears.
                    Dim br1 As Boolean = False
                    Dim br2 As Boolean = False

                    Do While sr.Peek() >= 0
                        wline = sr.ReadLine
                        If Me.faozora = False Then
                            f.Write(wline & vbCrLf)
                        Else
                            lb = ""
                            ' Drops annotations of the form ［＃...］: br1 marks a ［ just seen and
                            ' br2 marks being inside one, so "本文［＃傍点］です" becomes "本文です". A ［
                            ' followed by any other character is written back with it, so "［注］"
                            ' stays intact; a ［ at the end of a line is written at the start of
                            ' the next line along with that line's first character.
                            For pos = 1 To wline.Length
                                ch = Mid(wline, pos, 1)
                                If br2 = False Then
                                    If br1 = True Then
                                        If ch = "＃" Then
                                            br2 = True
                                            br1 = False
                                        Else
                                            lb = lb & "［" & ch
                                            br1 = False
                                        End If
                                    Else
                                        If ch = "［" Then
                                            br1 = True
                                        Else
                                            lb = lb & ch
                                        End If
                                    End If
                                Else
                                    If ch = "］" Then
                                        br2 = False
                                    End If
                                End If
                            Next
                            f.Write(lb & vbCrLf)

                        End If
                    Loop
                End Using
                End Using
            Catch ex As Exception
                GoTo UNEXEC
            End Try
            Try
                Using f As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\temp2.txt", False, System.Text.Encoding.UTF8)

                Using sr As New StreamReader(My.Application.Info.DirectoryPath & "\temp.txt", System.Text.Encoding.UTF8)
                    Dim br2 As Boolean = False

                    Do While sr.Peek() >= 0
                        wline = sr.ReadLine
                        If Me.faozora = False Then
                            f.Write(wline & vbCrLf)
                        Else
                            lb = ""
                            ' Removes everything from < to >, brackets included, so "a<b>c"
                            ' becomes "ac"; br2 also carries across lines, so a tag split over two
                            ' lines is removed whole.
                            For pos = 1 To wline.Length
                                ch = Mid(wline, pos, 1)
                                If br2 = False Then
                                    If ch = "<" Then
                                        br2 = True
                                    Else
                                        lb = lb & ch
                                    End If
                                Else
                                    If ch = ">" Then
                                        br2 = False
                                    End If
                                End If
                            Next
                            f.Write(lb & vbCrLf)

                        End If
                    Loop
                End Using
                End Using
            Catch ex As Exception
                GoTo UNEXEC
            End Try
            Try
                Using f As New System.IO.StreamWriter(path1 & "\" & clname, False, System.Text.Encoding.UTF8)

                Using sr As New StreamReader(My.Application.Info.DirectoryPath & "\temp2.txt", System.Text.Encoding.UTF8)
                    Dim br1 As Boolean = False

                    Do While sr.Peek() >= 0
                        wline = sr.ReadLine

                        If Me.faozora = False Then
                            f.Write(wline & vbCrLf)
                        Else
                            wline = wline.Replace("</center>", "").Replace("<center>", "")
                            lb = ""
                            ' Drops ruby readings between 《 and 》 and every ｜ marker, so
                            ' "｜漢字《かんじ》" becomes "漢字"; br1 carries across lines as in the first
                            ' pass.
                            For pos = 1 To wline.Length
                                ch = Mid(wline, pos, 1)
                                If br1 = False Then
                                    If ch = "《" Then
                                        br1 = True
                                    ElseIf ch = "｜" Then
                                    Else
                                        lb = lb & ch
                                    End If
                                Else
                                    If ch = "》" Then
                                        br1 = False
                                    End If
                                End If

                            Next
                            '縦用加工
                            f.Write(lb & vbCrLf)

                        End If
                    Loop
                End Using
                End Using

            Catch ex As Exception
                GoTo UNEXEC
            End Try


' Reached both after the three passes and from any failed pass, so one bad file does not stop the
' rest.
UNEXEC:
        Next

        Return True
    End Function
    ''' <summary>
    ''' Builds one HTML page per cleaned file in path1, writes it into path2, and lists the page
    ''' names, one per line, in text.txt in the application folder through file number 1.
    ''' </summary>
    Private Sub exec3()
        Dim lin As String
        Dim bookname As String

        'リストファイル作成
        FileOpen(1, My.Application.Info.DirectoryPath & "\text.txt", OpenMode.Output)
        For Each filename As String In IO.Directory.GetFiles(path1, "*.txt")
            bookname = IO.Path.GetFileNameWithoutExtension(IO.Path.GetFileName(filename))

            PrintLine(1, bookname & ".html")

            Label1.Text = bookname
            Application.DoEvents()
            Dim b As New StringBuilder
            Dim charset As String = "<meta charset=" & Chr(34) & "utf-8" & Chr(34) & " />"
            ' The meta charset here and the writer encoding chosen below both key off
            ' ComboBox1.SelectedIndex and must stay in step: 0 is Shift_JIS (code page 932), 1 is
            ' EUC-JP, 2 is UTF-7, and any other index keeps UTF-8.
            Select Case ComboBox1.SelectedIndex
                Case 0
                    charset = "<meta charset=" & Chr(34) & "shift-jis" & Chr(34) & " />"
                Case 1
                    charset = "<meta charset=" & Chr(34) & "euc-jp" & Chr(34) & " />"
                Case 2
                    charset = "<meta charset=" & Chr(34) & "utf-7" & Chr(34) & " />"
            End Select
            'テキスト後処理整理
            Dim s As String
            ' Apostrophes and half- and full-width spaces are stripped from the name before it
            ' replaces "@title" in common.MyJs; the page title and heading use the unstripped
            ' name.
            s = bookname.Replace("'", "").Replace("　", "").Replace(" ", "")
            Dim Xjs As String = common.MyJs.Replace("@title", s)
            ' The page head is assembled from the templates that Form1_Load reads through common,
            ' so those loads must finish before exec3 runs.
            Dim output As String = "<!DOCTYPE html>" & vbCrLf & "<html lang=" & Chr(34) & "ja" & Chr(34) & ">" & vbCrLf & "  <head>" & charset & common.myhead & vbCrLf & "  <title>" & bookname & "</title>" & vbCrLf & "  <style>" & common.mycss & vbCrLf & "</style>" & vbCrLf & "<script>" & Xjs & vbCrLf & "</script>" & vbCrLf & "  </head>" & vbCrLf & "  <body>" _
            & common.mybody _
            & vbCrLf & " <p class=" & Chr(34) & "title" & Chr(34) & ">" & bookname & "</p>"
            'html作成
            Dim enc As System.Text.Encoding
            Try
                enc = System.Text.Encoding.UTF8
                Select Case ComboBox1.SelectedIndex
                    Case 0
                        enc = System.Text.Encoding.GetEncoding(932)
                    Case 1
                        enc = System.Text.Encoding.GetEncoding("euc-jp")
                    Case 2
                        enc = System.Text.Encoding.UTF7
                End Select


                ' An existing page of the same name is overwritten; any error while writing one
                ' page is swallowed and the loop goes on to the next file.
                Using sw As New IO.StreamWriter(Me.path2 & "\" & bookname & ".html", False, enc)
                    sw.Write(output)

                    Using sr As New StreamReader(filename, System.Text.Encoding.UTF8)
                        Do While sr.Peek() >= 0
                            Application.DoEvents()

                            lin = sr.ReadLine
                            ' Each cleaned line, an empty one included, becomes its own paragraph.
                            sw.Write("<p>" & lin & "</p>")

                        Loop
                    End Using
                    sw.Write("</div>")
                    sw.Write("</body>")
                    sw.Write("</html>")


                End Using
            Catch ex As Exception
            End Try

        Next

        ' The list file stays open across the whole loop and is closed only here.
        FileClose(1)

    End Sub

    ''' <summary>
    ''' exec2 must succeed before exec3 runs, because exec3 reads the path1 and path2 that exec2
    ''' sets; afterwards the temp folder is deleted, leaving only the _html folder.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        '作る処理
        If exec2() = False Then

            Me.Label1.Text = "エラー。出力フォルダやテキストがロックされていないか確認してください。"
            Return
        End If

        Call Me.exec3()

        Try
            ' Errors while removing path1 are ignored, so a locked temp folder does not stop the
            ' completion message.
            IO.Directory.Delete(Me.path1, True)
        Catch ex As Exception
        End Try
        Label1.Text = "完了 " & path2 & " に出力しました。"
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Index 0 makes Shift_JIS the default output encoding.
        Me.ComboBox1.SelectedIndex = 0
        ' The templates are loaded once at startup; exec3 reads them for every page.
        Call common.loadCSS()
        Call common.loadJS()
        Call common.loadBODY()
        Call common.loadHEAD()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Opens Form2 through its Createfrm method, handing it this form.
        Dim frm2 As Form2 = New Form2
        frm2.Createfrm(Me)

    End Sub

    Private Sub ヘルプPDFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ヘルプPDFToolStripMenuItem.Click
        Try
            ' Opens the help PDF kept in the application folder with the system's default handler;
            ' if it cannot be started, nothing happens.
            Process.Start(My.Application.Info.DirectoryPath & "\tatext.pdf")
        Catch ex As Exception
        End Try

    End Sub
End Class
