''' <summary>
''' The monthly print. The caller sets ConfigurazioniSoftware, ReportName, Mese, Anno and
''' TipoDiStampa, then shows it: on Load the month's rows are computed and either shown in a print
''' preview inside the window (VIDEO) or printed on the default printer, after which the window
''' closes (PRINTER). The pages are landscape; rows that don't fit go on further pages.
''' </summary>
Public Class ReportConfig_New
    Inherits Form

    Public Enum valTipoDiStampa
        VIDEO
        PRINTER
    End Enum

    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ''' <summary>
    ''' "ORARIO MENSILE": a row per employee and hour type; "ORARIO MENSILE COMMESSA": a row per
    ''' job and employee.
    ''' </summary>
    Public Property ReportName As String
    Public Property Mese As Integer
    Public Property Anno As Integer
    Public Property TipoDiStampa As valTipoDiStampa

    ''' <summary>
    ''' The computed rows: two description columns, a column per day of the month named by its
    ''' number ("1".."31", the cell empty when there is nothing that day) and "Totale".
    ''' </summary>
    Private Righe As DataTable
    ''' <summary>
    ''' The first row not yet printed, reset at each start of printing.
    ''' </summary>
    Private RigaCorrente As Integer
    Private WithEvents Documento As Printing.PrintDocument
    Private ReadOnly Anteprima As New PrintPreviewControl

    Private Sub ReportConfig_New_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Righe = CalcolaRighe()
        Me.Text = Titolo()
        Documento = New Printing.PrintDocument
        With Documento
            .DocumentName = Me.Text
            .DefaultPageSettings.Margins = New Printing.Margins(40, 40, 40, 40)
            ' Landscape as a sheet given turned, not with Landscape: under mono the preview ignores
            ' Landscape and the print filters turn every page after the first.
            With .DefaultPageSettings.PaperSize
                Documento.DefaultPageSettings.PaperSize = New Printing.PaperSize(.PaperName, .Height, .Width)
            End With
        End With

        If TipoDiStampa = valTipoDiStampa.PRINTER Then
            Documento.Print()
            ' A result ends the modal window; Close is refused while the dialog that opened it is the active form.
            Me.DialogResult = DialogResult.OK
            Exit Sub
        End If

        ' PageUp and PageDown move between the pages of the preview.
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Size = New Size(CInt(1000 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo), CInt(720 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))
        With Anteprima
            .Dock = DockStyle.Fill
            .Document = Documento
        End With
        Me.Controls.Add(Anteprima)
    End Sub

    Private Sub ReportConfig_New_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.PageDown Then
            Anteprima.StartPage += 1
        ElseIf e.KeyCode = Keys.PageUp AndAlso Anteprima.StartPage > 0 Then
            Anteprima.StartPage -= 1
        End If
    End Sub

    Private Sub ReportConfig_New_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        Documento.Dispose()
    End Sub

    Private Function Titolo() As String
        Return ConfigurazioniSoftware.DescrizioniInLingua(721) & " " & ConfigurazioniSoftware.FindMonthName(Mese) & " " & Anno.ToString
    End Function

    ''' <summary>
    ''' Reads the month's entries and builds the rows in the order of the lists: employees by
    ''' surname and name, hour types and jobs as stored. Entries with no job (Commessa 0) match no
    ''' listed job, so they have no row in the per-job report.
    ''' </summary>
    Private Function CalcolaRighe() As DataTable
        Dim GiorniMese As Integer = Date.DaysInMonth(Anno, Mese)
        Dim Tabella As New DataTable("Righe")
        Dim Elenco As List(Of Configurazioni.OraClass)
        Dim Dipendenti As List(Of Configurazioni.DipendenteClass)

        Tabella.Columns.Add("Descrizione1", GetType(String))
        Tabella.Columns.Add("Descrizione2", GetType(String))
        For Giorno As Integer = 1 To GiorniMese
            Tabella.Columns.Add(Giorno.ToString, GetType(String))
        Next
        Tabella.Columns.Add("Totale", GetType(String))

        With New Configurazioni.Ore
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            Elenco = .Load(New Date(Anno, Mese, 1), New Date(Anno, Mese, GiorniMese), True, 0, 0)
        End With
        With New Configurazioni.Dipendenti
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            Dipendenti = .Load("Cognome, Nome")
        End With

        If ReportName = "ORARIO MENSILE COMMESSA" Then
            Dim Commesse As List(Of Configurazioni.CommessaClass)
            With New Configurazioni.Commesse
                .ConfigurazioniSoftware = ConfigurazioniSoftware
                Commesse = .Load("", False, False, Date.MinValue, False)
            End With
            For Each Commessa As Configurazioni.CommessaClass In Commesse
                For Each Dipendente As Configurazioni.DipendenteClass In Dipendenti
                    AggiungiRiga(Tabella, Commessa.Descrizione, Dipendente.NomeCompleto, False,
                                 Elenco.FindAll(Function(O) O.Commessa = Commessa.Codice AndAlso O.Dipendente = Dipendente.Codice))
                Next
            Next
        Else
            Dim Orari As List(Of Configurazioni.OrarioConfigurazioneClass)
            With New Configurazioni.OrariConfigurazione
                .ConfigurazioniSoftware = ConfigurazioniSoftware
                Orari = .Load("", False, False, False, False)
            End With
            For Each Dipendente As Configurazioni.DipendenteClass In Dipendenti
                For Each Orario As Configurazioni.OrarioConfigurazioneClass In Orari
                    AggiungiRiga(Tabella, Dipendente.NomeCompleto, Orario.Descrizione, Orario.HasGiorniDefinition,
                                 Elenco.FindAll(Function(O) O.Dipendente = Dipendente.Codice AndAlso O.CodiceOrario = Orario.Codice))
                Next
            Next
        End If
        Return Tabella
    End Function

    ''' <summary>
    ''' Adds a row for the entries, if any: per day and in total, the days (InGiorni) or the hours
    ''' and minutes with the minutes folded into hours (7:45 + 0:30 = 8:15).
    ''' </summary>
    Private Sub AggiungiRiga(ByVal Tabella As DataTable, ByVal Descrizione1 As String, ByVal Descrizione2 As String, ByVal InGiorni As Boolean, ByVal Voci As List(Of Configurazioni.OraClass))
        If Voci.Count = 0 Then Exit Sub
        Dim Riga As DataRow = Tabella.NewRow
        Dim Giorni(31) As Double
        Dim Minuti(31) As Integer

        For Each Voce As Configurazioni.OraClass In Voci
            Giorni(Voce.Giorno) += Voce.Giorni
            Minuti(Voce.Giorno) += Voce.Ore * 60 + Voce.Minuti
            Giorni(0) += Voce.Giorni
            Minuti(0) += Voce.Ore * 60 + Voce.Minuti
        Next

        Riga("Descrizione1") = Descrizione1
        Riga("Descrizione2") = Descrizione2
        For Each Voce As Configurazioni.OraClass In Voci
            Riga(Voce.Giorno.ToString) = Valore(InGiorni, Giorni(Voce.Giorno), Minuti(Voce.Giorno))
        Next
        Riga("Totale") = Valore(InGiorni, Giorni(0), Minuti(0))
        Tabella.Rows.Add(Riga)
    End Sub

    Private Shared Function Valore(ByVal InGiorni As Boolean, ByVal Giorni As Double, ByVal Minuti As Integer) As String
        If InGiorni Then Return Giorni.ToString("0.##")
        Return (Minuti \ 60).ToString & ":" & (Minuti Mod 60).ToString("00")
    End Function

    Private Sub Documento_BeginPrint(ByVal sender As Object, ByVal e As Printing.PrintEventArgs) Handles Documento.BeginPrint
        RigaCorrente = 0
    End Sub

    ''' <summary>
    ''' A page is drawn on an image at 200 dpi and the image on the sheet, the same for the
    ''' preview and the printer (mono's printer graphics misplace text drawn on them directly).
    ''' </summary>
    Private Sub Documento_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs) Handles Documento.PrintPage
        Dim Area As Rectangle = e.MarginBounds
        Using Immagine As New Bitmap(Area.Width * 2, Area.Height * 2)
            Immagine.SetResolution(200, 200)
            Using G As Graphics = Graphics.FromImage(Immagine)
                G.Clear(Color.White)
                G.ScaleTransform(2, 2)
                DisegnaPagina(G, Area.Width, Area.Height)
            End Using
            e.Graphics.DrawImage(Immagine, Area)
        End Using
        e.HasMorePages = RigaCorrente < Righe.Rows.Count
    End Sub

    ''' <summary>
    ''' The title, the column headings, then as many rows as fit, in hundredths of an inch. The
    ''' description columns take 12% of the width each, the total column two day columns, the
    ''' days the rest.
    ''' </summary>
    Private Sub DisegnaPagina(ByVal G As Graphics, ByVal Larghezza As Single, ByVal Altezza As Single)
        Dim Giorni As Integer = Righe.Columns.Count - 3
        Dim LarghezzaGiorno As Single = Larghezza * 0.76F / (Giorni + 2)
        Dim Larghezze As New List(Of Single)({Larghezza * 0.12F, Larghezza * 0.12F})
        Dim Intestazioni As New List(Of String)
        Dim Y As Single = 0

        ' Sizes in World units (hundredths of an inch) so that the scale of the image applies.
        Using Carattere As New Font("Arial", 6.5F * 100 / 72.0F, GraphicsUnit.World), CarattereTitolo As New Font("Arial", 12 * 100 / 72.0F, FontStyle.Bold, GraphicsUnit.World), Formato As New StringFormat
            Dim AltezzaRiga As Single = Carattere.Size * 1.6F
            Formato.LineAlignment = StringAlignment.Center
            Formato.FormatFlags = StringFormatFlags.NoWrap

            G.DrawString(Titolo(), CarattereTitolo, Brushes.Black, 0, Y)
            Y += CarattereTitolo.Size * 2

            If ReportName = "ORARIO MENSILE COMMESSA" Then
                Intestazioni.AddRange({ConfigurazioniSoftware.DescrizioniInLingua(322), ConfigurazioniSoftware.DescrizioniInLingua(717)})
            Else
                Intestazioni.AddRange({ConfigurazioniSoftware.DescrizioniInLingua(717), ConfigurazioniSoftware.DescrizioniInLingua(906).TrimEnd(":"c)})
            End If
            For Giorno As Integer = 1 To Giorni
                Intestazioni.Add(Giorno.ToString)
                Larghezze.Add(LarghezzaGiorno)
            Next
            Intestazioni.Add(ConfigurazioniSoftware.DescrizioniInLingua(303))
            Larghezze.Add(LarghezzaGiorno * 2)

            DisegnaRiga(G, Intestazioni, Larghezze, Y, AltezzaRiga, Carattere, Formato)
            Y += AltezzaRiga
            Do While RigaCorrente < Righe.Rows.Count AndAlso Y + AltezzaRiga <= Altezza
                DisegnaRiga(G, Array.ConvertAll(Righe.Rows(RigaCorrente).ItemArray, Function(Cella) Cella.ToString), Larghezze, Y, AltezzaRiga, Carattere, Formato)
                Y += AltezzaRiga
                RigaCorrente += 1
            Loop
        End Using
    End Sub

    Private Shared Sub DisegnaRiga(ByVal G As Graphics, ByVal Celle As IList(Of String), ByVal Larghezze As List(Of Single), ByVal Y As Single, ByVal Altezza As Single, ByVal Carattere As Font, ByVal Formato As StringFormat)
        Dim X As Single = 0
        For A As Integer = 0 To Celle.Count - 1
            Dim Cella As New RectangleF(X, Y, Larghezze(A), Altezza)
            Formato.Alignment = If(A < 2, StringAlignment.Near, StringAlignment.Center)
            G.DrawRectangle(Pens.Black, Cella.X, Cella.Y, Cella.Width, Cella.Height)
            G.SetClip(Cella)
            G.DrawString(Celle(A), Carattere, Brushes.Black, RectangleF.Inflate(Cella, -2, 0), Formato)
            G.ResetClip()
            X += Larghezze(A)
        Next
    End Sub

End Class
