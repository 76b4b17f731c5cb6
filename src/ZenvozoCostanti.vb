Public NotInheritable Class ZenvozoCostanti
    ''' <summary>
    ''' Negative values mean no and positive mean yes. A magnitude of 2 extends the answer to every
    ''' remaining item, and Zero sits between the two.
    ''' </summary>
    Public Enum Salva As Integer
        NoTutti = -2
        No = -1
        Zero = 0
        Sì = 1
        SìTutti = 2
    End Enum


    ''' <summary>
    ''' 24 * 365 = 8760 hours, which assumes a 365-day year.
    ''' </summary>
    Public Const Nt As Integer = 24 * 365 'Numero di ore in un anno


    ''' <summary>
    ''' Costanti scientifiche
    ''' </summary>
    ''' <remarks></remarks>

    'GAS IDEALI
    Public Shared CalToJ As Double = 4184   '1 caloria [J]
    Public Shared sigma As Double = 5.67E-08 'costante di Stefan-Boltzmann [W/m2K4]
    Public Shared deltaAria As Double = 1.87 * 10 ^ -10 '[kg/(msPa)]permeabilita vapore aria

    'ACQUA	
    Public Shared zeroAss As Double = -273.15 'zero assoluto °C
    Public Shared rhoW As Double = 1000 '1000 kg/m3 densita acqua
    ''' <summary>
    ''' This is the same value as cl below, per gram instead of per kilogram.
    ''' </summary>
    Public Shared cw As Double = 4.184 ' J/(gK), calore specifico a pressione cost.
    Public Shared cl As Double = 4.184 * 1000 '[J/(kgK)] calore specifico acqua
    Public Shared cv As Double = 2050 '[J/(kgK)] calore specifico vapor acqueo
    ''' <summary>
    ''' This one is in kJ/kg, while hwe below is in J/kg, so check the unit before mixing the two.
    ''' </summary>
    Public Shared hwv As Double = 2544 '[kj/kg]calore latente di vaporizzazione acqua
    Public Shared hwe As Double = 2466000 '[J/kg] calore latente

    'ARIA
    Public Shared calSpecAcqua As Double = 1.16 'Wh/(kgK)
    Public Shared rhoAria As Double = 1.204 ' kg/m3 densita aria a 20 °C
    Public Shared calSpecAriaJ As Double = 1006 ' J/(kgK) calore specifico
    Public Shared calSpecAriaKwh As Double = 0.27778 ' Wh/(kgK) calore specifico
    Public Shared capAriaJ As Double = 1200 'J/(m3K) capacita termica volumica a pressione ambiente
    Public Shared capAriaWh As Double = 0.34 'Wh/(m3K) capacita termica volumica a pressione ambiente
    Public Shared c0A As Double = 343 ' m/s velocità suono in aria a 20°C
    Public Shared g As Double = 9.81 'accelerazione gravità

    'ALTRO
    Public Shared aBtr As Double() = {1, 0.9, 0.7, 0.4, 0.5, 0.6, 0.8, 0.5, 0.8, 0, 1, 0.45, 0.8}

    ''' <summary>
    ''' 24 * 60 * 60 = 86400 seconds.
    ''' </summary>
    Public Shared PeriodoH24 As Long = 24 * 60 * 60 'unix time
    Public Shared Patm As Double = 101325 ' N/m2 pressione di un'atmosfera

    'stampa
    Public Shared MARGIN_LEFT As Integer = 10 'mm
    Public Shared MARGIN_TOP As Integer = 10 ' mm
    Public Shared MARGIN_RIGHT As Integer = 20 ' mm
    Public Shared MARGIN_BOTTOM As Integer = 20 ' mm
End Class
