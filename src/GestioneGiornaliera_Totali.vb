Imports Configurazioni
Imports C1.Win.C1TrueDBGrid

''' <summary>
''' Shows two read-only summary grids built from the sheet in dtGestione: one row per employee and
''' one row per job order. Each schedule ID found in the column names gets its own split, and a
''' final split holds the grand totals. Form_Load fills both summary tables and grids in
''' DefinizioneGrid before ConfiguraOggetti lays out the form, because the layout reads the grid and
''' split sizes that DefinizioneGrid creates.
''' </summary>
Public Class GestioneGiornaliera_Totali

    ''' <summary>
    ''' Read by Form_Load without a null check, so it must be assigned through the property before
    ''' the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Used only to check that the configured background image file exists before loading it.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    Private ReadOnly btnAnnulla As New MyButton(1)
    ''' <summary>
    ''' Source sheet that DefinizioneGrid reads once during Load. Assigning it later does not
    ''' rebuild the totals.
    ''' </summary>
    Private _dtGestione As New System.Data.DataTable
    ''' <summary>
    ''' Schedule settings loaded in Form_Load. They supply each schedule's days flag, caption and
    ''' colours to DefinizioneGrid and to both FetchCellStyle handlers.
    ''' </summary>
    Private ReadOnly GestioneOrariConfigurazione As New OrariConfigurazione

    ''' <summary>
    ''' Shows dtTotaliDipendente and is filled from the column lists whose names lack "Totale".
    ''' </summary>
    Private ReadOnly gridTotaliDipendente As New MyDataGrid
    ''' <summary>
    ''' Shows dtTotaliCommessa and is filled from the parallel "Totale" column lists, so neither
    ''' grid shares a column object with the other.
    ''' </summary>
    Private ReadOnly gridTotaliCommessa As New MyDataGrid

    ''' <summary>
    ''' Both tables start empty. DefinizioneGrid adds the columns, fills them, and Form_Disposed
    ''' disposes them.
    ''' </summary>
    Private dtTotaliDipendente As New System.Data.DataTable
    Private dtTotaliCommessa As New System.Data.DataTable

    ''' <summary>
    ''' Shared settings object. It supplies language captions, screen scale factors and options, and
    ''' is also handed to GestioneOrariConfigurazione.
    ''' </summary>
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            ConfigurazioniSoftware = _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property
    ''' <summary>
    ''' Expected to hold Integer values in Dipendente_Codice and Commessa_Codice, description
    ''' columns for both, and value columns named with a Giorni, Ore or Minuti prefix followed by
    ''' "_" and a numeric schedule ID.
    ''' </summary>
    Public Property dtGestione() As System.Data.DataTable
        Get
            dtGestione = _dtGestione
        End Get
        Set(ByVal value As System.Data.DataTable)
            _dtGestione = value
        End Set
    End Property

#Region "Gestione Form"
    ''' <summary>
    ''' Handlers are attached by hand because these grids and the button are created in code rather
    ''' than by the designer.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler gridTotaliDipendente.FetchCellStyle, AddressOf gridTotaliDipendente_FetchCellStyle
        AddHandler gridTotaliCommessa.FetchCellStyle, AddressOf gridTotaliCommessa_FetchCellStyle
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while the grids are built, resized and positioned, and is shown
        ' only once the layout is final.
        Me.Visible = False
        Me.ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Me.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(97) & " (" & Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Versione) & " " & Me.ConfigurazioniSoftware.Constants.Application.Versione & ")"

        ' The schedule configuration must receive the settings before its Load, and it must be
        ' loaded before DefinizioneGrid asks it for schedules by ID.
        Me.GestioneOrariConfigurazione.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        Me.GestioneOrariConfigurazione.Load("", False, False, False, False)

        ' Must run before ConfiguraOggetti. The splits, grid widths and the button position all
        ' depend on the columns and splits created here.
        Me.DefinizioneGrid()

        Me.btnAnnulla.IndiceDescrizione = Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
        Me.Controls.Add(Me.btnAnnulla)

        Me.ConfiguraOggetti()

        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Turns Enter into Tab, so pressing Enter moves focus to the next control instead of acting on
    ''' the current one.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            System.Windows.Forms.SendKeys.Send(vbTab)
        End If
    End Sub

    ''' <summary>
    ''' Only the two summary tables and the background image are disposed here. dtGestione is
    ''' supplied from outside through the property and is left alone.
    ''' </summary>
    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Me.dtTotaliDipendente.Dispose()
        Me.dtTotaliCommessa.Dispose()
        If Not Me.BackgroundImage Is Nothing Then Me.BackgroundImage.Dispose()
    End Sub
