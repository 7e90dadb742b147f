' Describes one image file chosen for merging, as an item a WPF view can bind to. The constructor
' splits the given full path into folder and file name and loads the image into ImgSource. The
' property setters report changes through OnPropertyChanged so bound views refresh. OutputFile
' also derives OutputName from its own value.
Imports System.ComponentModel
Public Class File
    Implements INotifyPropertyChanged
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Each setter below calls this after storing its field, so listeners read the new value when
    ''' the event arrives.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' The five properties from here to ImgSource raise PropertyChanged on every set, even when the
    ''' value is the same.
    ''' </summary>
    Public Property IsSelected As Boolean
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
        Get
            Return _IsSelected
        End Get
    End Property
    Private _IsSelected As Boolean = False

    Public Property Index As Long
        Set(value As Long)
            _Index = value
            OnPropertyChanged("Index")
        End Set
        Get
            Return _Index
        End Get
    End Property
    Private _Index As Long = 0

    Public Property ImgMerge As System.Windows.Media.ImageSource
        Set(value As System.Windows.Media.ImageSource)
            _imgMerge = value
            OnPropertyChanged("ImgMerge")
        End Set
        Get
            Return _imgMerge
        End Get
    End Property
    Private _imgMerge As System.Windows.Media.ImageSource = Nothing

    Public Property MergeSettings As String
        Set(value As String)
            _mergeSettings = value
            OnPropertyChanged("MergeSettings")
        End Set
        Get
            Return _mergeSettings
        End Get
    End Property
    Private _mergeSettings As String = String.Empty

    Public Property ImgSource As System.Windows.Media.ImageSource
        Set(value As System.Windows.Media.ImageSource)
            _imgSource = value
            OnPropertyChanged("ImgSource")
        End Set
        Get
            Return _imgSource
        End Get
    End Property
    Private _imgSource As System.Windows.Media.ImageSource = Nothing
    Public Property Path As String
        Set(value As String)
            ' The string properties raise only on a real change. VB compares Nothing and an empty
            ' string as equal, so setting an unset property to an empty string raises nothing.
            If _path <> value Then
                _path = value
                OnPropertyChanged("Path")
            End If
        End Set
        Get
            Return _path
        End Get
    End Property
    Private _path As String
    Public Property FullPath As String
        Set(value As String)
            If _file <> value Then
                _file = value
                OnPropertyChanged("FullPath")
            End If
        End Set
        Get
            Return _file
        End Get
    End Property
    Private _file As String
    Public Property MergeFile As String
        Set(value As String)
            If _mergeFile <> value Then
                _mergeFile = value
                OnPropertyChanged("MergeFile")
            End If
        End Set
        Get
            Return _mergeFile
        End Get
    End Property
    Private _mergeFile As String
    Public Property Name As String
        Set(value As String)
            If _name <> value Then
                _name = value
                OnPropertyChanged("Name")
            End If
        End Set
        Get
            Return _name
        End Get
    End Property
    Private _name As String
    Public Property OutputName As String
        Set(value As String)
            If _OutputName <> value Then
                _OutputName = value
                OnPropertyChanged("OutputName")
            End If
        End Set
        Get
            Return _OutputName
        End Get
    End Property
    Private _OutputName As String
    Public Property OutputFile As String
        Set(value As String)
            If _OutputFile <> value Then
                _OutputFile = value
                ' OutputName is the text after the last backslash. For "C:\out\a.png" the last
                ' backslash is at 6, so Substring(7, 12 - 6 - 1) gives "a.png". With no backslash
                ' LastIndexOf is -1 and the whole value is kept.
                OutputName = value.Substring(value.LastIndexOf("\") + 1, value.Length - value.LastIndexOf("\") - 1)
                OnPropertyChanged("OutputFile")
            End If
        End Set
        Get
            Return _OutputFile
        End Get
    End Property
    Private _OutputFile As String
    ''' <summary>
    ''' Fields are set directly, so building an item raises no PropertyChanged.
    ''' </summary>
    Public Sub New(ByVal sFile As String, Optional ByVal Index As Long = 0)
        _file = sFile
        _name = sFile.Substring(sFile.LastIndexOf("\") + 1, sFile.Length - sFile.LastIndexOf("\") - 1)
        ' The folder is what remains before the name and its backslash, so "C:\out\a.png" gives
        ' "C:\out". sFile must hold a backslash, since otherwise the length is -1 and Substring
        ' throws.
        _path = sFile.Substring(0, sFile.Length - _name.Length - 1)
        _imgSource = STICLibrary.STImage.LoadImage(sFile, False, True)
        ' Index is the item's position as given by the caller; FileList passes its count before
        ' adding.
        _Index = Index

    End Sub

End Class
