''' <summary>
''' The hour types (Orari.xml in the data folder): how each is entered (days or hours) and its colours.
''' </summary>
Public Class OrariConfigurazione

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' The list of the last Load, read by OrariConfigura_List.
    ''' </summary>
    Private Lista As New List(Of OrarioConfigurazioneClass)

    Private Function Tabella() As DataTable
        Return Archivio.Leggi(ConfigurazioniSoftware.PercorsoFilesDB & "Orari.xml", "Orario",
                              "Codice", GetType(Integer), "Descrizione", GetType(String),
                              "HasGiorniDefinition", GetType(Boolean), "HasResiduo", GetType(Boolean),
                              "ColoreTesto", GetType(String), "ColoreSfondo", GetType(String))
    End Function

    Private Shared Function Orario(ByVal Riga As DataRow) As OrarioConfigurazioneClass
        Return New OrarioConfigurazioneClass With {.Codice = Campo(Of Integer)(Riga, "Codice"),
                                                   .Descrizione = Campo(Of String)(Riga, "Descrizione"),
                                                   .HasGiorniDefinition = Campo(Of Boolean)(Riga, "HasGiorniDefinition"),
                                                   .HasResiduo = Campo(Of Boolean)(Riga, "HasResiduo"),
                                                   .ColoreTesto = Campo(Of String)(Riga, "ColoreTesto"),
                                                   .ColoreSfondo = Campo(Of String)(Riga, "ColoreSfondo")}
    End Function

    ''' <summary>
    ''' Every hour type in the order of Ordinamento ("" = file order). With Tutti True the list
    ''' starts with the entry Codice -1, "all hour types". The other arguments are not used.
    ''' </summary>
    Public Function Load(ByVal Ordinamento As String, ByVal Parametro1 As Boolean, ByVal Parametro2 As Boolean, ByVal Tutti As Boolean, ByVal Parametro3 As Boolean) As List(Of OrarioConfigurazioneClass)
        Lista = New List(Of OrarioConfigurazioneClass)
        If Tutti Then Lista.Add(New OrarioConfigurazioneClass With {.Codice = -1, .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(907)})
        For Each Riga As DataRowView In New DataView(Tabella(), String.Empty, Ordinamento, DataViewRowState.CurrentRows)
            Lista.Add(Orario(Riga.Row))
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' The hour type of that code in the last Load's list, Nothing when there is none.
    ''' </summary>
    Public Function OrariConfigura_List(ByVal Codice As Integer) As OrarioConfigurazioneClass
        Return Lista.Find(Function(O) O.Codice = Codice)
    End Function

    ''' <summary>
    ''' The hour type of that code read from the file, Nothing when there is none.
    ''' </summary>
    Public Function GetOrarioConfigura_ByID(ByVal Codice As Integer) As OrarioConfigurazioneClass
        Dim Righe() As DataRow = Tabella().Select("Codice = " & Codice)
        If Righe.Length = 0 Then Return Nothing
        Return Orario(Righe(0))
    End Function

End Class

''' <summary>
''' An hour type: entered as days (HasGiorniDefinition) or hours and minutes, with an allowance
''' check (HasResiduo), and its colours as packed ARGB integers in text.
''' </summary>
Public Class OrarioConfigurazioneClass
    Public Property Codice As Integer
    Public Property Descrizione As String
    Public Property HasGiorniDefinition As Boolean
    Public Property HasResiduo As Boolean
    Public Property ColoreTesto As String
    Public Property ColoreSfondo As String
End Class
