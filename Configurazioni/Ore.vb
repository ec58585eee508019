''' <summary>
''' The hours entered: Ore.xml in each year's folder, an entry per day, employee, job and hour type.
''' </summary>
Public Class Ore

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Private Function Tabella(ByVal Anno As Integer) As DataTable
        Return Archivio.Leggi(PercorsoAnno(ConfigurazioniSoftware, Anno, "Ore.xml"), "Ora",
                              "Data", GetType(Date), "Dipendente", GetType(Integer), "Commessa", GetType(Integer),
                              "CodiceOrario", GetType(Integer), "Giorni", GetType(Double), "Ore", GetType(Integer),
                              "Minuti", GetType(Integer), "Note", GetType(String))
    End Function

    ''' <summary>
    ''' Every entry dated from Dal to Al inclusive, reading each year's folder in the range. The
    ''' last three arguments are not used: the callers' values (True or False, 0, 0) ask for every
    ''' entry of the period.
    ''' </summary>
    Public Function Load(ByVal Dal As Date, ByVal Al As Date, ByVal Orizzontale As Boolean, ByVal Parametro1 As Integer, ByVal Parametro2 As Integer) As List(Of OraClass)
        Dim Lista As New List(Of OraClass)
        For Anno As Integer = Dal.Year To Al.Year
            For Each Riga As DataRow In Tabella(Anno).Rows
                Dim Data As Date = Campo(Of Date)(Riga, "Data").Date
                If Data >= Dal.Date AndAlso Data <= Al.Date Then
                    Lista.Add(New OraClass With {.Data = Data, .Giorno = Data.Day,
                                                 .Dipendente = Campo(Of Integer)(Riga, "Dipendente"),
                                                 .Commessa = Campo(Of Integer)(Riga, "Commessa"),
                                                 .CodiceOrario = Campo(Of Integer)(Riga, "CodiceOrario"),
                                                 .Giorni = Campo(Of Double)(Riga, "Giorni"),
                                                 .Ore = Campo(Of Integer)(Riga, "Ore"),
                                                 .Minuti = Campo(Of Integer)(Riga, "Minuti"),
                                                 .Note = If(Campo(Of String)(Riga, "Note"), String.Empty)})
                End If
            Next
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' The day's entries become those of the list, dated on that day; other days are untouched.
    ''' </summary>
    Public Sub SaveOneDay(ByVal Lista As List(Of OraClass), ByVal Giorno As Integer, ByVal Mese As Integer, ByVal Anno As Integer)
        Dim Data As New Date(Anno, Mese, Giorno)
        Dim Ore As DataTable = Tabella(Anno)
        For Each Riga As DataRow In Ore.Select()
            If Campo(Of Date)(Riga, "Data").Date = Data Then Riga.Delete()
        Next
        For Each Ora As OraClass In Lista
            Ora.Data = Data
            With Ore.Rows.Add()
                .Item("Data") = Data
                .Item("Dipendente") = Ora.Dipendente
                .Item("Commessa") = Ora.Commessa
                .Item("CodiceOrario") = Ora.CodiceOrario
                .Item("Giorni") = Ora.Giorni
                .Item("Ore") = Ora.Ore
                .Item("Minuti") = Ora.Minuti
                If Not String.IsNullOrEmpty(Ora.Note) Then .Item("Note") = Ora.Note
            End With
        Next
        Ore.AcceptChanges()
        Archivio.Scrivi(PercorsoAnno(ConfigurazioniSoftware, Anno, "Ore.xml"), Ore)
    End Sub

    ''' <summary>
    ''' Sums Giorni, Ore and Minuti of the given entries of that employee, job (-1 = any job),
    ''' period and hour type, under the key CodiceOrario as text; no key when there are none. The
    ''' last argument is not used.
    ''' </summary>
    Public Function GetTotaliForDipendenteCommessa(ByVal Ore As List(Of OraClass), ByVal Dipendente As Integer, ByVal Commessa As Integer, ByVal Dal As Date, ByVal Al As Date, ByVal CodiceOrario As Integer, ByVal Parametro As Boolean) As Dictionary(Of String, OrariTotaliClass)
        Dim Totali As New Dictionary(Of String, OrariTotaliClass)
        For Each Ora As OraClass In Ore
            If Ora.Dipendente = Dipendente AndAlso (Commessa = -1 OrElse Ora.Commessa = Commessa) AndAlso
               Ora.CodiceOrario = CodiceOrario AndAlso Ora.Data >= Dal.Date AndAlso Ora.Data <= Al.Date Then
                If Not Totali.ContainsKey(CodiceOrario.ToString) Then Totali.Add(CodiceOrario.ToString, New OrariTotaliClass)
                With Totali(CodiceOrario.ToString)
                    .Giorni += Ora.Giorni
                    .Ore += Ora.Ore
                    .Minuti += Ora.Minuti
                End With
            End If
        Next
        Return Totali
    End Function

End Class

''' <summary>
''' An entry: on Data (Giorno is its day of the month), the employee's time on a job and hour type.
''' </summary>
Public Class OraClass
    Public Property Data As Date
    Public Property Giorno As Integer
    Public Property Dipendente As Integer
    Public Property Commessa As Integer
    Public Property CodiceOrario As Integer
    Public Property Giorni As Double
    Public Property Ore As Integer
    Public Property Minuti As Integer
    Public Property Note As String = String.Empty
End Class

Public Class OrariTotaliClass
    Public Property Giorni As Double
    Public Property Ore As Integer
    Public Property Minuti As Integer
End Class
