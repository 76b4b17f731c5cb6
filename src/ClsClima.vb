' Holds the climate data of one locality for an energy calculation and derives from it what the
' rest of the program reads. Those values are monthly and hourly temperatures, vapour pressure,
' humidity, enthalpy, irradiation per orientation, shading factors, heated days, degree-days and
' temperature bins. Data come from a climate database (mConnCli) keyed by province and
' municipality or, when IndNorma is negative, from a user database (mConnCliUte) filled by Excel
' import. Setting Sigla, SiglaRif, ID, IndNorma, IndGG, Alt or a coordinate starts a cascade of
' Sel and Calc methods over shared fields, which stay consistent only through that order. The
' expected order is province, then reference province, then municipality, with latitude set before
' irradiance, shading or bins are read.
Imports System.Data.OleDb
Imports System.Data.SQLite

Public Class ClsClima

#Region "PROPRIETA' PRINCIPALI"

    'NORMA UNI TS 11300
    Protected mIndNorma As Integer = 1 'Norma UNI TS 11300. 0: secondo D.Lgs311  1: secondo UNI 10349-1:2016
    Protected mIndGG As Byte    'solo per software AP
    ''' <summary>
    ''' Set by the IndNorma setter to one of two fixed values depending on whether the new norm is
    ''' 0; it is only exposed through IrrMediaRoma.
    ''' </summary>
    Private mIrrMediaRoma As Double = 180.84

    'LOCALITA'
    Protected mID As Integer                       'identificativo del Comune selezionato
    Protected mSigla As String = ""                'sigla provincia del comune di selezione
    Protected mSiglaRif As String = ""             'sigla provincia di riferimento per i parametri climatici
    Protected mProv As String = ""                 'Provincia
    Protected mComune As String = ""               'Comune di selezione
    Protected mRegione As String = ""              'Regione
    ''' <summary>
    ''' A single space means no zone (degree-days of zero or less) and "---" is set by ApriUte for a
    ''' user locality. CalcGG fills heating periods and factor limits only when this value is a key
    ''' of zone.
    ''' </summary>
    Protected mZc As String = " "                  'Zona climatica
    ''' <summary>
    ''' Per zone: degree-day range (lower, upper) and two 2×2 tables whose rows hold the min and max
    ''' FA and FV factors at the two ends of that range. CalcGG passes mGG and the range ends to
    ''' Interp with them. A and B share the same values, as do E and F. The key order also decides
    ''' which letter CalcGG picks for a degree-day threshold.
    ''' </summary>
    Private ReadOnly zone As New Dictionary(Of String, (Integer, Integer, Double(,), Double(,))) From {
        {"A", (601, 900, {{8.5, 12.8}, {36, 48}}, {{2, 3.6}, {8.2, 12.8}})},
        {"B", (601, 900, {{8.5, 12.8}, {36, 48}}, {{2, 3.6}, {8.2, 12.8}})},
        {"C", (901, 1400, {{12.8, 21.3}, {48, 68}}, {{3.6, 6}, {12.8, 17.3}})},
        {"D", (1401, 2100, {{21.3, 34}, {68, 88}}, {{6, 9.6}, {17.3, 22.5}})},
        {"E", (2101, 3000, {{34, 46.8}, {88, 116}}, {{9.6, 12.7}, {22.5, 31}})},
        {"F", (2101, 3000, {{34, 46.8}, {88, 116}}, {{9.6, 12.7}, {22.5, 31}})}
    }
    Protected mLatGr As Double 'Latitudine di partenza
    Protected mLongGr As Double 'Longitudine gradi di partenza
    Protected mLat As Double 'Latitudine totale
    Protected mLatMin As Integer 'Latitudine primi
    Protected mLongMin As Integer 'Longitudine primi
    Protected mLatSec As Integer 'Latitudine secondi
    Protected mLongSec As Integer 'Longitudine secondi
    Protected mLong As Double 'Longitudine totale
    Protected mFusoOrario As Integer = 1 'fuso orario della nazione in cui si trova il comune selezionato
    Private mTprog As Double 'temperatura invernale di progetto
    Private mTprogRif As Double 'temperatura invernale di progetto di riferimento
    Protected mTme As Double 'temperatura media esterna annuale
    Protected mTmeRisc As Double 'temperatura media esterna nel periodo di riscaldamento
    Private mFC As Double 'Fattore di carico medio
    Private mAltRifProg As Double 'Altezza di riferimento relativ al Tprog (caso indNorma = 0)
    Private mAltCom As Double 'Altezza s.l.m del comune di calcolo specifico
    Protected mAlt As Double 'altezza s.l.m
    Protected mAltRif As Double 'altezza di riferimento
    ''' <summary>
    ''' Reciprocal of the province's delta column, or 1 when that column is 0; CalcT multiplies
    ''' every altitude difference by it.
    ''' </summary>
    Protected mDelta As Double 'Gradiente termico
    Private mRhoA As Double 'densità dell'aria [kg/m3]
    Private mIstat As String = "" 'Codice ISTAT del Comune
    Private mCodCat As String = "" 'Codice catastale del Comune

    'PERIODO DI RISCALDAMENTO
    Protected mIms As Double 'irradianza media invernale
    ''' <summary>
    ''' Heated days per month, index 1 to 12. The constructor fills January, February and December
    ''' with whole months, CalcGG overwrites March, April, October and November from the zone's
    ''' heating dates, and May to September stay 0.
    ''' </summary>
    Private ReadOnly mRisc(12) As Integer 'giorni di riscaldamento per mese
    ''' <summary>
    ''' Heating period length in days, set by CalcGG; while it is 0, CalcTme reports TmeRisc as 0.
    ''' </summary>
    Private mDrisc As Integer 'giorni di riscaldamento
    Private mRiscGiornoIni As Integer 'Giorno di inizio periodo reale di riscaldamento a peso dinamico
    Private mRiscGiornoFin As Integer 'Giorno di fine periodo reale di riscaldamento a peso dinamico
    Private mRiscMeseIni As Integer 'Mese di inizio periodo reale di riscaldamento a peso dinamico
    Private mRiscMeseFin As Integer 'Mese di fine periodo reale di riscaldamento a peso dinamico

    'TEMPERATURE
    Protected ReadOnly mTe(12) As Double 'temperatura esterna corrente
    Protected mTeRif(12) As Double 'temperatura esterna riferimento
    ''' <summary>
    ''' Orientation slot 0 holds global (direct plus diffuse) irradiation in the loaders that build
    ''' it, such as ApriUte and the second path of LeggiIrr.
    ''' </summary>
    Protected mIrr(12, 8) As Double 'irradiazione media giornaliera sulla superficie [kW/day], indice i per il mese da 1 a 12, index o per l'orientamento
    Protected mIrrDir(12) As Double 'irradiazione media giornaliera sulla superficie [kW/day]
    Protected mIrrDiff(12) As Double 'irradiazione media giornaliera sulla superficie [kW/day]
    Private ReadOnly mTeTerra(12) As Double 'temperatura del terreno [°C]
    Private ReadOnly mPressTerra(12) As Double 'Pressione di saturazione del terreno [Pa]
    Private ReadOnly mTsky(12) As Double 'temperatura equivalente di cielo [°C]
    Private ReadOnly mHr(12) As Double 'analogo dell'irradiazione [W/m2]
    Protected ReadOnly mTempOraCG(24, 12) As Double 'Temperatura operante nelle ore di occupazione nel caso di funzionamento con il calcolo giornaliero, indici: 1=ora, 2=mese
    Protected ReadOnly mDeltaT(12) As Double 'Delta termico rispetto al valor medio giornaliero
    Protected ReadOnly mPh(24, 12) As Double 'rapporto tra la temperatura oraria e la media giornaliera, indice di riga j indica l'ora, quello di colonna i indica il mese
    Private mZonaR As String = "A" 'Zona Ripartita
    Private ReadOnly mFshut(12) As Double 'Fattore di spegnimento (periodo giornata invernale) (per ogni mese)
    Private ReadOnly mTint As Double = 20 'temperatura interna invernale
    Private ReadOnly mTintE As Double = 26 'temperatura estiva
    Protected mAlbedo As Double = 0.2  'Coefficiente di riflessione

    'EDIFICIO
    Protected mGG As Double 'gradi giorno della citta'
    ''' <summary>
    ''' CalcGG uses this value when mIndGG is 0 and mGGrifN for any other value.
    ''' </summary>
    Private mGGrif As Double 'gradi giorno di riferimento
    Private mGGrifN As Double 'gradi giorno di riferimento UNI 10349-1
    Private mFAmin As Double 'Fattore di forma minimo
    Private mFAmax As Double 'Fattore di forma massimo
    Private mFVmin As Double 'Fattore volumetrico minimo
    Private mFVmax As Double 'Fattore volumetrico massimo

    'DATI AMBIENTALI
    Protected mVvent(12) As Double 'Velocità media mensile del vento m/sec
    ''' <summary>
    ''' Taken from the province row: column ventoN under norm 1, column vento otherwise.
    ''' </summary>
    Protected mVventM As Double
    Protected mPressRif(12) As Double 'Pressione parziale del vapor d'acqua di riferimento [Pa]
    Private ReadOnly mPress(12) As Double 'Pressione parziale del vapor d'acqua [Pa]
    Protected mUrel(12) As Double 'Umidità relativa media mensile (valori compresi tra 0 e 1)
    Private ReadOnly mH(12) As Double 'Contenuto entalpico media mensile [kJ/kg]
    Private mConnCli As OleDbConnection 'connessione al dbs climate
    Private mConnCliUte As OleDbConnection 'connessione al dbsClima
    ''' <summary>
    ''' Filled in the constructor from declinations in degrees, converted to radians.
    ''' </summary>
    Private ReadOnly mDeltaSol(12) As Double 'angolo solare di declinazione, indici 1-12
    ''' <summary>
    ''' Filled by CalcOmega in radians; IrradiazioneGiorno treats a zero January value as never
    ''' loaded and returns zeros.
    ''' </summary>
    Private ReadOnly mOmegaSol(12) As Double 'angolo solare all'alba, indici 1-12
    ''' <summary>
    ''' The Boolean is False when IndNorma goes from negative to non-negative and Nothing when ID
    ''' changes while IndNorma is negative. The handler always receives the user database
    ''' connection.
    ''' </summary>
    Public Event ApriClima As Action(Of Boolean?, OleDbConnection)

    ''' <summary>
    ''' Province 1 is the selected province and province 2 the reference province. When IndNorma is
    ''' 0, CalcIrr interpolates mIms, mIrr and mIrrDiff between them by latitude. SelSigla makes
    ''' mLatProv2 equal to mLatProv1 until SelSiglaRif reads the reference province.
    ''' </summary>
    Private mLatGrProv1 As Integer 'Latitudine di partenza
    Private mLatGrProv2 As Integer 'Latitudine di partenza
    Private mLatMinProv1 As Integer 'Latitudine primi
    Private mLatMinProv2 As Integer 'Latitudine primi
    Private mLatSecProv1 As Integer 'Latitudine secondi
    Private mLatSecProv2 As Integer 'Latitudine secondi
    Private mLatProv1 As Double 'Latitudine totale provincia 1
    Private mLatProv2 As Double 'Latitudine totale provincia 2
    Private mImsProv1 As Double 'Irradianza media invernale provincia1 [kW/day]
    Private mImsProv2 As Double 'Irradianza media invernale provincia1 [kW/day]
    Private mIrrProv1(12, 8) As Double 'Irradianza provincia1 [kW/day]
    Private mIrrProv2(12, 8) As Double 'Irradianza provincia1 [kW/day]
    Private mIrrDiffProv1(12) As Double 'Irradianza diffusa provincia1 [kW/day]
    Private mIrrDiffProv2(12) As Double 'Irradianza diffusa provincia2 [kW/day]

    Private mTmaxRif As Double 'Temperatura massima di progetto
    Protected mTmax As Double 'Temperatura massima locale
    Protected mDeltaEst As Double 'Escursione termina estiva
    ''' <summary>
    ''' Hourly summer attenuation factors for indexes 0 to 24, assigned once in the constructor;
    ''' CalcTora subtracts F(k)·mDeltaEst from mTmax for each hour.
    ''' </summary>
    Protected ReadOnly F(24) As Double 'Fattore di attenuazione estiva relativo all'ora del giorno
    Protected ReadOnly mTempOraEst(24) As Double 'Flusso estivo dovuto alla temperatura dell'aria esterna [°C]

    Public ReadOnly Property ConnCli As OleDbConnection
        Get
            Return mConnCli
        End Get
    End Property

    Public ReadOnly Property ConnCliUte As OleDbConnection
        Get
            Return mConnCliUte
        End Get
    End Property

    ''' <summary>
    ''' Writes the selection (province codes, municipality ID, altitude, norm and degree-day choice)
    ''' as a new row of table clima. It then stores the coordinates with two UPDATE statements, each
    ''' in its own Try. A failure in either, such as a table without those columns, is ignored and
    ''' the inserted row stays.
    ''' </summary>
    Public Overridable Sub Salva(cnn As OleDbConnection)
        Dim cmd As New OleDbCommand("", cnn) With {.CommandText = "INSERT INTO clima (sigla, siglaRif, IDcom, alt, indNorma, indGG) VALUES (@sigla, @siglaRif, @IDcom, @alt, @indNorma, @indGG)"}
        With cmd.Parameters
            .AddWithValue("@sigla", Sigla)
            .AddWithValue("@siglaRif", SiglaRif)
            .AddWithValue("@IDcom", ID)
            .AddWithValue("@alt", Alt)
            .AddWithValue("@indNorma", IndNorma)
            .AddWithValue("@indGG", IndGG)
        End With
        cmd.ExecuteNonQuery()

        Try
            cmd.CommandText = "UPDATE clima SET latGr=@latGr, latMin=@latMin, longGr=@longGr, longMin=@longMin"
            With cmd.Parameters
                ' The command is reused, and OleDb binds parameters by position, so leftover
                ' parameters would be bound to the new placeholders.
                .Clear()
                .AddWithValue("@latGr", LatGr)
                .AddWithValue("@latMin", LatMin)
                .AddWithValue("@longGr", LongGr)
                .AddWithValue("@longMin", LongMin)
            End With
            cmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            cmd.CommandText = "UPDATE clima SET latSec=@latSec, longSec=@longSec"
            With cmd.Parameters
                .Clear()
                .AddWithValue("@latSec", LatSec)
                .AddWithValue("@longSec", LongSec)
            End With
            cmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Picks the table to read: clima by default, replaced by edificio and then by prog when that
    ''' table has a sigla column, so the last match in the list wins. Only the first row is read and
    ''' handed to Apri(IDataReader).
    ''' </summary>
    Public Overridable Sub Apri(cnn As OleDbConnection)
        Dim tabelle As String() = {"edificio", "prog"}
        Dim nomeTab As String = "clima"
        Dim dr As OleDbDataReader
        For Each tabella In tabelle
            ' The restrictions are catalog, schema, table and column, so a non-empty result means
            ' the column exists in that table.
            Dim schema As DataTable = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, tabella, "sigla"})
            If schema IsNot Nothing AndAlso schema.Rows.Count > 0 Then
                nomeTab = tabella
            End If
        Next
        Dim cmd As New OleDbCommand(String.Format("SELECT * FROM {0}", nomeTab), cnn)
        dr = cmd.ExecuteReader()
        dr.Read()
        Apri(dr)
        dr.Close()
    End Sub

    ''' <summary>
    ''' Same table choice as the OleDb overload, made through the SQLite "Columns" schema
    ''' collection.
    ''' </summary>
    Public Overridable Sub Apri(cnn As SQLiteConnection)
        Dim tabelle As String() = {"edificio", "prog"}
        Dim nomeTab As String = "clima"
        Dim dr As SQLiteDataReader
        For Each tabella In tabelle
            Dim schema As DataTable = cnn.GetSchema("Columns", New String() {Nothing, Nothing, tabella, "sigla"})
            If schema IsNot Nothing AndAlso schema.Rows.Count > 0 Then
                nomeTab = tabella
            End If
        Next
        dr = New SQLiteCommand(String.Format("SELECT * FROM {0}", nomeTab), cnn).ExecuteReader()
        dr.Read()
        Apri(dr)
        dr.Close()
    End Sub

    ''' <summary>
    ''' Restores a saved selection from the current row and then recomputes coordinates,
    ''' degree-days, temperatures and air density. The reader must already be positioned on a row.
    ''' </summary>
    Public Overridable Sub Apri(DR As IDataReader)
        ' Both go through their setters, which already reload province data under the norm in
        ' effect before indNorma is read below. The Sel calls further down reload it under the
        ' stored norm.
        Sigla = DR("sigla").ToString
        SiglaRif = DR("siglaRif").ToString
        ' Rows without an IDcom column fall back to IDcomune.
        Try
            mID = CInt(DR("IDcom"))
        Catch
            mID = CInt(DR("IDcomune"))
        End Try
        ' Missing norm columns leave the current values. The fields are written directly,
        ' bypassing the IndNorma and IndGG setters and their reloads.
        Try
            mIndNorma = CInt(DR("indNorma"))
            mIndGG = CByte(DR("indGG"))
        Catch ex As Exception
        End Try

        ' A negative norm marks a user locality, so the database lookups and the altitude and
        ' coordinate columns are skipped; only the recomputations at the end run, on the fields as
        ' they are.
        If IndNorma >= 0 Then
            SelSigla()
            SelSiglaRif()
            SelComune()

            ' Stored altitude and coordinates override what SelComune loaded. Altitude is written
            ' to the field, so degree-days and temperatures follow it only through the CalcGG and
            ' CalcT calls at the end.
            mAlt = CDbl(DR("alt"))
            Try
                mLatGr = CDbl(DR("latGr"))
                mLatMin = CInt(DR("latMin"))
                mLongGr = CDbl(DR("longGr"))
                mLongMin = CInt(DR("longMin"))
            Catch ex As Exception
            End Try
            Try
                mLatSec = CInt(DR("latSec"))
                mLongSec = CInt(DR("longSec"))
            Catch ex As Exception
            End Try
        End If

        ' CalcLat also reloads sun angles, shading and hourly irradiance for the latitude, so it
        ' runs before anything reads them.
        CalcLat()
        CalcLong()
        CalcGG()
        CalcT()
        CalcRhoA()
    End Sub

    ''' <summary>
    ''' Creates the monthly table in the user database, one row per locality and month. Each row
    ''' holds temperature, diffuse and direct irradiation, eight orientation values, vapour
    ''' pressure, humidity and wind.
    ''' </summary>
    Private Sub CreaTab(cnn As OleDbConnection)
        Dim sql As String = "CREATE TABLE datiMensili (" & vbCrLf &
            "        IDloc INT DEFAULT 0," & vbCrLf &
            "        mese INT DEFAULT 0," & vbCrLf &
            "        temp DOUBLE DEFAULT 0," & vbCrLf &
            "        radDif DOUBLE DEFAULT 0," & vbCrLf &
            "        radDir DOUBLE DEFAULT 0," & vbCrLf &
            "        rad1 DOUBLE DEFAULT 0," & vbCrLf &
            "        rad2 DOUBLE DEFAULT 0," & vbCrLf &
            "        rad3 DOUBLE DEFAULT 0," & vbCrLf &
            "        rad4 DOUBLE DEFAULT 0," & vbCrLf &
            "        rad5 DOUBLE DEFAULT 0," & vbCrLf &
            "        rad6 DOUBLE DEFAULT 0," & vbCrLf &
            "        rad7 DOUBLE DEFAULT 0," & vbCrLf &
            "        rad8 DOUBLE DEFAULT 0," & vbCrLf &
            "        press DOUBLE DEFAULT 0," & vbCrLf &
            "        uRel DOUBLE DEFAULT 0," & vbCrLf &
            "        vVent DOUBLE DEFAULT 0)"
        Dim cmd As New OleDbCommand(sql, cnn)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Asks for an Excel file and opens the import form with the chosen path in its Tag. Returns
    ''' False only when the file dialog is cancelled or yields no name, and True once the form
    ''' closes, whatever happened inside it.
    ''' </summary>
    Public Overridable Function Importa() As Boolean
        Dim ofd As New OpenFileDialog() With {.Filter = "File EXCEL|*.xlsx;*.xls;*.xlsm;*.xltx;*.xltm"}
        If ofd.ShowDialog() = DialogResult.Cancel Then
            Return False
        End If
        Dim nomeFile As String = ofd.FileName
        If String.IsNullOrEmpty(nomeFile) Then
            Return False
        End If
        Dim frm As New FrmImportaExcel() With {.Tag = nomeFile}
        frm.ShowDialog()
        Return True
    End Function

    ''' <summary>
    ''' Copies twelve monthly values per selected quantity from dt into the climate arrays, derives
    ''' missing pressure or humidity, then saves a new user locality. dati(i) pairs a selected flag
    ''' with a 1-based column number for the quantity at position i of fm. dati must therefore
    ''' follow fm's order and have no more than its 15 entries.
    ''' </summary>
    Public Overridable Sub Importa(dt As DataTable, importIni As Integer, dati As (Boolean, Integer)(), ByRef prg As ProgressBar, ByRef lbl As Label)
        Application.UseWaitCursor = True

        ' Setter order fixes the meaning of dati positions: 0 temperature, 1 direct, 2 diffuse, 3
        ' to 11 orientation slots 0 to 8, 12 vapour pressure, 13 humidity, 14 wind. Humidity below
        ' 1 is taken as a fraction and anything else as a percentage, so 0.65 and 65 both give
        ' 0.65, while exactly 1 becomes 0.01.
        Dim fm As Action(Of Integer, Double)() = {
            Sub(k As Integer, v As Double) mTeRif(k) = v,
            Sub(k As Integer, v As Double) mIrrDir(k) = v,
            Sub(k As Integer, v As Double) mIrrDiff(k) = v,
            Sub(k As Integer, v As Double) Irr(k, 0) = v,
            Sub(k As Integer, v As Double) Irr(k, 1) = v,
            Sub(k As Integer, v As Double) Irr(k, 2) = v,
            Sub(k As Integer, v As Double) Irr(k, 3) = v,
            Sub(k As Integer, v As Double) Irr(k, 4) = v,
            Sub(k As Integer, v As Double) Irr(k, 5) = v,
            Sub(k As Integer, v As Double) Irr(k, 6) = v,
            Sub(k As Integer, v As Double) Irr(k, 7) = v,
            Sub(k As Integer, v As Double) Irr(k, 8) = v,
            Sub(k As Integer, v As Double) mPressRif(k) = v,
            Sub(k As Integer, v As Double) mUrel(k) = If(v < 1, v, v / 100),
            Sub(k As Integer, v As Double) mVvent(k) = v
        }

        ' Setters are paired with positions before filtering, so a deselected entry never shifts
        ' the setters of the entries after it.
        Dim lista = dati.Select(Function(d, idx) New With {.bSel = d.Item1, .col = d.Item2, .act = fm(idx)}).
                         Where(Function(x) x.bSel).
                         Select(Function(x) (x.col, x.act)).ToList()

        Dim cont As Integer = 0
        prg.Value = 0
        ' The bar counts single cells: twelve months for each selected quantity.
        prg.Maximum = 12 * lista.Count
        For Each dato In lista
            For j = 1 To 12
                ' importIni is the 1-based sheet row of January and dt rows are 0-based, so month
                ' j reads row importIni + j − 2. With importIni 3, January is row 2 and December
                ' row 13. Column numbers are 1-based as well.
                Dim cella As Object = dt.Rows(importIni + j - 2)(dato.Item1 - 1)
                ' Non-numeric cells, blanks included, become 0 instead of stopping the import.
                Dim valore As Double = If(IsNumeric(cella), CDbl(cella), 0)
                dato.Item2.Invoke(j, valore)
                cont += 1
                ' Refreshes the bar every 100 cells and at the last one; DoEvents lets the form
                ' repaint while the loop runs.
                If cont Mod 100 = 0 OrElse cont = prg.Maximum Then
                    prg.Value = cont
                    lbl.Text = String.Format("Importazione {0:0}%", 100 * cont / prg.Maximum)
                    Application.DoEvents()
                End If
            Next
        Next

        Try
            ' All flags are passed, not only the selected ones, because positions 12 and 13 tell
            ' CalcolaDatiImport whether pressure and humidity came from the file. On failure the
            ' error is shown and the method returns before saving; the arrays keep the imported
            ' values.
            CalcolaDatiImport(dati.Select(Function(x) x.Item1).ToArray())
        Catch ex As Exception
            MessageBox.Show("Errore nel calcolo dei dati: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.UseWaitCursor = False
            Exit Sub
        End Try

        SalvaDatiImport(prg, lbl)
        Application.UseWaitCursor = False
    End Sub

    ''' <summary>
    ''' Recomputes the derived coordinates and fills whichever of vapour pressure and humidity was
    ''' not imported. When both are missing, pressure is computed from the humidity array as it
    ''' stands.
    ''' </summary>
    Public Overridable Sub CalcolaDatiImport(bDato As Boolean())
        CalcLat()
        CalcLong()
        If Not bDato(12) OrElse Not bDato(13) Then
            CalcPressUR(bDato(12))
        End If
    End Sub

    ''' <summary>
    ''' With pressure known, humidity is pressure divided by saturation pressure at the reference
    ''' temperature; otherwise pressure is humidity times that saturation pressure. Both use mTeRif,
    ''' so temperatures must be imported first.
    ''' </summary>
    Public Overridable Sub CalcPressUR(bPressNota As Boolean)
        Dim calc As Action(Of Integer) = If(bPressNota,
            Sub(i As Integer) mUrel(i) = mPressRif(i) / ZenvozoUtil.PressSat(mTeRif(i), 0),
            Sub(i As Integer) mPressRif(i) = mUrel(i) * ZenvozoUtil.PressSat(mTeRif(i), 0))
        For i = 1 To 12
            calc.Invoke(i)
        Next
    End Sub

    ''' <summary>
    ''' Stores the imported data as a new locality in the user database. It creates datiMensili if
    ''' absent, takes the name returned by NomeDupl for the current name and the stored ones, and
    ''' sets the ID to one more than the largest IDloc before calling SalvaUte.
    ''' </summary>
    Public Overridable Sub SalvaDatiImport(ByRef prg As ProgressBar, ByRef lbl As Label)
        Dim schema As DataTable = ConnCliUte.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, "datiMensili", "TABLE"})
        If schema Is Nothing OrElse schema.Rows.Count = 0 Then
            CreaTab(ConnCliUte)
        End If

        Try
            Dim nomi As New List(Of Object)
            Dim cmd As New OleDbCommand("SELECT nome FROM localita", ConnCliUte)
            Dim nome As String
            Using dr As OleDbDataReader = cmd.ExecuteReader()
                While dr.Read()
                    ' NomeDupl receives anonymous objects with a Descr member, one per stored
                    ' locality name.
                    nomi.Add(New With {.Descr = dr("nome").ToString})
                End While
            End Using
            nome = ZenvozoStringhe.NomeDupl(mComune, nomi)

            cmd.CommandText = "SELECT MAX(IDloc) FROM localita"
            Try
                ' On an empty table MAX returns a database null; CInt then throws and the ID
                ' becomes 1.
                mID = CInt(cmd.ExecuteScalar()) + 1
            Catch ex As Exception
                mID = 1
            End Try

            mComune = nome
            SalvaUte(ConnCliUte)

            prg.Value = 0
            prg.Maximum = 12
            ' Runs after SalvaUte has already saved; it only moves the bar from 0 to 12 for
            ' display.
            For j = 0 To 12
                prg.Value = j
                lbl.Text = String.Format("Salvataggio {0:0}%", 100 * j / 12)
                Application.DoEvents()
            Next
            prg.Value = prg.Maximum
            MessageBox.Show("Importazione completata")
        Catch ex As Exception
            MessageBox.Show("Errore nel salvataggio dati: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the locality row and its twelve monthly rows in one transaction, rolling back and
    ''' showing the error if any insert fails. IDloc comes from ID, so it must be set first, as
    ''' SalvaDatiImport does.
    ''' </summary>
    Public Overridable Sub SalvaUte(cnn As OleDbConnection)
        Dim tr As OleDbTransaction = cnn.BeginTransaction()
        Dim cmd As New OleDbCommand("", cnn, tr)

        ' When localita has no latSec column, both seconds columns are added before the inserts.
        Dim schema As DataTable = ConnCliUte.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "localita", "latSec"})
        If schema Is Nothing OrElse schema.Rows.Count = 0 Then
            cmd.CommandText = "ALTER TABLE localita ADD latSec INTEGER DEFAULT 0, longSec INTEGER DEFAULT 0"
            cmd.ExecuteNonQuery()
        End If

        Try
            cmd.CommandText = "INSERT INTO localita (IDloc, nome, latGr, latMin, latSec, longGr, longMin, longSec, alt, fuso) VALUES (@IDloc, @nome, @latGr, @latMin, @latSec, @longGr, @longMin, @longSec, @alt, @fuso)"
            ' OleDb binds parameters by position, not by name, so this list must follow the column
            ' order of the INSERT text.
            cmd.Parameters.AddRange(New OleDbParameter() {
                New OleDbParameter("IDloc", ID),
                New OleDbParameter("nome", mComune),
                New OleDbParameter("latGr", mLatGr),
                New OleDbParameter("latMin", mLatMin),
                New OleDbParameter("latSec", mLatSec),
                New OleDbParameter("longGr", mLongGr),
                New OleDbParameter("longMin", mLongMin),
                New OleDbParameter("longSec", mLongSec),
                New OleDbParameter("alt", mAlt),
                New OleDbParameter("fuso", mFusoOrario)})
            cmd.ExecuteNonQuery()

            For mese As Integer = 1 To 12
                cmd.CommandText = "INSERT INTO datiMensili (IDloc, mese, temp, radDif, radDir, rad1, rad2, rad3, rad4, rad5, rad6, rad7, rad8, press, uRel, vVent) VALUES (@IDloc, @mese, @temp, @radDif, @radDir, @rad1, @rad2, @rad3, @rad4, @rad5, @rad6, @rad7, @rad8, @press, @uRel, @vVent)"
                With cmd.Parameters
                    ' Clear drops the locality parameters and the previous month's values before
                    ' each month's set is added.
                    .Clear()
                    .AddWithValue("@IDloc", ID)
                    .AddWithValue("@mese", mese)
                    .AddWithValue("@temp", mTeRif(mese))
                    .AddWithValue("@radDif", mIrrDiff(mese))
                    .AddWithValue("@radDir", mIrrDir(mese))
                    For j = 1 To 8
                        .AddWithValue("@rad" & j, mIrr(mese, j))
                    Next
                    .AddWithValue("@press", mPressRif(mese))
                    ' Humidity is stored as a percentage; ApriUte divides by 100 when reading it
                    ' back.
                    .AddWithValue("@uRel", mUrel(mese) * 100)
                    .AddWithValue("@vVent", mVvent(mese))
                End With
                cmd.ExecuteNonQuery()
            Next
            tr.Commit()
        Catch ex As Exception
            tr.Rollback()
            MessageBox.Show("Errore nel salvataggio dati: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads user locality _ID by writing the fields directly. Norm −1 marks a user locality, zone
    ''' "---" and GG 0 stand for missing degree-day data, and monthly values become both reference
    ''' and current arrays, so no altitude correction applies. The monthly query runs even when no
    ''' locality row matched.
    ''' </summary>
    Public Overridable Sub ApriUte(cnn As OleDbConnection, _ID As Integer)
        Dim cmd As New OleDbCommand(String.Format("SELECT * FROM localita WHERE IDloc={0}", _ID), cnn)
        Dim dr As OleDbDataReader = cmd.ExecuteReader()
        If dr.Read() Then
            mIndNorma = -1
            mZc = "---"
            mID = _ID
            mGG = 0
            mComune = dr("nome").ToString
            mLatGr = CInt(dr("latGr"))
            mLatMin = CInt(dr("latMin"))
            mLongGr = CInt(dr("longGr"))
            mLongMin = CInt(dr("longMin"))
            mAlt = CDbl(dr("alt"))
            ' Seconds columns are optional; when one is missing, the previous values are kept.
            Try
                mLatSec = CInt(dr("latSec"))
                mLongSec = CInt(dr("longSec"))
            Catch ex As Exception
            End Try
            ' Sun angles, shading and hourly irradiance are reloaded for the stored latitude.
            CalcLat()
            CalcLong()
            Try
                mFusoOrario = CInt(dr("fuso"))
            Catch ex As Exception
            End Try
        End If
        dr.Close()

        cmd.CommandText = String.Format("SELECT * FROM datiMensili WHERE IDloc={0} ORDER BY mese", _ID)
        dr = cmd.ExecuteReader()
        While dr.Read()
            Dim mese As Integer = CInt(dr("mese"))
            mTeRif(mese) = CDbl(dr("temp"))
            mTe(mese) = mTeRif(mese)
            mIrrDiff(mese) = CDbl(dr("radDif"))
            mIrrDir(mese) = CDbl(dr("radDir"))
            For j = 1 To 8
                mIrr(mese, j) = CDbl(dr("rad" & j))
            Next
            mPressRif(mese) = CDbl(dr("press"))
            mPress(mese) = mPressRif(mese)
            mUrel(mese) = CDbl(dr("uRel")) / 100
            mVvent(mese) = CDbl(dr("vVent"))
            ' Slot 0 is rebuilt as global irradiation, because only diffuse, direct and slots 1 to
            ' 8 are stored.
            mIrr(mese, 0) = mIrrDiff(mese) + mIrrDir(mese)
        End While
        dr.Close()
    End Sub

    ''' <summary>
    ''' Interpolates irradiation between the selected province (Prov1) and the reference province
    ''' (Prov2) by passing mLat and the two province latitudes to Interp. With indMese 0 it
    ''' refreshes mIms, every month in orientation slots 0 to 8, and diffuse irradiation. With a
    ''' month given it refreshes mIms and that single cell.
    ''' </summary>
    Private Sub CalcIrr(Optional indMese As Integer = 0, Optional indOrient As Integer = 0)
        mIms = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mImsProv1, mImsProv2)
        If indMese = 0 Then
            For i = 1 To 12
                For j = 0 To 8
                    mIrr(i, j) = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mIrrProv1(i, j), mIrrProv2(i, j))
                Next
                mIrrDiff(i) = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mIrrDiffProv1(i), mIrrDiffProv2(i))
            Next
            Exit Sub
        End If
        mIrr(indMese, indOrient) = ZenvozoUtil.Interp(mLat, mLatProv1, mLatProv2, mIrrProv1(indMese, indOrient), mIrrProv2(indMese, indOrient))
    End Sub

    ''' <summary>
    ''' Fills mIrrOra with hourly irradiation for nine orientations, read from table IrrOra at the
    ''' two tabulated latitudes around mLat and interpolated. The pair is chosen by the first of 40,
    ''' 42 and 44 not below mLat: 41.3 gives (40, 42), 39 gives (38, 40), and anything above 44
    ''' gives (44, 46). Negative results are clamped to 0.
    ''' </summary>
    Private Sub CalcIrrOra()
        Dim lat1%, lat2%
        Dim irr1(8) As Double
        Dim irr2(8) As Double
        Dim limLat As Integer() = {40, 42, 44}
        Dim coppieLat() As (Integer, Integer) = {(38, 40), (40, 42), (42, 44), (44, 46)}
        Dim ind = Array.FindIndex(limLat, Function(l) mLat <= l)
        If ind = -1 Then ind = coppieLat.Length - 1
        lat1 = coppieLat(ind).Item1
        lat2 = coppieLat(ind).Item2

        Dim cmd As New OleDbCommand() With {
            .Connection = mConnCli,
            .CommandText = String.Format("SELECT * FROM IrrOra WHERE latit={0} OR latit={1} ORDER BY ora,latit", lat1, lat2)}
        Dim dr As OleDbDataReader = cmd.ExecuteReader()
        ' Rows are ordered by hour and then latitude, so each hour comes as a pair: first lat1,
        ' then lat2. Orientations 0 to 8 start at column 2.
        While dr.Read()
            For n = 0 To 8
                irr1(n) = CDbl(dr(n + 2))
            Next
            dr.Read()
            For o = 0 To 8
                irr2(o) = CDbl(dr(o + 2))
                mIrrOra(CInt(dr("ora")), o) = ZenvozoUtil.Interp(mLat, lat1, lat2, irr1(o), irr2(o))
                If mIrrOra(CInt(dr("ora")), o) < 0 Then
                    mIrrOra(CInt(dr("ora")), o) = 0
                End If
            Next
        End While
        dr.Close()
    End Sub

    'Readonly
    Public ReadOnly Property Tmax As Double
        Get
            Return mTmax
        End Get
    End Property

    ''' <summary>
    ''' Indexed by hour 0 to 24 and orientation 0 to 8; CalcIrrOra refills it whenever CalcLat runs.
    ''' </summary>
    Private ReadOnly mIrrOra(24, 8) As Double

    ''' <summary>
    ''' Default property of the class; a negative orientation returns 0 instead of indexing the
    ''' array.
    ''' </summary>
    Default Public ReadOnly Property IrrOra(indOra As Integer, indOrient As Integer) As Double
        Get
            If indOrient < 0 Then
                Return 0
            End If
            Return mIrrOra(indOra, indOrient)
        End Get
    End Property

    ''' <summary>
    ''' Bin hours per month (1 to 12) and temperature bin, stored at offset bin − mBinMin. mTbinH
    ''' spreads 24 hours over each heated day of the month and mTbinW over every day of the month.
    ''' </summary>
    Private mTbinH(,) As Double
    Private mTbinW(,) As Double
    Private mBinMin As Integer
    Private mBinMax As Integer

    Public ReadOnly Property BinMin As Integer
        Get
            Return mBinMin
        End Get
    End Property

    Public ReadOnly Property BinMax As Integer
        Get
            Return mBinMax
        End Get
    End Property

    ''' <summary>
    ''' bin is the offset from BinMin, not the temperature: the bin for temperature BinMin + 2 is
    ''' index 2.
    ''' </summary>
    Public ReadOnly Property TbinH(indMese As Integer, bin As Integer) As Double
        Get
            Return mTbinH(indMese, bin)
        End Get
    End Property

    Public ReadOnly Property TbinW(indMese As Integer, bin As Integer) As Double
        Get
            Return mTbinW(indMese, bin)
        End Get
    End Property

    ''' <summary>
    ''' Builds monthly temperature bins from a normal density centred on each monthly mean mTe. The
    ''' spread sigma grows with global irradiation; January gets a correction res based on its gap
    ''' to the design temperature, and February and December get half of it. The bin range runs from
    ''' near January's mean down, and from near July's mean up, as far as the density stays above
    ''' limInf.
    ''' </summary>
    Private Sub CalcBin()
        Dim sigma(12) As Double
        Dim res As Double = -0.502 - 0.15825 * (mTe(1) - mTprog) + 0.06375 * (mTe(1) - mTprog) ^ 2 - 0.16 * mIrr(1, 0) * 3.6

        For i% = 1 To 12
            ' sigma = 1.8 + 0.576 × global irradiation, so 2.5 in slot 0 gives 3.24 before the
            ' winter correction.
            sigma(i) = 1.8 + mIrr(i, 0) * 3.6 * 0.16
            If i = 1 Then
                sigma(i) += res
            ElseIf i = 2 Or i = 12 Then
                sigma(i) += res / 2
            End If
        Next

        Dim limInf As Double = 0.015
        ' Steps down from January's rounded mean while the density stays above limInf, then steps
        ' back once it falls below, leaving the last bin above the limit. With mean 5 and sigma 2
        ' the density is 0.027 at 1 and 0.0088 at 0, so mBinMin is 1.
        mBinMin = CInt(mTe(1))
        Dim dens As Double = KbinMese(mBinMin, 1, sigma(1))
        While dens > limInf
            mBinMin -= 1
            dens = KbinMese(mBinMin, 1, sigma(1))
            If dens < limInf Then
                mBinMin += 1
            End If
        End While

        ' Same search upward from July's rounded mean, for the warm end of the range.
        mBinMax = CInt(mTe(7))
        dens = KbinMese(mBinMax, 7, sigma(7))
        While dens > limInf
            mBinMax += 1
            dens = KbinMese(mBinMax, 7, sigma(7))
            If dens < limInf Then
                mBinMax -= 1
            End If
        End While

        ' One column per bin, from offset 0 to mBinMax − mBinMin; earlier contents are discarded.
        ReDim mTbinH(12, mBinMax - mBinMin)
        ReDim mTbinW(12, mBinMax - mBinMin)
        For i% = 1 To 12
            Dim somma As Double = 0
            For bin = mBinMin To mBinMax
                dens = KbinMese(bin, i, sigma(i))
                ' Bins below the limit stay 0, and somma sums only the kept densities.
                If dens > limInf Then
                    somma += dens
                    mTbinH(i, bin - mBinMin) = dens * 24 * Risc(i)
                    mTbinW(i, bin - mBinMin) = dens * 24 * ZenvozoUtil.GiorniMese(i)
                End If
            Next
            ' Normalising makes each month's row sum to 24 × Risc hours for TbinH and to 24 × days
            ' in the month for TbinW. For example, 31 heated days give 744 hours. If no bin passes
            ' the limit, somma is 0 and the whole row becomes NaN.
            For bin = mBinMin To mBinMax
                mTbinH(i, bin - mBinMin) /= somma
                mTbinW(i, bin - mBinMin) /= somma
            Next
        Next

    End Sub

    ''' <summary>
    ''' Normal probability density at temperature bin for the month's mean mTe and the given sigma.
    ''' At the mean with sigma 2 it is about 0.1995.
    ''' </summary>
    Private Function KbinMese(bin As Integer, mese As Integer, sigma As Double) As Double
        Return Math.Exp(-0.5 * (bin - mTe(mese)) ^ 2 / sigma ^ 2) / (sigma * Math.Sqrt(2 * Math.PI))
    End Function

    ''' <summary>
    ''' Loads horizon (Fhor), overhang (Fov) and fin (Ffin) shading factors at the two tabulated
    ''' latitudes around mLat and interpolates them into the class arrays. It then loads the diffuse
    ''' factors of the three kinds from table Fdiff. The pair is chosen from 38, 40, 42 and 44: 37
    ''' gives (36, 38), 41 gives (40, 42), and anything above 44 stays (42, 44).
    ''' </summary>
    Private Sub CalcolaOmbre()
        Dim latIns(12, 8, 4) As Double
        Dim latBase(12, 8, 4) As Double
        Dim cmd As New OleDbCommand
        Dim dr As OleDbDataReader
        Dim lat%(), lat1%, lat2%
        Dim limLat As Integer() = {38, 40, 42, 44}
        Dim coppieLat() As (Integer, Integer) = {(36, 38), (38, 40), (40, 42), (42, 44)}
        Dim ind = Array.FindIndex(limLat, Function(t) mLat <= t)
        If ind = -1 Then ind = coppieLat.Length - 1
        lat1 = coppieLat(ind).Item1
        lat2 = coppieLat(ind).Item2

        ' Each entry holds the class array, filled through this reference, and its highest angle
        ' index: 4 for the horizon, 3 for the other two.
        Dim struc As New Dictionary(Of String, (a As Double(,,), maxind2 As Integer)) From {
            {"Fhor", (mFhor, 4)},
            {"Fov", (mFov, 3)},
            {"Ffin", (mFfin, 3)}
        }
        For Each tab As String In struc.Keys
            Dim maxind2 As Integer = struc(tab).Item2
            Dim F As Double(,,) = struc(tab).Item1

            ' latIns collects the rows at lat1 and latBase those at lat2. Both are reused across
            ' the three tables, and only indexes present in the rows are overwritten.
            lat = {lat1, lat2}
            For Iind = 0 To lat.Length - 1
                Dim la = lat(Iind)
                cmd.CommandText = String.Format("SELECT * FROM {0} WHERE lat={1} ORDER BY mese,angolo", tab, la)
                cmd.Connection = mConnCli
                dr = cmd.ExecuteReader
                While dr.Read
                    Dim iindmese As Integer = CInt(dr("mese"))
                    Dim iindr As Integer = CInt(dr("angolo"))
                    For iindp = 1 To 8
                        If la = lat1 Then
                            ' Orientation p is read from column p + 3 of the row.
                            latIns(iindmese, iindp, iindr) = CDbl(dr(iindp + 3))
                        Else
                            latBase(iindmese, iindp, iindr) = CDbl(dr(iindp + 3))
                        End If
                    Next
                End While
                dr.Close()
            Next

            For iindmese = 1 To 12
                For iindp = 1 To 8
                    For iAng = 0 To maxind2
                        F(iindmese, iindp, iAng) = ZenvozoUtil.Interp(mLat, lat1, lat2, latIns(iindmese, iindp, iAng), latBase(iindmese, iindp, iAng))
                    Next
                Next iindp
            Next iindmese
        Next tab

        ' Maps the tipo column to the array it fills: 0 horizon, 1 overhang, 2 fin. Other types
        ' are ignored. The command keeps the connection set in the loop above.
        Dim dicVet As New Dictionary(Of Byte, Action(Of Integer, Double)) From {
            {0, Sub(ang As Integer, val As Double) mFhorD(ang) = val},
            {1, Sub(ang As Integer, val As Double) mFovD(ang) = val},
            {2, Sub(ang As Integer, val As Double) mFfinD(ang) = val}}
        cmd.CommandText = "SELECT * FROM Fdiff ORDER BY ID"
        dr = cmd.ExecuteReader
        While dr.Read
            Dim tipo As Byte = CByte(dr("tipo"))
            Dim ang As Integer = CInt(dr("angolo"))
            Dim v As Double = CDbl(dr("F"))
            If dicVet.ContainsKey(tipo) Then dicVet(tipo).Invoke(ang, v)
        End While
        dr.Close()

    End Sub

    ''' <summary>
    ''' The constructor sets every factor to 1, so a read before CalcolaOmbre returns no shading
    ''' reduction.
    ''' </summary>
    Private ReadOnly mFhor(12, 8, 4) As Double 'Fattore ombreggiamento orizzonte
    Private ReadOnly mFov(12, 8, 3) As Double 'Fattore ombreggiamento aggetti verticali (ogni Orient=10 gradi)
    Private ReadOnly mFfin(12, 8, 3) As Double 'Fattore ombreggiamento finestre
    Private ReadOnly mFhorD(4) As Double 'Fattore ombreggiamento orizzonte verticale
    Private ReadOnly mFovD(3) As Double 'Fattore ombreggiamento aggetti verticali (ogni Orient=10 gradi)
    Private ReadOnly mFfinD(3) As Double 'Fattore ombreggiamento finestre


    ''' <summary>
    ''' Indexed by month, orientation and angle step, as CalcolaOmbre fills them.
    ''' </summary>
    ReadOnly Property Fov(index1%, index2%, index3%) As Double
        Get
            Return mFov(index1, index2, index3)
        End Get
    End Property

    ReadOnly Property Fhor(index1%, index2%, index3%) As Double
        Get
            Return mFhor(index1, index2, index3)
        End Get
    End Property

    ReadOnly Property Ffin(index1%, index2%, index3%) As Double
        Get
            Return mFfin(index1, index2, index3)
        End Get
    End Property


    Public ReadOnly Property FovD(Index As Integer) As Double
        Get
            Return mFovD(Index)
        End Get
    End Property


    Public ReadOnly Property FhorD(Index As Integer) As Double
        Get
            Return mFhorD(Index)
        End Get
    End Property


    Public ReadOnly Property FfinD(Index As Integer) As Double
        Get
            Return mFfinD(Index)
        End Get
    End Property


    'Questa funzione restituisce il codice della regione a due cifre in base ad mRegione
    Function CodRegione() As String
        'Dizionario che mappa i nomi delle regioni ai loro codici
        Dim codRegioneDict As New Dictionary(Of String, String) From {
        {"PIEMONTE", "01"},
        {"VAL D'AOSTA", "02"},
        {"LOMBARDIA", "03"},
        {"VENETO", "05"},
        {"FRIULI", "06"},
        {"LIGURIA", "07"},
        {"EMILIA", "08"},
        {"TOSCANA", "09"},
        {"UMBRIA", "10"},
        {"MARCHE", "11"},
        {"LAZIO", "12"},
        {"ABRUZZO", "13"},
        {"MOLISE", "14"},
        {"CAMPANIA", "15"},
        {"PUGLIA", "16"},
        {"BASILICATA", "17"},
        {"CALABRIA", "18"},
        {"SICILIA", "19"},
        {"SARDEGNA", "20"}
    }

        ' Gestione specifica per il Trentino
        If mRegione = "TRENTINO" Then
            ' Trentino is split by province: BZ gives 21 and any other sigla gives 22.
            Return If(mSigla = "BZ", "21", "22")
        End If

        ' Ritorna il codice della regione se presente nel dizionario, altrimenti stringa vuota
        Return If(codRegioneDict.TryGetValue(mRegione, Nothing), codRegioneDict(mRegione), "")
    End Function

    'Norma per il calcolo
    Public Overridable Property IndNorma As Integer
        Get
            Return mIndNorma
        End Get
        Set(value As Integer)
            ' Only a real change does anything. Leaving a user locality (negative to non-negative)
            ' raises ApriClima with False before the reload; entering one clears the sigla and the
            ' ID.
            If mIndNorma <> value Then
                If mIndNorma < 0 AndAlso value >= 0 Then
                    mIndNorma = value
                    RaiseEvent ApriClima(False, ConnCliUte)
                ElseIf mIndNorma >= 0 AndAlso value < 0 Then
                    mSigla = ""
                    mID = 0
                End If

                ' The field is set before the reloads below, because SelSigla, SelSiglaRif,
                ' LeggiTempPress and LeggiIrr choose tables and columns by mIndNorma.
                mIndNorma = value

                ' Norm 0 forces the GG choice to 0. That setter recomputes degree-days and
                ' temperatures at once, before the province reload.
                If value = 0 Then IndGG = 0

                ' Reload order matters: province, then reference province, whose data overwrite
                ' the province's under norm 1, then municipality, then derived values.
                If value >= 0 Then
                    SelSigla()
                    SelSiglaRif()
                    SelComune()

                    CalcUrel(0)
                    CalcTora()
                    CalcGG()
                    CalcT()
                    mIrrMediaRoma = If(value = 0, 184.05, 180.84)
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting the same ID does nothing. For a user locality the change goes to the ApriClima
    ''' handler with Nothing; otherwise the municipality row is loaded.
    ''' </summary>
    Public Overridable Property ID As Integer
        Get
            Return mID
        End Get
        Set(value As Integer)
            If mID <> value Then
                mID = value
                If IndNorma < 0 Then
                    RaiseEvent ApriClima(Nothing, ConnCliUte)
                Else
                    SelComune()
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Selecting a province resets the reference province to the same code and seeds latitude,
    ''' altitude and municipality name from the province before any municipality is chosen.
    ''' </summary>
    Public Overridable Property Sigla() As String
        Get
            Return mSigla
        End Get
        Set(value As String)
            mSigla = value
            ' The field is written directly, so SelSiglaRif does not run here. Reference-province
            ' data need a later SiglaRif change or a SelSiglaRif call.
            mSiglaRif = mSigla

            SelSigla()

            mLatGr = mLatGrProv1                'Latitudine di partenza
            mLatMin = mLatMinProv1 'Latitudine primi
            mLatSec = mLatSecProv1 'Latitudine secondi
            CalcLat()


            ' Municipality and current altitude start at the province reference altitude, which
            ' makes the altitude term of CalcGG zero.
            mAltCom = mAltRif
            mAlt = mAltRif

            CalcRhoA()
            CalcGG()

            mComune = mProv

            ' Current vapour pressures restart from the reference ones before CalcUrel recomputes
            ' humidity and pressure.
            For i = 1 To 12
                mPress(i) = mPressRif(i)
            Next
            CalcUrel(0)
            ' Only norm 0 interpolates between provinces here; under norm 1, SelSigla already had
            ' LeggiIrr write mIrr.
            If IndNorma = 0 Then CalcIrr()

            'Legge il parametro Ph
            Dim dr As OleDbDataReader
            Dim cmd As New OleDbCommand("SELECT * FROM ph ORDER BY ora", mConnCli)
            dr = cmd.ExecuteReader()
            For iind = 1 To 24
                'Modifica sostanziale:
                'Nella zona climatica B il Ph(1)=1 per cui trasliamo le
                'ore di 1 posto.
                dr.Read()
                ' Rows are hours. For zone B, month m reads column m + 1 and December reads column
                ' 1, one column rotated from the other zones, where month m reads column m.
                If mZonaR = "B" Then
                    For iindm = 1 To 11
                        mPh(iind, iindm) = CDbl(dr(iindm + 1))
                    Next
                    mPh(iind, 12) = CDbl(dr(1))
                Else
                    For iindm = 1 To 12
                        mPh(iind, iindm) = CDbl(dr(iindm))
                    Next
                End If
            Next
            dr.Close()

            ' Hourly temperatures are rebuilt last because they use the Ph table just read.
            CalcTora()
        End Set
    End Property

    ''' <summary>
    ''' 0 selects the GG degree-days of the database and any other value selects GGn. The setter
    ''' recomputes degree-days, zone, heated days and every temperature-derived value.
    ''' </summary>
    Public Property IndGG As Byte
        Get
            Return mIndGG
        End Get
        Set(value As Byte)
            mIndGG = value
            CalcGG()
            CalcT()
        End Set
    End Property

    Public ReadOnly Property IrrMediaRoma As Double
        Get
            Return mIrrMediaRoma
        End Get
    End Property

    Public ReadOnly Property Tint As Double
        Get
            Return mTint
        End Get
    End Property

    Public ReadOnly Property TintE As Double
        Get
            Return mTintE
        End Get
    End Property

#End Region

    ''' <summary>
    ''' For each month, the share of the daily temperature deficit that falls in hours 1 to 8 and 21
    ''' to 24. Heated months sum Tint minus the hourly temperature over all hours, negative
    ''' differences included; other months sum only the positive part of TintE minus the hourly
    ''' temperature. Deficits of 10 in each of the 12 night hours and 5 in each day hour give
    ''' 120/180 ≈ 0.67. With no deficit the ratio is 0/0, which is NaN.
    ''' </summary>
    Protected Sub CalcFshut()
        For iind = 1 To 12
            Dim si As Double = 0
            Dim se As Double = 0
            For i% = 1 To 24
                If mRisc(iind) > 0 Then
                    se += mTint - mTempOraCG(i, iind)
                Else
                    If mTintE > mTempOraCG(i, iind) Then se += mTintE - mTempOraCG(i, iind)
                End If
                If i < 9 Or i > 20 Then
                    If mRisc(iind) > 0 Then
                        si += mTint - mTempOraCG(i, iind)
                    Else
                        If mTintE > mTempOraCG(i, iind) Then si += mTintE - mTempOraCG(i, iind)
                    End If
                End If
            Next
            mFshut(iind) = si / se
        Next
    End Sub

    Public ReadOnly Property Fshut(Index As Integer) As Double
        Get
            Return mFshut(Index)
        End Get
    End Property

    ''' <summary>
    ''' Combines degrees, minutes and seconds using the sign of the degrees, so 45° 30′ 36″ gives
    ''' 45.51 and −10° 30′ gives −10.5. Sun angles, shading factors and hourly irradiation then
    ''' reload from the climate database for the new value.
    ''' </summary>
    Protected Sub CalcLat()
        mLat = mLatGr + Math.Sign(mLatGr) * mLatMin / 60 + Math.Sign(mLatGr) * mLatSec / 3600
        CalcOmega(mLat)
        CalcolaOmbre()
        CalcIrrOra()
    End Sub

    ''' <summary>
    ''' When a province is selected, loads municipality mID: name, both degree-day references,
    ''' altitude, coordinates and codes. Altitude affects degree-days and temperatures, so those are
    ''' recomputed before latitude triggers its own reloads. With no matching row, the codes are
    ''' cleared and the municipality altitude falls back to the reference altitude; other fields
    ''' keep their values.
    ''' </summary>
    Public Sub SelComune()


        If Not String.IsNullOrEmpty(mSigla) Then
            Dim cmd As New OleDbCommand() With {.Connection = mConnCli}
            cmd.CommandText = String.Format("SELECT * FROM comuni WHERE ID={0}", mID)
            Dim dr As OleDbDataReader = cmd.ExecuteReader
            If dr IsNot Nothing Then
                If dr.HasRows Then
                    dr.Read()
                    mComune = dr.Item("comune").ToString
                    mGGrif = CDbl(dr.Item("GG"))
                    mGGrifN = CDbl(dr.Item("GGn"))
                    mAltCom = CDbl(dr.Item("alt"))
                    mAlt = mAltCom

                    CalcRhoA()
                    CalcGG()
                    CalcT()

                    mLatGr = CInt(dr.Item("latGr"))                'Latitudine di partenza
                    mLatMin = CInt(dr.Item("latPr")) 'Latitudine primi
                    mLatSec = CInt(dr.Item("latSec")) 'Latitudine secondi
                    CalcLat()

                    mLongGr = CInt(dr.Item("longGr"))
                    mLongMin = CInt(dr.Item("longPr")) 'Longitudine primi
                    mLongSec = CInt(dr.Item("longSec")) 'Longitudine secondi
                    ' Longitude is summed here directly rather than through CalcLong.
                    mLong = mLongGr + mLongMin / 60 + mLongSec / 3600

                    mIstat = dr.Item("istat").ToString
                    mCodCat = dr.Item("catasto").ToString
                Else
                    mIstat = ""
                    mCodCat = ""
                    mAltCom = mAltRif
                End If
                dr.Close()
            End If
        End If
    End Sub

    Public ReadOnly Property CodCat As String
        Get
            Return mCodCat
        End Get
    End Property

    ''' <summary>
    ''' Pads the code with leading zeros to six characters ("1272" becomes "001272"), finds the
    ''' municipality, assigns its province through the Sigla setter, then loads the municipality.
    ''' Nothing is ignored. Any failure, such as no matching row, is swallowed after whatever was
    ''' already assigned.
    ''' </summary>
    Public Property Istat As String
        Get
            Return mIstat
        End Get
        Set(value As String)
            If value Is Nothing Then Exit Property

            Do While value.Length < 6
                value = "0" & value
            Loop

            Dim cmdIstat = New OleDb.OleDbCommand("SELECT ID,sigla FROM comuni WHERE istat=?", ConnCli)
            cmdIstat.Parameters.AddWithValue("@istat", value)
            Try
                Using drIstat = cmdIstat.ExecuteReader()
                    drIstat.Read()

                    Sigla = drIstat.Item("sigla").ToString
                    mID = CInt(drIstat.Item("ID"))
                End Using
                SelComune()
            Catch

            End Try

        End Set
    End Property

    Public Property Comune() As String
        Get
            Return mComune
        End Get
        Set(value As String)
            mComune = value
        End Set
    End Property

    Public ReadOnly Property Prov() As String
        Get
            Return mProv
        End Get
    End Property

    Public ReadOnly Property Regione() As String
        Get
            Return mRegione
        End Get
    End Property

    Public Overridable Property SiglaRif() As String
        Get
            Return mSiglaRif
        End Get
        Set(value As String)
            ' Only a change of code triggers the reload.
            If mSiglaRif <> value Then
                mSiglaRif = value
                SelSiglaRif()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loads the reference province, whose role depends on the norm, and does nothing without a
    ''' selected province. Under norm 1 its altitude, lapse rate, design temperatures, wind, monthly
    ''' temperatures, pressures and irradiation replace those from SelSigla, then degree-days and
    ''' temperatures are recomputed. Under other norms only its latitude and irradiation go into the
    ''' Prov2 fields, and CalcIrr interpolates between the two provinces.
    ''' </summary>
    Public Sub SelSiglaRif()
        Dim cmd As OleDbCommand
        Dim dr As OleDbDataReader

        If Not String.IsNullOrEmpty(mSigla) Then


            ' VerSigla may replace the code before the lookup, and the replaced value is kept in
            ' mSiglaRif.
            mSiglaRif = VerSigla(mSiglaRif)
            cmd = New OleDb.OleDbCommand("SELECT * FROM prov WHERE sigla=?", mConnCli)
            cmd.Parameters.AddWithValue("@sigla", mSiglaRif)
            dr = cmd.ExecuteReader
            dr.Read()
            Dim IDp As Integer = CInt(dr.Item("ID"))

            'formato legge10
            'solo per la provincia di riferimento legge i dati richiesti
            If mIndNorma = 1 Then
                'solo per UNI 2018

                mAltRif = CDbl(dr.Item("quota"))
                ' A zero delta would divide by zero, so mDelta becomes 1; otherwise it is the
                ' reciprocal, so delta 200 gives 0.005 per metre of altitude difference in CalcT.
                If CDbl(dr.Item("delta")) = 0 Then
                    mDelta = 1
                Else
                    mDelta = 1 / CDbl(dr.Item("delta"))
                End If

                mTprogRif = CDbl(dr.Item("Tprog"))

                mTmaxRif = CDbl(dr.Item("Tmax"))
                mDeltaEst = CDbl(dr.Item("DeltaT"))

                mVventM = CDbl(dr.Item("ventoN"))


                'chiusura reader
                dr.Close()

                LeggiTempPress(IDp)

                LeggiIrr(IDp, mIrr)

                CalcGG()
                CalcT()
                dr.Close()
                ' Norm 1 returns here and skips CalcIrr, because the reference province's
                ' irradiation is already in mIrr.
                Exit Sub

            Else
                mLatGrProv2 = CInt(dr.Item("latGr"))
                mLatMinProv2 = CInt(dr.Item("latPr"))
                mLatSecProv2 = CInt(dr.Item("latSec"))
                mLatProv2 = mLatGrProv2 + mLatMinProv2 / 60 + mLatSecProv2 / 3600
                mImsProv2 = CDbl(dr.Item("irradianza"))

                'chiusura reader
                dr.Close()

                LeggiIrr(IDp, mIrrProv2)
                ' LeggiIrr writes diffuse irradiation to mIrrDiff whatever array it fills, so the
                ' values are copied to the province-2 array before CalcIrr overwrites mIrrDiff.
                mIrrDiff.CopyTo(mIrrDiffProv2, 0)
            End If
            CalcIrr()

        End If
    End Sub


    Public ReadOnly Property Ims As Double
        Get
            Return mIms
        End Get
    End Property

    ''' <summary>
    ''' Reads monthly sunrise hour angles for the two whole-degree latitudes around latit, clamped
    ''' to 37–47, interpolates and converts to radians. 45.3 reads 45 and 46. 44.7 rounds to 45 but
    ''' lies below it, so it reads 44 and 45. 35 reads 37 and 38, and 48 reads 46 and 47.
    ''' </summary>
    Private Sub CalcOmega(latit As Double)


        'Read OmegaTab
        Dim latArr As Integer
        Dim omega1 As Double, omega2 As Double
        latArr = CInt(Math.Round(latit, 0))

        Dim lat1%, lat2%
        If latit < latArr Then
            lat1 = latArr - 1
            lat2 = latArr
        Else
            lat1 = latArr
            lat2 = latArr + 1
        End If
        If lat1 < 37 Then
            lat1 = 37
            lat2 = 38
        End If
        If lat2 > 47 Then
            lat2 = 47
            lat1 = 46
        End If


        Dim cmd As New OleDbCommand(String.Format("SELECT * FROM omegaS WHERE lat={0}", lat1), mConnCli)
        Dim dr1 As OleDbDataReader = cmd.ExecuteReader
        dr1.Read()

        Dim cmd2 As New OleDbCommand(String.Format("SELECT * FROM omegaS WHERE lat={0}", lat2), mConnCli)
        Dim dr2 As OleDbDataReader = cmd2.ExecuteReader

        dr2.Read()

        For iind = 1 To 12
            ' Month m is in column m of each omegaS row.
            omega1 = CDbl(dr1(iind))
            omega2 = CDbl(dr2(iind))
            mOmegaSol(iind) = ZenvozoUtil.Interp(latit, lat1, lat2, omega1, omega2) * Math.PI / 180
        Next

        dr1.Close()
        dr2.Close()
    End Sub

    ''' <summary>
    ''' Returns daily irradiation for months 1 to 12 on a surface with tilt beta and azimuth gamma,
    ''' both in radians. Direct irradiation is scaled by FV, the ratio of the sunlit hour-angle
    ''' integral on the surface to that on the horizontal; an isotropic diffuse term and a
    ''' ground-reflected term using mAlbedo are added. Index 0 of the result stays 0, and all values
    ''' are zero if sun angles were never loaded.
    ''' </summary>
    Public Function IrradiazioneGiorno(beta As Double, gamma As Double) As Double()

        Dim a As Double, b As Double, c As Double, d As Double, e As Double, f As Double, g As Double, h As Double, inter As Double, Wevo As Double, Wtot As Double, FV As Double

        Dim Aq1 As Double, Aq2 As Double, Aq3 As Double, w1 As Double, w2 As Double

        Dim latRad As Double = mLat * Math.PI / 180

        Dim irrGiorno(12) As Double

        Dim WevoAi As Double, WevodiM As Double

        If mOmegaSol(1) = 0 Then
            Return irrGiorno
        End If

        ' d, e and f depend only on surface and latitude; each month, the incidence cosine is a +
        ' b·cos ω + c·sin ω of the hour angle ω.
        d = Math.Sin(latRad) * Math.Cos(beta) - Math.Cos(latRad) * Math.Sin(beta) * Math.Cos(gamma)
        e = Math.Cos(latRad) * Math.Cos(beta) + Math.Sin(latRad) * Math.Sin(beta) * Math.Cos(gamma)
        f = Math.Sin(beta) * Math.Sin(gamma)

        For i = 1 To 12

            g = Math.Sin(mDeltaSol(i)) * Math.Sin(latRad)
            h = Math.Cos(mDeltaSol(i)) * Math.Cos(latRad)
            ' The same integral for a horizontal surface, from sunrise −ωs to sunset ωs.
            Wtot = 2 * (g * mOmegaSol(i) + h * Math.Sin(mOmegaSol(i)))
            a = Math.Sin(mDeltaSol(i)) * d
            b = Math.Cos(mDeltaSol(i)) * e
            c = Math.Cos(mDeltaSol(i)) * f

            ' The substitution t = tan(ω/2) turns a + b·cos ω + c·sin ω = 0 into (a − b)t² + 2ct +
            ' (a + b) = 0; inter is its discriminant divided by four.
            inter = b * b + c * c - a * a

            ' With no root the sign never changes. a + b is the value at solar noon, so the
            ' surface is lit all day or never.
            If inter < 0 Then
                If a + b <= 0 Then
                    WevoAi = 0
                    WevodiM = 0
                Else
                    WevoAi = -mOmegaSol(i)
                    WevodiM = mOmegaSol(i)
                End If

            ElseIf a = b Then
                WevoAi = -mOmegaSol(i)
                WevodiM = mOmegaSol(i)
            Else

                Aq1 = 2 * Math.Atan((-c - Math.Sqrt(inter)) / (a - b))
                ' The derivative of a + b·cos ω + c·sin ω is c·cos ω − b·sin ω. A positive value
                ' marks the angle where the sun comes onto the surface (Aq2); otherwise it is
                ' where the sun leaves (Aq3).
                If c * Math.Cos(Aq1) > b * Math.Sin(Aq1) Then
                    Aq2 = Aq1
                Else
                    Aq3 = Aq1
                End If

                Aq1 = 2 * Math.Atan((-c + Math.Sqrt(inter)) / (a - b))
                If c * Math.Cos(Aq1) > b * Math.Sin(Aq1) Then
                    Aq2 = Aq1
                Else
                    Aq3 = Aq1
                End If

                w1 = 0
                w2 = 0

                ' Clips the lit interval to the day. When Aq2 > Aq3 the surface is lit before Aq3
                ' and again after Aq2, so the morning part goes to WevoAi–WevodiM and the
                ' afternoon part to w1–w2.
                If Aq2 <= -mOmegaSol(i) Then
                    If Aq3 > mOmegaSol(i) Then
                        WevoAi = -mOmegaSol(i)
                        WevodiM = mOmegaSol(i)
                    Else
                        WevoAi = -mOmegaSol(i)
                        WevodiM = Aq3
                    End If
                Else
                    If Aq3 > mOmegaSol(i) Then
                        WevoAi = Aq2
                        WevodiM = mOmegaSol(i)
                    Else
                        If Aq2 < Aq3 Then
                            WevoAi = Aq2
                            WevodiM = Aq3
                        Else
                            If Aq2 < mOmegaSol(i) Then
                                If Aq3 > -mOmegaSol(i) Then
                                    WevoAi = -mOmegaSol(i)
                                    WevodiM = Aq3
                                    w1 = Aq2
                                    w2 = mOmegaSol(i)
                                Else
                                    WevoAi = Aq2
                                    WevodiM = mOmegaSol(i)
                                End If
                            Else
                                If Aq3 > -mOmegaSol(i) Then
                                    WevoAi = -mOmegaSol(i)
                                    WevodiM = Aq3
                                Else
                                    WevoAi = 0
                                    WevodiM = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Integral of a + b·cos ω + c·sin ω from WevoAi to WevodiM, plus the second interval
            ' when there is one.
            Wevo = a * (WevodiM - WevoAi) + b * (Math.Sin(WevodiM) - Math.Sin(WevoAi)) - c * (Math.Cos(WevodiM) - Math.Cos(WevoAi))
            If Not (w1 = 0 And w2 = 0) Then Wevo += a * (w2 - w1) + b * (Math.Sin(w2) - Math.Sin(w1)) - c * (Math.Cos(w2) - Math.Cos(w1))

            FV = Wevo / Wtot

            ' (1 + cos β)/2 is the view factor to the sky and (1 − cos β)/2 to the ground, which
            ' reflects mAlbedo of global irradiation. At β = 0 the result is direct·FV + diffuse.
            irrGiorno(i) = mIrrDir(i) * FV + (1 + Math.Cos(beta)) * mIrrDiff(i) / 2 _
                        + mAlbedo * (1 - Math.Cos(beta)) * (Me.mIrrDiff(i) + Me.mIrrDir(i)) / 2
        Next

        Return irrGiorno

    End Function

    ''' <summary>
    ''' Scales the sea-level air density by (1 − 0.00651·alt/288)^4.255, written as the exponential
    ''' of a logarithm; 1000 m gives about 0.907 of the sea-level value.
    ''' </summary>
    Private Sub CalcRhoA()
        mRhoA = ZenvozoCostanti.rhoAria * Math.Exp(4.255 * Math.Log(1 - 0.00651 * mAlt / 288))
    End Sub

    ''' <summary>
    ''' Both province loaders use it before querying prov, and write the result back to the
    ''' selection.
    ''' </summary>
    Private Function VerSigla(si As String) As String
        Select Case si
            Case "CI", "VS"
                Return "SU"
            Case "OT"
                Return "SS"
            Case "OG"
                Return "NU"
        End Select
        Return si
    End Function


    'Legge i dati della provincia dal database
    Public Sub SelSigla()


        ' Loads the selected province's row and every table keyed by its ID: names, altitudes,
        ' lapse rate, degree-days, latitude as province 1, longitude, design temperatures, wind,
        ' zone, monthly temperatures and pressures, irradiation and daily temperature ranges.
        ' Under norm 0, irradiation goes to the Prov1 arrays for interpolation; under other norms
        ' it goes straight into mIrr.
        If Not String.IsNullOrEmpty(mSigla) Then

            mSigla = VerSigla(mSigla)

            Dim cmd As New OleDbCommand() With {.Connection = mConnCli}
            cmd.CommandText = "SELECT * FROM prov WHERE sigla=?"
            cmd.Parameters.AddWithValue("@sigla", mSigla)


            Dim dr As OleDbDataReader = cmd.ExecuteReader
            dr.Read()

            mProv = dr.Item("prov").ToString
            mRegione = dr.Item("reg").ToString

            Dim IDp As Integer = CInt(dr.Item("ID"))

            ' alt is the reference altitude of the design temperatures in CalcT. The monthly
            ' temperatures refer to mAltRif, taken from alt under norm 0 and from quota otherwise.
            mAltRifProg = CDbl(dr.Item("alt"))

            'legge10
            If mIndNorma = 0 Then
                mAltRif = CDbl(dr.Item("alt"))
            Else
                mAltRif = CDbl(dr.Item("quota"))
            End If
            If CDbl(dr.Item("delta")) = 0 Then
                mDelta = 1
            Else
                mDelta = 1 / CDbl(dr.Item("delta"))
            End If

            mGGrifN = CDbl(dr.Item("GGn"))
            mGGrif = CDbl(dr.Item("GG"))


            mLatGrProv1 = CInt(dr.Item("latGr"))                'Latitudine di partenza
            mLatMinProv1 = CInt(dr.Item("latPr")) 'Latitudine primi
            mLatSecProv1 = CInt(dr.Item("latSec")) 'Latitudine secondi
            mLatProv1 = mLatGrProv1 + mLatMinProv1 / 60 + mLatSecProv1 / 3600

            ' Until SelSiglaRif reads the reference province, both interpolation latitudes are
            ' equal.
            mLatProv2 = mLatProv1

            mLongGr = CInt(dr.Item("longGr"))
            mLongMin = CInt(dr.Item("longPr"))
            mLongSec = CInt(dr.Item("longSec"))
            CalcLong()

            mTprogRif = CDbl(dr.Item("Tprog"))
            ' Tprog starts unadjusted; CalcT later corrects it for altitude.
            mTprog = mTprogRif

            If mIndNorma = 0 Then
                mImsProv1 = CDbl(dr.Item("irradianza"))
                mIms = CDbl(dr.Item("irradianza"))
            End If
            If mIndNorma = 1 Then
                mVventM = CDbl(dr.Item("ventoN"))
            Else
                mVventM = CDbl(dr.Item("vento"))
            End If

            mZonaR = dr.Item("ZR").ToString

            mTmaxRif = CDbl(dr.Item("Tmax"))
            mDeltaEst = CDbl(dr.Item("DeltaT"))

            'chiusura reader
            dr.Close()

            LeggiTempPress(IDp)

            'legge le irradianze mensili divise per orientazioni
            If mIndNorma = 0 Then
                LeggiIrr(IDp, mIrrProv1)
                mIrrDiff.CopyTo(mIrrDiffProv1, 0)
            Else
                LeggiIrr(IDp, mIrr)
            End If


            cmd.Parameters.Clear()
            cmd.CommandText = String.Format("SELECT * FROM deltaT WHERE ID={0}", IDp)
            dr = cmd.ExecuteReader
            dr.Read()
            For iind = 1 To 12
                ' Month m is in column m + 1 of the deltaT row.
                mDeltaT(iind) = CDbl(dr(iind + 1))
            Next

            dr.Close()


            ' Recomputes sky temperature and the radiative term from the current mTe and mPress.
            CalcExtraFlusso()
        End If
    End Sub

    ''' <summary>
    ''' Reads the twelve monthly temperatures, stored as both reference and current values, and the
    ''' reference vapour pressures for province IDp. It uses temperN and pressioniN under norm 1,
    ''' temper and pressioni otherwise. Month m is column m, and mPress is not touched.
    ''' </summary>
    Private Sub LeggiTempPress(IDp As Integer)

        'Legge le temperature medie mensili dal database
        Dim i%
        Dim cmd As New OleDbCommand("", mConnCli)
        If mIndNorma = 1 Then
            cmd.CommandText = String.Format("SELECT * FROM temperN WHERE ID={0}", IDp)
            Dim dr = cmd.ExecuteReader()
            dr.Read()
            For i = 1 To 12
                mTeRif(i) = CDbl(dr(i))
                mTe(i) = mTeRif(i)
            Next
            dr.Close()

            'legge le pressioni mensili
            cmd.CommandText = String.Format("SELECT * FROM pressioniN WHERE ID={0}", IDp)
            dr = cmd.ExecuteReader
            dr.Read()
            For i = 1 To 12
                mPressRif(i) = CDbl(dr(i))
            Next
            dr.Close()


        Else
            cmd.CommandText = String.Format("SELECT * FROM temper WHERE ID={0}", IDp)
            Dim dr As OleDbDataReader = cmd.ExecuteReader
            dr.Read()
            For i = 1 To 12
                mTeRif(i) = CDbl(dr(i))
                mTe(i) = mTeRif(i)
            Next
            dr.Close()

            'legge le pressioni mensili
            cmd.CommandText = String.Format("SELECT * FROM pressioni WHERE ID={0}", IDp)
            dr = cmd.ExecuteReader
            dr.Read()
            For i = 1 To 12
                mPressRif(i) = CDbl(dr(i))
            Next
            dr.Close()

        End If
    End Sub

    ''' <summary>
    ''' Fills the orientation slots of Irrad for province IDp and, whichever array is passed, also
    ''' sets mIrrDir and mIrrDiff. Under norm 1 it sets mIms to 1000 × the largest slot-0 value /
    ''' 24, so a maximum of 6 gives 250.
    ''' </summary>
    Private Sub LeggiIrr(ByVal IDp As Integer, ByRef Irrad(,) As Double)

        Dim iIrr%
        Dim val As Double
        Dim i% = 0

        Dim cmd As New OleDbCommand("", mConnCli)
        If mIndNorma = 1 Then
            cmd.CommandText = String.Format("SELECT * FROM irrMeseN WHERE ID={0} ORDER BY orient", IDp)
        Else
            cmd.CommandText = String.Format("SELECT * FROM IrrMese WHERE ID={0} ORDER BY orient", IDp)
        End If

        Dim dr = cmd.ExecuteReader()
        iIrr = 0
        ' For LG and LN the orient column places each row: 0 goes to slot 0, 10 to mIrrDiff and n
        ' to slot 2n − 1. Even slots 2 to 8 are zeroed, and direct irradiation equals slot 0.
        If mSigla = "LG" Or mSigla = "LN" Then
            For i = 1 To 12
                For iIrr = 1 To 4
                    Irrad(i, 2 * iIrr) = 0
                Next
            Next

            While dr.Read()
                Dim Index As Integer = CInt(dr.Item("orient"))
                Select Case Index
                    Case 0
                        For iindmese% = 1 To 12
                            Irrad(iindmese, 0) = CDbl(dr(iindmese + 1))
                        Next
                    Case 10
                        For iindmese% = 1 To 12
                            mIrrDiff(iindmese) = CDbl(dr(iindmese + 1))
                        Next
                    Case Else
                        For iindmese% = 1 To 12
                            Irrad(iindmese, 2 * Index - 1) = CDbl(dr(iindmese + 1))
                        Next
                End Select
            End While
            'chiusura reader
            dr.Close()
            val = 0
            For i = 1 To 12
                If mIndNorma = 1 Then
                    If val < Irrad(i, 0) Then val = Irrad(i, 0)
                End If
                mIrrDir(i) = Irrad(i, 0)
            Next

            If mIndNorma = 1 Then
                'converte da kWh/day-m2 in W/m2
                mIms = 1000 * val / 24
            End If


        Else

            ' Otherwise rows fill slots 0, 1, 2 and onwards in orient order; under norm 0 each
            ' value is divided by 3.6.
            Do While dr.Read
                For iindmese% = 1 To 12
                    If mIndNorma = 1 Then
                        Irrad(iindmese, iIrr) = CDbl(dr.Item(iindmese + 1))
                    Else
                        Irrad(iindmese, iIrr) = CDbl(dr.Item(iindmese + 1)) / 3.6
                    End If
                Next
                iIrr += 1
            Loop
            dr.Close()
            val = 0
            For i = 1 To 12
                If mIndNorma = 1 Then
                    If val < Irrad(i, 0) Then val = Irrad(i, 0)
                Else
                    'convertito in W su m2
                    Irrad(i, 0) += Irrad(i, 6)
                End If
                ' Slot 6 holds the diffuse value, so direct is slot 0 minus slot 6; under norm 0
                ' slot 0 was first raised by slot 6, so direct equals the value read. Slots 6, 7
                ' and 8 are then copied from 4, 3 and 2, mirroring around slot 5.
                mIrrDir(i) = Irrad(i, 0) - Irrad(i, 6)
                mIrrDiff(i) = Irrad(i, 6)
                For iIrr = 6 To 8
                    Irrad(i, iIrr) = Irrad(i, 10 - iIrr)
                Next
            Next

            If mIndNorma = 1 Then
                'solo per versioni norma 4.0
                'Calcola l'irradianza media invernale 
                mIms = 1000 * val / 24
            End If


        End If

    End Sub

    Public ReadOnly Property Vvent(Index As Integer) As Double
        Get
            Return mVvent(Index)
        End Get
    End Property

    Public ReadOnly Property VventM As Double
        Get
            Return mVventM
        End Get
    End Property

    ''' <summary>
    ''' Humidity is reference pressure over saturation at the reference temperature. Current
    ''' pressure is that humidity times saturation at the current temperature, so humidity is kept
    ''' while altitude shifts temperature. Index 0 does all months and any other value only that
    ''' month; enthalpy is refreshed for all months either way.
    ''' </summary>
    Protected Overridable Sub CalcUrel(Optional Index As Integer = 0)

        Dim ps As Double, pv As Double

        If Index = 0 Then
            For imese As Integer = 1 To 12
                ps = ZenvozoUtil.PressSat(mTeRif(imese), 0)
                mUrel(imese) = mPressRif(imese) / ps
                pv = ZenvozoUtil.PressSat(mTe(imese), 0)
                mPress(imese) = mUrel(imese) * pv
            Next imese
        Else
            ps = ZenvozoUtil.PressSat(mTeRif(Index), 0)
            mUrel(Index) = mPressRif(Index) / ps
            pv = ZenvozoUtil.PressSat(mTe(Index), 0)
            mPress(Index) = mUrel(Index) * pv
        End If

        CalcEntalpia()
    End Sub

    ''' <summary>
    ''' Per month, h = 1.004·t + x·(2500 + 1.9·t)/1000, from the current temperature and the value
    ''' UmidAss returns for the current vapour pressure.
    ''' </summary>
    Private Sub CalcEntalpia()
        Dim x As Double
        For imese = 1 To 12
            x = ZenvozoUtil.UmidAss(mPress(imese))
            mH(imese) = 1.004 * mTe(imese) + x * (2500 + 1.9 * mTe(imese)) / 1000
        Next
    End Sub

    ''' <summary>
    ''' Only stores the value; temperatures follow it at the next CalcT, which the Alt and IndGG
    ''' setters among others run.
    ''' </summary>
    Public Property AltRif As Double
        Get
            Return mAltRif
        End Get
        Set(value As Double)
            mAltRif = value
        End Set
    End Property

    Public ReadOnly Property AltCom As Double
        Get
            Return mAltCom
        End Get
    End Property

    ''' <summary>
    ''' Recomputes degree-days, every temperature-derived value and air density for the new
    ''' altitude; latitude-based data are left as they are.
    ''' </summary>
    Public Overridable Property Alt As Double
        Get
            Return mAlt
        End Get
        Set(value As Double)
            mAlt = value
            CalcGG()
            CalcT()
            CalcRhoA()
        End Set
    End Property

    Public ReadOnly Property RhoA As Double
        Get
            Return mRhoA
        End Get
    End Property

    ''' <summary>
    ''' Applies the altitude lapse to the design and summer maximum temperatures (relative to
    ''' mAltRifProg) and the monthly temperatures (relative to mAltRif). It then rebuilds everything
    ''' depending on them: means and load factor, ground temperature, humidity and pressure, bins,
    ''' hourly temperatures with shutdown factors, sky radiation and enthalpy. A reference of −5 °C
    ''' at altitude 500 m, reference 200 m and mDelta 0.005 gives −6.5 °C.
    ''' </summary>
    Protected Overridable Sub CalcT()

        'calcola le temperature Mensili aggiustate in funzione dell'altitudine
        mTprog = mTprogRif - (mAlt - mAltRifProg) * mDelta
        mTmax = mTmaxRif - (mAlt - mAltRifProg) * mDelta
        For iind% = 1 To 12
            mTe(iind) = mTeRif(iind) - (mAlt - mAltRif) * mDelta
        Next
        ' CalcTme must precede CalcTerra, which uses mTme, and CalcUrel must precede
        ' CalcExtraFlusso, which uses the pressures it sets.
        CalcTme()
        CalcTerra()
        CalcUrel(0)
        CalcBin()
        CalcTora()
        CalcExtraFlusso()
        CalcEntalpia()
    End Sub

    ''' <summary>
    ''' A month's ground temperature is the mean of the previous month's air temperature and the
    ''' annual mean, January taking December; the saturation pressure at that temperature follows.
    ''' </summary>
    Private Sub CalcTerra()
        Dim i%
        'Calcolo della media della temperatura a due mesi in fase, 
        '6 ore di ritardo per piccolo spessore, 12 ore per grande spessore
        mTeTerra(1) = (mTe(12) + mTme) / 2
        For i = 2 To 12
            mTeTerra(i) = (mTe(i - 1) + mTme) / 2
        Next

        For i = 1 To 12
            'Calcolo della pressione di saturazione alla temperatura del terreno
            mPressTerra(i) = ZenvozoUtil.PressSat(mTeTerra(i), 0)
        Next

    End Sub

    ''' <summary>
    ''' Sky temperature is 18 − 51.6·e^(−p/1000) of the vapour pressure. Hr is sigma times the
    ''' difference of the fourth powers of air and sky temperature in kelvin (°C + 273).
    ''' </summary>
    Private Sub CalcExtraFlusso()
        'Nuovo modo di calcolare extraFlusso radiativo
        For i% = 1 To 12
            mTsky(i) = 18 - 51.6 * Math.Exp(-mPress(i) / 1000)
            mHr(i) = ZenvozoCostanti.sigma * ((mTe(i) + 273) ^ 4 - (mTsky(i) + 273) ^ 4)
        Next i
    End Sub

    ''' <summary>
    ''' A value set here lasts only until CalcExtraFlusso runs again.
    ''' </summary>
    Public Property Tsky(Index As Integer) As Double
        Get
            Return mTsky(Index)
        End Get
        Set(value As Double)
            mTsky(Index) = value
        End Set
    End Property

    Public ReadOnly Property Hr(Index As Integer) As Double
        Get
            Return mHr(Index)
        End Get
    End Property

    Public ReadOnly Property TempOraEst(IndOra As Integer) As Double
        Get
            Return mTempOraEst(IndOra)
        End Get
    End Property

    Public ReadOnly Property TempOraCG(IndOra As Integer, IndMese As Integer) As Double
        Get
            Return mTempOraCG(IndOra, IndMese)
        End Get
    End Property

    Public ReadOnly Property H(Index As Integer) As Double
        Get
            Return mH(Index)
        End Get
    End Property

    ''' <summary>
    ''' A value set here is overwritten by CalcUrel at the next recomputation.
    ''' </summary>
    Public Property Press(Index As Integer) As Double
        Get
            Return mPress(Index)
        End Get
        Set(value As Double)
            mPress(Index) = value
        End Set
    End Property

    Public ReadOnly Property PressRif(Index As Integer) As Double
        Get
            Return mPressRif(Index)
        End Get
    End Property

    Public Property Urel(Index As Integer) As Double
        Get
            Return mUrel(Index)
        End Get
        Set(value As Double)
            mUrel(Index) = value
        End Set
    End Property

#Region "PERIODO DI RISCALDAMENTO"

    'indicano i gg e mesi di inizio e fine riscaldamento 
    'quando si usa il funzionamento giornaliero con periodo dinamico
    Public ReadOnly Property RiscGiornoIni As Integer
        Get
            Return mRiscGiornoIni
        End Get
    End Property

    Public ReadOnly Property RiscGiornoFin As Integer
        Get
            Return mRiscGiornoFin
        End Get
    End Property

    Public ReadOnly Property RiscMeseIni As Integer
        Get
            Return mRiscMeseIni
        End Get
    End Property

    Public ReadOnly Property RiscMeseFin As Integer
        Get
            Return mRiscMeseFin
        End Get
    End Property
#End Region

#Region "PROPRIETA' MINORI"
    ''' <summary>
    ''' Every coordinate setter reruns CalcLat and its database reloads, so setting degrees, minutes
    ''' and seconds one at a time repeats that work three times.
    ''' </summary>
    Public Property LatGr As Double
        Get
            Return mLatGr
        End Get
        Set(value As Double)
            mLatGr = value : CalcLat()
        End Set
    End Property

    Public Property LatMin As Integer
        Get
            Return mLatMin
        End Get
        Set(value As Integer)
            mLatMin = value
            CalcLat()
        End Set
    End Property


    Public Property LatSec As Integer
        Get
            Return mLatSec
        End Get
        Set(value As Integer)
            mLatSec = value
            CalcLat()
        End Set
    End Property


    Public ReadOnly Property Lat As Double
        Get
            Return mLat
        End Get
    End Property


    Public Property FusoOrario As Integer
        Get
            Return mFusoOrario
        End Get
        Set(value As Integer)
            mFusoOrario = value
        End Set
    End Property

    ''' <summary>
    ''' Positive offsets get a leading plus: 1 gives "+1", 0 gives "0" and −3 gives "-3".
    ''' </summary>
    Public ReadOnly Property FusoToString As String
        Get
            If mFusoOrario > 0 Then
                Return "+" & mFusoOrario.ToString
            End If
            Return mFusoOrario.ToString
        End Get
    End Property


    Public Property LongGr As Double
        Get
            Return mLongGr
        End Get
        Set(value As Double)
            mLongGr = value : CalcLong()
        End Set
    End Property


    Public Property LongMin As Integer
        Get
            Return mLongMin
        End Get
        Set(value As Integer)
            mLongMin = value
            CalcLong()
        End Set
    End Property


    Public Property LongSec As Integer
        Get
            Return mLongSec
        End Get
        Set(value As Integer)
            mLongSec = value
            CalcLong()
        End Set
    End Property

    ''' <summary>
    ''' Same sign rule as CalcLat, so −9° 15′ gives −9.25; no table lookup depends on it.
    ''' </summary>
    Protected Sub CalcLong()
        mLong = mLongGr + Math.Sign(mLongGr) * mLongMin / 60 + Math.Sign(mLongGr) * mLongSec / 3600
    End Sub


    Public ReadOnly Property Longitudine As Double
        Get
            Return mLong
        End Get
    End Property

    ''' <summary>
    ''' The second index is orientation slot 0 to 8; setting a value reruns no calculation.
    ''' </summary>
    Public Property Irr(indMese As Integer, indOr As Integer) As Double
        Get
            Return mIrr(indMese, indOr)
        End Get
        Set(value As Double)
            mIrr(indMese, indOr) = value
        End Set
    End Property

    Public Property IrrDir(indMese As Integer) As Double
        Get
            Return mIrrDir(indMese)   'con UNI 10349-3:2016
        End Get
        Set(value As Double)
            mIrrDir(indMese) = value          'con UNI 10349-3:2016
        End Set
    End Property

    Public Property IrrDiff(indMese As Integer) As Double
        Get
            Return mIrrDiff(indMese)   'con UNI 10349-3:2016
        End Get
        Set(value As Double)
            mIrrDiff(indMese) = value   'con UNI 10349-3:2016
        End Set
    End Property

    ''' <summary>
    ''' Writes one month's current temperature without refreshing derived arrays; the next CalcT
    ''' overwrites it.
    ''' </summary>
    Public Property Te(Index As Integer) As Double
        Get
            Return mTe(Index)
        End Get
        Set(value As Double)
            mTe(Index) = value
        End Set
    End Property

    Public ReadOnly Property TeRif(Index As Integer) As Double
        Get
            Return mTeRif(Index)
        End Get
    End Property

    Public ReadOnly Property TeTerra(Index As Integer) As Double
        Get
            Return mTeTerra(Index)
        End Get
    End Property

    Public ReadOnly Property PressTerra(Index As Integer) As Double
        Get
            Return mPressTerra(Index)
        End Get
    End Property

    ''' <summary>
    ''' The annual mean is the plain average of the twelve months. The heating-season mean weights
    ''' each month by its heated days and divides by Drisc, or is 0 while Drisc is 0. 31 heated days
    ''' at 5 °C and 28 at 7 °C with a Drisc of 59 give 351/59 ≈ 5.95.
    ''' </summary>
    Private Sub CalcTme()
        mTme = Enumerable.Range(1, 12).Average(Function(i) mTe(i))
        mTmeRisc = Enumerable.Range(1, 12).Sum(Function(i) mRisc(i) * mTe(i))
        mTmeRisc = If(mDrisc > 0, mTmeRisc / mDrisc, 0)

        CalcFC()

    End Sub

    'restituisce 1 se la casa è risaldata 0 se spenta
    'Index è da 1 a 365
    Public Function Brisc(Index As Integer) As Byte
        ' Finds the month of day Index by adding up month lengths, then answers from that month's
        ' heated days. From January to May the heated days come at the start of the month, from
        ' June on at the end. With 17 heated days in October, days 1–14 are off and 15–31 on; day
        ' 40 falls on February 9.
        Dim i% = 0, somma% = 0

        While somma < Index
            i += 1
            somma += ZenvozoUtil.GiorniMese(i)
        End While

        If mRisc(i) = 0 Then
            '0 se la casa sempre spenta
            Return 0
        ElseIf mRisc(i) = ZenvozoUtil.GiorniMese(i) Then
            '1 se la casa sempre accesa
            Return 1
        Else
            Dim gg% = Index - (somma - ZenvozoUtil.GiorniMese(i))
            If i < 6 Then
                Return Convert.ToByte(If(gg > mRisc(i), 0, 1))       'Restituisce 1 se casa accesa solo for invernale
            Else
                'Restituisce 0 se casa spenta solo for invernale
                Return Convert.ToByte(If(gg <= ZenvozoUtil.GiorniMese(i) - mRisc(i), 0, 1))
            End If
        End If

    End Function

    Public ReadOnly Property Tme As Double
        Get
            Return mTme
        End Get
    End Property

    'terminologia non più usata
    Public ReadOnly Property Zc As String
        Get
            Return mZc
        End Get
    End Property

    Public ReadOnly Property Risc(Index As Integer) As Integer
        Get
            Return mRisc(Index)
        End Get
    End Property

    Public ReadOnly Property GG As Double
        Get
            Return mGG
        End Get
    End Property

    ReadOnly Property TprogRif As Double
        Get
            Return mTprogRif
        End Get
    End Property

    ''' <summary>
    ''' Degree-days are the reference value (GG or GGn by mIndGG) plus 1.82 per metre the altitude
    ''' lies above the municipality. The zone is the key at the index of the first threshold among
    ''' 600, 900, 1400, 2100 and 3000 not below mGG, or the last key above 3000; Lombardy gets only
    ''' E or F. For a known zone it also sets the heated days of October, November, March and April,
    ''' the period length and the FA/FV limits interpolated over the zone's range.
    ''' </summary>
    Private Sub CalcGG()

        Dim gRif1 As Integer
        Dim gRif2 As Integer
        Dim tabFA(1, 1) As Double
        Dim tabFV(1, 1) As Double

        mGG = 1.82 * (mAlt - mAltCom) + If(mIndGG = 0, mGGrif, mGGrifN)

        Dim v() = New Integer() {600, 900, 1400, 2100, 3000}
        Dim ref() = zone.Keys.ToArray


        ' Zero or negative degree-days leave no zone, so the updates below are skipped, and gRif1,
        ' gRif2 and the tables stay at zero.
        If mGG <= 0 Then
            mZc = " "
        Else
            ' 2586 is first not above 3000, giving index 4, the fifth key; 650 gives index 1.
            Dim i = Array.FindIndex(v, Function(x) mGG <= x)
            If i = -1 Then i = ref.Length - 1

            mZc = ref(i)
        End If

        If mRegione = "LOMBARDIA" Then
            mZc = If(mGG > 3000, "F", "E")
        End If

        If zone.ContainsKey(mZc) Then
            Dim dataIniziale As Date = ZenvozoStringhe.periodiRiscaldamento(mZc).Item1
            Dim dataFinale As Date = ZenvozoStringhe.periodiRiscaldamento(mZc).Item2

            Dim mesiRiscaldamento = {10, 11} ' Ottobre, Novembre
            For Each mese As Integer In mesiRiscaldamento
                Dim inizioMese As Date = New Date(dataIniziale.Year, mese, 1)
                Dim fineMese = inizioMese.AddMonths(1).AddDays(-1)

                Dim inizioEffettivo = If(inizioMese < dataIniziale, dataIniziale, inizioMese)

                ' Counts days heated from the later of month start and start date to month end. A
                ' 15 October start gives 17 in October and 30 in November, and a start in November
                ' gives 0 for October.
                mRisc(mese) = Math.Max(0, (fineMese - inizioEffettivo).Days + 1)
            Next

            Dim mesiFineRiscaldamento = {3, 4} ' Marzo, Aprile
            For Each mese As Integer In mesiFineRiscaldamento
                Dim inizioMese As Date = New Date(dataFinale.Year, mese, 1)
                Dim fineMese = inizioMese.AddMonths(1).AddDays(-1)

                Dim fineEffettiva = If(fineMese > dataFinale, dataFinale, fineMese)

                ' Counts days heated from month start to the earlier of month end and end date, so
                ' a 15 April end gives 31 in March and 15 in April.
                mRisc(mese) = Math.Max(0, (fineEffettiva - inizioMese).Days + 1)
            Next

            mRiscGiornoIni = dataIniziale.Day
            mRiscMeseIni = dataIniziale.Month
            mRiscGiornoFin = dataFinale.Day
            mRiscMeseFin = dataFinale.Month

            ' Estrai gradi giorno da zone
            gRif1 = zone(mZc).Item1
            gRif2 = zone(mZc).Item2

            For Irig = 0 To 1
                For Icol = 0 To 1
                    tabFA(Irig, Icol) = zone(mZc).Item3(Irig, Icol)
                    tabFV(Irig, Icol) = zone(mZc).Item4(Irig, Icol)
                Next
            Next

            ' Length of the period in days with both ends included.
            Me.mDrisc = (dataFinale - dataIniziale).Days + 1

        End If

        mFAmin = ZenvozoUtil.Interp(mGG, gRif1, gRif2, tabFA(0, 0), tabFA(0, 1))
        mFAmax = ZenvozoUtil.Interp(mGG, gRif1, gRif2, tabFA(1, 0), tabFA(1, 1))
        mFVmin = ZenvozoUtil.Interp(mGG, gRif1, gRif2, tabFV(0, 0), tabFV(0, 1))
        mFVmax = ZenvozoUtil.Interp(mGG, gRif1, gRif2, tabFV(1, 0), tabFV(1, 1))

    End Sub

    ''' <summary>
    ''' Winter hours are the monthly mean plus Ph(hour, month) times the month's range mDeltaT.
    ''' Summer hours are Tmax minus F(hour) times the summer range, with hour 0 copied from hour 24.
    ''' Shutdown factors use the winter values, so CalcFshut runs last.
    ''' </summary>
    Protected Overridable Sub CalcTora()
        Dim i%, j%

        'calcola temperature orarie di progetto per conduzione giornaliera in inverno
        For i = 1 To 24
            For j = 1 To 12
                mTempOraCG(i, j) = mTe(j) + mPh(i, j) * mDeltaT(j)
            Next
        Next

        'Calcolo temperature orarie estive
        For k% = 1 To 24
            mTempOraEst(k) = mTmax - F(k) * mDeltaEst
        Next
        mTempOraEst(0) = mTempOraEst(24)

        'calcolo flusso termico nullo

        CalcFshut()

    End Sub

    Public ReadOnly Property Drisc As Integer
        Get
            Return mDrisc
        End Get
    End Property


    Public ReadOnly Property FAmin As Double
        Get
            Return mFAmin
        End Get
    End Property

    Public ReadOnly Property FAmax As Double
        Get
            Return mFAmax
        End Get
    End Property

    Public ReadOnly Property FVmin As Double
        Get
            Return mFVmin
        End Get
    End Property

    Public ReadOnly Property FVmax As Double
        Get
            Return mFVmax
        End Get
    End Property

    ''' <summary>
    ''' With TmeRisc 7 and Tprog −5 the factor is 13/25 = 0.52.
    ''' </summary>
    Public Sub CalcFC()
        'Rapporto tra 20 e la temperatura media esterna
        'nel periodo riscaldato
        mFC = (mTint - mTmeRisc) / (mTint - mTprog)
    End Sub

    Public ReadOnly Property FC As Double
        Get
            Return mFC
        End Get
    End Property

    Public ReadOnly Property TmeRisc As Double
        Get
            Return mTmeRisc
        End Get
    End Property

    ''' <summary>
    ''' Overrides the altitude-corrected value until CalcT runs again, and refreshes only the load
    ''' factor.
    ''' </summary>
    Public Property Tprog As Double
        Get
            Return mTprog
        End Get
        Set(value As Double)
            mTprog = value
            CalcFC()
        End Set
    End Property

    ''' <summary>
    ''' Interpolates between the centre of the month and the centre of the previous month for days
    ''' 1–15, or of the next month after day 15, with December and January wrapping round. The
    ''' previous centre sits at minus half its length: with a 28-day February, March day 10 lies
    ''' between −14 and 15.5, weighted between February's and March's values. Month 0 returns 0.
    ''' </summary>
    Public Function TeDay(indMese As Integer, indGiorno As Integer) As Double
        If indMese = 0 Then
            Return 0
        End If
        Dim Te As Double = mTe(indMese)
        Dim temp As Double
        If indGiorno <= 15 Then 'prima meta' del mese
            If indMese = 1 Then
                'per gennaio considera dicembre del periodo precedente
                temp = ZenvozoUtil.Interp( _
                indGiorno, _
                -ZenvozoUtil.GiorniMese(12) / 2, _
                ZenvozoUtil.GiorniMese(indMese) / 2, _
                mTe(12), _
                Te)
            Else
                temp = ZenvozoUtil.Interp( _
                    indGiorno, _
                    -ZenvozoUtil.GiorniMese(indMese - 1) / 2, _
                    ZenvozoUtil.GiorniMese(indMese) / 2, _
                    mTe(indMese - 1), _
                    Te)
            End If
            Return temp
        Else
            'seconda meta del mese
            If indMese = 12 Then
                'per dicembre considera gennaio dle periodo successivo
                temp = ZenvozoUtil.Interp( _
                indGiorno, _
                ZenvozoUtil.GiorniMese(indMese) / 2, _
                ZenvozoUtil.GiorniMese(indMese) + ZenvozoUtil.GiorniMese(1) / 2, _
                Te, _
                mTe(1))
            Else
                temp = ZenvozoUtil.Interp( _
                    indGiorno, _
                    ZenvozoUtil.GiorniMese(indMese) / 2, _
                    ZenvozoUtil.GiorniMese(indMese) + ZenvozoUtil.GiorniMese(indMese + 1) / 2, _
                    Te, _
                    mTe(indMese + 1))
            End If
            Return temp
        End If
    End Function

    ''' <summary>
    ''' Same interpolation as TeDay, applied to one orientation slot of mIrr; month 0 returns 0.
    ''' </summary>
    Public Function IrrDay(indMese As Integer, indGiorno As Integer, indOrient As Integer) As Double
        Dim Irr As Double
        If indMese = 0 Then
            'caso genarle
            Irr = 0
        ElseIf indGiorno <= 15 Then 'prima meta' del mese
            If indMese = 1 Then
                'per gennaio considera dicembre del periodo precedente
                Irr = ZenvozoUtil.Interp(indGiorno, _
                -ZenvozoUtil.GiorniMese(12) / 2, _
                ZenvozoUtil.GiorniMese(indMese) / 2, _
                mIrr(12, indOrient), _
                mIrr(indMese, indOrient))
            Else
                Irr = ZenvozoUtil.Interp( _
                    indGiorno, _
                    -ZenvozoUtil.GiorniMese(indMese - 1) / 2, _
                    ZenvozoUtil.GiorniMese(indMese) / 2, _
                    mIrr(indMese - 1, indOrient), _
                    mIrr(indMese, indOrient))
            End If
        Else
            'seconds meta'
            If indMese = 12 Then
                'per dicembre considera gennaio della periodo successivo
                Irr = ZenvozoUtil.Interp(indGiorno, _
                ZenvozoUtil.GiorniMese(indMese) / 2, _
                ZenvozoUtil.GiorniMese(indMese) + ZenvozoUtil.GiorniMese(1) / 2, _
                mIrr(indMese, indOrient), _
                mIrr(1, indOrient))
            Else
                Irr = ZenvozoUtil.Interp( _
                    indGiorno, _
                    ZenvozoUtil.GiorniMese(indMese) / 2, _
                    ZenvozoUtil.GiorniMese(indMese) + ZenvozoUtil.GiorniMese(indMese + 1) / 2, _
                    mIrr(indMese, indOrient), _
                    mIrr(indMese + 1, indOrient))
            End If
        End If
        Return Irr
    End Function
#End Region

    ''' <summary>
    ''' Opens the climate database in the application's DATI folder, copies the user database
    ''' template into the data folder when missing, and opens it, showing the error if that fails.
    ''' It then sets every shading factor to 1, gives January, February and December whole heated
    ''' months, fills the summer hour factors and converts the monthly solar declinations from
    ''' degrees to radians.
    ''' </summary>
    Public Sub New()
        Dim strConnCli = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}\DATI\datiClimatici.mdb;Jet OLEDB:Database Password={1};", _
           My.Application.Info.DirectoryPath, ZenvozoIO.psswd)
        Dim strConnCliUte = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}\climaU.mdb;Jet OLEDB:Database Password={1};", _
           ZenvozoIO.percorsoDb, ZenvozoIO.psswd)

        mConnCli = New OleDb.OleDbConnection(strConnCli)
        mConnCli.Open()
        ' Copy errors are ignored; the Open below then reports the missing file.
        If Not My.Computer.FileSystem.FileExists(ZenvozoIO.percorsoDb & "\climaU.mdb") Then
            Try
                My.Computer.FileSystem.CopyFile(ZenvozoIO.percorsoAppl & "\DATI\climaU.mdb", ZenvozoIO.percorsoDb & "\climaU.mdb")
            Catch ex As Exception
            End Try
        End If
        mConnCliUte = New OleDb.OleDbConnection(strConnCliUte)
        Try
            mConnCliUte.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        'Assegna a tutti i valori indici 1 in fhor,fov,ffin
        For i = 0 To 12
            For j = 0 To 8
                For k As Integer = 0 To 3
                    mFhor(i, j, k) = 1
                    mFov(i, j, k) = 1
                    mFfin(i, j, k) = 1
                Next k
            Next j
        Next i
        ' mFhor has a fifth angle slot, which the first loop does not reach.
        For i = 0 To 12
            For j = 0 To 8
                mFhor(i, j, 4) = 1
            Next
        Next

        For i = 0 To 3
            mFhorD(i) = 1
            mFovD(i) = 1
            mFfinD(i) = 1
        Next

        mFhorD(4) = 1

        Dim Iind As Integer
        'Assegna tutti i giorni di riscaldamento a dicembre, gennaio e febbraio
        For Iind = 1 To 12
            ' The other months stay 0 until CalcGG fills March, April, October and November.
            mRisc(Iind) = If(Iind < 3 Or Iind > 11, ZenvozoUtil.GiorniMese(Iind), 0)
        Next

        F = New Double() {0, 0.87, 0.92, 0.96, 0.99, 1, 0.98, 0.93, 0.84, 0.71, 0.56, 0.39, 0.23, 0.11, 0.03, 0, 0.03, 0.1, 0.21, 0.34, 0.47, 0.58, 0.68, 0.76, 0.82}

        'N.B. vettore parte da Index 1 quindi Dim d 1 a 12
        Dim declGradi As Double() = New Double() {-20.9, -12.61, -2.04, 9.48, 18.67, 23.04, 21.35, 13.99, 3.34, -8.22, -18.04, -22.84}
        For i = 0 To 11
            mDeltaSol(i + 1) = declGradi(i) / 180 * Math.PI
        Next


    End Sub

    ''' <summary>
    ''' Copies only the norm index, into the field, so none of the IndNorma setter's reloads run.
    ''' </summary>
    Public Overridable Sub CopyFrom(clima As ClsClima)

        mIndNorma = clima.IndNorma

    End Sub

End Class
