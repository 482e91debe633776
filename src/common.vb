' Supplies default CSS, script, body and head fragments for a vertical-text HTML page, plus
' loaders that replace each fragment with a code-page-932 text file from the application folder.
' The rest is standalone helpers: money rounding and tax, numeric string checks, byte-width text,
' Japanese era names, date arithmetic on ST_DATE, separator splitting, line wrapping, address
' splitting, file-number I/O, logging and Base64. The date helpers build on each other: Cmn_isDate
' gates input, ymdcmp orders dates, Cmn_GetForeDay steps days, and Cmn_GetWarekiData fills the era
' and weekday fields that Cmn_GetDateString prints. Module state is the four my* strings, which
' stay empty until their load function runs, and the wareki_entry/wareki_base table filled by
' Cmn_SetWarekiBaseData.
Option Explicit On
Imports Microsoft.VisualBasic.FileIO

Module common

    Public Const PATHSIZE As Long = 1024&

    ''' <summary>
    ''' Default stylesheet, copied into mycss by loadCSS before css.txt is tried. The .tateyomi
    ''' rules give vertical right-to-left text with horizontal scrolling, .scroll-page is the hidden
    ''' toast that scrollValue shows, and .jump-page is the fixed corner button wrapped in
    ''' basebody's link. The nested "p { &amp;.title ... }" block uses CSS nesting syntax.
    ''' </summary>
    Public basecss As String = "* {" + vbCrLf +
