Partial Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets methods of the FormMain partial class attach to these controls' events
    ''' through Handles clauses. Each field holds Nothing until a control is assigned, so any
    ''' earlier use throws a NullReferenceException.
    ''' </summary>
    Friend WithEvents ButtonIni As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar3 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents CheckBoxOnlyErrors As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents TextBoxProject As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBoxControl As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Windows Forms makes radio buttons in the same container mutually exclusive, so if both sit
    ''' in one group box, checking one clears the other.
    ''' </summary>
    Friend WithEvents RadioButtonFolder As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonIni As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonAbout As System.Windows.Forms.Button
    Friend WithEvents ComboBoxCheck As System.Windows.Forms.ComboBox
    Friend WithEvents LabelControl As System.Windows.Forms.Label
    Friend WithEvents CheckBoxCrypt As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonCrypt As System.Windows.Forms.Button
    ''' <summary>
    ''' These dialogs are components, not visible controls, and can raise FileOk when the user
    ''' confirms a file.
    ''' </summary>
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents SaveFileDialog2 As System.Windows.Forms.SaveFileDialog

End Class
