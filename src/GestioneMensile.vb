Option Explicit On
Option Strict On

Imports Configurazioni
Imports FunzioniComuni
Imports C1.Win.C1TrueDBGrid
Imports DevComponents.DotNetBar
Imports System.ComponentModel
Imports System.Globalization

Partial Public Class GestioneMensile
    Inherits MyForm

    ''' <summary>
    ''' Must be assigned before the form loads. Form_Load reads it on its first steps and passes it
    ''' to every data service and child form, so a missing value stops the load at the first use.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniFiles As New GestioneFiles


    Private ReadOnly panelVisualizzazione As New MyPanel
    Private ReadOnly optVisualizzazioneCompatta As New MyRadioButton
    Private ReadOnly optVisualizzazioneEstesa As New MyRadioButton
    Private ReadOnly lblAnno As New MyLabel(1)
    Private ReadOnly lblMese As New MyLabel(1)
    Private ReadOnly cmbAnno As New MyComboBox(1)
    Private ReadOnly cmbMese As New MyComboBox(1)
    Private ReadOnly btnVisualizza As New MyButton(1)
    Private ReadOnly btnAnnulla As New MyButton(1)

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnStampa As New MyToolBarButton
    Private ReadOnly tlbBtnVideo As New MyToolBarButton
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

    ''' <summary>
    ''' Width of each day grid. It stays 0 until DefinizioneGrid computes it from the width of
    ''' panelMese, and ConfiguraOggetti then reuses it for the weekday header widths.
    ''' </summary>
    Private SpazioGrid As Integer = 0
    ''' <summary>
    ''' Horizontal gap to the left of each day grid. It also serves as the width of the date label
    ''' and the open button placed in that gap, and it must be set before DefinizioneGrid runs.
    ''' </summary>
    Private SpazioVuoto_H As Integer
    Private SpazioVuoto_V As Integer

    Private ReadOnly panelMese As New MyPanel

    ''' <summary>
    ''' Seven weekday headers with Monday in column 0. This matches the offset computed in
    ''' AggiornaGrid, which puts Monday in column 0 and Sunday in column 6.
    ''' </summary>
    Private ReadOnly lblGiorno(6) As MyLabel
    ''' <summary>
    ''' The 42 cells form 6 weeks of 7 days. That is enough for any month, because the largest
    ''' offset (6) plus 31 days reaches only cell 36. Cell A sits in row A \ 7 and column A Mod 7.
    ''' </summary>
    Private ReadOnly lblData(41) As MyLabel
    Private ReadOnly gridGiorno(41) As MyGrid_GestioneGiornaliera
    Private ReadOnly gridGiorno_colDipendente_Descrizione(41) As MyDataGridTextColumn
    Private ReadOnly gridGiorno_colGiorni(41) As MyDataGridNumericColumn
    Private ReadOnly gridGiorno_colOreTotali(41) As MyDataGridNumericColumn
    Private ReadOnly dtGiorno(41) As DataTable
    Private dvGiorno(41) As DataView

    Private btnGiorno(41) As MyButton_GestioneGiornaliera
    ''' <summary>
    ''' AnnoOld and MeseOld hold the month last loaded into the grids. The Considerato pair holds
    ''' the month requested by the latest Visualizza. MeseOld starts at 0, so the first Visualizza
    ''' always reloads.
    ''' </summary>
    Private AnnoOld As String = String.Empty
    Private AnnoConsiderato As String = String.Empty
    Private MeseOld As Integer = 0
    Private MeseConsiderato As Integer = 0
    Private ReadOnly GestioneDipendenti As New Dipendenti
    Private ReadOnly GestioneOre As New Ore
    Private ReadOnly GestioneOrariConfigurazione As New OrariConfigurazione
    Private ReadOnly GestioneGiorniDefiniti As New CommesseDefinite
    ''' <summary>
    ''' Strings for the loaded month, each starting with the day number followed by '#'.
    ''' AggiornaGrid fills it and ApriGestioneGiornaliera reads it, so it stays Nothing until the
    ''' first load.
    ''' </summary>
    Private GiorniDefiniti As List(Of String)

    ''' <summary>
    ''' Cleared in FormClosing, so code holding this form can poll it. This form uses the same flag
    ''' on GestioneGiornaliera.
    ''' </summary>
    Public IsOpen As Boolean = True


    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub


#Region "Routine generali"


    ''' <summary>
    ''' Builds the whole window in a fixed order: selection panel, view options, calendar panel,
    ''' grids, then labels and buttons for each cell, then layout. DefinizioneGrid must run before
    ''' the cell loop, and ConfiguraOggetti must run after every control exists.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load

        AddHandler cmbMese.SelectedIndexChanged, AddressOf cmbMese_SelectedIndexChanged
        AddHandler cmbAnno.SelectedIndexChanged, AddressOf cmbAnno_SelectedIndexChanged
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnVisualizza.Click, AddressOf btnVisualizza_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while its controls are created and positioned, and it is shown
        ' again at the end of this method.
        Me.Visible = False

        Call ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        ' The title joins localized description 81 with the version caption and the application version.
        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(81) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Versione) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        GestioneDipendenti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        GestioneOre.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        GestioneOrariConfigurazione.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        GestioneGiorniDefiniti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware


        'Creazione della toolbar standard
        With tlbStandard
            ' The Tag strings set below are the keys tlbStandard_ButtonClick switches on, so the
            ' two must stay identical.
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnVideo)
                .Add(tlbBtnStampa)
            End With
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 3
                .Tag = "HELP"
            End With
            With tlbBtnVideo
                .ImageKey = "VIDEO"
                .IndiceDescrizione = 48
                .Tag = "VIDEO"
            End With
            With tlbBtnStampa
                .ImageKey = "STAMPA"
                .IndiceDescrizione = 49
                .Tag = "STAMPA"
            End With
        End With
        Controls.Add(tlbStandard)

        ' Each selection control takes its row and column from the control before it, so moving
        ' one control shifts all the controls that follow it.
        panelVisualizzazione.PosizioneRiga = 1
        Me.Controls.Add(panelVisualizzazione)
        With lblMese
            .IndiceDescrizione = 82
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelVisualizzazione.Controls.Add(lblMese)
        End With
        With cmbMese
            .PosizioneRiga = lblMese.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList
            panelVisualizzazione.Controls.Add(cmbMese)
        End With
        ' The month IDs must be Integer values, because SelectedValue is later read with
        ' DirectCast to Integer. The current month is preselected.
        With cmbMese
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            .SelectedValue = Date.Now.Date.Month
        End With
        With lblAnno
            .IndiceDescrizione = 83
            .PosizioneRiga = lblMese.PosizioneRiga
            .PosizioneColonna = cmbMese.PosizioneColonna + 1
            panelVisualizzazione.Controls.Add(lblAnno)
        End With
        ' The combo is editable and limited to four characters, so the user can type a year that
        ' is not in the list.
        With cmbAnno
            .PosizioneRiga = lblAnno.PosizioneRiga
            .PosizioneColonna = lblAnno.PosizioneColonna + 1
            .Definisci_MaxLenght(4)
            .Width = CInt(50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            Dim IndiceAnnoCorrente As Integer = -1
            ' Builds the year list and selects the current year. Example with current year Y: if
            ' the defined years are Y-2 and Y+1, the items become Y-2, Y, Y+1 and Y is selected.
            ' The current year goes just before the first defined year greater than it.
            For Each A As Integer In ConfigurazioniSoftware.GetAnniDefiniti
                If A = Now.Date.Year Then
                    .Items.Add(A)
                    IndiceAnnoCorrente = .Items.Count - 1
                ElseIf A > Now.Date.Year AndAlso IndiceAnnoCorrente = -1 Then
                    .Items.Add(Now.Date.Year.ToString)
                    IndiceAnnoCorrente = .Items.Count - 1
                    .Items.Add(A.ToString)
                Else
                    .Items.Add(A.ToString)
                End If
            Next
            ' No defined year was equal to or later than the current one, including the case of an
            ' empty list. The current year is appended at the end and selected.
            If IndiceAnnoCorrente >= 0 Then
                .SelectedIndex = IndiceAnnoCorrente
            Else
                .Items.Add(Now.Date.Year.ToString)
                .SelectedIndex = .Items.Count - 1
            End If
        End With
        panelVisualizzazione.Controls.Add(cmbAnno)
        With optVisualizzazioneCompatta
            .PosizioneRiga = cmbAnno.PosizioneRiga
            .PosizioneColonna = cmbAnno.PosizioneColonna + 1
            .IndiceDescrizione = 856
            panelVisualizzazione.Controls.Add(optVisualizzazioneCompatta)
        End With
        With optVisualizzazioneEstesa
            .PosizioneRiga = optVisualizzazioneCompatta.PosizioneRiga
            .PosizioneColonna = optVisualizzazioneCompatta.PosizioneColonna + 1
            .IndiceDescrizione = 857
            panelVisualizzazione.Controls.Add(optVisualizzazioneEstesa)
        End With
        ' The compact/extended choice is offered only when at least one Commesse record exists,
        ' and it restores the saved TipoVisualizzazione. With any other saved value, neither
        ' option is checked.
        With New Commesse With {.ConfigurazioniSoftware = Me.ConfigurazioniSoftware}
            If .Load("", False, False, Date.MinValue, False).Count > 0 Then
                Select Case ConfigurazioniSoftware.CurrentOptions.TipoVisualizzazione
                    Case "COMPATTA"
                        optVisualizzazioneCompatta.Checked = True
                    Case "ESTESA"
                        optVisualizzazioneEstesa.Checked = True
                End Select
            Else
                ' With no records, the choice is fixed to compact and both options are hidden and
                ' taken out of the column layout.
                optVisualizzazioneCompatta.Checked = True
                optVisualizzazioneCompatta.PosizioneColonna = 0
                optVisualizzazioneCompatta.Visible = False
                optVisualizzazioneEstesa.PosizioneColonna = 0
                optVisualizzazioneEstesa.Visible = False
            End If
        End With

        With panelMese
            .PosizioneRiga = panelVisualizzazione.PosizioneRiga + 1
            ' This width drives SpazioGrid in DefinizioneGrid, so it must be set before that call.
            ' The panel stays hidden until the first Visualizza.
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.95)
            .Visible = False
        End With
        Me.Controls.Add(panelMese)

        SpazioVuoto_H = CInt(30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        SpazioVuoto_V = CInt(2 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        Call DefinizioneGrid()

        ' Headers 0 to 6 take localized descriptions 62 to 68, Monday first.
        For A As Short = 0 To 6
            lblGiorno(A) = New MyLabel(1)
            With lblGiorno(A)
                .AutoSize = False
                .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
                .IndiceDescrizione = 62 + A
                .ForeColor = Color.Blue
                panelMese.Controls.Add(lblGiorno(A))
            End With
        Next A

        ' Creates the date label and the open button for each cell. The button gets this form as
        ' FormPrincipale, and each grid receives the columns from DefinizioneGrid.
        For A As Integer = 0 To gridGiorno.Length - 1
            lblData(A) = New MyLabel(1)
            With lblData(A)
                .AutoSize = False
                .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
                .ForeColor = Color.Blue
                panelMese.Controls.Add(lblData(A))
            End With
            btnGiorno(A) = New MyButton_GestioneGiornaliera
            With btnGiorno(A)
                .Height = CInt(20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
                .Image = ConfigurazioniSoftware.imlStandard.Images("APRI")
                .FormPrincipale = Me
                panelMese.Controls.Add(btnGiorno(A))
            End With
            With gridGiorno(A)
                .AllowAddNew = False
                .AllowColMove = False
                .AllowColSelect = False
                .MaxRow = 3
                panelMese.Controls.Add(gridGiorno(A))
            End With
            ' FetchStyle makes the TrueDBGrid raise its per-cell style event for the hours and
            ' employee columns, so each cell can be styled on its own.
            gridGiorno(A).Splits(0).DisplayColumns(gridGiorno_colOreTotali(A)).FetchStyle = True
            gridGiorno(A).Splits(0).DisplayColumns(gridGiorno_colDipendente_Descrizione(A)).FetchStyle = True
        Next A

        With btnVisualizza
            .AutoSizeMode = AutoSizeMode.GrowAndShrink
            ' Placeholder text only. ConfiguraOggetti replaces it with the localized caption and
            ' then triples the width.
            .Text = "AAA"
            .PosizioneRiga = cmbAnno.PosizioneRiga + 1
            panelVisualizzazione.Controls.Add(btnVisualizza)
        End With

        btnAnnulla.IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
        Me.Controls.Add(btnAnnulla)

        Me.ConfiguraOggetti()

        Me.Visible = True

    End Sub

    Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        If e.KeyChar = ChrW(Keys.Enter) Then
            SendKeys.Send(ChrW(Keys.Tab))
        End If

    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Mensile")
            Else
                ConfigurazioniSoftware.Help_Avvia("Monthly Management")
            End If
        End If

    End Sub

    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        IsOpen = False
        If Not BackgroundImage Is Nothing Then BackgroundImage.Dispose()
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Sets the localized texts and lays out the 42 cells. Row 0 is placed left to right, and every
    ''' later cell goes directly under the cell seven positions before it. The panel and the form
    ''' are then sized around the last cell and the cancel button.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        'Definizione testi della toolbar standard.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        btnVisualizza.Text = ConfigurazioniSoftware.DescrizioniInLingua(84)
        btnVisualizza.Width *= 3

        For A As Integer = 0 To gridGiorno.Length - 1
            With gridGiorno(A)
                ' Cell 0 anchors the layout: its header sits at the top, and its grid goes below
                ' the header, one gap in from the left.
                If A = 0 Then
                    lblGiorno(A).Top = CInt(5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
                    lblGiorno(A).Width = SpazioGrid
                    .Top = CInt(lblGiorno(A).Top + lblGiorno(A).Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
                    .Left = SpazioVuoto_H
                    lblGiorno(A).Left = .Left
                    lblData(A).Left = .Left - SpazioVuoto_H
                    ' Vertically centres the block made of the date label, a 5-unit gap and the
                    ' button against the grid. Example: grid height 100, label 20, button 20,
                    ' factor 1 gives an offset of (100-20-20-5)/2 = 27.5, which CInt rounds to 28.
                    lblData(A).Top = CInt(.Top + (.Height - lblData(A).Height - btnGiorno(A).Height - 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo) / 2)
                    lblData(A).Width = SpazioVuoto_H
                    btnGiorno(A).Top = CInt(lblData(A).Top + lblData(A).Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
                    btnGiorno(A).Width = lblData(A).Width
                    ' The button width equals the label width, so this centring offset is zero and
                    ' the button lines up with the label.
                    btnGiorno(A).Left = CInt(lblData(A).Left + (lblData(A).Width - btnGiorno(A).Width) / 2)
                ElseIf A / 7 < 1 Then
                    .Top = gridGiorno(A - 1).Top
                    .Left = gridGiorno(A - 1).Left + gridGiorno(A - 1).Width + SpazioVuoto_H
                    lblGiorno(A).Top = lblGiorno(A - 1).Top
                    lblGiorno(A).Left = .Left
                    lblGiorno(A).Width = SpazioGrid
                    lblData(A).Left = .Left - SpazioVuoto_H
                    lblData(A).Top = CInt(.Top + (.Height - lblData(A).Height - btnGiorno(A).Height - 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo) / 2)
                    lblData(A).Width = SpazioVuoto_H
                    btnGiorno(A).Top = CInt(lblData(A).Top + lblData(A).Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
                    btnGiorno(A).Width = lblData(A).Width
                    btnGiorno(A).Left = CInt(lblData(A).Left + (lblData(A).Width - btnGiorno(A).Width) / 2)
                Else
                    ' Example: cell 9 goes under cell 2, which puts it in row 1, column 2.
                    .Top = gridGiorno(A - 7).Top + gridGiorno(A - 7).Height + SpazioVuoto_V
                    .Left = gridGiorno(A - 7).Left
                    lblData(A).Left = .Left - SpazioVuoto_H
                    lblData(A).Top = CInt(.Top + (.Height - lblData(A).Height - btnGiorno(A).Height - 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo) / 2)
                    lblData(A).Width = SpazioVuoto_H
                    btnGiorno(A).Top = CInt(lblData(A).Top + lblData(A).Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
                    btnGiorno(A).Width = lblData(A).Width
                    btnGiorno(A).Left = CInt(lblData(A).Left + (lblData(A).Width - btnGiorno(A).Width) / 2)
                End If
            End With
        Next A

        ' Cell 41 is the bottom-right cell, so its edges set the panel size. This replaces the
        ' screen-based width assigned in Form_Load.
        With panelMese
            .Top = CInt(panelVisualizzazione.Top + panelVisualizzazione.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Height = CInt(gridGiorno(gridGiorno.Length - 1).Top + gridGiorno(gridGiorno.Length - 1).Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Width = CInt(gridGiorno(gridGiorno.Length - 1).Left + gridGiorno(gridGiorno.Length - 1).Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With

        With btnAnnulla
            .Top = CInt(panelMese.Top + panelMese.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = panelMese.Left + panelMese.Width - .Width
        End With

        ' The form size is derived from the cancel button, which sits under the bottom-right
        ' corner of panelMese.
        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        panelVisualizzazione.Left = CInt((Me.Width - panelVisualizzazione.Width) / 2)
        btnVisualizza.Left = CInt((panelVisualizzazione.Width - btnVisualizza.Width) / 2)
        panelMese.Left = CInt((Me.Width - panelMese.Width) / 2)

        If ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 Then
            ' The background image is loaded only when the configured path is non-empty and the
            ' file exists.
            If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then BackgroundImage = Image.FromFile(ConfigurazioniSoftware.CurrentOptions.FileSfondo)
        End If

        'Posizionamento della toolbar standard
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)

        Me.Close()

    End Sub

    ''' <summary>
    ''' Choosing a month other than the last loaded one hides the calendar, so grids for the old
    ''' month are never shown under the new selection.
    ''' </summary>
    Private Sub cmbMese_SelectedIndexChanged(sender As Object, e As EventArgs)

        If DirectCast(cmbMese.SelectedValue, Integer) <> MeseOld Then
            panelMese.Visible = False
        End If

    End Sub

    Private Sub cmbAnno_SelectedIndexChanged(sender As Object, e As EventArgs)

        If AnnoConsiderato <> cmbAnno.Text Then
            panelMese.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' An empty year, or one that is not a year number, does nothing. The data is reloaded only
    ''' when the year or month differs from the last loaded pair, and the pair is then recorded;
    ''' otherwise the calendar, hidden by a change of month or year, is shown again.
    ''' </summary>
    Private Sub btnVisualizza_Click(sender As Object, e As EventArgs)

        If cmbAnno.Text.Trim.Length = 0 Then Exit Sub
        Dim AnnoDigitato As Integer
        If Not Integer.TryParse(cmbAnno.Text, AnnoDigitato) OrElse AnnoDigitato < 1 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor

        MeseConsiderato = DirectCast(cmbMese.SelectedValue, Integer)
        AnnoConsiderato = cmbAnno.Text

        If AnnoConsiderato <> AnnoOld OrElse MeseConsiderato <> MeseOld Then AggiornaGrid() Else panelMese.Visible = True

        MeseOld = MeseConsiderato
        AnnoOld = AnnoConsiderato

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Example: panel width 1900, factor 1, gap 30 gives SpazioGrid = (1900-40)/7 - 30 ≈ 236. The
    ''' employee column gets ((236-25)/7)*5 ≈ 151, and the hours column gets the remaining
    ''' 236-25-151 = 60.
    ''' </summary>
    Private Sub DefinizioneGrid()

        SpazioGrid = CInt(((panelMese.Width - (40 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)) / 7) - SpazioVuoto_H)
        For A As Integer = 0 To gridGiorno.Length - 1
            gridGiorno(A) = New MyGrid_GestioneGiornaliera
            gridGiorno_colDipendente_Descrizione(A) = New MyDataGridTextColumn
            With gridGiorno_colDipendente_Descrizione(A)
                .IndiceDescrizione = 98
                .DataField = "Dipendente"
                .Width = CInt(((SpazioGrid - (25 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)) / 7) * 5)
                .Locked = True
            End With
            ' The Giorni column stays hidden. It is still bound because the DataView in
            ' AggiornaGrid sorts on it first.
            gridGiorno_colGiorni(A) = New MyDataGridNumericColumn
            With (gridGiorno_colGiorni(A))
                .DataField = "Giorni"
                .Visibile = False
            End With
            gridGiorno_colOreTotali(A) = New MyDataGridNumericColumn
            With (gridGiorno_colOreTotali(A))
                .IndiceDescrizione = 703
                .DataField = "OreTotali"
                .Width = CInt(SpazioGrid - (25 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo) - gridGiorno_colDipendente_Descrizione(A).Width)
                .Locked = True
            End With
            With gridGiorno(A)
                .Columns.Add(gridGiorno_colDipendente_Descrizione(A))
                .Columns.Add(gridGiorno_colGiorni(A))
                .Columns.Add(gridGiorno_colOreTotali(A))
            End With
        Next A

    End Sub

    ''' <summary>
    ''' Rebuilds a fresh table for every cell, reads the month's hours once, and then fills one
    ''' table per day. Cells outside the month keep their grid, label and button hidden.
    ''' </summary>
    Private Sub AggiornaGrid()

        panelMese.Visible = False

        For A As Integer = 0 To dtGiorno.Length - 1
            gridGiorno(A).Visible = False
            dtGiorno(A) = New DataTable
            dtGiorno(A).Rows.Clear()
            dtGiorno(A).Columns.Clear()
        Next


        Dim PrimoGiorno As New Date(Integer.Parse(AnnoConsiderato), MeseConsiderato, 1, New GregorianCalendar)
        Dim Contatore As Integer
        ' Converts .NET DayOfWeek, where Sunday is 0, into the Monday-first column of day 1.
        ' Example: a month starting on Wednesday gives 2, so day 1 lands in cell 2 and a 31-day
        ' month ends in cell 32.
        Select Case PrimoGiorno.DayOfWeek
            Case DayOfWeek.Monday
                Contatore = 0
            Case DayOfWeek.Tuesday
                Contatore = 1
            Case DayOfWeek.Wednesday
                Contatore = 2
            Case DayOfWeek.Thursday
                Contatore = 3
            Case DayOfWeek.Friday
                Contatore = 4
            Case DayOfWeek.Saturday
                Contatore = 5
            Case DayOfWeek.Sunday
                Contatore = 6
        End Select

        GiorniDefiniti = GestioneGiorniDefiniti.Load(Integer.Parse(AnnoConsiderato), MeseConsiderato)

        Dim OreTotali As Double = 0
        Dim GiorniTotali As Double = 0

        ' All entries from the first to the last day of the month are read in one call and then
        ' filtered in memory for each employee and day.
        Dim objOre As List(Of OraClass) = GestioneOre.Load(New Date(CInt(AnnoConsiderato), MeseConsiderato, 1, New GregorianCalendar), New Date(Integer.Parse(AnnoConsiderato), MeseConsiderato, Date.DaysInMonth(Integer.Parse(AnnoConsiderato), MeseConsiderato), New GregorianCalendar), True, 0, 0)

        For Giorno As Integer = 0 To lblData.Length - 1
            ' Skips cells before day 1 and after the last day. For the Wednesday example, cells 0
            ' to 1 and 33 to 41 are skipped.
            If Giorno < Contatore OrElse Giorno > (Date.DaysInMonth(Integer.Parse(AnnoConsiderato), MeseConsiderato) + Contatore - 1) Then
                lblData(Giorno).Visible = False
                btnGiorno(Giorno).Visible = False
                Continue For
            End If
            lblData(Giorno).Text = (Giorno - Contatore + 1).ToString
            lblData(Giorno).Visible = True
            btnGiorno(Giorno).Visible = True
            btnGiorno(Giorno).Giorno = Giorno - Contatore + 1
            ' GiornoSettimana stores the .NET DayOfWeek value, with Sunday as 0, and not the
            ' Monday-first column index.
            btnGiorno(Giorno).GiornoSettimana = CInt(New Date(Integer.Parse(AnnoConsiderato), MeseConsiderato, btnGiorno(Giorno).Giorno, New GregorianCalendar).DayOfWeek)

            'Carico eventuali INSERIMENTI per il giorno considerato
            Dim dicOrariGiorniDefiniti As New Dictionary(Of Double, Boolean)
            ' Maps each schedule code to whether it is counted in days rather than hours. Add
            ' throws if two configurations share a Codice. The map is rebuilt for every visible
            ' day.
            For Each OrarioConfigurazione As OrarioConfigurazioneClass In GestioneOrariConfigurazione.Load("", False, False, False, False)
                dicOrariGiorniDefiniti.Add(OrarioConfigurazione.Codice, OrarioConfigurazione.HasGiorniDefinition)
            Next

            With dtGiorno(Giorno)
                With .Columns
                    .Add("Dipendente", GetType(String))
                    .Add("Giorni", GetType(Double))
                    .Add("OreTotali", GetType(Double))
                End With
                .BeginLoadData()
                ' Employees come ordered by surname and name, and only those active on this date
                ' get a row.
                For Each objDipendente As DipendenteClass In GestioneDipendenti.Load("Cognome, Nome")
                    If objDipendente.IsAttivo(New Date(Integer.Parse(AnnoConsiderato), MeseConsiderato, btnGiorno(Giorno).Giorno, New GregorianCalendar)) Then
                        Dim newRow As DataRow = .Rows.Add()
                        newRow("Dipendente") = objDipendente.NomeCompleto
                        OreTotali = 0
                        GiorniTotali = 0
                        Dim Minuti As Integer = 0
                        For Each objOra As OraClass In objOre
                            ' Entries whose code is flagged as day-based add to Giorni, and all
                            ' other entries add hours and minutes. Example: entries of 3h20 and
                            ' 4h10 give 7 hours plus 30 minutes, shown as 7.5.
                            If objOra.Dipendente = objDipendente.Codice AndAlso objOra.Giorno = btnGiorno(Giorno).Giorno Then
                                If dicOrariGiorniDefiniti.ContainsKey(CDbl(objOra.CodiceOrario)) AndAlso dicOrariGiorniDefiniti(CDbl(objOra.CodiceOrario)) Then
                                    GiorniTotali += objOra.Giorni
                                Else
                                    OreTotali += objOra.Ore
                                    Minuti += objOra.Minuti
                                End If
                            End If
                        Next

                        ' When any day-based amount exists, the row shows the day count in both
                        ' columns and ignores its hour entries. Otherwise Giorni stays null.
                        If GiorniTotali > 0 Then
                            newRow("Giorni") = GiorniTotali
                            newRow("OreTotali") = GiorniTotali
                        Else
                            newRow("OreTotali") = OreTotali + Minuti / 60
                        End If
                    End If

                Next
                .EndLoadData()
            End With
            dicOrariGiorniDefiniti = Nothing

            ' An ascending sort puts null Giorni first. Hour-based rows therefore come first,
            ' ordered by hours and then name, followed by day-based rows.
            dvGiorno(Giorno) = New DataView(dtGiorno(Giorno), String.Empty, "Giorni, OreTotali, Dipendente", DataViewRowState.CurrentRows)
            Me.gridGiorno(Giorno).Giorno = Me.btnGiorno(Giorno).Giorno
            ' In TrueDBGrid, a holdFields value of True keeps the three columns defined in
            ' DefinizioneGrid instead of generating new ones from the table.
            gridGiorno(Giorno).SetDataBinding(dvGiorno(Giorno), String.Empty, True)
            gridGiorno(Giorno).Visible = True
        Next

        panelMese.Visible = True

    End Sub

    ''' <summary>
    ''' Print and preview open the Stampa dialog with the button Tag as the output kind. Month and
    ''' year come from the combos at that moment; a year text that is not a year number is not
    ''' passed, and the dialog then shows the current year.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        Select Case e.Button.Tag.ToString
            Case "STAMPA", "VIDEO"
                Me.Cursor = Cursors.WaitCursor
                Dim objStampa As New Stampa
                With objStampa
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .OutputStampa = e.Button.Tag.ToString
                    .MeseVisualizzato = DirectCast(cmbMese.SelectedValue, Integer)
                    Dim AnnoDigitato As Integer
                    If Integer.TryParse(cmbAnno.Text, AnnoDigitato) AndAlso AnnoDigitato > 0 Then .AnnoVisualizzato = AnnoDigitato
                    .ShowDialog()
                End With
                Me.Cursor = Cursors.Default
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Mensile")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Monthly Management")
                End If
        End Select

    End Sub

#End Region

#Region "Gestione giornaliera"

    ''' <summary>
    ''' Opens the detail form for one day and waits until it closes. If the form reports success,
    ''' the month is reloaded. It relies on GiorniDefiniti and the Considerato fields, which are set
    ''' by AggiornaGrid.
    ''' </summary>
    Public Sub ApriGestioneGiornaliera(ByVal Giorno As Integer, ByVal GiornoSettimana As Integer)

        Me.Cursor = Cursors.WaitCursor

        Dim GiorniDefinitiGiorno As New List(Of String)
        Dim frmGestioneGiornaliera As New GestioneGiornaliera
        With frmGestioneGiornaliera
            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
            .Giorno = Giorno
            .GiornoSettimana = GiornoSettimana
            .Mese = MeseConsiderato
            .Anno = Integer.Parse(AnnoConsiderato)
            ' The child form receives the same List instance, so the entries added below are
            ' visible to it.
            .OreDefinite = GiorniDefinitiGiorno
        End With

        'Selezione della visualizzazione considerata (Compatta o estesa)
        If optVisualizzazioneCompatta.Checked Then
            frmGestioneGiornaliera.optVisualizzazioneCompatta.Checked = True
            ConfigurazioniSoftware.CurrentOptions.TipoVisualizzazione = "COMPATTA"
            For Each GiornoDefinitoConsiderato As String In GiorniDefiniti
                If GiornoDefinitoConsiderato.Split("#"c)(0) = Giorno.ToString.Trim AndAlso Not GiorniDefinitiGiorno.Contains(GiornoDefinitoConsiderato.Split("#"c)(1)) Then
                    GiorniDefinitiGiorno.Add(GiornoDefinitoConsiderato.Split("#"c)(1))
                End If
            Next
        ElseIf optVisualizzazioneEstesa.Checked Then
            frmGestioneGiornaliera.optVisualizzazioneEstesa.Checked = True
            ConfigurazioniSoftware.CurrentOptions.TipoVisualizzazione = "ESTESA"
            For Each GiornoDefinitoConsiderato As String In GiorniDefiniti
                If GiornoDefinitoConsiderato.Split("#"c)(0) = Giorno.ToString.Trim Then
                    GiorniDefinitiGiorno.Add(GiornoDefinitoConsiderato.Substring(GiornoDefinitoConsiderato.IndexOf("#"c) + 1))
                End If
            Next
        End If
        ' Saves the options, including the TipoVisualizzazione just set by the checked option.
        ConfigurazioniSoftware.CurrentOptions.Save()

        frmGestioneGiornaliera.IsOpen = True
        ' The child is shown modeless with this form as owner. The loop below keeps processing
        ' messages until the child clears IsOpen, so this method returns only after the child
        ' closes.
        frmGestioneGiornaliera.Show(Me)

        While frmGestioneGiornaliera.IsOpen = True
            Application.DoEvents()
        End While

        ' bOK on the child decides whether the calendar is rebuilt to show its changes.
        If frmGestioneGiornaliera.bOK Then AggiornaGrid()

        frmGestioneGiornaliera.Dispose()
        frmGestioneGiornaliera = Nothing

        Me.Cursor = Cursors.Default

    End Sub

#End Region

End Class
