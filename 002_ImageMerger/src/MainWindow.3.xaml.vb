Imports GARDARIA
Imports GARDARIA.XamlLibrary

Partial Public Class MainWindow

    Inherits System.Windows.Window

    ''' <summary>
    ''' WithEvents lets Handles clauses bind; reassigning this field moves those handlers.
    ''' </summary>
    Friend WithEvents lblMergeAgain As System.Windows.Controls.Label

    Friend WithEvents lblMergeNew As System.Windows.Controls.Label

End Class
