' Stand-in for Oracle.DataAccess (the Oracle client): no Oracle server or client can be had here.
' Only the members the program calls, each handed on to PostgreSQL through Npgsql. The connection
' string goes to Npgsql unchanged; Oracle's (+) outer joins are rewritten into LEFT JOIN before
' the SQL is sent.
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace Oracle.DataAccess.Client

    Public Class OracleConnection
        Friend ReadOnly mcnnPg As New NpgsqlConnection

        Public Property ConnectionString As String
            Get
                Return mcnnPg.ConnectionString
            End Get
            Set(value As String)
                mcnnPg.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return mcnnPg.State
            End Get
        End Property

        Public Sub Open()
            mcnnPg.Open()
        End Sub

        Public Sub Close()
            mcnnPg.Close()
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            Return New OracleTransaction(mcnnPg.BeginTransaction())
        End Function
    End Class

    Public Class OracleTransaction
        Private ReadOnly mtrnPg As NpgsqlTransaction

        Friend Sub New(trnPg As NpgsqlTransaction)
            mtrnPg = trnPg
        End Sub

        Public Sub Commit()
            mtrnPg.Commit()
        End Sub

        Public Sub Rollback()
            mtrnPg.Rollback()
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(strName As String, objValue As Object)
            ParameterName = strName
            Value = objValue
        End Sub
    End Class

    ''' <summary>Rows of a query, read in full when the command runs; every call goes to a DataTableReader.</summary>
    Public Class OracleDataReader
        Implements IDataReader

        Private ReadOnly rdr As DataTableReader

        Friend Sub New(dtb As DataTable)
            rdr = dtb.CreateDataReader()
        End Sub

        Public Sub Close() Implements IDataReader.Close
            rdr.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            rdr.Dispose()
        End Sub

        Public Function GetSchemaTable() As DataTable Implements IDataReader.GetSchemaTable
            Return rdr.GetSchemaTable()
        End Function

        Public Function NextResult() As Boolean Implements IDataReader.NextResult
            Return rdr.NextResult()
        End Function

        Public Function Read() As Boolean Implements IDataReader.Read
            Return rdr.Read()
        End Function

        Public Function GetBoolean(i As Integer) As Boolean Implements IDataRecord.GetBoolean
            Return rdr.GetBoolean(i)
        End Function

        Public Function GetByte(i As Integer) As Byte Implements IDataRecord.GetByte
            Return rdr.GetByte(i)
        End Function

        Public Function GetBytes(i As Integer, fieldOffset As Long, buffer() As Byte, bufferoffset As Integer, length As Integer) As Long Implements IDataRecord.GetBytes
            Return rdr.GetBytes(i, fieldOffset, buffer, bufferoffset, length)
        End Function

        Public Function GetChar(i As Integer) As Char Implements IDataRecord.GetChar
            Return rdr.GetChar(i)
        End Function

        Public Function GetChars(i As Integer, fieldoffset As Long, buffer() As Char, bufferoffset As Integer, length As Integer) As Long Implements IDataRecord.GetChars
            Return rdr.GetChars(i, fieldoffset, buffer, bufferoffset, length)
        End Function

        Public Function GetData(i As Integer) As IDataReader Implements IDataRecord.GetData
            Return rdr.GetData(i)
        End Function

        Public Function GetDataTypeName(i As Integer) As String Implements IDataRecord.GetDataTypeName
            Return rdr.GetDataTypeName(i)
        End Function

        Public Function GetDateTime(i As Integer) As Date Implements IDataRecord.GetDateTime
            Return rdr.GetDateTime(i)
        End Function

        Public Function GetDecimal(i As Integer) As Decimal Implements IDataRecord.GetDecimal
            Return rdr.GetDecimal(i)
        End Function

        Public Function GetDouble(i As Integer) As Double Implements IDataRecord.GetDouble
            Return rdr.GetDouble(i)
        End Function

        Public Function GetFieldType(i As Integer) As Type Implements IDataRecord.GetFieldType
            Return rdr.GetFieldType(i)
        End Function

        Public Function GetFloat(i As Integer) As Single Implements IDataRecord.GetFloat
            Return rdr.GetFloat(i)
        End Function

        Public Function GetGuid(i As Integer) As Guid Implements IDataRecord.GetGuid
            Return rdr.GetGuid(i)
        End Function

        Public Function GetInt16(i As Integer) As Short Implements IDataRecord.GetInt16
            Return rdr.GetInt16(i)
        End Function

        Public Function GetInt32(i As Integer) As Integer Implements IDataRecord.GetInt32
            Return rdr.GetInt32(i)
        End Function

        Public Function GetInt64(i As Integer) As Long Implements IDataRecord.GetInt64
            Return rdr.GetInt64(i)
        End Function

        Public Function GetName(i As Integer) As String Implements IDataRecord.GetName
            Return rdr.GetName(i)
        End Function

        Public Function GetOrdinal(name As String) As Integer Implements IDataRecord.GetOrdinal
            Return rdr.GetOrdinal(name)
        End Function

        Public Function GetString(i As Integer) As String Implements IDataRecord.GetString
            Return rdr.GetString(i)
        End Function

        Public Function GetValue(i As Integer) As Object Implements IDataRecord.GetValue
            Return rdr.GetValue(i)
        End Function

        Public Function GetValues(values() As Object) As Integer Implements IDataRecord.GetValues
            Return rdr.GetValues(values)
        End Function

        Public Function IsDBNull(i As Integer) As Boolean Implements IDataRecord.IsDBNull
            Return rdr.IsDBNull(i)
        End Function

        Public ReadOnly Property Depth As Integer Implements IDataReader.Depth
            Get
                Return rdr.Depth
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean Implements IDataReader.IsClosed
            Get
                Return rdr.IsClosed
            End Get
        End Property

        Public ReadOnly Property RecordsAffected As Integer Implements IDataReader.RecordsAffected
            Get
                Return rdr.RecordsAffected
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer Implements IDataRecord.FieldCount
            Get
                Return rdr.FieldCount
            End Get
        End Property

        Default Public ReadOnly Property Item(i As Integer) As Object Implements IDataRecord.Item
            Get
                Return rdr(i)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object Implements IDataRecord.Item
            Get
                Return rdr(name)
            End Get
        End Property
    End Class

    Public Class OracleCommand
        Public Property CommandText As String
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OracleConnection
        Public Property Transaction As OracleTransaction
        ''' <summary>
        ''' A plain List here. ODP.NET's OracleParameterCollection.Add returns the added parameter,
        ''' which List.Add does not.
        ''' </summary>
        Public ReadOnly Parameters As New List(Of OracleParameter)

        Public Sub New()
        End Sub

        Public Sub New(strSQL As String, cnn As OracleConnection)
            CommandText = strSQL
            Connection = cnn
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd As NpgsqlCommand = fncPgCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As NpgsqlCommand = fncPgCommand()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>Column names come back in upper case, as Oracle gives unquoted names.</summary>
        Public Function ExecuteReader() As OracleDataReader
            ' All rows are loaded into a DataTable before the reader is returned. ODP.NET's reader
            ' instead fetches from the server as Read advances. Value types come from Npgsql, not
            ' Oracle.
            Dim dtb As New DataTable
            Using cmd As NpgsqlCommand = fncPgCommand()
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    dtb.Load(rdr)
                End Using
            End Using
            For Each col As DataColumn In dtb.Columns
                col.ColumnName = col.ColumnName.ToUpperInvariant()
            Next
            Return New OracleDataReader(dtb)
        End Function

        Private Function fncPgCommand() As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(fncOuterJoin(CommandText), Connection.mcnnPg)
            For Each prm As OracleParameter In Parameters
                ' Parameters are matched by name here, whereas ODP.NET binds them by position
                ' unless BindByName is set.
                cmd.Parameters.AddWithValue(prm.ParameterName, If(prm.Value, DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Rewrites "FROM T1 A , T2 C WHERE ... AND x = C.COL(+)" into
        ''' "FROM T1 A LEFT JOIN T2 C ON x = C.COL WHERE ...": every condition that marks a column of
        ''' a table with (+) moves into that table's ON clause.
        ''' </summary>
        Friend Shared Function fncOuterJoin(strSQL As String) As String
            ' Oracle runs (+) joins as written. Here only conditions of the form "AND x =
            ' alias.column(+)" become LEFT JOIN, and any other table in the FROM list becomes a
            ' CROSS JOIN.
            If Not strSQL.Contains("(+)") Then Return strSQL

            Dim dicOn As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
            Dim strWork As String = Regex.Replace(strSQL,
                "\s+AND\s+([\w.]+)\s*=\s*(\w+)\.(\w+)\s*\(\+\)",
                Function(m As Match)
                    Dim strAlias As String = m.Groups(2).Value
                    If Not dicOn.ContainsKey(strAlias) Then dicOn(strAlias) = New List(Of String)
                    dicOn(strAlias).Add(m.Groups(1).Value & " = " & strAlias & "." & m.Groups(3).Value)
                    Return " "
                End Function, RegexOptions.IgnoreCase)

            Dim mFrom As Match = Regex.Match(strWork, "\bFROM\s+(.*?)\s+WHERE\b", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim strTables() As String = mFrom.Groups(1).Value.Split(","c)
            Dim strFrom As String = strTables(0).Trim()
            For intI As Integer = 1 To strTables.Length - 1
                Dim strTable As String = strTables(intI).Trim()
                Dim strAlias As String = strTable.Split(" "c).Last()
                If dicOn.ContainsKey(strAlias) Then
                    strFrom &= " LEFT JOIN " & strTable & " ON " & String.Join(" AND ", dicOn(strAlias))
                Else
                    strFrom &= " CROSS JOIN " & strTable
                End If
            Next
            Return strWork.Substring(0, mFrom.Groups(1).Index) & strFrom & strWork.Substring(mFrom.Groups(1).Index + mFrom.Groups(1).Length)
        End Function
    End Class

End Namespace
