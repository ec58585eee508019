''' <summary>
''' The monthly print's rows, computed from a data folder written by hand.
''' </summary>
Public Class ReportTests

    ''' <summary>
    ''' Two employees, an hour type in hours and one in days, two jobs; entries on several days of
    ''' March 2026 (with no job for the days off) and one in April.
    ''' </summary>
    Private Shared Function Dati() As ConfigurazioniSoftware
        Dim Cartella As String = NuovaCartella()
        Scrivi(Cartella, "Dipendenti.xml",
               "<Dipendente><Codice>1</Codice><Cognome>Rossi</Cognome><Nome>Mario</Nome></Dipendente>",
               "<Dipendente><Codice>2</Codice><Cognome>Bianchi</Cognome><Nome>Anna</Nome></Dipendente>")
        Scrivi(Cartella, "Orari.xml",
               "<Orario><Codice>1</Codice><Descrizione>Ordinario</Descrizione><HasGiorniDefinition>false</HasGiorniDefinition></Orario>",
               "<Orario><Codice>2</Codice><Descrizione>Ferie</Descrizione><HasGiorniDefinition>true</HasGiorniDefinition></Orario>")
        Scrivi(Cartella, "Commesse.xml",
               "<Commessa><Codice>10</Codice><Descrizione>Cantiere</Descrizione></Commessa>",
               "<Commessa><Codice>20</Codice><Descrizione>Ufficio</Descrizione></Commessa>")
        ' Rossi has two jobs on the 2nd (7:45 and 0:30) and Ferie with job 0 on the 4th and 5th;
        ' the April entry lies outside the month requested.
        Scrivi(Cartella, "2026/Ore.xml",
               Ora("2026-03-02", 1, 10, 1, 0, 7, 45), Ora("2026-03-02", 1, 20, 1, 0, 0, 30), Ora("2026-03-03", 1, 10, 1, 0, 8, 0),
               Ora("2026-03-04", 1, 0, 2, 1, 0, 0), Ora("2026-03-05", 1, 0, 2, 1, 0, 0), Ora("2026-03-03", 2, 20, 1, 0, 4, 0),
               Ora("2026-04-01", 1, 10, 1, 0, 8, 0))
        Return New ConfigurazioniSoftware(Cartella)
    End Function

    ''' <summary>
    ''' The report's rows as text: the two descriptions, "day=value" for each day with a value,
    ''' then the total.
    ''' </summary>
    Private Shared Function Righe(ByVal Configurazione As ConfigurazioniSoftware, ByVal NomeReport As String, ByVal Mese As Integer) As List(Of String)
        Using Report As New Reports.ReportConfig_New With {.ConfigurazioniSoftware = Configurazione, .ReportName = NomeReport, .Mese = Mese, .Anno = 2026}
            ' CalcolaRighe is private; called on a report set to a month and year, it returns the
            ' computed rows without printing.
            Dim Tabella As DataTable = DirectCast(GetType(Reports.ReportConfig_New).GetMethod("CalcolaRighe", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Report, Nothing), DataTable)
            Dim Testi As New List(Of String)
            For Each Riga As DataRow In Tabella.Rows
                Dim Testo As String = Riga("Descrizione1") & "|" & Riga("Descrizione2")
                ' The columns besides the day numbers are the two descriptions and the total, so
                ' Count - 3 is the last day; only days with a value are listed.
                For Giorno As Integer = 1 To Tabella.Columns.Count - 3
                    If Not Riga.IsNull(Giorno.ToString) Then Testo &= "|" & Giorno & "=" & Riga(Giorno.ToString)
                Next
                Testi.Add(Testo & "|" & Riga("Totale"))
            Next
            Return Testi
        End Using
    End Function

    <Fact>
    Public Sub RighePerDipendenteEPerCommessa_ConTotaliInOreEGiorni()
        Dim Configurazione As ConfigurazioniSoftware = Dati()
        ' Per employee, days are summed across jobs: Rossi's 2nd is 7:45 + 0:30 = 8:15 and his
        ' month is 8:15 + 8:00 = 16:15. Ferie totals in days, 1 + 1 = 2, and the April entry is
        ' left out.
        Assert.Equal({"Bianchi Anna|Ordinario|3=4:00|4:00",
                      "Rossi Mario|Ordinario|2=8:15|3=8:00|16:15",
                      "Rossi Mario|Ferie|4=1|5=1|2"}, Righe(Configurazione, "ORARIO MENSILE", 3))
        ' Per job, the Ferie entries with job 0 appear in no row; Cantiere comes first, then
        ' Ufficio with Bianchi before Rossi.
        Assert.Equal({"Cantiere|Rossi Mario|2=7:45|3=8:00|15:45",
                      "Ufficio|Bianchi Anna|3=4:00|4:00",
                      "Ufficio|Rossi Mario|2=0:30|0:30"}, Righe(Configurazione, "ORARIO MENSILE COMMESSA", 3))
    End Sub

    <Fact>
    Public Sub MeseSenzaVoci_ReportVuoto()
        Dim Configurazione As ConfigurazioniSoftware = Dati()
        ' February has no entries, so neither report returns any rows, not even rows of zeros.
        Assert.Empty(Righe(Configurazione, "ORARIO MENSILE", 2))
        Assert.Empty(Righe(Configurazione, "ORARIO MENSILE COMMESSA", 2))
    End Sub

End Class
