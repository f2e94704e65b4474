''' <summary>
''' A Windows form with no members; CommonProcs keeps one in HelpForm.
''' </summary>
Public Class frmHelp
    Inherits System.Windows.Forms.Form
End Class
