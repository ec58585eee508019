''' <summary>
''' The suite's files: each table is an XML file read into a DataTable whose columns are defined by
''' the caller, so a hand-written file needs no schema. A missing file reads as an empty table.
''' </summary>
Friend Module Archivio

    ''' <summary>
    ''' Creates the table with the given columns (name, type pairs) and fills it from the file.
    ''' </summary>
    Friend Function Leggi(ByVal Percorso As String, ByVal NomeRiga As String, ByVal ParamArray Colonne() As Object) As DataTable
        Dim Tabella As New DataTable(NomeRiga)
        For A As Integer = 0 To Colonne.Length - 1 Step 2
            Tabella.Columns.Add(CStr(Colonne(A)), CType(Colonne(A + 1), Type))
        Next
        If File.Exists(Percorso) Then
            Dim Insieme As New DataSet("Dati")
            Insieme.Tables.Add(Tabella)
            Insieme.ReadXml(Percorso, XmlReadMode.IgnoreSchema)
            Insieme.Tables.Remove(Tabella)
        End If
        Return Tabella
    End Function

    ''' <summary>
    ''' Writes the table to the file, creating its folder when missing. Dates are written as they are,
    ''' with no time zone, so a file reads the same anywhere.
    ''' </summary>
    Friend Sub Scrivi(ByVal Percorso As String, ByVal Tabella As DataTable)
        For Each Colonna As DataColumn In Tabella.Columns
            If Colonna.DataType Is GetType(Date) Then Colonna.DateTimeMode = DataSetDateTime.Unspecified
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(Percorso))
        Dim Insieme As New DataSet("Dati")
        Insieme.Tables.Add(Tabella)
        Insieme.WriteXml(Percorso, XmlWriteMode.IgnoreSchema)
        Insieme.Tables.Remove(Tabella)
    End Sub

End Module
