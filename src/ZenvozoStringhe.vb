' Shared lookup tables and small helpers that turn numeric codes into Italian display labels:
' building use categories, period labels, heating seasons, fuel data, orientations, vapour
' classes, unheated space types and adjacent-space types. The tables are public shared fields, so
' all callers read the same objects, and every field except PeriodoLim can be reassigned. The
' label functions are independent of each other and return an empty string for out-of-range codes
' they check. NomeDupl is the one general helper: it produces a name that no element of a given
' collection already uses.
Option Explicit On
Imports System.Reflection

Public NotInheritable Class ZenvozoStringhe

	''' <summary>
	''' The position in this 18-element, zero-based array is the use-category code, so inserting or
	''' reordering entries changes the meaning of codes that are already stored. The field is not
	''' ReadOnly, so any caller can replace or edit it.
	''' </summary>
	Public Shared SdestUso() As String = New String() {"E.1 (1)-(2) Edifici residenziali", "E.1 (1) Collegi, luoghi di ricovero, case di pena, caserme, conventi", "E.1 (3) Alberghi, pensioni", "E.2 Uffici e assimilabili", "E.3 Ospedali, cliniche, case di cura e assimilabili", "E.4 (1) Cinema e teatri, sale di riunione per congressi", "E.4 (2) Mostre, musei", "E.4 (2) Biblioteche", "E.4 (2) Luoghi di culto", "E.4 (3) Bar", "E.4 (3) Ristoranti", "E.4 (3) Sale da ballo", "E.5 Edifici adibiti ad attività commerciali e assimilabili", "E.6 (1) Piscine, saune e assimilabili", "E.6 (2) Palestre e assimilabili", "E.6 (3) Servizi di supporto alle attività sportive", "E.7 Edifici adibiti ad attività scolastiche a tutti i livelli e assimilabili", "E.8 Edifici adibiti ad attività industriali ed artigianali e assimilabili"}


	''' <summary>
	''' A list of pairs is used instead of a dictionary, so insertion order is kept, a key lookup is
	''' a linear scan, and matching is exact and case-sensitive ("LOMBARDIA" is upper case).
	''' ReadOnly fixes only the list reference; the inner lists can still be changed. The first two
	''' keys have three labels each and the third has two.
	''' </summary>
	Public Shared ReadOnly PeriodoLim As New List(Of KeyValuePair(Of String, List(Of String))) From {
		New KeyValuePair(Of String, List(Of String))(
			"Pubblico",
			New List(Of String) From {
				"Dal 01-Ottobre-2015 al 31-Dicembre-2018",
				"Dal 01-Gennaio-2019 al 31-Dicembre-2020",
				"Dal 01-Gennaio-2021"
			}
		),
		New KeyValuePair(Of String, List(Of String))(
			"Privato",
			New List(Of String) From {
				"Dal 01-Ottobre-2015 al 05-Ottobre-2020",
				"Dal 06-Ottobre-2020 al 31-Dicembre-2020",
				"Dal 01-Gennaio-2021"
			}
		),
		New KeyValuePair(Of String, List(Of String))(
			"LOMBARDIA",
			New List(Of String) From {
				"Dal 01-Gennaio-2016 al 31-Dicembre-2016",
				"Dal 01-Gennaio-2017"
			}
		)
	}

	''' <summary>
	''' date iniziali e finale del periodo di accensione degli impianti di riscaldamento
	''' </summary>
	Public Shared periodiRiscaldamento As New Dictionary(Of String, (DateTime, DateTime)) From {
	   {"A", (New DateTime(2014, 12, 1), New DateTime(2015, 3, 15))},
	   {"B", (New DateTime(2014, 12, 1), New DateTime(2015, 3, 31))},
	   {"C", (New DateTime(2014, 11, 15), New DateTime(2015, 3, 31))},
	   {"D", (New DateTime(2014, 11, 1), New DateTime(2015, 4, 15))},
	   {"E", (New DateTime(2014, 10, 15), New DateTime(2015, 4, 15))},
	   {"F", (New DateTime(2014, 10, 5), New DateTime(2015, 4, 22))}
   }

	''' <summary>
	''' valori standard dei combustibili
	''' indice = Combustibile, PCI, fkg, um
	''' </summary>
	Public Shared combustibili As New Dictionary(Of Integer, (String, Double, Double, String)) From {
	 {0, ("Elettricità", 460R, 1R, "kWh")},
	 {1, ("Gas naturale", 210R, 9.45R, "Sm³")},
	 {2, ("GPL", 240R, 26.78R, "Sm³")},
	 {3, ("Gasolio", 280R, 11.86R, "kg")},
	 {4, ("Olio combustibile", 290R, 11.47R, "kg")},
	 {5, ("Carbone", 370R, 7.92R, "kg")},
	 {6, ("Biomasse solide", 50R, 4.88R, "kg")},
	 {7, ("Biomasse liquide-gassose", 110R, 10.11R, "kg")},
	 {8, ("Rifiuti solidi urbani", 170R, 4R, "kg")},
	 {9, ("Teleriscaldamento", 300R, 1R, "kWh")},
	 {10, ("Teleraffrescamento", 100R, 1R, "kWh")}
 }


	''' <summary>
	''' Returns base unchanged if it is free; otherwise it returns the stripped base with the first
	''' free "(n)" suffix. Example: base "Muro(2)" with "Muro(1)" and "Muro(2)" present checks
	''' "Muro(2)", then "Muro(1)", then "Muro(2)", and returns "Muro(3)". Each candidate rescans the
	''' whole collection using reflection.
	''' </summary>
	Public Shared Function NomeDupl(ByVal base As String, ByVal collection As IEnumerable(Of Object)) As String
		' new_name takes base before the suffix is stripped, so an unused name that already
		' carries "(n)" is returned as it is.
		Dim new_name As String = base
		Dim counter As Integer = 0

		' Se il nome base contiene già un suffisso (n), rimuovi quel suffisso
		Dim match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(base, "^(.*?)(\(\d+\))?$")
		If match.Success Then
			' Group 1 is the text before a trailing "(digits)": "Muro(12)" becomes "Muro". A space
			' before the parenthesis stays part of base.
			base = match.Groups(1).Value
		End If

		' Funzione per controllare se il nome esiste nella collezione
		Dim isDuplicate As Func(Of String, Boolean) = Function(n As String)
							  ' Elements that have a Descr property are compared on its value, and
							  ' all others on ToString. String.Equals here is ordinal and
							  ' case-sensitive, so "muro" does not clash with "Muro".
							  Return collection.Any(Function(el)
														' Se l'elemento ha una proprietà 'Descr', usala per il confronto
														Dim prop As PropertyInfo = el.GetType().GetProperty("Descr")
														If prop IsNot Nothing Then
															Return n.Equals(CStr(prop.GetValue(el)))
														Else
															' Altrimenti usa ToString() come fallback
															Return n.Equals(el.ToString())
														End If
													End Function)
						  End Function
		' Controlla se il nome esiste già e incrementa il suffisso in caso di duplicati
		Do While isDuplicate(new_name)
			' Numbering always restarts at 1, whatever number the original suffix had, so gaps in
			' the sequence are filled first.
			counter += 1
			new_name = String.Format("{0}({1})", base, counter)
		Loop

		Return new_name
	End Function

	''' <summary>
	''' Valid codes are 0 to 9, with 0 meaning horizontal and 9 meaning diffuse. A bSigla of 1
	''' selects the abbreviation, and any other value selects the full name. Example: Index 2 with
	''' bSigla 1 gives "SE", and with bSigla 0 it gives "Sud-Est".
	''' </summary>
	Public Shared Function Sorient(ByVal Index As Integer, ByVal bSigla As Byte) As String
		Dim lista As String() = {"Orizzontale", "Sud", "Sud-Est", "Est", "Nord-Est", "Nord", "Nord-Ovest", "Ovest",
							   "Sud-Ovest", "Diffusa"}
		Dim listaSigla As String() = {"Oriz.", "S", "SE", "E", "NE", "N", "NO", "O", "SO", "Diff."}

		If Index >= 0 AndAlso Index < lista.Length Then
			If bSigla = 1 Then
				Return listaSigla(Index)
			Else
				Return lista(Index)
			End If
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Codes are 1-based from 1 to 5, and the array is indexed with Index - 1, so 3 returns the
	''' third description. Values outside that range return "".
	''' </summary>
	Public Shared Function SclassiVap(ByVal Index As Integer) As String
		If Index < 1 Or Index > 5 Then
			SclassiVap = ""
		Else
			SclassiVap = New String() {"Magazzini per stoccaggio di materiale secco, edifici non occupati", "Uffici, negozi, alloggi con ventilazione meccanica controllata", "Alloggi senza ventilazione meccanica controllata, edifici con indice di affollamento non noto", "Palestre, cucine, mense", "Edifici particolari, per esempio lavanderie, distillerie, piscine"}(Index - 1)
		End If
	End Function

	''' <summary>
	''' Codes 1 to 13 map to the 13 labels through Index - 1, and 0 gives "". The bounds are not
	''' checked as they are in SclassiVap.
	''' </summary>
	Public Shared Function TipoAmbNrisc(ByVal Index As Integer) As String
		If Index = 0 Then
			TipoAmbNrisc = ""
		Else
			TipoAmbNrisc = New String() {"Sottotetto con tasso di ventilazione elevato senza rivestimento con feltro o assito", "Sottotetto con tetto non isolato", "Sottotetto con tetto isolato", "Ambiente con una parete esterna", "Ambiente senza serramenti esterni e con almeno due pareti esterne", "Ambiente con serramenti esterni e con almeno due pareti esterne (per esempio autorimesse)", "Ambiente con tre pareti esterne (per esempio vani scala esterni)", "Piano interrato o seminterrato senza finestre e serramenti esterni", "Piano interrato o seminterrato con finestre e serramenti esterni", "Aree interne di circolazione (senza muri esterni e con ricambio d'aria minore di 0.5 Vol/h", "Aree interne di ventilazione liberamente ventilate", "Controterra", "Vespaio aerato"}(Index - 1)
		End If
	End Function

	''' <summary>
	''' Unlike the other label functions, this one accepts -1. The mapping dictionary is rebuilt on
	''' every call.
	''' </summary>
	Public Shared Function SAmbConf(ByVal Index As Integer) As String
		Dim ambConfMapping As New Dictionary(Of Integer, String) From {
		   {-1, "Controterra"},
		   {0, "Esterno"},
		   {1, "Zona non riscaldata"},
		   {2, "Zona riscaldata"}
	   }

		' Se l'indice è nel dizionario, restituisci il valore, altrimenti una stringa vuota
		If Not ambConfMapping.ContainsKey(Index) Then
			Return ""
		End If

		Return ambConfMapping(Index)
	End Function


End Class
