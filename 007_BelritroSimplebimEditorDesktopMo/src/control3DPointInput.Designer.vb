<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class control3DPointInput
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
<System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ulblX As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uneZ As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents ulblZ As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblY As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uneX As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents uneY As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents uceUnit As Infragistics.Win.UltraWinEditors.UltraComboEditor

End Class
