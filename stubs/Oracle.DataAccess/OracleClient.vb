' Stand-in for Oracle.DataAccess.Client (no Oracle server or driver can be had here).
' Only the members the program calls; the work is handed on to Npgsql and a local PostgreSQL.
' Column names come back in upper case, as Oracle gives them.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports Npgsql

Namespace Oracle.DataAccess.Client

    Public Class OracleConnection
        Implements IDisposable

        Friend mcnnNpgsql As New NpgsqlConnection()
        Private mstrConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal strConnectionString As String)
            ConnectionString = strConnectionString
        End Sub

        ''' <summary>
        ''' Oracle's form: User Id, Password, Data Source as host:port/service.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return mstrConnectionString
            End Get
            Set(ByVal value As String)
                mstrConnectionString = value
                Dim bldOra As New DbConnectionStringBuilder()
                bldOra.ConnectionString = value
                Dim bldPg As New NpgsqlConnectionStringBuilder()
                If bldOra.ContainsKey("User Id") Then bldPg.Username = CStr(bldOra("User Id"))
                If bldOra.ContainsKey("Password") Then bldPg.Password = CStr(bldOra("Password"))
                If bldOra.ContainsKey("Data Source") Then
                    Dim strSource() As String = CStr(bldOra("Data Source")).Split("/"c)
                    Dim strHost() As String = strSource(0).Split(":"c)
                    bldPg.Host = strHost(0)
                    If strHost.Length > 1 Then bldPg.Port = CInt(strHost(1))
                    If strSource.Length > 1 Then bldPg.Database = strSource(1)
                End If
                mcnnNpgsql.ConnectionString = bldPg.ConnectionString
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                Return mcnnNpgsql.State
            End Get
        End Property

        Public Sub Open()
            mcnnNpgsql.Open()
        End Sub

        Public Sub Close()
            mcnnNpgsql.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mcnnNpgsql.Dispose()
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(ByVal strName As String, ByVal objValue As Object)
            ParameterName = strName
            Value = objValue
        End Sub
    End Class

    Public Class OracleParameterCollection
        Inherits List(Of OracleParameter)

        Public Overloads Function Add(ByVal strName As String, ByVal objValue As Object) As OracleParameter
            Dim prm As New OracleParameter(strName, objValue)
            Add(prm)
            Return prm
        End Function
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        Public Property Connection As OracleConnection
        Public ReadOnly Property Parameters As New OracleParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
            CommandText = strSQL
            Connection = cnn
        End Sub

        Private Function fncNpgsqlCommand() As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(CommandText, Connection.mcnnNpgsql)
            For Each prm As OracleParameter In Parameters
                ' This stub binds parameters by name, with the leading colon dropped. ODP.NET
                ' binds by position unless BindByName is set.
                cmd.Parameters.AddWithValue(prm.ParameterName.TrimStart(":"c), If(prm.Value, DBNull.Value))
            Next
            Return cmd
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(fncNpgsqlCommand().ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As NpgsqlCommand = fncNpgsqlCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As NpgsqlCommand = fncNpgsqlCommand()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Does nothing in this stub, unlike ODP.NET, whose Dispose releases the command's
        ''' resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' A reader that DataTable.Load can read; names are given in upper case.
    ''' </summary>
    Public Class OracleDataReader
        Inherits DbDataReader

        Private ReadOnly mdrReader As DbDataReader

        Friend Sub New(ByVal drReader As DbDataReader)
            mdrReader = drReader
        End Sub

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return mdrReader.GetName(ordinal).ToUpperInvariant()
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return mdrReader.GetOrdinal(name.ToLowerInvariant())
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Dim dtbSchema As DataTable = mdrReader.GetSchemaTable()
            For Each drow As DataRow In dtbSchema.Rows
                drow("ColumnName") = CStr(drow("ColumnName")).ToUpperInvariant()
            Next
            Return dtbSchema
        End Function

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return mdrReader(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return mdrReader(GetOrdinal(name))
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return mdrReader.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return mdrReader.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return mdrReader.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return mdrReader.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return mdrReader.RecordsAffected
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            Return mdrReader.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return mdrReader.NextResult()
        End Function

        Public Overrides Sub Close()
            mdrReader.Close()
        End Sub

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return mdrReader.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Return mdrReader.GetValues(values)
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return mdrReader.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return mdrReader.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return mdrReader.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return mdrReader.GetBoolean(ordinal)
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return mdrReader.GetByte(ordinal)
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return mdrReader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return mdrReader.GetChar(ordinal)
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return mdrReader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return mdrReader.GetDateTime(ordinal)
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return mdrReader.GetDecimal(ordinal)
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return mdrReader.GetDouble(ordinal)
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return mdrReader.GetFloat(ordinal)
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return mdrReader.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return mdrReader.GetInt16(ordinal)
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return mdrReader.GetInt32(ordinal)
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return mdrReader.GetInt64(ordinal)
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return mdrReader.GetString(ordinal)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return mdrReader.GetEnumerator()
        End Function
    End Class

End Namespace
