Imports Oracle.DataAccess.Client

''' <summary>システムテーブル（SYSTM）: one row per company.</summary>
Public Class clsSYSTM

    ''' <summary>
    ''' Holds the company key that the caller sets, plus the three values that fncシステム_get copies
    ''' from the single matching SYSTM row.
    ''' </summary>
    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer                '期首
        Public mintSIME As Integer                  '締日
        Public mintSIDENGYO As Integer              '仕入伝票行数
    End Structure

    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mcnnMate As OracleConnection
    Public mudtSYSTM(0) As udtSYSTM

    Public Sub subシステム_Clear_All()
        ' ReDim of a one-element array leaves a fresh, zeroed element at index 0. mintKAISYA must
        ' therefore be set again before fncシステム_get is called.
        ReDim mudtSYSTM(0)
    End Sub

    ''' <summary>Reads the row of mudtSYSTM(0).mintKAISYA; True when the row is found.</summary>
    Public Function fncシステム_get() As Boolean
        Dim cmd As New OracleCommand("SELECT HAJIME, SIME, SIDENGYO FROM SYSTM WHERE KAISYA = :KAISYA", mcnnMate)
        cmd.Parameters.Add(New OracleParameter("KAISYA", mudtSYSTM(0).mintKAISYA))
        Try
            ' Only the first row is read. The Using block disposes the reader on the early False
            ' return as well.
            Using rdr As OracleDataReader = cmd.ExecuteReader()
                If rdr.Read() = False Then
                    Return False
                End If
                mudtSYSTM(0).mintHAJIME = CInt(rdr("HAJIME"))
                mudtSYSTM(0).mintSIME = CInt(rdr("SIME"))
                mudtSYSTM(0).mintSIDENGYO = CInt(rdr("SIDENGYO"))
            End Using
            Return True
        Catch ex As Exception
            ' Any failure logs the SQL text under the program ID and returns False. That is the
            ' same result as a missing row, so callers cannot tell the two apart.
            Call mobjcommDB.psbログ出力ERR(gstrPGMID, cmd.CommandText)
            Return False
        End Try
    End Function

End Class
