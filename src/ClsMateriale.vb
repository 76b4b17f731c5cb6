''' <summary>
''' One layer of a wall. In a wall's materiali, index 0 is the outer side. Surface mass, resistance,
''' equivalent air thickness and diffusivity follow from the stored values.
''' </summary>
Public Class ClsMateriale
	Public Property cat As String = ""
	Public Property Descr As String = ""
	Public Property Spess As Double
	Public Property Rho As Double
	Public Property Lambda As Double
	Public Property C As Double
	Public Property Mu As Double
	Public Property bUte As Byte
	''' <summary>
	''' Air layers (INA): 0 still, 1 weakly ventilated, 2 strongly ventilated.
	''' </summary>
	Public Property Vent As Byte
	Public Property CarDina As New ClsCarDina
	Public Property DatiSost As New ClsDatiSost

	Public ReadOnly Property MassaSup As Double
		Get
			Return Spess * Rho
		End Get
	End Property

	Public ReadOnly Property Res As Double
		Get
			Return Spess / Lambda
		End Get
	End Property

	''' <summary>
	''' A weakly ventilated air layer counts half its resistance.
	''' </summary>
	Public ReadOnly Property resDebVent As Double
		Get
			Return Res / 2
		End Get
	End Property

	Public ReadOnly Property SpEq As Double
		Get
			Return Mu * Spess
		End Get
	End Property

	Public ReadOnly Property Diff As Double
		Get
			Return Lambda / (Rho * C)
		End Get
	End Property

	Public Function Clone() As ClsMateriale
		Return New ClsMateriale With {.cat = cat, .Descr = Descr, .Spess = Spess, .Rho = Rho, .Lambda = Lambda,
			.C = C, .Mu = Mu, .bUte = bUte, .Vent = Vent,
			.CarDina = New ClsCarDina With {.Bdina = CarDina.Bdina},
			.DatiSost = New ClsDatiSost With {.TipoUnitDich = DatiSost.TipoUnitDich}}
	End Function

	''' <summary>
	''' vent, bUte, bDina and tipoUnitDich are read only where the table has them.
	''' </summary>
	Public Sub Apri(DR As IDataReader)
		cat = DR("cat").ToString
		Descr = DR("descr").ToString
		Spess = CDbl(DR("spess"))
		Lambda = CDbl(DR("lambda"))
		Rho = CDbl(DR("rho"))
		C = CDbl(DR("c"))
		Mu = CDbl(DR("mu"))
		Try
			Vent = CByte(DR("vent"))
		Catch
		End Try
		Try
			bUte = CByte(DR("bUte"))
		Catch
		End Try
		Try
			CarDina.Bdina = CByte(DR("bDina"))
		Catch
		End Try
		Try
			DatiSost.TipoUnitDich = CByte(DR("tipoUnitDich"))
		Catch
		End Try
	End Sub

	''' <summary>
	''' Writes the layer as row nr of the Mat table. Only the columns that the table's CREATE
	''' makes go into the INSERT; vent and bUte are each set by their own UPDATE, and a table
	''' missing one of them gets the column added with default 0.
	''' </summary>
	Public Sub Salva(cnn As OleDb.OleDbConnection, tabella As String, ID As Integer, IDpar As Integer, nr As Integer)
		Dim cmd As New OleDb.OleDbCommand(String.Format("INSERT INTO {0} (ID, IDpar, nr, cat, descr, spess, lambda, rho, c, mu) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", tabella), cnn)
		cmd.Parameters.AddRange(New OleDb.OleDbParameter() {
			New OleDb.OleDbParameter("@ID", ID), New OleDb.OleDbParameter("@IDpar", IDpar), New OleDb.OleDbParameter("@nr", nr),
			New OleDb.OleDbParameter("@cat", If(cat, "")), New OleDb.OleDbParameter("@descr", If(Descr, "")),
			New OleDb.OleDbParameter("@spess", Spess), New OleDb.OleDbParameter("@lambda", Lambda),
			New OleDb.OleDbParameter("@rho", Rho), New OleDb.OleDbParameter("@c", C), New OleDb.OleDbParameter("@mu", Mu)})
		cmd.ExecuteNonQuery()
		For Each campo In {("vent", Vent), ("bUte", bUte)}
			cmd.Parameters.Clear()
			cmd.CommandText = String.Format("UPDATE {0} SET {1}=? WHERE ID=? AND IDpar=? AND nr=?", tabella, campo.Item1)
			cmd.Parameters.AddRange(New OleDb.OleDbParameter() {
				New OleDb.OleDbParameter("@" & campo.Item1, campo.Item2), New OleDb.OleDbParameter("@ID", ID),
				New OleDb.OleDbParameter("@IDpar", IDpar), New OleDb.OleDbParameter("@nr", nr)})
			Try
				cmd.ExecuteNonQuery()
			Catch
				Dim cmdTemp As New OleDb.OleDbCommand(String.Format("ALTER TABLE {0} ADD {1} TINYINT DEFAULT 0", tabella, campo.Item1), cnn)
				cmdTemp.ExecuteNonQuery()
				cmdTemp.CommandText = String.Format("UPDATE {0} SET {1}=0", tabella, campo.Item1)
				cmdTemp.ExecuteNonQuery()
				cmd.ExecuteNonQuery()
			End Try
		Next
	End Sub

	Public Sub Salva(cnn As SQLite.SQLiteConnection, tabella As String, ID As Integer, IDpar As Integer, nr As Integer)
		Dim cmd As New SQLite.SQLiteCommand(String.Format("INSERT INTO {0} (ID, IDpar, nr, cat, descr, spess, lambda, rho, c, mu) VALUES (@ID, @IDpar, @nr, @cat, @descr, @spess, @lambda, @rho, @c, @mu)", tabella), cnn)
		With cmd.Parameters
			.AddWithValue("@ID", ID)
			.AddWithValue("@IDpar", IDpar)
			.AddWithValue("@nr", nr)
			.AddWithValue("@cat", If(cat, ""))
			.AddWithValue("@descr", If(Descr, ""))
			.AddWithValue("@spess", Spess)
			.AddWithValue("@lambda", Lambda)
			.AddWithValue("@rho", Rho)
			.AddWithValue("@c", C)
			.AddWithValue("@mu", Mu)
		End With
		cmd.ExecuteNonQuery()
		For Each campo In {("vent", Vent), ("bUte", bUte)}
			cmd.Parameters.Clear()
			cmd.CommandText = String.Format("UPDATE {0} SET {1}=@val WHERE ID=@ID AND IDpar=@IDpar AND nr=@nr", tabella, campo.Item1)
			With cmd.Parameters
				.AddWithValue("@val", campo.Item2)
				.AddWithValue("@ID", ID)
				.AddWithValue("@IDpar", IDpar)
				.AddWithValue("@nr", nr)
			End With
			Try
				cmd.ExecuteNonQuery()
			Catch
				Dim cmdTemp As New SQLite.SQLiteCommand(String.Format("ALTER TABLE {0} ADD {1} TINYINT DEFAULT 0", tabella, campo.Item1), cnn)
				cmdTemp.ExecuteNonQuery()
				cmdTemp.CommandText = String.Format("UPDATE {0} SET {1}=0", tabella, campo.Item1)
				cmdTemp.ExecuteNonQuery()
				cmd.ExecuteNonQuery()
			End Try
		Next
	End Sub
End Class
