Imports Configurazioni

''' <summary>
''' Print dialog for the monthly hours. The caller sets ConfigurazioniSoftware and OutputStampa,
''' and can set MeseVisualizzato and AnnoVisualizzato, before showing it. OK then opens a modal
''' report window for the chosen month and year.
''' </summary>
Public Class Stampa

    'Variabili generiche
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Only the exact text "VIDEO" sends the report to the screen; any other value, including
    ''' an unset one, sends it to the printer.
    ''' </summary>
    Private _OutputStampa As String
    ''' <summary>
    ''' -1 means not set; Load then falls back to the current month, or for the year field
    ''' below, the current year.
    ''' </summary>
    Private _MeseVisualizzato As Integer = -1
    Private _AnnoVisualizzato As Integer = -1
    ''' <summary>
    ''' Used only to check that the background image file exists before loading it.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles

    ''' <summary>
    ''' The controls are created here, ahead of InitializeComponent, because most of their
    ''' fields are ReadOnly and can only be assigned in a constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Toolbar
        tlbStandard = New MyToolBar
        tlbBtnHelp = New MyToolBarButton

        'Label e Text dei parametri
        lblAnno = New MyLabel
        lblMese = New MyLabel
        cmbMese = New MyComboBox
        txtAnno = New MyNumericBox

        'Radio Buttons tipo di stampa
        panelTipoStampa = New MyPanel
        optStampaDipendente = New MyRadioButton
        optStampaRaggruppata = New MyRadioButton
        optStampaCommessa = New MyRadioButton

        'Buttons
        btnOK = New MyButton
        btnAnnulla = New MyButton

        'Chiamata necessaria per il Progettazione Windows Form.
        InitializeComponent()
    End Sub

#Region " Esigenze di ConfigurazioniSoftware "

    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

#End Region

#Region " EVENTI DEL FORM "

    ''' <summary>
    ''' The form is built in two passes: controls are first placed by PosizioneRiga and
    ''' PosizioneColonna and added, then ConfiguraOggetti computes pixel positions from their
    ''' actual sizes. The form stays hidden until both passes are done, so the user never sees
    ''' it half laid out.
    ''' </summary>
    Private Sub Stampa_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'Non permette che il form sia visibile prima che sia ultimato il caricamento
        Me.Visible = False

        'Toolbar
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            ' ConfigurazioniSoftware must already be set at this point; a Nothing value makes
            ' this line throw.
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 3
                .Tag = "HELP"
            End With
            Me.Controls.Add(tlbStandard)
        End With

        'Richiama eventuale funzione che definisce le caratteristiche dell'oggetto (quelle standard)
        ConfigurazioniSoftware.DefinizioneObjStd(Me)

        'Indicazione del form in barra del titolo
        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(721) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Versione) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        'Definizione di tutte le caratteristiche degli oggetti presenti nel FORM

        'Label e Text dei parametri
        With lblMese
            .IndiceDescrizione = 82 '"Mese:"
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblMese)

        With cmbMese
            .PosizioneRiga = lblMese.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        Me.Controls.Add(cmbMese)

        'Caricamento della combo mese
        With cmbMese
            ' ValueMember and DisplayMember are set before DataSource, and SelectedValue only
            ' after it, so that the list is already bound when the selection is made.
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            ' For example, if the caller set MeseVisualizzato to 11, that month is
            ' preselected; if it is left at -1, the current month number is used.
            If MeseVisualizzato <> -1 Then
                .SelectedValue = MeseVisualizzato
            Else
                .SelectedValue = Now.Date.Month
            End If
        End With

        With lblAnno
            .IndiceDescrizione = 83 '"Anno:"
            .PosizioneRiga = lblMese.PosizioneRiga
        End With
        Me.Controls.Add(lblAnno)

        With txtAnno
            .PosizioneRiga = lblAnno.PosizioneRiga
            .Definisci_Limiti(9999, 2000)
            If AnnoVisualizzato <> -1 Then
                .Text = AnnoVisualizzato.ToString
            Else
                .Text = Now.Date.Year.ToString
            End If
        End With
        Me.Controls.Add(txtAnno)

        'Radio Buttons tipo di stampa
        With panelTipoStampa
            ' The panel takes the row below the month and year row, and the buttons take the
            ' row below the panel.
            .PosizioneRiga = lblAnno.PosizioneRiga + 1
        End With
        Me.Controls.Add(panelTipoStampa)

        With optStampaDipendente
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 717 '"Dipendente"
            ' Per-employee printing is preselected, so pressing OK without changing the
            ' options prints per employee.
            .Checked = True
        End With
        panelTipoStampa.Controls.Add(optStampaDipendente)

        With optStampaCommessa
            .PosizioneRiga = optStampaDipendente.PosizioneRiga + 1
            .PosizioneColonna = optStampaDipendente.PosizioneColonna
            .IndiceDescrizione = 792 '"Ore In Commessa"
        End With
        panelTipoStampa.Controls.Add(optStampaCommessa)

        'Buttons
        With btnOK
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.OK
            .PosizioneRiga = panelTipoStampa.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnOK)

        With btnAnnulla
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
            .PosizioneRiga = btnOK.PosizioneRiga
        End With
        Me.Controls.Add(btnAnnulla)

        'Aggiunge eventuali controlli
        ConfiguraOggetti()

        ' Shown again only after ConfiguraOggetti has positioned and sized everything.
        Me.Visible = True
    End Sub
    Private Sub Stampa_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into a Tab keystroke, which moves the focus to the next control.
        If e.KeyChar = Chr(Keys.Enter) Then
            SendKeys.Send(vbTab)
        End If
    End Sub
    Private Sub Stampa_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Only the exact language value "ITALIANO" opens the Italian help topic; every
            ' other language gets the English one.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Stampe Mensili")
            Else
                ConfigurazioniSoftware.Help_Avvia("Monthly Print")
            End If
        End If
    End Sub
    Private Sub Stampa_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        'Dispose
        If Not Me.BackgroundImage Is Nothing Then Me.BackgroundImage.Dispose()
        MyBase.Dispose()
    End Sub

