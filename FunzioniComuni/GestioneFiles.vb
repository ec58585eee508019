''' <summary>
''' The suite's file helpers: File and Directory, each with the operations the programs use.
''' </summary>
Public Class GestioneFiles

    Public ReadOnly Property File As New FileClass
    Public ReadOnly Property Directory As New DirectoryClass

    Public Class FileClass
        Public Function TestaEsistenza(ByVal Percorso As String) As Boolean
            Return System.IO.File.Exists(Percorso)
        End Function
    End Class

    Public Class DirectoryClass
        ''' <summary>
        ''' Creates the folder and any missing parent; an existing folder is left as it is.
        ''' </summary>
        Public Sub Create(ByVal Percorso As String)
            System.IO.Directory.CreateDirectory(Percorso)
        End Sub
    End Class

End Class
