Imports System.Reflection
Imports Oracle.DataAccess.Client

''' <summary>
''' 仕入伝票（SITZT ヘッダー・SITZM 明細）の書込み. The caller fills mudtKey, mudtT and
''' mudtM(1..mintM_udt_Max); FncSITZ_Insert_NonCmmit writes one slip inside mtrnOracle and leaves
''' the commit to the caller. Each column is named after its field without the type prefix
''' (decKOSU → KOSU).
''' </summary>
Public Class clsSITZ

    ''' <summary>伝票キー: on the header and on every line.</summary>
    Public Structure udtSITZKey
        ''' <summary>
        ''' subInsert adds these key fields before each row's own fields, so every INSERT lists the
        ''' key columns first.
        ''' </summary>
        Public intKAISYA As Integer
        Public intS_DATE As Integer
        Public intTENPO As Integer
        Public intKUBN As Integer
        Public intSIIRE As Integer
        Public intSEQ As Integer
        Public intDDATE As Integer
        Public intDENP As Integer
        Public intCYOUAI As Integer
    End Structure

    ''' <summary>ヘッダー（SITZT）</summary>
    Public Structure udtSITZT
        ''' <summary>
        ''' A column is the field name minus its three-letter type prefix, upper-cased: intITAK
        ''' becomes ITAK and decSZEI_TAISYO_D becomes SZEI_TAISYO_D.
        ''' </summary>
        Public intITAK As Integer
        Public intGYO As Integer
        Public lngTANTO As Long
        Public decTKOSU As Decimal
        Public decTDKEI As Decimal
        Public decTDKEIS As Decimal
        Public decTDKEIN As Decimal
        Public decTUKEI As Decimal
        Public decTUKEIS As Decimal
        Public decTUKEIN As Decimal
        Public decSZEI_TAISYO_D As Decimal
        Public decSZEI_TAISYO_U As Decimal
        Public decUZEI_TAISYO_D As Decimal
        Public decUZEI_TAISYO_U As Decimal
        Public decHZEI_TAISYO_D As Decimal
        Public decHZEI_TAISYO_U As Decimal
        Public decNEBIKI As Decimal
        Public decTAXKIN As Decimal
        Public decSKEI As Decimal
        Public lngTEGATA As Long
        Public intTEDATE As Integer
        Public decTESURYO As Decimal
        Public lngZAN As Long
        Public strMEMO As String
        Public intDENPR As Integer
        Public decTKKEI As Decimal
        Public decTKKEIS As Decimal
        Public decTKKEIN As Decimal
        Public decTPKEIN As Decimal
        Public decSZEI_TAISYO_K As Decimal
        Public decTAXKKIN As Decimal
        Public intEXCODE As Integer
        Public intEXDATE As Integer
        Public decEXRATE As Decimal
        Public intNDATE As Integer
        Public intODATE As Integer
    End Structure

    ''' <summary>明細（SITZM）</summary>
    Public Structure udtSITZM
        Public intITAK As Integer
        Public intERR As Integer
        Public intMKUBN As Integer
        Public intBGYO As Integer
        Public intLine As Integer
        Public lngTANTO As Long
        Public intMAKER As Integer
        Public intBUMON As Integer
        Public lngJAN As Long
        Public intTOKUBAI As Integer
        Public intHAHOU As Integer
        Public intTAXKUBN As Integer
        Public decKOSU As Decimal
        Public decDKIN As Decimal
        Public decDKINS As Decimal
        Public decDKINN As Decimal
        Public decUKIN As Decimal
        Public decUKINS As Decimal
        Public decUKINN As Decimal
        Public decDKEI As Decimal
        Public decDKEIS As Decimal
        Public decDKEIN As Decimal
        Public decUKEI As Decimal
        Public decUKEIS As Decimal
        Public decUKEIN As Decimal
        Public intZKOSIN As Integer
        Public strHINBAN As String
        Public intCOLONO As Integer
        Public intSIZENO As Integer
        Public intKISETU As Integer
        Public strCOLONAME As String
        Public strSIZENAME As String
        Public decKKEI As Decimal
        Public decKKEIS As Decimal
        Public decKKEIN As Decimal
        Public decPKEIN As Decimal
        Public intNDATE As Integer
        Public intHSDate As Integer
        Public intHDenp As Integer
        Public intHGyo As Integer
        Public intMGyo As Integer
        Public intSIZEPAT As Integer
        Public intNFLAG As Integer
        Public intTAXNO As Integer
        Public decTAXRATE As Decimal
        Public intTAXNO_D As Integer
        Public decTAXRATE_D As Decimal
    End Structure

    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' The caller must begin this transaction on mcnnMate before inserting, since subExec puts it
    ''' on every command.
    ''' </summary>
    Public mtrnOracle As OracleTransaction

    Public mintKaisya As Integer
    Public mstrPGMID As String
    Public mlngTANTO As Long
    Public mintTNMTNO As Integer                    '端末番号
    ''' <summary>
    ''' Written only on the header, as the extra column MONITERSEQ.
    ''' </summary>
    Public mintMoniterSEQ As Integer

    Public mudtKey As udtSITZKey
    Public mudtT As udtSITZT
    ''' <summary>
    ''' FncSITZ_Insert_NonCmmit writes only mudtM; mudtMB and mudtMD are cleared by Sub初期設定 but
    ''' never inserted.
    ''' </summary>
    Public mudtM() As udtSITZM                      '明細（1〜mintM_udt_Max）
    Public mudtMB() As udtSITZM
    Public mudtMD() As udtSITZM
    Public mintM_udt_Max As Integer
    Public mintMB_udt_Max As Integer
    Public mintMD_udt_Max As Integer

    ''' <summary>Clears the work areas.</summary>
    Public Sub Sub初期設定()
        ' New resets every field to its default. ReDim(0) leaves a single empty element 0, which
        ' the insert loop never reads.
        mudtKey = New udtSITZKey
        mudtT = New udtSITZT
        ReDim mudtM(0)
        ReDim mudtMB(0)
        ReDim mudtMD(0)
        mintM_udt_Max = 0
        mintMB_udt_Max = 0
        mintMD_udt_Max = 0
    End Sub

    ''' <summary>
    ''' Inserts the header and lines 1..mintM_udt_Max of slip intSEQ without commit. On failure the
    ''' transaction is rolled back, the statement is logged and False is returned.
    ''' </summary>
    Public Function FncSITZ_Insert_NonCmmit(ByVal intSEQ As Integer) As Boolean
        Dim cmd As New OracleCommand
        Dim intI As Integer

        ' Stored in the key so that the header and every line carry the same SEQ.
        mudtKey.intSEQ = intSEQ
        Try
            Call subInsert(cmd, "SITZT", mudtT)
            ' These three columns follow the header's field parameters. Lines do not get them,
            ' because subInsert clears the parameters first.
            cmd.Parameters.Add(New OracleParameter("MONITERSEQ", mintMoniterSEQ))
            cmd.Parameters.Add(New OracleParameter("PGMID", mstrPGMID))
            cmd.Parameters.Add(New OracleParameter("TNMTNO", mintTNMTNO))
            Call subExec(cmd)
            ' With mintM_udt_Max 0 only the header is inserted.
            For intI = 1 To mintM_udt_Max
                Call subInsert(cmd, "SITZM", mudtM(intI))
                Call subExec(cmd)
            Next
            Return True
        Catch ex As Exception
            ' Rollback undoes everything in mtrnOracle, including statements the caller ran before
            ' this slip, not just this slip's rows.
            mtrnOracle.Rollback()
            ' The logged text is the full INSERT when subExec has built it, or only the table name
            ' when the failure came earlier in subInsert.
            Call mobjcommDB.psbログ出力ERR(mstrPGMID, cmd.CommandText)
            Return False
        End Try
    End Function

    ''' <summary>Sets up cmd with the key fields and the fields of objData as parameters.</summary>
    Private Sub subInsert(ByVal cmd As OracleCommand, ByVal strTable As String, ByVal objData As Object)
        ' CommandText briefly holds only the table name; subExec wraps it into the INSERT.
        cmd.CommandText = strTable
        cmd.Parameters.Clear()
        For Each objPart As Object In New Object() {mudtKey, objData}
            ' Column names and placeholders both come from this one parameter list, so they stay
            ' paired whatever order GetFields returns.
            For Each fld As FieldInfo In objPart.GetType().GetFields()
                ' GetValue reads from the boxed structure in the array, and each parameter is
                ' named after its field without the prefix.
                cmd.Parameters.Add(New OracleParameter(fld.Name.Substring(3).ToUpper(), fld.GetValue(objPart)))
            Next
        Next
    End Sub

    ''' <summary>Turns cmd into INSERT INTO table (columns) VALUES (:columns) and runs it.</summary>
    Private Sub subExec(ByVal cmd As OracleCommand)
        ' For SITZM this gives "INSERT INTO SITZM (KAISYA, …, ITAK, …) VALUES (:KAISYA, …, :ITAK,
        ' …)", with the values bound by name.
        Dim strCols As String = String.Join(", ", cmd.Parameters.Select(Function(prm) prm.ParameterName))
        Dim strVals As String = String.Join(", ", cmd.Parameters.Select(Function(prm) ":" & prm.ParameterName))
        cmd.CommandText = "INSERT INTO " & cmd.CommandText & " (" & strCols & ") VALUES (" & strVals & ")"
        ' Connection and transaction are set again on each run because the one cmd is reused for
        ' the header and every line.
        cmd.Connection = mcnnMate
        cmd.Transaction = mtrnOracle
        cmd.ExecuteNonQuery()
    End Sub

End Class
