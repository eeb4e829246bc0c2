Imports Oracle.DataAccess.Client

''' <summary>
''' Drives whole runs of the program against a company that each test creates. It then checks the
''' slips written to SITZT, the last processed date in SNAME, and what the run reports. Runs go
''' through the interactive dialog, a separate process given a command line, and a calling program's
''' own connection. Each run is expected to leave exactly one slip from its sales.
''' </summary>
Public Class RunTests

    <Fact>
    Public Sub F12CreatesTheSlipsOfTheEnteredRangesAndReportsTheLineCountOrNoData()
        NewCompany(31, 20261130)
        Sql("INSERT INTO SIIRE VALUES (31, 100, 0, 0, 0)")
        Sale(31, 100, 20261202, 4901, 1, 2, 100, 110)
        Sale(31, 100, 20261202, 4901, 1, 3, 100, 110)
        Sale(31, 100, 20261203, 4902, 1, 1, 100, 110)
        Dim run As ProgramRun = RunProgram("",
            Sub(dlg)
                dlg.txt日付To.Text = "2026/12/02"
                dlg.txt仕入先From.Text = "200"
                ' Supplier 100 lies below the From value of 200, so nothing is selected and only
                ' the no-data message appears.
                Press(dlg, 12)
            End Sub,
            Sub(dlg)
                dlg.txt仕入先From.Text = "0"
                Press(dlg, 12)
            End Sub,
            Sub(dlg) Press(dlg, 1))

        Assert.Equal({"委託売上仕入処理のデーターはありませんでした。 ,処理日付 : 2026/12/02",
                      "委託売上仕入処理の仕入出力しました。" & vbCrLf & vbCrLf & "処理日付 : 2026/12/02" & vbCrLf & "　明細数 : 1" & vbCrLf}, run.Messages)
        Dim slip As DataRow = Slips(31).Single()
        ' The two 12/02 sales of JAN 4901 make one line: 2 + 3 = 5 pieces and 200 + 300 = 500. The
        ' 12/03 sale lies past the To date and is left out.
        Assert.Equal({20261202D, 5D, 500D, 2D}, {slip("S_DATE"), slip("TKOSU"), slip("TDKEI"), slip("ITAK")})
        Assert.Equal(20261202, LastProcessed(31))
    End Sub

    <Fact>
    Public Sub AutomaticRunFromTheCommandLineWritesTheSlipsLogsAndEndsByItself()
        NewCompany(32, 20261130)
        Sale(32, 100, 20261203, 4901, 1, 2, 100, 110)
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(ProgramFolder, "H1114YS.exe") & """ 7,20261205,1,1,1") With {
            .UseShellExecute = False, .WorkingDirectory = ProgramFolder}
        Using program As Process = Process.Start(start)
            Assert.True(program.WaitForExit(60000))
            Assert.Equal(0, program.ExitCode)
        End Using

        ' Before noon the automatic To date steps back one day to 20261204; after noon it stays
        ' 20261205. The 12/03 sale falls in range either way.
        Dim dateTo As Integer = AutomaticTo(20261205)
        Assert.Equal(20261203D, Slips(32).Single()("S_DATE"))
        Assert.Equal(dateTo, LastProcessed(32))
        Assert.EndsWith(",H1114YS,委託売上仕入処理の仕入出力しました。 ,処理日付 : " & dateTo & " ,明細数 : 1", LogLines().Last())
        Assert.Equal("00007", ReadSettings().Xml担当者)
    End Sub

    <Fact>
    Public Sub CallingProgramGetsTheRunOnItsOwnConnectionWhichStaysOpen()
        NewCompany(33, DaysFromToday(-10))
        Sale(33, 100, DaysFromToday(-5), 4901, 1, 2, 100, 110)
        Dim cnn As New OracleConnection With {.ConnectionString = ReadSettings().Xmlオラクル}
        cnn.Open()
        Dim run As ProgramRun = RunFromCaller(cnn)

        Assert.Empty(run.Messages)
        Assert.Equal(ConnectionState.Open, cnn.State)
        cnn.Close()
        Assert.Equal(CDec(DaysFromToday(-5)), Slips(33).Single()("S_DATE"))
        Assert.Equal(AutomaticTo(DaysFromToday(0)), LastProcessed(33))
    End Sub

End Class
