Imports H1114YS

''' <summary>The rules of the slip creation, through automatic runs of stores 1–9 up to 2026/12/10.</summary>
Public Class RuleTests

    ''' <summary>
    ''' An automatic run with no dialog actions, covering stores 1–9 up to 2026/12/10 as the class
    ''' summary says.
    ''' </summary>
    Private Shared Function RunTo20261210() As ProgramRun
        Return RunProgram("1,20261210,1,9,1")
    End Function

    ''' <summary>
    ''' Converts every column to Decimal so a row can be compared with one array literal.
    ''' </summary>
    Private Shared Function Values(row As DataRow, ParamArray columns() As String) As Decimal()
        Return columns.Select(Function(c) CDec(row(c))).ToArray()
    End Function

    <Fact>
    Public Sub EqualKeyAndPriceMergeReturnsTurnNegativeOnTheirOwnSlipAndAnotherPriceTakesItsOwnLine()
        NewCompany(41, 20261130)
        Sql("INSERT INTO SIIRE VALUES (41, 100, 0, 0, 0)")
        Sale(41, 100, 20261201, 4901, 1, 2, 100, 110)
        Sale(41, 100, 20261201, 4901, 1, 3, 100, 110)
        Sale(41, 100, 20261201, 4901, 1, 1, 120, 132)
        Sale(41, 100, 20261201, 4901, 2, 1, 100, 110)
        Sql("UPDATE URTZM SET TOKUBAI = 1 WHERE KAISYA = 41 AND DKIN = 120")
        RunTo20261210()

        Dim lines() As DataRow = Slips(41, "SITZM")
        Dim columns() As String = {"KUBN", "LINE", "DKIN", "KOSU", "DKEI", "DKEIS", "DKEIN", "UKEI", "TOKUBAI"}
        Assert.Equal({1D, 1D, 100D, 5D, 500D, 550D, 500D, 1000D, 0D}, Values(lines(0), columns))
        Assert.Equal({1D, 2D, 120D, 1D, 120D, 132D, 120D, 240D, 1D}, Values(lines(1), columns))
        Assert.Equal({2D, 1D, 100D, -1D, -100D, -110D, -100D, -200D, 0D}, Values(lines(2), columns))
        Assert.Equal(3, lines.Length)
        Assert.Equal({1D, 2D}, Slips(41).Select(Function(t) CDec(t("KUBN"))).ToArray())
    End Sub

    <Fact>
    Public Sub ANewSlipOpensAtEachChangeOfSupplierStoreAndDateAndAfterSidengyoLines()
        NewCompany(42, 20261130, sidengyo:=2)
        For jan As Long = 1 To 3
            Sale(42, 100, 20261201, jan, 1, 1, 100, 110)
        Next
        Sale(42, 100, 20261201, 1, 1, 1, 100, 110, tenpo:=2)
        Sale(42, 100, 20261202, 1, 1, 1, 100, 110)
        Sale(42, 200, 20261201, 1, 1, 1, 100, 110)
        RunTo20261210()

        Dim columns() As String = {"SEQ", "DENP", "MONITERSEQ", "SIIRE", "TENPO", "S_DATE", "DDATE", "TKOSU"}
        ' The numbering follows supplier, then store, then date: store 2 (SEQ 4) comes after date
        ' 1202 (SEQ 3), and supplier 200 comes last. SEQ, DENP and MONITERSEQ take the same value
        ' on each slip.
        Assert.Equal({
            New Decimal() {1, 1, 1, 100, 1, 20261201, 20261201, 2},
            New Decimal() {2, 2, 2, 100, 1, 20261201, 20261201, 1},
            New Decimal() {3, 3, 3, 100, 1, 20261202, 20261202, 1},
            New Decimal() {4, 4, 4, 100, 2, 20261201, 20261201, 1},
            New Decimal() {5, 5, 5, 200, 1, 20261201, 20261201, 1}}, Slips(42).Select(Function(t) Values(t, columns)))
        Assert.Equal({
            New Decimal() {1, 1, 1}, New Decimal() {1, 2, 2}, New Decimal() {2, 1, 3},
            New Decimal() {3, 1, 1}, New Decimal() {4, 1, 1}, New Decimal() {5, 1, 1}}, Slips(42, "SITZM").Select(Function(l) Values(l, "SEQ", "LINE", "JAN")))
    End Sub

    <Fact>
    Public Sub ZeroLinesPerSlipInTheSystemRowMeansSlipsOf100Lines()
        NewCompany(43, 20261130, sidengyo:=0)
        ' generate_series (PostgreSQL) inserts 101 sales with JANs 1 to 101, which gives one slip
        ' of 100 lines and one of 1.
        Sql("INSERT INTO URTZM (KAISYA, TENPO, SIIRE, S_DATE, JAN, KUBN, ITAK, KOSU, DKIN) " &
            "SELECT 43, 1, 100, 20261201, g, 1, 1, 1, 100 FROM generate_series(1, 101) g")
        RunTo20261210()

        Assert.Equal({100D, 1D}, Slips(43).Select(Function(t) CDec(t("TKOSU"))).ToArray())
        Assert.Equal(100D, Slips(43, "SITZM").Where(Function(l) CDec(l("SEQ")) = 1).Max(Function(l) CDec(l("LINE"))))
    End Sub

    <Fact>
    Public Sub HeaderTotalsTheLinesByTaxClassAndTheSupplierChoosesNetFiguresAndTax()
        NewCompany(44, 20261130)
        Sql("INSERT INTO SIIRE VALUES (44, 100, 0, 5, 1), (44, 200, 1, 5, 0)")
        Sql("INSERT INTO BUMON VALUES (44, 10, 1)")
        Sql("INSERT INTO SYOHN (KAISYA, TENPO, CD, BUMON, SIRTAX) VALUES (44, 1, 4901, 0, 0), (44, 1, 4902, 0, 1), " &
            "(44, 1, 4903, 0, 2), (44, 1, 4904, 10, 9), (44, 1, 4905, 99, 9)")
        For jan As Long = 4901 To 4905
            Sale(44, 100, 20261201, jan, 1, 1, 100, 110)
        Next
        Sale(44, 200, 20261201, 4901, 1, 2, 100, 110)
        RunTo20261210()

        Dim slip() As DataRow = Slips(44)
        ' One slip of 5 units at 100 totals TDKEI 500. Its tax bases split the 500 as 100, 200 and
        ' 100 across classes 0, 1 and 2.
        Assert.Equal({5D, 500D, 550D, 500D, 1000D, 500D, 100D},
                     Values(slip(0), "TKOSU", "TDKEI", "TDKEIS", "TDKEIN", "TUKEI", "TKKEI", "SZEI_TAISYO_K"))
        Assert.Equal({100D, 200D, 200D, 400D, 100D, 200D},
                     Values(slip(0), "SZEI_TAISYO_D", "SZEI_TAISYO_U", "UZEI_TAISYO_D", "UZEI_TAISYO_U", "HZEI_TAISYO_D", "HZEI_TAISYO_U"))
        ' Supplier 100's slip gets tax of 50 and CYOUAI 5. Supplier 200's slip gets no tax, and
        ' its TDKEIS and TDKEIN are both 220.
        Assert.Equal({50D, 5D}, Values(slip(0), "TAXKKIN", "CYOUAI"))
        Assert.Equal({0D, 220D, 220D}, Values(slip(1), "TAXKKIN", "TDKEIS", "TDKEIN"))
        Dim inclusive As DataRow = Slips(44, "SITZM").Last()
        ' For 2 units, supplier 200's line carries DKINN 110 and DKEIN 220, while DKEI stays at
        ' 200.
        Assert.Equal({1D, 110D, 220D, 220D, 440D, 200D}, Values(inclusive, "TAXKUBN", "DKINN", "DKEIN", "UKINN", "UKEIN", "DKEI"))
    End Sub

    <Fact>
    Public Sub WithTheStoreToBoxHiddenTheRunTakesTheFromStoreAlone()
        NewCompany(48, 20261130)
        Sale(48, 100, 20261201, 4901, 1, 1, 100, 110)
        Sale(48, 100, 20261201, 4901, 1, 1, 100, 110, tenpo:=2)
        Try
            ' Changes the store entry of the screen definition so that the store To box is hidden,
            ' as the test name describes.
            EditDefinition(Sub(ByRef definition As mFrmH1114YS.XmlData) definition.Xml店舗 = definition.Xml店舗.Replace(",000000001,", ",000000000,"))
            RunTo20261210()
        Finally
            File.Delete(DefinitionFile)
        End Try

        Assert.Equal({1D}, Slips(48).Select(Function(t) CDec(t("TENPO"))).ToArray())
    End Sub

    <Fact>
    Public Sub ASaleWithoutSupplierOrItemRowIsStillWritten()
        NewCompany(45, 20261130)
        ' Supplier 300 and JAN 9999 have no SIIRE or SYOHN rows. The line is still written, with
        ' BUMON 0, TAXKUBN 0 and HINBAN as one space.
        Sale(45, 300, 20261201, 9999, 1, 2, 100, 110)
        RunTo20261210()

        Dim line As DataRow = Slips(45, "SITZM").Single()
        Assert.Equal({300D, 9999D, 2D, 100D, 0D, 0D}, Values(line, "SIIRE", "JAN", "KOSU", "DKINN", "BUMON", "TAXKUBN"))
        Assert.Equal(" ", line("HINBAN"))
    End Sub

    <Fact>
    Public Sub ARerunReplacesTheConsignmentSlipsOfItsRangeLeavesOtherSlipsAndMovesTheDate()
        NewCompany(46, 20261130)
        Sale(46, 100, 20261201, 4901, 1, 2, 100, 110)
        ' Slip 900 (ITAK 1) and slip 901 (ITAK 2) fall in the range, and slip 902 is dated
        ' November. Only 901 is removed by the rerun.
        Sql("INSERT INTO SITZT (KAISYA, S_DATE, TENPO, SIIRE, KUBN, SEQ, ITAK) VALUES " &
            "(46, 20261201, 1, 100, 1, 900, 1), (46, 20261201, 1, 100, 1, 901, 2), (46, 20261101, 1, 100, 1, 902, 2)")
        Sql("INSERT INTO SITZM (KAISYA, S_DATE, TENPO, SIIRE, KUBN, SEQ, LINE, ITAK) VALUES " &
            "(46, 20261201, 1, 100, 1, 900, 1, 1), (46, 20261201, 1, 100, 1, 901, 1, 2), (46, 20261101, 1, 100, 1, 902, 1, 2)")
        RunTo20261210()
        Assert.Equal(AutomaticTo(20261210), LastProcessed(46))

        ' Putting this SNAME value back to 20261130 lets the second run take the same dates again.
        ' Its slip 2 then replaces slip 1 from the first run.
        Sql("UPDATE SNAME SET VALUE1 = 20261130 WHERE KAISYA = 46 AND SUB = 434")
        RunTo20261210()

        For Each table As String In {"SITZT", "SITZM"}
            Assert.Equal({2D, 900D, 902D}, Slips(46, table).Select(Function(t) CDec(t("SEQ"))).OrderBy(Function(n) n).ToArray())
        Next
        Assert.Equal(2D, Slips(46, "SITZM").Single(Function(l) CDec(l("SEQ")) = 2)("KOSU"))
    End Sub

    <Fact>
    Public Sub AFailingStatementRollsEverythingBackReportsTheFailureAndLogsTheStatement()
        NewCompany(47, 20261130)
        ' Slip 901 lies inside the range, so its survival shows that the removal is rolled back as
        ' well as the inserts.
        Sql("INSERT INTO SITZT (KAISYA, S_DATE, TENPO, SIIRE, KUBN, SEQ, ITAK) VALUES (47, 20261201, 1, 100, 1, 901, 2)")
        ' Merged with the next sale, the quantity is 100 + 999999999 = 1000000099, which is ten
        ' digits.
        Sale(47, 100, 20261201, 4901, 1, 100, 1, 1)
        ' Merged, the quantity outgrows SITZM.KOSU (9 digits): the line insert fails.
        Sale(47, 100, 20261201, 4901, 1, 999999999, 1, 1)
        Dim run As ProgramRun = RunProgram("", Sub(dlg)
                                                   dlg.txt日付To.Text = "2026/12/10"
                                                   Press(dlg, 12)
                                               End Sub,
                                           Sub(dlg) Press(dlg, 1))

        Assert.Equal({"委託売上仕入処理の仕入出力に失敗しました。 ,処理日付 : 2026/12/10"}, run.Messages)
        Assert.Equal({901D}, Slips(47).Select(Function(t) CDec(t("SEQ"))).ToArray())
        Assert.Empty(Slips(47, "SITZM"))
        Assert.Equal(20261130, LastProcessed(47))
        ' The log line holds the SQL of the insert that failed.
        Assert.Contains(LogLines(), Function(l) l.Contains(",H1114YS,ERR,INSERT INTO SITZM ("))
    End Sub

End Class
