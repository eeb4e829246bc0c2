Imports Oracle.DataAccess.Client

''' <summary>部門テーブル（BUMON）: one row by company and department code.</summary>
Public Class clsBUMON

    Public Structure udtBUMON
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mintSIRTAX As Integer                'Purchase tax class 0, 1, 2
    End Structure

    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mcnnMate As OracleConnection
    Public mudtBUMON(0) As udtBUMON

    Public Sub sub部門_Clear_All()
        ReDim mudtBUMON(0)
    End Sub

    ''' <summary>Reads SIRTAX of the row keyed by mudtBUMON(0); True when the row is found.</summary>
    Public Function fnc部門_get() As Boolean
        Dim cmd As New OracleCommand("SELECT SIRTAX FROM BUMON WHERE KAISYA = :KAISYA AND CD = :CD", mcnnMate)
        cmd.Parameters.Add(New OracleParameter("KAISYA", mudtBUMON(0).mintKAISYA))
        cmd.Parameters.Add(New OracleParameter("CD", mudtBUMON(0).mintCD))
        Dim objValue As Object = mobjcommDB.fncSQL_Value(cmd)
        If objValue Is Nothing Then
            Return False
        End If
        mudtBUMON(0).mintSIRTAX = CInt(objValue)
        Return True
    End Function

End Class