#End Region
#Region "Definzione grid"
    ''' <summary>
    ''' Runs after DefinizioneGrid. It styles the splits that already exist, then sizes the form
    ''' around the grids and the button.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With Me.gridTotaliDipendente
            With .Splits(0)
                ' Split 0 holds only the description column.
                .SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
                .CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                .Caption = Me.ConfigurazioniSoftware.DescrizioniInLingua(98)
            End With
            ' Every split caption is made three times its height, so the schedule descriptions
            ' have room above the columns.
            For Each s As C1.Win.C1TrueDBGrid.Split In .Splits
                s.CaptionHeight = s.CaptionHeight * 3
            Next
            ' The last split is the grand-total split added at the end of DefinizioneGrid.
            .Splits(.Splits.Count - 1).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
            ' Adds 20 units, scaled to the screen, to the grid width. The same scale factor is
            ' used for every offset below.
            .Width += CInt(20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With

        With Me.gridTotaliCommessa
            With .Splits(0)
                .SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
                .CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                .Caption = Me.ConfigurazioniSoftware.DescrizioniInLingua(322)
            End With
            For Each s As C1.Win.C1TrueDBGrid.Split In .Splits
                s.CaptionHeight = s.CaptionHeight * 3
            Next
            .Splits(.Splits.Count - 1).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
            .Width += CInt(20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With

        ' The button sits 10 scaled units under the job-order grid.
        Me.btnAnnulla.Top = Me.gridTotaliCommessa.Top + Me.gridTotaliCommessa.Height + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        ' The button is right-aligned with the employee grid's right edge.
        Me.btnAnnulla.Left = Me.gridTotaliDipendente.Left + Me.gridTotaliDipendente.Width - Me.btnAnnulla.Width
        ' The form's width and height come from the button's far corner plus a margin, so the
        ' button sets the form size.
        Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + 20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 45 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        ' The image is loaded only when a path is configured and the file exists. Otherwise the
        ' default background stays.
        If Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 AndAlso Me.FunzioniFiles.File.TestaEsistenza(Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then
            Me.BackgroundImage = System.Drawing.Image.FromFile(Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo)
        End If
        Me.CenterToScreen()
    End Sub
    ''' <summary>
    ''' Builds the columns of both summary tables and grids from the schedule IDs in dtGestione's
    ''' column names. It then sums every source row into one employee row and one job-order row,
    ''' carries minutes into hours, and finally binds both grids.
    ''' </summary>
    Private Sub DefinizioneGrid()
        ' Key and description columns come first, ahead of the per-schedule groups and the "@"
        ' totals added later.
        With Me.dtTotaliDipendente.Columns
            .Add("Dipendente_Codice", GetType(Double))
            .Add("Dipendente_Descrizione", GetType(String))
        End With
        With Me.dtTotaliCommessa.Columns
            .Add("Commessa_Codice", GetType(Integer))
            .Add("Commessa_Descrizione", GetType(String))
        End With

        ' Counts the splits added so far. Split 0 is the description; after the loop it equals the
        ' number of distinct schedules, and after the totals split it is one more.
        Dim indiceLayer As Integer = 0
        ' The lists without "Totale" feed the employee grid and the "Totale" lists feed the
        ' job-order grid. They are kept by kind, so each grid adds all days columns first, then
        ' hours, then minutes.
        Dim lstOreColumn As New List(Of MyDataGridNumericColumn)
        Dim lstMinutiColumn As New List(Of MyDataGridNumericColumn)
        Dim lstOreTotaleColumn As New List(Of MyDataGridNumericColumn)
        Dim lstMinutiTotaleColumn As New List(Of MyDataGridNumericColumn)

        Dim lstGiorniColumn As New List(Of MyDataGridNumericColumn)
        Dim lstGiorniTotaleColumn As New List(Of MyDataGridNumericColumn)

        ' Holds distinct schedule IDs in the order their first column appears. It is reused later
        ' to carry minutes into hours for each schedule.
        Dim lstIDOrario As New List(Of Integer)
        For Each Column As System.Data.DataColumn In Me.dtGestione.Columns
            ' InStrRev gives the 1-based position of the last "_", which is the 0-based start of
            ' the suffix. For "Ore_12" it returns 4, and Substring(4) is "12". With no "_" it
            ' returns 0 and the whole name is kept. "Dipendente_Codice" gives "Codice", which
            ' fails IsNumeric and is skipped.
            Dim IDOrario As String = Column.ColumnName.Substring(InStrRev(Column.ColumnName, "_"))
            ' Giorni_5, Ore_5 and Minuti_5 all give ID 5. Only the first of them creates columns
            ' and a split; the others pass this test as duplicates.
            If IsNumeric(IDOrario) AndAlso lstIDOrario.Contains(Integer.Parse(IDOrario)) = False Then
                lstIDOrario.Add(Integer.Parse(IDOrario))
                Dim orarioConfigurazione As OrarioConfigurazioneClass = Me.GestioneOrariConfigurazione.GetOrarioConfigura_ByID(CInt(IDOrario))

                ' All three value columns are created for every schedule, whether or not the grid
                ' shows them, because the summing loop writes every matching source column by
                ' name.
                With Me.dtTotaliDipendente.Columns
                    .Add("Giorni_" & IDOrario, GetType(Double))
                    .Add("Ore_" & IDOrario, GetType(Integer))
                    .Add("Minuti_" & IDOrario, GetType(Integer))
                End With
                With Me.dtTotaliCommessa.Columns
                    .Add("Giorni_" & IDOrario, GetType(Double))
                    .Add("Ore_" & IDOrario, GetType(Integer))
                    .Add("Minuti_" & IDOrario, GetType(Integer))
                End With

                ' This column is bound to the Giorni field. A schedule with a days definition
                ' shows only days; a schedule without one shows hours and minutes.
                Dim GiorniColonna As New MyDataGridNumericColumn
                With GiorniColonna
                    If orarioConfigurazione.HasGiorniDefinition Then
                        .IndiceDescrizione = 724
                        .DataField = "Giorni_" & IDOrario
                        ' indiceLayer + 1 is the split this schedule gets once indiceLayer is
                        ' incremented below. With IDs 3 and 5, schedule 3 goes to split 1 and
                        ' schedule 5 to split 2.
                        .Split = indiceLayer + 1
                    Else
                        .Visibile = False
                    End If
                End With
                lstGiorniColumn.Add(GiorniColonna)

                ' A twin column with the same binding and split for the job-order grid. When the
                ' first column is hidden, this twin is hidden too.
                Dim GiorniTotaleColonnaOrario As New MyDataGridNumericColumn
                With GiorniTotaleColonnaOrario
                    If GiorniColonna.Visibile Then
                        .IndiceDescrizione = GiorniColonna.IndiceDescrizione
                        .DataField = GiorniColonna.DataField
                        .Split = GiorniColonna.Split
                    Else
                        .Visibile = GiorniColonna.Visibile
                    End If
                End With
                lstGiorniTotaleColumn.Add(GiorniTotaleColonnaOrario)

                ' This column is bound to the Ore field and is shown only for schedules without a
                ' days definition.
                Dim OreColonna As New MyDataGridNumericColumn
                With OreColonna
                    If orarioConfigurazione.HasGiorniDefinition = False Then
                        .IndiceDescrizione = 701
                        .DataField = "Ore_" & IDOrario
                        .Split = indiceLayer + 1
                    Else
                        .Visibile = False
                    End If
                End With
                lstOreColumn.Add(OreColonna)

                Dim OreTotaleColonnaOrario As New MyDataGridNumericColumn
                With OreTotaleColonnaOrario
                    If OreColonna.Visibile Then
                        .IndiceDescrizione = OreColonna.IndiceDescrizione
                        .DataField = OreColonna.DataField
                        .Split = OreColonna.Split
                    Else
                        .Visibile = OreColonna.Visibile
                    End If
                End With
                lstOreTotaleColumn.Add(OreTotaleColonnaOrario)

                ' This column is bound to the Minuti field and follows the same visibility rule as
                ' the hours column above.
                Dim MinutiColonna As New MyDataGridNumericColumn
                With MinutiColonna
                    If orarioConfigurazione.HasGiorniDefinition = False Then
                        .IndiceDescrizione = 702
                        .DataField = "Minuti_" & IDOrario
                        .Split = indiceLayer + 1
                    Else
                        .Visibile = False
                    End If
                End With
                lstMinutiColumn.Add(MinutiColonna)

                Dim MinutiTotaleColonnaOrario As New MyDataGridNumericColumn
                With MinutiTotaleColonnaOrario
                    If MinutiColonna.Visibile Then
                        .IndiceDescrizione = MinutiColonna.IndiceDescrizione
                        .DataField = MinutiColonna.DataField
                        .Split = MinutiColonna.Split
                    Else
                        .Visibile = MinutiColonna.Visibile
                    End If
                End With
                lstMinutiTotaleColumn.Add(MinutiTotaleColonnaOrario)

                indiceLayer += 1
                ' The new split is inserted at the new indiceLayer in both grids, so split numbers
                ' stay the same in both and match the .Split values set above.
                Me.gridTotaliDipendente.InsertHorizontalSplit(indiceLayer)
                Me.gridTotaliDipendente.Splits(indiceLayer).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                Me.gridTotaliDipendente.Splits(indiceLayer).Caption = orarioConfigurazione.Descrizione


                Me.gridTotaliCommessa.InsertHorizontalSplit(indiceLayer)
                Me.gridTotaliCommessa.Splits(indiceLayer).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                Me.gridTotaliCommessa.Splits(indiceLayer).Caption = orarioConfigurazione.Descrizione
            End If
        Next

        ' The "@" totals are added after all schedule columns. Their names do not start with
        ' Giorni, Ore or Minuti, so the summing loop never treats them as schedule columns, and
        ' the colour handlers leave them unstyled.
        With Me.dtTotaliDipendente.Columns
            .Add("@GiorniTotale", GetType(Double))
            .Add("@OreTotale", GetType(Integer))
            .Add("@MinutiTotale", GetType(Integer))
        End With
        With Me.dtTotaliCommessa.Columns
            .Add("@GiorniTotale", GetType(Double))
            .Add("@OreTotale", GetType(Integer))
            .Add("@MinutiTotale", GetType(Integer))
        End With


        ' The totals split always shows days, hours and minutes, whatever the schedules' days
        ' flags. Each total gets a separate column object for each grid.
        Dim GiorniTotaleColonna As New MyDataGridNumericColumn
        With GiorniTotaleColonna
            .IndiceDescrizione = 724
            .DataField = "@GiorniTotale"
            .Split = indiceLayer + 1
        End With
        lstGiorniColumn.Add(GiorniTotaleColonna)

        Dim GiorniTotaleTotaleColonna As New MyDataGridNumericColumn
        With GiorniTotaleTotaleColonna
            .IndiceDescrizione = 724
            .DataField = "@GiorniTotale"
            .Split = indiceLayer + 1
        End With
        lstGiorniTotaleColumn.Add(GiorniTotaleTotaleColonna)

        Dim OreTotaleColonna As New MyDataGridNumericColumn
        With OreTotaleColonna
            .IndiceDescrizione = 701
            .DataField = "@OreTotale"
            .Split = indiceLayer + 1
        End With
        lstOreColumn.Add(OreTotaleColonna)
        Dim OreTotaleTotaleColonna As New MyDataGridNumericColumn
        With OreTotaleTotaleColonna
            .IndiceDescrizione = 701
            .DataField = "@OreTotale"
            .Split = indiceLayer + 1
        End With
        lstOreTotaleColumn.Add(OreTotaleTotaleColonna)

        Dim MinutiTotaleColonna As New MyDataGridNumericColumn
        With MinutiTotaleColonna
            .IndiceDescrizione = 702
            .DataField = "@MinutiTotale"
            .Split = indiceLayer + 1
        End With
        lstMinutiColumn.Add(MinutiTotaleColonna)
        Dim MinutiTotaleTotaleColonna As New MyDataGridNumericColumn
        With MinutiTotaleTotaleColonna
            .IndiceDescrizione = 702
            .DataField = "@MinutiTotale"
            .Split = indiceLayer + 1
        End With
        lstMinutiTotaleColumn.Add(MinutiTotaleTotaleColonna)

        ' This last split holds the grand totals. With two schedules it is split 3.
        indiceLayer += 1
        Me.gridTotaliDipendente.InsertHorizontalSplit(indiceLayer)
        Me.gridTotaliDipendente.Splits(indiceLayer).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
        Me.gridTotaliDipendente.Splits(indiceLayer).Caption = Me.ConfigurazioniSoftware.DescrizioniInLingua(303)

        Me.gridTotaliCommessa.InsertHorizontalSplit(indiceLayer)
        Me.gridTotaliCommessa.Splits(indiceLayer).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
        Me.gridTotaliCommessa.Splits(indiceLayer).Caption = Me.ConfigurazioniSoftware.DescrizioniInLingua(303)


        ' These views stay on the live tables. Rows added in the loop are found by later filters,
        ' so each employee or job order gets exactly one summary row.
        Dim rowsTotaleDipendente As New System.Data.DataView(Me.dtTotaliDipendente, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        Dim rowsTotaleCommessa As New System.Data.DataView(Me.dtTotaliCommessa, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        For Each dr As DataRow In Me.dtGestione.Rows
            ' DirectCast requires the cell to hold a boxed Integer; any other type or DBNull
            ' throws. The code is then widened to Double to match the Dipendente_Codice column.
            Dim Dipendente_Codice As Double = DirectCast(dr("Dipendente_Codice"), Integer)
            Dim Commessa_Codice As Integer = DirectCast(dr("Commessa_Codice"), Integer)

            ' The filter is rebuilt for every source row. The view then holds the matching summary
            ' row, or nothing the first time that code appears.
            rowsTotaleDipendente.RowFilter = "Dipendente_Codice = " & Dipendente_Codice
            rowsTotaleCommessa.RowFilter = "Commessa_Codice = " & Commessa_Codice

            Dim drTotale As DataRow
            ' The first row for a code creates the summary row and takes its description. Later
            ' rows with the same code reuse that row, so their descriptions are not read.
            If rowsTotaleDipendente.Count = 0 Then
                drTotale = Me.dtTotaliDipendente.Rows.Add()
                drTotale("Dipendente_Codice") = Dipendente_Codice
                drTotale("Dipendente_Descrizione") = dr("Dipendente_Descrizione").ToString
            Else
                drTotale = rowsTotaleDipendente(0).Row
            End If

            Dim drTotaleCommessa As DataRow
            If rowsTotaleCommessa.Count = 0 Then
                drTotaleCommessa = Me.dtTotaliCommessa.Rows.Add()
                drTotaleCommessa("Commessa_Codice") = Commessa_Codice
                drTotaleCommessa("Commessa_Descrizione") = dr("Commessa_Descrizione").ToString
            Else
                drTotaleCommessa = rowsTotaleCommessa(0).Row
            End If

            ' The prefix test ignores case. Any matching source column needs a same-named column
            ' in the summary tables, and those exist only for names with a numeric suffix.
            For Each column As System.Data.DataColumn In Me.dtGestione.Columns
                If column.ColumnName.ToLower.StartsWith("giorni") OrElse column.ColumnName.ToLower.StartsWith("ore") OrElse column.ColumnName.ToLower.StartsWith("minuti") Then
                    ' Empty source cells are skipped, so a summary cell stays DBNull until a real
                    ' value arrives.
                    If dr(column.ColumnName) IsNot System.DBNull.Value Then
                        With drTotale
                            ' DBNull is replaced by 0 before adding, because CDbl cannot convert
                            ' DBNull.
                            If .Item(column.ColumnName) Is System.DBNull.Value Then .Item(column.ColumnName) = 0
                            ' Every value is summed as Double and stored back into the column's
                            ' own type. Days stay fractional; hours and minutes columns are
                            ' Integer.
                            .Item(column.ColumnName) = CDbl(.Item(column.ColumnName)) + CDbl(dr(column.ColumnName))
                            ' Each value also goes into the matching grand total. For example,
                            ' Ore_3 = 4 and Ore_5 = 2 on the same employee give @OreTotale 6.
                            If column.ColumnName.ToLower.StartsWith("giorni") Then
                                If .Item("@GiorniTotale") Is System.DBNull.Value Then .Item("@GiorniTotale") = 0
                                .Item("@GiorniTotale") = DirectCast(.Item("@GiorniTotale"), Double) + CDbl(dr(column.ColumnName))

                            ElseIf column.ColumnName.ToLower.StartsWith("ore") Then
                                If .Item("@OreTotale") Is System.DBNull.Value Then .Item("@OreTotale") = 0
                                .Item("@OreTotale") = DirectCast(.Item("@OreTotale"), Integer) + CInt(dr(column.ColumnName))

                            ElseIf column.ColumnName.ToLower.StartsWith("minuti") Then
                                If .Item("@MinutiTotale") Is System.DBNull.Value Then .Item("@MinutiTotale") = 0
                                .Item("@MinutiTotale") = DirectCast(.Item("@MinutiTotale"), Integer) + CInt(dr(column.ColumnName))
                            End If
                        End With

                        ' The job-order row gets the same sums, so a source row counts once for
                        ' its employee and once for its job order.
                        With drTotaleCommessa
                            If .Item(column.ColumnName) Is System.DBNull.Value Then .Item(column.ColumnName) = 0
                            .Item(column.ColumnName) = CDbl(.Item(column.ColumnName)) + CDbl(dr(column.ColumnName))

                            If column.ColumnName.ToLower.StartsWith("giorni") Then
                                If .Item("@GiorniTotale") Is System.DBNull.Value Then .Item("@GiorniTotale") = 0
                                .Item("@GiorniTotale") = DirectCast(.Item("@GiorniTotale"), Double) + CDbl(dr(column.ColumnName))

                            ElseIf column.ColumnName.ToLower.StartsWith("ore") Then
                                If .Item("@OreTotale") Is System.DBNull.Value Then .Item("@OreTotale") = 0
                                .Item("@OreTotale") = DirectCast(.Item("@OreTotale"), Integer) + CInt(dr(column.ColumnName))

                            ElseIf column.ColumnName.ToLower.StartsWith("minuti") Then
                                If .Item("@MinutiTotale") Is System.DBNull.Value Then .Item("@MinutiTotale") = 0
                                .Item("@MinutiTotale") = DirectCast(.Item("@MinutiTotale"), Integer) + CInt(dr(column.ColumnName))
                            End If
                        End With
                    End If
                End If
            Next
        Next

        ' The carry runs only after all source rows are summed, so minutes are converted from full
        ' totals rather than from single rows.
        For Each dr As DataRow In Me.dtTotaliDipendente.Rows
            If dr("@MinutiTotale") IsNot System.DBNull.Value Then
                If dr("@OreTotale") Is System.DBNull.Value Then dr("@OreTotale") = 0
                ' Integer / Integer gives a Double, and Decimal.Truncate drops the fraction. For
                ' 135 minutes: 135 / 60 = 2.25, so 2 hours are added.
                dr("@OreTotale") = DirectCast(dr("@OreTotale"), Integer) + Decimal.Truncate(DirectCast(dr("@MinutiTotale"), Integer) / 60)
                ' The remainder stays as minutes: 135 - 2 * 60 = 15. The grand total is carried
                ' from its own raw sum, so schedules with 50 and 40 minutes keep those values,
                ' while the totals show 1 hour 30.
                dr("@MinutiTotale") = DirectCast(dr("@MinutiTotale"), Integer) - (Decimal.Truncate(DirectCast(dr("@MinutiTotale"), Integer) / 60) * 60)
            End If
            ' Each schedule's minutes are carried into that schedule's hours the same way. For
            ' days-only schedules the minutes cell stays DBNull and is skipped.
            For Each IDOrario As Integer In lstIDOrario
                If dr("Minuti_" & IDOrario.ToString.Trim) IsNot System.DBNull.Value Then
                    If dr("Ore_" & IDOrario.ToString.Trim) Is System.DBNull.Value Then dr("Ore_" & IDOrario.ToString.Trim) = 0
                    dr("Ore_" & IDOrario.ToString.Trim) = DirectCast(dr("Ore_" & IDOrario.ToString.Trim), Integer) + Decimal.Truncate(DirectCast(dr("Minuti_" & IDOrario.ToString.Trim), Integer) / 60)
                    dr("Minuti_" & IDOrario.ToString.Trim) = DirectCast(dr("Minuti_" & IDOrario.ToString.Trim), Integer) - (Decimal.Truncate(DirectCast(dr("Minuti_" & IDOrario.ToString.Trim), Integer) / 60) * 60)
                End If
            Next
        Next
        ' The same carry as for employees, applied to the job-order totals.
        For Each dr As DataRow In Me.dtTotaliCommessa.Rows
            If dr("@MinutiTotale") IsNot System.DBNull.Value Then
                If dr("@OreTotale") Is System.DBNull.Value Then dr("@OreTotale") = 0
                dr("@OreTotale") = DirectCast(dr("@OreTotale"), Integer) + Decimal.Truncate(DirectCast(dr("@MinutiTotale"), Integer) / 60)
                dr("@MinutiTotale") = DirectCast(dr("@MinutiTotale"), Integer) - (Decimal.Truncate(DirectCast(dr("@MinutiTotale"), Integer) / 60) * 60)
            End If
            For Each IDOrario As Integer In lstIDOrario
                If dr("Minuti_" & IDOrario.ToString.Trim) IsNot System.DBNull.Value Then
                    If dr("Ore_" & IDOrario.ToString.Trim) Is System.DBNull.Value Then dr("Ore_" & IDOrario.ToString.Trim) = 0
                    dr("Ore_" & IDOrario.ToString.Trim) = DirectCast(dr("Ore_" & IDOrario.ToString.Trim), Integer) + Decimal.Truncate(DirectCast(dr("Minuti_" & IDOrario.ToString.Trim), Integer) / 60)
                    dr("Minuti_" & IDOrario.ToString.Trim) = DirectCast(dr("Minuti_" & IDOrario.ToString.Trim), Integer) - (Decimal.Truncate(DirectCast(dr("Minuti_" & IDOrario.ToString.Trim), Integer) / 60) * 60)
                End If
            Next
        Next

        ' A locked text column in split 0 names each row, and its width is scaled to the screen.
        Dim Descrizione_Dipendente_Column As New MyDataGridTextColumn
        Descrizione_Dipendente_Column.DataField = "Dipendente_Descrizione"
        Descrizione_Dipendente_Column.Width = 200 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Descrizione_Dipendente_Column.Locked = True
        With Me.gridTotaliDipendente
            .AllowAddNew = False
            .AllowColMove = False
            .AllowColSelect = False
            .MaxRow = 25
            .Splits(0).MarqueeStyle = MarqueeEnum.HighlightRow
            ' The job-order grid below copies this column value and takes the next row value.
            .PosizioneRiga = 1
            .PosizioneColonna = 1

            .Columns.Add(Descrizione_Dipendente_Column)
            ' Each column is added to the grid and then turned on for FetchStyle in its own split,
            ' so the FetchCellStyle handler is called for its cells. The split's horizontal
            ' scrollbar is hidden as well.
            For Each Colonna As MyDataGridNumericColumn In lstGiorniColumn
                .Columns.Add(Colonna)
                .Splits(Colonna.Split).DisplayColumns(Colonna).FetchStyle = True
                .Splits(Colonna.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
            For Each Colonna As MyDataGridNumericColumn In lstOreColumn
                .Columns.Add(Colonna)
                .Splits(Colonna.Split).DisplayColumns(Colonna).FetchStyle = True
                .Splits(Colonna.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
            For Each Colonna As MyDataGridNumericColumn In lstMinutiColumn
                .Columns.Add(Colonna)
                .Splits(Colonna.Split).DisplayColumns(Colonna).FetchStyle = True
                .Splits(Colonna.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
        End With
        Me.Controls.Add(Me.gridTotaliDipendente)

        Dim Descrizione_Commessa_Column As New MyDataGridTextColumn
        Descrizione_Commessa_Column.DataField = "Commessa_Descrizione"
        Descrizione_Commessa_Column.Width = 200 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Descrizione_Commessa_Column.Locked = True
        With Me.gridTotaliCommessa
            .AllowAddNew = False
            .AllowColMove = False
            .AllowColSelect = False
            .MaxRow = 7
            .Splits(0).MarqueeStyle = MarqueeEnum.HighlightRow
            .PosizioneRiga = Me.gridTotaliDipendente.PosizioneRiga + 1
            .PosizioneColonna = Me.gridTotaliDipendente.PosizioneColonna

            .Columns.Add(Descrizione_Commessa_Column)
            ' The same setup for the job-order grid, using the twin columns built alongside the
            ' employee ones.
            For Each Colonna As MyDataGridNumericColumn In lstGiorniTotaleColumn
                .Columns.Add(Colonna)
                .Splits(Colonna.Split).DisplayColumns(Colonna).FetchStyle = True
                .Splits(Colonna.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
            For Each Colonna As MyDataGridNumericColumn In lstOreTotaleColumn
                .Columns.Add(Colonna)
                .Splits(Colonna.Split).DisplayColumns(Colonna).FetchStyle = True
                .Splits(Colonna.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
            For Each Colonna As MyDataGridNumericColumn In lstMinutiTotaleColumn
                .Columns.Add(Colonna)
                .Splits(Colonna.Split).DisplayColumns(Colonna).FetchStyle = True
                .Splits(Colonna.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
        End With
        Me.Controls.Add(Me.gridTotaliCommessa)

        ' Numeric column width narrows as splits increase so the grid stays on screen. Seven
        ' schedules give indiceLayer 8, which is over 5 but not over 8, so the width is 40.
        Dim widthDefine As Integer = 60
        If indiceLayer > 10 Then
            widthDefine = 20
        ElseIf indiceLayer > 8 Then
            widthDefine = 35
        ElseIf indiceLayer > 5 Then
            widthDefine = 40
        End If
        ' Only numeric columns are resized. The description column keeps its width of 200 scaled
        ' units.
        For Each mColumn As C1.Win.C1TrueDBGrid.C1DataColumn In Me.gridTotaliDipendente.Columns
            If TypeOf (mColumn) Is MyDataGridNumericColumn Then DirectCast(mColumn, MyDataGridNumericColumn).Width = widthDefine
        Next
        For Each mColumn As C1.Win.C1TrueDBGrid.C1DataColumn In Me.gridTotaliCommessa.Columns
            If TypeOf (mColumn) Is MyDataGridNumericColumn Then DirectCast(mColumn, MyDataGridNumericColumn).Width = widthDefine
        Next

        ' Binding happens last, after the columns exist and every total and carry is computed.
        Me.gridTotaliDipendente.SetDataBinding(Me.dtTotaliDipendente, String.Empty, True)
        Me.gridTotaliCommessa.SetDataBinding(Me.dtTotaliCommessa, String.Empty, True)
    End Sub
#End Region

    ''' <summary>
    ''' Colours a schedule cell with that schedule's configured text and background colours when its
    ''' value is greater than zero. "@" total fields fail the prefix test and keep the default
    ''' style.
    ''' </summary>
    Private Sub gridTotaliDipendente_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs)
        Dim colField As String = Me.gridTotaliDipendente.Columns(e.Col).DataField
        If colField.ToUpper.StartsWith("ORE") OrElse colField.ToUpper.StartsWith("GIORNI") OrElse colField.ToUpper.StartsWith("MINUTI") Then
            ' The schedule ID is taken from the field suffix in the same way as in DefinizioneGrid
            ' and used to read OrariConfigura_List.
            Dim orarioConfigura As OrarioConfigurazioneClass = Me.GestioneOrariConfigurazione.OrariConfigura_List(Integer.Parse(colField.Substring(InStrRev(colField, "_"))))

            With e.CellStyle
                ' Empty, DBNull and zero cells are not recoloured. A schedule whose minutes carry
                ' to exactly 0 shows that minutes cell uncoloured.
                If Me.gridTotaliDipendente(e.Row, e.Col) IsNot DBNull.Value AndAlso Me.gridTotaliDipendente(e.Row, e.Col).ToString.Length > 0 AndAlso CDbl(Me.gridTotaliDipendente(e.Row, e.Col)) > 0 Then
                    ' ColoreTesto and ColoreSfondo are text parsed as Int32 and read by
                    ' Color.FromArgb as packed ARGB values. Text that does not parse throws while
                    ' painting.
                    .ForeColor = Color.FromArgb(Integer.Parse(orarioConfigura.ColoreTesto))
                    .BackColor = Color.FromArgb(Integer.Parse(orarioConfigura.ColoreSfondo))
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' The same colouring rule as the employee grid, read from the job-order grid's own cells.
    ''' </summary>
    Private Sub gridTotaliCommessa_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs)
        Dim colField As String = Me.gridTotaliCommessa.Columns(e.Col).DataField
        If colField.ToUpper.StartsWith("ORE") OrElse colField.ToUpper.StartsWith("GIORNI") OrElse colField.ToUpper.StartsWith("MINUTI") Then
            Dim orarioConfigura As OrarioConfigurazioneClass = Me.GestioneOrariConfigurazione.OrariConfigura_List(Integer.Parse(colField.Substring(InStrRev(colField, "_"))))

            With e.CellStyle
                If Me.gridTotaliCommessa(e.Row, e.Col) IsNot DBNull.Value AndAlso Me.gridTotaliCommessa(e.Row, e.Col).ToString.Length > 0 AndAlso CDbl(Me.gridTotaliCommessa(e.Row, e.Col)) > 0 Then
                    .ForeColor = Color.FromArgb(Integer.Parse(orarioConfigura.ColoreTesto))
                    .BackColor = Color.FromArgb(Integer.Parse(orarioConfigura.ColoreSfondo))
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Closing the form raises Disposed, which disposes the two summary tables.
    ''' </summary>
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
End Class
