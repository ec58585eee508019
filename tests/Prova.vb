''' <summary>
''' Test helpers: a data folder written by hand, private members reached by reflection, and actions
''' run on a window once it shows (the forms open modal or wait in a loop of their own).
''' </summary>
Friend Module Prova

    Friend Function NuovaCartella() As String
        Dim Cartella As String = Path.Combine(Path.GetTempPath(), "GestioneOrari_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Cartella)
        Return Cartella
    End Function

    ''' <summary>
    ''' Writes a data file: its rows inside the root element Dati.
    ''' </summary>
    Friend Sub Scrivi(ByVal Cartella As String, ByVal NomeFile As String, ByVal ParamArray Righe() As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Cartella, NomeFile)))
        File.WriteAllText(Path.Combine(Cartella, NomeFile), "<Dati>" & String.Join("", Righe) & "</Dati>")
    End Sub

    ''' <summary>
    ''' November 2026 (the 1st is a Sunday): employees Rossi (1) and Bianchi (2), and Verdi (3) who
    ''' left on the 5th; jobs Cantiere A (10, every employee), Cantiere B (20, Rossi only) and
    ''' Cantiere C (30, ended in October); hour types Ordinario (1), Straordinario (2, with an
    ''' allowance of 1 hour in November for Rossi) and Ferie (3, in days). Monday standard hours:
    ''' Rossi 8:00 and Bianchi 4:30 on job 10, Bianchi 2:00 on the ended job 30. Saved: on
    ''' the 2nd Rossi 7:45 Ordinario and 0:30 Straordinario, Verdi 8:00 (the pair Rossi#10 saved that
    ''' day); on the 3rd Bianchi one day of Ferie.
    ''' </summary>
    Friend Function DatiDiProva() As String
        Dim Cartella As String = NuovaCartella()
        Scrivi(Cartella, "Dipendenti.xml",
               "<Dipendente><Codice>1</Codice><Cognome>Rossi</Cognome><Nome>Mario</Nome><DataAssunzione>2020-01-01</DataAssunzione></Dipendente>",
               "<Dipendente><Codice>2</Codice><Cognome>Bianchi</Cognome><Nome>Anna</Nome><DataAssunzione>2020-01-01</DataAssunzione></Dipendente>",
               "<Dipendente><Codice>3</Codice><Cognome>Verdi</Cognome><Nome>Luca</Nome><DataAssunzione>2020-01-01</DataAssunzione><DataCessazione>2026-11-05</DataCessazione></Dipendente>")
        Scrivi(Cartella, "Orari.xml",
               "<Orario><Codice>1</Codice><Descrizione>Ordinario</Descrizione><HasGiorniDefinition>false</HasGiorniDefinition><HasResiduo>false</HasResiduo><ColoreTesto>-16777216</ColoreTesto><ColoreSfondo>-1</ColoreSfondo></Orario>",
               "<Orario><Codice>2</Codice><Descrizione>Straordinario</Descrizione><HasGiorniDefinition>false</HasGiorniDefinition><HasResiduo>true</HasResiduo><ColoreTesto>-16777216</ColoreTesto><ColoreSfondo>-256</ColoreSfondo></Orario>",
               "<Orario><Codice>3</Codice><Descrizione>Ferie</Descrizione><HasGiorniDefinition>true</HasGiorniDefinition><HasResiduo>true</HasResiduo><ColoreTesto>-16777216</ColoreTesto><ColoreSfondo>-16711936</ColoreSfondo></Orario>")
        Scrivi(Cartella, "Commesse.xml",
               "<Commessa><Codice>10</Codice><Descrizione>Cantiere A</Descrizione><OrariValidi>1;2;3</OrariValidi></Commessa>",
               "<Commessa><Codice>20</Codice><Descrizione>Cantiere B</Descrizione><DipendentiValidi>1</DipendentiValidi><OrariValidi>1;2</OrariValidi></Commessa>",
               "<Commessa><Codice>30</Codice><Descrizione>Cantiere C</Descrizione><DataFine>2026-10-31</DataFine><OrariValidi>1</OrariValidi></Commessa>")
        Scrivi(Cartella, "OrariStandard.xml",
               "<OrarioStandard><Dipendente>1</Dipendente><Commessa>10</Commessa><Giorno>1</Giorno><CodiceOrario>1</CodiceOrario><Ore>8</Ore><Minuti>0</Minuti></OrarioStandard>",
               "<OrarioStandard><Dipendente>2</Dipendente><Commessa>10</Commessa><Giorno>1</Giorno><CodiceOrario>1</CodiceOrario><Ore>4</Ore><Minuti>30</Minuti></OrarioStandard>",
               "<OrarioStandard><Dipendente>2</Dipendente><Commessa>30</Commessa><Giorno>1</Giorno><CodiceOrario>1</CodiceOrario><Ore>2</Ore><Minuti>0</Minuti></OrarioStandard>")
        Scrivi(Cartella, "OrariResidui.xml",
               "<OrarioResiduo><Dipendente>1</Dipendente><OrarioCodice>2</OrarioCodice><DataDa>2026-11-01</DataDa><DataA>2026-11-30</DataA><Giorni>0</Giorni><Ore>1</Ore><Minuti>0</Minuti></OrarioResiduo>")
        Scrivi(Cartella, "2026/Ore.xml",
               Ora("2026-11-02", 1, 10, 1, 0, 7, 45), Ora("2026-11-02", 1, 10, 2, 0, 0, 30), Ora("2026-11-02", 3, 10, 1, 0, 8, 0), Ora("2026-11-03", 2, 10, 3, 1, 0, 0))
        Scrivi(Cartella, "2026/CommesseDefinite.xml",
               "<CommessaDefinita><Data>2026-11-02</Data><Dipendente>1</Dipendente><Commessa>10</Commessa></CommessaDefinita>")
        Return Cartella
    End Function

    Friend Function Ora(ByVal Data As String, ByVal Dipendente As Integer, ByVal Commessa As Integer, ByVal CodiceOrario As Integer, ByVal Giorni As Double, ByVal Ore As Integer, ByVal Minuti As Integer) As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "<Ora><Data>{0}</Data><Dipendente>{1}</Dipendente><Commessa>{2}</Commessa><CodiceOrario>{3}</CodiceOrario><Giorni>{4}</Giorni><Ore>{5}</Ore><Minuti>{6}</Minuti></Ora>", Data, Dipendente, Commessa, CodiceOrario, Giorni, Ore, Minuti)
    End Function

    ''' <summary>
    ''' A private field (or property) of an object, from its class or a base class.
    ''' </summary>
    Friend Function Campo(Of T)(ByVal Oggetto As Object, ByVal Nome As String) As T
        Dim Tipo As Type = Oggetto.GetType
        Do
            Dim F As FieldInfo = Tipo.GetField(Nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If F IsNot Nothing Then Return CType(F.GetValue(Oggetto), T)
            Dim P As PropertyInfo = Tipo.GetProperty(Nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If P IsNot Nothing Then Return CType(P.GetValue(Oggetto), T)
            Tipo = Tipo.BaseType
        Loop
    End Function

    ''' <summary>
    ''' Calls a private method.
    ''' </summary>
    Friend Sub Invoca(ByVal Oggetto As Object, ByVal Nome As String, ByVal ParamArray Argomenti() As Object)
        Oggetto.GetType.GetMethod(Nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Oggetto, Argomenti)
    End Sub

    ''' <summary>
    ''' Runs the action once, on the first shown window whose class has that name (the timer keeps
    ''' running inside the modal loops the program opens; mono's message box is MessageBoxForm).
    ''' Stopping the timer it returns cancels the action.
    ''' </summary>
    Friend Function Quando(ByVal NomeClasse As String, ByVal Azione As Action(Of Form)) As Timer
        Dim Orologio As New Timer With {.Interval = 100}
        AddHandler Orologio.Tick,
            Sub()
                For Each Finestra As Form In Application.OpenForms
                    If Finestra.GetType.Name = NomeClasse AndAlso Finestra.Visible Then
                        Orologio.Stop()
                        Azione(Finestra)
                        Exit For
                    End If
                Next
            End Sub
        Orologio.Start()
        Return Orologio
    End Function

    ''' <summary>
    ''' Makes the window the active one as a user's click (or a window manager) does: the X input
    ''' focus on it, through mono's own call, since mono reads the active window from the X server.
    ''' </summary>
    Friend Sub Attiva(ByVal Finestra As Form)
        Dim X11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        X11.GetMethod("XSetInputFocus", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {X11.GetField("DisplayHandle", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), Finestra.Handle, Nothing, IntPtr.Zero})
    End Sub

    ''' <summary>
    ''' The text of the message box that is open (mono draws it from its own field) and the click on
    ''' its button with the given text.
    ''' </summary>
    Friend Function TestoMessaggio(ByVal Messaggio As Form) As String
        Return Campo(Of String)(Messaggio, "msgbox_text")
    End Function

    Friend Sub Premi(ByVal Finestra As Control, ByVal Testo As String)
        For Each Oggetto As Control In Finestra.Controls
            If TypeOf Oggetto Is Button AndAlso Oggetto.Text.Replace("&", "") = Testo Then DirectCast(Oggetto, Button).PerformClick() : Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' The monthly window on the data folder, built as Sub Main builds it, shown on the month.
    ''' </summary>
    Friend Function Mensile(ByVal Cartella As String, ByVal Anno As Integer, ByVal Mese As Integer) As GestioneOrari.GestioneMensile
        Dim Finestra As New GestioneOrari.GestioneMensile With {.ConfigurazioniSoftware = New ConfigurazioniSoftware(Cartella)}
        Finestra.Show()
        Campo(Of MyComboBox)(Finestra, "cmbMese").SelectedValue = Mese
        Campo(Of MyComboBox)(Finestra, "cmbAnno").Text = Anno.ToString
        Return Finestra
    End Function

    ''' <summary>
    ''' The DataGridViews the grid shows (one per split).
    ''' </summary>
    Friend Function Viste(ByVal Griglia As Control) As List(Of DataGridView)
        Dim Trovate As New List(Of DataGridView)
        For Each Oggetto As Control In Griglia.Controls
            If TypeOf Oggetto Is DataGridView Then Trovate.Add(DirectCast(Oggetto, DataGridView)) Else Trovate.AddRange(Viste(Oggetto))
        Next
        Return Trovate
    End Function

    ''' <summary>
    ''' Edits, as a user would, the cell of the column bound to Campo in the employee's row.
    ''' </summary>
    Friend Sub ImpostaCella(ByVal Griglia As Control, ByVal Dipendente As String, ByVal NomeCampo As String, ByVal Valore As Object)
        For Each Vista As DataGridView In Viste(Griglia)
            For Each Colonna As DataGridViewColumn In Vista.Columns
                If Colonna.DataPropertyName <> NomeCampo Then Continue For
                For Each Riga As DataGridViewRow In Vista.Rows
                    If DirectCast(Riga.DataBoundItem, DataRowView)("Dipendente_Descrizione").ToString = Dipendente Then
                        Riga.Cells(Colonna.Index).Value = Valore
                        Exit Sub
                    End If
                Next
            Next
        Next
        Throw New ArgumentException(Dipendente & " " & NomeCampo)
    End Sub

End Module
