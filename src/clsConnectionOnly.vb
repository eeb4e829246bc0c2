Imports Oracle.DataAccess.Client

' Helpers of the common program family that this batch only hands the shared connection (and the
' common object) to; no job of H1114YS calls anything else on them.

''' <summary>商品（SYOHN）</summary>
Public Class clsSYOHN
    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mcnnMate As OracleConnection
End Class

''' <summary>店別商品</summary>
Public Class clsSSYOHN
    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mcnnMate As OracleConnection
End Class

''' <summary>KMF</summary>
Public Class clsKMF
    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mcnnMate As OracleConnection
End Class

''' <summary>売上（URTZ）</summary>
Public Class clsURTZ
    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mcnnMate As OracleConnection
End Class

''' <summary>マスター検索</summary>
Public Class FrmMs_Get
    Public mcnnMate As OracleConnection
End Class

Namespace Global.Frm買掛売掛明細
    ''' <summary>買掛売掛明細</summary>
    Public Class Frm買掛売掛明細
        Public gcnnMate As OracleConnection
    End Class
End Namespace
