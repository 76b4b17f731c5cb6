' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono does not implement.
' It runs the same calls over System.Data.SQLite: the program's .mdb files are SQLite files here.
' Only the members that the library calls are present.

Namespace Global.System.Data.OleDb

	Public NotInheritable Class OleDbSchemaGuid
		Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
		Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
	End Class

	Public Class OleDbConnection
		Inherits Common.DbConnection

		Private mConnStr As String = ""
		Friend ReadOnly Sqlite As New SQLite.SQLiteConnection

		Public Sub New()
		End Sub

		Public Sub New(connectionString As String)
			Me.ConnectionString = connectionString
		End Sub

		''' <summary>
		''' Only Data Source is taken from the Jet string; the password is ignored. Backslashes
		''' become slashes, as MONO_IOMAP maps them for managed IO.
		''' </summary>
		Public Overrides Property ConnectionString As String
			Get
				Return mConnStr
			End Get
			Set(value As String)
				mConnStr = If(value, "")
				Dim file As String = ""
				For Each parte In mConnStr.Split(";"c)
					Dim i As Integer = parte.IndexOf("="c)
					If i > 0 AndAlso parte.Substring(0, i).Trim.Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then
						file = parte.Substring(i + 1).Trim.Trim("'"c, """"c).Replace("\"c, "/"c)
					End If
				Next
				Sqlite.ConnectionString = New SQLite.SQLiteConnectionStringBuilder With {.DataSource = file, .FailIfMissing = True}.ConnectionString
			End Set
		End Property

		Public Overrides ReadOnly Property Database As String
			Get
				Return Sqlite.Database
			End Get
		End Property

		Public Overrides ReadOnly Property DataSource As String
			Get
				Return Sqlite.DataSource
			End Get
		End Property

		Public Overrides ReadOnly Property ServerVersion As String
			Get
				Return Sqlite.ServerVersion
			End Get
		End Property

		Public Overrides ReadOnly Property State As ConnectionState
			Get
				Return Sqlite.State
			End Get
		End Property

		Public Overrides Sub ChangeDatabase(databaseName As String)
			Sqlite.ChangeDatabase(databaseName)
		End Sub

		Public Overrides Sub Close()
			Sqlite.Close()
		End Sub

		Public Overrides Sub Open()
			Sqlite.Open()
		End Sub

		Public Shadows Function BeginTransaction() As OleDbTransaction
			Return New OleDbTransaction(Me, Sqlite.BeginTransaction())
		End Function

		''' <summary>
		''' The isolation level asked for is ignored, and the transaction takes SQLite's default
		''' level.
		''' </summary>
		Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As Common.DbTransaction
			Return BeginTransaction()
		End Function

		Protected Overrides Function CreateDbCommand() As Common.DbCommand
			Return New OleDbCommand("", Me)
		End Function

		''' <summary>
		''' Restrictions are {catalog, schema, table, column} for Columns and {catalog, schema,
		''' table, type} for Tables; Nothing matches anything, and names compare without case as in
		''' Jet.
		''' </summary>
		Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
			' Catalog and schema restrictions (the first two values) are read but never applied
			' here, while the OleDb provider filters on them too; only the table name and the
			' fourth value narrow the result.
			Dim r(3) As String
			If restrictions IsNot Nothing Then
				For i = 0 To Math.Min(3, restrictions.Length - 1)
					If restrictions(i) IsNot Nothing Then r(i) = restrictions(i).ToString
				Next
			End If
			' The result holds only TABLE_NAME plus TABLE_TYPE or COLUMN_NAME, fewer columns than
			' the provider's schema rowsets. Any schema GUID other than Tables or Columns gives an
			' empty table with just TABLE_NAME here, not that schema's rows.
			Dim dt As New DataTable
			dt.Columns.Add("TABLE_NAME", GetType(String))
			Dim tabelle As New List(Of String)
			Using cmd As New SQLite.SQLiteCommand("SELECT name FROM sqlite_master WHERE type='table' AND (@t IS NULL OR name=@t COLLATE NOCASE) ORDER BY name", Sqlite)
				cmd.Parameters.AddWithValue("@t", r(2))
				Using dr = cmd.ExecuteReader()
					While dr.Read()
						tabelle.Add(dr.GetString(0))
					End While
				End Using
			End Using
			If schema = OleDbSchemaGuid.Tables Then
				dt.Columns.Add("TABLE_TYPE", GetType(String))
				If r(3) Is Nothing OrElse r(3).Equals("TABLE", StringComparison.OrdinalIgnoreCase) Then
					' Every table is reported with type TABLE, and views are never listed since
					' the query asks sqlite_master for tables only. Jet also reports types such as
					' SYSTEM TABLE, ACCESS TABLE and VIEW.
					For Each t In tabelle
						dt.Rows.Add(t, "TABLE")
					Next
				End If
			ElseIf schema = OleDbSchemaGuid.Columns Then
				dt.Columns.Add("COLUMN_NAME", GetType(String))
				For Each t In tabelle
					Using cmd As New SQLite.SQLiteCommand(String.Format("PRAGMA table_info(""{0}"")", t), Sqlite)
						Using dr = cmd.ExecuteReader()
							While dr.Read()
								Dim col As String = dr("name").ToString
								If r(3) Is Nothing OrElse col.Equals(r(3), StringComparison.OrdinalIgnoreCase) Then dt.Rows.Add(t, col)
							End While
						End Using
					End Using
				Next
			End If
			Return dt
		End Function
	End Class

	Public Class OleDbTransaction
		Inherits Common.DbTransaction

		Private ReadOnly mConn As OleDbConnection
		Friend ReadOnly Sqlite As SQLite.SQLiteTransaction

		Friend Sub New(conn As OleDbConnection, tr As SQLite.SQLiteTransaction)
			mConn = conn
			Sqlite = tr
		End Sub

		Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
			Get
				Return Sqlite.IsolationLevel
			End Get
		End Property

		Protected Overrides ReadOnly Property DbConnection As Common.DbConnection
			Get
				Return mConn
			End Get
		End Property

		Public Overrides Sub Commit()
			Sqlite.Commit()
		End Sub

		Public Overrides Sub Rollback()
			Sqlite.Rollback()
		End Sub
	End Class

	Public NotInheritable Class OleDbParameter
		Inherits Common.DbParameter

		Public Sub New()
		End Sub

		Public Sub New(name As String, value As Object)
			ParameterName = name
			Me.Value = value
		End Sub

		''' <summary>
		''' DbType keeps whatever was set and is not inferred from Value as in System.Data.OleDb.
		''' ResetDbType does nothing.
		''' </summary>
		Public Overrides Property DbType As DbType
		Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
		Public Overrides Property IsNullable As Boolean
		Public Overrides Property ParameterName As String = ""
		Public Overrides Property Size As Integer
		Public Overrides Property SourceColumn As String = ""
		Public Overrides Property SourceColumnNullMapping As Boolean
		Public Overrides Property Value As Object

		Public Overrides Sub ResetDbType()
		End Sub
	End Class

	Public NotInheritable Class OleDbParameterCollection
		Inherits Common.DbParameterCollection

		Private ReadOnly mLista As New List(Of OleDbParameter)

		Public Function AddWithValue(name As String, value As Object) As OleDbParameter
			Dim p As New OleDbParameter(name, value)
			mLista.Add(p)
			Return p
		End Function

		Public Overrides ReadOnly Property Count As Integer
			Get
				Return mLista.Count
			End Get
		End Property

		Public Overrides ReadOnly Property SyncRoot As Object
			Get
				Return mLista
			End Get
		End Property

		Public Overrides Function Add(value As Object) As Integer
			mLista.Add(DirectCast(value, OleDbParameter))
			Return mLista.Count - 1
		End Function

		Public Overrides Sub AddRange(values As Array)
			For Each v In values
				Add(v)
			Next
		End Sub

		Public Overrides Sub Clear()
			mLista.Clear()
		End Sub

		Public Overrides Function Contains(value As Object) As Boolean
			Return mLista.Contains(TryCast(value, OleDbParameter))
		End Function

		Public Overrides Function Contains(value As String) As Boolean
			Return IndexOf(value) >= 0
		End Function

		Public Overrides Sub CopyTo(array As Array, index As Integer)
			DirectCast(mLista, ICollection).CopyTo(array, index)
		End Sub

		Public Overrides Function GetEnumerator() As IEnumerator
			Return mLista.GetEnumerator()
		End Function

		Public Overrides Function IndexOf(value As Object) As Integer
			Return mLista.IndexOf(TryCast(value, OleDbParameter))
		End Function

		Public Overrides Function IndexOf(parameterName As String) As Integer
			Return mLista.FindIndex(Function(p) p.ParameterName = parameterName)
		End Function

		Public Overrides Sub Insert(index As Integer, value As Object)
			mLista.Insert(index, DirectCast(value, OleDbParameter))
		End Sub

		Public Overrides Sub Remove(value As Object)
			mLista.Remove(TryCast(value, OleDbParameter))
		End Sub

		Public Overrides Sub RemoveAt(index As Integer)
			mLista.RemoveAt(index)
		End Sub

		Public Overrides Sub RemoveAt(parameterName As String)
			mLista.RemoveAt(IndexOf(parameterName))
		End Sub

		Protected Overrides Function GetParameter(index As Integer) As Common.DbParameter
			Return mLista(index)
		End Function

		Protected Overrides Function GetParameter(parameterName As String) As Common.DbParameter
			Return mLista(IndexOf(parameterName))
		End Function

		Protected Overrides Sub SetParameter(index As Integer, value As Common.DbParameter)
			mLista(index) = DirectCast(value, OleDbParameter)
		End Sub

		Protected Overrides Sub SetParameter(parameterName As String, value As Common.DbParameter)
			mLista(IndexOf(parameterName)) = DirectCast(value, OleDbParameter)
		End Sub
	End Class

	Public Class OleDbCommand
		Inherits Common.DbCommand

		Private mConn As OleDbConnection
		Private mTrans As OleDbTransaction
		Private ReadOnly mPar As New OleDbParameterCollection

		Public Sub New()
		End Sub

		Public Sub New(sql As String, cnn As OleDbConnection)
			CommandText = sql
			mConn = cnn
		End Sub

		Public Sub New(sql As String, cnn As OleDbConnection, tr As OleDbTransaction)
			Me.New(sql, cnn)
			mTrans = tr
		End Sub

		Public Overrides Property CommandText As String = ""
		''' <summary>
		''' CommandTimeout defaults to 0 here rather than the provider's 30 seconds. Like
		''' CommandType, it is never passed on to SQLite, so a timeout or a StoredProcedure or
		''' TableDirect type has no effect.
		''' </summary>
		Public Overrides Property CommandTimeout As Integer
		Public Overrides Property CommandType As CommandType = CommandType.Text
		Public Overrides Property DesignTimeVisible As Boolean
		Public Overrides Property UpdatedRowSource As UpdateRowSource

		Public Shadows Property Connection As OleDbConnection
			Get
				Return mConn
			End Get
			Set(value As OleDbConnection)
				mConn = value
			End Set
		End Property

		Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
			Get
				Return mPar
			End Get
		End Property

		Protected Overrides Property DbConnection As Common.DbConnection
			Get
				Return mConn
			End Get
			Set(value As Common.DbConnection)
				mConn = DirectCast(value, OleDbConnection)
			End Set
		End Property

		Protected Overrides ReadOnly Property DbParameterCollection As Common.DbParameterCollection
			Get
				Return mPar
			End Get
		End Property

		Protected Overrides Property DbTransaction As Common.DbTransaction
			Get
				Return mTrans
			End Get
			Set(value As Common.DbTransaction)
				mTrans = DirectCast(value, OleDbTransaction)
			End Set
		End Property

		''' <summary>
		''' Cancel and Prepare do nothing here, whereas the provider cancels or prepares the
		''' command.
		''' </summary>
		Public Overrides Sub Cancel()
		End Sub

		Public Overrides Sub Prepare()
		End Sub

		Protected Overrides Function CreateDbParameter() As Common.DbParameter
			Return New OleDbParameter()
		End Function

		''' <summary>
		''' Jet binds by position whatever the names: every ? and every @name outside quotes takes
		''' the next parameter of the collection.
		''' </summary>
		Private Function ComandoSqlite() As SQLite.SQLiteCommand
			Dim sb As New Text.StringBuilder
			Dim sql As String = CommandText
			Dim n As Integer = 0
			Dim apice As Char = Nothing
			Dim i As Integer = 0
			While i < sql.Length
				Dim c As Char = sql(i)
				If apice <> Nothing Then
					If c = apice Then apice = Nothing
					sb.Append(c)
				ElseIf c = "'"c OrElse c = """"c OrElse c = "["c Then
					apice = If(c = "["c, "]"c, c)
					sb.Append(c)
				ElseIf c = "?"c OrElse (c = "@"c AndAlso i + 1 < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i + 1)) OrElse sql(i + 1) = "_"c)) Then
					If c = "@"c Then
						i += 1
						While i + 1 < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i + 1)) OrElse sql(i + 1) = "_"c)
							i += 1
						End While
					End If
					sb.Append("@p" & n)
					n += 1
				Else
					sb.Append(c)
				End If
				i += 1
			End While
			Dim cmd As New SQLite.SQLiteCommand(sb.ToString, mConn.Sqlite)
			If mTrans IsNot Nothing Then cmd.Transaction = mTrans.Sqlite
			For k = 0 To Math.Min(n, mPar.Count) - 1
				cmd.Parameters.AddWithValue("@p" & k, If(mPar(k).Value, DBNull.Value))
			Next
			Return cmd
		End Function

		''' <summary>
		''' SQLite's "no such table" reads as Jet's message, which callers test.
		''' </summary>
		Private Function Esegui(Of T)(azione As Func(Of SQLite.SQLiteCommand, T)) As T
			Try
				Return azione(ComandoSqlite())
			Catch ex As SQLite.SQLiteException When ex.Message.Contains("no such table")
				Dim tabella As String = ex.Message.Substring(ex.Message.IndexOf("no such table") + 14).Trim
				Throw New InvalidOperationException(String.Format("Impossibile trovare la tabella o la query di input '{0}'.", tabella), ex)
			End Try
		End Function

		Public Overrides Function ExecuteNonQuery() As Integer
			Return Esegui(Function(c) c.ExecuteNonQuery())
		End Function

		Public Overrides Function ExecuteScalar() As Object
			Return Esegui(Function(c) c.ExecuteScalar())
		End Function

		Public Shadows Function ExecuteReader() As OleDbDataReader
			Return Esegui(Function(c) New OleDbDataReader(c.ExecuteReader()))
		End Function

		''' <summary>
		''' The behavior argument is ignored, so flags such as CommandBehavior.CloseConnection or
		''' SingleRow have no effect here, unlike in OleDbCommand.
		''' </summary>
		Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As Common.DbDataReader
			Return ExecuteReader()
		End Function
	End Class

	Public NotInheritable Class OleDbDataReader
		Inherits Common.DbDataReader

		Private ReadOnly mDr As SQLite.SQLiteDataReader

		Friend Sub New(dr As SQLite.SQLiteDataReader)
			mDr = dr
		End Sub

		Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
			Get
				Return mDr.GetValue(ordinal)
			End Get
		End Property

		Default Public Overrides ReadOnly Property Item(name As String) As Object
			Get
				Return mDr.GetValue(mDr.GetOrdinal(name))
			End Get
		End Property

		Public Overrides ReadOnly Property Depth As Integer
			Get
				Return mDr.Depth
			End Get
		End Property

		Public Overrides ReadOnly Property FieldCount As Integer
			Get
				Return mDr.FieldCount
			End Get
		End Property

		Public Overrides ReadOnly Property HasRows As Boolean
			Get
				Return mDr.HasRows
			End Get
		End Property

		Public Overrides ReadOnly Property IsClosed As Boolean
			Get
				Return mDr.IsClosed
			End Get
		End Property

		Public Overrides ReadOnly Property RecordsAffected As Integer
			Get
				Return mDr.RecordsAffected
			End Get
		End Property

		Public Overrides Sub Close()
			mDr.Close()
		End Sub

		Public Overrides Function Read() As Boolean
			Return mDr.Read()
		End Function

		Public Overrides Function NextResult() As Boolean
			Return mDr.NextResult()
		End Function

		Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
			Return mDr.GetBoolean(ordinal)
		End Function

		Public Overrides Function GetByte(ordinal As Integer) As Byte
			Return mDr.GetByte(ordinal)
		End Function

		Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
			Return mDr.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
		End Function

		Public Overrides Function GetChar(ordinal As Integer) As Char
			Return mDr.GetChar(ordinal)
		End Function

		Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
			Return mDr.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
		End Function

		Public Overrides Function GetDataTypeName(ordinal As Integer) As String
			Return mDr.GetDataTypeName(ordinal)
		End Function

		Public Overrides Function GetDateTime(ordinal As Integer) As Date
			Return mDr.GetDateTime(ordinal)
		End Function

		Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
			Return mDr.GetDecimal(ordinal)
		End Function

		Public Overrides Function GetDouble(ordinal As Integer) As Double
			Return mDr.GetDouble(ordinal)
		End Function

		Public Overrides Function GetEnumerator() As IEnumerator
			Return mDr.GetEnumerator()
		End Function

		Public Overrides Function GetFieldType(ordinal As Integer) As Type
			Return mDr.GetFieldType(ordinal)
		End Function

		Public Overrides Function GetFloat(ordinal As Integer) As Single
			Return mDr.GetFloat(ordinal)
		End Function

		Public Overrides Function GetGuid(ordinal As Integer) As Guid
			Return mDr.GetGuid(ordinal)
		End Function

		Public Overrides Function GetInt16(ordinal As Integer) As Short
			Return mDr.GetInt16(ordinal)
		End Function

		Public Overrides Function GetInt32(ordinal As Integer) As Integer
			Return mDr.GetInt32(ordinal)
		End Function

		Public Overrides Function GetInt64(ordinal As Integer) As Long
			Return mDr.GetInt64(ordinal)
		End Function

		Public Overrides Function GetName(ordinal As Integer) As String
			Return mDr.GetName(ordinal)
		End Function

		Public Overrides Function GetOrdinal(name As String) As Integer
			Return mDr.GetOrdinal(name)
		End Function

		Public Overrides Function GetString(ordinal As Integer) As String
			Return mDr.GetString(ordinal)
		End Function

		Public Overrides Function GetValue(ordinal As Integer) As Object
			Return mDr.GetValue(ordinal)
		End Function

		Public Overrides Function GetValues(values() As Object) As Integer
			Return mDr.GetValues(values)
		End Function

		Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
			Return mDr.IsDBNull(ordinal)
		End Function
	End Class

	Public Class OleDbDataAdapter
		Private ReadOnly mSql As String
		Private ReadOnly mConn As OleDbConnection

		Public Sub New(sql As String, cnn As OleDbConnection)
			mSql = sql
			mConn = cnn
		End Sub

		Public Function Fill(ds As DataSet, tabella As String) As Integer
			Using da As New SQLite.SQLiteDataAdapter(mSql, mConn.Sqlite)
				Return da.Fill(ds, tabella)
			End Using
		End Function
	End Class

End Namespace
