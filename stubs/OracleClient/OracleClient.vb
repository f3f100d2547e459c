'************************************************************************************************
'* Stand-in for the Oracle client (System.Data.OracleClient) and the Oracle server.
'* Neither can be had here: each member that is called hands on to SQLite (Microsoft.Data.Sqlite),
'* which holds the data for real. Only the members that the callers use are here.
'************************************************************************************************

''' <summary>A connection; ConnectionString goes to SQLite as it is ("Data Source=skmf.db").</summary>
Public Class OracleConnection
	Public ConnectionString As String
	Friend mcnnSqlite As SqliteConnection

	Public Sub Open()
		mcnnSqlite = New SqliteConnection(ConnectionString)
		mcnnSqlite.Open()
		' NVL(a, b) of the Oracle server: b where a is NULL, else a.
		mcnnSqlite.CreateFunction("NVL", Function(a As Object, b As Object) If(IsDBNull(a) OrElse a Is Nothing, b, a))
	End Sub

	Public Sub Close()
		mcnnSqlite.Close()
	End Sub

	Public Function BeginTransaction() As OracleTransaction
		Return New OracleTransaction With {.mtrnSqlite = mcnnSqlite.BeginTransaction()}
	End Function
End Class

Public Class OracleTransaction
	Friend mtrnSqlite As SqliteTransaction

	Public Sub Commit()
		mtrnSqlite.Commit()
	End Sub

	Public Sub Rollback()
		mtrnSqlite.Rollback()
	End Sub
End Class

Public Class OracleCommand
	Public CommandText As String
	Public CommandType As CommandType = CommandType.Text
	Public Connection As OracleConnection
	Public Transaction As OracleTransaction
	Private ReadOnly mcmdSqlite As New SqliteCommand

	Public Function ExecuteReader() As OracleDataReader
		Return New OracleDataReader With {.mdrdSqlite = Prepare().ExecuteReader()}
	End Function

	Public Function ExecuteNonQuery() As Integer
		Return Prepare().ExecuteNonQuery()
	End Function

	Private Function Prepare() As SqliteCommand
		mcmdSqlite.Connection = Connection.mcnnSqlite
		' A transaction that was already committed or rolled back is no longer held: the command
		' then runs with none, as on the Oracle server.
		If Transaction IsNot Nothing AndAlso Transaction.mtrnSqlite.Connection IsNot Nothing Then
			mcmdSqlite.Transaction = Transaction.mtrnSqlite
		Else
			mcmdSqlite.Transaction = Nothing
		End If
		mcmdSqlite.CommandText = CommandText
		Return mcmdSqlite
	End Function
End Class

Public Class OracleDataReader
	Friend mdrdSqlite As SqliteDataReader

	Public ReadOnly Property HasRows As Boolean
		Get
			Return mdrdSqlite.HasRows
		End Get
	End Property

	Default Public ReadOnly Property Item(i As Integer) As Object
		Get
			Return mdrdSqlite(i)
		End Get
	End Property

	Public Function Read() As Boolean
		Return mdrdSqlite.Read()
	End Function

	Public Sub Close()
		mdrdSqlite.Close()
	End Sub
End Class
