''' <summary>
''' The start: the monthly window on the data folder given as first argument, else the folder Dati
''' beside the program.
''' </summary>
Module Avvio

    Sub Main(ByVal Argomenti() As String)
        Dim PercorsoDati As String = If(Argomenti.Length > 0, Argomenti(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Dati"))
        Application.Run(New GestioneMensile With {.ConfigurazioniSoftware = New Configurazioni.ConfigurazioniSoftware(PercorsoDati)})
    End Sub

End Module
