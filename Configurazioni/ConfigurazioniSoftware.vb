''' <summary>
''' The suite's configuration for one data folder: the texts in the user's language, the options,
''' the standard images and screen factors, the standard look of the forms and their layout pass.
''' </summary>
Public Class ConfigurazioniSoftware

    ''' <summary>
    ''' The data folder, always ending with a separator: the year folders sit directly inside it.
    ''' </summary>
    Public ReadOnly Property PercorsoFilesDB As String
    Public ReadOnly Property Constants As New Costanti
    Public ReadOnly Property CurrentOptions As Opzioni
    Public ReadOnly Property imlStandard As New ImageList
    Public ReadOnly Property imlCheck As New ImageList

    ''' <summary>
    ''' The texts table (Testi.xml beside the program): a number and the text in each language.
    ''' </summary>
    Private ReadOnly Testi As DataTable

    Public Sub New(ByVal PercorsoDati As String)
        PercorsoFilesDB = Path.GetFullPath(PercorsoDati).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        CurrentOptions = New Opzioni(PercorsoFilesDB & "Opzioni.xml")
        Testi = Archivio.Leggi(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Testi.xml"), "Testo", "Indice", GetType(Integer), "ITALIANO", GetType(String), "INGLESE", GetType(String))
        Testi.PrimaryKey = {Testi.Columns("Indice")}

        ' No artwork ships with the suite: the images are drawn here.
        For Each Chiave As String In {"APRI", "HELP", "VIDEO", "STAMPA"}
            imlStandard.Images.Add(Chiave, Disegna(Chiave))
        Next
        imlCheck.Images.Add("ON", Disegna("ON"))
        imlCheck.Images.Add("OFF", Disegna("OFF"))
    End Sub

    Private Shared Function Disegna(ByVal Chiave As String) As Bitmap
        Dim Immagine As New Bitmap(16, 16)
        Using G As Graphics = Graphics.FromImage(Immagine)
            Select Case Chiave
                Case "ON", "OFF"
                    G.FillRectangle(Brushes.White, 1, 1, 13, 13)
                    G.DrawRectangle(Pens.Black, 1, 1, 13, 13)
                    If Chiave = "ON" Then G.DrawLines(New Pen(Color.Green, 2), {New Point(4, 8), New Point(7, 11), New Point(12, 4)})
                Case "HELP"
                    G.DrawString("?", New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold), Brushes.Blue, 2, 0)
                Case "VIDEO"
                    G.DrawRectangle(Pens.Black, 1, 2, 13, 9)
                    G.FillRectangle(Brushes.LightBlue, 2, 3, 12, 8)
                    G.FillRectangle(Brushes.Black, 5, 12, 6, 2)
                Case "STAMPA"
                    G.FillRectangle(Brushes.White, 4, 1, 8, 6)
                    G.DrawRectangle(Pens.Black, 4, 1, 8, 6)
                    G.FillRectangle(Brushes.Gray, 1, 7, 14, 6)
                Case "APRI"
                    G.FillRectangle(Brushes.Goldenrod, 1, 4, 14, 10)
                    G.FillRectangle(Brushes.Gold, 1, 2, 6, 3)
            End Select
        End Using
        Return Immagine
    End Function

    ''' <summary>
    ''' Text number Indice in the user's language: Italian for "ITALIANO", English otherwise.
    ''' </summary>
    Public Function DescrizioniInLingua(ByVal Indice As Integer) As String
        Dim Riga As DataRow = Testi.Rows.Find(Indice)
        If Riga Is Nothing Then Return String.Empty
        Return Riga(If(CurrentOptions.LinguaUtente = "ITALIANO", "ITALIANO", "INGLESE")).ToString
    End Function

    Private ReadOnly Property Cultura As CultureInfo
        Get
            Return CultureInfo.GetCultureInfo(If(CurrentOptions.LinguaUtente = "ITALIANO", "it-IT", "en-GB"))
        End Get
    End Property

    Public Function FindMonthName(ByVal Mese As Integer) As String
        Return StrConv(Cultura.DateTimeFormat.GetMonthName(Mese), VbStrConv.ProperCase)
    End Function

    ''' <summary>
    ''' The twelve months for a combo: ValueMember "ID", DisplayMember "Descrizione".
    ''' </summary>
    Public ReadOnly Property GlobalMesi As List(Of MeseClass)
        Get
            Dim Mesi As New List(Of MeseClass)
            For Mese As Integer = 1 To 12
                Mesi.Add(New MeseClass With {.ID = Mese, .Descrizione = FindMonthName(Mese)})
            Next
            Return Mesi
        End Get
    End Property

    ''' <summary>
    ''' The weekday names under the keys "K0" (Sunday) to "K6" (Saturday), from texts 62 (Monday)
    ''' to 68 (Sunday).
    ''' </summary>
    Public ReadOnly Property collGiorni As Collection
        Get
            Dim Giorni As New Collection
            For Giorno As Integer = 0 To 6
                Giorni.Add(DescrizioniInLingua(If(Giorno = 0, 68, 61 + Giorno)), "K" & Giorno)
            Next
            Return Giorni
        End Get
    End Property

    ''' <summary>
    ''' The years that have data: the year folders inside the data folder, ascending.
    ''' </summary>
    Public Function GetAnniDefiniti() As List(Of Integer)
        Dim Anni As New List(Of Integer)
        If Directory.Exists(PercorsoFilesDB) Then
            For Each Cartella As String In Directory.GetDirectories(PercorsoFilesDB)
                Dim Anno As Integer
                If Integer.TryParse(Path.GetFileName(Cartella), Anno) Then Anni.Add(Anno)
            Next
        End If
        Anni.Sort()
        Return Anni
    End Function

    ''' <summary>
    ''' Opens the topic in the help file beside the program (Guida.htm) through the system's help
    ''' viewer.
    ''' </summary>
    Public Sub Help_Avvia(ByVal Argomento As String)
        Help.ShowHelp(Nothing, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Guida.htm"), HelpNavigator.Topic, Argomento)
    End Sub

    ''' <summary>
    ''' The standard set-up of a form: keys reach the form first (Enter as Tab, the help key), with
    ''' the suite's font and look. The text is the form's title when given.
    ''' </summary>
    Public Sub DefinizioneObjStd(ByVal Form As Form, Optional ByVal Titolo As String = "")
        With Form
            .KeyPreview = True
            .Font = New Font("Microsoft Sans Serif", 8.25F)
            .FormBorderStyle = FormBorderStyle.FixedSingle
            .MaximizeBox = False
            .StartPosition = FormStartPosition.CenterScreen
            If Titolo.Length > 0 Then .Text = Titolo
        End With
    End Sub

    ''' <summary>
    ''' The layout pass of a form (Contenitore Nothing) or of one of its panels. Every control with
    ''' an IndiceDescrizione gets its text (a toolbar button its ToolTipText, a grid column its
    ''' Caption); panels are laid out inside first and grids sized; then the controls with a
    ''' PosizioneRiga go in rows from the top (under the toolbar), and those with a PosizioneColonna
    ''' in columns from the left, each column as wide as its widest control. A panel whose children
    ''' were placed is sized around them. Visible is not read: the forms are hidden meanwhile.
    ''' </summary>
    Public Sub ConfigurazioneStandardOggetti(ByVal Form As Form, ByVal Contenitore As Control)
        Dim Padre As Control = If(Contenitore, Form)
        Dim Margine As Integer = CInt(10 * Constants.Screen.Width_FattoreMoltiplicativo)
        Dim Spazio As Integer = CInt(5 * Constants.Screen.Height_FattoreMoltiplicativo)
        Dim Inizio As Integer = Margine
        Dim Righe As New SortedDictionary(Of Integer, Integer)
        Dim Colonne As New SortedDictionary(Of Integer, Integer)

        For Each Oggetto As Control In Padre.Controls
            Dim Indice As Integer = Posizione(Oggetto, "IndiceDescrizione")
            If Indice > 0 Then Oggetto.Text = DescrizioniInLingua(Indice)
            If TypeOf Oggetto Is Button AndAlso Not Oggetto.AutoSize Then Oggetto.Width = Math.Max(Oggetto.Width, Oggetto.PreferredSize.Width)
            If TypeOf Oggetto Is ToolBar Then
                For Each Pulsante As ToolBarButton In DirectCast(Oggetto, ToolBar).Buttons
                    Indice = Posizione(Pulsante, "IndiceDescrizione")
                    If Indice > 0 Then Pulsante.ToolTipText = DescrizioniInLingua(Indice)
                Next
                Inizio = Oggetto.Height + Margine
            ElseIf TypeOf Oggetto Is MyDataGrid Then
                DirectCast(Oggetto, MyDataGrid).Dimensiona(Me)
            ElseIf TypeOf Oggetto Is MyPanel Then
                ConfigurazioneStandardOggetti(Form, Oggetto)
            End If
            Dim Riga As Integer = Posizione(Oggetto, "PosizioneRiga")
            Dim Colonna As Integer = Posizione(Oggetto, "PosizioneColonna")
            If Riga > 0 Then
                Righe(Riga) = If(Righe.ContainsKey(Riga), Math.Max(Righe(Riga), Oggetto.Height), Oggetto.Height)
                If Colonna > 0 Then Colonne(Colonna) = If(Colonne.ContainsKey(Colonna), Math.Max(Colonne(Colonna), Oggetto.Width), Oggetto.Width)
            End If
        Next
        If Righe.Count = 0 Then Exit Sub

        Dim Alto As New Dictionary(Of Integer, Integer)
        For Each Riga As KeyValuePair(Of Integer, Integer) In Righe
            Alto(Riga.Key) = Inizio
            Inizio += Riga.Value + Spazio
        Next
        Dim Sinistra As New Dictionary(Of Integer, Integer)
        Dim X As Integer = Margine
        For Each Colonna As KeyValuePair(Of Integer, Integer) In Colonne
            Sinistra(Colonna.Key) = X
            X += Colonna.Value + Margine
        Next
        Dim Destra As Integer = 0
        Dim Fondo As Integer = 0
        For Each Oggetto As Control In Padre.Controls
            Dim Riga As Integer = Posizione(Oggetto, "PosizioneRiga")
            If Riga = 0 Then Continue For
            Oggetto.Top = Alto(Riga) + (Righe(Riga) - Oggetto.Height) \ 2
            Dim Colonna As Integer = Posizione(Oggetto, "PosizioneColonna")
            If Colonna > 0 Then Oggetto.Left = Sinistra(Colonna)
            Destra = Math.Max(Destra, Oggetto.Right)
            Fondo = Math.Max(Fondo, Oggetto.Bottom)
        Next
        If Contenitore IsNot Nothing Then Contenitore.Size = New Size(Destra + Margine, Fondo + Spazio)
    End Sub

    ''' <summary>
    ''' The value of an Integer property of the suite's controls, 0 for a control without it.
    ''' </summary>
    Private Shared Function Posizione(ByVal Oggetto As Object, ByVal Nome As String) As Integer
        Dim Proprieta As Reflection.PropertyInfo = Oggetto.GetType.GetProperty(Nome)
        Return If(Proprieta Is Nothing, 0, CInt(Proprieta.GetValue(Oggetto)))
    End Function

End Class

Public Class MeseClass
    Public Property ID As Integer
    Public Property Descrizione As String
End Class

''' <summary>
''' The suite's constants: screen factors, keys, version and the numbers of the standard texts.
''' </summary>
Public Class Costanti
    Public ReadOnly Property Screen As New ScreenClass
    Public ReadOnly Property Key As New KeyClass
    Public ReadOnly Property Application As New ApplicationClass
    Public ReadOnly Property StandardDescriptions As New StandardDescriptionsClass
    Public ReadOnly Property Messages As New MessagesClass

    ''' <summary>
    ''' The suite's sizes are written for a 96-dpi screen: the factors scale them (1 at 96 dpi, the
    ''' resolution WinForms and mono draw at here).
    ''' </summary>
    Public Class ScreenClass
        Public ReadOnly Property Width_FattoreMoltiplicativo As Double = 1
        Public ReadOnly Property Height_FattoreMoltiplicativo As Double = 1
    End Class
    Public Class KeyClass
        Public ReadOnly Property Help As Keys = Keys.F1
    End Class
    Public Class ApplicationClass
        Public ReadOnly Property Versione As String = GetType(Costanti).Assembly.GetName.Version.ToString(2)
    End Class
    Public Class StandardDescriptionsClass
        Public ReadOnly Property Versione As Integer = 1
        Public ReadOnly Property OK As Integer = 17
        Public ReadOnly Property Annulla As Integer = 9
    End Class
    Public Class MessagesClass
        Public ReadOnly Property Attenzione As Integer = 18
    End Class
End Class

''' <summary>
''' The user's options, kept in Opzioni.xml in the data folder.
''' </summary>
Public Class Opzioni
    Public Property LinguaUtente As String = "ITALIANO"
    Public Property FileSfondo As String = String.Empty
    Public Property TipoVisualizzazione As String = "COMPATTA"
    Public Property HasGestioneSede As Boolean = False

    Private ReadOnly Percorso As String

    Public Sub New(ByVal Percorso As String)
        Me.Percorso = Percorso
        Dim Tabella As DataTable = Tabella_Opzioni()
        If Tabella.Rows.Count > 0 Then
            With Tabella.Rows(0)
                If Not .IsNull("LinguaUtente") Then LinguaUtente = .Item("LinguaUtente").ToString
                If Not .IsNull("FileSfondo") Then FileSfondo = .Item("FileSfondo").ToString
                If Not .IsNull("TipoVisualizzazione") Then TipoVisualizzazione = .Item("TipoVisualizzazione").ToString
                If Not .IsNull("HasGestioneSede") Then HasGestioneSede = CBool(.Item("HasGestioneSede"))
            End With
        End If
    End Sub

    Private Function Tabella_Opzioni() As DataTable
        Return Archivio.Leggi(Percorso, "Opzioni", "LinguaUtente", GetType(String), "FileSfondo", GetType(String), "TipoVisualizzazione", GetType(String), "HasGestioneSede", GetType(Boolean))
    End Function

    Public Sub Save()
        Dim Tabella As DataTable = Tabella_Opzioni()
        Tabella.Rows.Clear()
        Tabella.Rows.Add(LinguaUtente, FileSfondo, TipoVisualizzazione, HasGestioneSede)
        Archivio.Scrivi(Percorso, Tabella)
    End Sub
End Class
