' Drives the monthly and daily hour-entry windows end to end on the November 2026 data folder, and
' checks what the grids, totals, messages and saved files show after each click. Each test builds
' the monthly window through Visualizza and opens the sheet of cell 7 through ApriGiorno. Its
' checks run inside the action that a timer fires once the modal sheet shows, so code after
' ApriGiorno runs only once that sheet's loop has ended. Parallel runs are switched off because
' every test opens real windows, and Quando picks windows out of Application.OpenForms by class
' name.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test a job, through the forms as the program joins them: the monthly window built as Sub Main
''' builds it, on the data of Prova.DatiDiProva (November 2026; the 2nd, a Monday, is cell 7).
''' </summary>
Public Class LavoriTests

    ''' <summary>
    ''' Builds "name=value" text from column 0 and column 2 of each row of the cell's grid, taking
    ''' the row count from the cell's DataView; the value is printed with the invariant culture, so
    ''' 8.25 never comes out as 8,25.
    ''' </summary>
    Private Shared Function Giorno(ByVal Finestra As GestioneMensile, ByVal Cella As Integer) As String
        Dim Griglia As MyGrid_GestioneGiornaliera = Campo(Of MyGrid_GestioneGiornaliera())(Finestra, "gridGiorno")(Cella)
        Dim Righe As New List(Of String)
        For Riga As Integer = 0 To Campo(Of DataView())(Finestra, "dvGiorno")(Cella).Count - 1
            Righe.Add(Griglia(Riga, 0).ToString & "=" & CDbl(Griglia(Riga, 2)).ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(", ", Righe)
    End Function

    ''' <summary>
    ''' Opens November 2026 on the folder, then clicks Visualizza to load it; the extended option is
    ''' checked before that click so the choice is already set when the month loads.
    ''' </summary>
    Private Shared Function Visualizza(ByVal Cartella As String, Optional ByVal Estesa As Boolean = False) As GestioneMensile
        Dim Finestra As GestioneMensile = Mensile(Cartella, 2026, 11)
        If Estesa Then Campo(Of MyRadioButton)(Finestra, "optVisualizzazioneEstesa").Checked = True
        Campo(Of MyButton)(Finestra, "btnVisualizza").PerformClick()
        Return Finestra
    End Function

    ''' <summary>
    ''' Opens the day in cell 7 (2 November) and runs the action on its sheet meanwhile.
    ''' </summary>
    Private Shared Sub ApriGiorno(ByVal Finestra As GestioneMensile, ByVal Azione As Action(Of GestioneGiornaliera))
        ' The timer is armed before the click, because the click opens the sheet modally; the
        ' action then runs from inside that modal loop.
        Quando("GestioneGiornaliera", Sub(F) Azione(DirectCast(F, GestioneGiornaliera)))
        Campo(Of MyButton_GestioneGiornaliera())(Finestra, "btnGiorno")(7).PerformClick()
    End Sub

    ''' <summary>
    ''' Joins the named fields with single spaces, e.g. Ore 7 and Minuti 45 give "7 45", so one
    ''' assertion covers several columns.
    ''' </summary>
    Private Shared Function Valori(ByVal R As DataRow, ByVal ParamArray Campi() As String) As String
        Return String.Join(" ", Array.ConvertAll(Campi, Function(C) R(C).ToString))
    End Function

    ''' <summary>
    ''' Returns the first row of the sheet's table with that employee and, unless Commessa is left
    ''' at -1, that job code; returns Nothing when no row matches.
    ''' </summary>
    Private Shared Function Riga(ByVal Foglio As GestioneGiornaliera, ByVal Dipendente As String, Optional ByVal Commessa As Integer = -1) As DataRow
        For Each R As DataRow In Campo(Of DataTable)(Foglio, "dtGestione").Rows
            If R("Dipendente_Descrizione").ToString = Dipendente AndAlso (Commessa = -1 OrElse CInt(R("Commessa_Codice")) = Commessa) Then Return R
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub Visualizza_MostraOgniDipendenteAttivoColTotaleDelGiorno()
        Dim Finestra As GestioneMensile = Visualizza(DatiDiProva())
        ' 7:45 + 0:30 as decimal hours; Ferie counts in days; Verdi left on the 5th
        Assert.Equal("Bianchi Anna=0, Verdi Luca=8, Rossi Mario=8.25", Giorno(Finestra, 7))
        ' Cell 8 is the 3rd, where Bianchi's one day of Ferie shows as 1.
        Assert.Equal("Rossi Mario=0, Verdi Luca=0, Bianchi Anna=1", Giorno(Finestra, 8))
        ' Cell 25 is the 20th: Verdi, gone since the 5th, is no longer listed.
        Assert.Equal("Bianchi Anna=0, Rossi Mario=0", Giorno(Finestra, 25))
        ' Cell 5 falls before the 1st (cell 6), so its date label is hidden.
        Assert.False(Campo(Of MyLabel())(Finestra, "lblData")(5).Visible)
        ' another month hides the calendar; the loaded month chosen again shows it again
        Dim Calendario As MyPanel = Campo(Of MyPanel)(Finestra, "panelMese")
        Campo(Of MyComboBox)(Finestra, "cmbMese").SelectedValue = 10
        Assert.False(Calendario.Visible)
        Campo(Of MyComboBox)(Finestra, "cmbMese").SelectedValue = 11
        Campo(Of MyButton)(Finestra, "btnVisualizza").PerformClick()
        Assert.True(Calendario.Visible)
        ' a year that is not a year number loads nothing
        For Each Anno As String In {"abc", "0"}
            Campo(Of MyComboBox)(Finestra, "cmbAnno").Text = Anno
            Campo(Of MyButton)(Finestra, "btnVisualizza").PerformClick()
        Next
        ' Day 2 is unchanged after both bad years, so the month already loaded stayed in place.
        Assert.Equal("Bianchi Anna=0, Verdi Luca=8, Rossi Mario=8.25", Giorno(Finestra, 7))
        Finestra.Close()
    End Sub

    <Fact>
    Public Sub GiornoCompatto_PrecaricaModificaESalva()
        Dim Finestra As GestioneMensile = Visualizza(DatiDiProva())
        ApriGiorno(Finestra,
            Sub(Foglio)
                Dim Rossi As DataRow = Riga(Foglio, "Rossi Mario")
                Dim Bianchi As DataRow = Riga(Foglio, "Bianchi Anna")
                ' Rossi's job 10 is saved for the 2nd, so his saved 7:45 Ordinario and 0:30
                ' Straordinario show rather than his 8:00 standard; the total is 7:45 + 0:30 =
                ' 8:15.
                Assert.Equal("7 45 30 8 15", Valori(Rossi, "Ore_10_1", "Minuti_10_1", "Minuti_10_2", "@OreTotale", "@MinutiTotale"))
                ' none from the standard hours of the ended job 30
                Assert.Equal("4 30", Valori(Bianchi, "Ore_10_1", "Minuti_10_1"))
                ' Two hours of job-10 Straordinario on top of the 4:30 standard give the 6:30
                ' total checked next.
                ImpostaCella(Campo(Of MyDataGrid)(Foglio, "gridGestione"), "Bianchi Anna", "Ore_10_2", 2)
                Assert.Equal("6 30", Valori(Bianchi, "@OreTotale", "@MinutiTotale"))
                ' a negative correction is saved too
                ImpostaCella(Campo(Of MyDataGrid)(Foglio, "gridGestione"), "Rossi Mario", "Ore_20_1", -1)
                Campo(Of MyButton)(Foglio, "btnOK").PerformClick()
            End Sub)
        ' After OK: Bianchi has 4:30 + 2:00 = 6.5, and Rossi has 8.25 - 1 = 7.25.
        Assert.Equal("Bianchi Anna=6.5, Rossi Mario=7.25, Verdi Luca=8", Giorno(Finestra, 7))
        Finestra.Close()
    End Sub

    <Fact>
    Public Sub GiornoEsteso_FiltriCommessaOrarioEValori()
        Dim Finestra As GestioneMensile = Visualizza(DatiDiProva(), True)
        ApriGiorno(Finestra,
            Sub(Foglio)
                Dim Griglia As MyDataGrid = Campo(Of MyDataGrid)(Foglio, "gridGestione")
                ' Counts the rows the grid's bound list shows after filtering; the table itself
                ' keeps all 4.
                Dim Righe As Func(Of Integer) = Function() DirectCast(Griglia.DataSource, IList).Count
                ' job 10 for every employee, job 20 for Rossi only
                Assert.Equal(4, Campo(Of DataTable)(Foglio, "dtGestione").Rows.Count)
                ' In the extended view the columns are per hour type only (Ore_1) and the job is
                ' part of the row, so Bianchi's job-10 row holds the 4:30 standard.
                Assert.Equal("4 30", Valori(Riga(Foglio, "Bianchi Anna", 10), "Ore_1", "Minuti_1"))
                ' Choosing job 20 alone leaves only Rossi's row.
                Campo(Of MyComboBox)(Foglio, "cmbCommessaSingolaSelect").SelectedValue = 20
                Assert.Equal(1, Righe())
                Campo(Of MyButton)(Foglio, "btnCommesseDeselezionaTutte").PerformClick()
                Assert.Equal(0, Righe())
                Campo(Of MyButton)(Foglio, "btnCommesseSelezionaTutte").PerformClick()
                Assert.Equal(4, Righe())
                ' Only rows with a value remain: Rossi, Bianchi and Verdi on job 10. Rossi's
                ' job-20 row, with nothing saved and no standard, drops out.
                Campo(Of MyCheckBox)(Foglio, "chkDipendentiShowWithValue").Checked = True
                Assert.Equal(3, Righe())
                ' With hour type 2 chosen alone, Ore_2 must have a width above zero and Ore_1 a
                ' width of zero.
                Campo(Of MyComboBox)(Foglio, "cmbOrarioSingoloSelect").SelectedValue = 2
                For Each Colonna As MyDataGridTextColumn In Griglia.Columns
                    If Colonna.DataField = "Ore_1" OrElse Colonna.DataField = "Ore_2" Then
                        Assert.Equal(Colonna.DataField = "Ore_2", Griglia.Splits(Colonna.Split).DisplayColumns(Colonna).Width > 0)
                    End If
                Next
                Foglio.Close()
            End Sub)
        Finestra.Close()
    End Sub

    <Fact>
    Public Sub OK_OltreIlResiduo_AvvisaESalva()
        Dim Cartella As String = DatiDiProva()
        Dim Finestra As GestioneMensile = Visualizza(Cartella)
        Dim Avviso As String = Nothing
        ApriGiorno(Finestra,
            Sub(Foglio)
                ' Rossi already has 0:30 Straordinario, so one more hour makes 1:30 against his
                ' November allowance of 1 hour.
                ImpostaCella(Campo(Of MyDataGrid)(Foglio, "gridGestione"), "Rossi Mario", "Ore_10_2", 1)
                ' Armed after the edit, this timer catches the warning that btnOK raises.
                Quando("MessageBoxForm",
                    Sub(M)
                        Avviso = TestoMessaggio(M)
                        Premi(M, "OK")
                    End Sub)
                Campo(Of MyButton)(Foglio, "btnOK").PerformClick()
            End Sub)
        Assert.Contains("'Rossi Mario'", Avviso)
        ' ToShortDateString builds the expected dates in the running culture's format.
        Assert.Contains("Straordinario (" & #11/1/2026#.ToShortDateString & "-" & #11/30/2026#.ToShortDateString & "): 1 ore 30 / 1 ore", Avviso)
        ' A fresh Ore on the same folder reads the file back, showing the entry was written
        ' despite the warning.
        Dim Ore As New Ore With {.ConfigurazioniSoftware = New ConfigurazioniSoftware(Cartella)}
        Dim Salvata As OraClass = Ore.Load(#11/2/2026#, #11/2/2026#, True, 0, 0).Find(Function(O) O.Dipendente = 1 AndAlso O.CodiceOrario = 2)
        ' The saved value is 0:30 + 1:00 = 1:30, stored as 1 hour and 30 minutes.
        Assert.Equal({1, 30}, {Salvata.Ore, Salvata.Minuti})
        Finestra.Close()
    End Sub

    <Fact>
    Public Sub Chiusura_DopoUnaModifica_ChiedeENoLasciaAperto()
        Dim Finestra As GestioneMensile = Visualizza(DatiDiProva())
        Dim Domanda As String = Nothing
        ApriGiorno(Finestra,
            Sub(Foglio)
                ImpostaCella(Campo(Of MyDataGrid)(Foglio, "gridGestione"), "Bianchi Anna", "Ore_10_2", 2)
                Quando("MessageBoxForm",
                    Sub(M)
                        Domanda = TestoMessaggio(M)
                        Premi(M, "No")
                    End Sub)
                ' Answering No keeps the sheet open with the edit still in its table.
                Foglio.Close()
                Assert.True(Foglio.Visible)
                Assert.Equal("2", Valori(Riga(Foglio, "Bianchi Anna"), "Ore_10_2"))
                ' The Yes answer is armed before the second Close so that it catches that Close's
                ' question.
                Quando("MessageBoxForm", Sub(M) Premi(M, "Yes"))
                Foglio.Close()
            End Sub)
        Assert.Contains("Chiudere comunque?", Domanda)
        ' The month cell is as it was before, so closing with Yes dropped the 2-hour edit.
        Assert.Equal("Bianchi Anna=0, Verdi Luca=8, Rossi Mario=8.25", Giorno(Finestra, 7))
        Finestra.Close()
    End Sub

    <Fact>
    Public Sub Totali_SommePerDipendenteEPerCommessa()
        Dim Finestra As GestioneMensile = Visualizza(DatiDiProva(), True)
        Dim PerDipendente As DataTable = Nothing, PerCommessa As DataTable = Nothing
        ApriGiorno(Finestra,
            Sub(Foglio)
                Quando("GestioneGiornaliera_Totali",
                    Sub(T)
                        ' The tables are copied before the totals window closes, so the assertions
                        ' below work on copies.
                        PerDipendente = Campo(Of DataTable)(T, "dtTotaliDipendente").Copy
                        PerCommessa = Campo(Of DataTable)(T, "dtTotaliCommessa").Copy
                        T.Close()
                    End Sub)
                Campo(Of MyButton)(Foglio, "btnTotali").PerformClick()
                Foglio.Close()
            End Sub)
        Dim Rossi As DataRow = PerDipendente.Select("Dipendente_Descrizione = 'Rossi Mario'")(0)
        ' Per-employee totals: Rossi has 7:45 Ordinario and 0:30 Straordinario, 8:15 in all.
        Assert.Equal("7 45 30 8 15", Valori(Rossi, "Ore_1", "Minuti_1", "Minuti_2", "@OreTotale", "@MinutiTotale"))
        Dim Cantiere As DataRow = PerCommessa.Select("Commessa_Codice = 10")(0)
        ' 4:30 + 7:45 + 8:00 Ordinario, 0:30 Straordinario
        Assert.Equal("20 15 20 45", Valori(Cantiere, "Ore_1", "Minuti_1", "@OreTotale", "@MinutiTotale"))
        Finestra.Close()
    End Sub

    <Fact>
    Public Sub Stampa_PerDipendenteEPerCommessa_AVideoEInStampante()
        Dim Finestra As GestioneMensile = Visualizza(DatiDiProva())
        ' Printer output is counted as PDF files in the user's PDF folder written from one second
        ' before this point.
        Dim CartellaPdf As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim Inizio As Date = Now.AddSeconds(-1)
        Dim Stampati As Func(Of Integer) = Function() If(Directory.Exists(CartellaPdf), Array.FindAll(Directory.GetFiles(CartellaPdf, "*.pdf"), Function(F) File.GetLastWriteTime(F) >= Inizio).Length, 0)
        Dim Anteprime As New List(Of Integer)
        Dim RimastiAperti As Integer = 0
        ' Both toolbar buttons each print a per-employee and a per-job report, giving two previews
        ' and two printed files.
        For Each Uscita As String In {"tlbBtnVideo", "tlbBtnStampa"}
            Quando("Stampa",
                Sub(S)
                    For Each Opzione As String In {"optStampaDipendente", "optStampaCommessa"}
                        Campo(Of MyRadioButton)(S, Opzione).Checked = True
                        Dim Controllo As Timer
                        If Uscita = "tlbBtnVideo" Then
                            ' On screen, each report window must hold a preview control with a
                            ' document; Anteprime records 1 for each that does.
                            Controllo = Quando("ReportConfig_New",
                                Sub(R)
                                    Dim Anteprima As PrintPreviewControl = Viste_Anteprima(R)
                                    Anteprime.Add(If(Anteprima Is Nothing OrElse Anteprima.Document Is Nothing, 0, 1))
                                    R.Close()
                                End Sub)
                        Else
                            ' The dialog active, as after the user's click: a report window shown
                            ' after printing with no result that ends it is counted, then ended.
                            Attiva(S)
                            Controllo = Quando("ReportConfig_New",
                                Sub(R)
                                    If R.DialogResult = DialogResult.None Then RimastiAperti += 1
                                    R.DialogResult = DialogResult.Cancel
                                End Sub)
                        End If
                        Campo(Of MyButton)(S, "btnOK").PerformClick()
                        ' Stopping the timer after OK keeps an unused one from acting on a later
                        ' window.
                        Controllo.Stop()
                    Next
                    S.Close()
                End Sub)
            Dim Pulsante As ToolBarButton = Campo(Of MyToolBarButton)(Finestra, Uscita)
            ' Calls the toolbar handler directly with the button, as a click would raise it.
            Invoca(Finestra, "tlbStandard_ButtonClick", Pulsante.Parent, New ToolBarButtonClickEventArgs(Pulsante))
        Next
        Assert.Equal({1, 1}, Anteprime)
        Assert.Equal(0, RimastiAperti)
        ' a year that is not a number is not passed on; OK with an empty year box does nothing
        Campo(Of MyComboBox)(Finestra, "cmbAnno").Text = "abc"
        Dim AnnoMostrato As String = Nothing
        Quando("Stampa",
            Sub(S)
                ' The dialog must show the current year, not "abc".
                AnnoMostrato = Campo(Of MyNumericBox)(S, "txtAnno").Text
                Campo(Of MyNumericBox)(S, "txtAnno").Text = ""
                Campo(Of MyButton)(S, "btnOK").PerformClick()
                ' A default cursor shows that OK with no year left no wait cursor behind.
                Assert.Equal(Cursors.Default, S.Cursor)
                S.Close()
            End Sub)
        Invoca(Finestra, "tlbStandard_ButtonClick", Campo(Of MyToolBar)(Finestra, "tlbStandard"), New ToolBarButtonClickEventArgs(Campo(Of MyToolBarButton)(Finestra, "tlbBtnVideo")))
        Assert.Equal(Now.Year.ToString, AnnoMostrato)
        ' Printed files can appear late, so this polls for up to 60 seconds for both.
        Dim Attesa As Date = Now.AddSeconds(60)
        While Stampati() < 2 AndAlso Now < Attesa
            Threading.Thread.Sleep(500)
        End While
        Assert.Equal(2, Stampati())
        Finestra.Close()
    End Sub

    ''' <summary>
    ''' Searches child controls depth first and returns the first PrintPreviewControl, or Nothing.
    ''' </summary>
    Private Shared Function Viste_Anteprima(ByVal Contenitore As Control) As PrintPreviewControl
        For Each Oggetto As Control In Contenitore.Controls
            If TypeOf Oggetto Is PrintPreviewControl Then Return DirectCast(Oggetto, PrintPreviewControl)
            Dim Trovata As PrintPreviewControl = Viste_Anteprima(Oggetto)
            If Trovata IsNot Nothing Then Return Trovata
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub SceltaCompattaEstesa_SalvataERitrovataAllAvvio()
        Dim Cartella As String = DatiDiProva()
        Dim Finestra As GestioneMensile = Visualizza(Cartella, True)
        ApriGiorno(Finestra, Sub(Foglio) Foglio.Close())
        Finestra.Close()
        ' A new window on the same folder must find the extended choice again, so that choice is
        ' kept with the data folder and not in the closed window.
        Finestra = Mensile(Cartella, 2026, 11)
        Assert.True(Campo(Of MyRadioButton)(Finestra, "optVisualizzazioneEstesa").Checked)
        Finestra.Close()
    End Sub

End Class