"    padding-top: 5px;" + vbCrLf +
"    margin-bottom: 20px;" + vbCrLf +
"}" + vbCrLf +
"body {" + vbCrLf +
" font-size: 1.2em;" + vbCrLf +
" background-size: cover;" + vbCrLf +
" display: flex;" + vbCrLf +
" justify-content: center;" + vbCrLf +
" align-items: flex-start;" + vbCrLf +
" overflow: hidden;" + vbCrLf +
" max-height: 100vh;" + vbCrLf +
" color: #333;" + vbCrLf +
" font-family:" + vbCrLf +
" ""游ゴシック体"", ""Yu Gothic"", YuGothic, " + vbCrLf +
" ""ヒラギノ角ゴ Pro"", ""Hiragino Kaku Gothic Pro""," + vbCrLf +
" ""メイリオ"", ""Meiryo""," + vbCrLf +
" sans-serif;" + vbCrLf +
"}" + vbCrLf +
".tateyomi {" + vbCrLf +
" writing-mode: vertical-rl;" + vbCrLf +
" max-width: 100vh;" + vbCrLf +
" overflow-x: scroll;" + vbCrLf +
" /* for ios Safari Scroll */" + vbCrLf +
" -webkit-overflow-scrolling: touch;" + vbCrLf +
" background-color: rgba(255, 255, 255, 0.8);" + vbCrLf +
" letter-spacing: 2px;" + vbCrLf +
" line-height: 1.5;" + vbCrLf +
" p {" + vbCrLf +
"  &.title {" + vbCrLf +
"   font-size: 2em;" + vbCrLf +
"  }" + vbCrLf +
"  &:not(.title):first-letter {" + vbCrLf +
"   padding-top: 1.1em;" + vbCrLf +
"  }" + vbCrLf +
" }" + vbCrLf +
"}" + vbCrLf +
".scroll-page {" + vbCrLf +
"  visibility: hidden;" + vbCrLf +
"  font-size:500%;" + vbCrLf +
"  position: fixed;" + vbCrLf +
"  z-index: 1000;" + vbCrLf +
"  left: 5px;" + vbCrLf +
"  top: 0px;" + vbCrLf +
"  min-width: 20px;" + vbCrLf +
"  height: 26px;" + vbCrLf +
"  color: rgba(255, 0, 0, 0.5);" + vbCrLf +
"  text-align: center;" + vbCrLf +
"  padding: 7px 12px 0;" + vbCrLf +
"  line-height: 1;" + vbCrLf +
"}" + vbCrLf +
".jump-page {" + vbCrLf +
"  position: fixed;" + vbCrLf +
"  z-index: 1000;" + vbCrLf +
"  left: 5px;" + vbCrLf +
"  bottom: 0px;" + vbCrLf +
"  min-width: 20px;" + vbCrLf +
"  height: 26px;" + vbCrLf +
"  border-radius: 6px;" + vbCrLf +
"  background: rgba(0, 0, 0, 0.1);" + vbCrLf +
"  color: rgba(255, 0, 0, 0.5);" + vbCrLf +
"  text-align: center;" + vbCrLf +
"  padding: 7px 12px 0;" + vbCrLf +
"  line-height: 1;" + vbCrLf +
"}" + vbCrLf

    Public basejs As String = "$(function() {" + vbCrLf +
    vbTab + "var target = document.getElementById('target');" + vbCrLf +
    "    $('body').on('touchmove', function() {" + vbCrLf +
    vbTab + vbTab + "scrollValue(target.scrollLeft);" + vbCrLf +
    "    });" + vbCrLf +
    "});" + vbCrLf +
    "var vbk = -1;" + vbCrLf +
    "function scrollValue(v) {" + vbCrLf +
    "  var v2 = Math.floor(Math.trunc(Math.abs(v)) / 1000) + 1;" + vbCrLf +
    "  if(vbk != v2){" + vbCrLf +
    "    vbk = v2;" + vbCrLf +
    "    $("".jump-page span"").text(""#."" + String(v2));" + vbCrLf +
    "    var toast = document.getElementById('toast');" + vbCrLf +
    "    toast.textContent = String(v2);" + vbCrLf +
    "    toast.style.visibility = ""visible"";" + vbCrLf +
    "    setTimeout(function() {" + vbCrLf +
    "      toast.style.visibility = ""hidden"";" + vbCrLf +
    "    }, 3000);" + vbCrLf +
    "    localStorage.setItem('@title',v);" + vbCrLf +
    "  }" + vbCrLf +
    "}" + vbCrLf +
    "function cmd() {" + vbCrLf +
    "  var v = localStorage.getItem('@title');" + vbCrLf +
    "  if(v){" + vbCrLf +
    "    vbk = -1;" + vbCrLf +
    "    target.scrollLeft = v;" + vbCrLf +
    "    scrollValue(target.scrollLeft);" + vbCrLf +
    "  }" + vbCrLf +
    "}" + vbCrLf

    ''' <summary>
    ''' Default body prefix, copied into mybody by loadBODY. The toast div and the cmd() link carry
    ''' the ids and classes that basecss and basejs look up. The string ends with the opening tag of
    ''' the container with id "target", whose scrollLeft the script reads.
    ''' </summary>
    Public basebody As String = "<div id=""toast"" class=""scroll-page"" >" + vbCrLf +
    "  <span>1</span>" + vbCrLf +
    "</div>" + vbCrLf +
    "<a href=""#"" onclick=""cmd()"">" + vbCrLf +
    "<div class=""jump-page"">" + vbCrLf +
    "  <span>#</span>" + vbCrLf +
    "</div>" + vbCrLf +
    "</a>" + vbCrLf +
    "" + vbCrLf +
    "<div class=""tateyomi"" id=""target"" style=""position: relative;"">" + vbCrLf

    ''' <summary>
    ''' Default head fragment, copied into myhead by loadHEAD. It loads jQuery 3.7.1 from a CDN,
    ''' which basejs needs for $(function) and $(".jump-page span").
    ''' </summary>
    Public basehead As String = "    <meta http-equiv=""X-UA-Compatible"" content=""IE=edge"" />" + vbCrLf +
    "    <meta name=""viewport"" content=""width=device-width, initial-scale=1.0"" />" + vbCrLf +
    "    <script src=""https://ajax.googleapis.com/ajax/libs/jquery/3.7.1/jquery.min.js""></script>" + vbCrLf

    ''' <summary>
    ''' Active page fragments. Each stays empty until its load function runs, and then holds either
    ''' the file text or the matching base* default.
    ''' </summary>
    Public mycss As String = ""
    Public MyJs As String = ""
    Public mybody As String = ""
    Public myhead As String = ""

    ''' <summary>
    ''' Rows of the gojūon table used by Cmn_isTargetKanaGyou, five characters per row and indexed 0
    ''' to 9. Row 7 holds ゐ and ゑ in the i and e slots, and row 9 is padded with two full-width
    ''' spaces so that every row has five characters.
    ''' </summary>
    Private kana_gyou() As String = { _
            "あいうえお" _
            , "かきくけこ" _
            , "さしすせそ" _
            , "たちつてと" _
            , "なにぬねの" _
            , "はひふへほ" _
            , "まみむめも" _
            , "やゐゆゑよ" _
            , "らりるれろ" _
            , "わをん　　"}

    ''' <summary>
    ''' Sets mycss to basecss, then replaces it with the whole of css.txt from the application
    ''' folder. Returns False when opening or reading fails, in which case mycss keeps the default.
    ''' </summary>
    Public Function loadCSS() As Boolean
        Dim szFileName As String = My.Application.Info.DirectoryPath + "\css.txt"
        ' Assigned before the Try so that any failure while opening or reading still leaves a
        ' usable stylesheet.
        mycss = basecss
        Try
            ' Code page 932 is Shift_JIS, so the file must be saved in that encoding for its
            ' Japanese text to come through intact.
            Dim FileObj As New System.IO.StreamReader(szFileName, System.Text.Encoding.GetEncoding(932))
            mycss = FileObj.ReadToEnd()
            FileObj.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Same pattern as loadCSS: MyJs gets basejs, then js.txt from the application folder replaces
    ''' it. False means the default remains.
    ''' </summary>
    Public Function loadJS() As Boolean
        Dim szFileName As String = My.Application.Info.DirectoryPath + "\js.txt"
        MyJs = basejs
        Try
            Dim FileObj As New System.IO.StreamReader(szFileName, System.Text.Encoding.GetEncoding(932))
            MyJs = FileObj.ReadToEnd()
            FileObj.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Same pattern with body.txt: mybody keeps basebody when the file cannot be opened or read.
    ''' </summary>
    Public Function loadBODY() As Boolean
        Dim szFileName As String = My.Application.Info.DirectoryPath + "\body.txt"
        mybody = basebody
        Try
            Dim FileObj As New System.IO.StreamReader(szFileName, System.Text.Encoding.GetEncoding(932))
            mybody = FileObj.ReadToEnd()
            FileObj.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Same pattern with header.txt: myhead keeps basehead when the file cannot be opened or read.
    ''' </summary>
    Public Function loadHEAD() As Boolean
        Dim szFileName As String = My.Application.Info.DirectoryPath + "\header.txt"
        myhead = basehead
        Try
            Dim FileObj As New System.IO.StreamReader(szFileName, System.Text.Encoding.GetEncoding(932))
            myhead = FileObj.ReadToEnd()
            FileObj.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Sub Com_Debug(ByVal str As String)
        MsgBox(str, MsgBoxStyle.Information, "Debug Message")
    End Sub

    Public Sub Com_CriticalMessage(ByVal str As String)
        MsgBox(str, MsgBoxStyle.Critical, "重大なエラー")
    End Sub

    ''' <summary>
    ''' Rounds half away from zero at iDigits decimal places: the value is scaled by 10^iDigits,
    ''' rounded with Floor(+0.5) or Ceiling(-0.5), then scaled back. For example, 1.25 with 1 digit
    ''' gives floor(12.5+0.5)/10 = 1.3, and -1.25 gives ceiling(-12.5-0.5)/10 = -1.3.
    ''' </summary>
    Public Function Cmn_ToHalfAdjust(ByVal dValue As Double _
                                , ByVal iDigits As Integer) As Double
        Dim dCoef As Double
        dCoef = 10.0 ^ iDigits

        ' Zero falls into the Ceiling branch, which still returns 0.
        If dValue > 0.0 Then
            Cmn_ToHalfAdjust = (Math.Floor(dValue * dCoef + 0.5) / dCoef)
        Else
            Cmn_ToHalfAdjust = (Math.Ceiling(dValue * dCoef - 0.5) / dCoef)
        End If
    End Function

    ''' <summary>
    ''' Adds TaxRate percent, then adds FractionalPartValue/10 and truncates with Fix. For example,
    ''' 105 at 8% is 113.4: Omission gives 113, RoundOff (+0.5 = 113.9) gives 113, and Upvaluation
    ''' (+0.9 = 114.3) gives 114.
    ''' </summary>
    Public Function Cmn_TaxIncluded(ByVal Amount As Decimal _
                               , ByVal TaxRate As Double _
                               , ByVal FractionalPartValue As FractionalPart) As Decimal
        Return Fix((Amount * (1 + (TaxRate / 100))) + (FractionalPartValue / 10))
    End Function

    ''' <summary>
    ''' Rounds Amount to an Integer by adding FractionalPartValue/10 and truncating toward zero. For
    ''' a positive 7.5, RoundOff gives Fix(8.0) = 8 and Omission gives 7.
    ''' </summary>
    Public Function Cmn_RoundControl(ByVal Amount As Double, ByVal FractionalPartValue As FractionalPart) As Integer
        Return CInt(Fix(Amount + (FractionalPartValue / 10)))
    End Function

    ''' <summary>
    ''' The value is tenths added before truncation. 0 truncates, 5 rounds halves up, and 9 raises
    ''' any positive fraction of at least 0.1, so 2.1 becomes 3 while 2.05 stays 2.
    ''' </summary>
    Public Enum FractionalPart As Byte
        Omission = 0
        RoundOff = 5
        Upvaluation = 9
    End Enum

    ''' <summary>
    ''' Tax categories for Cmn_GetZeikomi: the amount excludes tax, includes tax, or is untaxed.
    ''' </summary>
    Public Const C_TAX_OUT As Integer = 0
    Public Const C_TAX_IN As Integer = 1
    Public Const C_TAX_NONE As Integer = 2

    ''' <summary>
    ''' Splits Kingaku into tax (zeigaku) and the pre-tax amount (zeinuki) through the ByRef
    ''' arguments, and returns the tax-inclusive total. zei is a percentage and the tax is always
    ''' truncated. Any Zeikubun other than the three constants returns 0 and leaves both ByRef
    ''' outputs unchanged.
    ''' </summary>
    Public Function Cmn_GetZeikomi(ByVal Zeikubun As Integer, ByVal zei As Integer, ByVal Kingaku As Long, ByRef zeigaku As Long, ByRef zeinuki As Long) As Long
        Dim dZei As Double
        Dim dKingaku As Double
        Dim lZeiKomi As Long

        dZei = zei
        dKingaku = Kingaku

        lZeiKomi = 0

        Select Case Zeikubun
            Case C_TAX_IN
                ' The amount already includes tax, so the tax is the amount minus amount/(1+rate).
                ' For example, 1000 at 10 gives 1000 - 909.09 = 90.9, truncated to 90; zeinuki is
                ' 910 and the total stays 1000.
                zeigaku = Cmn_RoundControl(dKingaku - (dKingaku / ((dZei / 100) + 1)), FractionalPart.Omission)
                lZeiKomi = Kingaku
                zeinuki = Kingaku - zeigaku
            Case C_TAX_OUT
                ' The tax is added on top. For example, 1234 at 10 gives tax 123 (from 123.4) and
                ' a total of 1357.
                zeigaku = Cmn_RoundControl(((dZei) / 100) * dKingaku, FractionalPart.Omission)
                lZeiKomi = Kingaku + zeigaku
                zeinuki = Kingaku
            Case C_TAX_NONE
                zeigaku = 0
                lZeiKomi = Kingaku
                zeinuki = Kingaku
        End Select

        Cmn_GetZeikomi = lZeiKomi

    End Function

    ' 金額かどうかを調べる
    '  引数：str       有効な金額である文字列
    '  戻値：Integer   計算された金額、エラー時０

    Public Function Com_GetKingaku(ByVal str As String) As Integer
        ' Builds the value from every ASCII digit in order and ignores all other characters, so
        ' separators and currency signs do no harm. For example, "-1,200円" gives -1200. Digits
        ' beyond the Integer range overflow.
        Dim ret As Integer
        Dim sings As Integer
        Dim count As Integer

        sings = 1
        ret = 0

        ' Full-width digits and minus signs are narrowed first, so "１２３" is read as 123.
        str = StrConv(str, vbNarrow)
        For count = 1 To Len(str)

            If Mid(str, count, 1) >= "0" And Mid(str, count, 1) <= "9" Then
                ret = ret * 10
                ret = ret + Val(Mid(str, count, 1))
            End If
            ' A "-" anywhere in the text makes the whole result negative, not only a leading one.
            If Mid(str, count, 1) = "-" Then
                sings = -1
            End If
        Next
        Com_GetKingaku = ret * sings
    End Function
    ' 数値かどうかを調べる
    '  引数：str       有効な数値である文字列
    '  戻値：Boolean   結果

    Public Function Com_IsDigit(ByVal str As String) As Boolean
        ' Only the ASCII characters 0 to 9 pass; nothing is narrowed here. An empty string skips
        ' the loop and returns True.
        Dim count As Integer

        For count = 1 To Len(str) Step 1
            If Mid(str, count, 1) < "0" Or Mid(str, count, 1) > "9" Then
                Com_IsDigit = False
                Exit Function
            End If
        Next
        Com_IsDigit = True
    End Function

    ''' <summary>
    ''' Accepts an optional leading "-", digits, and at most one "." anywhere after it. For example,
    ''' "-1.5" and ".5" pass, while "1.2.3" and "1-" fail.
    ''' </summary>
    Public Function Com_IsSingle(ByVal str As String) As Boolean
        Dim count As Integer
        Dim prev As Integer

        prev = 0

        ' A leading "-" and at most one "." are allowed, and at least one digit is needed, so empty,
        ' "-" and "." alone return False.
        For count = 1 To Len(str) Step 1
            If count = 1 And Left(str, 1) = "-" Then
                '符号の可能性があるので見逃す
            ElseIf Mid(str, count, 1) < "0" Or Mid(str, count, 1) > "9" Then
                Select Case Mid(str, count, 1)
                    Case "."
                        ' prev counts decimal points seen so far, so a second "." returns False at
                        ' once.
                        If prev <> 0 Then
                            Com_IsSingle = False
                            Exit Function
                        End If
                        prev = prev + 1
                    Case Else
                        Com_IsSingle = False
                        Exit Function
                End Select
            End If
        Next
        ' The Like pattern "*#*" needs at least one digit somewhere, which rejects strings made
        ' only of signs and points.
        Com_IsSingle = str Like "*#*"
    End Function

    ''' <summary>
    ''' Returns False only when clm is at least 1, str passes Com_IsSingle, and the absolute value
    ''' is below 10^(clm+1). Every other input, including non-numeric text, returns True. For
    ''' example, clm = 2 sets the limit at 1000, so "999" and "-999" give False and "1000" gives
    ''' True.
    ''' </summary>
    Public Function Com_CheckClm(ByVal str As String, ByVal clm As Long) As Boolean
        Com_CheckClm = True
        If clm >= 1 Then
            If True = Com_IsSingle(str) Then
                Dim vt As Double = CType(str, Double)
                If 0 > vt Then
                    vt *= -1
                End If
                Dim max As Double = 10 ^ (clm + 1)
                If vt < max Then Com_CheckClm = False
            End If
        End If
    End Function


    ''' <summary>
    ''' Writes str into buf with every half-width space removed. Full-width spaces and tabs are
    ''' kept. buf is cleared first, so its earlier contents are always lost.
    ''' </summary>
    Public Sub Com_CutSpace(ByRef buf As String _
                        , ByVal str As String)
        Dim x As Integer

        buf = ""
        For x = 1 To Len(str)
            If Mid(str, x, 1) <> " " Then
                buf = buf + Mid(str, x, 1)
            End If
        Next x
    End Sub

    '  文字列の長さをバイト単位で戻す（全角文字は２バイトになる）
    '  引数：str       文字列
    '  戻値：Integer  文字数

    Public Function Com_strlenB(ByVal str As String) As Integer
        ' The count comes from Encoding.Default, so the width of a non-ASCII character depends on
        ' the runtime's default encoding.
        Return System.Text.Encoding.Default.GetByteCount(str)
    End Function

    ''' <summary>
    ''' Copies characters from the left while adding up each one's Encoding.Default byte count. It
    ''' stops when the total equals l exactly, after l characters, or at the end of str. For
    ''' example, "abcdef" with 3 gives "abc".
    ''' </summary>
    Public Function Com_LeftB(ByVal str As String _
                            , ByVal l As Integer) As String
        Dim x As Integer
        Dim sum As Integer
        Dim buf As String

        sum = 0
        buf = ""

        For x = 1 To l
            If x > str.Length Then
                Exit For
            End If
            buf = buf + Mid(str, x, 1)
            sum = sum + System.Text.Encoding.Default.GetByteCount(Mid(str, x, 1))
            If l = sum Then Exit For
        Next

        Return buf
    End Function

    ''' <summary>
    ''' Multiplies by 5.67, divides by 20 and returns the Single boxed in an Object, so 10 gives
    ''' 2.835.
    ''' </summary>
    Public Function mmtop(ByVal val As Single) As Object
        mmtop = CSng(val * 5.67) / 20
    End Function

    ''' <summary>
    ''' Multiplies by 20, so 12 gives 240.
    ''' </summary>
    Public Function ptotwip(ByVal val As Integer) As Integer
        ptotwip = val * 20
    End Function

    Public Const C_SOUND_PONNE As Integer = 0
    ''' <summary>
    ''' Win32 imports. The "A"-aliased functions are the ANSI versions, so VB marshals their String
    ''' arguments to ANSI.
    ''' </summary>
    Declare Function MessageBeep Lib "user32" ( _
                  ByVal wType As Integer) As Integer
    ''' <summary>
    ''' lpReturnedString must be a string already sized to at least nSize characters, because the
    ''' API writes into that buffer. The return value is the number of characters copied.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" _
                  Alias "GetPrivateProfileStringA" ( _
                  ByVal lpApplicationName As String, _
                  ByVal lpKeyName As String, _
                  ByVal lpDefault As String, _
                  ByVal lpReturnedString As String, _
                  ByVal nSize As Integer, _
                  ByVal lpFileName As String) _
                  As Integer
    ''' <summary>
    ''' Flag bits for sndPlaySound's uFlags; combine them with Or, for example SND_ASYNC Or
    ''' SND_NODEFAULT.
    ''' </summary>
    Public Const SND_ASYNC As Integer = &H1
    Public Const SND_LOOP As Integer = &H8
    Public Const SND_NODEFAULT As Integer = &H2

    Declare Function sndPlaySound Lib "winmm.dll" _
                  Alias "sndPlaySoundA" ( _
                   ByVal lpszSoundName As String, _
                   ByVal uFlags As Integer) _
                   As Integer

    Public Const MB_ICONEXCLAMATION As Long = &H30&

    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
           (ByVal lpApplicationName As String, _
            ByVal lpKeyName As String, _
            ByVal lpString As String, _
            ByVal lpFileName As String) _
             As Integer

    Declare Function ExitWindowsEx Lib "user32" (ByVal uFlags As Integer, _
                   ByVal dwReserved As Integer) As Integer

    ''' <summary>
    ''' Blocks the calling thread for the given number of milliseconds.
    ''' </summary>
    Declare Sub Sleep Lib "kernel32" _
                  (ByVal dwMilliseconds As Integer)

    Public Declare Function GetAsyncKeyState Lib "user32" _
                         (ByVal nVirtKey As Integer) As Integer

    ''' <summary>
    ''' Plain hour, minute and second holder.
    ''' </summary>
    Public Structure ST_TIME
        Dim hour As Integer
        Dim minute As Integer
        Dim second As Integer
    End Structure

    ''' <summary>
    ''' A date with time, era name (gengo), era letter (gen), era year (nen) and weekday (week),
    ''' filled by Cmn_GetWarekiData. year2, month2 and day2 hold a second date that Cmn_isDate2
    ''' checks.
    ''' </summary>
    Public Structure ST_DATE
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim week As Integer
        Dim gengo As String
        Dim gen As String
        Dim nen As Integer
        Dim hour As Integer
        Dim minute As Integer
        Dim second As Integer
        Dim year2 As Integer
        Dim month2 As Integer
        Dim day2 As Integer
        ''' <summary>
        ''' Zeroes only the date, time and second-date fields; week, gengo, gen and nen keep their
        ''' values.
        ''' </summary>
        Public Sub Reset()
            year = 0
            month = 0
            day = 0

            hour = 0
            minute = 0
            second = 0

            year2 = 0
            month2 = 0
            day2 = 0
        End Sub
    End Structure

    ''' <summary>
    ''' Looks at the first character only. An empty string has a byte count of 0 and returns False.
    ''' </summary>
    Public Function isCharSingleByte(ByVal str As String) As Boolean
        If System.Text.Encoding.Default.GetByteCount(Mid(str, 1, 1)) = 1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tests whether the first character of kana belongs to row gyou of kana_gyou. Row 9 also
    ''' catches everything that is in no row, and the empty string. For example, "き..." is row 1,
    ''' while "が" (absent from the table) and "ん" both count as row 9.
    ''' </summary>
    Public Function Cmn_isTargetKanaGyou(ByVal gyou As Integer _
                                    , ByVal kana As String) As Boolean
        Dim x As Integer, y As Integer
        Dim a_flag As Boolean

        ' Rows outside 0 to 9 have no table entry, so they are rejected before any lookup.
        If gyou < 0 Or gyou > 9 Then
            Return False
        End If
        ' The string is only converted for this length test, which detects an empty kana; the
        ' lookup below compares the first character exactly as given.
        If Len(StrConv(kana, VbStrConv.Wide + VbStrConv.Hiragana)) < 1 Then
            If gyou = 9 Then
                Return True
            End If
            Return False
        End If
        a_flag = False
        ' The loop scans the whole table, because a_flag must record whether the character was
        ' found in any row before the row-9 fallback is decided.
        For y = 0 To 9
            For x = 1 To 5
                If Mid(kana, 1, 1) = Mid(kana_gyou(y), x, 1) Then
                    a_flag = True
                    If gyou = y Then
                        Return True
                    End If
                End If
            Next x
        Next y
        If a_flag = False And gyou = 9 Then
            Return True
        End If
        Return False
    End Function

    Public Sub Cmn_ClearDateStructure(ByRef st As ST_DATE)
        st.Reset()
    End Sub

    ''' <summary>
    ''' Fills the date and time from the local clock, then lets Cmn_GetWarekiData add week, era and
    ''' era year. Its result is returned, so False means the date lies before the first era in that
    ''' table.
    ''' </summary>
    Public Function Cmn_GetDate(ByRef st As ST_DATE) As Boolean
        st.year = Year(Now)
        st.month = Month(Now)
        st.day = Microsoft.VisualBasic.DateAndTime.Day(Now)
        st.hour = Microsoft.VisualBasic.DateAndTime.Hour(Now)
        st.minute = Microsoft.VisualBasic.DateAndTime.Minute(Now)
        st.second = Microsoft.VisualBasic.DateAndTime.Second(Now)

        Cmn_GetDate = Cmn_GetWarekiData(st)
    End Function

    Public Function Cmn_GetDateYear() As Integer
        Return Microsoft.VisualBasic.DateAndTime.Year(Now)
    End Function
    Public Function Cmn_GetDateDay() As Integer
        Return Microsoft.VisualBasic.DateAndTime.Day(Now)
    End Function

    ''' <summary>
    ''' Checks only hour 0 to 23, minute 0 to 59 and second 0 to 59; the date fields are ignored.
    ''' </summary>
    Public Function Cmn_isTime(ByVal st As ST_DATE) As Boolean
        If st.hour < 0 Or st.hour > 23 _
                Or st.minute < 0 Or st.minute > 59 _
                Or st.second < 0 Or st.second > 59 Then
            Return False
        End If
        Cmn_isTime = True
    End Function

    ''' <summary>
    ''' Valid dates have a year from 1901 to 2999, a month from 1 to 12, and a day within that month
    ''' under Gregorian leap rules. Time fields are ignored. For example, 2000/2/29 is valid because
    ''' 2000 is divisible by 400, and 2100/2/29 is invalid.
    ''' </summary>
    Public Function Cmn_isDate(ByVal st As ST_DATE) As Boolean
        Dim max_day() As Integer = { _
            0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim max_day2() As Integer = { _
            0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim isLeap As Boolean

        Cmn_isDate = False
        ' The range check runs first, so month indexes the tables only when it is 1 to 12.
        If st.year <= 1900 Or st.year > 2999 _
                    Or st.month <= 0 Or st.month > 12 _
                    Or st.day <= 0 Or st.day > 31 Then
            Exit Function
        End If

        '閏年であるか
        isLeap = (st.year Mod 4 = 0 And st.year Mod 100 <> 0) _
          Or st.year Mod 400 = 0

        ' Index 0 of both tables is padding, so a month number indexes them directly.
        If isLeap = True Then
            If st.day <= max_day2(st.month) Then GoTo x10
        Else
            If st.day <= max_day(st.month) Then GoTo x10
        End If
        Exit Function
x10:
        Cmn_isDate = True


    End Function

    ''' <summary>
    ''' st is passed ByVal, so copying the second date into the primary fields does not touch the
    ''' caller's structure.
    ''' </summary>
    Public Function Cmn_isDate2(ByVal st As ST_DATE) As Boolean
        st.year = st.year2
        st.month = st.month2
        st.day = st.day2
        Return Cmn_isDate(st)
    End Function

    ''' <summary>
    ''' Gregorian leap rule: 2000 gives 366, 2100 gives 365, and 2024 gives 366.
    ''' </summary>
    Public Function Cmn_GetYearDays(ByVal year As Integer) As Integer
        Dim int As Integer

        '閏年であるか
        If (year Mod 4 = 0 And year Mod 100 <> 0) _
         Or year Mod 400 = 0 Then
            int = 366
        Else
            int = 365
        End If

        Return int
    End Function

    ''' <summary>
    ''' Counts the days from std1 to std2 with both ends included. It returns 0 when either date
    ''' fails Cmn_isDate or when std1 is later. For example, 1/1 to 1/3 gives 3, and the same date
    ''' twice gives 1.
    ''' </summary>
    Public Function Cmn_GetRengeDays(ByVal std1 As ST_DATE, ByVal std2 As ST_DATE) As Integer
        Dim cnt As Integer

        If Cmn_isDate(std1) = False Or Cmn_isDate(std2) = False Then
            Return (0)
        End If

        '日付が逆順ならば0を返す
        If CompareDates(std1, std2) > 0 Then
            Return (0)
        End If
        cnt = 0
        ' std1 is a ByVal copy, so stepping it one day at a time leaves the caller's value
        ' unchanged. The loop costs one pass per day in the range.
        Do
            Cmn_GetForeDay(std1.year, std1.month, std1.day, 1)
            cnt = cnt + 1
        Loop While (CompareDates(std1, std2) <= 0)
        Return (cnt)
    End Function

    ''' <summary>
    ''' m must be 1 to 12; 0 returns the padding entry 0, and values above 12 are outside the array.
    ''' </summary>
    Public Function Cmn_GetMonthDays(ByVal y As Integer, ByVal m As Integer) As Integer
        Dim max_day() As Integer = { _
            0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim max_day2() As Integer = { _
            0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}

        If (y Mod 4 = 0 And y Mod 100 <> 0) _
           Or y Mod 400 = 0 Then
            Return max_day2(m)
        Else
            Return max_day(m)
        End If

    End Function

    Public Function Cmn_GetMonthDays(ByVal std As ST_DATE) As Integer
        Return (Cmn_GetMonthDays(std.year, std.month))
    End Function

    ''' <summary>
    ''' Orders two dates by comparing year, then month, then day, and returns -1, 0 or 1. The fields
    ''' are not validated, so out-of-range days still compare numerically.
    ''' </summary>
    Public Function ymdcmp(ByVal year1 As Integer, _
                    ByVal month1 As Integer, _
                    ByVal day1 As Integer, _
                    ByVal year2 As Integer, _
                    ByVal month2 As Integer, _
                    ByVal day2 As Integer) As Integer
        If year1 = year2 And month1 = month2 And day1 = day2 Then
            Return (0)
        End If
        If year1 > year2 _
           Or (year1 = year2 And month1 > month2) _
           Or (year1 = year2 And month1 = month2 And day1 > day2) Then
            Return (1)
        End If
        Return (-1)
    End Function

    Public Function CompareDates(ByVal st1 As ST_DATE _
                         , ByVal st2 As ST_DATE) As Integer
        Return (ymdcmp(st1.year, st1.month, st1.day _
                       , st2.year, st2.month, st2.day))
    End Function

    ''' <summary>
    ''' Orders two times by hour, then minute, then second, and returns -1, 0 or 1.
    ''' </summary>
    Public Function CompareTimes(ByVal hour1 As Integer, _
                           ByVal minute1 As Integer, _
                           ByVal second1 As Integer, _
                           ByVal hour2 As Integer, _
                           ByVal minute2 As Integer, _
                           ByVal second2 As Integer) As Integer
        If hour1 = hour2 And minute1 = minute2 And second1 = second2 Then
            Return (0)
        End If
        If hour1 > hour2 Or (hour1 = hour2 And minute1 > minute2) _
           Or (hour1 = hour2 And minute1 = minute2 And second1 > second2) Then
            Return (1)
        End If
        Return (-1)
    End Function

    ''' <summary>
    ''' The date decides first, and the time fields break a tie.
    ''' </summary>
    Public Function datecmp(ByVal d1 As ST_DATE, _
                            ByVal d2 As ST_DATE) As Integer
        Dim int As Integer

        int = ymdcmp(d1.year, d1.month, d1.day, d2.year, d2.month, d2.day)
        If int <> 0 Then
            Return int
        End If
        Return CompareTimes(d1.hour, d1.minute, d1.second, d2.hour, d2.minute, d2.second)
    End Function

    ''' <summary>
    ''' iweek uses the Weekday numbering with Sunday as 1, so 1 gives 日 and 7 gives 土. A trailing 日
    ''' makes 8 valid too. Mid needs a start of at least 1, so 0 or a negative value is not
    ''' accepted.
    ''' </summary>
    Public Function Cmn_GetWeekSpellKanji(ByVal iweek As Integer) As String
        Return Mid("日月火水木金土日", iweek, 1)
    End Function

    ''' <summary>
    ''' The string starts at 申, the branch for years divisible by 12, so 2020 Mod 12 = 4 selects the
    ''' fifth character, 子.
    ''' </summary>
    Public Function Cmn_Get12SpellKanji(ByVal year As Integer) As String
        Return Mid("申酉戌亥子丑寅卯辰巳午未" _
                    , (year Mod 12) + 1, 1)
    End Function

    ''' <summary>
    ''' Returns the second time minus the first, in seconds; it is negative when the second time is
    ''' earlier. For example, 10:00:00 to 11:30:15 gives 5415.
    ''' </summary>
    Public Function Cmn_GetPastTime(ByVal hour1 As Integer, _
                                    ByVal minute1 As Integer, _
                                    ByVal second1 As Integer, _
                                    ByVal hour2 As Integer, _
                                    ByVal minute2 As Integer, _
                                    ByVal second2 As Integer) As Integer
        Dim int1 As Integer

        int1 = (hour1 * 60 * 60) _
       + (minute1 * 60) + second1

        Return ((hour2 * 60 * 60) _
      + (minute2 * 60) + second2) - int1 '/*秒単位で*/
    End Function

    ''' <summary>
    ''' Returns the minutes between two date-times, ignoring seconds. It returns -1 if either date
    ''' fails Cmn_isDate and 0 when they are equal. For example, 2020/1/1 23:50 to 2020/1/2 00:10
    ''' gives 20.
    ''' </summary>
    Public Function Cmn_GetPastTimeMinute(ByVal std1 As ST_DATE _
                                        , ByVal std2 As ST_DATE) As Integer

        Dim j As Integer
        Dim ret As Integer

        j = 0 : ret = 0

        If Cmn_isDate(std1) = False Or Cmn_isDate(std2) = False Then
            Return -1
        End If

        ' Both arguments are ByVal copies, so the swap makes std1 the earlier value without
        ' changing the caller's data.
        j = datecmp(std1, std2)
        If j > 0 Then
            Dim st As ST_DATE
            st = std1 : std1 = std2 : std2 = st
        ElseIf j = 0 Then
            Return 0
        End If

        ret = 0
        ' Same date and hour: only the minutes differ, so 10:05 to 10:40 gives 35.
        If std1.year = std2.year And std1.month = std2.month _
            And std1.day = std2.day And std1.hour = std2.hour Then
            Return std2.minute - std1.minute
        End If
        ' Counts up to the next full hour, then moves std1 there; hour 24 becomes 00:00 of the
        ' next day. For example, 10:50 to 12:05 gives 10, then 10 + 60 + 5 = 75.
        ret = ret + (60 - std1.minute)
        std1.minute = 0
        std1.hour += 1
        If std1.hour = 24 Then
            std1.hour = 0
            Cmn_GetForeDay(std1, 1)
        End If
        If std1.year = std2.year And std1.month = std2.month _
            And std1.day = std2.day Then
            Return ret + (std2.hour - std1.hour) * 60 + std2.minute
        End If
        ' Counts the hours left in std1's day, then moves std1 to 00:00 of the next day.
        ret = ret + (24 - std1.hour) * 60
        std1.hour = 0
        Cmn_GetForeDay(std1, 1)
        Do
            If std1.year = std2.year And std1.month = std2.month _
                And std1.day = std2.day Then
                Return ret + std2.hour * 60 + std2.minute
            End If
            ' Each whole day between the two dates adds 1440 minutes until std1 reaches std2's
            ' date.
            ret = ret + (23 * 60 + 60)
            Cmn_GetForeDay(std1, 1)
        Loop
    End Function

    ''' <summary>
    ''' Era start record stored by Cmn_SetWarekiBaseData.
    ''' </summary>
    Public Structure ST_WAREKI
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim gengo As String
        Dim gen As String
    End Structure
    ''' <summary>
    ''' wareki_base has indexes 0 to 10, but Cmn_SetWarekiBaseData stops at 10 entries.
    ''' </summary>
    Const WAREKI_MAXINDEX As Integer = 10
    Dim wareki_entry As Integer
    Dim wareki_base(WAREKI_MAXINDEX) As ST_WAREKI
    ''' <summary>
    ''' Resets only the entry count; old array contents stay until they are overwritten.
    ''' </summary>
    Public Sub Cmn_InitWarekiData()
        wareki_entry = 0
    End Sub

    ''' <summary>
    ''' Counts whole years from st1 to st2. It steps st1's year until st1 passes st2, so an
    ''' anniversary on st2 itself counts. For example, 2000/3/1 to 2003/3/1 gives 3, and to
    ''' 2003/2/28 gives 2. It returns 0 for invalid dates or when st1 is not earlier.
    ''' </summary>
    Public Function Cmn_GetPastYear(ByVal st1 As ST_DATE, ByVal st2 As ST_DATE) As Integer
        Dim ret As Integer

        If Cmn_isDate(st1) = False Or Cmn_isDate(st2) = False Then
            Return (0)
        End If

        '逆順ならば0を返す
        If CompareDates(st1, st2) >= 0 Then
            Return (0)
        End If

        ret = 0
        ' Only the year field changes and ymdcmp compares raw fields, so stepping from Feb 29
        ' still compares correctly even though the intermediate date may not exist.
        Do
            st1.year += 1
            If CompareDates(st1, st2) > 0 Then Exit Do
            ret = ret + 1
        Loop
        Return (ret)
    End Function

    ''' <summary>
    ''' Appends one era start to wareki_base and returns -1. It returns 0 without storing anything
    ''' when the table already has WAREKI_MAXINDEX entries.
    ''' </summary>
    Public Function Cmn_SetWarekiBaseData( _
                            ByVal ymd As String _
                           , ByVal gengo As String _
                           , ByVal gengo2 As String) As Integer
        If WAREKI_MAXINDEX = wareki_entry Then
            Return (0)
        End If

        ' A ten-character ymd is read as yyyy?mm?dd, for example "1989/01/08". Any other length is
        ' read as yy?mm?dd, for example "89/01/08", with the century from the rule below.
        If Len(ymd) = 10 Then
            wareki_base(wareki_entry).year = Val(Left(ymd, 4))
            wareki_base(wareki_entry).month = Val(Mid(ymd, 6, 2))
            wareki_base(wareki_entry).day = Val(Right(ymd, 2))
        Else
            ' Two-digit years at or above 80 get 1900 added, and lower ones get 2000.
            If Val(Left(ymd, 2)) >= 80 Then
                wareki_base(wareki_entry).year = Val(Left(ymd, 2)) + 1900
            Else
                wareki_base(wareki_entry).year = Val(Left(ymd, 2)) + 2000
            End If
            wareki_base(wareki_entry).month = Val(Mid(ymd, 4, 2))
            wareki_base(wareki_entry).day = Val(Right(ymd, 2))
        End If
        wareki_base(wareki_entry).gengo = gengo
        wareki_base(wareki_entry).gen = gengo2
        wareki_entry += 1
        Return (-1)
    End Function

    Public Function Cmn_GetWarekiData(ByRef st As ST_DATE) As Boolean
        ' Era start dates and names. The first five entries run from oldest to newest; the loop
        ' below reads only those.
        Dim base_year() As Integer = {1868, 1912, 1926, 1989, 2019, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim base_month() As Integer = {9, 7, 12, 1, 5, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim base_day() As Integer = {8, 30, 25, 8, 1, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim base_gengou() As String = {"明治", "大正", "昭和", "平成", "令和", "31", "30", "31", "31", "30", "31", "30", "31"}
        Dim base_gengou2() As String = {"M", "T", "S", "H", "R", "31", "30", "31", "31", "30", "31", "30", "31"}
        Dim ih As Integer

        Cmn_GetWarekiData = True

        ' Weekday is 1 for Sunday through 7 for Saturday, the numbering Cmn_GetWeekSpellKanji
        ' expects. The date text is built with Str, which puts a leading space before each
        ' positive number.
        st.week = Microsoft.VisualBasic.DateAndTime.Weekday(CDate(Str(st.year) + "/" + Str(st.month) + "/" + Str(st.day)), FirstDayOfWeek.Sunday)

        ' Only indexes 0 to 4 are read, newest first. An era starts on its entry's date, so
        ' 1989/1/7 gives 昭和 with nen 1989-1926+1 = 64, 1989/1/8 gives 平成 1 and 2019/5/1 gives
        ' 令和 1. The index-4 era is the newest one this can return.
        For ih = 4 To 0 Step -1
            If 0 <= ymdcmp(st.year, st.month, st.day _
                    , base_year(ih), base_month(ih) _
                    , base_day(ih)) Then
                st.gengo = base_gengou(ih)
                st.gen = base_gengou2(ih)
                st.nen = st.year - base_year(ih) + 1
                GoTo x999
            End If
        Next ih

        ' Dates before the index-0 entry leave gengo, gen and nen unchanged and return
        ' False. week has already been set.
        Cmn_GetWarekiData = False
x999:
    End Function

    ''' <summary>
    ''' Converts an era letter (gen) and era year (nen) back to a western year, for example H and 31
    ''' giving 1989+31-1 = 2019. It returns False when the letter is unknown or the result fails
    ''' Cmn_isDate. Month and day are taken as given.
    ''' </summary>
    Public Function Cmn_GetSeirekiData(ByRef st As ST_DATE) As Boolean
        Dim base_year() As Integer = {1868, 1912, 1926, 1989, 2019, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim base_gengou2() As String = {"M", "T", "S", "H", "R", "31", "30", "31", "31", "30", "31", "30", "31"}
        Dim ih As Integer
        Dim flag As Boolean 'フラグtrueは見つけたよ
        Dim stbf As ST_DATE

        stbf = st
        flag = False

        ' The letters are distinct, so at most one entry matches and the scan order does not
        ' matter.
        For ih = 4 To 0 Step -1
            If base_gengou2(ih) = stbf.gen Then
                flag = True
                stbf.year = base_year(ih) + stbf.nen - 1
            End If
        Next ih
        If flag = False Then
            Return False
        End If
        If Cmn_isDate(stbf) = False Then
            Return False
        End If
        ' The era fields are recomputed from the western date, so they can differ from the input.
        ' For example, H1/1/7 comes back as 昭和, since 平成 starts on 1989/1/8 in
        ' Cmn_GetWarekiData. st is only replaced when True is returned.
        Cmn_GetWarekiData(stbf)
        st = stbf
        Return True
    End Function

    ''' <summary>
    ''' Drops the century from 1900s and 2000s years, so 2024 gives 24 and 1995 gives 95. Years
    ''' below 1900 come back unchanged.
    ''' </summary>
    Public Function Cmn_GetShortYear(ByVal yy As Integer) As Integer
        If yy >= 2000 Then
            Return yy - 2000
        ElseIf yy >= 1900 Then
            Return yy - 1900
        End If
        Return yy
    End Function

    ''' <summary>
    ''' Moves the date back n days, one day per pass. Crossing into January goes to 12/31 of the
    ''' previous year, and other month changes take the previous month's length in year y. For
    ''' example, 2021/3/1 back 1 gives 2/28, and 2024/3/1 gives 2/29. n must be zero or positive,
    ''' since the loop stops only at 0.
    ''' </summary>
    Public Sub Cmn_GetBackDay(ByRef y As Integer, ByRef m As Integer, ByRef d As Integer, ByVal n As Integer)
        Dim max_day() As Integer = { _
            0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim max_day2() As Integer = { _
            0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}

        Do
            If n = 0 Then Exit Do
            n = n - 1
            d = d - 1
            If d = 0 Then
                If m = 1 Then
                    y = y - 1
                    m = 12
                    d = 31
                Else
                    m = m - 1

                    If (y Mod 4 = 0 And y Mod 100 <> 0) _
                        Or y Mod 400 = 0 Then
                        d = max_day2(m)
                    Else
                        d = max_day(m)
                    End If
                End If
            End If
        Loop
    End Sub
    Public Sub Cmn_GetBackDay(ByRef std As ST_DATE, ByVal n As Integer)
        Cmn_GetBackDay(std.year, std.month, std.day, n)
    End Sub

    ''' <summary>
    ''' Moves the date forward n days, one day per pass. Each pass checks the current month's
    ''' length, so 2020/2/28 plus 2 passes through 2/29 to 3/1. m must be 1 to 12, and n must be
    ''' zero or positive.
    ''' </summary>
    Public Sub Cmn_GetForeDay(ByRef y As Integer, ByRef m As Integer, ByRef d As Integer, ByVal n As Integer)
        Dim max_day() As Integer = { _
            0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim max_day2() As Integer = { _
            0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim maxd As Integer

        Do
            If n = 0 Then Exit Do
            n = n - 1
            If (y Mod 4 = 0 And y Mod 100 <> 0) _
                Or y Mod 400 = 0 Then
                maxd = max_day2(m)
            Else
                maxd = max_day(m)
            End If
            d += 1
            If d > maxd Then
                If m = 12 Then
                    y += 1
                    m = 1
                Else
                    m += 1
                End If
                d = 1
            End If
        Loop
    End Sub

    Public Sub Cmn_GetForeDay(ByRef std As ST_DATE, ByVal n As Integer)
        Cmn_GetForeDay(std.year, std.month, std.day, n)
    End Sub

    ''' <summary>
    ''' Returns the year or the month of the following month, chosen by fyear. For example, 2020/12
    ''' gives 2021 with fyear True and 1 with fyear False.
    ''' </summary>
    Public Function Cmn_GetNextMonth(ByVal y As Integer _
                                , ByVal m As Integer _
                                , ByVal fyear As Boolean) As Integer
        If m = 12 Then
            m = 1
            y = y + 1
        Else
            m = m + 1
        End If
        If fyear Then Return (y)
        Return (m)
    End Function
    Public Function Cmn_GetNextMonth(ByVal st As ST_DATE _
                                    , ByVal fyear As Boolean) As Integer
        Return (Cmn_GetNextMonth(st.year, st.month, fyear))
    End Function
    ''' <summary>
    ''' Returns the year or the month of the preceding month, chosen by fyear. For example, 2020/1
    ''' gives 2019 with fyear True and 12 with fyear False.
    ''' </summary>
    Public Function Cmn_GetPrevMonth(ByVal y As Integer _
                                    , ByVal m As Integer _
                                    , ByVal fyear As Boolean) As Integer
        If m = 1 Then
            m = 12
            y = y - 1
        Else
            m = m - 1
        End If
        If fyear Then Return (y)
        Return (m)
    End Function
    Public Function Cmn_GetPrevMonth(ByVal st As ST_DATE _
                                    , ByVal fyear As Boolean) As Integer
        Return (Cmn_GetPrevMonth(st.year, st.month, fyear))
    End Function

    ''' <summary>
    ''' Shifts st by nmonth months in either direction, carrying into the year. For example, 2020/1
    ''' with -1 becomes 2019/12, and 2020/11 with +3 becomes 2021/2. The day field is not touched.
    ''' </summary>
    Public Sub Cmn_GetSideDate(ByRef st As ST_DATE _
                                            , ByVal nmonth As Integer)
        If nmonth < 0 Then
            Do
                If nmonth = 0 Then Exit Do
                If st.month = 1 Then
                    st.month = 12
                    st.year -= 1
                Else
                    st.month -= 1
                End If
                nmonth += 1
            Loop
        Else
            Do
                If nmonth = 0 Then Exit Do
                If st.month = 12 Then
                    st.month = 1
                    st.year += 1
                Else
                    st.month += 1
                End If
                nmonth -= 1
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Formats st from a pattern in which each code letter is replaced and every other character is
    ''' copied. The codes are y, m/M, d/D, h/H, t/T (minute), s/S, G (era name), g (era letter), n/N
    ''' (era year) and W (weekday); the upper-case form pads to two digits. For example,
    ''' "Gn年M月D日(W)" on 2019/5/1 gives "令和1年05月01日(水)". An invalid date returns "".
    ''' </summary>
    Public Function Cmn_GetDateString(ByVal type As String _
                                , ByRef st As ST_DATE) As String
        Dim i As Integer
        Dim ch As String
        Dim ret As String

        If Cmn_isDate(st) = False Then
            Return ""
        End If
        ' st is ByRef, so this call also writes week and the era fields into the caller's
        ' structure.
        Cmn_GetWarekiData(st)
        ret = ""
        For i = 1 To Len(type)
            ch = Mid(type, i, 1)
            Select Case ch
                Case "y" : ret = ret + Format(st.year, "0000")
                Case "m" : ret += Format(st.month, "0")
                Case "M" : ret += Format(st.month, "00")
                Case "d" : ret += Format(st.day, "0")
                Case "D" : ret += Format(st.day, "00")
                Case "h" : ret += Format(st.hour, "0")
                Case "H" : ret += Format(st.hour, "00")
                Case "t" : ret += Format(st.minute, "0")
                Case "T" : ret += Format(st.minute, "00")
                Case "s" : ret += Format(st.second, "0")
                Case "S" : ret += Format(st.second, "00")
                Case "G" : ret = ret + st.gengo
                Case "g" : ret = ret + st.gen
                Case "n" : ret += Format(st.nen, "0")
                Case "N" : ret += Format(st.nen, "00")
                Case "W" : ret += Cmn_GetWeekSpellKanji(st.week)
                Case Else : ret += ch
            End Select
        Next i
        Return (ret)
    End Function

    ''' <summary>
    ''' Formats a date without a time; st starts zeroed, so h, t and s print 0.
    ''' </summary>
    Public Function Cmn_GetDateString(ByVal type As String _
                            , ByVal yy As Integer _
                            , ByVal mm As Integer _
                            , ByVal dd As Integer) As String
        Dim st As New ST_DATE
        st.year = yy : st.month = mm : st.day = dd
        Return (Cmn_GetDateString(type, st))
    End Function

    ''' <summary>
    ''' Builds "yyyy/MM/dd" text and converts it with CDate, which throws for a date that does not
    ''' exist.
    ''' </summary>
    Public Function Cmn_YMDtoDATE(ByVal y As Integer _
                                , ByVal m As Integer _
                                , ByVal d As Integer) As Date
        Return CDate(Format(y, "0000") + "/" _
            + Format(m, "00") + "/" + Format(d, "00"))
    End Function

    Public Function Cmn_STDATEtoDATE(ByRef st As ST_DATE) As Date
        Return CDate(Format(st.year, "0000") + "/" _
            + Format(st.month, "00") + "/" + Format(st.day, "00"))
    End Function
    ''' <summary>
    ''' Copies the date and time only. The era, weekday and second-date fields keep their old
    ''' values, and the result is always True.
    ''' </summary>
    Public Function Cmn_DATEtoSTDATE(ByRef st As ST_DATE, ByVal dt As Date) As Boolean
        st.year = dt.Year
        st.month = dt.Month
        st.day = dt.Day
        st.hour = dt.Hour
        st.minute = dt.Minute
        st.second = dt.Second
        Return True
    End Function

    ''' <summary>
    ''' Text that is empty, shorter than 8 characters, or starts with a year below 1850 clears st
    ''' and returns True. Otherwise the text is parsed with CDate, which throws on unparsable input,
    ''' and the result is Cmn_isDate's.
    ''' </summary>
    Public Function Cmn_GetYMDHMSFromString(ByVal str As String _
                            , ByRef st As ST_DATE) As Boolean
        Dim dt As Date

        If str = "" Or (Len(str) < 8) Then
            Cmn_ClearDateStructure(st)
            Return True
        End If
        If Val(Left(str, 4)) < 1850 Then
            Cmn_ClearDateStructure(st)
            Return True
        End If
        dt = CDate(str)
        Cmn_GetYMDHMSFromString = False
        st.year = dt.Year
        st.month = dt.Month
        st.day = dt.Day
        st.hour = dt.Hour
        st.minute = dt.Minute
        st.second = dt.Second
        Cmn_GetYMDHMSFromString = Cmn_isDate(st)
    End Function
    Public Function Cmn_GetYMDHMSFromString2(ByVal str As String _
                            , ByRef st As ST_DATE) As Boolean
        Dim dt As Date

        ' Cleared first, so a failed parse leaves st zeroed rather than holding old values.
        Cmn_ClearDateStructure(st)

        ' A failed CDate reaches x999 and returns False. After a successful conversion st holds the
        ' converted fields, and the result is Cmn_isDate's.
        On Error GoTo x999

        dt = CDate(str)
        Cmn_GetYMDHMSFromString2 = False
        st.year = dt.Year
        st.month = dt.Month
        st.day = dt.Day
        st.hour = dt.Hour
        st.minute = dt.Minute
        st.second = dt.Second
        Cmn_GetYMDHMSFromString2 = Cmn_isDate(st)
        Exit Function
x999:
        Return False
    End Function

    ''' <summary>
    ''' Pulls up to five numbers (year, month, day, hour, minute) out of free-form text and returns
    ''' Cmn_isDate's verdict. For example, "2020年4月5日 10時30分" becomes "2020.4.5.10.30." and fills
    ''' 2020/4/5 10:30.
    ''' </summary>
    Public Function Cmn_GetYMDFromString(ByVal str As String _
                            , ByRef st As ST_DATE) As Boolean
        Dim buf As String
        Dim ch As String
        Dim c As String
        Dim i As Integer

        buf = StrConv(str, VbStrConv.Narrow)
        buf = StrConv(buf, VbStrConv.Uppercase)

        ch = ""
        For i = 1 To Len(buf)
            c = Mid(buf, i, 1)
            ' An H, S, T or M in the first position is skipped. Full-width text was narrowed and
            ' upper-cased above, so "ｈ" is skipped too.
            If Not (i = 1 And (c = "H" Or c = "S" Or c = "T" Or c = "M")) Then
                If c >= "0" And c <= "9" Then
                    ch = ch + c
                ElseIf Len(ch) > 0 Then
                    ' Each run of digits is ended with ".", so any non-digit text between numbers
                    ' becomes a single separator.
                    If Right(ch, 1) >= "0" And Right(ch, 1) <= "9" Then
                        '一度取得したものは.で区切る
                        ch = ch + "."
                    End If
                End If
            End If
        Next i
        Cmn_ClearDateStructure(st)
        buf = ch
        ' Missing fields come back as "", and Val("") gives 0, so text with only a date leaves
        ' hour and minute at 0.
        Cmn_GetStringCSV(buf, ch, 1, ".")           '年
        st.year = Val(ch)
        Cmn_GetStringCSV(buf, ch, 2, ".")           '月
        st.month = Val(ch)
        Cmn_GetStringCSV(buf, ch, 3, ".")           '日
        st.day = Val(ch)
        Cmn_GetStringCSV(buf, ch, 4, ".")           '時
        st.hour = Val(ch)
        Cmn_GetStringCSV(buf, ch, 5, ".")           '分
        st.minute = Val(ch)
        If Cmn_isDate(st) = False Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies field number no (counted from 1) of str into buf and returns its length. A separator
    ''' inside double quotes does not split, and one pair of surrounding quotes is removed from the
    ''' field. For example, a,"b,c",d with no = 2 gives b,c and returns 3. When no is below 1 or
    ''' beyond the last field, buf is "" and the result is 0.
    ''' </summary>
    Public Function Cmn_GetStringCSV(ByVal str As String _
                           , ByRef buf As String _
                           , ByVal no As Integer _
                           , ByVal sep As String _
                           ) As Integer
        Dim h As Integer, j As Integer
        Dim v As String

        buf = ""
        Cmn_GetStringCSV = 0
        If no < 1 Then Exit Function
        v = ""
        h = 1 : j = 1
        Dim dqflg As Boolean
        dqflg = False
        ' Walks to the start of field no, toggling the quote state at each quote so that
        ' separators inside quotes are not counted.
        Do
            If no = h Or j > Len(str) Then Exit Do

            If Mid(str, j, 1) = """" Then
                If dqflg = True Then
                    dqflg = False
                Else
                    dqflg = True
                End If
            End If

            If Mid(str, j, 1) = sep And dqflg = False Then
                h = h + 1
            End If
            j = j + 1
        Loop
        ' Reads up to the next unquoted separator. Inner quote characters are kept in v.
        If h = no Then
            dqflg = False
            Do
                If j > Len(str) Then Exit Do
                If Mid(str, j, 1) = """" Then
                    If dqflg = True Then
                        dqflg = False
                    Else
                        dqflg = True
                    End If
                End If
                If Mid(str, j, 1) = sep And dqflg = False Then Exit Do
                v = v + Mid(str, j, 1)
                j = j + 1
            Loop
            ' A field of exactly "" has only two characters, so it is returned unchanged rather
            ' than as an empty string.
            If Len(v) > 2 And Left(v, 1) = """" And Right(v, 1) = """" Then
                buf = Mid(v, 2, Len(v) - 2)
            Else
                buf = v
            End If

            Cmn_GetStringCSV = Len(buf)
        End If
    End Function

    ''' <summary>
    ''' Splits str on sep and stores Val of each field in arg. The caller must size arg to hold
    ''' every field, since nothing here resizes or checks it. An empty field gives 0, and a trailing
    ''' separator adds no field, so "1,,3," gives 1, 0, 3 and returns 3.
    ''' </summary>
    Public Function Cmn_GetStringCSV_INT(ByVal str As String _
                                       , ByVal sep As String _
                                       , ByRef arg() As Integer _
                              ) As Integer
        Dim h As Integer
        Dim buf As String
        Dim x As Integer

        Cmn_GetStringCSV_INT = 0
        x = 1
        buf = ""
        h = 0
        Do
            If x > Len(str) Then
                If buf = "" Then
                    Exit Do
                Else
                    arg(h) = Val(buf)
                    h += 1
                    Exit Do
                End If
            End If
            If Mid(str, x, 1) = sep Then
                arg(h) = Val(buf)
                h = h + 1
                buf = ""
            Else
                buf = buf + Mid(str, x, 1)
            End If
            x += 1
        Loop
        Cmn_GetStringCSV_INT = h
    End Function

    ''' <summary>
    ''' Same splitting as Cmn_GetStringCSV_INT, keeping the text. "a,,b," gives "a", "", "b" and
    ''' returns 3, and arg must be large enough.
    ''' </summary>
    Public Function Cmn_GetStringCSV_STRING(ByVal str As String _
                                       , ByVal sep As String _
                                       , ByRef arg() As String _
                              ) As Integer
        Dim h As Integer
        Dim buf As String
        Dim x As Integer

        Cmn_GetStringCSV_STRING = 0
        x = 1
        buf = ""
        h = 0
        Do
            If x > Len(str) Then
                If buf = "" Then
                    Exit Do
                Else
                    arg(h) = buf
                    h += 1
                    Exit Do
                End If
            End If
            If Mid(str, x, 1) = sep Then
                arg(h) = buf
                h = h + 1
                buf = ""
            Else
                buf = buf + Mid(str, x, 1)
            End If
            x += 1
        Loop
        Cmn_GetStringCSV_STRING = h
    End Function

    ''' <summary>
    ''' Finds the first occurrence of key + "=" and returns the text after it up to the next comma
    ''' or the end. For example, "a=1,b=22" with key "b" gives "22". Returns "" when the key is
    ''' absent.
    ''' </summary>
    Public Function cmn_SearchKeyString(ByVal szprm As String _
                                       , ByVal key As String) As String
        Dim cnt As Integer
        Dim ret As String
        ret = ""
        cnt = InStr(1, szprm, key + "=")
        If cnt >= 1 Then
            cnt = cnt + (Len(key) + 1)
            Do
                If cnt > Len(szprm) Then Exit Do
                If Mid(szprm, cnt, 1) = "," Then Exit Do
                ret = ret + Mid(szprm, cnt, 1)
                cnt = cnt + 1
            Loop
        End If
        Return ret
    End Function

    Public Function Cmn_GetLineStrings(ByVal str As String _
                                     , ByRef buf As String _
                                     , ByVal size As Integer _
                                     , ByVal line As Integer) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim buf2 As String
        buf = ""
        i = 1
        j = 1
        Do
            buf2 = ""
            Do
                If i > Len(str) Then
                    Exit Do
                ElseIf Mid(str, i, 1) = vbCr Then
                    i += 1
                    Exit Do
                ElseIf Mid(str, i, 1) = vbLf Then
                    i += 1
                Else
                    buf2 = buf2 + Mid(str, i, 1)
                    i = i + 1
                    If Len(buf2) >= size Then Exit Do
                End If
            Loop
            ' Stops as soon as the requested line is built; later text is never scanned.
            If line = j Then
                buf = buf2
                Exit Do
            ElseIf i > Len(str) Then
                Exit Do
            End If
            j = j + 1
        Loop

        Return Len(buf)
    End Function

    '文字列をsize文字に１行分を区切って、buf配列へ順番に格納する
    'bKinsokuがtrueの時、終わり1文字が句点であれば改行を次においやる
    Public Function Cmn_GetLineStrings(ByVal str As String _
                                     , ByRef buf() As String _
                                     , ByVal size As Integer _
                                     , ByVal max As Integer _
                                     , ByVal bKinsoku As Boolean) As Integer
        ' The caller must supply buf with at least max slots; the first max are cleared. Lines are
        ' filled from index 0, and the return value is the number stored, never more than max.
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim buf2 As String
        Dim eolflg As Boolean           '今回改行を行なったらtrue
        For k = 0 To max - 1
            buf(k) = ""
        Next k
        i = 1

        j = 0
        Dim endflg As Boolean
        endflg = False      'endfrag==trueは終了を告げる
        Do
            buf2 = ""
            eolflg = False

            ' LF is skipped without ending the line, so both CR LF and a lone CR count as one
            ' break.
            Do
                If i > Len(str) Then
                    endflg = True
                    GoTo buf2end
                ElseIf Mid(str, i, 1) = vbCr Then
                    i += 1
                    GoTo buf2end
                ElseIf Mid(str, i, 1) = vbLf Then
                    i += 1
                Else
                    buf2 = buf2 + Mid(str, i, 1)
                    i = i + 1
                    If Len(buf2) >= size Then Exit Do
                End If
            Loop
            ' When the line filled up and the next character is "。", it is kept on this line, so
            ' the line may be size+1 long, also when it is the very last character. For example,
            ' "あいう。え" with size 3 gives "あいう。" and "え".
            If bKinsoku Then
                If i <= Len(str) Then
                    If Mid(str, i, 1) = "。" Then
                        buf2 = buf2 + Mid(str, i, 1)
                        i = i + 1
                    End If
                End If
            End If

            eolflg = True

buf2end:
            ' When a line ended because it was full and the next character is a CR, that CR is
            ' consumed here, so a break right at the wrap point does not also produce an empty
            ' line.
            If eolflg And i < Len(str) Then
                If Mid(str, i, 1) = vbCr Then
                    i = i + 1
                End If
            End If

            ' At the end of the text, a last partial line is stored and an empty one is dropped.
            If True = endflg Then
                If buf2 = "" Then
                    Exit Do
                Else
                    buf(j) = buf2
                    j = j + 1
                    Exit Do
                End If
            Else
                buf(j) = buf2
                j = j + 1
            End If
        Loop While j < max

        Cmn_GetLineStrings = j
    End Function

    ''' <summary>
    ''' Like the plain array splitter, but when max is above 0 it stops once max fields have been
    ''' stored at a separator. For example, "a,b,c" with max 2 gives "a" and "b". The text after
    ''' that separator is ignored.
    ''' </summary>
    Public Function Cmn_GetStringCSV_STRING(ByVal str As String _
                                       , ByVal sep As String _
                                       , ByRef arg() As String _
                                       , Optional ByVal max As Integer = 0 _
                              ) As Integer
        Dim h As Integer
        Dim buf As String
        Dim x As Integer

        Cmn_GetStringCSV_STRING = 0
        x = 1
        buf = ""
        h = 0
        Do
            If x > Len(str) Then
                If buf = "" Then
                    Exit Do
                Else
                    arg(h) = buf
                    h += 1
                    Exit Do
                End If
            End If
            If Mid(str, x, 1) = sep Then
                arg(h) = buf
                h = h + 1
                buf = ""
                If max > 0 And max = h Then Exit Do
            Else
                buf = buf + Mid(str, x, 1)
            End If
            x += 1
        Loop
        Cmn_GetStringCSV_STRING = h
    End Function

    '文字列をsize文字に１行分を区切って、buf配列へ順番に格納する
    'bKinsokuがtrueの時、終わり1文字が句点であれば改行を次においやる
    Public Function Cmn_GetLineStrings(ByVal str As String _
                                     , ByRef buf() As String _
                                     , ByVal size As Integer _
                                     , ByVal max As Integer) As Integer
        ' Wraps without the 。 rule.
        Cmn_GetLineStrings = Cmn_GetLineStrings(str, buf, size, max, False)
    End Function

    '文字列をsize文字に１行分を区切って、buf配列へ順番に格納する
    Public Function Cmn_GetLineStringsHalf(ByVal str As String _
                                     , ByRef buf() As String _
                                     , ByVal size As Integer _
                                     , ByVal max As Integer) As Integer
        ' Wraps by display width: a character that is not single-byte counts as 1, and each pair
        ' of single-byte characters counts as 1. For example, size 2 turns "ab漢字" into "ab漢" and
        ' "字". Breaks and buf handling match Cmn_GetLineStrings.
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim buf2 As String
        Dim eolflg As Boolean           '今回改行を行なったらtrue
        For k = 0 To max - 1
            buf(k) = ""
        Next k
        i = 1                   '最初の文字(str)

        j = 0                   '次の配列(buf)
        Dim endflg As Boolean
        endflg = False          '全ての文字数が配列でいかしきれた
        Dim fsize As Integer

        Dim eorflg As Boolean
        Do
            buf2 = ""
            eolflg = False

            fsize = 0       '全角文字を数える

            eorflg = False
            Do
                If i > Len(str) Then
                    endflg = True
                    GoTo buf2end
                ElseIf Mid(str, i, 1) = vbCr Then
                    i += 1
                    GoTo buf2end
                ElseIf Mid(str, i, 1) = vbLf Then
                    i += 1
                Else
                    ' eorflg marks an unpaired single-byte character. The first of a pair adds to
                    ' fsize and the second completes it without adding.
                    If True = isCharSingleByte(Mid(str, i, 1)) Then
                        '半角の文字の検出された場合
                        If True = eorflg Then
                            eorflg = False
                            buf2 = buf2 + Mid(str, i, 1)
                        Else
                            eorflg = True
                            buf2 = buf2 + Mid(str, i, 1)
                            fsize = fsize + 1       'カウンタをインクリメント
                        End If
                    Else                            'フルサイズのときはカウンタ(fsize)をインクリメント
                        buf2 = buf2 + Mid(str, i, 1)
                        fsize = fsize + 1
                    End If
                    i = i + 1
                    If fsize >= size Then Exit Do
                End If
            Loop
            ' A line that filled up on an unpaired single-byte character takes one more
            ' single-byte character to finish the pair, so "漢a" followed by "b" becomes "漢ab". A
            ' CR, an LF or a wide character is not pulled in.
            If eorflg = True And i <= Len(str) Then
                'strの長さよりiが小さいとき
                If False = (Mid(str, i, 1) = vbCr _
                            Or Mid(str, i, 1) = vbLf _
                            Or False = isCharSingleByte(Mid(str, i, 1))) Then
                    buf2 = buf2 + Mid(str, i, 1)
                    i = i + 1
                End If
            End If

            eolflg = True

buf2end:
            '改行文字のとき次に進む
            If eolflg And i < Len(str) Then
                If Mid(str, i, 1) = vbCr Then i = i + 1
            End If

            If True = endflg Then
                If buf2 = "" Then
                    Exit Do
                Else
                    buf(j) = buf2
                    j = j + 1
                    Exit Do
                End If
            Else
                buf(j) = buf2
                j = j + 1
            End If
        Loop While j < max

        Cmn_GetLineStringsHalf = j
    End Function
    '禁則文字を処理 全角はsizeでカウントする
    Public Function Cmn_GetLineStringsHalfKinsoku(ByVal str As String _
                                     , ByRef buf() As String _
                                     , ByVal size As Integer _
                                     , ByVal max As Integer) As Integer
        ' Cmn_GetLineStringsHalf's wrapping with one more step: after a line is built, a following
        ' 。, ｡, 、, ､, ﾟ, ﾞ, ） or 」 is pulled onto that line so that no line starts with it.
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim buf2 As String
        Dim eolflg As Boolean           '今回改行を行なったらtrue
        For k = 0 To max - 1
            buf(k) = ""
        Next k
        i = 1                   '最初の文字(str)

        j = 0                   '次の配列(buf)
        Dim endflg As Boolean
        endflg = False          '全ての文字数が配列でいかしきれた
        Dim fsize As Integer

        Dim eorflg As Boolean
        Do
            buf2 = ""
            eolflg = False

            fsize = 0       '全角文字を数える

            eorflg = False
            Do
                If i > Len(str) Then
                    endflg = True
                    GoTo buf2end
                ElseIf Mid(str, i, 1) = vbCr Then
                    i += 1
                    GoTo buf2end
                ElseIf Mid(str, i, 1) = vbLf Then
                    i += 1
                Else
                    If True = isCharSingleByte(Mid(str, i, 1)) Then
                        '半角の文字の検出された場合
                        If True = eorflg Then
                            eorflg = False
                            buf2 = buf2 + Mid(str, i, 1)
                        Else
                            eorflg = True
                            buf2 = buf2 + Mid(str, i, 1)
                            fsize = fsize + 1       'カウンタをインクリメント
                        End If
                    Else                            'フルサイズのときはカウンタ(fsize)をインクリメント
                        buf2 = buf2 + Mid(str, i, 1)
                        fsize = fsize + 1
                    End If
                    i = i + 1
                    If fsize >= size Then Exit Do
                End If
            Loop
            If eorflg = True And i <= Len(str) Then
                'strの長さよりiが小さいとき
                If False = (Mid(str, i, 1) = vbCr _
                            Or Mid(str, i, 1) = vbLf _
                            Or False = isCharSingleByte(Mid(str, i, 1))) Then
                    buf2 = buf2 + Mid(str, i, 1)
                    i = i + 1
                End If
            End If
            ' Runs for every line that ended without a CR or the end of text, not only for full
            ' ones, and adds at most one such character.
            If i <= Len(str) Then
                If Mid(str, i, 1) = "。" _
                    Or Mid(str, i, 1) = "｡" _
                    Or Mid(str, i, 1) = "、" _
                    Or Mid(str, i, 1) = "､" _
                    Or Mid(str, i, 1) = "ﾟ" _
                    Or Mid(str, i, 1) = "ﾞ" _
                    Or Mid(str, i, 1) = "）" _
                    Or Mid(str, i, 1) = "」" Then
                    '禁則文字
                    buf2 = buf2 + Mid(str, i, 1)
                    i = i + 1
                End If
            End If

            eolflg = True

buf2end:
            '改行文字のとき次に進む
            If eolflg And i < Len(str) Then
                If Mid(str, i, 1) = vbCr Then i = i + 1
            End If

            If True = endflg Then
                If buf2 = "" Then
                    Exit Do
                Else
                    buf(j) = buf2
                    j = j + 1
                    Exit Do
                End If
            Else
                buf(j) = buf2
                j = j + 1
            End If
        Loop While j < max

        Cmn_GetLineStringsHalfKinsoku = j
    End Function


    ''' <summary>
    ''' Returns the text before the last backslash, so "C:\app\x.exe" gives "C:\app". Without any
    ''' backslash, result is never assigned and Nothing is returned.
    ''' </summary>
    Public Function Cmn_DeleteFileNameInFullPath(ByVal str As String) As String
        Dim i As Integer
        Dim ch As String
        Dim result As String
        For i = Len(str) To 1 Step -1
            ch = Mid(str, i, 1)
            If ch = "\" Then
                result = Left(str, i - 1)
                Exit For
            End If
        Next i
        Return result
    End Function

    ''' <summary>
    ''' Opens path in binary mode under the given file number and returns that number, or -1 when
    ''' the open fails.
    ''' </summary>
    Public Function Cmn_OpenLineInput(ByVal path As String _
                                    , ByVal fileno As Integer) As Integer
        Dim ret As Integer
        Dim jumpflg As Integer

        ret = -1
        jumpflg = 0
        On Error GoTo x99
        FileOpen(fileno, path, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
        If jumpflg <> 0 Then
            Return ret
        End If
        ret = fileno
        Return (ret)
' An error sets jumpflg and resumes at the statement after FileOpen, whose check then returns -1.
x99:
        jumpflg = 1
        Resume Next
        Return (ret)

    End Function

    ''' <summary>
    ''' Reads one line from a file opened by Cmn_OpenLineInput into szbuf, one character at a time.
    ''' CR is never stored, CR LF ends the line, and a lone LF is kept in the text. ret stays -1
    ''' until a character is stored, so the result is the stored length or -1.
    ''' </summary>
    Public Function Cmn_LineInput(ByVal fileno As Integer _
                                , ByRef szbuf As String _
                                , ByVal nlen As Integer) As Integer
        Dim ret As Integer
        Dim jumpflg As Integer
        Dim i As Integer
        Dim cr_flag As Boolean
        Dim ch As Char
        Dim ch_asc As Integer

        ret = -1
        jumpflg = 0
        On Error GoTo x99
        i = 0
        szbuf = ""
        Do While True
            ' At the end of the file the read raises an error, the handler sets jumpflg, and the
            ' check below returns what has been read so far.
            ch = InputString(fileno, 1)
            ch_asc = Asc(ch)
            If jumpflg = 1 Then
                Return ret
            End If
            If ch_asc = 0 Then
                Return (ret)
            End If
            ' cr_flag still holds the state of the previous character, so only an LF right after a
            ' CR ends the line.
            If ch_asc = 10 And cr_flag = True Then
                Return ret
            End If
            If ch_asc = 13 Then
                cr_flag = True
            Else
                cr_flag = False
            End If


            If cr_flag = False Then
                i = i + 1
                szbuf = szbuf & ch
                ret = i
            End If
        Loop

x99:
        jumpflg = 1
        Resume Next
        Return (ret)
    End Function

    ''' <summary>
    ''' Closes the file number and ignores any error, so it can be called on a number that is not
    ''' open.
    ''' </summary>
    Public Sub Cmn_CloseLineInput(ByVal fileno As Integer)
        On Error GoTo x99
        FileClose(fileno)
        Exit Sub
x99:
        Resume Next
    End Sub

    '建物住所、細分化（全角　size、番地　size）
    Public Function Cmn_SepAddress(ByVal addr As String _
                                , ByVal size As Integer _
                                , ByRef buf() As String) As Integer
        ' Splits an address into at most two parts, buf(0) and buf(1); buf needs at least two
        ' slots. It tries to split just after the last 号, then 番, 丁目, 村, 町, 区 or 市, taking the
        ' first split whose first part fits in size characters. The return value is the number of
        ' parts filled, or 0 for an empty address.
        Dim addrLen As Integer

        Dim x As Integer
        For x = 0 To 2 - 1
            buf(x) = ""
        Next x
        addrLen = Len(addr)
        If addrLen = 0 Then Return (0)

        ' Text longer than twice size skips the marker search: the last size characters go to
        ' buf(1) and the rest to buf(0).
        If addrLen > size * 2 Then
            buf(0) = Microsoft.VisualBasic.Left(addr, addrLen - size)
            buf(1) = Microsoft.VisualBasic.Right(addr, size)
            Return (2)
        End If
        If Len(addr) <= size Then
            buf(0) = addr
            Return (1)
        End If
        Dim r As String
        r = ""
        ' r is addr reversed, so InStr on r finds the last marker in addr. Position cnt in r
        ' leaves cnt-1 characters after the marker in addr.
        For x = addrLen To 1 Step -1
            r = r & Mid(addr, x, 1)
        Next x

        Dim cnt As Integer
        ' For example, size 6 and "横浜市中区本町1番地" (10 characters): the split after 番 leaves a
        ' 9-character first part and after 町 7, so the first to fit is after 区, giving "横浜市中区" and
        ' "本町1番地".
        cnt = InStr(r, "号")
        If cnt > 0 Then
            buf(0) = Microsoft.VisualBasic.Left(addr _
                                                , Len(addr) - (cnt - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Microsoft.VisualBasic.Right(addr, cnt - 1)
                If Len(buf(1)) > 0 Then
                    Return (2)
                End If
                Return (1)
            End If

            ' If the part before the last 号 is still too long, the next 号 towards the start is
            ' tried.
            If cnt < Len(r) Then
                cnt = InStr(cnt + 1, r, "号")
                If cnt > 0 Then
                    buf(0) = Microsoft.VisualBasic.Left(addr _
                                                    , Len(addr) - (cnt - 1))
                    If Len(buf(0)) <= size Then
                        buf(1) = Microsoft.VisualBasic.Right(addr, cnt - 1)
                        If Len(buf(1)) > 0 Then
                            Return 2
                        End If
                        Return 1
                    End If
                End If
            End If
        End If

        cnt = InStr(r, "番")
        If cnt > 0 Then
            buf(0) = Microsoft.VisualBasic.Left(addr _
                                              , Len(addr) - (cnt - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Microsoft.VisualBasic.Right(addr, cnt - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If

        ' Searching r for "目丁" finds 丁目 in the original order.
        cnt = InStr(r, "目丁")
        If cnt > 0 Then
            buf(0) = Microsoft.VisualBasic.Left(addr _
                                              , Len(addr) - (cnt - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Microsoft.VisualBasic.Right(addr, cnt - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If

        cnt = InStr(r, "村")
        If cnt > 0 Then
            buf(0) = Microsoft.VisualBasic.Left(addr _
                                              , Len(addr) - (cnt - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Microsoft.VisualBasic.Right(addr, cnt - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If

        cnt = InStr(r, "町")
        If cnt > 0 Then
            buf(0) = Microsoft.VisualBasic.Left(addr _
                                              , Len(addr) - (cnt - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Microsoft.VisualBasic.Right(addr, cnt - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If

        cnt = InStr(r, "区")
        If cnt > 0 Then
            buf(0) = Microsoft.VisualBasic.Left(addr _
                                              , Len(addr) - (cnt - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Microsoft.VisualBasic.Right(addr, cnt - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If


        cnt = InStr(r, "市")
        If cnt > 0 Then
            buf(0) = Microsoft.VisualBasic.Left(addr _
                                              , Len(addr) - (cnt - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Microsoft.VisualBasic.Right(addr, cnt - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If

        ' No marker gave a short enough first part, so the text is simply cut at size characters.
        buf(0) = Microsoft.VisualBasic.Left(addr, size)
        buf(1) = Mid(addr, size + 1)
        Return 2
    End Function
    ''' <summary>
    ''' Rewrites str in place, replacing &amp;, &lt;, &gt;, both quote characters, backslash and tab
    ''' with full-width characters. Both quote characters become ’, and a tab becomes two full-width
    ''' spaces.
    ''' </summary>
    Public Sub cmn_SanitizeLine(ByRef str As String)
        Dim t As String
        t = str
        t = t.Replace("&", "＆")
        t = t.Replace("<", "＜")
        t = t.Replace(">", "＞")
        t = t.Replace("""", "’")
        t = t.Replace("'", "’")
        t = t.Replace("\", "￥")
        t = t.Replace(vbTab, "　　")
        str = t
    End Sub

    ''' <summary>
    ''' Appends "HH:mm:ss message" to log\yyyyMMdd.log in the executing assembly's folder, one file
    ''' per day. Cmn_GetDate supplies both the timestamp and the file name.
    ''' </summary>
    Public Sub cmn_log(ByVal str As String)

        Dim t As ST_DATE
        t = New ST_DATE
        Cmn_GetDate(t)

        Dim path As String
        ' The log folder is not created here; when it is missing, the open fails and the message
        ' is dropped.
        path = Cmn_DeleteFileNameInFullPath(Reflection.Assembly.GetExecutingAssembly.Location()) + "\log\" + Format(t.year, "0000") + Format(t.month, "00") + Format(t.day, "00") + ".log"

        Dim jumpflg As Integer
        jumpflg = 0
        On Error GoTo x99
        ' File number 1 is fixed, so nothing else may hold that number open while this runs. An
        ' open failure goes through the handler, and jumpflg makes the sub exit quietly.
        FileOpen(1, path, OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)
        If jumpflg <> 0 Then Exit Sub
        PrintLine(1, Format(t.hour, "00") + ":" + Format(t.minute, "00") + ":" + Format(t.second, "00") + " " + str)
        FileClose(1)
        Exit Sub
x99:
        jumpflg = 1
        Resume Next
    End Sub

    ''' <summary>
    ''' Encodes the text as UTF-8 bytes, then as Base64.
    ''' </summary>
    Public Function cmn_encode64(ByVal str As String) As String
        Dim mb As MyBase64str
        mb = New MyBase64str("UTF-8")
        Return (mb.Encode(str))
    End Function

    ''' <summary>
    ''' Decodes Base64 and reads the bytes as UTF-8. Text that is not valid Base64 makes
    ''' Convert.FromBase64String throw.
    ''' </summary>
    Public Function cmn_decode64(ByVal str As String) As String
        Dim mb As MyBase64str
        mb = New MyBase64str("UTF-8")
        Return (mb.Decode(str))
    End Function

    ''' <summary>
    ''' Base64 conversion bound to one text encoding, chosen by name in the constructor.
    ''' </summary>
    Public Class MyBase64str
        Private enc As System.Text.Encoding

        Public Sub New(ByVal encStr As String)
            enc = System.Text.Encoding.GetEncoding(encStr)
        End Sub

        Public Function Encode(ByVal str As String) As String
            Return System.Convert.ToBase64String( _
                    enc.GetBytes(str))
        End Function

        Public Function Decode(ByVal str As String) As String
            Return enc.GetString( _
                    System.Convert.FromBase64String(str))
        End Function
    End Class


    ''' <summary>
    ''' Same splitting as the array version, but results are appended to an ArrayList that is
    ''' cleared first, so no size is needed. "a,,b," gives "a", "", "b" and returns 3.
    ''' </summary>
    Public Function Cmn_GetStringCSV_STRING(ByVal str As String _
                                           , ByVal sep As String _
                                           , ByRef arg As System.Collections.ArrayList _
                                  ) As Integer
        Dim h As Integer
        Dim buf As String
        Dim x As Integer
        arg.Clear()

        Cmn_GetStringCSV_STRING = 0
        x = 1
        buf = ""
        h = 0
        Do
            If x > Len(str) Then
                If buf = "" Then
                    Exit Do
                Else
                    arg.Add(buf)

                    h += 1
                    Exit Do
                End If
            End If
            If Mid(str, x, 1) = sep Then
                arg.Add(buf)
                h = h + 1
                buf = ""
            Else
                buf = buf + Mid(str, x, 1)
            End If
            x += 1
        Loop
        Cmn_GetStringCSV_STRING = h
    End Function
End Module
