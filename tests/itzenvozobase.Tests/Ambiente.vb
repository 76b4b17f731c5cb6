
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The host's part, done once for all the tests: ImpostaDB, then the user databases of a fresh
''' folder (the program's percorsoDb.txt may point it anywhere), and Prog with a Clima.
''' </summary>
Public Module Ambiente
	Private mAvviato As Boolean
	Public ReadOnly CartellaTest As String = IO.Path.Combine(IO.Path.GetTempPath(), "zenvozo-test-" & Guid.NewGuid.ToString("N"))

	Public Sub Avvia()
		If mAvviato Then Return
		ZenvozoIO.ImpostaDB()
		IO.Directory.CreateDirectory(CartellaTest)
		ZenvozoIO.percorsoDb = CartellaTest
		ZenvozoIO.ApriConnUte()
		ZenvozoIO.IniClimaUte()
		ZenvozoIO.Prog = New ClsProg With {.Clima = New ClsClima}
		mAvviato = True
	End Sub

	''' <summary>
	''' A Jet connection of the stand-in on file, opened. The test project sees two
	''' System.Data.OleDb.OleDbConnection types (the framework's and the library's), so it is made
	''' by reflection and handed on late-bound.
	''' </summary>
	Public Function ConnOleDb(file As String) As Object
		Dim t As Type = GetType(ClsClima).Assembly.GetType("System.Data.OleDb.OleDbConnection")
		Dim cnn As Object = Activator.CreateInstance(t, ZenvozoIO.StringaConn(ZenvozoIO.TipoConn.OleDb, file))
		cnn.Open()
		Return cnn
	End Function

	''' <summary>
	''' An empty SQLite file in the test folder, as a project or archive file; the OleDb stand-in
	''' opens it too.
	''' </summary>
	Public Function NuovoFile(nome As String) As String
		Dim file As String = IO.Path.Combine(CartellaTest, nome & "-" & Guid.NewGuid.ToString("N") & ".mdb")
		Using c As New Data.SQLite.SQLiteConnection("Data Source=" & file)
			c.Open()
		End Using
		Return file
	End Function

	''' <summary>
	''' Runs azione; each modal form (message box or dialog) that it opens is handed to risposta,
	''' which must close it, e.g. by setting DialogResult or clicking a button. The texts of the
	''' forms met are returned.
	''' </summary>
	Public Function ConDialoghi(azione As Action, risposta As Action(Of Form)) As List(Of String)
		Dim visti As New List(Of String)
		Dim t As New Windows.Forms.Timer With {.Interval = 200}
		AddHandler t.Tick, Sub()
							   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
								   visti.Add(f.Text & "|" & String.Join("|", TestiDi(f)))
								   risposta(f)
							   Next
						   End Sub
		t.Start()
		Try
			azione()
		Finally
			t.Stop()
			t.Dispose()
		End Try
		Return visti
	End Function

	Private Iterator Function TestiDi(c As Control) As IEnumerable(Of String)
		For Each figlio As Control In c.Controls
			If Not String.IsNullOrEmpty(figlio.Text) Then Yield figlio.Text
			For Each s In TestiDi(figlio)
				Yield s
			Next
		Next
	End Function
End Module
