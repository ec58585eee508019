Imports Configurazioni

''' <summary>
''' Day button for the monthly screen: a click passes its stored day and weekday to the
''' ApriGestioneGiornaliera method of the form held in FormPrincipale.
''' </summary>
Public Class MyButton_GestioneGiornaliera
    Inherits MyButton

    '**********************************************
    'Proprietà locali
    '**********************************************
    Private _Giorno As Integer
    Private _GiornoSettimana As Integer


    ''' <summary>
    ''' Must be assigned by whoever creates the button before it can be clicked, because the
    ''' click handler calls through it without a check and a Nothing value raises a
    ''' NullReferenceException.
    ''' </summary>
    Public FormPrincipale As GestioneMensile

    Public Sub New()
        MyBase.New(1)
    End Sub

    Private Sub MyButton_GestioneGiornaliera_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        ' Giorno and GiornoSettimana are read at click time, so the creator sets them when it
        ' lays the buttons out over the month.
        FormPrincipale.ApriGestioneGiornaliera(Giorno, GiornoSettimana)
    End Sub

#Region " Proprietà "
    Public Property Giorno() As Integer
        Get
            Return _Giorno
        End Get
        Set(ByVal value As Integer)
            ' The write happens only when the value differs; for a plain Integer field the
            ' outcome is the same as always assigning.
            If (value <> _Giorno) Then
                _Giorno = value
            End If
        End Set
    End Property
    Public Property GiornoSettimana() As Integer
        Get
            Return _GiornoSettimana
        End Get
        Set(ByVal value As Integer)
            If (value <> _GiornoSettimana) Then
                _GiornoSettimana = value
            End If
        End Set
    End Property
#End Region


End Class

''' <summary>
''' Grid that colours each cell by the values in itself or its neighbouring columns.
''' </summary>
Public Class MyGrid_GestioneGiornaliera
    Inherits MyDataGrid

    '**********************************************
    'Proprietà locali
    '**********************************************
    Private _Giorno As Integer


    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The grid raises FetchCellStyle so a cell's style can be changed before it is drawn;
    ''' every branch sets the foreground to black and changes only the background.
    ''' </summary>
    Private Sub MyGrid_GestioneGiornaliera_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles MyBase.FetchCellStyle
        Dim NomeCampo As String

        NomeCampo = Me.Columns(e.Col).DataField
        ' A column counts as an hours column when its DataField starts with "ORE" in any case,
        ' so every bound column needs a DataField of at least three characters for
        ' Substring(0, 3).
        If NomeCampo.ToUpper.Substring(0, 3) = "ORE" Then
            ' For an hours column, LawnGreen needs a non-empty cell to its left and a value
            ' above zero in the cell itself; a positive value alone gives LightCyan; anything
            ' else gives White.
            If (Not Me(e.Row, e.Col - 1) Is DBNull.Value) AndAlso (Me(e.Row, e.Col - 1).ToString.Length <> 0) AndAlso (Not Me(e.Row, e.Col) Is DBNull.Value) AndAlso (Me(e.Row, e.Col).ToString.Length <> 0) AndAlso CInt(Me(e.Row, e.Col)) > 0 Then
                e.CellStyle.ForeColor = Color.Black
                e.CellStyle.BackColor = Color.LawnGreen
            ElseIf (Not Me(e.Row, e.Col) Is DBNull.Value) AndAlso (Me(e.Row, e.Col).ToString.Length <> 0) AndAlso CInt(Me(e.Row, e.Col)) > 0 Then
                e.CellStyle.ForeColor = Color.Black
                e.CellStyle.BackColor = Color.LightCyan
            Else
                e.CellStyle.ForeColor = Color.Black
                e.CellStyle.BackColor = Color.White
            End If
        Else
            ' Any other column looks at the next two columns: if the one right after holds,
            ' say, 4, the cell turns LawnGreen; if that one is empty but the one after it
            ' holds 4, it turns LightCyan. The layout must therefore give such a column two
            ' columns after it.
            If (Not Me(e.Row, e.Col + 1) Is DBNull.Value) AndAlso (Me(e.Row, e.Col + 1).ToString.Length <> 0) AndAlso CInt(Me(e.Row, e.Col + 1)) > 0 Then
                e.CellStyle.ForeColor = Color.Black
                e.CellStyle.BackColor = Color.LawnGreen
            ElseIf (Not Me(e.Row, e.Col + 2) Is DBNull.Value) AndAlso (Me(e.Row, e.Col + 2).ToString.Length <> 0) AndAlso CInt(Me(e.Row, e.Col + 2)) > 0 Then
                e.CellStyle.ForeColor = Color.Black
                e.CellStyle.BackColor = Color.LightCyan
            Else
                e.CellStyle.ForeColor = Color.Black
                e.CellStyle.BackColor = Color.White
            End If
        End If
    End Sub

#Region " Proprietà "
    Public Property Giorno() As Integer
        Get
            Return _Giorno
        End Get
        Set(ByVal value As Integer)
            If (value <> _Giorno) Then
                _Giorno = value
            End If
        End Set
    End Property
#End Region


End Class
