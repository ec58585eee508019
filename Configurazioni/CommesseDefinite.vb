''' <summary>
''' The employee/job pairs saved for each day: CommesseDefinite.xml in each year's folder.
''' </summary>
Public Class CommesseDefinite

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Private Function Tabella(ByVal Anno As Integer) As DataTable
        Return Archivio.Leggi(PercorsoAnno(ConfigurazioniSoftware, Anno, "CommesseDefinite.xml"), "CommessaDefinita",
                              "Data", GetType(Date), "Dipendente", GetType(Integer), "Commessa", GetType(Integer))
    End Function

    ''' <summary>
    ''' The month's pairs, each as "giorno#dipendente#commessa" (for example "5#12#3").
    ''' </summary>
    Public Function Load(ByVal Anno As Integer, ByVal Mese As Integer) As List(Of String)
        Dim Lista As New List(Of String)
        For Each Riga As DataRow In Tabella(Anno).Rows
            Dim Data As Date = Campo(Of Date)(Riga, "Data")
            If Data.Month = Mese Then Lista.Add(Data.Day & "#" & Campo(Of Integer)(Riga, "Dipendente") & "#" & Campo(Of Integer)(Riga, "Commessa"))
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' The day's pairs become those of the list, each "dipendente#commessa"; other days are untouched.
    ''' </summary>
    Public Sub SaveOneDay(ByVal Data As Date, ByVal Lista As List(Of String))
        Dim Coppie As DataTable = Tabella(Data.Year)
        For Each Riga As DataRow In Coppie.Select()
            If Campo(Of Date)(Riga, "Data").Date = Data.Date Then Riga.Delete()
        Next
        For Each Coppia As String In Lista
            Coppie.Rows.Add(Data.Date, Integer.Parse(Coppia.Split("#"c)(0)), Integer.Parse(Coppia.Split("#"c)(1)))
        Next
        Coppie.AcceptChanges()
        Archivio.Scrivi(PercorsoAnno(ConfigurazioniSoftware, Data.Year, "CommesseDefinite.xml"), Coppie)
    End Sub

End Class
