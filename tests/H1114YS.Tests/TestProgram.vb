Imports System.Reflection
Imports System.Text
Imports System.Xml.Serialization
Imports Npgsql
Imports Oracle.DataAccess.Client
Imports H1114YS
Imports Frmプリント範囲

''' <summary>
''' Runs H1114YS in this process as its start does, on the database that .ci/run creates. The
''' program folder is this output folder (the runner is copied here): INI\ and LOG\ are read here.
''' </summary>
Friend Module TestProgram

    Friend ReadOnly ProgramFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Friend ReadOnly Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Private ReadOnly SettingsFile As String = Path.Combine(ProgramFolder, "INI", "初期設定.xml")
    Private ReadOnly SettingsSerializer As New XmlSerializer(GetType(clsCommDB.Xml初期設定Data))
    Friend ReadOnly DefinitionFile As String = Path.Combine(ProgramFolder, "INI", "H1114YS_委託売上仕入.xml")
    Friend ReadOnly LogFile As String = Path.Combine(ProgramFolder, "LOG", "H1114YS.log")

    Friend Function ReadSettings() As clsCommDB.Xml初期設定Data
        Using reader As New StreamReader(SettingsFile, Shift_JIS)
            Return CType(SettingsSerializer.Deserialize(reader), clsCommDB.Xml初期設定Data)
        End Using
    End Function

    Friend Sub WriteSettings(settings As clsCommDB.Xml初期設定Data)
        Using writer As New StreamWriter(SettingsFile, False, Shift_JIS)
            SettingsSerializer.Serialize(writer, settings)
        End Using
    End Sub

    ''' <summary>SQL on the program's database; values as @p0, @p1, ….</summary>
    Friend Function Sql(text As String, ParamArray values() As Object) As DataTable
        Using cnn As New NpgsqlConnection(ReadSettings().Xmlオラクル)
            cnn.Open()
            Using cmd As New NpgsqlCommand(text, cnn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                Dim table As New DataTable
                Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                    table.Load(reader)
                End Using
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A company of the test's own: its rows removed, then the SYSTM row (SIDENGYO lines a slip),
    ''' the SNAME rows (last processed date, counters) and the settings file pointing at it.
    ''' </summary>
    Friend Sub NewCompany(kaisya As Integer, lastDate As Integer, Optional sidengyo As Integer = 0, Optional tanto As String = "00001")
        For Each table As String In {"URTZM", "SIIRE", "SYOHN", "SITZT", "SITZM", "SNAME", "SYSTM", "BUMON"}
            Sql("DELETE FROM " & table & " WHERE KAISYA = @p0", kaisya)
        Next
        Sql("INSERT INTO SYSTM VALUES (@p0, 4, 31, @p1)", kaisya, sidengyo)
        Sql("INSERT INTO SNAME VALUES (@p0, 999, 144, 0), (@p0, 999, 434, @p1), (@p0, 999, 999, 0), (@p0, 999, 888, 0)", kaisya, lastDate)
        Dim settings As clsCommDB.Xml初期設定Data = ReadSettings()
        settings.Xml会社 = CStr(kaisya)
        settings.Xml担当者 = tanto
        WriteSettings(settings)
    End Sub

    ''' <summary>A live consignment sale (ITAK 1) of store 1; amounts as given, others 0.</summary>
    Friend Sub Sale(kaisya As Integer, siire As Integer, sDate As Integer, jan As Long, kubn As Integer, kosu As Decimal,
                    dkin As Decimal, dkins As Decimal, Optional tenpo As Integer = 1, Optional itak As Integer = 1)
        Sql("INSERT INTO URTZM (KAISYA, TENPO, SIIRE, S_DATE, JAN, KUBN, ITAK, KOSU, DKIN, DKINS, DKEI, DKEIS, UKIN, UKINS, UKEI, UKEIS, TAXNO, TAXRATE) " &
            "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p7 * @p8, @p7 * @p9, @p8 * 2, @p9 * 2, @p7 * @p8 * 2, @p7 * @p9 * 2, 1, 10)",
            kaisya, tenpo, siire, sDate, jan, kubn, itak, kosu, dkin, dkins)
    End Sub

    ''' <summary>The day offset days from today, as yyyyMMdd.</summary>
    Friend Function DaysFromToday(offset As Integer) As Integer
        Return CInt(Format(Today.AddDays(offset), "yyyyMMdd"))
    End Function

    ''' <summary>An automatic run before noon steps its To date back one day.</summary>
    Friend Function AutomaticTo(dateTo As Integer) As Integer
        Dim datTo As Date = Date.ParseExact(CStr(dateTo), "yyyyMMdd", Nothing)
        Return CInt(Format(If(Now.Hour < 12, datTo.AddDays(-1), datTo), "yyyyMMdd"))
    End Function

    Friend Function LastProcessed(kaisya As Integer) As Integer
        Return CInt(Sql("SELECT VALUE1 FROM SNAME WHERE KAISYA = @p0 AND MAIN = 999 AND SUB = 434", kaisya).Rows(0)(0))
    End Function

    ''' <summary>Rows of SITZT (by slip) or SITZM (by slip and line) of a company.</summary>
    Friend Function Slips(kaisya As Integer, Optional table As String = "SITZT") As DataRow()
        Dim order As String = If(table = "SITZM", "SEQ, LINE", "SEQ")
        Return Sql("SELECT * FROM " & table & " WHERE KAISYA = @p0 ORDER BY " & order, kaisya).Rows.Cast(Of DataRow)().ToArray()
    End Function

    Friend Function LogLines() As String()
        Return If(File.Exists(LogFile), File.ReadAllLines(LogFile, Shift_JIS), New String() {})
    End Function

    Friend Delegate Sub DefinitionEdit(ByRef definition As mFrmH1114YS.XmlData)

    ''' <summary>
    ''' The screen definition as the program writes it at its first start, then changed by edit.
    ''' The caller deletes the file when done.
    ''' </summary>
    Friend Sub EditDefinition(edit As DefinitionEdit)
        Dim serializer As New XmlSerializer(GetType(mFrmH1114YS.XmlData))
        Dim definition As mFrmH1114YS.XmlData
        File.Delete(DefinitionFile)
        RunProgram("", Sub(dlg) Press(dlg, 1))
        Using reader As New StreamReader(DefinitionFile, Shift_JIS)
            definition = CType(serializer.Deserialize(reader), mFrmH1114YS.XmlData)
        End Using
        edit(definition)
        Using writer As New StreamWriter(DefinitionFile, False, Shift_JIS)
            serializer.Serialize(writer, definition)
        End Using
    End Sub

    ''' <summary>What a run left: the message boxes it showed and the dialog it used.</summary>
    Friend Class ProgramRun
        Friend ReadOnly Messages As New List(Of String)
        Friend Dialog As Frmプリント範囲.Frmプリント範囲
    End Class

    ''' <summary>
    ''' Starts the program's form, with strCommand standing for its command line (the
    ''' runner's own command line is replaced once Load has read it). Each step runs on a timer tick
    ''' once the dialog is shown; a message box is read and closed before the next step.
    ''' </summary>
    Friend Function RunProgram(strCommand As String, ParamArray steps() As Action(Of Frmプリント範囲.Frmプリント範囲)) As ProgramRun
        Return Start(strCommand, Nothing, steps)
    End Function

    ''' <summary>A calling program: its own common object and open connection, automatic run.</summary>
    Friend Function RunFromCaller(cnn As OracleConnection) As ProgramRun
        Return Start("", Sub(frm)
                             frm.PobjCommDB = New clsCommDB.mclsCommDB
                             frm.PcnnMate = cnn
                             frm.PblnAutoRun = True
                         End Sub, {})
    End Function

    Private Function Start(strCommand As String, caller As Action(Of mFrmH1114YS), steps() As Action(Of Frmプリント範囲.Frmプリント範囲)) As ProgramRun
        Dim run As New ProgramRun
        Call NewGlobals()
        run.Dialog = gFrmプリント範囲
        Dim frm As New mFrmH1114YS
        If caller IsNot Nothing Then caller(frm)
        AddHandler frm.Load, Sub()
                                 Dim fields() As String = Split(strCommand, ",")
                                 For i As Integer = 1 To 5
                                     gudtCommandData(i).mstrConnand = If(i <= fields.Length, fields(i - 1), Nothing)
                                 Next
                             End Sub
        Call Drive(run, frm, steps)
        Return run
    End Function

    ''' <summary>The form sets its globals to Nothing when it closes; a new run creates them anew.</summary>
    Private Sub NewGlobals()
        gobjCommDB = New clsCommDB.mclsCommDB
        gobjSystm = New clsSYSTM
        gobjSname = New clsSNAME
        gobjBumon = New clsBUMON
        gobjSyohn = New clsSYOHN
        gobjSSyohn = New clsSSYOHN
        gobjKMF = New clsKMF
        gobjURTZ = New clsURTZ
        gobjSITZ = New clsSITZ
        gFrmMs_Get = New FrmMs_Get
        gFrm買掛売掛明細 = New Frm買掛売掛明細.Frm買掛売掛明細
        gFrmプリント範囲 = New Frmプリント範囲.Frmプリント範囲
        mcnnMate = New OracleConnection
        gblnAutoRun = False
        gdtbMain = New DataTable
        gdtbSiire = New DataTable
    End Sub

    ''' <summary>Shows the form modally (its loop ends when the form closes) and drives it.</summary>
    Private Sub Drive(run As ProgramRun, frm As Form, steps() As Action(Of Frmプリント範囲.Frmプリント範囲))
        Dim pending As New Queue(Of Action(Of Frmプリント範囲.Frmプリント範囲))(steps)
        Dim failure As Exception = Nothing
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(sender, e)
                                                                    If failure Is Nothing Then failure = e.Exception
                                                                End Sub
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                If box IsNot Nothing Then
                    run.Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    box.Close()
                ElseIf watch.Elapsed.TotalSeconds > 60 Then
                    failure = If(failure, New TimeoutException("the program did not end"))
                    run.Dialog.Close()
                    frm.Close()
                ElseIf pending.Count > 0 AndAlso run.Dialog.Visible Then
                    ' Posted, not run here: a tick does not come again while one runs, and a step may
                    ' open a modal window that the next tick answers.
                    Dim stepNow As Action(Of Frmプリント範囲.Frmプリント範囲) = pending.Dequeue()
                    run.Dialog.BeginInvoke(New Action(Sub()
                                                          Try
                                                              stepNow(run.Dialog)
                                                          Catch ex As Exception
                                                              failure = If(failure, ex)
                                                          End Try
                                                      End Sub))
                End If
            End Sub
        AddHandler Application.ThreadException, onError
        timer.Start()
        Try
            frm.ShowDialog()
        Finally
            timer.Dispose()
            RemoveHandler Application.ThreadException, onError
        End Try
        If failure IsNot Nothing Then
            Throw New Exception("run failed: " & failure.Message, failure)
        End If
    End Sub

    ''' <summary>Presses key n as a click on the function panel does (13–24: Shift+F1–F12).</summary>
    Friend Sub Press(dlg As Frmプリント範囲.Frmプリント範囲, n As Integer)
        dlg.CntFP.Controls.OfType(Of Button)().First(Function(b) CInt(b.Tag) = n).PerformClick()
    End Sub

    ''' <summary>The text the dialog shows for label, header or message line.</summary>
    Friend Function Shown(container As Control) As String()
        Return container.Controls.OfType(Of Label)().Where(Function(l) l.Visible).Select(Function(l) l.Text).ToArray()
    End Function

End Module
