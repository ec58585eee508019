''' <summary>
''' The jobs (Commesse.xml in the data folder): their period, employees and hour types.
''' </summary>
Public Class Commesse

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' The jobs in the order of Ordinamento ("" = file order): only those active on Data when
    ''' SoloAttive, after a blank entry (Codice 0, Descrizione "") when ConVuota. The last argument
    ''' is not used.
    ''' </summary>
    Public Function Load(ByVal Ordinamento As String, ByVal SoloAttive As Boolean, ByVal ConVuota As Boolean, ByVal Data As Date, ByVal Parametro As Boolean) As List(Of CommessaClass)
        Dim Tabella As DataTable = Archivio.Leggi(ConfigurazioniSoftware.PercorsoFilesDB & "Commesse.xml", "Commessa",
                                                  "Codice", GetType(Integer), "Descrizione", GetType(String),
                                                  "DataInizio", GetType(Date), "DataFine", GetType(Date),
                                                  "DipendentiValidi", GetType(String), "OrariValidi", GetType(String))
        Dim Lista As New List(Of CommessaClass)
        If ConVuota Then Lista.Add(New CommessaClass)
        For Each Riga As DataRowView In New DataView(Tabella, String.Empty, Ordinamento, DataViewRowState.CurrentRows)
            Dim Commessa As New CommessaClass With {.Codice = Campo(Of Integer)(Riga.Row, "Codice"),
                                                    .Descrizione = Campo(Of String)(Riga.Row, "Descrizione"),
                                                    .DataInizio = CampoData(Riga.Row, "DataInizio"),
                                                    .DataFine = CampoData(Riga.Row, "DataFine"),
                                                    .DipendentiValidi = CampoCodici(Riga.Row, "DipendentiValidi"),
                                                    .OrariValidi = CampoCodici(Riga.Row, "OrariValidi")}
            If Not SoloAttive OrElse Commessa.IsAttiva(Data) Then Lista.Add(Commessa)
        Next
        Return Lista
    End Function

End Class

''' <summary>
''' A job. DipendentiValidi Nothing or empty = every employee; OrariValidi Nothing = no hour type.
''' </summary>
Public Class CommessaClass
    Public Property Codice As Integer
    Public Property Descrizione As String = String.Empty
    Public Property DipendentiValidi As List(Of Integer)
    Public Property OrariValidi As List(Of Integer)
    Friend Property DataInizio As Date?
    Friend Property DataFine As Date?

    ''' <summary>
    ''' Started on or before the date and not ended before it; a missing date leaves it open.
    ''' </summary>
    Public Function IsAttiva(ByVal Data As Date) As Boolean
        Return NelPeriodo(DataInizio, DataFine, Data)
    End Function
End Class
