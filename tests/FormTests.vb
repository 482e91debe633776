Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports Xunit
Imports tatext

' Windows Forms wants one thread, so no test of this assembly runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a fresh folder to convert. Dispose deletes that folder along with any templates
''' saved beside the program, then reloads the templates so the shared values fall back to the base
''' text before the next test.
''' </summary>
Public Class FormTests
    Implements IDisposable

    Private ReadOnly exeDir As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)
    ''' <summary>
    ''' The "books" folder sits inside a unique folder, so its siblings with "_html" and "_temp"
    ''' appended also land inside it and go when Dispose deletes the parent.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "tatext_" & Guid.NewGuid().ToString("N"), "books")
    Private ReadOnly templates() As String = {"css.txt", "js.txt", "body.txt", "header.txt"}

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path.GetDirectoryName(folder), True)
        For Each name As String In templates
            File.Delete(Path.Combine(exeDir, name))
        Next
        ' With the files deleted, each loader resets its shared value to the base text, as the
        ' last loader test shows.
        common.loadCSS() : common.loadJS() : common.loadBODY() : common.loadHEAD()
    End Sub

    ' Types the folder, sets the options and clicks 実行, as a user does in the main window.
    Private Function Convert(preprocess As Boolean, encodingIndex As Integer) As String
        Using frm As New Form1
            frm.Show()
            frm.TextBox2.Text = folder
            frm.CheckBox1.Checked = preprocess
            ' The index picks the output charset in this order: 0 is Shift_JIS, 1 is EUC-JP, 2 is
            ' UTF-7 and 3 is UTF-8.
            frm.ComboBox1.SelectedIndex = encodingIndex
            frm.Button2.PerformClick()
            Return frm.Label1.Text
        End Using
    End Function

    Private Function Page(name As String, enc As Encoding) As String
        ' Output goes to a sibling folder named with "_html" added, one page per source file stem.
        Return File.ReadAllText(Path.Combine(folder & "_html", name & ".html"), enc)
    End Function

    ' Clicks html編集 on the main window and acts on the dialog once it is shown. A failure closes
    ' the dialog and is raised here, so that no error window keeps the test waiting.
    Private Sub EditHtml(frm As Form1, act As Action(Of Form2))
        Dim failure As Exception = Nothing
        ' Button1 opens the dialog modally, so PerformClick blocks. The timer keeps ticking inside
        ' the dialog's message loop and reaches the dialog from there.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog As Form2 = Application.OpenForms.OfType(Of Form2)().FirstOrDefault()
                    If dialog Is Nothing Then Return
                    ' Stops the timer before acting, so a slow act is not entered a second time by
                    ' a later tick.
                    timer.Stop()
                    Try
                        act(dialog)
                    Catch ex As Exception
                        failure = ex
                        dialog.Close()
                    End Try
                End Sub
            timer.Start()
            frm.Button1.PerformClick()
        End Using
        ' Raised only after the modal call returns, once the dialog is closed.
        If failure IsNot Nothing Then Throw failure
    End Sub

    <Fact>
    Public Sub StartCommandOpensTheMainWindow()
        Dim info As New ProcessStartInfo("mono", """" & GetType(Form1).Assembly.Location & """")
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        ' A program still running after five seconds counts as having opened its window; it is
        ' then killed so the test does not hang.
        Using p As Process = Process.Start(info)
            Dim exited As Boolean = p.WaitForExit(5000)
            If Not exited Then p.Kill()
            Assert.False(exited, "the program ended within five seconds")
        End Using
    End Sub

    <Fact>
    Public Sub PreprocessingRemovesAozoraNotationAndTags()
        ' Includes ruby markers, a bracketed annotation and HTML tags; all of them must be gone
        ' from the page after preprocessing.
        File.WriteAllText(Path.Combine(folder, "neko.txt"),
            "｜吾輩《わがはい》は猫である。［＃「猫」に傍点］名前はまだ無い。" & vbCrLf &
            "<b>どこで</b>生れたか<center>とんと</center>見当がつかぬ。" & vbCrLf, New UTF8Encoding(False))

        Dim status As String = Convert(True, 3)

        Dim html As String = Page("neko", Encoding.UTF8)
        Assert.Contains("<meta charset=""utf-8"" />", html)
        Assert.Contains("<title>neko</title>", html)
        Assert.Contains("<p>吾輩は猫である。名前はまだ無い。</p><p>どこで生れたかとんと見当がつかぬ。</p></div></body></html>", html)
        ' The working folder used during preprocessing is removed once the conversion finishes.
        Assert.False(Directory.Exists(folder & "_temp"))
        Assert.StartsWith("完了", status)
    End Sub

    <Fact>
    Public Sub DroppingAFolderPutsItsPathInTheBox()
        Dim book As String = Path.Combine(folder, "book.txt")
        File.WriteAllText(book, "x")
        ' OnDragDrop is protected, so it is raised through reflection on the text box as a real
        ' drop would raise it.
        Dim raise As MethodInfo = GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using frm As New Form1
            frm.Show()
            ' The folder is dropped first and then a file inside it. The box must end up holding
            ' the folder either way.
            For Each dropped As String In {folder, book}
                Dim data As New DataObject(DataFormats.FileDrop, New String() {dropped})
                raise.Invoke(frm.TextBox2, {New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
            Next
            Assert.Equal(folder, frm.TextBox2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ShiftJisTextIsDetectedAndWrittenInEachEncoding()
        Dim text As String = "今日は朝から雨が降っていたので、私は家で本を読むことにした。" &
            "窓の外では木の葉が静かに揺れ、遠くの山には白い雲がかかっている。"
        ' The source is written in code page 932. Each of the four runs must detect it and write
        ' the page in the charset chosen by index, which the page's meta tag names.
        File.WriteAllText(Path.Combine(folder, "ame.txt"), text & vbCrLf & text & vbCrLf, Encoding.GetEncoding(932))
        Dim charsets() As String = {"shift-jis", "euc-jp", "utf-7", "utf-8"}
        Dim encodings() As Encoding = {Encoding.GetEncoding(932), Encoding.GetEncoding("euc-jp"), Encoding.UTF7, Encoding.UTF8}

        For i As Integer = 0 To 3
            Convert(True, i)
            Dim html As String = Page("ame", encodings(i))
            Assert.Contains("<meta charset=""" & charsets(i) & """ />", html)
            Assert.Contains("<p>" & text & "</p><p>" & text & "</p>", html)
        Next
        Convert(False, 3)
        Assert.Contains("<p>" & text & "</p><p>" & text & "</p>", Page("ame", Encoding.UTF8))
    End Sub

    <Fact>
    Public Sub WithoutPreprocessingEachLinePassesThroughUnchanged()
        Dim lines() As String = {"<b>太字</b>と｜漢字《かんじ》", "［＃改ページ］"}
        File.WriteAllLines(Path.Combine(folder, "raw.txt"), lines, New UTF8Encoding(False))

        Convert(False, 3)

        Assert.Contains("<p>" & lines(0) & "</p><p>" & lines(1) & "</p></div>", Page("raw", Encoding.UTF8))
    End Sub

    <Fact>
    Public Sub TempFolderThatCannotBeMadeStopsTheConversion()
        File.WriteAllText(Path.Combine(folder, "book.txt"), "本文")
        ' A plain file sits where the temporary folder must be created, so the creation fails. The
        ' status must show an error and no output folder may appear.
        File.WriteAllText(folder & "_temp", "a file where the folder should go")

        Dim status As String = Convert(True, 3)

        Assert.StartsWith("エラー", status)
        Assert.False(Directory.Exists(folder & "_html"))

        ' A new window with an empty path also reports an error and creates no "_temp" folder in
        ' the working directory.
        Using frm As New Form1
            frm.Show()
            frm.Button2.PerformClick()
            Assert.StartsWith("エラー", frm.Label1.Text)
        End Using
        Assert.False(Directory.Exists("_temp"))
    End Sub

    <Fact>
    Public Sub RegisterSavesTheTemplatesAndTheNextPageCarriesThem()
        File.WriteAllText(Path.Combine(folder, "book.txt"), "本文")
        ' "@title" in the script is replaced by the file stem, so the page shows 'book' in its
        ' place.
        Dim edits() As String = {".tateyomi { color: #111; } /* 縦書き */", "var 題名 = '@title';",
                                 "<div class=""tateyomi"">", "<meta name=""author"" content=""著者"" />"}
        Using frm As New Form1
            frm.Show()
            EditHtml(frm, Sub(dialog)
                              dialog.CssTextBox.Text = edits(0)
                              dialog.JavaScriptTextBox.Text = edits(1)
                              dialog.BodyTextBox.Text = edits(2)
                              dialog.txhead.Text = edits(3)
                              dialog.Button1.PerformClick()
                          End Sub)
        End Using

        Assert.Equal(edits, {common.mycss, common.MyJs, common.mybody, common.myhead})
        For i As Integer = 0 To 3
            ' Each template is saved in code page 932 with a trailing newline, and the shared
            ' values are updated at the same time.
            Assert.Equal(edits(i) & Environment.NewLine, File.ReadAllText(Path.Combine(exeDir, templates(i)), Encoding.GetEncoding(932)))
        Next
        Convert(False, 3)
        Dim html As String = Page("book", Encoding.UTF8)
        Assert.Contains("<style>" & edits(0), html)
        Assert.Contains("var 題名 = 'book';", html)
        Assert.Contains(edits(2), html)
        Assert.Contains(edits(3), html)
    End Sub

    <Fact>
    Public Sub ResetFillsTheBaseTextsAndCancelKeepsTheCommonValues()
        Dim before() As String = {"p {}", "var a;", "<div>", "<meta />"}
        Dim shown() As String = Nothing
        Using frm As New Form1
            frm.Show()
            common.mycss = before(0) : common.MyJs = before(1) : common.mybody = before(2) : common.myhead = before(3)
            EditHtml(frm, Sub(dialog)
                              ' Reset fills the four boxes with the base texts and Cancel then
                              ' closes. The shared values stay as set before and no template file
                              ' is written.
                              dialog.Button3.PerformClick()
                              shown = {dialog.CssTextBox.Text, dialog.JavaScriptTextBox.Text, dialog.BodyTextBox.Text, dialog.txhead.Text}
                              dialog.Button2.PerformClick()
                          End Sub)
        End Using

        Assert.Equal({common.basecss, common.basejs, common.basebody, common.basehead}, shown)
        Assert.Equal(before, {common.mycss, common.MyJs, common.mybody, common.myhead})
        Assert.All(templates, Sub(name) Assert.False(File.Exists(Path.Combine(exeDir, name))))
    End Sub

    <Fact>
    Public Sub SavedTemplatesAreReadAndMissingOnesKeepTheBaseText()
        Dim loaders() As Func(Of Boolean) = {AddressOf common.loadCSS, AddressOf common.loadJS, AddressOf common.loadBODY, AddressOf common.loadHEAD}
        Dim bases() As String = {common.basecss, common.basejs, common.basebody, common.basehead}
        Dim loaded = Function() New String() {common.mycss, common.MyJs, common.mybody, common.myhead}

        For i As Integer = 0 To 3
            File.WriteAllText(Path.Combine(exeDir, templates(i)), "保存した文 " & i, Encoding.GetEncoding(932))
            ' A loader returns True and takes the file text when the file exists, and returns
            ' False and restores the base text when it does not.
            Assert.True(loaders(i)())
            Assert.Equal("保存した文 " & i, loaded()(i))
            File.Delete(Path.Combine(exeDir, templates(i)))
            Assert.False(loaders(i)())
            Assert.Equal(bases(i), loaded()(i))
        Next
    End Sub

    <Fact>
    Public Sub HelpPdfsStandBesideTheProgram()
        For Each name As String In {"tatext.pdf", "html.pdf"}
            ' Each help file must start with the PDF header and end with the end-of-file marker
            ' once trailing whitespace is trimmed.
            Dim text As String = File.ReadAllText(Path.Combine(exeDir, name), Encoding.ASCII).TrimEnd()
            Assert.StartsWith("%PDF", text)
            Assert.EndsWith("%%EOF", text)
        Next
    End Sub
End Class
