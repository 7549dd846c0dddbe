' Stand-in for System.Data.OleDb, which Mono does not implement: the members that the site calls,
' handed on to SQLite through the Mono.Data.Sqlite provider. A type in the project's own sources
' wins over the one of the same name in System.Data.
Imports System.Data.Common
Imports System.Text.RegularExpressions

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Connection As DbConnection

        Public Sub New(connectionString As String)
            ' The connection string goes to SQLite unchanged, not read as an OLE DB string.
            Connection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection()
            Connection.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly Command As DbCommand

        Public Sub New(cmdText As String, connection As OleDbConnection)
            Command = connection.Connection.CreateCommand()
            ' Access writes "Select Top n ..." where SQLite wants "... LIMIT n".
            Command.CommandText = Regex.Replace(cmdText, "^(\s*select\s+)top\s+(\d+)\s+(.*)$", "$1$3 LIMIT $2", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Parameters = New OleDbParameterCollection(Command)
        End Sub

        Public ReadOnly Property Parameters As OleDbParameterCollection

        Public Property CommandType As CommandType
            Get
                Return Command.CommandType
            End Get
            Set(value As CommandType)
                Command.CommandType = value
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Command.ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Command.ExecuteReader())
        End Function
    End Class

    Public Class OleDbParameterCollection
        Private ReadOnly Command As DbCommand

        Friend Sub New(command As DbCommand)
            Me.Command = command
        End Sub

        ''' <summary>
        ''' Unlike OleDb, which binds by position and ignores names, the name goes on to SQLite;
        ''' nothing is returned, where OleDb returns the parameter.
        ''' </summary>
        Public Sub AddWithValue(parameterName As String, value As Object)
            Dim parameter As DbParameter = Command.CreateParameter()
            parameter.ParameterName = parameterName
            parameter.Value = If(value, DBNull.Value)
            Command.Parameters.Add(parameter)
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly Reader As DbDataReader

        Friend Sub New(reader As DbDataReader)
            Me.Reader = reader
        End Sub

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Public Function GetValue(ordinal As Integer) As Object
            Return Reader.GetValue(ordinal)
        End Function

        Public Sub Close()
            Reader.Close()
        End Sub
    End Class

End Namespace
