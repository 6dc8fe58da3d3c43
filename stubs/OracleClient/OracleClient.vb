' Stand-in for System.Data.OracleClient, the client of an Oracle server that this machine cannot
' have. Each call is handed on to Npgsql against PostgreSQL; oracle_functions.sql adds the Oracle
' functions that the program's SQL uses. Only the members that the program calls are here.
Imports System.Data
Imports System.Data.Common
Imports Npgsql

Namespace System.Data.OracleClient

    ''' <summary>
    ''' Unlike the System.Data.OracleClient class, this is not a DbConnection. It also has no
    ''' constructor that takes a connection string, so the string must be set through
    ''' ConnectionString.
    ''' </summary>
    Public NotInheritable Class OracleConnection
        Implements IDisposable

        Friend ReadOnly Inner As New NpgsqlConnection()

        Public Property ConnectionString As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(value As String)
                Inner.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the real OracleCommand, this is not a DbCommand. The getter returns the wrapper it
    ''' was given, while the Npgsql command gets the inner connection.
    ''' </summary>
    Public NotInheritable Class OracleCommand
        Implements IDisposable

        Private ReadOnly mcmd As New NpgsqlCommand()
        Private mcnn As OracleConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
            CommandText = strSQL
            Connection = cnn
        End Sub

        Public Property CommandText As String
            Get
                Return mcmd.CommandText
            End Get
            Set(value As String)
                mcmd.CommandText = value
            End Set
        End Property

        Public Property Connection As OracleConnection
            Get
                Return mcnn
            End Get
            Set(value As OracleConnection)
                mcnn = value
                mcmd.Connection = If(value Is Nothing, Nothing, value.Inner)
            End Set
        End Property

        ''' <summary>
        ''' This returns Npgsql's parameter collection rather than an OracleParameterCollection, so
        ''' the parameters are NpgsqlParameter objects; AddWithValue exists on both.
        ''' </summary>
        Public ReadOnly Property Parameters As NpgsqlParameterCollection
            Get
                Return mcmd.Parameters
            End Get
        End Property

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(mcmd.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return mcmd.ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mcmd.Dispose()
        End Sub
    End Class

    ''' <summary>Hands every read on to the PostgreSQL reader, so that DataTable.Load can read it.</summary>
    Public NotInheritable Class OracleDataReader
        Inherits DbDataReader

        Private ReadOnly mrdr As DbDataReader

        Friend Sub New(ByVal rdr As DbDataReader)
            mrdr = rdr
        End Sub

        Public Overrides Sub Close()
            mrdr.Close()
        End Sub
        Public Overrides Function GetSchemaTable() As DataTable
            Return mrdr.GetSchemaTable()
        End Function
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return mrdr.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return mrdr.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return mrdr.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return mrdr.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return mrdr.RecordsAffected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return mrdr(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return mrdr(name)
            End Get
        End Property
        Public Overrides Function NextResult() As Boolean
            Return mrdr.NextResult()
        End Function
        Public Overrides Function Read() As Boolean
            Return mrdr.Read()
        End Function
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return mrdr.GetBoolean(ordinal)
        End Function
        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return mrdr.GetByte(ordinal)
        End Function
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return mrdr.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return mrdr.GetChar(ordinal)
        End Function
        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return mrdr.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return mrdr.GetDataTypeName(ordinal)
        End Function
        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return mrdr.GetDateTime(ordinal)
        End Function
        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return mrdr.GetDecimal(ordinal)
        End Function
        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return mrdr.GetDouble(ordinal)
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return mrdr.GetFieldType(ordinal)
        End Function
        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return mrdr.GetFloat(ordinal)
        End Function
        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return mrdr.GetGuid(ordinal)
        End Function
        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return mrdr.GetInt16(ordinal)
        End Function
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return mrdr.GetInt32(ordinal)
        End Function
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return mrdr.GetInt64(ordinal)
        End Function
        Public Overrides Function GetName(ordinal As Integer) As String
            Return mrdr.GetName(ordinal)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return mrdr.GetOrdinal(name)
        End Function
        Public Overrides Function GetString(ordinal As Integer) As String
            Return mrdr.GetString(ordinal)
        End Function
        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return mrdr.GetValue(ordinal)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Return mrdr.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return mrdr.IsDBNull(ordinal)
        End Function
    End Class

End Namespace
