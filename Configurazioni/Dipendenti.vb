''' <summary>
''' The employees (Dipendenti.xml), their standard hours (OrariStandard.xml) and their residual
''' allowances (OrariResidui.xml), all in the data folder.
''' </summary>
Public Class Dipendenti

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Private Function Tabella() As DataTable
        Return Archivio.Leggi(ConfigurazioniSoftware.PercorsoFilesDB & "Dipendenti.xml", "Dipendente",
                              "Codice", GetType(Integer), "Cognome", GetType(String), "Nome", GetType(String),
                              "DataAssunzione", GetType(Date), "DataCessazione", GetType(Date))
    End Function

    Private Shared Function Dipendente(ByVal Riga As DataRow) As DipendenteClass
        Return New DipendenteClass With {.Codice = Campo(Of Integer)(Riga, "Codice"),
                                         .NomeCompleto = Campo(Of String)(Riga, "Cognome") & " " & Campo(Of String)(Riga, "Nome"),
                                         .DataAssunzione = CampoData(Riga, "DataAssunzione"),
                                         .DataCessazione = CampoData(Riga, "DataCessazione")}
    End Function

    ''' <summary>
    ''' Every employee, in the order of Ordinamento (for example "Cognome, Nome"; "" = file order).
    ''' </summary>
    Public Function Load(ByVal Ordinamento As String) As List(Of DipendenteClass)
        Dim Lista As New List(Of DipendenteClass)
        For Each Riga As DataRowView In New DataView(Tabella(), String.Empty, Ordinamento, DataViewRowState.CurrentRows)
            Lista.Add(Dipendente(Riga.Row))
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' The employee with that code, Nothing when there is none.
    ''' </summary>
    Public Function GetDipendente_ByID(ByVal Codice As Integer) As DipendenteClass
        Dim Righe() As DataRow = Tabella().Select("Codice = " & Codice)
        If Righe.Length = 0 Then Return Nothing
        Return Dipendente(Righe(0))
    End Function

    ''' <summary>
    ''' The employee's standard hours: for every job when Commessa is 0, otherwise for that job.
    ''' </summary>
    Public Function LoadOreStandard(ByVal Dipendente As Integer, ByVal Commessa As Integer) As List(Of OrarioStandardClass)
        Dim Filtro As String = "Dipendente = " & Dipendente
        If Commessa <> 0 Then Filtro &= " AND Commessa = " & Commessa
        Dim Lista As New List(Of OrarioStandardClass)
        Dim Orari As DataTable = Archivio.Leggi(ConfigurazioniSoftware.PercorsoFilesDB & "OrariStandard.xml", "OrarioStandard",
                                                "Dipendente", GetType(Integer), "Commessa", GetType(Integer), "Giorno", GetType(Integer),
                                                "CodiceOrario", GetType(Integer), "Ore", GetType(Integer), "Minuti", GetType(Integer))
        For Each Riga As DataRowView In New DataView(Orari, Filtro, String.Empty, DataViewRowState.CurrentRows)
            Lista.Add(New OrarioStandardClass With {.Giorno = Campo(Of Integer)(Riga.Row, "Giorno"),
                                                    .CommessaCodice = Campo(Of Integer)(Riga.Row, "Commessa"),
                                                    .CodiceOrario = Campo(Of Integer)(Riga.Row, "CodiceOrario"),
                                                    .Ore = Campo(Of Integer)(Riga.Row, "Ore"),
                                                    .Minuti = Campo(Of Integer)(Riga.Row, "Minuti")})
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' The employee's residual allowances: an amount of an hour type for a period.
    ''' </summary>
    Public Function LoadOrariResidui(ByVal Dipendente As Integer) As List(Of OrarioResiduoClass)
        Dim Lista As New List(Of OrarioResiduoClass)
        Dim Residui As DataTable = Archivio.Leggi(ConfigurazioniSoftware.PercorsoFilesDB & "OrariResidui.xml", "OrarioResiduo",
                                                  "Dipendente", GetType(Integer), "OrarioCodice", GetType(Integer),
                                                  "DataDa", GetType(Date), "DataA", GetType(Date),
                                                  "Giorni", GetType(Double), "Ore", GetType(Integer), "Minuti", GetType(Integer))
        For Each Riga As DataRowView In New DataView(Residui, "Dipendente = " & Dipendente, String.Empty, DataViewRowState.CurrentRows)
            Lista.Add(New OrarioResiduoClass With {.OrarioCodice = Campo(Of Integer)(Riga.Row, "OrarioCodice"),
                                                   .DataDa = Campo(Of Date)(Riga.Row, "DataDa"),
                                                   .DataA = Campo(Of Date)(Riga.Row, "DataA"),
                                                   .Giorni = Campo(Of Double)(Riga.Row, "Giorni"),
                                                   .Ore = Campo(Of Integer)(Riga.Row, "Ore"),
                                                   .Minuti = Campo(Of Integer)(Riga.Row, "Minuti")})
        Next
        Return Lista
    End Function

