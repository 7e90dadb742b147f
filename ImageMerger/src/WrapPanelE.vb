''' <summary>
''' The wrap panel of the file lists.
''' </summary>
Public Class WrapPanelE
    Inherits System.Windows.Controls.WrapPanel
End Class