#Region " ConfiguraOggetti "
    ''' <summary>
    ''' Turns the rough grid placement into pixel positions. It reads the Left and Width of
    ''' controls, so it must run after all controls are added and after the standard
    ''' configuration has sized them. Gaps are multiplied by the screen factor: with a factor of
    ''' 1.5, a 20-pixel gap becomes 30.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        'Inizializzazione variabili di ambiente:
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        'Personalizzazione oggetti:
        Dim x As Integer

        'ToolBar
        tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        ' The panel is left-aligned with the month label for now, so its right edge can be
        ' compared with the year box below; it is centred only once the form width is known.
        Me.panelTipoStampa.Left = Me.lblMese.Left

        Me.lblAnno.Left = Me.cmbMese.Left + Me.cmbMese.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.txtAnno.Left = Me.lblAnno.Left + Me.lblAnno.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' x becomes the rightmost edge of either the year box or the panel. For example, a
        ' year box at 300 with width 80 ends at 380, and a panel at 10 with width 400 ends at
        ' 410, so x is 410. With 90-pixel buttons and a factor of 1, Annulla then starts at
        ' 320 and OK at 320 - 90 - 30 = 200.
        x = Me.txtAnno.Left + Me.txtAnno.Width
        If Me.panelTipoStampa.Left + Me.panelTipoStampa.Width > x Then
            x = Me.panelTipoStampa.Left + Me.panelTipoStampa.Width
        End If
        Me.btnAnnulla.Left = x - Me.btnAnnulla.Width
        Me.btnOK.Left = Me.btnAnnulla.Left - Me.btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The form size follows from the Annulla button's bottom-right corner plus scaled
        ' margins, so it grows with whatever the controls measure.
        Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The division gives a Double that is rounded when stored in Left: a form width of 500
        ' and a panel width of 401 give 49.5, which becomes 50.
        Me.panelTipoStampa.Left = (Me.Width - Me.panelTipoStampa.Width) / 2

        'Immagine di sfondo
        If (ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0) AndAlso (FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.FileSfondo)) Then
            Me.BackgroundImage = Image.FromFile(ConfigurazioniSoftware.CurrentOptions.FileSfondo)
        End If

        'Questa funzione deve essere richiamata alla fine di ConfiguraOggetti:
        'questo serve a tenere in considerazione l'impostazione del fattore
        'moltiplicativo di schermo.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        'Posiziona la form al centro dello schermo
        Me.CenterToScreen()
    End Sub
#End Region

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The clicked button is identified by its Tag text; only "HELP" has an action, and any
    ''' other tag does nothing.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick
        'Richiama la routine opportuna per ciascuno dei pulsanti
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Stampe Mensili")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Monthly Print")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Dispatches on the selected option; when the year box is empty, or neither the employee
    ''' option nor the job option is checked, nothing happens. The dialog stays open afterwards, so
    ''' several prints can be made in a row.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If txtAnno.Text.Trim.Length = 0 Then Exit Sub
        If optStampaDipendente.Checked Then
            StampaPerDipendente()
            Exit Sub
        ElseIf optStampaRaggruppata.Checked Then
        ElseIf optStampaCommessa.Checked Then
            StampaPerCommessa()
        End If
    End Sub

    ''' <summary>
    ''' Passes month, year and output target to a new report window, shows it modally, and
    ''' disposes it once it is closed. The combo's value must be a boxed Integer for DirectCast,
    ''' and btnOK_Click calls it only with a year in the box.
    ''' </summary>
    Private Sub StampaPerDipendente()
        Dim MyReport As Reports.ReportConfig_New

        Me.Cursor = Cursors.WaitCursor
        MyReport = New Reports.ReportConfig_New
        MyReport.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        MyReport.ReportName = "ORARIO MENSILE" 'Nuovo report basato su dataset per orario mensile for dipendente
        MyReport.Mese = DirectCast(cmbMese.SelectedValue, Integer)
        MyReport.Anno = Integer.Parse(txtAnno.Text)
        If OutputStampa = "VIDEO" Then
            MyReport.TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.VIDEO
        Else
            MyReport.TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.PRINTER
        End If
        MyReport.ShowDialog()
        MyReport.Dispose()
        MyReport = Nothing
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Same sequence as StampaPerDipendente, with only the report name changed, so a change to
    ''' one normally belongs in the other too.
    ''' </summary>
    Private Sub StampaPerCommessa()
        Dim MyReport As Reports.ReportConfig_New

        Me.Cursor = Cursors.WaitCursor
        MyReport = New Reports.ReportConfig_New
        MyReport.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        MyReport.ReportName = "ORARIO MENSILE COMMESSA"
        MyReport.Mese = DirectCast(cmbMese.SelectedValue, Integer)
        MyReport.Anno = Integer.Parse(txtAnno.Text)
        If OutputStampa = "VIDEO" Then
            MyReport.TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.VIDEO
        Else
            MyReport.TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.PRINTER
        End If
        MyReport.ShowDialog()
        MyReport.Dispose()
        MyReport = Nothing
        Me.Cursor = Cursors.Default
    End Sub

#End Region

#Region " Proprietà "
    Public Property OutputStampa() As String
        Get
            Return _OutputStampa
        End Get
        Set(ByVal Value As String)
            If Value <> _OutputStampa Then
                _OutputStampa = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read only in Load, so it has to be set before the form is shown; changing it later does
    ''' not move the combo.
    ''' </summary>
    Public Property MeseVisualizzato() As Integer
        Get
            Return _MeseVisualizzato
        End Get
        Set(ByVal Value As Integer)
            If Value <> _MeseVisualizzato Then
                _MeseVisualizzato = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Like MeseVisualizzato, it takes effect only if set before Load fills the year box.
    ''' </summary>
    Public Property AnnoVisualizzato() As Integer
        Get
            Return _AnnoVisualizzato
        End Get
        Set(ByVal Value As Integer)
            If Value <> _AnnoVisualizzato Then
                _AnnoVisualizzato = Value
            End If
        End Set
    End Property
#End Region

End Class
