''' <summary>
''' The suite's grid: MaxRow rows high at the layout pass, which shows each MyDataGridTextColumn in
''' its own Split only, when Visibile, with its Width and Locked. An edit outside a column's limits
''' is refused.
''' </summary>
Public Class MyDataGrid
    Inherits C1TrueDBGrid
    Public Property PosizioneRiga As Integer
    Public Property PosizioneColonna As Integer
    Public Property MaxRow As Integer

    ''' <summary>
    ''' Gives the columns their captions and places them in the splits, then sizes the grid: the
    ''' widths of the shown columns plus 25 for the scroll bar, and the caption band, the header
    ''' and MaxRow rows.
    ''' </summary>
    Friend Sub Dimensiona(ByVal Configurazioni As ConfigurazioniSoftware)
        Dim Larghezza As Integer = 0
        For Each Colonna As C1DataColumn In Columns
            Dim MiaColonna As MyDataGridTextColumn = TryCast(Colonna, MyDataGridTextColumn)
            If MiaColonna Is Nothing Then Continue For
            If MiaColonna.IndiceDescrizione > 0 Then Colonna.Caption = Configurazioni.DescrizioniInLingua(MiaColonna.IndiceDescrizione)
            For A As Integer = 0 To Splits.Count - 1
                With Splits(A).DisplayColumns(Colonna)
                    .Visible = (A = MiaColonna.Split AndAlso MiaColonna.Visibile)
                    .Width = MiaColonna.Width
                    If MiaColonna.Locked Then .Locked = True
                    If .Visible AndAlso Splits(A).SplitSize <> 0 Then Larghezza += .Width
                End With
            Next
        Next
        Dim Didascalia As Integer = 0
        Dim Barra As Integer = 0
        For Each S As Split In Splits
            If S.Caption.Length > 0 Then Didascalia = Math.Max(Didascalia, S.CaptionHeight)
            If S.HScrollBar.Style = ScrollBarStyleEnum.Always Then Barra = SystemInformation.HorizontalScrollBarHeight
        Next
        Width = Larghezza + CInt(25 * Configurazioni.Constants.Screen.Width_FattoreMoltiplicativo)
        Height = Didascalia + RowHeight * (MaxRow + 1) + Barra + 4
    End Sub

    Protected Overrides Sub OnBeforeColUpdate(ByVal e As BeforeColUpdateEventArgs)
        Dim Colonna As MyDataGridTextColumn = TryCast(e.Column, MyDataGridTextColumn)
        If Colonna IsNot Nothing AndAlso Not Colonna.Valido(e.Column.Value) Then
            e.Cancel = True
        Else
            MyBase.OnBeforeColUpdate(e)
        End If
    End Sub
End Class

Public Class MyDataGridTextColumn
    Inherits C1DataColumn
    Public Property IndiceDescrizione As Integer
    Public Property Width As Integer = 100
    Public Property Locked As Boolean
    Public Property Visibile As Boolean = True
    Public Property Split As Integer
    Public Property MaxLength As Integer

    ''' <summary>
    ''' An empty cell is always valid; text may not pass MaxLength (when set).
    ''' </summary>
    Friend Overridable Function Valido(ByVal Valore As Object) As Boolean
        Return Valore Is DBNull.Value OrElse MaxLength = 0 OrElse Valore.ToString.Length <= MaxLength
    End Function
End Class

''' <summary>
''' A numeric column: an edit must be a number within the limits, with at most the given decimals.
''' </summary>
Public Class MyDataGridNumericColumn
    Inherits MyDataGridTextColumn
    Private Massimo As Double = Double.MaxValue
    Private Minimo As Double = Double.MinValue
    Private Decimali As Integer = 15

    Public Sub Definisci_Limiti(ByVal Massimo As Double, ByVal Minimo As Double, ByVal Decimali As Integer)
        Me.Massimo = Massimo
        Me.Minimo = Minimo
        Me.Decimali = Decimali
    End Sub

    Friend Overrides Function Valido(ByVal Valore As Object) As Boolean
        If Valore Is DBNull.Value Then Return True
        Dim Numero As Double
        Return Double.TryParse(Valore.ToString, Numero) AndAlso Numero <= Massimo AndAlso Numero >= Minimo AndAlso Math.Round(Numero, Decimali) = Numero
    End Function
End Class