End Class

Public Class DipendenteClass
    Public Property Codice As Integer
    ''' <summary>
    ''' Surname and name, separated by a space.
    ''' </summary>
    Public Property NomeCompleto As String
    Friend Property DataAssunzione As Date?
    Friend Property DataCessazione As Date?

    ''' <summary>
    ''' Hired on or before the date and not left before it; a missing date doesn't restrict.
    ''' </summary>
    Public Function IsAttivo(ByVal Data As Date) As Boolean
        Return NelPeriodo(DataAssunzione, DataCessazione, Data)
    End Function
End Class

''' <summary>
''' Standard hours of an employee for a weekday (Giorno as DayOfWeek: 0 = Sunday), job and hour type.
''' </summary>
Public Class OrarioStandardClass
    Public Property Giorno As Integer
    Public Property CommessaCodice As Integer
    Public Property CodiceOrario As Integer
    Public Property Ore As Integer
    Public Property Minuti As Integer
End Class

''' <summary>
''' An allowance of an hour type from DataDa to DataA: Giorni for day-based types, else Ore and Minuti.
''' </summary>
Public Class OrarioResiduoClass
    Public Property OrarioCodice As Integer
    Public Property DataDa As Date
    Public Property DataA As Date
    Public Property Giorni As Double
    Public Property Ore As Integer
    Public Property Minuti As Integer
End Class

''' <summary>
''' Reading the tables' fields: a missing element is DBNull in the row.
''' </summary>
Friend Module Campi

    ''' <summary>
    ''' The field's value, or the type's default (0, False, Nothing) when it is missing.
    ''' </summary>
    Friend Function Campo(Of T)(ByVal Riga As DataRow, ByVal Nome As String) As T
        If Riga.IsNull(Nome) Then Return Nothing
        Return DirectCast(Riga(Nome), T)
    End Function

    Friend Function CampoData(ByVal Riga As DataRow, ByVal Nome As String) As Date?
        If Riga.IsNull(Nome) Then Return Nothing
        Return DirectCast(Riga(Nome), Date).Date
    End Function

    ''' <summary>
    ''' Codes separated by ";" as a list; Nothing when the field is missing.
    ''' </summary>
    Friend Function CampoCodici(ByVal Riga As DataRow, ByVal Nome As String) As List(Of Integer)
        If Riga.IsNull(Nome) Then Return Nothing
        Dim Codici As New List(Of Integer)
        For Each Codice As String In Riga(Nome).ToString.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            Codici.Add(Integer.Parse(Codice.Trim))
        Next
        Return Codici
    End Function

    ''' <summary>
    ''' The date lies from Inizio to Fine, both included; a missing end leaves that side open.
    ''' </summary>
    Friend Function NelPeriodo(ByVal Inizio As Date?, ByVal Fine As Date?, ByVal Data As Date) As Boolean
        Return (Not Inizio.HasValue OrElse Inizio.Value <= Data.Date) AndAlso (Not Fine.HasValue OrElse Fine.Value >= Data.Date)
    End Function

    ''' <summary>
    ''' The file of that name in the year's folder inside the data folder.
    ''' </summary>
    Friend Function PercorsoAnno(ByVal Configurazione As ConfigurazioniSoftware, ByVal Anno As Integer, ByVal NomeFile As String) As String
        Return IO.Path.Combine(Configurazione.PercorsoFilesDB & Anno.ToString, NomeFile)
    End Function

End Module
