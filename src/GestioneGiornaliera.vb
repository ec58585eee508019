''' <summary>
''' Daily timesheet dialog for one date. Before showing it, the caller sets ConfigurazioniSoftware,
''' Giorno, Mese, Anno, GiornoSettimana and OreDefinite, and checks one of the two view options,
''' because Form_Load reads all of them to build the grid. All editing happens in dtGestione:
''' DefinizioneGrid fills it, the filter handlers re-bind it, BeforeColUpdate keeps its row totals,
''' and btnOK_Click turns it into saved hour records. bOK then reports whether a save happened.
''' </summary>
Public Class GestioneGiornaliera

    ''' <summary>
    ''' Shared configuration object. Every loader field and every localized text on the form goes
    ''' through it, so it must be assigned before the form loads.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ''' <summary>
    ''' Day, weekday, month and year of the sheet. New Date(Anno, Mese, Giorno) is built from three
    ''' of them in Load, DefinizioneGrid and btnOK_Click, so an impossible combination throws
    ''' ArgumentOutOfRangeException at those points.
    ''' </summary>
    Private _Giorno As Integer
    Private _GiornoSettimana As Integer
    Private _Mese As Integer
    Private _Anno As Integer

    'Classi private
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    'Classi Grafica
    Private ReadOnly panelVisualizza As New Configurazioni.MyPanel
    Private ReadOnly lblGiorno As New Configurazioni.MyLabel(1)
    Private ReadOnly btnOK As New Configurazioni.MyButton(1)
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton(1)
    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly panelVisualizzazioneTipo As New Configurazioni.MyPanel
    Public ReadOnly optVisualizzazioneCompatta As New Configurazioni.MyRadioButton
    Public ReadOnly optVisualizzazioneEstesa As New Configurazioni.MyRadioButton
    Private ReadOnly gridGestione As New Configurazioni.MyDataGrid
    Private ReadOnly gridGestione_colDipendenti_Codice As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridGestione_colDipendenti_Descrizione As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridGestione_colCommessa_Codice As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridGestione_colCommessa_Descrizione As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridGestione_colDipendenti_Note As New Configurazioni.MyDataGridTextColumn
    ''' <summary>
    ''' Grid columns collected by DefinizioneGrid. Keeping them in three lists means they are added
    ''' to the grid kind by kind: every day column first, then every hour column, then every minute
    ''' column. Each column records in its Split property the split of its hour-type group.
    ''' </summary>
    Private ReadOnly GridColumnsGiorni As New List(Of Configurazioni.MyDataGridNumericColumn)
    Private ReadOnly GridColumnsOre As New List(Of Configurazioni.MyDataGridNumericColumn)
    Private ReadOnly GridColumnsMinuti As New List(Of Configurazioni.MyDataGridNumericColumn)
    Private ReadOnly dtGestione As New DataTable
    Private ReadOnly GestioneDipendenti As New Configurazioni.Dipendenti 'Legge al caricamento su gridGestione
    Private ReadOnly GestioneOre As New Configurazioni.Ore 'Legge in Ricerca Orari Inseriti
    Private ReadOnly GestioneOrariConfigurazione As New Configurazioni.OrariConfigurazione
    Private ReadOnly GestioneCommesse As New Configurazioni.Commesse
    Private ReadOnly lblCommessaSingolaSelect As New Configurazioni.MyLabel(1)
    Private ReadOnly cmbCommessaSingolaSelect As New Configurazioni.MyComboBox(1)
    Private ReadOnly lblOrarioSingoloSelect As New Configurazioni.MyLabel(1)
    Private ReadOnly cmbOrarioSingoloSelect As New Configurazioni.MyComboBox(1)
    Private ReadOnly lblDipendentiShowWithValue As New Configurazioni.MyLabel(1)
    Private ReadOnly chkDipendentiShowWithValue As New Configurazioni.MyCheckBox
    Private ReadOnly tvwCommesse As New Configurazioni.MyTreeViewCheck
    Private ReadOnly panelCommesseSeleziona As New Configurazioni.MyPanel
    Private ReadOnly btnCommesseSelezionaTutte As New Configurazioni.MyButton(1)
    Private ReadOnly btnCommesseDeselezionaTutte As New Configurazioni.MyButton(1)
    Private ReadOnly btnTotali As New Configurazioni.MyButton(1)

    'Private
    Private _OreDefinite As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Width given to every numeric grid column. It starts at 60 and is lowered by DefinizioneGrid
    ''' and Grid_SetColumnsVisible as the number of splits or selected jobs grows.
    ''' </summary>
    Private StdColWidth As Integer = 60
    ''' <summary>
    ''' Set by any cell edit and cleared by a completed save. While it is True, closing the form
    ''' asks for confirmation.
    ''' </summary>
    Private bModifica As Boolean = False

    'Public
    Public bOK As Boolean = False
    ''' <summary>
    ''' Turned False in Form_Disposed, so code that keeps a reference to the form can tell that it
    ''' has gone.
    ''' </summary>
    Public IsOpen As Boolean = True

    ''' <summary>
    ''' Must be set before Load, which passes this same instance to every loader field and to the
    ''' standard layout routines.
    ''' </summary>
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property
    ''' <summary>
    ''' Keys that already have hours defined for the day and so receive no standard-hour prefill. In
    ''' compact view a key is the employee code alone; in extended view it is employee code, "#" and
    ''' job code, for example "12#5". Replacing the list after Load has no effect.
    ''' </summary>
    Public Property OreDefinite() As List(Of String)
        Get
            Return _OreDefinite
        End Get
        Set(ByVal value As List(Of String))
            _OreDefinite = value
        End Set
    End Property
    ''' <summary>
    ''' Weekday number with two uses. It is appended to "K" to look up the day name in collGiorni
    ''' for the heading, and it is compared with OrarioStandardClass.Giorno to choose which standard
    ''' hours apply to this sheet.
    ''' </summary>
    Public Property GiornoSettimana() As Integer
        Get
            Return _GiornoSettimana
        End Get
        Set(ByVal value As Integer)
            If value <> _GiornoSettimana Then
                _GiornoSettimana = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Day of month. Together with Mese and Anno it forms the sheet date passed to every load, to
    ''' the heading, to the save calls and to each saved hour entry.
    ''' </summary>
    Public Property Giorno() As Integer
        Get
            Return _Giorno
        End Get
        Set(ByVal value As Integer)
            If value <> _Giorno Then
                _Giorno = value
            End If
        End Set
    End Property
    Public Property Mese() As Integer
        Get
            Return _Mese
        End Get
        Set(ByVal value As Integer)
            If value <> _Mese Then
                _Mese = value
            End If
        End Set
    End Property
    Public Property Anno() As Integer
        Get
            Return _Anno
        End Get
        Set(ByVal value As Integer)
            If value <> _Anno Then
                _Anno = value
            End If
        End Set
    End Property

