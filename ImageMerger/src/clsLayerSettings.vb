' Keeps an ordered collection of clsLayer objects and passes each added layer's PropertyChanged on
' as ListPropertyChanged, with the layer as the sender. AddLayer gives each new layer its position
' as LayerListIndex and raises LayersChanged.
Imports System.ComponentModel
Imports STICLibrary

Public Class clsLayerSettings
    Inherits AsyncObservableCollection(Of clsLayer)

    Public Event ListPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
    Public Event LayersChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)

    Private Shared list As clsLayerSettings = New clsLayerSettings()

    Public Shared Function GetList() As clsLayerSettings
        ' Each call creates a new list, so every caller has its own.
        list = New clsLayerSettings
        Return list
    End Function

    Public Sub Reset()
        ClearItems()
    End Sub

    Public Sub AddLayer(Optional ByVal LayerName As String = "")
        ' Count before Add is the new layer's position, so the first layer gets 0 and the second
        ' gets 1.
        Add(New clsLayer(LayerName, Count))
        AddHandler Item(Count - 1).PropertyChanged, AddressOf subListPropertyChanged
        RaiseEvent LayersChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("LayerAdded"))
    End Sub


    Private Sub subListPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent ListPropertyChanged(sender, e)
    End Sub

End Class
