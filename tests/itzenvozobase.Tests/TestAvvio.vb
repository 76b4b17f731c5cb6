''' <summary>
''' Starts the shared environment and checks that both connections are open, both user databases
''' exist in the test folder, and that MI with ID 1 resolves to Milano in zone E.
''' </summary>
Public Class TestAvvio
	<Fact>
	Sub ImpostaDBApreLeConnessioniEIlClima()
		Ambiente.Avvia()
		Assert.Equal(ConnectionState.Open, ZenvozoIO.conn.State)
		Assert.Equal(ConnectionState.Open, ZenvozoIO.connUte.State)
		Assert.True(IO.File.Exists(IO.Path.Combine(Ambiente.CartellaTest, "zenvozoU.db")))
		Assert.True(IO.File.Exists(IO.Path.Combine(Ambiente.CartellaTest, "climaU.mdb")))
		With ZenvozoIO.Prog.Clima
			.Sigla = "MI"
			.ID = 1
			Assert.Equal("Milano", .Comune)
			Assert.Equal("E", .Zc)
		End With
	End Sub
End Class
