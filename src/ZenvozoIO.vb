' Sets up and serves the program's two databases: an OLE DB connection (conn) to the general
' database in the application's DATI folder, and a SQLite connection (connUte) to the user
' database in a folder named by percorsoDb.txt. ImpostaDB must run first. It sets the path fields,
' opens conn, loads the legenda table into dsZenvozo and ends by calling ApriConnUte. If
' ApriConnUte cannot open the user database in place, it moves it to Temp, and ChiudiConnServer
' copies it back. The other routines add missing columns or tables to older databases, and the
' Carica routines fill DataGridViews through the shared connections.
Imports System.IO
Imports System.Data.OleDb
Imports it.zenvozo.base.ZenvozoUtil

Public NotInheritable Class ZenvozoIO
	Public Enum Salva
		Nessuna = 0
		NoTutti = -2
		No = -1
		Sì = 1
		SìTutti = 2
	End Enum
	''' <summary>
	''' Chooses the string format in StringaConn, where every value other than Sqlite falls to the
	''' OLE DB branch.
	''' </summary>
	Public Enum TipoConn
		OleDb = 1
		Sqlite = 2
	End Enum
	''' <summary>
	''' Replaced with a new object on each ApriConnUte call; it points either at percorsoDb or at
	''' the Temp copy.
	''' </summary>
	Public Shared connUte As New Data.SQLite.SQLiteConnection
	''' <summary>
	''' Replaced in ImpostaDB and always aimed at the application's DATI\zenvozo.mdb; CaricaPareti
	''' reads it when bDb is 1.
	''' </summary>
	Public Shared conn As New Data.OleDb.OleDbConnection
	''' <summary>
	''' Passed to StringaConn for the general database in ImpostaDB.
	''' </summary>
	Public Shared psswd As String = "<DB_PASSWORD>"
	Public Shared psswdTEP As String = "<TEP_PASSWORD>"
	''' <summary>
	''' After ImpostaDB it holds the legenda table, ordered by ID.
	''' </summary>
	Public Shared dsZenvozo As New DataSet
	''' <summary>
	''' percorsoAppl is the program folder, whose DATI subfolder supplies the template databases;
	''' percorsoUte is Documents\Software ZENVOZO, which holds percorsoDb.txt.
	''' </summary>
	Public Shared percorsoAppl As String, percorsoUte As String
	''' <summary>
	''' percorsoDb comes from the first line of percorsoDb.txt. old_percorsoDb is set to the initial
	''' percorsoUte value before that file is read.
	''' </summary>
	Public Shared percorsoDb As String, old_percorsoDb As String
	Public Shared Prog As ClsProg
	''' <summary>
	''' True while connUte works on the Temp copy; ChiudiConnServer acts only when it is set.
	''' </summary>
	Public Shared bDatiServer As Boolean = False
	''' <summary>
	''' Maps the cat key given to CaricaPonti to the category codes it groups. A key missing from
	''' the map makes the lookup throw KeyNotFoundException.
	''' </summary>
	Private Shared ReadOnly mappaCat As New Dictionary(Of String, List(Of String)) From {
		{"A", New List(Of String) From {"A", "Aa", "Ab"}},
		{"B", New List(Of String) From {"B", "BW", "Bw", "BW1", "BW2"}},
		{"C", New List(Of String) From {"C", "Ca", "Cb"}},
		{"GF", New List(Of String) From {"GF", "Gwa", "GWa", "GWb"}},
		{"IF", New List(Of String) From {"IF", "SF", "NF"}},
		{"IW", New List(Of String) From {"IW", "IWa", "IWb"}},
		{"P", New List(Of String) From {"P"}},
		{"PP", New List(Of String) From {"PP"}},
		{"R", New List(Of String) From {"R"}},
		{"S", New List(Of String) From {"S"}},
		{"SN", New List(Of String) From {"SN", "SNr", "SNw"}},
		{"T", New List(Of String) From {"T"}},
		{"W", New List(Of String) From {"W", "Wa", "Wb", "Wc", "Wd"}}
		}

	Public Shared Function StringaConn(tc As TipoConn, sFile As String,
			Optional ByVal psswd As String = "") As String
		Dim s As String = ""
		Select Case tc
			Case TipoConn.Sqlite
				s = "Data Source=" & sFile & ";Version=3;"
				s += "Pooling=true; "
				If Not String.IsNullOrEmpty(psswd) Then
					s &= "Password='" & psswd & "';"
				End If
			Case Else
				s = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sFile & ";"
				If Not String.IsNullOrEmpty(psswd) Then
					s = s & "Jet OLEDB:Database Password='" & psswd & "';"
				End If
		End Select
		Return s
	End Function
	''' <summary>
	''' The steps run in this order. Paths come first, then the general database and legenda, then
	''' the user folder and the path file, and last the user database. Each later step uses fields
	''' set by an earlier one.
	''' </summary>
	Public Shared Sub ImpostaDB()
		Try
			percorsoAppl = My.Application.Info.DirectoryPath
		Catch ex As Exception
			MessageBox.Show("impostaDB 1 " & ex.Message & " " & ZenvozoIO.percorsoAppl)
		End Try
		' connessione al database utente
		Try
			ZenvozoIO.percorsoUte = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Software ZENVOZO"
		Catch ex As Exception
			' Only a failure whose message mentions Documenti leads to the folder dialog. If the
			' dialog is cancelled, SelectedPath is empty, so percorsoUte becomes an empty string.
			If ex.Message Like "*Documenti*" Then
				Dim myFileD As New FolderBrowserDialog
				With myFileD
					.Description = "Selezionare la cartella contenente il database utente"
					.ShowDialog()
					ZenvozoIO.percorsoUte = .SelectedPath
				End With
			Else
				MessageBox.Show("impostaDB 2 " & ex.Message)
			End If
		End Try
		' connessione al database generale
		ZenvozoIO.percorsoDb = ZenvozoIO.percorsoUte
		ZenvozoIO.old_percorsoDb = ZenvozoIO.percorsoDb
		' The general database always comes from the program folder, whatever percorsoDb later
		' says.
		ZenvozoIO.conn = New OleDbConnection With {.ConnectionString = StringaConn(TipoConn.OleDb,
		   ZenvozoIO.percorsoAppl & "\DATI\zenvozo.mdb", ZenvozoIO.psswd)}
		Try
			ZenvozoIO.conn.Open()
		Catch ex As Exception
			MessageBox.Show("impostaDB 3 " & ex.Message)
		End Try
		ZenvozoIO.dsZenvozo = New DataSet
		' This is outside any Try. If Open failed above, Fill tries to open the closed connection
		' itself, and its exception reaches the caller.
		Dim daLeg As New OleDbDataAdapter("SELECT * FROM legenda ORDER BY ID", ZenvozoIO.conn)
		daLeg.Fill(ZenvozoIO.dsZenvozo, "legenda")
		' creazione cartella utente
		If Not My.Computer.FileSystem.DirectoryExists(ZenvozoIO.percorsoUte) Then
			Try
				My.Computer.FileSystem.CreateDirectory(ZenvozoIO.percorsoUte)
			Catch ex As Exception
				MessageBox.Show("impostaDB 4 " & ex.Message)
			End Try
		End If
		' file contenente il percorso al database
		' se non esiste lo crea,scrivendo al suo interno il percorso del database
		If Not My.Computer.FileSystem.FileExists(ZenvozoIO.percorsoUte + "\percorsoDb.txt") Then
			Try
				Dim fileUte = My.Computer.FileSystem.OpenTextFileWriter(ZenvozoIO.percorsoUte & "\percorsoDb.txt", False)
				fileUte.WriteLine(ZenvozoIO.percorsoUte)
				fileUte.Close()
			Catch ex As Exception
				MessageBox.Show("impostaDB 5 " & ex.Message)
			End Try
		End If
		' The reader is opened outside the Try, so a missing file, for example after step 5
		' failed, throws to the caller.
		Dim myFile As StreamReader = My.Computer.FileSystem.OpenTextFileReader(ZenvozoIO.percorsoUte & "\percorsoDb.txt")
		' lettura del percorso al database
		Try
			' Only the first line counts. An empty file gives Nothing, and paths such as
			' percorsoDb & "\zenvozoU.db" then become "\zenvozoU.db".
			ZenvozoIO.percorsoDb = myFile.ReadLine()
			myFile.Close()
		Catch ex As Exception
			MessageBox.Show("impostaDB 6 " & ex.Message)
		End Try
		ApriConnUte()
	End Sub
	''' <summary>
	''' If the user database cannot be opened where it lives, it is moved into the local Temp folder
	''' and opened there. A zenvozoU.temp copy left beside it marks it as taken, and
	''' ChiudiConnServer later copies it back; without that marker it stays, unopened. A .temp file
	''' with no .db next to it means another instance holds the database, so this instance stops.
	''' </summary>
	Public Shared Sub ApriConnUte()
		' With no database present there are two cases. The marker alone means another instance
		' holds it. Otherwise a fresh copy of the template in DATI is placed there.
		If Not My.Computer.FileSystem.FileExists(ZenvozoIO.percorsoDb & "\zenvozoU.db") Then
			If My.Computer.FileSystem.FileExists(ZenvozoIO.percorsoDb & "\zenvozoU.temp") Then
				MessageBox.Show("Il database è in uso da altro utente. " &
							 "Impossibile proseguire.", "Database condiviso",
							 MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				' Returns with connUte closed and bDatiServer unchanged, so callers find no open
				' user connection.
				If connUte.State = ConnectionState.Open Then connUte.Close()
				Return
			Else
				Try
					My.Computer.FileSystem.CopyFile(ZenvozoIO.percorsoAppl & "\DATI\zenvozoU.db",
											ZenvozoIO.percorsoDb & "\zenvozoU.db")
				Catch ex As Exception
					MessageBox.Show("apri connUte 1 " & ex.Message)
				End Try
			End If
		End If
		' connessione al database dell'utente
		ZenvozoIO.connUte = New SQLite.SQLiteConnection With {.ConnectionString = StringaConn(TipoConn.Sqlite, ZenvozoIO.percorsoDb & "\zenvozoU.db", "")}
		bDatiServer = False
		Try
			ZenvozoIO.connUte.Open()
		Catch
			Try
				bDatiServer = True
				If My.Computer.FileSystem.FileExists(My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db") Then
					My.Computer.FileSystem.DeleteFile(My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db")
				End If
				Try
					My.Computer.FileSystem.CopyFile(ZenvozoIO.percorsoDb & "\zenvozoU.db",
												 ZenvozoIO.percorsoDb & "\zenvozoU.temp")
				Catch ex As Exception
					MessageBox.Show("apri connUte 3 " & ex.Message)
					' With no marker the database is not moved: another instance would take a new one.
					If Not My.Computer.FileSystem.FileExists(ZenvozoIO.percorsoDb & "\zenvozoU.temp") Then bDatiServer = False : Return
				End Try
				' This is outside the inner Try. If it fails, the outer handler reports "apri
				' connUte 5" with bDatiServer still True and the marker left in place.
				My.Computer.FileSystem.MoveFile(ZenvozoIO.percorsoDb & "\zenvozoU.db",
											 My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db")
				Try
					ZenvozoIO.connUte.ConnectionString = StringaConn(TipoConn.Sqlite,
						My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db", "")
					' Failure here is only shown in a message, so connUte can stay closed while
					' bDatiServer is True.
					ZenvozoIO.connUte.Open()
				Catch ex As Exception
					MessageBox.Show("apri connUte 4 " & ex.Message)
				End Try
			Catch ex As Exception
				MessageBox.Show("apri connUte 5 " & ex.Message)
			End Try
		End Try
	End Sub
	''' <summary>
	''' Only copies the template climaU.mdb into percorsoDb when it is absent; no connection is
	''' opened.
	''' </summary>
	Public Shared Sub IniClimaUte()
		If Not My.Computer.FileSystem.FileExists(ZenvozoIO.percorsoDb & "\climaU.mdb") Then
			Try
				My.Computer.FileSystem.CopyFile(ZenvozoIO.percorsoAppl & "\DATI\climaU.mdb",
											 ZenvozoIO.percorsoDb & "\climaU.mdb")
			Catch ex As Exception
				MessageBox.Show("Connessione dati climatici utente: " & ex.Message)
			End Try
		End If
	End Sub
	''' <summary>
	''' Copies the Temp database back over the one in percorsoDb and then removes the marker.
	''' connUte is not closed here. The Temp file stays behind until the next fallback in
	''' ApriConnUte deletes it.
	''' </summary>
	Public Shared Sub ChiudiConnServer()
		If ZenvozoIO.bDatiServer Then
			Try
				If My.Computer.FileSystem.FileExists(ZenvozoIO.percorsoDb & "\zenvozoU.db") Then
					My.Computer.FileSystem.DeleteFile(ZenvozoIO.percorsoDb & "\zenvozoU.db")
				End If
				My.Computer.FileSystem.CopyFile(My.Computer.FileSystem.SpecialDirectories.Temp & "\zenvozoU.db",
											 ZenvozoIO.percorsoDb & "\zenvozoU.db")
				' The marker goes last. If the copy fails after the delete, the marker stays with
				' no .db beside it, so other instances keep reporting the database as in use.
				If My.Computer.FileSystem.FileExists(ZenvozoIO.percorsoDb & "\zenvozoU.temp") Then
					My.Computer.FileSystem.DeleteFile(ZenvozoIO.percorsoDb & "\zenvozoU.temp")
				End If
			Catch ex As Exception
				MessageBox.Show("chiudi conn " & ex.Message)
			End Try
		End If
	End Sub
	' aggiunta campo in una tabella se non presente
	Public Shared Sub UpdateCampo(ByVal cnn As OleDbConnection, ByVal tabella As String, ByVal campo As String,
			ByVal tipo As String, ByVal val0 As Object,
			ByVal val As Object, ByVal ID As Integer,
			Optional ByVal sID1 As String = "", Optional ByVal ID1 As Integer = 0)
		' creazione del comando di update
		Dim sSql As String = String.Format("UPDATE {0} SET {1}=@{2} WHERE ID=@ID",
									tabella, campo, campo)
		' The update is tried first, and any failure is taken to mean the column is missing. The
		' column is then added with ALTER TABLE, every row is set to val0, and the first update
		' runs again. For example, ("pareti","vent","TINYINT",0,1,5) adds "vent TINYINT DEFAULT
		' 0", sets all rows to 0, then sets row 5 to 1.
		If Not String.IsNullOrEmpty(sID1) Then
			sSql &= String.Format(" AND {0}=@{1}",
							   sID1, sID1)
		End If
		Dim com As New OleDbCommand(sSql, cnn)
		' passaggio del parametro
		Try
			With com.Parameters
				' Parameters are added in the same order as their placeholders in sSql: field,
				' then ID, then sID1. OLE DB matches them by that order.
				.AddWithValue(String.Format("@{0}", campo), val)
				.AddWithValue("@ID", ID)
				If Not String.IsNullOrEmpty(sID1) Then
					.AddWithValue(String.Format("@{0}", sID1), ID1)
				End If
			End With
			com.ExecuteNonQuery()
		Catch ex As Exception
			Try
				Dim com2 As New OleDbCommand("", cnn)
				With com2
					.CommandText = String.Format("ALTER TABLE {0} ADD {1} {2} DEFAULT {3}",
											tabella, campo, tipo, val0)
					.ExecuteNonQuery()
					' A Nothing val0 throws here, and the empty Catch ends the routine silently,
					' with the retry not run.
					If Not String.IsNullOrEmpty(val0.ToString) Then
						.CommandText = String.Format("UPDATE {0} SET {1}=@{2}",
												tabella,
												campo, campo)
						.Parameters.AddWithValue(String.Format("@{0}", campo), val0)
						.ExecuteNonQuery()
					End If
				End With
				' Reuses the first command with the parameters already bound, so the original row
				' gets val.
				com.ExecuteNonQuery()
			Catch
			End Try
		End Try
	End Sub
	' aggiunta campo in una tabella se non presente
	Public Shared Sub UpdateCampo(ByVal cnn As SQLite.SQLiteConnection, ByVal tabella As String, ByVal campo As String,
			ByVal tipo As String, ByVal val0 As Object,
			ByVal val As Object, ByVal ID As Integer,
			Optional ByVal sID1 As String = "", Optional ByVal ID1 As Integer = 0)
		' creazione del comando di update
		Dim sSql As String = String.Format("UPDATE {0} SET {1}=@{2} WHERE ID=@ID",
									tabella, campo, campo)
		' Same recovery path as the OLE DB overload. The empty inner Catch hides any failure of
		' the ALTER or the retry.
		If Not String.IsNullOrEmpty(sID1) Then
			sSql &= String.Format(" AND {0}=@{1}",
							   sID1, sID1)
		End If
		Dim com As New SQLite.SQLiteCommand(sSql, cnn)
		' passaggio del parametro
		Try
			With com.Parameters
				.AddWithValue(String.Format("@{0}", campo), val)
				.AddWithValue("@ID", ID)
				If Not String.IsNullOrEmpty(sID1) Then
					.AddWithValue(String.Format("@{0}", sID1), ID1)
				End If
			End With
			com.ExecuteNonQuery()
		Catch ex As Exception
			Try
				Dim com2 As New SQLite.SQLiteCommand("", cnn)
				With com2
					.CommandText = String.Format("ALTER TABLE {0} ADD {1} {2} DEFAULT {3}",
											tabella, campo, tipo, val0)
					.ExecuteNonQuery()
					If Not String.IsNullOrEmpty(val0.ToString) Then
						.CommandText = String.Format("UPDATE {0} SET {1}=@{2}",
												tabella,
												campo, campo)
						.Parameters.AddWithValue(String.Format("@{0}", campo), val0)
						.ExecuteNonQuery()
					End If
				End With
				' Retries the original update once the column exists.
				com.ExecuteNonQuery()
			Catch
			End Try
		End Try

	End Sub
	Public Shared Sub CopiaColonna(cnn As SQLite.SQLiteConnection,
						 ByVal tabella As String, IDtab As String,
						 ByVal colOrig As String, ByVal colDest As String)
		Try
			' One command is reused for every row update while the reader is still reading the
			' same table.
			Dim com1 As New SQLite.SQLiteCommand(cnn)
			Dim com As New SQLite.SQLiteCommand(String.Format("SELECT * FROM {0} ORDER BY {1}", tabella, IDtab),
								cnn)
			Dim rec As SQLite.SQLiteDataReader = com.ExecuteReader
			Do While rec.Read
				Try
					' A value that cannot be converted, such as DBNull, skips its row only.
					Dim valore As Double = CDbl(rec.Item(colOrig))
					' Only positive values are copied; rows with zero or negative values keep
					' their colDest value.
					If valore > 0 Then
						Dim IDtabVal As Integer = CInt(rec.Item(IDtab))
						' The new value is written into the SQL text through VirgPunto, not as a
						' parameter.
						com1.CommandText = String.Format("UPDATE {0} SET {1}={2} WHERE {3}={4}",
														tabella, colDest,
													   ZenvozoUtil.VirgPunto(valore.ToString), IDtab, IDtabVal)
						com1.ExecuteNonQuery()
					End If
				Catch
					Continue Do
				End Try
			Loop
			' The outer Catch is empty, so a missing table or column ends the routine with no
			' message.
			rec.Close()
		Catch
		End Try
	End Sub
	Public Shared Sub CreaTabMateriali(ByVal cnn As SQLite.SQLiteConnection)
		' Plain CREATE TABLE, which SQLite rejects when the table already exists; a caller such as
		' ConTabella runs it only after a "no such table" error.
		Dim sSQl As String = "CREATE TABLE materiali("
		sSQl &= "ID INT DEFAULT 0,"
		sSQl &= "nr INT DEFAULT 0,"
		sSQl &= "cat VARCHAR(3),"
		sSQl &= "descr VARCHAR(255),"
		sSQl &= "spess DOUBLE DEFAULT 0,"
		sSQl &= "rho DOUBLE DEFAULT 0,"
		sSQl &= "lambda DOUBLE DEFAULT 0,"
		sSQl &= "c DOUBLE DEFAULT 0,"
		sSQl &= "mu DOUBLE DEFAULT 0,"
		sSQl &= "bUte TINYINT DEFAULT 0,"
		sSQl &= "azienda VARCHAR(255),"
		sSQl &= "lambdaD DOUBLE DEFAULT 0,"
		sSQl &= "tipo INTEGER DEFAULT 0,"
		sSQl &= "Tprog DOUBLE DEFAULT 0,"
		sSQl &= "fT DOUBLE DEFAULT 0,"
		sSQl &= "W100 DOUBLE DEFAULT 0,"
		sSQl &= "URrif DOUBLE DEFAULT 0,"
		sSQl &= "Wrif DOUBLE DEFAULT 0,"
		sSQl &= "fw DOUBLE DEFAULT 0,"
		sSQl &= "URprog DOUBLE DEFAULT 0,"
		sSQl &= "rigDin DOUBLE DEFAULT 0)"
		Dim com1 As New SQLite.SQLiteCommand(sSQl, cnn)
		com1.ExecuteNonQuery()
	End Sub
	' creazione tabella connessa ai materiali
	Public Shared Sub CreaTabParetiMat(ByVal cnn As SQLite.SQLiteConnection)
		' Like CreaTabMateriali, this fails if paretiMat already exists.
		Dim sSQl As String = "CREATE TABLE paretiMat("
		sSQl &= "IDpar INT DEFAULT 0,"
		sSQl &= "nr INT DEFAULT 0,"
		sSQl &= "IDmat INT DEFAULT 0,"
		sSQl &= "cat VARCHAR(3),"
		sSQl &= "descr TEXT DEFAULT '',"
		sSQl &= "descrMulti TEXT DEFAULT '',"
		sSQl &= "spess DOUBLE DEFAULT 0,"
		sSQl &= "lambda DOUBLE DEFAULT 0,"
		sSQl &= "rho DOUBLE DEFAULT 0,"
		sSQl &= "c DOUBLE DEFAULT 0,"
		sSQl &= "mu DOUBLE DEFAULT 0,"
		sSQl &= "epsInt DOUBLE DEFAULT 0,"
		sSQl &= "epsEst DOUBLE DEFAULT 0,"
		sSQl &= "vent TINYINT DEFAULT 0,"
		sSQl &= "areaVent DOUBLE DEFAULT 0,"
		sSQl &= "bUte TINYINT DEFAULT 0)"
		Dim comCrParMat As New SQLite.SQLiteCommand(sSQl, cnn)
		comCrParMat.ExecuteNonQuery()
	End Sub
	Public Shared Sub CreaTabSdVar(ByVal cnn As SQLite.SQLiteConnection)
		' Like the other CreaTab routines, this fails if sdvar already exists.
		Dim sSQl As String = "CREATE TABLE sdvar ("
		sSQl &= "IDmat INTEGER DEFAULT 0,"
		sSQl &= "ur DOUBLE DEFAULT 0,"
		sSQl &= "sd DOUBLE DEFAULT 0)"
		Dim com As New SQLite.SQLiteCommand(sSQl, cnn)
		com.ExecuteNonQuery()
	End Sub
	' gestione del numero degli elementi visualizzati
	Public Shared Sub ScriviNr(ByVal nr As Integer, ByVal iIni As Integer, ByVal nRec As Integer,
					 ByRef btnPrec As Button,
					 ByRef btnSucc As Button, ByRef lblNrElem As Label)
		' For example, nr=45 and nRec=20: iIni=20 gives "Elementi 21-40 di 45" with the next
		' button on, and iIni=40 gives "Elementi 41-45 di 45" with it off. nr=0 shows "Elementi
		' 1-0 di 0".
		btnPrec.Enabled = iIni > 0
		If nr > iIni + nRec _
				Then
			btnSucc.Enabled = True
			lblNrElem.Text = String.Format("Elementi {0}-{1} di {2}", iIni + 1, iIni + nRec, nr)
		Else
			btnSucc.Enabled = False
			lblNrElem.Text = String.Format("Elementi {0}-{1} di {2}", iIni + 1, nr, nr)
		End If
	End Sub
	' caricamento pareti in base all'orientamento
	Public Shared Function CaricaPareti(ByVal bOrient As Integer, ByRef grdPar As DataGridView,
					   ByVal sFiltro As String,
					   ByVal bDb As Byte, ByVal nRec As Integer, ByVal iIni As Integer) As Integer
		' A value of -1 returns 0 without touching the grid.
		If bOrient = -1 Then
			Return 0
		End If
		Dim com As Data.IDbCommand
		Dim sSQL As String
		' A bDb of 1 reads pareti11552 in the general database through conn; any other value reads
		' pareti in the user database.
		If bDb = 1 Then
			com = New OleDb.OleDbCommand
			com.Connection = ZenvozoIO.conn
			sSQL = "SELECT * FROM pareti11552 WHERE U>0"
		Else
			com = New SQLite.SQLiteCommand
			com.Connection = ZenvozoIO.connUte
			sSQL = "SELECT * FROM pareti WHERE U>0"
		End If
		' 0 keeps orient=0, 1 keeps orient>0 and 2 keeps orient=-1. Any other value adds no
		' orientation filter.
		Select Case bOrient
			Case 0
				sSQL &= " AND orient=0"
			Case 1
				sSQL &= " AND orient>0"
			Case 2
				sSQL = sSQL & " AND orient=-1"
		End Select
		' The text is bound as a parameter and wrapped in % so it matches anywhere in descr.
		If Not String.IsNullOrEmpty(sFiltro) _
				Then
			sSQL = sSQL & " AND descr LIKE @filtro"
			Dim parFiltro As Data.IDbDataParameter = com.CreateParameter()
			parFiltro.ParameterName = "@filtro"
			parFiltro.Value = "%" & sFiltro & "%"
			com.Parameters.Add(parFiltro)
		End If
		sSQL = sSQL & " ORDER BY IDpar"
		com.CommandText = sSQL
		Dim rec As IDataReader
		Try
			rec = com.ExecuteReader()
		Catch
			' A failed query returns 0 and leaves the grid's old rows in place.
			Return 0
		End Try
		Dim n As Integer = 0
		With grdPar
			.Rows.Clear()
			' Every row is read so that n ends as the full count. Only rows whose position falls
			' in [iIni, iIni+nRec) are shown, and the count is what ScriviNr needs. A bOrient
			' below -1 clears the grid and returns 0.
			Do While rec.Read AndAlso bOrient >= 0
				If n >= iIni And n < iIni + nRec Then
					.Rows.Add()
					.Rows(.RowCount - 1).HeaderCell.Value = rec("IDpar").ToString
					.Rows(.RowCount - 1).Cells("descr").Value = rec("descr").ToString
					' CDbl on a DBNull throws, and that exception leaves the method with the
					' reader still open.
					.Rows(.RowCount - 1).Cells("spess").Value = CDbl(rec("spess"))
					.Rows(.RowCount - 1).Cells("massaSup").Value = CDbl(rec("massaSup"))
					.Rows(.RowCount - 1).Cells("U").Value = CDbl(rec("U"))
				End If
				n = n + 1
			Loop
			.CurrentCell = Nothing
			.ClearSelection()
		End With
		rec.Close()
		Return n
	End Function
	Public Shared Sub CaricaFinestre(ByRef grd As DataGridView, ByVal sFiltro As String)
		' The LEFT JOIN keeps windows that have no finTrasp row. DISTINCT and GROUP BY on
		' finestre.ID show each window once.
		Dim sSQL As String = "SELECT DISTINCT(finestre.ID), finestre.descr, " &
			"finestre.U, finestre.area, finTrasp.g FROM " &
			"finestre LEFT JOIN finTrasp ON finestre.ID=finTrasp.ID "
		If Not String.IsNullOrEmpty(sFiltro) Then
			sSQL &= "WHERE finestre.descr LIKE @filtro "
		End If
		sSQL &= "GROUP BY finestre.ID ORDER BY finestre.ID"
		Dim com As New Data.SQLite.SQLiteCommand(sSQL, connUte)
		If Not String.IsNullOrEmpty(sFiltro) Then
			com.Parameters.AddWithValue("@filtro", "%" & sFiltro & "%")
		End If
		Dim rec As Data.SQLite.SQLiteDataReader
		Try
			rec = com.ExecuteReader()
		Catch ex As Exception
			' Older files use IDfin. Replace changes every "ID" in the text, including the join
			' columns (finestre.ID becomes finestre.IDfin), and leaves lower-case words such as
			' descr alone.
			com.CommandText = com.CommandText.Replace("ID", "IDfin")
			Try
				rec = com.ExecuteReader()
			Catch
				Return
			End Try
		End Try
		With grd.Rows
			.Clear()
			Do While rec.Read
				.Add()
				Try
					' Takes the header from whichever ID column the query that ran returned.
					.Item(.Count - 1).HeaderCell.Value = rec("ID").ToString
				Catch ex As Exception
					.Item(.Count - 1).HeaderCell.Value = rec("IDfin").ToString
				End Try
				.Item(.Count - 1).Cells(0).Value = rec("descr").ToString
				.Item(.Count - 1).Cells(1).Value = CDbl(rec("U"))
				.Item(.Count - 1).Cells(2).Value = CDbl(rec("area"))
				' g is null when the join found no finTrasp row, and it is shown as 0.
				.Item(.Count - 1).Cells(3).Value = CDbl(If(
				rec("g") Is DBNull.Value, 0, rec("g")))
			Loop
		End With
		rec.Close()
		grd.CurrentCell = Nothing
		grd.ClearSelection()
	End Sub
	Public Shared Sub CaricaPonti(ByVal cat As String, ByRef grd As DataGridView, ByVal sFiltro As String)
		Dim sSQL As String = "SELECT * FROM ponti "
		' With no category, every bridge except those with cat SB or RD is shown.
		If String.IsNullOrEmpty(cat) Then
			sSQL &= "WHERE NOT (cat='SB' OR cat='RD')"
		Else
			Dim vect As List(Of String) = mappaCat(cat)
			' The codes are OR'ed inside parentheses so the descr filter applies to the whole
			' group. For example, "C" gives WHERE (cat='C' Or cat ='Ca' Or cat ='Cb').
			sSQL &= String.Format("WHERE (cat='{0}'", vect(0))
			For i As Integer = 1 To vect.Count - 1
				sSQL &= String.Format(" Or cat ='{0}'", vect(i))
			Next
			sSQL &= ")"
		End If
		If Not String.IsNullOrEmpty(sFiltro) Then
			sSQL &= " AND descr LIKE @filtro"
		End If
		sSQL &= " ORDER BY ID"
		Dim com As New Data.SQLite.SQLiteCommand
		com.CommandText = sSQL
		com.Connection = ZenvozoIO.connUte
		If Not String.IsNullOrEmpty(sFiltro) Then
			com.Parameters.AddWithValue("@filtro", "%" & sFiltro & "%")
		End If
		Dim rec As Data.SQLite.SQLiteDataReader
		Try
			rec = com.ExecuteReader()
		Catch
			' A failed query leaves the grid's old rows unchanged.
			Return
		End Try
		Dim nRow As Integer = 0
		With grd
			grd.Rows.Clear()
			Do While rec.Read
				.Rows.Add()
				.Rows(nRow).HeaderCell.Value = rec("ID").ToString
				.Rows(nRow).Cells(0).Value = NomeCatPonti(rec("cat").ToString)
				.Rows(nRow).Cells(1).Value = rec("descr").ToString
				.Rows(nRow).Cells(2).Value = CDbl(rec("PsiInt"))
				.Rows(nRow).Cells(3).Value = CDbl(rec("PsiEst"))
				nRow += 1
			Loop
			grd.CurrentCell = Nothing
		grd.ClearSelection()
		End With
		rec.Close()
	End Sub

	''' <summary>
	''' Reader on the row of a window part's table for window ID, keyed by ID or, in older files, by
	''' IDfin; Nothing when the file lacks the table, so the part stays as it is.
	''' </summary>
	Friend Shared Function ApriParteFin(cmd As IDbCommand, tabella As String, ID As Integer) As IDataReader
		cmd.CommandText = String.Format("SELECT * FROM {0} WHERE ID=@ID", tabella)
		Parametro(cmd, "@ID", ID)
		Try
			Return cmd.ExecuteReader
		Catch
			Try
				' The @ID parameter bound above stays on the command for this second try.
				cmd.CommandText = cmd.CommandText.Replace("WHERE ID", "WHERE IDfin")
				Return cmd.ExecuteReader
			Catch
				Return Nothing
			End Try
		End Try
	End Function
	''' <summary>
	''' Runs azione; where SQLite says its table is missing, runs crea and, with ripeti, azione once
	''' more. Any other error goes to the caller.
	''' </summary>
	Friend Shared Sub ConTabella(azione As Action, crea As Action, Optional ripeti As Boolean = True)
		Try
			azione()
		Catch ex As Exception When ex.Message Like "*no such table*"
			crea()
			If ripeti Then azione()
		End Try
	End Sub
	''' <summary>
	''' Adds a parameter in either provider; the Jet stand-in binds them by position.
	''' </summary>
	Friend Shared Sub Parametro(cmd As IDbCommand, nome As String, valore As Object)
		' The name is always set, so callers still pass matching names for SQLite while keeping
		' the order of placeholders for OLE DB.
		Dim p As IDbDataParameter = cmd.CreateParameter
		p.ParameterName = nome
		p.Value = valore
		cmd.Parameters.Add(p)
	End Sub

End Class
