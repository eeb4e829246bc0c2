Imports System.IO
Imports System.Xml.Serialization
Imports Oracle.DataAccess.Client

Namespace clsCommDB

    ''' <summary>
    ''' The common settings file (INI\初期設定.xml under mstrPATH); every field is a String.
    ''' </summary>
    Public Structure Xml初期設定Data
        ''' <summary>
        ''' XmlSerializer uses the field names as element names, so renaming a field changes which
        ''' element of 初期設定.xml it reads and writes.
        ''' </summary>
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        ''' <summary>
        ''' The print-range form reads this through CLng when the command line gives no operator, so
        ''' it must hold digits.
        ''' </summary>
        Public Xml担当者 As String
        Public Xml複数起動 As String
        Public Xmlオラクル As String                 'DB接続文字列
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String                 'ログフォルダ（相対ならmstrPATHの下）
        Public XmlLOG As String                      'ログファイル名
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
    End Structure

    ''' <summary>
    ''' Common start and end, the DB connection, messages, log lines and the slip counters.
    ''' </summary>
    Public Class mclsCommDB

        ''' <summary>
        ''' Every path is built from this folder; mstr初期設定_File starts with a backslash and is
        ''' joined to it by plain concatenation.
        ''' </summary>
        Public mstrPATH As String                                   'プログラムフォルダ
        Public Xml初期設定 As Xml初期設定Data
        ''' <summary>
        ''' Created with the object but only opened by pfcDBOpen, which takes its string from the
        ''' settings, so pfc共通開始 has to succeed first.
        ''' </summary>
        Public mcnnMate As New OracleConnection
        Public mintSYSDATE As Integer                               'yyyyMMdd
        Public mintSYSDATE_Time As Integer                          'HHmmss
        Public mstrMsg_1 As String
        Public mbln起動終了No_Log As Boolean = True                 'False: 開始・終了をログ出力
        Public mintSirtzSEQ_999 As Integer                          '仕入伝票SEQ
        Public mintSirtzSEQ_888 As Integer                          'モニターSEQ

        Private mstr初期設定_File As String = "\INI\初期設定.xml"
        Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Private serializer As XmlSerializer = New XmlSerializer(GetType(Xml初期設定Data))

        ''' <summary>Reads the settings file; False when it cannot be read.</summary>
        Public Function pfc共通開始(ByVal intMode As Integer) As Boolean
            ' Any read or parse failure returns False and leaves Xml初期設定 as it was.
            Try
                Using objStreamReader As New StreamReader(mstrPATH & mstr初期設定_File, Shift_JIS)
                    Xml初期設定 = CType(serializer.Deserialize(objStreamReader), Xml初期設定Data)
                End Using
            Catch ex As Exception
                Return False
            End Try
            ' The start line is logged only after the settings load, because the log folder and
            ' file name come from them.
            If mbln起動終了No_Log = False Then
                Call psbログ出力(gstrPGMID & ",開始")
            End If
            Return True
        End Function

        ''' <summary>Writes the settings back to the settings file.</summary>
        Public Sub psb共通終了()
            If mbln起動終了No_Log = False Then
                Call psbログ出力(gstrPGMID & ",終了")
            End If
            ' The whole structure is written back, so settings changed in memory while the program
            ' ran are kept. There is no Try here, so a write error reaches the caller.
            Using objStreamWriter As New StreamWriter(mstrPATH & mstr初期設定_File, False, Shift_JIS)
                serializer.Serialize(objStreamWriter, Xml初期設定)
            End Using
        End Sub

        Public Function pfcDBOpen() As Boolean
            Try
                mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub pfcGetSysdate()
            Dim datNow As Date = Now
            ' Date and time come from one Now, so they agree. CInt drops leading zeros: 09:05:03
            ' becomes 90503.
            mintSYSDATE = CInt(Format(datNow, "yyyyMMdd"))
            mintSYSDATE_Time = CInt(Format(datNow, "HHmmss"))
        End Sub

        ''' <summary>Reads the message master rows intFrom..intTo; the first goes to mstrMsg_1.</summary>
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            Dim cmd As New OracleCommand("SELECT MSG FROM MSGM WHERE CD BETWEEN :CD_S AND :CD_E ORDER BY CD", mcnnMate)
            cmd.Parameters.Add(New OracleParameter("CD_S", intFrom))
            cmd.Parameters.Add(New OracleParameter("CD_E", intTo))
            ' ExecuteScalar returns the first row only, so just the lowest CD in the range is
            ' kept; an empty range returns False.
            Dim objMsg As Object = fncSQL_Value(cmd)
            If objMsg Is Nothing Then
                Return False
            End If
            mstrMsg_1 = CStr(objMsg)
            Return True
        End Function

        ''' <summary>
        ''' The first value of the first row; Nothing when there is none, or when the query fails
        ''' (the SQL is logged then).
        ''' </summary>
        Friend Function fncSQL_Value(ByVal cmd As OracleCommand) As Object
            Try
                Dim objValue As Object = cmd.ExecuteScalar()
                ' DBNull becomes Nothing, so callers such as clsBUMON.fnc部門_get test Is Nothing
                ' both for no row and for a null column.
                Return If(IsDBNull(objValue), Nothing, objValue)
            Catch ex As Exception
                Call psbログ出力ERR(gstrPGMID, cmd.CommandText)
                Return Nothing
            End Try
        End Function

        ''' <summary>Appends a dated line to the log file in the settings' log folder.</summary>
        Public Sub psbログ出力(ByVal strMsg As String)
            Dim strFolder As String = Xml初期設定.XmlLOG_PATH
            ' A relative log folder is taken under mstrPATH. CreateDirectory makes it when missing
            ' and does nothing when it exists.
            If Not Path.IsPathRooted(strFolder) Then
                strFolder = Path.Combine(mstrPATH, strFolder)
            End If
            Directory.CreateDirectory(strFolder)
            ' Each line is "yyyy/MM/dd HH:mm:ss,message" plus CRLF, appended in Shift_JIS.
            File.AppendAllText(Path.Combine(strFolder, Xml初期設定.XmlLOG), Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strMsg & vbCrLf, Shift_JIS)
        End Sub

        Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String)
            Call psbログ出力(strPGMID & ",ERR," & strSQL)
        End Sub

        ''' <summary>Next slip SEQ: SNAME MAIN 999, SUB 999 is incremented, then read.</summary>
        Public Function pfcGetSirtzSEQ_999() As Boolean
            ' Passes the field ByRef, so on success mintSirtzSEQ_999 holds the new counter value.
            Return fncSNAME_Count(999, mintSirtzSEQ_999)
        End Function

        ''' <summary>Next monitor SEQ: SNAME MAIN 999, SUB 888 is incremented, then read.</summary>
        Public Function pfcGetSirtzSEQ_888() As Boolean
            Return fncSNAME_Count(888, mintSirtzSEQ_888)
        End Function

        Private Function fncSNAME_Count(ByVal lngSUB As Long, ByRef intSEQ As Integer) As Boolean
            ' The counter is raised first and then read, so the number returned is the incremented
            ' one.
            Dim cmd As New OracleCommand("UPDATE SNAME SET VALUE1 = VALUE1 + 1 WHERE KAISYA = :KAISYA AND MAIN = 999 AND SUB = :SUB", mcnnMate)
            cmd.Parameters.Add(New OracleParameter("KAISYA", CInt(Xml初期設定.Xml会社)))
            cmd.Parameters.Add(New OracleParameter("SUB", lngSUB))
            Try
                cmd.ExecuteNonQuery()
                ' Only the text changes; the KAISYA and SUB parameters stay bound by name. On
                ' failure the logged text is whichever statement was current.
                cmd.CommandText = "SELECT VALUE1 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = 999 AND SUB = :SUB"
                intSEQ = CInt(cmd.ExecuteScalar())
                Return True
            Catch ex As Exception
                Call psbログ出力ERR(gstrPGMID, cmd.CommandText)
                Return False
            End Try
        End Function

    End Class

End Namespace