#Region " FORM "
    ''' <summary>
    ''' Builds the form in a fixed order: attach handlers, create the toolbar and filter controls,
    ''' bind both combos, build and fill the grid in DefinizioneGrid, add the buttons, and lay
    ''' everything out in ConfiguraOggetti. Layout must come last because it sizes the form from the
    ''' grid and checks whether job tree nodes exist, and DefinizioneGrid creates both.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler cmbCommessaSingolaSelect.SelectedIndexChanged, AddressOf cmbCommessaSingolaSelect_SelectedIndexChanged
        AddHandler cmbOrarioSingoloSelect.SelectedIndexChanged, AddressOf cmbOrarioSingoloSelect_SelectedIndexChanged
        AddHandler gridGestione.FetchCellStyle, AddressOf gridGestione_FetchCellStyle
        AddHandler gridGestione.BeforeColUpdate, AddressOf gridGestione_BeforeColUpdate
        AddHandler btnCommesseSelezionaTutte.Click, AddressOf btnCommesseSelezionaTutte_Click
        AddHandler btnCommesseDeselezionaTutte.Click, AddressOf btnCommesseDeselezionaTutte_Click
        AddHandler tvwCommesse.NodeMouseClick, AddressOf tvwCommesse_NodeMouseClick
        AddHandler chkDipendentiShowWithValue.CheckedChanged, AddressOf chkDipendentiShowWithValue_CheckedChanged
        AddHandler btnTotali.Click, AddressOf btnTotali_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' Kept hidden while controls are created and moved, so the user never sees the form half
        ' built. It is shown again at the end of Load.
        Me.Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(97) & _
                " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 3
                .Tag = "HELP"
            End With
            Me.Controls.Add(tlbStandard)
        End With

        ' Every loader receives the same configuration before any of its Load calls below,
        ' including those made inside DefinizioneGrid.
        GestioneDipendenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneOre.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneOrariConfigurazione.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneCommesse.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' The view-type panel is never made visible here. The choice between compact and extended
        ' comes only from the public option buttons that the caller sets before showing the form.
        With panelVisualizzazioneTipo
            .PosizioneRiga = 1
            .Visible = False
        End With
        Me.Controls.Add(panelVisualizzazioneTipo)
        With optVisualizzazioneCompatta
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 856
            panelVisualizzazioneTipo.Controls.Add(optVisualizzazioneCompatta)
        End With
        With optVisualizzazioneEstesa
            .PosizioneRiga = optVisualizzazioneCompatta.PosizioneRiga + 1
            .PosizioneColonna = optVisualizzazioneCompatta.PosizioneColonna
            .IndiceDescrizione = 857
            panelVisualizzazioneTipo.Controls.Add(optVisualizzazioneEstesa)
        End With

        With panelVisualizza
            .PosizioneRiga = 1
            Me.Controls.Add(panelVisualizza)
        End With
        ' Heading made of weekday name, day, month name and year. The weekday comes from
        ' collGiorni under the key "K" plus GiornoSettimana, for example "K3".
        With lblGiorno
            .Text = ConfigurazioniSoftware.collGiorni.Item("K" & GiornoSettimana).ToString & " " & Giorno.ToString.Trim & " " & ConfigurazioniSoftware.FindMonthName(Mese) & " " & Anno.ToString.Trim
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .ForeColor = Color.Blue
            .BackgroundStyle.BackColor = Color.Orange
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
        End With
        panelVisualizza.Controls.Add(lblGiorno)

        With Me.lblCommessaSingolaSelect
            .IndiceDescrizione = 861
            .PosizioneRiga = lblGiorno.PosizioneRiga + 1
            .PosizioneColonna = 1
            panelVisualizza.Controls.Add(lblCommessaSingolaSelect)
        End With
        With cmbCommessaSingolaSelect
            .PosizioneRiga = lblCommessaSingolaSelect.PosizioneRiga
            .PosizioneColonna = lblCommessaSingolaSelect.PosizioneColonna + 1
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            ' Width is 20% of the screen width, for example 384 on a 1920-wide screen. The job
            ' tree later copies this width, and the drop-down list is made 40% wider than the box.
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            panelVisualizza.Controls.Add(cmbCommessaSingolaSelect)
        End With
        With cmbCommessaSingolaSelect
            .ValueMember = "Codice"
            .DisplayMember = "Descrizione"
            ' Lists the jobs for the sheet date. Its ValueMember, Codice, is compared with the
            ' tree node tags when a single job is chosen.
            .DataSource = GestioneCommesse.Load("", True, True, New Date(Anno, Mese, Giorno), False)
        End With
        cmbCommessaSingolaSelect.DropDownWidth = cmbCommessaSingolaSelect.Width * 1.4

        With Me.lblOrarioSingoloSelect
            .IndiceDescrizione = 906
            .PosizioneRiga = lblCommessaSingolaSelect.PosizioneRiga + 1
            .PosizioneColonna = lblCommessaSingolaSelect.PosizioneColonna
            panelVisualizza.Controls.Add(lblOrarioSingoloSelect)
        End With
        With cmbOrarioSingoloSelect
            .PosizioneRiga = lblOrarioSingoloSelect.PosizioneRiga
            .PosizioneColonna = lblOrarioSingoloSelect.PosizioneColonna + 1
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            panelVisualizza.Controls.Add(cmbOrarioSingoloSelect)
        End With
        With cmbOrarioSingoloSelect
            .ValueMember = "Codice"
            .DisplayMember = "Descrizione"
            ' Hour-type list. Its selected value drives the column filter in
            ' Grid_SetColumnsVisible, where -1 leaves every hour type visible.
            .DataSource = GestioneOrariConfigurazione.Load("", False, False, True, False)
        End With

        With Me.lblDipendentiShowWithValue
            .IndiceDescrizione = 898
            .PosizioneRiga = lblOrarioSingoloSelect.PosizioneRiga + 1
            .PosizioneColonna = lblCommessaSingolaSelect.PosizioneColonna
            panelVisualizza.Controls.Add(lblDipendentiShowWithValue)
        End With
        With Me.chkDipendentiShowWithValue
            .PosizioneRiga = lblDipendentiShowWithValue.PosizioneRiga
            .PosizioneColonna = lblDipendentiShowWithValue.PosizioneColonna + 1
            panelVisualizza.Controls.Add(chkDipendentiShowWithValue)
        End With

        ' Job tree with one node per active job, filled inside DefinizioneGrid. A node's ImageKey,
        ' "ON" or "OFF", is the selection state that Grid_SetColumnsVisible reads, and its Tag
        ' holds the job code.
        With tvwCommesse
            .PosizioneRiga = panelVisualizza.PosizioneRiga
            .ImageList = ConfigurazioniSoftware.imlCheck
            .MaxVisibleNodes = 3
            .Width = cmbCommessaSingolaSelect.Width
            Me.Controls.Add(tvwCommesse)
        End With

        DefinizioneGrid()

        btnTotali.IndiceDescrizione = 855
        Me.Controls.Add(btnTotali)

        btnOK.IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.OK
        Me.Controls.Add(btnOK)
        btnAnnulla.IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
        Me.Controls.Add(btnAnnulla)

        ConfiguraOggetti()

        Me.Visible = True
    End Sub
    Private Sub Form_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into Tab, so it moves focus to the next control instead of acting as
        ' confirmation.
        If e.KeyChar = ChrW(Keys.Enter) Then
            SendKeys.Send(vbTab)
        End If
    End Sub
    Private Sub Form_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The configured help key opens the Italian topic when LinguaUtente is "ITALIANO", and the
        ' English topic for every other language; the toolbar button does the same.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Giornaliera")
            Else
                ConfigurazioniSoftware.Help_Avvia("Daily Management")
            End If
        End If
    End Sub
    Private Sub Form_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Asks only when a cell was edited since the form opened or since the last save. No is the
        ' default button, and answering No cancels the close, so the form stays open with the
        ' edits intact.
        If bModifica Then
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & System.Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Releases the grid's table and the background image, and marks the form closed.
    ''' </summary>
    Private Sub Form_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        'Rilascio gli handle del componente
        dtGestione.Dispose()
        If Not Me.BackgroundImage Is Nothing Then Me.BackgroundImage.Dispose()

        ' Forces a full collection and waits for finalizers before IsOpen turns False, so the
        ' released resources are reclaimed before the form reports itself gone.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        IsOpen = False
    End Sub
#End Region

