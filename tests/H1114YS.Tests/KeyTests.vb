Imports Oracle.DataAccess.Client
Imports H1114YS

''' <summary>
''' Each test creates a company, then calls RunProgram with an empty argument string and a series of
''' actions on the dialog, and ends the run by pressing F1. Press(dlg, 13) is Shift+F1 and
''' Press(dlg, 17) is Shift+F5, so 12 is added for the Shift row.
''' </summary>
Public Class KeyTests

    ''' <summary>
    ''' Single throws unless CntFP holds exactly one Label, so a second label or a missing one also
    ''' fails the test.
    ''' </summary>
    Private Shared Function MessageLine(dlg As Frmプリント範囲.Frmプリント範囲) As String
        Return dlg.CntFP.Controls.OfType(Of Label)().Single().Text
    End Function

    Private Shared Function ProgressBar(dlg As Frmプリント範囲.Frmプリント範囲) As ProgressBar
        Return dlg.CntFP.Controls.OfType(Of ProgressBar)().Single()
    End Function

    <Fact>
    Public Sub F1ClosesEverythingWritesTheSettingsBackAndClosesTheProgramsOwnConnection()
        NewCompany(51, 20261130, tanto:="1")
        Dim settings As clsCommDB.Xml初期設定Data = ReadSettings()
        settings.Xml担当Level = "3"
        settings.XmlCSV_WRITE_PATHLast = "C:\CSV\last.csv"
        WriteSettings(settings)
        Dim connection As OracleConnection = Nothing
        Dim run As ProgramRun = RunProgram("", Sub(dlg)
                                                   ' Captured while the program runs, so the assertion
                                                   ' afterwards checks the very connection object the
                                                   ' program used.
                                                   connection = gobjCommDB.mcnnMate
                                                   Press(dlg, 1)
                                               End Sub)

        Assert.False(run.Dialog.Visible)
        Assert.Equal(ConnectionState.Closed, connection.State)
        settings = ReadSettings()
        Assert.Equal({"00001", "3", "C:\CSV\last.csv"}, {settings.Xml担当者, settings.Xml担当Level, settings.XmlCSV_WRITE_PATHLast})
    End Sub

    <Fact>
    Public Sub F3ClearsTheProgressBarAndTheMessageLine()
        NewCompany(52, 20261130)
        Dim before As String = Nothing, after As String = Nothing
        Dim bar() As Integer = Nothing
        RunProgram("", Sub(dlg)
                           before = MessageLine(dlg)
                           ' Gives the progress values 10 and 5 and redraws them, so there is
                           ' something for F3 to reset to Maximum 0 and Value 0.
                           dlg.CntFP.mcntFPintPbar(0) = 10
                           dlg.CntFP.mcntFPintPbar(1) = 5
                           dlg.CntFP.cntsubFP_Disp(6)
                           Press(dlg, 3)
                           after = MessageLine(dlg)
                           bar = {ProgressBar(dlg).Maximum, ProgressBar(dlg).Value}
                       End Sub,
                       Sub(dlg) Press(dlg, 1))

        ' StartsWith is used because the guidance carries the store range after it, as the F12
        ' test shows in full.
        Assert.StartsWith("店舗を設定してください。", before)
        Assert.Equal("", after)
        Assert.Equal({0, 0}, bar)
    End Sub

    <Fact>
    Public Sub ShiftF1AsksForTheOperatorShowsItAndF1SavesIt()
        NewCompany(53, 20261130, tanto:="00001")
        Dim operatorShown As Long
        Dim header() As String = Nothing
        RunProgram("", Sub(dlg) Press(dlg, 13),
                       Sub(dlg)
                           ' The operator box is found as the only open form whose type is exactly
                           ' Form, not a subclass.
                           Dim box As Form = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType() Is GetType(Form))
                           box.Controls.OfType(Of TextBox)().Single().Text = "42"
                           CType(box.AcceptButton, Button).PerformClick()
                       End Sub,
                       Sub(dlg)
                           operatorShown = dlg.glngIni担当者
                           header = Shown(dlg.CntHP)
                           Press(dlg, 1)
                       End Sub)

        ' 42 is typed in, held as the number 42, shown as "00042" in the header and saved as
        ' "00042".
        Assert.Equal(42, operatorShown)
        Assert.Contains("00042", header)
        Assert.Equal("00042", ReadSettings().Xml担当者)
    End Sub

    <Fact>
    Public Sub ShiftF5ShowsAndChangesThePrinterOfTheScreenDefinitionOnlyOnRegistration()
        NewCompany(54, 20261130)
        Dim printerShown As String = Nothing
        Dim header() As String = Nothing
        Try
            ' Deleted beforehand so the printer box starts empty, and deleted again in Finally so
            ' later tests do not see PRN-A.
            File.Delete(DefinitionFile)
            RunProgram("", Sub(dlg) Press(dlg, 17),
                           Sub(dlg)
                               Dim settingsForm As FrmHACYU_設定 = Application.OpenForms.OfType(Of FrmHACYU_設定)().Single()
                               printerShown = settingsForm.Controls.OfType(Of TextBox)().Single().Text
                               settingsForm.Controls.OfType(Of TextBox)().Single().Text = "PRN-A"
                               settingsForm.Controls.OfType(Of Button)().Single().PerformClick()
                           End Sub,
                           Sub(dlg) Press(dlg, 17),
                           Sub(dlg)
                               Dim settingsForm As FrmHACYU_設定 = Application.OpenForms.OfType(Of FrmHACYU_設定)().Single()
                               settingsForm.Controls.OfType(Of TextBox)().Single().Text = "PRN-B"
                               ' Closing the form without its Button drops PRN-B, so the next run
                               ' must still show PRN-A as the last non-empty header text.
                               settingsForm.Close()
                           End Sub,
                           Sub(dlg) Press(dlg, 1))
            RunProgram("", Sub(dlg)
                               header = Shown(dlg.CntHP)
                               Press(dlg, 1)
                           End Sub)
        Finally
            File.Delete(DefinitionFile)
        End Try

        Assert.Equal("", printerShown)
        Assert.Equal("PRN-A", header.Last(Function(t) t <> ""))
    End Sub

    <Fact>
    Public Sub F12WithAnEmptyOrInvalidFieldShowsItsGuidanceFocusesItAndRunsNothing()
        NewCompany(55, 20261130)
        Sale(55, 100, 20261201, 4901, 1, 1, 100, 110)
        Dim messages As New List(Of String)
        Dim focused As New List(Of Boolean)
        Dim run As ProgramRun = RunProgram("",
            Sub(dlg)
                ' Focus is put elsewhere first, so that Focused afterwards shows F12 itself moved
                ' it.
                dlg.txt仕入先From.Focus()
                dlg.txt店舗From.Text = ""
                Press(dlg, 12)
                messages.Add(MessageLine(dlg))
                focused.Add(dlg.txt店舗From.Focused)
                ' "0" is inside the store range 0–99999, so the second F12 stops at the impossible
                ' date 2026/13/45 instead.
                dlg.txt店舗From.Text = "0"
                dlg.txt日付To.Text = "2026/13/45"
                Press(dlg, 12)
                messages.Add(MessageLine(dlg))
                focused.Add(dlg.txt日付To.Focused)
            End Sub,
            Sub(dlg) Press(dlg, 1))

        Assert.Equal({"店舗を設定してください。　０－９９９９９", "対象日付を設定してください。"}, messages)
        Assert.Equal({True, True}, focused)
        ' Nothing ran: there are no messages and no slips, and the last processed date stays
        ' 20261130.
        Assert.Empty(run.Messages)
        Assert.Empty(Slips(55))
        Assert.Equal(20261130, LastProcessed(55))
    End Sub

End Class
