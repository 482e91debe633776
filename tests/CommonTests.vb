Imports System.IO
Imports Xunit
Imports tatext

Public Class CommonTests

    ''' <summary>
    ''' Builds a date with only year, month, day, hour and minute set, leaving the other fields at
    ''' their defaults, so each date assertion below reads as one call.
    ''' </summary>
    Private Shared Function Day(y As Integer, m As Integer, d As Integer, Optional h As Integer = 0, Optional mi As Integer = 0) As common.ST_DATE
        Dim st As New common.ST_DATE
        st.year = y : st.month = m : st.day = d : st.hour = h : st.minute = mi
        Return st
    End Function

    <Fact>
    Public Sub MoneyRoundsAndSplitsTax()
        ' Halves round away from zero on both signs: 2.345 goes to 2.35 and -2.345 goes to -2.35,
        ' so negative amounts mirror positive ones.
        Assert.Equal(2.35, common.Cmn_ToHalfAdjust(2.345, 2))
        Assert.Equal(-2.35, common.Cmn_ToHalfAdjust(-2.345, 2))

        Assert.Equal(133D, common.Cmn_TaxIncluded(123, 8, common.FractionalPart.RoundOff))
        Assert.Equal(-2, common.Cmn_RoundControl(-2.7, common.FractionalPart.RoundOff))

        Dim tax As Long, net As Long
        ' The out parameters are split into tax and net for each kind: tax-in treats 1100 as
        ' gross, tax-out adds 10% to 1000, tax-none gives no tax, and both paths of 10% land on
        ' 100 and 1000.
        Assert.Equal(1100L, common.Cmn_GetZeikomi(common.C_TAX_IN, 10, 1100, tax, net))
        Assert.Equal({100L, 1000L}, {tax, net})
        Assert.Equal(1100L, common.Cmn_GetZeikomi(common.C_TAX_OUT, 10, 1000, tax, net))
        Assert.Equal({100L, 1000L}, {tax, net})
        Assert.Equal(500L, common.Cmn_GetZeikomi(common.C_TAX_NONE, 10, 500, tax, net))
        Assert.Equal({0L, 500L}, {tax, net})
        ' An unknown kind code (9) returns 0 but still fills tax 0 and net equal to the amount, so
        ' callers must test the return, not the outputs.
        Assert.Equal(0L, common.Cmn_GetZeikomi(9, 10, 500, tax, net))
        Assert.Equal({0L, 500L}, {tax, net})
    End Sub

    <Fact>
    Public Sub NumberInputIsReadAndChecked()
        ' Commas and trailing text are dropped, and a minus sign anywhere makes the value
        ' negative: "12-3" reads as -123.
        Assert.Equal(-1234, common.Com_GetKingaku("-1,234円"))
        Assert.Equal(-123, common.Com_GetKingaku("12-3"))
        ' Full-width digits count as digits, an empty string reads as 0, and eleven digits
        ' overflow the result type instead of being cut short.
        Assert.Equal(123, common.Com_GetKingaku("１２３"))
        Assert.Equal(0, common.Com_GetKingaku(""))
        Assert.Throws(Of OverflowException)(Function() common.Com_GetKingaku("99999999999"))

        Assert.True(common.Com_IsDigit("0123"))
        Assert.False(common.Com_IsDigit("12a"))
        Assert.True(common.Com_IsSingle("-1.5"))
        Assert.False(common.Com_IsSingle("1.2.3"))
        ' A minus sign is accepted only in leading position, and only one decimal point is
        ' allowed.
        Assert.False(common.Com_IsSingle("1-2"))

        ' The expected results pair "-999" with False, and "1000", non-numeric text, empty text
        ' and a zero limit with True, so callers must read the result with that mapping in mind.
        Assert.False(common.Com_CheckClm("-999", 2))
        Assert.True(common.Com_CheckClm("1000", 2))
        Assert.True(common.Com_CheckClm("abc", 2))
        Assert.True(common.Com_CheckClm("", 2))
        Assert.True(common.Com_CheckClm("5", 0))
    End Sub

    <Fact>
    Public Sub DatesAreCheckedCountedAndMoved()
        ' Leap years follow the century rule: 2000 is leap and 2100 is not. April 31 fails, and
        ' 1900-01-01 is refused as out of range.
        Assert.True(common.Cmn_isDate(Day(2024, 2, 29)))
        Assert.True(common.Cmn_isDate(Day(2000, 2, 29)))
        Assert.False(common.Cmn_isDate(Day(2100, 2, 29)))
        Assert.False(common.Cmn_isDate(Day(2023, 4, 31)))
        Assert.False(common.Cmn_isDate(Day(1900, 1, 1)))

        ' The day count includes both ends (Jan 1 to Jan 31 is 31), and a reversed range gives 0,
        ' not a negative count.
        Assert.Equal(31, common.Cmn_GetRengeDays(Day(2024, 1, 1), Day(2024, 1, 31)))
        Assert.Equal(0, common.Cmn_GetRengeDays(Day(2024, 1, 31), Day(2024, 1, 1)))

        ' Moves in place: Dec 30 plus 2 crosses into Jan 1. Then plus 59 runs 30 days to Jan 31
        ' and 29 more to Feb 29 in the leap year, and going back 59 returns exactly.
        Dim st As common.ST_DATE = Day(2023, 12, 30)
        common.Cmn_GetForeDay(st, 2)
        Assert.Equal({2024, 1, 1}, {st.year, st.month, st.day})
        common.Cmn_GetForeDay(st, 59)
        Assert.Equal({2024, 2, 29}, {st.year, st.month, st.day})
        common.Cmn_GetBackDay(st, 59)
        Assert.Equal({2024, 1, 1}, {st.year, st.month, st.day})
        common.Cmn_GetBackDay(st, 1)
        Assert.Equal({2023, 12, 31}, {st.year, st.month, st.day})

        Assert.Equal(30, common.Cmn_GetPastTimeMinute(Day(2024, 1, 1, 10, 50), Day(2024, 1, 1, 11, 20)))
        ' The order of the arguments does not matter: 00:15 on Jan 2 against 23:30 on Jan 1 gives
        ' 45 minutes, not -45.
        Assert.Equal(45, common.Cmn_GetPastTimeMinute(Day(2024, 1, 2, 0, 15), Day(2024, 1, 1, 23, 30)))
        ' Feb 28 to Mar 1 in 2024 spans two days because of Feb 29, so 2 times 1440 plus 5
        ' minutes. An invalid date (Feb 30) returns -1.
        Assert.Equal(2 * 1440 + 5, common.Cmn_GetPastTimeMinute(Day(2024, 2, 28, 10, 0), Day(2024, 3, 1, 10, 5)))
        Assert.Equal(-1, common.Cmn_GetPastTimeMinute(Day(2024, 2, 30), Day(2024, 3, 1)))

        ' Only full years count: one day short of the anniversary gives 2, and an end before the
        ' start gives 0.
        Assert.Equal(3, common.Cmn_GetPastYear(Day(2000, 5, 1), Day(2003, 5, 1)))
        Assert.Equal(2, common.Cmn_GetPastYear(Day(2000, 5, 1), Day(2003, 4, 30)))
        Assert.Equal(0, common.Cmn_GetPastYear(Day(2003, 5, 1), Day(2000, 5, 1)))

        ' The Boolean chooses the part returned: True yields the year and False the month, so
        ' December rolls to January of the next year.
        Assert.Equal({2025, 1}, {common.Cmn_GetNextMonth(2024, 12, True), common.Cmn_GetNextMonth(2024, 12, False)})
        Assert.Equal({2024, 6}, {common.Cmn_GetNextMonth(2024, 5, True), common.Cmn_GetNextMonth(2024, 5, False)})
        Assert.Equal({2023, 12}, {common.Cmn_GetPrevMonth(2024, 1, True), common.Cmn_GetPrevMonth(2024, 1, False)})
    End Sub

    <Fact>
    Public Sub EraAndDateText()
        ' 1989-01-07 is the last day of Showa 64 and the next day is Heisei 1. The call fills the
        ' era name, era letter and era year into the structure in place.
        Dim st As common.ST_DATE = Day(1989, 1, 7)
        Assert.True(common.Cmn_GetWarekiData(st))
        Assert.Equal("昭和 S 64", st.gengo & " " & st.gen & " " & st.nen)
        st = Day(1989, 1, 8)
        common.Cmn_GetWarekiData(st)
        Assert.Equal("平成 H 1", st.gengo & " " & st.gen & " " & st.nen)
        st = Day(1926, 12, 26)
        common.Cmn_GetWarekiData(st)
        Assert.Equal("昭和 1", st.gengo & " " & st.nen)
        ' Dates before the earliest era known to the code return False.
        Assert.False(common.Cmn_GetWarekiData(Day(1868, 1, 1)))

        ' Conversion back reads only the era letter and era year and writes the Western year.
        ' Heisei 31 gives 2019, Reiwa 6 gives 2024 and also sets the era name, and an unknown
        ' letter returns False.
        st = Day(0, 4, 30)
        st.gen = "H" : st.nen = 31
        Assert.True(common.Cmn_GetSeirekiData(st))
        Assert.Equal({2019, 4, 30}, {st.year, st.month, st.day})
        st.gen = "R" : st.nen = 6
        Assert.True(common.Cmn_GetSeirekiData(st))
        Assert.Equal("2024 令和", st.year & " " & st.gengo)
        st.gen = "X"
        Assert.False(common.Cmn_GetSeirekiData(st))

        ' Format letters as exercised here: y is the year, M and D are two-digit month and day, m
        ' and d are unpadded, W is the weekday kanji, G and g are the era name and letter, and n
        ' and N are the unpadded and two-digit era year.
        Assert.Equal("2024/03/05(火)", common.Cmn_GetDateString("y/M/D(W)", 2024, 3, 5))
        Assert.Equal("平成1年1月9日 H01", common.Cmn_GetDateString("Gn年m月d日 gN", 1989, 1, 9))
        Assert.Equal("令和1年5月1日 R01", common.Cmn_GetDateString("Gn年m月d日 gN", 2019, 5, 1))
        ' A date that does not exist (2023-02-29) yields an empty string rather than a rolled-over
        ' date.
        Assert.Equal("", common.Cmn_GetDateString("y/M/D", 2023, 2, 29))

        Assert.Equal("子", common.Cmn_Get12SpellKanji(2020))
    End Sub

    <Fact>
    Public Sub DateTextIsParsed()
        Dim st As New common.ST_DATE
        Assert.True(common.Cmn_GetYMDHMSFromString("2024/03/05 10:20:30", st))
        Assert.Equal({2024, 3, 5, 10, 20, 30}, {st.year, st.month, st.day, st.hour, st.minute, st.second})
        ' A year the code does not accept still returns True but leaves the year at 0, so callers
        ' should check the year too.
        Assert.True(common.Cmn_GetYMDHMSFromString("1800/01/01", st))
        Assert.Equal(0, st.year)

        Assert.True(common.Cmn_GetYMDHMSFromString2("2024/03/05 10:20:30", st))
        Assert.Equal({2024, 3, 5, 10, 20, 30}, {st.year, st.month, st.day, st.hour, st.minute, st.second})
        ' The second parser returns False on text it cannot read and clears the year.
        Assert.False(common.Cmn_GetYMDHMSFromString2("not a date", st))
        Assert.Equal(0, st.year)

        ' Kanji unit markers are read as separators, including hour and minute. Era-prefixed text
        ' returns False but leaves its raw numbers (31, 4, 30) in the structure.
        Assert.True(common.Cmn_GetYMDFromString("2024年3月5日 9時45分", st))
        Assert.Equal({2024, 3, 5, 9, 45}, {st.year, st.month, st.day, st.hour, st.minute})
        Assert.False(common.Cmn_GetYMDFromString("H31.4.30", st))
        Assert.Equal({31, 4, 30}, {st.year, st.month, st.day})
    End Sub

    <Fact>
    Public Sub TextIsSplitIntoFields()
        Dim field As String = Nothing
        ' The field index starts at 1, a quoted field keeps its comma, and the return is the field
        ' count, here 3. Asking past the last field returns 0 and empties the output.
        Assert.Equal(3, common.Cmn_GetStringCSV("a,""b,c"",d", field, 2, ","))
        Assert.Equal("b,c", field)
        Assert.Equal(0, common.Cmn_GetStringCSV("a,b", field, 3, ","))
        Assert.Equal("", field)

        Dim numbers(3) As Integer
        ' Empty fields become 0 and a trailing separator adds no field, so the count is 3 and the
        ' fourth slot is left as it was.
        Assert.Equal(3, common.Cmn_GetStringCSV_INT("1,,3,", ",", numbers))
        Assert.Equal({1, 0, 3, 0}, numbers)

        Dim words(3) As String
        ' Slots past the last field keep their prior value (Nothing here). The optional limit
        ' stops filling after two fields and returns 2.
        Assert.Equal(3, common.Cmn_GetStringCSV_STRING("a,,c", ",", words))
        Assert.Equal({"a", "", "c", Nothing}, words)
        words = New String(3) {}
        Assert.Equal(2, common.Cmn_GetStringCSV_STRING("a,b,c", ",", words, 2))
        Assert.Equal({"a", "b", Nothing, Nothing}, words)
        ' The list overload replaces the list contents: the "old" entry is gone afterwards.
        Dim list As New ArrayList From {"old"}
        Assert.Equal(2, common.Cmn_GetStringCSV_STRING("x|y", "|", list))
        Assert.Equal({"x", "y"}, list.ToArray())

        ' Finds the value after "key=" in a comma list, and returns an empty string for a key that
        ' is absent.
        Assert.Equal("2", common.cmn_SearchKeyString("a=1,b=2", "b"))
        Assert.Equal("", common.cmn_SearchKeyString("a=1,b=2", "c"))
    End Sub

    <Fact>
    Public Sub TextIsWrappedIntoLines()
        Dim lines(3) As String
        ' The width is 3 characters and the limit is 4 lines. With the last flag set, a closing
        ' "。" hangs onto the line it ends (giving 4 characters), and the unused lines are reset to
        ' "". With the flag cleared, the mark moves to the start of the next line.
        Assert.Equal(2, common.Cmn_GetLineStrings("あいう。え", lines, 3, 4, True))
        Assert.Equal({"あいう。", "え", "", ""}, lines)
        Assert.Equal(1, common.Cmn_GetLineStrings("あいう。", lines, 3, 4, True))
        Assert.Equal("あいう。", lines(0))
        Assert.Equal(2, common.Cmn_GetLineStrings("あいう。え", lines, 3, 4, False))
        Assert.Equal({"あいう", "。え"}, {lines(0), lines(1)})
        ' An empty line between two CRLFs is kept as its own line, so three lines come back.
        Assert.Equal(3, common.Cmn_GetLineStrings("ab" & vbCrLf & vbCrLf & "c", lines, 3, 4))
        Assert.Equal({"ab", "", "c"}, {lines(0), lines(1), lines(2)})

        ' Widths here are in full-width units, with two half-width letters filling one unit: "ab"
        ' plus "あ" fills width 2, and "abc" at width 1 splits after "ab". Both "、" and "」" may
        ' hang past the width.
        Assert.Equal(2, common.Cmn_GetLineStringsHalfKinsoku("abあいう", lines, 2, 4))
        Assert.Equal({"abあ", "いう"}, {lines(0), lines(1)})
        Assert.Equal(2, common.Cmn_GetLineStringsHalfKinsoku("abc", lines, 1, 4))
        Assert.Equal({"ab", "c"}, {lines(0), lines(1)})
        Assert.Equal(2, common.Cmn_GetLineStringsHalfKinsoku("あい、う」", lines, 2, 4))
        Assert.Equal({"あい、", "う」"}, {lines(0), lines(1)})

        Dim parts(1) As String
        ' Splits the address at the limit when the first part would exceed it, and the remainder
        ' goes to the second slot. A short address fills only the first slot and returns 1; an
        ' empty one returns 0.
        Assert.Equal(2, common.Cmn_SepAddress("大阪市北区梅田一丁目三番五号ABCビル", 15, parts))
        Assert.Equal({"大阪市北区梅田一丁目三番五号", "ABCビル"}, parts)
        Assert.Equal(2, common.Cmn_SepAddress("東京都千代田区丸の内一丁目あいう", 13, parts))
        Assert.Equal({"東京都千代田区丸の内一丁目", "あいう"}, parts)
        Assert.Equal(1, common.Cmn_SepAddress("京都市", 15, parts))
        Assert.Equal({"京都市", ""}, parts)
        Assert.Equal(0, common.Cmn_SepAddress("", 15, parts))
    End Sub

    <Fact>
    Public Sub TextIsSanitizedEncodedAndReadByLine()
        Dim line As String = "<a href=""x"">&'\" & vbTab
        ' Markup characters become full-width forms, both quote kinds become "’", a backslash
        ' becomes "￥" and a tab becomes two full-width spaces, so the line can be placed into HTML
        ' as text.
        common.cmn_SanitizeLine(line)
        Assert.Equal("＜a href=’x’＞＆’￥　　", line)

        Dim cut As String = Nothing
        ' Removes every space, not only the leading and trailing ones.
        common.Com_CutSpace(cut, " a b ")
        Assert.Equal("ab", cut)

        ' Plain ASCII gives the standard Base64 text, and kanji survive a round trip through
        ' encode and decode.
        Assert.Equal("YWJj", common.cmn_encode64("abc"))
        Assert.Equal("縦読み", common.cmn_decode64(common.cmn_encode64("縦読み")))

        Dim file As String = Path.GetTempFileName()
        Try
            ' Only CRLF ends a line: a lone LF stays in the text and a lone CR is dropped, so "c",
            ' LF, "d", CR, "e" reads as one 4-character line.
            System.IO.File.WriteAllText(file, "ab" & vbCrLf & "c" & vbLf & "d" & vbCr & "e" & vbCrLf & vbCrLf & "f")
            Dim no As Integer = FreeFile()
            ' The open call returns the file number it was given, and -1 when the path is a
            ' folder.
            Assert.Equal(no, common.Cmn_OpenLineInput(file, no))
            Dim got As New List(Of String)
            Dim text As String = Nothing
            For i As Integer = 1 To 5
                got.Add(common.Cmn_LineInput(no, text, 100) & ":" & text)
            Next
            common.Cmn_CloseLineInput(no)
            ' The return is the line length, and -1 both for an empty line and after the end of
            ' the file, with the text left empty. The final "f" has no line ending and still reads
            ' with length 1.
            Assert.Equal({"2:ab", "4:c" & vbLf & "de", "-1:", "1:f", "-1:"}, got)
            Assert.Equal(-1, common.Cmn_OpenLineInput(Path.GetTempPath(), FreeFile()))
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub
End Class
