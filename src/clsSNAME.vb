Imports Oracle.DataAccess.Client

''' <summary>その他名テーブル（SNAME）: one row by company, MAIN and SUB.</summary>
Public Class clsSNAME

    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
    End Structure

    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mcnnMate As OracleConnection
    Public mudtSNAME(0) As udtSNAME

    ''' <summary>Reads VALUE1 of the row keyed by mudtSNAME(0); True when the row is found.</summary>
    Public Function fncその他名_get() As Boolean
        Dim cmd As New OracleCommand("SELECT VALUE1 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB", mcnnMate)
        With mudtSNAME(0)
            cmd.Parameters.Add(New OracleParameter("KAISYA", .mintKAISYA))
            cmd.Parameters.Add(New OracleParameter("MAIN", .mintMAIN))
            cmd.Parameters.Add(New OracleParameter("SUB", .mlngSUB))
        End With
        Dim objValue As Object = mobjcommDB.fncSQL_Value(cmd)
        If objValue Is Nothing Then
            Return False
        End If
        mudtSNAME(0).mdecVALUE1 = CDec(objValue)
        Return True
    End Function

End Class
