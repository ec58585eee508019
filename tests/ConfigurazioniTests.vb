''' <summary>
''' The layout pass, the texts in both languages, the tree's check flip and the limits of the numeric
''' column and box.
''' </summary>
Public Class ConfigurazioniTests

    <Fact>
    Public Sub Layout_RigheColonnePannelliETestiNelleDueLingue()
        Dim Configurazioni As New ConfigurazioniSoftware(NuovaCartella())
        Dim Finestra As New MyForm
        Dim Barra As New MyToolBar
        ' The description indices pick the texts checked below: 82 gives Mese:/Month:, 84
        ' Visualizza/Show, 3 the tooltip Guida/Help and 98 the column caption Dipendente/Employee.
        Dim Pulsante As New MyToolBarButton With {.IndiceDescrizione = 3}
        Barra.Buttons.Add(Pulsante)
        ' Label and combo share row 1, so the combo is expected right of the label, and the button
        ' on row 2 below both; its own Left of 123 must survive the layout pass.
        Dim Pannello As New MyPanel With {.PosizioneRiga = 1}
        Dim Etichetta As New MyLabel With {.IndiceDescrizione = 82, .PosizioneRiga = 1, .PosizioneColonna = 1}
        Dim Scelta As New MyComboBox With {.PosizioneRiga = 1, .PosizioneColonna = 2}
        Dim Bottone As New MyButton With {.IndiceDescrizione = 84, .PosizioneRiga = 2, .Left = 123}
        Pannello.Controls.AddRange({Etichetta, Scelta, Bottone})
        ' Fisso has no row or column position, and the test expects its location 7,9 to be left
        ' untouched.
        Dim Fisso As New MyButton With {.Left = 7, .Top = 9}
        Dim Griglia As New MyDataGrid With {.PosizioneRiga = 2, .PosizioneColonna = 1, .MaxRow = 3}
        Dim Colonna As New MyDataGridTextColumn With {.IndiceDescrizione = 98, .Width = 100}
        Griglia.Columns.Add(Colonna)
        ' The second column is hidden and the third belongs to split 1, which
        ' InsertHorizontalSplit(1) creates before the layout pass runs.
        Griglia.Columns.Add(New MyDataGridTextColumn With {.Width = 70, .Visibile = False})
        Griglia.Columns.Add(New MyDataGridTextColumn With {.Width = 50, .Split = 1})
        Griglia.InsertHorizontalSplit(1)
        Finestra.Controls.AddRange({Barra, Pannello, Fisso, Griglia})

        ' The same form is laid out again after the language changes, so a second pass must
        ' overwrite every text set by the first.
        Configurazioni.ConfigurazioneStandardOggetti(Finestra, Nothing)
        Assert.Equal({"Mese:", "Visualizza", "Guida", "Dipendente"}, {Etichetta.Text, Bottone.Text, Pulsante.ToolTipText, Colonna.Caption})
        Assert.True(Scelta.Left >= Etichetta.Right AndAlso Bottone.Top >= Scelta.Bottom)
        Assert.Equal(123, Bottone.Left)
        Assert.True(Pannello.Right >= Scelta.Right AndAlso Pannello.Bottom >= Bottone.Bottom)
        ' The panel must start below the toolbar and the grid below the panel.
        Assert.True(Pannello.Top >= Barra.Height AndAlso Griglia.Top >= Pannello.Bottom)
        Assert.Equal(New Point(7, 9), Fisso.Location)
        ' Worked width: the visible columns give 100 + 50 = 150, the hidden 70-wide column adds
        ' nothing, and 25 is scaled by the screen factor and rounded with CInt.
        Assert.Equal(150 + CInt(25 * Configurazioni.Constants.Screen.Width_FattoreMoltiplicativo), Griglia.Width)
        Assert.False(Griglia.Splits(0).DisplayColumns(Griglia.Columns(1)).Visible)
        Assert.True(Griglia.Splits(1).DisplayColumns(Griglia.Columns(2)).Visible)

        ' With LinguaUtente set to INGLESE the second pass must replace each Italian text with its
        ' English one.
        Configurazioni.CurrentOptions.LinguaUtente = "INGLESE"
        Configurazioni.ConfigurazioneStandardOggetti(Finestra, Nothing)
        Assert.Equal({"Month:", "Show", "Help", "Employee"}, {Etichetta.Text, Bottone.Text, Pulsante.ToolTipText, Colonna.Caption})
        ' Day and month names follow the language too: key K0 is expected to be Sunday and month
        ' 12 December.
        Assert.Equal({"Sunday", "December"}, {Configurazioni.collGiorni("K0").ToString, Configurazioni.FindMonthName(12)})
    End Sub

    <Fact>
    Public Sub AlberoCommesse_IlClicScambiaONeOFFPrimaDelGestore()
        Dim Albero As New MyTreeViewCheck
        Dim Nodo As New MyTreeViewNodeCheck With {.ImageKey = "ON", .SelectedImageKey = "ON"}
        Albero.Nodes.Add(Nodo)
        Dim Letto As New List(Of String)
        ' The handler records both image keys when it runs, so the expected values prove the flip
        ' happens before it: ON becomes OFF on the first click and ON again on the second.
        AddHandler Albero.NodeMouseClick, Sub(S, E) Letto.Add(E.Node.ImageKey & E.Node.SelectedImageKey)
        For Each Volta As Integer In {1, 2}
            ' Invoca calls the protected OnNodeMouseClick directly, so no real mouse input is
            ' needed.
            Invoca(Albero, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(Nodo, MouseButtons.Left, 1, 0, 0))
        Next
        Assert.Equal({"OFFOFF", "ONON"}, Letto)
    End Sub

    <Fact>
    Public Sub Limiti_ColonnaNumericaECasellaNumerica()
        Dim Tabella As New DataTable
        Tabella.Columns.Add("Dipendente_Descrizione", GetType(String))
        Tabella.Columns.Add("Minuti", GetType(Integer))
        Tabella.Columns.Add("Giorni", GetType(Double))
        Tabella.Rows.Add("Rossi Mario", 10, 1)
        Dim Minuti As New MyDataGridNumericColumn With {.DataField = "Minuti"}
        ' Minuti gets an upper limit of 59 and no decimals, Giorni limits of 9999 and -9999 with
        ' two decimals.
        Minuti.Definisci_Limiti(59, 0, 0)
        Dim Giorni As New MyDataGridNumericColumn With {.DataField = "Giorni"}
        Giorni.Definisci_Limiti(9999, -9999, 2)
        Dim Griglia As New MyDataGrid
        Griglia.Columns.Add(New MyDataGridTextColumn With {.DataField = "Dipendente_Descrizione"})
        Griglia.Columns.Add(Minuti)
        Griglia.Columns.Add(Giorni)
        Dim Finestra As New MyForm
        Finestra.Controls.Add(Griglia)
        ' The form is shown and messages pumped so that the binding is set up before any cell is
        ' written.
        Finestra.Show()
        Griglia.SetDataBinding(Tabella, "", True)
        Application.DoEvents()
        ' Each case is field, value written, value expected in the table: 75 minutes exceeds 59
        ' and leaves 10, 45 is kept, 1.234 has three decimals and leaves 1, 0.5 is kept.
        For Each Prova As Object() In {New Object() {"Minuti", 75, 10}, New Object() {"Minuti", 45, 45}, New Object() {"Giorni", 1.234, 1}, New Object() {"Giorni", 0.5, 0.5}}
            ImpostaCella(Griglia, "Rossi Mario", CStr(Prova(0)), Prova(1))
            Assert.Equal(CDbl(Prova(2)), CDbl(Tabella.Rows(0)(CStr(Prova(0)))))
        Next
        Finestra.Close()

        ' Text 1500 is below the lower limit of 2000 set next, so validation raises it to 2000
        ' instead of clearing it.
        Dim Anno As New MyNumericBox With {.Text = "1500"}
        Anno.Definisci_Limiti(9999, 2000)
        Invoca(Anno, "OnValidating", New ComponentModel.CancelEventArgs)
        Dim Tasto As New KeyPressEventArgs("a"c)
        ' A letter key must be marked Handled so it never reaches the numeric box.
        Invoca(Anno, "OnKeyPress", Tasto)
        Assert.Equal("2000", Anno.Text)
        Assert.True(Tasto.Handled)
    End Sub

End Class
