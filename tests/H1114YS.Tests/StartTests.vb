Imports H1114YS

''' <summary>
''' Checks what the dialog shows when the program starts: its entry labels, header, function keys
''' and the From date, which follows from the last processed date in SNAME. Other tests edit or
''' corrupt the screen definition file that the program reads from INI. They always delete it
''' afterwards, so later runs start without it and the program writes it anew.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub InteractiveStartShowsHeaderKeysAndRangesFromTheDayAfterTheLastRun()
        NewCompany(21, 20261130)
        Dim labels() As String = Nothing, header() As String = Nothing, keys() As String = Nothing
        Dim dateFrom As String = Nothing
        RunProgram("", Sub(dlg)
                           labels = Shown(dlg)
                           header = Shown(dlg.CntHP).Where(Function(t) t <> "").ToArray()
                           keys = dlg.CntFP.Controls.OfType(Of Button)().Where(Function(b) b.Enabled AndAlso b.Visible).Select(Function(b) b.Text.Replace(vbCrLf, " ")).ToArray()
                           dateFrom = dlg.txt日付From.Text
                       End Sub,
                       Sub(dlg) Press(dlg, 1))

        Assert.Equal({"店舗*:", "処理日付*:", "仕入先*:"}, labels.Select(Function(t) t.Trim(" "c, "　"c)).ToArray())
        ' A last processed date of 20261130 makes the From date the next day.
        Assert.Equal("2026/12/01", dateFrom)
        Assert.Equal({"委託売上より仕入作成", "H1114YS"}, header.Take(2).ToArray())
        Assert.Equal({"店舗番号:", "1", "端末番号:", "1", "担当者:", "00001"}, header.Skip(3).ToArray())
        ' Only enabled and visible buttons count, and line breaks in their captions become spaces.
        Assert.Equal({"F1 終了", "F3 中止", "F12 実行", "F1  担当者", "F5  設定"}, keys)

        ' Without a last processed date the dialog still opens, from today.
        Sql("DELETE FROM SNAME WHERE KAISYA = 21 AND SUB = 434")
        RunProgram("", Sub(dlg) dateFrom = dlg.txt日付From.Text, Sub(dlg) Press(dlg, 1))
        Assert.Equal(Format(Today, "yyyy/MM/dd"), dateFrom)
    End Sub

    <Fact>
    Public Sub ScreenDefinitionIsWrittenWhenMissingAndAnEditedLabelOrFlagShows()
        NewCompany(22, 20261130)
        Try
            EditDefinition(Sub(ByRef definition As mFrmH1114YS.XmlData)
                               Assert.Contains("委託売上より仕入作成", definition.Xmlタイトル)
                               definition.Xml仕入先 = definition.Xml仕入先.Replace("仕入先*:", "取引先*:")
                               ' Changing the 0000 flag after the label to 0001 makes a hidden
                               ' entry show, as the asserted labels confirm.
                               definition.Xml年月 = definition.Xml年月.Replace("基準年月*:     ,0000,", "基準年月*:     ,0001,")
                               ' The fifth date and the tender entries come after it and have slots of their own.
                               definition.Xml年月日４ = definition.Xml年月日４.Replace("年月日４*: ,0000,", "年月日４*: ,0001,")
                           End Sub)
            Dim labels() As String = Nothing
            RunProgram("", Sub(dlg) labels = Shown(dlg), Sub(dlg) Press(dlg, 1))
            Assert.Equal({"店舗*:", "基準年月*:", "処理日付*:", "取引先*:", "年月日４*:"}, labels.Select(Function(t) t.Trim(" "c, "　"c)).ToArray())
        Finally
            ' Deleted even when the test fails, so the edited labels cannot carry over into other
            ' tests.
            File.Delete(DefinitionFile)
        End Try
    End Sub

    <Fact>
    Public Sub UnreadableScreenDefinitionShowsMessage90AndCloses()
        NewCompany(23, 20261130)
        Try
            File.WriteAllText(DefinitionFile, "<XmlData><broken", Shift_JIS)
            ' No steps are needed here; the timer still reads and closes the error message box
            ' until the form ends.
            Dim run As ProgramRun = RunProgram("")
            Assert.Equal({"画面定義ファイルを読み込めませんでした。"}, run.Messages)
            Assert.False(run.Dialog.Visible)
        Finally
            File.Delete(DefinitionFile)
        End Try
    End Sub

End Class
