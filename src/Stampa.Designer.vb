Imports Configurazioni

Partial Class Stampa
    Inherits MyForm

    Private components As System.ComponentModel.IContainer

    'Toolbar
    Private WithEvents tlbStandard As MyToolBar
    Private ReadOnly tlbBtnHelp As MyToolBarButton

    'Label e Text dei parametri
    Private ReadOnly lblAnno As MyLabel
    Private ReadOnly lblMese As MyLabel

    Private ReadOnly cmbMese As MyComboBox
    Private ReadOnly txtAnno As MyNumericBox

    'Radio Buttons tipo di stampa
    Private ReadOnly panelTipoStampa As MyPanel
    Private ReadOnly optStampaDipendente As MyRadioButton
    Private ReadOnly optStampaRaggruppata As MyRadioButton
    Private ReadOnly optStampaCommessa As MyRadioButton

    'Buttons
    Private WithEvents btnOK As MyButton
    Private WithEvents btnAnnulla As MyButton

    'Metodo chiamato da dispose per pulire le risorse in uso.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTA: la procedura che segue è richiesta da Progettazione Windows Form.
    ' Può essere modificata utilizzando Progettazione Windows Form.  
    ' Spostarla nella finestra del Codice non utilizzare l'Editor del codice..
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New ComponentModel.Container
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Font
        Me.Text = "Stampa"
    End Sub

End Class