#Region " CONTROLLI FORM "
    ''' <summary>
    ''' Single layout pass run after DefinizioneGrid. It places the filter panel, the job tree and
    ''' the buttons relative to the grid, then sizes the form around the Cancel button and centres
    ''' it on screen.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        ' Split captions are made three times taller, so two-line captions (job description over
        ' hour-type description) fit.
        For Each objSplit As C1.Win.C1TrueDBGrid.Split In gridGestione.Splits
            objSplit.CaptionHeight *= 3
        Next
        '--------------------------------------------------------------------------

        panelVisualizza.Left = gridGestione.Left

        ' In extended view the first split is kept at least as wide as the employee and job
        ' descriptions together, and the "with values" check box is shown. Compact view hides the
        ' check box because only the extended row filter uses it.
        If optVisualizzazioneEstesa.Checked Then
            gridGestione.Splits(0).MinWidth = gridGestione_colDipendenti_Descrizione.Width + gridGestione_colCommessa_Descrizione.Width
            lblDipendentiShowWithValue.Visible = True
            chkDipendentiShowWithValue.Visible = True
        Else
            lblDipendentiShowWithValue.Visible = False
            chkDipendentiShowWithValue.Visible = False
        End If
        gridGestione.Width += CInt(20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        tvwCommesse.Left = panelVisualizza.Left + panelVisualizza.Width + (5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        panelVisualizzazioneTipo.Left = gridGestione.Left

        If tvwCommesse.Nodes.Count > 0 Then
            ' Only when jobs were loaded. The select-all button is shifted right by half the width
            ' difference, centring it on the deselect button; widths of 120 and 100 give a shift
            ' of 10.
            btnCommesseSelezionaTutte.Left += CInt((btnCommesseDeselezionaTutte.Width - btnCommesseSelezionaTutte.Width) / 2)
            panelCommesseSeleziona.Left = tvwCommesse.Left + tvwCommesse.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End If

        btnAnnulla.Top = gridGestione.Top + gridGestione.Height + (10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        ' Cancel's right edge lines up with whichever ends further right, the grid or the job
        ' selection panel, even when that panel is hidden. OK sits to its left and Totals at the
        ' grid's left edge, on the same row.
        btnAnnulla.Left = Math.Max(gridGestione.Left + gridGestione.Width, panelCommesseSeleziona.Left + panelCommesseSeleziona.Width) - btnAnnulla.Width

        btnOK.Top = btnAnnulla.Top
        btnOK.Left = btnAnnulla.Left - btnOK.Width - (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        btnTotali.Top = btnAnnulla.Top
        btnTotali.Left = gridGestione.Left
        btnTotali.Height = btnAnnulla.Height

        ' Form size adds margins scaled by the Width_FattoreMoltiplicativo and
        ' Height_FattoreMoltiplicativo factors around the Cancel button, which is the right-most
        ' and lowest control.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        'Posiziono l'immagine di sfondo
        If ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 Then
            ' A background image is applied only when a path is configured and the file exists.
            If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then
                Me.BackgroundImage = Image.FromFile(ConfigurazioniSoftware.CurrentOptions.FileSfondo)
            End If
        End If

        'Inserisco il tool Help 
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        Me.CenterToScreen()
    End Sub
    ''' <summary>
    ''' Builds dtGestione and the grid in one pass: fixed columns, one split per hour-type group,
    ''' employee rows, the totals split, saved hours for the day, standard-hour prefill, minute
    ''' normalization, then the grid columns and the binding. Saved and standard hours are written
    ''' into rows found by employee, and into columns named after job and hour type, so rows and
    ''' columns must exist first.
    ''' </summary>
    Private Sub DefinizioneGrid()
        Dim dataOre As Date = New Date(Anno, Mese, Giorno)
        Dim listOrari As List(Of Configurazioni.OrarioConfigurazioneClass) = GestioneOrariConfigurazione.Load("", False, False, False, False)
        Dim listCommesse As List(Of Configurazioni.CommessaClass) = GestioneCommesse.Load(String.Empty, True, False, dataOre, False)
        Dim hasGestioneSede As Boolean = ConfigurazioniSoftware.CurrentOptions.HasGestioneSede

        ' With no jobs for the date, a placeholder with code 0 is used, so the views still have
        ' one job to build from. In compact view, code 0 accepts every hour type.
        If listCommesse.Count = 0 Then
            listCommesse.Add(New Configurazioni.CommessaClass() With {.Codice = 0})
        End If

        'Campi griglia standard
        With dtGestione.Columns
            .Add("Dipendente_Codice", GetType(Integer))
            .Add("Dipendente_Descrizione", GetType(String))
            .Add("Commessa_Codice", GetType(Integer))
            .Add("Commessa_Descrizione", GetType(String))
            .Add("Dipendente_Note", GetType(String))
        End With
        dtGestione.AcceptChanges()


        gridGestione.Visible = False
        gridGestione.DataSource = Nothing

        'Posiziono i nomi delle colonne mensili
        Dim NumeroSplit As Integer = 0
        GridColumnsGiorni.Clear()
        GridColumnsOre.Clear()
        GridColumnsMinuti.Clear()
        ' Extended view reserves split 1 for the employee and job columns, so its hour-type groups
        ' start at split 2.
        If optVisualizzazioneEstesa.Checked Then
            'Se c'è solo una Commessa possibile la visualizzo, poi la nascondo
            NumeroSplit += 1
            gridGestione.InsertHorizontalSplit(NumeroSplit)
            gridGestione.Splits(NumeroSplit).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            gridGestione.Splits(NumeroSplit).Caption = ConfigurazioniSoftware.DescrizioniInLingua(98)
        End If

        ' Each active job becomes a tree node that starts selected ("ON") and is tagged with its
        ' code. The tag is later matched against the job part of compact column names and against
        ' Commessa_Codice in the extended row filter.
        For Each Commessa As Configurazioni.CommessaClass In listCommesse
            'Aggiungo le commesse valide nell'intervallo di date selezionato
            '-------------------------------------------------------------------------------------------
            If Commessa.IsAttiva(dataOre) Then
                Dim nodo As New Configurazioni.MyTreeViewNodeCheck
                nodo.Text = Commessa.Descrizione
                nodo.ImageKey = "ON"
                nodo.SelectedImageKey = "ON"
                nodo.Tag = Commessa.Codice.ToString
                tvwCommesse.Nodes.Add(nodo)

                If optVisualizzazioneEstesa.Checked Then
                    'Visualizzazione ESTESA
                    '--------------------------------------------------------
                    For Each Dipendente As Configurazioni.DipendenteClass In GestioneDipendenti.Load("Cognome, Nome")
                        If Dipendente.IsAttivo(dataOre) Then
                            Dim InserisciDipendente As Boolean = False
                            ' A job with no DipendentiValidi list, or an empty one, accepts every
                            ' active employee; otherwise only the listed codes get a row. With two
                            ' jobs and three employees, where the first job lists a single
                            ' employee, this gives 1 + 3 = 4 rows.
                            If Commessa.DipendentiValidi Is Nothing OrElse Commessa.DipendentiValidi.Count = 0 Then
                                InserisciDipendente = True
                            Else
                                If Commessa.DipendentiValidi.Contains(Dipendente.Codice) Then InserisciDipendente = True
                            End If

                            If InserisciDipendente Then
                                Dim newRow As DataRow = dtGestione.Rows.Add()

                                With newRow
                                    .Item("Commessa_Codice") = Commessa.Codice
                                    .Item("Commessa_Descrizione") = Commessa.Descrizione
                                    .Item("Dipendente_Codice") = Dipendente.Codice
                                    .Item("Dipendente_Descrizione") = Dipendente.NomeCompleto
                                End With
                            End If
                        End If
                    Next
                Else
                    'Visualizzazione COMPATTA
                    '--------------------------------------------------------
                    For Each oraConfigurazione As Configurazioni.OrarioConfigurazioneClass In listOrari
                        Dim OrarioValido As Boolean = False

                        ' Compact view: the code-0 job accepts every hour type. Any other job
                        ' accepts only the hour types in OrariValidi, and none at all when
                        ' OrariValidi is Nothing, which gives that job no columns.
                        If Commessa.Codice = 0 Then 'Gestione di commessa nessuna
                            OrarioValido = True
                        Else
                            If Commessa.OrariValidi IsNot Nothing Then
                                For Each i As Integer In Commessa.OrariValidi
                                    If i = oraConfigurazione.Codice Then
                                        OrarioValido = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        If OrarioValido Then

                            'Aggiungo le colonne ore e minuti
                            Dim ColumnOreName As String = Commessa.Codice.ToString.TrimEnd() & "_" & oraConfigurazione.Codice.ToString.TrimEnd()

                            With dtGestione.Columns
                                .Add("Giorni_" & ColumnOreName, GetType(Double))
                                .Add("Ore_" & ColumnOreName, GetType(Integer))
                                .Add("Minuti_" & ColumnOreName, GetType(Integer))
                            End With

                            'Definisco la colonna giorni
                            '-------------------------------------------------------
                            Dim grdColGiorni As New Configurazioni.MyDataGridNumericColumn
                            With grdColGiorni
                                ' An hour type with HasGiorniDefinition is entered as days with
                                ' two decimals; any other is entered as hours plus minutes. In
                                ' compact view only the used columns enter the lists, so the
                                ' unused ones never reach the grid, although their table columns
                                ' exist.
                                If oraConfigurazione.HasGiorniDefinition Then
                                    .IndiceDescrizione = 724
                                    .DataField = "Giorni_" & ColumnOreName
                                    .Definisci_Limiti(9999, -9999, 2)
                                    .Split = NumeroSplit + 1
                                    GridColumnsGiorni.Add(grdColGiorni)
                                Else
                                    .Visibile = False
                                End If
                            End With 'Fine Definisco la colonna giorni
                            '-------------------------------------------------------

                            'Definisco la colonna ore
                            '-------------------------------------------------------
                            Dim grdColOre As New Configurazioni.MyDataGridNumericColumn
                            With grdColOre
                                If Not oraConfigurazione.HasGiorniDefinition Then
                                    .IndiceDescrizione = 701
                                    .DataField = "Ore_" & ColumnOreName
                                    .Definisci_Limiti(99999, -99999, 0)
                                    .Split = NumeroSplit + 1
                                    GridColumnsOre.Add(grdColOre)
                                Else
                                    .Visibile = False
                                End If
                            End With 'Fine Definisco la colonna ore
                            '-------------------------------------------------------

                            'Definisco la colonna minuti
                            '-------------------------------------------------------
                            Dim grdColMinuti As New Configurazioni.MyDataGridNumericColumn
                            With grdColMinuti
                                If Not oraConfigurazione.HasGiorniDefinition Then
                                    .IndiceDescrizione = 702
                                    .DataField = "Minuti_" & ColumnOreName
                                    .Definisci_Limiti(59, 0, 0)
                                    .Split = NumeroSplit + 1
                                    GridColumnsMinuti.Add(grdColMinuti)
                                Else
                                    .Visibile = False
                                End If
                            End With 'Fine Definisco la colonna minuti
                            '-------------------------------------------------------

                            'Inserisco gli splits
                            '-------------------------------------------------------
                            NumeroSplit += 1
                            ' Each group takes the next split index. The columns above were given
                            ' NumeroSplit + 1 before this increment, so they land in the split
                            ' inserted here: a first group gets Split 1, and split 1 is inserted.
                            gridGestione.InsertHorizontalSplit(NumeroSplit)
                            gridGestione.Splits(NumeroSplit).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                            ' The job name is added to the caption only when more than one job
                            ' exists; with a single job the caption shows just the hour type.
                            If listCommesse.Count > 1 Then
                                gridGestione.Splits(NumeroSplit).Caption = Commessa.Descrizione & Environment.NewLine & oraConfigurazione.Descrizione
                            Else
                                gridGestione.Splits(NumeroSplit).Caption = oraConfigurazione.Descrizione
                            End If
                        End If
                    Next
                End If
            End If
        Next
        dtGestione.AcceptChanges()

        ' Extended view adds one column group per configured hour type, named by the hour-type
        ' code alone, with rows already created per employee and job. Unlike compact view, hidden
        ' columns also enter the lists, as invisible grid columns.
        If optVisualizzazioneEstesa.Checked Then
            Dim oraConfigurazione As Configurazioni.OrarioConfigurazioneClass
            For Each oraConfigurazione In listOrari
                Dim oraConfigurazioneCodice As String = oraConfigurazione.Codice.ToString.TrimEnd()
                'Aggiungo le colonne ore e minuti
                dtGestione.Columns.Add("Giorni_" & oraConfigurazioneCodice, GetType(System.Double))
                dtGestione.Columns.Add("Ore_" & oraConfigurazioneCodice, GetType(System.Int32))
                dtGestione.Columns.Add("Minuti_" & oraConfigurazioneCodice, GetType(System.Int32))

                'Definisco la colonna giorni
                '-------------------------------------------------------
                Dim grdColGiorni As New Configurazioni.MyDataGridNumericColumn
                With grdColGiorni
                    If oraConfigurazione.HasGiorniDefinition Then
                        .IndiceDescrizione = 724
                        .DataField = "Giorni_" & oraConfigurazioneCodice
                        .Definisci_Limiti(9999, -9999, 2)
                        .Split = NumeroSplit + 1
                    Else
                        .Visibile = False
                    End If
                End With 'Fine Definisco la colonna giorni
                '-------------------------------------------------------
                GridColumnsGiorni.Add(grdColGiorni)

                'Definisco la colonna ore
                '-------------------------------------------------------
                Dim grdColOre As New Configurazioni.MyDataGridNumericColumn
                With grdColOre
                    If Not oraConfigurazione.HasGiorniDefinition Then
                        .IndiceDescrizione = 701
                        .DataField = "Ore_" & oraConfigurazioneCodice
                        .Definisci_Limiti(99999, -99999, 0)
                        .Split = NumeroSplit + 1
                    Else
                        .Visibile = False
                    End If
                End With 'Fine Definisco la colonna ore
                '-------------------------------------------------------
                GridColumnsOre.Add(grdColOre)

                'Definisco la colonna minuti
                '-------------------------------------------------------
                Dim grdColMinuti As New Configurazioni.MyDataGridNumericColumn
                With grdColMinuti
                    If Not oraConfigurazione.HasGiorniDefinition Then
                        .IndiceDescrizione = 702
                        .DataField = "Minuti_" & oraConfigurazioneCodice
                        .Definisci_Limiti(59, 0, 0)
                        .Split = NumeroSplit + 1
                    Else
                        .Visibile = False
                    End If
                End With 'Fine Definisco la colonna minuti
                '-------------------------------------------------------
                GridColumnsMinuti.Add(grdColMinuti)

                'Inserisco gli splits
                '-------------------------------------------------------
                NumeroSplit += 1
                gridGestione.InsertHorizontalSplit(NumeroSplit)

                gridGestione.Splits(NumeroSplit).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                gridGestione.Splits(NumeroSplit).Caption = oraConfigurazione.Descrizione
            Next
        ElseIf optVisualizzazioneCompatta.Checked Then
            ' Compact view gets one row per active employee in surname, name order.
            ' Commessa_Codice is left DBNull, so the job of each value comes from its column name.
            For Each dipendente As Configurazioni.DipendenteClass In GestioneDipendenti.Load("Cognome, Nome")
                If dipendente.IsAttivo(dataOre) Then
                    'Aggiungo le righe dei vari dipendenti:
                    '------------------------------------------
                    Dim newRow As DataRow = dtGestione.Rows.Add()
                    With newRow
                        .Item("Dipendente_Codice") = dipendente.Codice
                        .Item("Dipendente_Descrizione") = dipendente.NomeCompleto
                    End With
                End If
            Next

            ' Totals button hidden in compact view, so only extended view offers the totals
            ' window.
            btnTotali.Visible = False 'Solo se in visualizzazione compatta
        End If

        ' Job filtering (combo, tree and select/deselect buttons) appears only when more than one
        ' job exists. With a single job all of it stays hidden.
        If listCommesse.Count > 1 Then
            lblCommessaSingolaSelect.Visible = True
            cmbCommessaSingolaSelect.Visible = True
            With panelCommesseSeleziona
                .PosizioneRiga = tvwCommesse.PosizioneRiga
                .Visible = True
                Me.Controls.Add(panelCommesseSeleziona)
            End With
            'btnCommesseDeselezionaTutte
            With btnCommesseDeselezionaTutte
                .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
                .AutoSize = True
                .IndiceDescrizione = 817
                .PosizioneRiga = 1
                .PosizioneColonna = 1
                panelCommesseSeleziona.Controls.Add(btnCommesseDeselezionaTutte)
            End With
            'btnCommesseSelezionaTutte
            With btnCommesseSelezionaTutte
                .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
                .AutoSize = True
                .IndiceDescrizione = 818
                .PosizioneRiga = 2
                .PosizioneColonna = 1
                panelCommesseSeleziona.Controls.Add(btnCommesseSelezionaTutte)
            End With
            tvwCommesse.Visible = True
        Else
            lblCommessaSingolaSelect.Visible = False
            cmbCommessaSingolaSelect.Visible = False
            tvwCommesse.Visible = False
            panelCommesseSeleziona.Visible = False
        End If

        '------------------------------
        'Rimuovo le parti inutili 
        '-----------------------------
        gridGestione.Splits(0).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
        gridGestione.Splits(0).Caption = ConfigurazioniSoftware.DescrizioniInLingua(98)
        ' The first split gets no vertical scroll bar.
        gridGestione.Splits(0).VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None

        'Sommatoria
        With dtGestione.Columns
            ' Row totals are computed, never typed: the columns are locked and filled here and in
            ' BeforeColUpdate. They share one last split captioned as totals.
            .Add("@OreTotale", GetType(Integer))
            .Add("@MinutiTotale", GetType(Integer))

            'Definisco la colonna ore
            '-------------------------------------------------------
            Dim grdColOre As New Configurazioni.MyDataGridNumericColumn
            With grdColOre
                .IndiceDescrizione = 701
                .DataField = "@OreTotale"
                .Definisci_Limiti(24, 0, 0)
                .Split = NumeroSplit + 1
                .Locked = True
                GridColumnsOre.Add(grdColOre)
            End With 'Fine Definisco la colonna ore
            '-------------------------------------------------------

            'Definisco la colonna minuti
            '-------------------------------------------------------
            Dim grdColMinuti As New Configurazioni.MyDataGridNumericColumn
            With grdColMinuti
                .IndiceDescrizione = 702
                .DataField = "@MinutiTotale"
                .Definisci_Limiti(59, 0, 0)
                .Split = NumeroSplit + 1
                .Locked = True
                GridColumnsMinuti.Add(grdColMinuti)
            End With 'Fine Definisco la colonna minuti
            '-------------------------------------------------------
        End With

        'Inserisco gli splits
        '-------------------------------------------------------
        NumeroSplit += 1

        gridGestione.InsertHorizontalSplit(NumeroSplit)
        gridGestione.Splits(NumeroSplit).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
        gridGestione.Splits(NumeroSplit).Caption = ConfigurazioniSoftware.DescrizioniInLingua(303)

        'Dipendenti validi per cui inserire ore
        '---------------------------------------------------------------------
        Dim listDip As New List(Of String)

        For Each dipendente As Configurazioni.DipendenteClass In GestioneDipendenti.Load("")
            If dipendente.IsAttivo(dataOre) Then
                If optVisualizzazioneCompatta.Checked Then
                    'Visualizzazione compatta
                    '-------------------------
                    If Not OreDefinite.Contains(dipendente.Codice.ToString) Then
                        listDip.Add(dipendente.Codice.ToString)
                    End If
                Else
                    'Visualizzazione estesa
                    '--------------------------
                    For Each Commessa As Configurazioni.CommessaClass In listCommesse
                        'Se non è già definita
                        If Not (OreDefinite.Contains(dipendente.Codice.ToString & "#" & Commessa.Codice.ToString)) Then
                            listDip.Add(dipendente.Codice.ToString & "#" & Commessa.Codice.ToString)
                        End If
                    Next
                End If
            End If
        Next

        'Carico le ore effettivamente inserite
        '---------------------------------------------------------------------
        Dim TotaleOre As List(Of Configurazioni.OraClass) = GestioneOre.Load(New Date(Anno, Mese, Giorno), New Date(Anno, Mese, Giorno), False, 0, 0)
        Dim dvGestione As New DataView(dtGestione, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        For Each Ora As Configurazioni.OraClass In TotaleOre
            ' Any saved entry removes its key from listDip, so an employee (or employee and job)
            ' with saved data for the day keeps that data and gets no standard hours added on top.
            If optVisualizzazioneEstesa.Checked Then
                'Visualizzazione estesa
                '--------------------------
                If listDip.Contains(Ora.Dipendente.ToString & "#" & Ora.Commessa.ToString) Then listDip.Remove(Ora.Dipendente.ToString & "#" & Ora.Commessa.ToString)
            Else
                'Visualizzazione compatta
                '-------------------------
                If listDip.Contains(Ora.Dipendente.ToString) Then listDip.Remove(Ora.Dipendente.ToString)
            End If

            'Ricerco la riga di appartenenza
            '-------------------------------------
            dvGestione.RowFilter = "Dipendente_Codice = " & (Ora.Dipendente)

            ' Compact view finds the row by employee alone; extended view also matches the job,
            ' since one employee has a row per job.
            If optVisualizzazioneEstesa.Checked Then
                'Visualizzazione estesa
                '--------------------------
                dvGestione.RowFilter += " AND Commessa_Codice = " & Ora.Commessa
            End If

            ' An entry with no matching row, for example one for an employee not active on the
            ' day, is skipped and not shown.
            If dvGestione.Count > 0 Then
                Dim ColumnOreName As String
                If optVisualizzazioneCompatta.Checked Then
                    ColumnOreName = Ora.Commessa.ToString.TrimEnd() & "_" & Ora.CodiceOrario.ToString.TrimEnd()
                Else
                    ColumnOreName = Ora.CodiceOrario.ToString.TrimEnd()
                End If

                'Inserisco le ore
                '--------------------------------------------------
                Dim dRow As DataRow = dvGestione(0).Row

                ' If the saved entry's job or hour type has no column (for example a job no longer
                ' offered), the triple is added to the table on the fly. The value then has no
                ' grid column, but btnOK_Click still reads it back and saves it.
                If Not (dRow.Table.Columns.Contains("Ore_" & ColumnOreName)) Then
                    dRow.Table.Columns.Add("Giorni_" & ColumnOreName, GetType(Double))
                    dRow.Table.Columns.Add("Ore_" & ColumnOreName, GetType(Integer))
                    dRow.Table.Columns.Add("Minuti_" & ColumnOreName, GetType(Integer))
                End If

                ' Only non-zero values are written, so empty cells stay DBNull. Hours and minutes
                ' are added to the row totals separately and folded together after the prefill.
                If Ora.Giorni <> 0 Then dRow("Giorni_" & ColumnOreName) = Ora.Giorni

                If Ora.Ore <> 0 Then
                    dRow("Ore_" & ColumnOreName) = Ora.Ore
                    If dRow("@OreTotale") Is DBNull.Value Then dRow("@OreTotale") = 0
                    dRow("@OreTotale") = CInt(dRow("@OreTotale")) + Ora.Ore
                End If

                If Ora.Minuti > 0 Then
                    dRow("Minuti_" & ColumnOreName) = Ora.Minuti
                    If dRow("@MinutiTotale") Is DBNull.Value Then dRow("@MinutiTotale") = 0
                    dRow("@MinutiTotale") = CInt(dRow("@MinutiTotale")) + Ora.Minuti
                End If

                ' A row holds a single note, so when several saved entries carry notes, the last
                ' one read wins.
                If Ora.Note.Length > 0 Then
                    dRow("Dipendente_Note") = Ora.Note
                End If
            End If
        Next
        dtGestione.AcceptChanges()

        'Inserisco gli orari standard, se presenti
        '-----------------------------------------------
        For Each strDipCom As String In listDip
            Dim IntDipendente As Integer = Integer.Parse(strDipCom.Split("#"c)(0))  'Dipendente
            Dim ListaOreStd As List(Of Configurazioni.OrarioStandardClass)     'Lista delle ore standard 
            Dim IntCommessa As Integer

            If optVisualizzazioneEstesa.Checked Then
                IntCommessa = Integer.Parse(strDipCom.Split("#"c)(1)) 'Commessa
                ListaOreStd = GestioneDipendenti.LoadOreStandard(IntDipendente, IntCommessa)
            Else
                ListaOreStd = GestioneDipendenti.LoadOreStandard(IntDipendente, 0)
            End If

            For Each oraStd As Configurazioni.OrarioStandardClass In ListaOreStd
                ' Only standard-hour entries whose Giorno equals this sheet's weekday are used;
                ' entries for other weekdays are ignored.
                If GiornoSettimana = oraStd.Giorno Then
                    'Se è in questo giorno della settimana
                    '-----------------------------------------------
                    Dim dvOreStd As New DataView(dtGestione, String.Empty, String.Empty, DataViewRowState.CurrentRows)

                    ' Patch aggiunta per gestire anche la commessa nulla 
                    '-------------------------------------------------------
                    dvOreStd.RowFilter = "Dipendente_Codice = " & (IntDipendente)
                    If optVisualizzazioneEstesa.Checked Then
                        dvOreStd.RowFilter += " AND Commessa_Codice = " & IntCommessa
                    End If

                    If dvOreStd.Count > 0 Then
                        Dim strColumnOreName As String
                        If optVisualizzazioneCompatta.Checked Then
                            strColumnOreName = oraStd.CommessaCodice.ToString.TrimEnd() & "_" & oraStd.CodiceOrario.ToString.TrimEnd()
                        Else
                            strColumnOreName = oraStd.CodiceOrario.ToString.TrimEnd()
                        End If

                        'Inserisco le ore
                        '--------------------------------------------------
                        ' A job or hour type with no column on this sheet (a job no longer active,
                        ' an hour type not valid for the job) gets no standard hours.
                        If Not dtGestione.Columns.Contains("Ore_" & strColumnOreName) Then Continue For
                        Dim dRow As DataRow = dvOreStd(0).Row
                        ' Standard hours overwrite the cell and add to the row totals. Day-based
                        ' values are not prefilled.
                        If oraStd.Ore <> 0 Then
                            dRow("Ore_" & strColumnOreName) = oraStd.Ore
                            If dRow("@OreTotale") Is DBNull.Value Then dRow("@OreTotale") = 0
                            dRow("@OreTotale") = CInt(dRow("@OreTotale")) + oraStd.Ore
                        End If
                        If oraStd.Minuti > 0 Then
                            dRow("Minuti_" & strColumnOreName) = oraStd.Minuti
                            If dRow("@MinutiTotale") Is DBNull.Value Then dRow("@MinutiTotale") = 0
                            dRow("@MinutiTotale") = CInt(dRow("@MinutiTotale")) + oraStd.Minuti
                        End If
                    End If 'Se c'è un dipendente che vuole inserire delle ore standard
                End If
            Next
        Next

        ' Folds minutes over 59 into hours. A row with 1 h 50 from one column and 0 h 40 from
        ' another holds 1 h and 90 min, which becomes 2 h and 30 min.
        For Each dRow As DataRow In dtGestione.Rows
            If Not dRow("@MinutiTotale") Is DBNull.Value Then
                If dRow("@OreTotale") Is DBNull.Value Then dRow("@OreTotale") = 0
                dRow("@OreTotale") = CInt(dRow("@OreTotale")) + Decimal.Truncate(CInt(dRow("@MinutiTotale")) / 60)
                dRow("@MinutiTotale") = CInt(dRow("@MinutiTotale")) - (Decimal.Truncate(CInt(dRow("@MinutiTotale")) / 60) * 60)
            End If
        Next
        dtGestione.AcceptChanges()
        'Posiziono i nomi delle colonne fisse
        '---------------------------------------------------------
        'Dipendente_Codice
        With gridGestione_colDipendenti_Codice
            ' Codes stay as hidden, locked columns, so the row filter and the save step can still
            ' read them from the data.
            .DataField = "Dipendente_Codice"
            .Locked = True
            .Visibile = False
        End With
        'Dipendente_Descrizione
        With gridGestione_colDipendenti_Descrizione
            .DataField = "Dipendente_Descrizione"
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            If optVisualizzazioneEstesa.Checked Then
                .Split = 1
            End If
        End With

        ' Job columns exist only in extended view. The job description is hidden when only one job
        ' exists, because every row would repeat it.
        If optVisualizzazioneEstesa.Checked Then
            'Commessa
            With gridGestione_colCommessa_Codice
                .DataField = "Commessa_Codice"
                .Locked = True
                .Visibile = False
            End With
            With gridGestione_colCommessa_Descrizione
                .DataField = "Commessa_Descrizione"
                .Locked = True
                .Width = My.Computer.Screen.Bounds.Width * 0.1
                If listCommesse.Count = 1 Then
                    .Visibile = False
                End If
            End With
        End If

        'Nota
        With gridGestione_colDipendenti_Note
            ' Notes column, limited to 500 characters. It is placed in a split of its own after
            ' the totals.
            .DataField = "Dipendente_Note"
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            .MaxLength = 500
            .Split = gridGestione.Splits.ColCount
        End With
        gridGestione.InsertHorizontalSplit(gridGestione.Splits.ColCount)

        'Nota mensile
        With gridGestione
            .Splits(gridGestione.Splits.ColCount - 1).Caption = ConfigurazioniSoftware.DescrizioniInLingua(725)

            ' Users cannot add rows, move columns or select columns, so the row set and the column
            ' order built here stay fixed.
            .AllowAddNew = False
            .AllowColMove = False
            .AllowColSelect = False

            .MaxRow = 25
            .Splits(0).MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            ' Columns are added in a fixed order: job, employee, all day columns, all hour
            ' columns, all minute columns, then notes. Grid_SetColumnsVisible walks the columns in
            ' this order.
            .Columns.Clear()

            .PosizioneRiga = lblGiorno.PosizioneRiga + 1
            .PosizioneColonna = 1

            If optVisualizzazioneEstesa.Checked Then
                .Columns.Add(gridGestione_colCommessa_Codice)
                .Columns.Add(gridGestione_colCommessa_Descrizione)
            End If
            .Columns.Add(gridGestione_colDipendenti_Codice)
            .Columns.Add(gridGestione_colDipendenti_Descrizione)

            gridGestione.Splits(1).DisplayColumns(gridGestione_colDipendenti_Descrizione).Locked = True

            'GIORNI
            For Each colGiorni As Configurazioni.MyDataGridNumericColumn In GridColumnsGiorni
                .Columns.Add(colGiorni)
                ' FetchStyle makes the grid raise FetchCellStyle for these cells, which is how
                ' non-zero values get their hour-type colours. Their splits always show a
                ' horizontal scroll bar.
                .Splits.Item(colGiorni.Split).DisplayColumns(colGiorni).FetchStyle = True
                .Splits.Item(colGiorni.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.Always
            Next

            'ORE
            For Each colOre As Configurazioni.MyDataGridNumericColumn In GridColumnsOre
                .Columns.Add(colOre)
                .Splits.Item(colOre.Split).DisplayColumns(colOre).FetchStyle = True
                .Splits.Item(colOre.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.Always
            Next

            'MINUTI
            For Each colMinuti As Configurazioni.MyDataGridNumericColumn In GridColumnsMinuti
                .Columns.Add(colMinuti)
                .Splits.Item(colMinuti.Split).DisplayColumns(colMinuti).FetchStyle = True
                .Splits.Item(colMinuti.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.Always
            Next

            .Columns.Add(gridGestione_colDipendenti_Note)

            If optVisualizzazioneEstesa.Checked Then
                ' Extended view merges equal job descriptions in consecutive rows and wraps the
                ' text, so each job name shows once beside its block of employees.
                .Splits(0).DisplayColumns(gridGestione_colCommessa_Descrizione).Merge = C1.Win.C1TrueDBGrid.ColumnMergeEnum.Free
                gridGestione.Splits(1).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
                .Splits(0).DisplayColumns(gridGestione_colCommessa_Descrizione).Style.WrapText = True
            End If
        End With

        Me.Controls.Add(gridGestione)

        ' Column width shrinks as splits grow: more than 10 splits gives 20, more than 8 gives 35,
        ' more than 5 gives 40, otherwise 60 remains. Nine splits, for example, give 35.
        If NumeroSplit > 10 Then
            StdColWidth = 20
        ElseIf NumeroSplit > 8 Then
            StdColWidth = 35
        ElseIf NumeroSplit > 5 Then
            StdColWidth = 40
        End If
        For Each objColonna As C1.Win.C1TrueDBGrid.C1DataColumn In gridGestione.Columns
            If TypeOf objColonna Is Configurazioni.MyDataGridNumericColumn Then CType(objColonna, Configurazioni.MyDataGridNumericColumn).Width = StdColWidth
        Next

        gridGestione.Splits(0).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
        ' Binds the table itself. Grid_SetColumnsVisible later re-binds, to the table in compact
        ' view or to a filtered view of it in extended view.
        gridGestione.SetDataBinding(dtGestione, "", True)
        gridGestione.Visible = True
    End Sub
    Private Sub btnAnnulla_Click(sender As System.Object, e As System.EventArgs)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Selecting one job turns its tree node "ON" and every other node "OFF", then re-applies
    ''' visibility. An empty combo text changes nothing.
    ''' </summary>
    Private Sub cmbCommessaSingolaSelect_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        If Not cmbCommessaSingolaSelect.SelectedValue Is Nothing Then
            If cmbCommessaSingolaSelect.Text.Trim.Length = 0 Then Exit Sub

            tvwCommesse.Visible = False
            gridGestione.Visible = False

            For Each nodo As TreeNode In tvwCommesse.Nodes
                ' Node tags and combo values are both parsed as integers before comparing.
                If Integer.Parse(nodo.Tag.ToString) = Integer.Parse(cmbCommessaSingolaSelect.SelectedValue.ToString) Then
                    nodo.ImageKey = "ON"
                    nodo.SelectedImageKey = "ON"
                Else
                    nodo.ImageKey = "OFF"
                    nodo.SelectedImageKey = "OFF"
                End If
            Next

            Grid_SetColumnsVisible()
            gridGestione.Visible = True
            tvwCommesse.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' A new hour type in the combo re-applies column visibility with the grid hidden meanwhile.
    ''' </summary>
    Private Sub cmbOrarioSingoloSelect_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        gridGestione.Visible = False

        Grid_SetColumnsVisible()
        gridGestione.Visible = True
    End Sub

    ''' <summary>
    ''' Toggling "with values" rebuilds the extended row filter; in compact view the check box is
    ''' hidden.
    ''' </summary>
    Private Sub chkDipendentiShowWithValue_CheckedChanged(sender As System.Object, e As System.EventArgs)
        Grid_SetColumnsVisible()
    End Sub
    ''' <summary>
    ''' A node click re-applies visibility from the nodes' current ImageKey.
    ''' </summary>
    Private Sub tvwCommesse_NodeMouseClick(sender As System.Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Grid_SetColumnsVisible()
    End Sub
    ''' <summary>
    ''' Marks every job "OFF". In extended view, with "with values" unchecked, this leaves the
    ''' filter "1=0" and hides every row.
    ''' </summary>
    Private Sub btnCommesseDeselezionaTutte_Click(sender As System.Object, e As System.EventArgs)
        gridGestione.Visible = False
        For Each nodo As TreeNode In tvwCommesse.Nodes
            nodo.ImageKey = "OFF"
            nodo.SelectedImageKey = "OFF"
        Next
        Grid_SetColumnsVisible()
        gridGestione.Visible = True
    End Sub
    ''' <summary>
    ''' Marks every job "ON" and re-applies visibility.
    ''' </summary>
    Private Sub btnCommesseSelezionaTutte_Click(sender As System.Object, e As System.EventArgs)
        gridGestione.Visible = False
        For Each nodo As TreeNode In tvwCommesse.Nodes
            nodo.ImageKey = "ON"
            nodo.SelectedImageKey = "ON"
        Next
        Grid_SetColumnsVisible()
        gridGestione.Visible = True
    End Sub

    ''' <summary>
    ''' Applies the current selection. Compact view hides whole column groups of unselected jobs,
    ''' and columns of other hour types. Extended view filters rows by selected job (and optionally
    ''' by non-zero totals), then hides columns of other hour types. The grid is unbound while split
    ''' sizes change and bound again afterwards.
    ''' </summary>
    Private Sub Grid_SetColumnsVisible()
        gridGestione.SuspendLayout()

        If optVisualizzazioneCompatta.Checked Then
            gridGestione.DataSource = Nothing

            Dim ListaCommesse As New List(Of String)
            ' Colonne is 1 plus the number of selected jobs and sets the width: more than 10 gives
            ' 20, more than 8 gives 25, more than 6 gives 30, more than 3 gives 40, otherwise 45.
            ' Four selected jobs give Colonne 5 and width 40.
            Dim Colonne As Integer = 1

            For Each nodo As TreeNode In tvwCommesse.Nodes
                If nodo.ImageKey = "ON" Then
                    ListaCommesse.Add(nodo.Tag.ToString)
                    Colonne += 1
                End If
            Next
            If Colonne > 10 Then
                StdColWidth = 20
            ElseIf Colonne > 8 Then
                StdColWidth = 25
            ElseIf Colonne > 6 Then
                StdColWidth = 30
            ElseIf Colonne > 3 Then
                StdColWidth = 40
            Else
                StdColWidth = 45
            End If

            ' Visible width of each split reached so far. The columns come kind by kind (days, hours,
            ' minutes), so those of one split are not consecutive.
            Dim LarghezzaSplit As New Dictionary(Of Integer, Integer)
            For Each objColonna As Configurazioni.MyDataGridTextColumn In gridGestione.Columns
                Dim colField As String = objColonna.DataField
                ' Only Giorni_, Ore_ and Minuti_ columns are shown or hidden per selection. "@"
                ' totals columns only get the standard width.
                If colField.ToUpper.StartsWith("ORE") OrElse colField.ToUpper.StartsWith("GIORNI") OrElse colField.ToUpper.StartsWith("MINUTI") Then
                    ' A split's width starts at 0 when the walk reaches its first column.
                    If Not LarghezzaSplit.ContainsKey(objColonna.Split) Then LarghezzaSplit.Add(objColonna.Split, 0)

                    Dim ColumnCommessaName() As String = colField.Split("_"c)
                    ' In compact names the second part is the job code, for example "5" in
                    ' Ore_5_2, and it is compared with the selected node tags.
                    Dim strCommessaCodice As String = ColumnCommessaName(1)

                    If Not ListaCommesse.Contains(strCommessaCodice) Then
                        'Gestione non visibile
                        'In quanto non selezionata
                        gridGestione.Splits(objColonna.Split).SplitSize = 0
                    Else
                        'Se è selezionato un orario singolo filtro col codice dell'orario presente nel nome della colonna;
                        'se il valore selezionato vale -1 non c'è un orario selezionato e quindi non filtro
                        If DirectCast(cmbOrarioSingoloSelect.SelectedValue, Integer) <> -1 AndAlso Integer.Parse(colField.Split("_"c)(2)) <> DirectCast(cmbOrarioSingoloSelect.SelectedValue, Integer) Then

                            ' The third name part is the hour-type code, for example "2" in
                            ' Ore_5_2. A column of another hour type gets zero width, and its
                            ' split zero size.
                            gridGestione.Splits(objColonna.Split).DisplayColumns(objColonna).Width = 0

                            gridGestione.Splits(objColonna.Split).SplitSize = 0
                        Else
                            gridGestione.Splits(objColonna.Split).DisplayColumns(objColonna).Width = StdColWidth
                            'Aumento la grandezza dello split cui appartiene la colonna
                            LarghezzaSplit(objColonna.Split) += StdColWidth
                            ' Each visible column widens its split by one column width.
                            gridGestione.Splits(objColonna.Split).SplitSize = LarghezzaSplit(objColonna.Split)
                        End If

                        gridGestione.Splits(objColonna.Split).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
                    End If
                ElseIf colField.ToUpper.StartsWith("@") Then
                    gridGestione.Splits(objColonna.Split).DisplayColumns(objColonna).Width = StdColWidth
                    gridGestione.Splits(objColonna.Split).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
                End If
            Next
            ' Rebinds to the whole table, because compact view filters columns only and never
            ' rows.
            gridGestione.SetDataBinding(dtGestione, "", True)

        ElseIf optVisualizzazioneEstesa.Checked Then
            gridGestione.DataSource = Nothing

            ' Builds the row filter. Jobs 3 and 7 selected, with "with values" checked, give
            ' "(Commessa_Codice = 3 OR Commessa_Codice = 7) AND (@OreTotale > 0 OR @MinutiTotale >
            ' 0)".
            Dim xVisibleCommessa As New System.Text.StringBuilder

            For Each nodo As TreeNode In tvwCommesse.Nodes
                If nodo.ImageKey = "ON" Then
                    If xVisibleCommessa.Length > 0 Then
                        xVisibleCommessa.Append(" OR ")
                    Else
                        xVisibleCommessa.Append("(")
                    End If
                    xVisibleCommessa.Append("Commessa_Codice = " & nodo.Tag.ToString)
                End If
            Next
            If xVisibleCommessa.Length > 0 Then
                xVisibleCommessa.Append(")")

                If chkDipendentiShowWithValue.Checked Then
                    xVisibleCommessa.Append(" AND (@OreTotale > 0 OR @MinutiTotale > 0)")
                End If
            Else
                If chkDipendentiShowWithValue.Checked Then
                    xVisibleCommessa.Append("(@OreTotale > 0 OR @MinutiTotale > 0)")
                Else
                    ' With no job selected and "with values" unchecked, "1=0" matches nothing, so
                    ' the grid shows no rows.
                    xVisibleCommessa.Append("1=0")
                End If
            End If

            ' A DataView over dtGestione. Edits made through it land in the table that btnOK_Click
            ' reads, and rows filtered out keep their values and are saved too.
            gridGestione.SetDataBinding(New DataView(dtGestione, xVisibleCommessa.ToString, String.Empty, DataViewRowState.CurrentRows), "", True)

            Dim SplitAzzerati As New List(Of Integer)
            For Each objColonna As Configurazioni.MyDataGridTextColumn In gridGestione.Columns
                Dim colField As String = objColonna.DataField
                If colField.ToUpper.StartsWith("ORE") OrElse colField.ToUpper.StartsWith("GIORNI") OrElse colField.ToUpper.StartsWith("MINUTI") Then
                    ' Every hour split starts at zero size at its first column (the columns come
                    ' kind by kind, so those of one split are not consecutive) and grows by one
                    ' width per visible column below.
                    If Not SplitAzzerati.Contains(objColonna.Split) Then
                        SplitAzzerati.Add(objColonna.Split)
                        gridGestione.Splits(objColonna.Split).SplitSize = 0
                    End If

                    'Se è selezionato un orario singolo filtro col codice dell'orario presente nel nome della colonna;
                    'se il valore selezionato vale -1 non c'è un orario selezionato e quindi non filtro
                    If DirectCast(cmbOrarioSingoloSelect.SelectedValue, Integer) <> -1 AndAlso Integer.Parse(colField.Split("_"c)(1)) <> DirectCast(cmbOrarioSingoloSelect.SelectedValue, Integer) Then

                        ' Extended names have the hour-type code as second part, for example "2"
                        ' in Ore_2. Columns of other hour types get zero width.
                        gridGestione.Splits(objColonna.Split).DisplayColumns(objColonna).Width = 0
                    Else
                        gridGestione.Splits(objColonna.Split).DisplayColumns(objColonna).Width = StdColWidth

                        'Aumento la grandezza dello split cui appartiene la colonna
                        gridGestione.Splits(objColonna.Split).SplitSize += StdColWidth
                    End If

                End If
            Next
        End If
        gridGestione.Refresh()
        gridGestione.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Colours non-zero hour cells with the text and background colours configured for their hour
    ''' type. Zero, empty and DBNull cells keep the default style.
    ''' </summary>
    Private Sub gridGestione_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs)
        Dim colField As String = gridGestione.Columns(e.Col).DataField
        If colField.ToUpper.StartsWith("ORE") OrElse colField.ToUpper.StartsWith("GIORNI") OrElse colField.ToUpper.StartsWith("MINUTI") Then

            ' InStrRev gives the 1-based position of the last "_", which as a 0-based Substring
            ' start skips that underscore. In "Ore_12_3" the position is 7, and Substring(7)
            ' yields "3".
            Dim OreConfiguraCodice As String = colField.Substring(InStrRev(colField, "_"))
            Dim OrarioConfig As Configurazioni.OrarioConfigurazioneClass = GestioneOrariConfigurazione.OrariConfigura_List(Integer.Parse(OreConfiguraCodice))

            If gridGestione(e.Row, e.Col) IsNot DBNull.Value AndAlso gridGestione(e.Row, e.Col).ToString.Length <> 0 AndAlso CDbl(gridGestione(e.Row, e.Col)) <> 0 Then
                ' ColoreTesto and ColoreSfondo are stored as integer strings and passed to
                ' Color.FromArgb(Int32), which reads them as packed ARGB values.
                e.CellStyle.ForeColor = Color.FromArgb(Integer.Parse(OrarioConfig.ColoreTesto))
                e.CellStyle.BackColor = Color.FromArgb(Integer.Parse(OrarioConfig.ColoreSfondo))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Marks the form as modified and recomputes the row totals from the grid's column values for
    ''' the current row. Only names starting with "ore" or "minuti" are summed, so the "@" totals
    ''' and the day columns are left out.
    ''' </summary>
    Private Sub gridGestione_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs)
        bModifica = True

        Dim TotOre As Integer
        Dim TotMinuti As Integer


        'Calcolo il totale orizzontale
        '-------------------------------
        For Each objColonna As C1.Win.C1TrueDBGrid.C1DataColumn In gridGestione.Columns
            If Not objColonna.Value Is DBNull.Value Then
                If objColonna.DataField.ToLower.StartsWith("ore") Then
                    TotOre += CInt(objColonna.Value)
                ElseIf objColonna.DataField.ToLower.StartsWith("minuti") Then
                    TotMinuti += CInt(objColonna.Value)
                End If
            End If
        Next
        'Aggiorno le colonne dei totali
        '-------------------------------
        For Each objColonna As C1.Win.C1TrueDBGrid.C1DataColumn In gridGestione.Columns
            ' Minutes fold into hours. Hours 7 and 1 with minutes 45 and 30 give TotOre 8 and
            ' TotMinuti 75, so the totals become 9 and 15.
            If objColonna.DataField.ToLower.StartsWith("@ore") Then
                objColonna.Value = Decimal.Add(TotOre, Decimal.Truncate(TotMinuti / 60))
            ElseIf objColonna.DataField.ToLower.StartsWith("@minuti") Then
                objColonna.Value = CDec(TotMinuti) - (Decimal.Truncate(TotMinuti / 60) * 60)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Opens the totals window modally with a wait cursor, which returns to the default once the
    ''' window closes and is disposed.
    ''' </summary>
    Private Sub btnTotali_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Cursor = Windows.Forms.Cursors.WaitCursor

        With New GestioneGiornaliera_Totali
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            ' Passes the same DataTable object, not a copy, so the totals window sees every value
            ' currently in the grid.
            .dtGestione = dtGestione
            .ShowDialog()
            .Dispose()
        End With

        Me.Cursor = Windows.Forms.Cursors.Default
    End Sub
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        'Richiamo il tasto selezionato
        Select Case e.Button.Tag.ToString
            Case "HELP"
                ' Same language choice as the help key: the Italian topic only for "ITALIANO", the
                ' English topic otherwise.
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Giornaliera")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Daily Management")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Saves the sheet in three steps. It turns every row into hour entries, saves the employee/job
    ''' pairs and the hour entries for the day, and then checks residual-hour allowances against
    ''' totals reloaded after the save, warning about any allowance exceeded. Finally it clears
    ''' bModifica, sets bOK and closes.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Adesso devo creare l'orario grid per ogni dipendente
        '----------------------------------------------------------------
        Me.Cursor = Cursors.WaitCursor

        ' The year is appended to PercorsoFilesDB with no separator, so that path must end with
        ' its own separator for the year folder to sit inside it.
        Dim lstPath As String = ConfigurazioniSoftware.PercorsoFilesDB & Anno
        Call FunzioniFiles.Directory.Create(lstPath)

        'Carica il totale delle ore inserite 
        '----------------------------------------
        Dim DipendentiValidi As New List(Of Integer)
        Dim CommesseValide As New List(Of String)
        Dim TotaleOre As New List(Of Configurazioni.OraClass)

        ' Every row is read, including rows hidden by a view filter, and every employee with a row
        ' counts for the allowance check.
        For Each dRow As DataRow In dtGestione.Rows
            If Not DipendentiValidi.Contains(CInt(dRow("Dipendente_Codice"))) Then DipendentiValidi.Add(CInt(dRow("Dipendente_Codice")))

            Dim Dipendente_Codice As Integer = 0
            Dim Commessa_Codice As Integer = 0
            Dim NoteDipendente As String = String.Empty

            ' The five fixed columns come first in dtGestione.Columns, so the employee, job and
            ' note of the row are known before any hour column is read.
            For Each objColonna As DataColumn In dtGestione.Columns
                Dim colField As String = objColonna.ColumnName.ToLower
                Select Case colField
                    Case "dipendente_codice"
                        Dipendente_Codice = CInt(dRow("Dipendente_Codice"))
                    Case "dipendente_descrizione"
                    Case "commessa_codice"
                        If dRow("Commessa_Codice") IsNot DBNull.Value Then
                            Commessa_Codice = CInt(dRow("Commessa_Codice"))
                        End If
                    Case "commessa_descrizione"
                    Case "@oretotale"
                    Case "@minutitotale"
                    Case "dipendente_note"
                        If dRow("Dipendente_Note") IsNot DBNull.Value Then
                            NoteDipendente = dRow("Dipendente_Note").ToString
                        Else
                            NoteDipendente = String.Empty
                        End If
                    Case Else
                        'Devo ricavare il codice orario 
                        '-------------------------------------
                        If optVisualizzazioneCompatta.Checked Then
                            ' In compact view rows carry no job; it is taken from the column name,
                            ' so job 5 comes from Ore_5_2.
                            Commessa_Codice = Integer.Parse(objColonna.ColumnName.Split("_"c)(1))
                        End If
                        ' Minute columns are skipped here because each is read together with its
                        ' Ore_ column.
                        If Not objColonna.ColumnName.StartsWith("Minuti") Then

                            ' The hour-type code is the text after the last "_", the same as in
                            ' FetchCellStyle, so Ore_5_2 gives code 2 and Ore_2 gives code 2.
                            Dim t As New Configurazioni.OraClass() With {.Dipendente = Dipendente_Codice, .Commessa = Commessa_Codice, _
                                                            .Giorno = Giorno, .Note = NoteDipendente, _
                                                            .CodiceOrario = Integer.Parse(objColonna.ColumnName.Substring(InStrRev(objColonna.ColumnName, "_", -1)))}
                            If objColonna.ColumnName.StartsWith("Giorni") Then
                                'GIORNI
                                '----------
                                If dRow(objColonna.ColumnName) IsNot DBNull.Value Then
                                    t.Giorni = CDbl(dRow(objColonna.ColumnName))
                                    ' A day entry is kept when it is not zero (a negative one is a
                                    ' correction) or the row has a note.
                                    If t.Giorni <> 0 OrElse t.Note.Length > 0 Then
                                        TotaleOre.Add(t)
                                    End If
                                End If
                            ElseIf objColonna.ColumnName.StartsWith("Ore") Then
                                'ORE
                                '--------
                                If dRow(objColonna.ColumnName) IsNot DBNull.Value Then
                                    t.Ore = CInt(dRow(objColonna.ColumnName))
                                End If

                                'MINUTI
                                '------------
                                If dRow(objColonna.ColumnName.Replace("Ore", "Minuti")) IsNot DBNull.Value Then
                                    ' The matching minute column is found by replacing "Ore" with
                                    ' "Minuti", so Ore_5_2 pairs with Minuti_5_2.
                                    t.Minuti = CInt(dRow(objColonna.ColumnName.Replace("Ore", "Minuti")))
                                End If

                                ' An entry is kept when hours (negative for a correction) or
                                ' minutes are not zero or the row has a note. A row with a note
                                ' therefore yields one entry per hour column, each carrying the
                                ' note, even where the cells are empty.
                                If t.Ore <> 0 OrElse t.Minuti > 0 OrElse t.Note.Length > 0 Then
                                    TotaleOre.Add(t)
                                End If
                            End If
                        End If
                End Select
            Next

            ' Every row registers its pair, whether or not it holds hours: employee#job in
            ' extended view, employee#0 in compact view, with duplicates skipped.
            If optVisualizzazioneEstesa.Checked Then
                If Not CommesseValide.Contains(Dipendente_Codice.ToString & "#" & Commessa_Codice.ToString) Then CommesseValide.Add(Dipendente_Codice.ToString & "#" & Commessa_Codice.ToString)
            Else
                If Not CommesseValide.Contains(Dipendente_Codice.ToString & "#" & "0") Then CommesseValide.Add(Dipendente_Codice.ToString & "#" & "0")
            End If
        Next

        'Salvo Dipendenti, commesse e orari per la data corrente
        '----------------------------------------------------------
        Dim objCommesseDefinite As New Configurazioni.CommesseDefinite
        objCommesseDefinite.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' Employee/job pairs are saved first, then the hour entries for the day.
        Call objCommesseDefinite.SaveOneDay(New Date(Anno, Mese, Giorno), CommesseValide)

        GestioneOre.SaveOneDay(TotaleOre, Giorno, Mese, Anno)
        Dim strWarningMessage As New System.Text.StringBuilder
        Dim listResidui As Dictionary(Of Integer, List(Of Configurazioni.OrarioResiduoClass)) = New Dictionary(Of Integer, List(Of Configurazioni.OrarioResiduoClass))
        ' dtDa and dtA start at the sheet date and widen to cover every relevant allowance period,
        ' so a single load below covers them all.
        Dim dtDa As Date = New Date(Anno, Mese, Giorno)
        Dim dtA As Date = New Date(Anno, Mese, Giorno)
        For Each DipendenteCodice As Integer In DipendentiValidi
            Dim listOrariResidui As List(Of Configurazioni.OrarioResiduoClass) = GestioneDipendenti.LoadOrariResidui(DipendenteCodice)
            For Each orResiduo As Configurazioni.OrarioResiduoClass In listOrariResidui
                Dim oraConfigu As Configurazioni.OrarioConfigurazioneClass = GestioneOrariConfigurazione.GetOrarioConfigura_ByID(orResiduo.OrarioCodice)
                ' An allowance counts only when its hour type has residuals, its amount is
                ' positive (days for day-based types, hours or minutes otherwise), and its period
                ' contains the sheet date.
                If oraConfigu.HasResiduo Then
                    If (oraConfigu.HasGiorniDefinition AndAlso orResiduo.Giorni > 0) OrElse (Not oraConfigu.HasGiorniDefinition AndAlso (orResiduo.Ore > 0 OrElse orResiduo.Minuti > 0)) Then
                        Dim dtGiorno As Date = New Date(Anno, Mese, Giorno)
                        If orResiduo.DataDa <= dtGiorno _
                            AndAlso orResiduo.DataA >= dtGiorno Then
                            If Not listResidui.ContainsKey(DipendenteCodice) Then listResidui.Add(DipendenteCodice, New List(Of Configurazioni.OrarioResiduoClass))
                            listResidui(DipendenteCodice).Add(orResiduo)
                            ' Periods from day 1 to day 31 and from day 10 to day 20 widen the
                            ' loaded range to days 1 through 31.
                            If orResiduo.DataDa < dtDa Then dtDa = orResiduo.DataDa
                            If orResiduo.DataA > dtA Then dtA = orResiduo.DataA
                        End If

                    End If
                End If

            Next
        Next

        'Carico le ore effettivamente inserite per il controllo sul residuo
        Dim DipendentiOreOrizzontale As List(Of Configurazioni.OraClass) = GestioneOre.Load(dtDa, dtA, True, 0, 0) ' Ore orizzontali
        ' The hours compared here are loaded after SaveOneDay, so they include the values just
        ' saved. Each employee with relevant allowances is checked period by period.
        For Each dipendenteCodice As Integer In DipendentiValidi
            If listResidui.ContainsKey(dipendenteCodice) Then
                Dim strOrePerDipendente As System.Text.StringBuilder = New System.Text.StringBuilder
                For Each orResiduo As Configurazioni.OrarioResiduoClass In listResidui(dipendenteCodice)
                    ' Totals for this employee in this allowance's period and hour type, keyed by
                    ' the hour-type code as text. No key means no hours were used, so nothing is
                    ' reported.
                    Dim ArrTotOre As Dictionary(Of String, Configurazioni.OrariTotaliClass) = GestioneOre.GetTotaliForDipendenteCommessa(DipendentiOreOrizzontale, dipendenteCodice, -1, orResiduo.DataDa, orResiduo.DataA, orResiduo.OrarioCodice, False)
                    If ArrTotOre.ContainsKey(orResiduo.OrarioCodice.ToString) Then
                        Dim orarioConfigurazione As Configurazioni.OrarioConfigurazioneClass = GestioneOrariConfigurazione.GetOrarioConfigura_ByID(orResiduo.OrarioCodice)

                        If orarioConfigurazione.HasGiorniDefinition Then
                            ' Day-based allowances warn when the days used exceed the days
                            ' allowed, showing both figures.
                            If ArrTotOre(orResiduo.OrarioCodice.ToString).Giorni > orResiduo.Giorni Then
                                strOrePerDipendente.AppendLine(orarioConfigurazione.Descrizione & " (" & orResiduo.DataDa.ToShortDateString & "-" & orResiduo.DataA.ToShortDateString & "): " & ArrTotOre(orResiduo.OrarioCodice.ToString).Giorni & " " & ConfigurazioniSoftware.DescrizioniInLingua(318) & _
                                                    "  / " & orResiduo.Giorni & " " & ConfigurazioniSoftware.DescrizioniInLingua(318))
                            End If
                        End If

                        If Not orarioConfigurazione.HasGiorniDefinition Then
                            ' Hour-based allowances compare decimal hours. An allowance of 8 h 30
                            ' is 8.5. Used time of 7 h 90 min is also 8.5 and passes; 7 h 95 min
                            ' is about 8.58 and warns, shown as 8 hours 35.
                            If (ArrTotOre(orResiduo.OrarioCodice.ToString).Ore + ArrTotOre(orResiduo.OrarioCodice.ToString).Minuti / 60) > (orResiduo.Ore + (orResiduo.Minuti / 60)) Then
                                ' The used amount is shown as whole hours plus the remaining
                                ' minutes, with minutes added only when the remainder is above
                                ' zero.
                                Dim OreInseriteString As String = (Decimal.Add(ArrTotOre(orResiduo.OrarioCodice.ToString).Ore, Decimal.Truncate(ArrTotOre(orResiduo.OrarioCodice.ToString).Minuti / 60))).ToString & " " & ConfigurazioniSoftware.DescrizioniInLingua(317)
                                If (CDec(ArrTotOre(orResiduo.OrarioCodice.ToString).Minuti) - (Decimal.Truncate(ArrTotOre(orResiduo.OrarioCodice.ToString).Minuti / 60) * 60)) > 0 Then OreInseriteString &= (" " & CDec(ArrTotOre(orResiduo.OrarioCodice.ToString).Minuti) - (Decimal.Truncate(ArrTotOre(orResiduo.OrarioCodice.ToString).Minuti / 60) * 60))
                                Dim OreResiduoString As String = orResiduo.Ore.ToString & " " & ConfigurazioniSoftware.DescrizioniInLingua(317)
                                If orResiduo.Minuti > 0 Then OreResiduoString &= (" " & orResiduo.Minuti.ToString)
                                strOrePerDipendente.AppendLine(orarioConfigurazione.Descrizione & " (" & orResiduo.DataDa.ToShortDateString & "-" & orResiduo.DataA.ToShortDateString & "): " & OreInseriteString & _
                                                    " / " & OreResiduoString)
                            End If
                        End If
                    End If

                Next
                ' Each employee with at least one exceeded allowance gets a block: header, name,
                ' the lines above and a dashed separator.
                If strOrePerDipendente.ToString.Length > 0 Then
                    strWarningMessage.Append(ConfigurazioniSoftware.DescrizioniInLingua(172))
                    strWarningMessage.Append(" '" & GestioneDipendenti.GetDipendente_ByID(dipendenteCodice).NomeCompleto & "' ")
                    strWarningMessage.AppendLine(ConfigurazioniSoftware.DescrizioniInLingua(173))
                    strWarningMessage.Append(strOrePerDipendente.ToString)
                    strWarningMessage.AppendLine("---------------------------")
                End If
            End If
        Next
        If strWarningMessage.ToString().Length > 0 Then
            ' The warning appears after saving; the saved data stays saved whatever the warning
            ' says.
            MessageBox.Show(strWarningMessage.ToString, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' Clearing bModifica before Close keeps FormClosing from asking about unsaved changes. bOK
        ' tells the caller that the day was saved.
        bModifica = False
        bOK = True
        Me.Cursor = Cursors.Default
        Me.Close()
    End Sub

#End Region

End Class
