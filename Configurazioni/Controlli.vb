''' <summary>
''' The suite's controls. PosizioneRiga and PosizioneColonna place a control in the rows and columns
''' of its container at the layout pass (ConfigurazioneStandardOggetti), which also gives it text
''' number IndiceDescrizione. The Integer of New(Integer) is the suite's style number: 1 is the
''' standard style, the only one in use.
''' </summary>
Public Class MyForm
    Inherits Form
End Class

Public Class MyPanel
    Inherits Panel
    Public Property PosizioneRiga As Integer
End Class

Public Class MyLabel
    Inherits DevComponents.DotNetBar.LabelX
    Public Property PosizioneRiga As Integer
    Public Property PosizioneColonna As Integer
    Public Property IndiceDescrizione As Integer

    Public Sub New()
        AutoSize = True
    End Sub

    Public Sub New(ByVal Stile As Integer)
        Me.New()
    End Sub
End Class

Public Class MyButton
    Inherits Button
    Public Property PosizioneRiga As Integer
    Public Property PosizioneColonna As Integer
    Public Property IndiceDescrizione As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal Stile As Integer)
        Me.New()
    End Sub
End Class

Public Class MyRadioButton
    Inherits RadioButton
    Public Property PosizioneRiga As Integer
    Public Property PosizioneColonna As Integer
    Public Property IndiceDescrizione As Integer

    Public Sub New()
        AutoSize = True
    End Sub
End Class

Public Class MyCheckBox
    Inherits CheckBox
    Public Property PosizioneRiga As Integer
    Public Property PosizioneColonna As Integer

    Public Sub New()
        AutoSize = True
    End Sub
End Class

Public Class MyComboBox
    Inherits ComboBox
    Public Property PosizioneRiga As Integer
    Public Property PosizioneColonna As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal Stile As Integer)
        Me.New()
    End Sub

    Public Sub Definisci_MaxLenght(ByVal Lunghezza As Integer)
        MaxLength = Lunghezza
    End Sub
End Class

''' <summary>
''' A text box for whole numbers: only digits can be typed, and on leaving it a number outside the
''' limits becomes the nearest limit.
''' </summary>
Public Class MyNumericBox
    Inherits TextBox
    Public Property PosizioneRiga As Integer
    Private Massimo As Integer = Integer.MaxValue
    Private Minimo As Integer = Integer.MinValue

    Public Sub Definisci_Limiti(ByVal Massimo As Integer, ByVal Minimo As Integer)
        Me.Massimo = Massimo
        Me.Minimo = Minimo
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) AndAlso Not (e.KeyChar = "-"c AndAlso Minimo < 0) Then e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim Valore As Integer
        If Integer.TryParse(Text, Valore) Then Text = Math.Min(Massimo, Math.Max(Minimo, Valore)).ToString
        MyBase.OnValidating(e)
    End Sub
End Class

''' <summary>
''' The standard toolbar, with a label (ToolTip) that shows the text of the button under the mouse;
''' the forms place it at the toolbar's right end.
''' </summary>
Public Class MyToolBar
    Inherits ToolBar
    Public ReadOnly Property ToolTip As New Label With {.AutoSize = False, .Width = 250, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New()
        Appearance = ToolBarAppearance.Flat
        Controls.Add(ToolTip)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        ToolTip.Text = String.Empty
        For Each Pulsante As ToolBarButton In Buttons
            If Pulsante.Rectangle.Contains(e.Location) Then ToolTip.Text = Pulsante.ToolTipText
        Next
        MyBase.OnMouseMove(e)
    End Sub
End Class

Public Class MyToolBarButton
    Inherits ToolBarButton
    Public Property IndiceDescrizione As Integer
End Class

''' <summary>
''' A tree whose nodes carry a check image: a click on a node switches its ImageKey and
''' SelectedImageKey between "ON" and "OFF" before the NodeMouseClick handlers run.
''' </summary>
Public Class MyTreeViewCheck
    Inherits TreeView
    Public Property PosizioneRiga As Integer

    ''' <summary>
    ''' Sets the height to show that many nodes.
    ''' </summary>
    Public WriteOnly Property MaxVisibleNodes As Integer
        Set(ByVal value As Integer)
            Height = ItemHeight * value + 4
        End Set
    End Property

    Protected Overrides Sub OnNodeMouseClick(ByVal e As TreeNodeMouseClickEventArgs)
        e.Node.ImageKey = If(e.Node.ImageKey = "ON", "OFF", "ON")
        e.Node.SelectedImageKey = e.Node.ImageKey
        MyBase.OnNodeMouseClick(e)
    End Sub
End Class

Public Class MyTreeViewNodeCheck
    Inherits TreeNode
End Class
