' Stand-in for ODP.NET (Oracle.DataAccess.Client): ODP.NET and an Oracle server cannot be had
' here, so these classes hand the program's SQL on to PostgreSQL through Npgsql. They take the
' connection string in ODP.NET's form (User Id=...;Password=...;Data Source=host:port/db), give
' column names back in upper case and, as ODP.NET does, let a command run while its Transaction
' property still names a transaction that has already ended.
Imports System.Data.Common
Imports Npgsql

Namespace Oracle.DataAccess.Client

    ''' <summary>
    ''' Only the User Id, Password and Data Source keys are read in this stub; any other key is
    ''' dropped, whereas ODP.NET honours its other keywords such as Pooling or Connection Timeout.
    ''' Data Source must also be host:port/db, because a TNS alias or full descriptor, which ODP.NET
    ''' accepts, is not parsed.
    ''' </summary>
    Public Class OracleConnection
        Implements IDisposable

        Friend ReadOnly Inner As New NpgsqlConnection
        Private mstrConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return mstrConnectionString
            End Get
            Set(ByVal value As String)
                mstrConnectionString = value
                Inner.ConnectionString = ToNpgsql(value)
            End Set
        End Property

        ' "User Id=u;Password=p;Data Source=host:port/db" becomes Npgsql's keywords.
        Private Shared Function ToNpgsql(ByVal strOracle As String) As String
            Dim b As New NpgsqlConnectionStringBuilder
            For Each strPart As String In strOracle.Split(";"c)
                Dim intEq As Integer = strPart.IndexOf("="c)
                If intEq < 0 Then Continue For
                Dim strValue As String = strPart.Substring(intEq + 1).Trim()
                Select Case strPart.Substring(0, intEq).Trim().ToUpperInvariant()
                    Case "USER ID" : b.Username = strValue
                    Case "PASSWORD" : b.Password = strValue
                    Case "DATA SOURCE"
                        Dim strHost As String = strValue
                        Dim intSlash As Integer = strHost.IndexOf("/"c)
                        If intSlash >= 0 Then
                            b.Database = strHost.Substring(intSlash + 1)
                            strHost = strHost.Substring(0, intSlash)
                        End If
                        Dim intColon As Integer = strHost.IndexOf(":"c)
                        If intColon >= 0 Then
                            b.Port = CInt(strHost.Substring(intColon + 1))
                            strHost = strHost.Substring(0, intColon)
                        End If
                        b.Host = strHost
                End Select
            Next
            Return b.ConnectionString
        End Function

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

        Public Function BeginTransaction() As OracleTransaction
            Return New OracleTransaction(Inner.BeginTransaction())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class OracleTransaction
        Implements IDisposable

        Private ReadOnly mtrn As NpgsqlTransaction

        Friend Sub New(ByVal trn As NpgsqlTransaction)
            mtrn = trn
        End Sub

        Public Sub Commit()
            mtrn.Commit()
        End Sub

        Public Sub Rollback()
            mtrn.Rollback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mtrn.Dispose()
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    Public Class OracleParameterCollection
        Inherits System.Collections.ObjectModel.Collection(Of OracleParameter)

        Public Overloads Function Add(ByVal name As String, ByVal value As Object) As OracleParameter
            Dim p As New OracleParameter With {.ParameterName = name, .Value = value}
            Add(p)
            Return p
        End Function
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OracleConnection
        ' Kept for the caller only: the statement runs on the connection's own transaction, if any.
        Public Property Transaction As OracleTransaction
        Public ReadOnly Property Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal strSql As String, ByVal cnn As OracleConnection)
            CommandText = strSql
            Connection = cnn
        End Sub

        ''' <summary>
        ''' Parameters are matched to the SQL by name here, with any leading colon removed, whereas
        ''' an ODP.NET command binds them by position unless BindByName is set to True.
        ''' </summary>
        Private Function Build() As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(CommandText, Connection.Inner)
            For Each p As OracleParameter In Parameters
                cmd.Parameters.AddWithValue(p.ParameterName.TrimStart(":"c), If(p.Value, DBNull.Value))
            Next
            Return cmd
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(Build().ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As NpgsqlCommand = Build()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As NpgsqlCommand = Build()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Dispose does nothing in this stub, unlike ODP.NET's OracleCommand, which releases the
        ''' command's resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Npgsql's reader with the column names in upper case, as Oracle gives them.</summary>
    Public Class OracleDataReader
        Inherits DbDataReader

        Private ReadOnly r As NpgsqlDataReader

        Friend Sub New(ByVal reader As NpgsqlDataReader)
            r = reader
        End Sub

        Public Overrides Function GetName(ByVal i As Integer) As String
            Return r.GetName(i).ToUpperInvariant()
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Dim dt As DataTable = r.GetSchemaTable()
            For Each row As DataRow In dt.Rows
                row("ColumnName") = row("ColumnName").ToString().ToUpperInvariant()
            Next
            Return dt
        End Function

        Public Overrides Sub Close()
            r.Close()
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return r.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return r.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return r.RecordsAffected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return r(i)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return r(name)
            End Get
        End Property
        Public Overrides Function Read() As Boolean
            Return r.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return r.NextResult()
        End Function
        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return r.GetOrdinal(name)
        End Function
        Public Overrides Function GetValue(ByVal i As Integer) As Object
            Return r.GetValue(i)
        End Function
        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Return r.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ByVal i As Integer) As Boolean
            Return r.IsDBNull(i)
        End Function
        Public Overrides Function GetFieldType(ByVal i As Integer) As Type
            Return r.GetFieldType(i)
        End Function
        Public Overrides Function GetDataTypeName(ByVal i As Integer) As String
            Return r.GetDataTypeName(i)
        End Function
        Public Overrides Function GetBoolean(ByVal i As Integer) As Boolean
            Return r.GetBoolean(i)
        End Function
        Public Overrides Function GetByte(ByVal i As Integer) As Byte
            Return r.GetByte(i)
        End Function
        Public Overrides Function GetBytes(ByVal i As Integer, ByVal offset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return r.GetBytes(i, offset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ByVal i As Integer) As Char
            Return r.GetChar(i)
        End Function
        Public Overrides Function GetChars(ByVal i As Integer, ByVal offset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return r.GetChars(i, offset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDateTime(ByVal i As Integer) As Date
            Return r.GetDateTime(i)
        End Function
        Public Overrides Function GetDecimal(ByVal i As Integer) As Decimal
            Return r.GetDecimal(i)
        End Function
        Public Overrides Function GetDouble(ByVal i As Integer) As Double
            Return r.GetDouble(i)
        End Function
        Public Overrides Function GetFloat(ByVal i As Integer) As Single
            Return r.GetFloat(i)
        End Function
        Public Overrides Function GetGuid(ByVal i As Integer) As Guid
            Return r.GetGuid(i)
        End Function
        Public Overrides Function GetInt16(ByVal i As Integer) As Short
            Return r.GetInt16(i)
        End Function
        Public Overrides Function GetInt32(ByVal i As Integer) As Integer
            Return r.GetInt32(i)
        End Function
        Public Overrides Function GetInt64(ByVal i As Integer) As Long
            Return r.GetInt64(i)
        End Function
        Public Overrides Function GetString(ByVal i As Integer) As String
            Return r.GetString(i)
        End Function
        Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
            Return r.GetEnumerator()
        End Function
    End Class

End Namespace
