''' <summary>
''' The data classes on files written by hand in a temporary data folder.
''' </summary>
Public Class DatiTests

    ''' <summary>
    ''' A new data folder holding the given files (name relative to the folder, then its rows).
    ''' </summary>
    Private Shared Function Dati(ParamArray File_Righe() As String) As ConfigurazioniSoftware
        ' Arguments come in name-rows pairs; an odd count makes File_Righe(A + 1) go past the end
        ' and throw, while no arguments yield an empty folder.
        Dim Cartella As String = NuovaCartella()
        For A As Integer = 0 To File_Righe.Length - 1 Step 2
            Scrivi(Cartella, File_Righe(A), File_Righe(A + 1))
        Next
        Return New ConfigurazioniSoftware(Cartella)
    End Function

    ''' <summary>
    ''' A row element from "Campo=valore" pairs.
    ''' </summary>
    Private Shared Function R(ByVal Elemento As String, ParamArray Campi() As String) As String
        ' Example: R("Dipendente", "Codice=1") gives <Dipendente><Codice>1</Codice></Dipendente>.
        Dim Testo As String = "<" & Elemento & ">"
        For Each Campo As String In Campi
            ' Only the text before the first = is the tag name; Substring keeps everything after
            ' it, so a value may itself contain =.
            Dim Nome As String = Campo.Split("="c)(0)
            Testo &= "<" & Nome & ">" & Campo.Substring(Nome.Length + 1) & "</" & Nome & ">"
        Next
        Return Testo & "</" & Elemento & ">"
    End Function

    <Fact>
    Public Sub Dipendenti_OrdinatiPerCognomeNome_AttiviDaAssunzioneACessazione()
        Dim Gestione As New Dipendenti With {.ConfigurazioniSoftware = Dati("Dipendenti.xml",
            R("Dipendente", "Codice=1", "Cognome=Rossi", "Nome=Mario") &
            R("Dipendente", "Codice=2", "Cognome=Bianchi", "Nome=Luca", "DataAssunzione=2026-03-10", "DataCessazione=2026-03-20") &
            R("Dipendente", "Codice=3", "Cognome=Bianchi", "Nome=Anna"))}
        ' Sorting by surname then name puts the two Bianchi rows first, Anna before Luca.
        Dim Lista As List(Of DipendenteClass) = Gestione.Load("Cognome, Nome")
        Assert.Equal({"Bianchi Anna", "Bianchi Luca", "Rossi Mario"}, Lista.Select(Function(D) D.NomeCompleto))
        Dim Luca As DipendenteClass = Lista(1)
        ' Both ends of the employment period count as active: 9 March is before hiring and 21
        ' March after leaving, while 10 and 20 March are inside.
        Assert.Equal({False, True, True, False}, {#3/9/2026#, #3/10/2026#, #3/20/2026#, #3/21/2026#}.Select(Function(G) Luca.IsAttivo(G)))
        ' Rossi has no hiring or leaving date and is expected to be active on any date, even in
        ' 1990.
        Assert.True(Lista(0).IsAttivo(#1/1/1990#))
    End Sub

    <Fact>
    Public Sub OreStandard_Commessa0_TutteLeCommesseDelDipendente()
        Dim Gestione As New Dipendenti With {.ConfigurazioniSoftware = Dati("OrariStandard.xml",
            R("OrarioStandard", "Dipendente=1", "Commessa=5", "Giorno=1", "CodiceOrario=2", "Ore=8", "Minuti=0") &
            R("OrarioStandard", "Dipendente=1", "Commessa=6", "Giorno=2", "CodiceOrario=2", "Ore=4", "Minuti=30") &
            R("OrarioStandard", "Dipendente=2", "Commessa=5", "Giorno=1", "CodiceOrario=2", "Ore=6", "Minuti=0"))}
        ' Commessa 0 returns every commessa of employee 1, here 5 and 6, and none of employee 2.
        Assert.Equal({5, 6}, Gestione.LoadOreStandard(1, 0).Select(Function(O) O.CommessaCodice))
        ' Commessa 6 matches only the day-2 row with 4 hours 30 minutes.
        Dim Sola As OrarioStandardClass = Assert.Single(Gestione.LoadOreStandard(1, 6))
        Assert.Equal({2, 4, 30}, {Sola.Giorno, Sola.Ore, Sola.Minuti})
    End Sub

    <Fact>
    Public Sub Ore_SaveOneDaySostituisceSoloQuelGiorno_LoadAttraversaMesiEAnni()
        Dim Gestione As New Ore With {.ConfigurazioniSoftware = Dati(
            IO.Path.Combine("2025", "Ore.xml"),
            R("Ora", "Data=2025-12-30", "Dipendente=1", "Commessa=0", "CodiceOrario=1", "Ore=1") &
            R("Ora", "Data=2025-12-31", "Dipendente=1", "Commessa=0", "CodiceOrario=1", "Ore=2"),
            IO.Path.Combine("2026", "Ore.xml"),
            R("Ora", "Data=2026-01-01", "Dipendente=1", "Commessa=0", "CodiceOrario=1", "Ore=3") &
            R("Ora", "Data=2026-01-02", "Dipendente=1", "Commessa=0", "CodiceOrario=1", "Ore=9") &
            R("Ora", "Data=2026-01-02", "Dipendente=2", "Commessa=0", "CodiceOrario=1", "Ore=9") &
            R("Ora", "Data=2026-02-01", "Dipendente=1", "Commessa=0", "CodiceOrario=1", "Ore=5"))}
        ' Arguments 2, 1, 2026 name 2 January 2026: both rows of that day, employees 1 and 2 with
        ' 9 hours each, must vanish, leaving only employee 3 with 4 hours and note x.
        Gestione.SaveOneDay(New List(Of OraClass) From {New OraClass With {.Dipendente = 3, .Giorno = 2, .CodiceOrario = 1, .Ore = 4, .Note = "x"}}, 2, 1, 2026)
        ' The range spans two year folders; 2025-12-30 and 2026-02-01 fall outside, and rows are
        ' expected in date order with an empty Note where none was written.
        Dim Lette As List(Of OraClass) = Gestione.Load(#12/31/2025#, #1/31/2026#, True, 0, 0)
        Assert.Equal({"2025-12-31 1 2 ", "2026-01-01 1 3 ", "2026-01-02 3 4 x"},
                     Lette.Select(Function(O) O.Data.ToString("yyyy-MM-dd") & " " & O.Dipendente & " " & O.Ore & " " & O.Note))
        ' Giorno is expected to be the day of the month of each Data.
        Assert.Equal({31, 1, 2}, Lette.Select(Function(O) O.Giorno))
    End Sub

    <Fact>
    Public Sub Totali_PerPeriodoCommessaETipo()
        Dim Voci As New List(Of OraClass) From {
            New OraClass With {.Data = #1/10/2026#, .Dipendente = 1, .Commessa = 5, .CodiceOrario = 3, .Ore = 2, .Minuti = 30, .Giorni = 0.5},
            New OraClass With {.Data = #1/11/2026#, .Dipendente = 1, .Commessa = 6, .CodiceOrario = 3, .Ore = 1, .Minuti = 45, .Giorni = 1},
            New OraClass With {.Data = #1/11/2026#, .Dipendente = 1, .Commessa = 5, .CodiceOrario = 4, .Ore = 7},
            New OraClass With {.Data = #1/11/2026#, .Dipendente = 2, .Commessa = 5, .CodiceOrario = 3, .Ore = 7},
            New OraClass With {.Data = #2/1/2026#, .Dipendente = 1, .Commessa = 5, .CodiceOrario = 3, .Ore = 7}}
        Dim Gestione As New Ore
        ' Employee 1, commessa 5, January, code 3 matches only the 10 January row: 0.5 days, 2
        ' hours, 30 minutes; the code-4 row, employee 2 and February are all excluded.
        Dim Una As OrariTotaliClass = Gestione.GetTotaliForDipendenteCommessa(Voci, 1, 5, #1/1/2026#, #1/31/2026#, 3, False)("3")
        Assert.Equal({0.5, 2, 30}, {Una.Giorni, Una.Ore, Una.Minuti})
        ' Commessa -1 adds the commessa-6 row: 0.5 + 1 = 1.5 days, 2 + 1 = 3 hours, 30 + 45 = 75
        ' minutes, with minutes not carried into hours.
        Dim Tutte As OrariTotaliClass = Gestione.GetTotaliForDipendenteCommessa(Voci, 1, -1, #1/1/2026#, #1/31/2026#, 3, False)("3")
        Assert.Equal({1.5, 3, 75}, {Tutte.Giorni, Tutte.Ore, Tutte.Minuti})
        ' With no row for code 9 the result is empty rather than holding a zero total.
        Assert.Empty(Gestione.GetTotaliForDipendenteCommessa(Voci, 1, 5, #1/1/2026#, #1/31/2026#, 9, False))
    End Sub

    <Fact>
    Public Sub OrariConfigurazione_VoceTuttiConCodiceMenoUno()
        Dim Configurazione As ConfigurazioniSoftware = Dati("Orari.xml", R("Orario", "Codice=3", "Descrizione=Ferie", "HasGiorniDefinition=true"))
        Dim Gestione As New OrariConfigurazione With {.ConfigurazioniSoftware = Configurazione}
        ' The fourth flag adds an entry with code -1 ahead of the file's rows, described by text
        ' 907 in the current language.
        Dim Lista As List(Of OrarioConfigurazioneClass) = Gestione.Load("", False, False, True, False)
        Assert.Equal({-1, 3}, Lista.Select(Function(O) O.Codice))
        Assert.Equal(Configurazione.DescrizioniInLingua(907), Lista(0).Descrizione)
        Assert.NotEmpty(Lista(0).Descrizione)
        Assert.Equal({3}, Gestione.Load("", False, False, False, False).Select(Function(O) O.Codice))
    End Sub

    <Fact>
    Public Sub CommesseDefinite_GiornoDipendenteCommessa_SostituisceIlGiorno()
        Dim Gestione As New CommesseDefinite With {.ConfigurazioniSoftware = Dati()}
        ' Each save replaces the whole day: the later save for 5 March drops 12#3 and 7#0 and
        ' leaves only 8#2.
        Gestione.SaveOneDay(#3/5/2026#, New List(Of String) From {"12#3", "7#0"})
        Gestione.SaveOneDay(#3/6/2026#, New List(Of String) From {"1#1"})
        Gestione.SaveOneDay(#4/5/2026#, New List(Of String) From {"1#1"})
        Gestione.SaveOneDay(#3/5/2026#, New List(Of String) From {"8#2"})
        ' Load(2026, 3) returns March only, each string prefixed with its day, so the April save
        ' is absent; OrderBy makes the check independent of load order.
        Assert.Equal({"5#8#2", "6#1#1"}, Gestione.Load(2026, 3).OrderBy(Function(S) S))
    End Sub

End Class
