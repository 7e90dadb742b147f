' A lookless WPF control for one entry in a file list. It exposes filename, image, path, index and
' selection state as dependency properties that its template can bind to. When the template is
' applied, a border named Part_Selector is looked up, and a left mouse press on it raises the
' OnSelect routed event from the control itself. The visual look comes from a style keyed to the
' FileListItem type.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class FileListItem 'INPUT : Index, ImgSource, Filename, Path -  OUTPUT; Index, IsSelected
    Inherits Control

    ''' <summary>
    ''' With a Direct routing strategy, only handlers attached to this control instance receive the
    ''' event. It does not bubble up to the containing list.
    ''' </summary>
    Public Shared ReadOnly OnSelectEvent As RoutedEvent = EventManager.RegisterRoutedEvent("OnSelect", RoutingStrategy.Direct, GetType(RoutedEventHandler), GetType(FileListItem))

    Private Sub OnSelectCallback(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.RaiseEvent(e)
    End Sub
    Private Sub ButtonInfoOnClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Fresh args are built for OnSelectEvent, so the event is raised from this control rather
        ' than forwarding the border's mouse args.
        Me.RaiseEvent(New RoutedEventArgs(FileListItem.OnSelectEvent))
    End Sub

    ''' <summary>
    ''' Handler registration goes through the routed event system, so both a XAML OnSelect attribute
    ''' and AddHandler attach to the same registered event.
    ''' </summary>
    Public Custom Event OnSelect As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(OnSelectEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(OnSelectEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    'Private VALUES
    Private partSelector As Border
    'Public OBJECTS
    Public Shared ReadOnly InfoFilenameProperty As DependencyProperty = DependencyProperty.Register("InfoFilename", GetType(String), GetType(FileListItem), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly InfoImageSourceProperty As DependencyProperty = DependencyProperty.Register("InfoImageSource", GetType(ImageSource), GetType(FileListItem), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly InfoPathProperty As DependencyProperty = DependencyProperty.Register("InfoPath", GetType(String), GetType(FileListItem), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly InfoIndexProperty As DependencyProperty = DependencyProperty.Register("InfoIndex", GetType(Long), GetType(FileListItem), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly InfoIsSelectedProperty As DependencyProperty = DependencyProperty.Register("InfoIsSelected", GetType(Boolean), GetType(FileListItem), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.DisplayName("Filename")> _
    <System.ComponentModel.Description("Filename")> _
    <System.ComponentModel.Category("Common Properties")> _
    Public Property InfoFilename() As String
        Get
            Return MyBase.GetValue(InfoFilenameProperty)
        End Get
        Set(value As String)
            MyBase.SetValue(InfoFilenameProperty, value)
        End Set
    End Property

    <System.ComponentModel.DisplayName("ImageSource")> _
    <System.ComponentModel.Description("ImageSource")> _
    <System.ComponentModel.Category("Common Properties")> _
    Public Property InfoImageSource() As ImageSource
        Get
            Return MyBase.GetValue(InfoImageSourceProperty)
        End Get
        Set(value As ImageSource)
            MyBase.SetValue(InfoImageSourceProperty, value)
        End Set
    End Property

    <System.ComponentModel.Category("Common Properties")> _
    <System.ComponentModel.DisplayName("Path")> _
    <System.ComponentModel.Description("Path")> _
    Public Property InfoPath() As String
        Get
            Return MyBase.GetValue(InfoPathProperty)
        End Get
        Set(value As String)
            MyBase.SetValue(InfoPathProperty, value)
        End Set
    End Property

    <System.ComponentModel.Category("Common Properties")> _
    <System.ComponentModel.DisplayName("Index")> _
    <System.ComponentModel.Description("Index")> _
    Public Property InfoIndex() As Long
        Get
            ' GetValue returns Object, and the value is converted to Long on return.
            Return MyBase.GetValue(InfoIndexProperty)
        End Get
        Set(value As Long)
            MyBase.SetValue(InfoIndexProperty, value)
        End Set
    End Property

    <System.ComponentModel.Category("Common Properties")> _
    <System.ComponentModel.DisplayName("IsSelected")> _
    <System.ComponentModel.Description("IsSelected")> _
    Public Property InfoIsSelected() As Boolean
        Get
            Return MyBase.GetValue(InfoIsSelectedProperty)
        End Get
        Set(value As Boolean)
            ' A click only raises OnSelect. The control never changes this property itself, so
            ' whoever handles the event must set it.
            MyBase.SetValue(InfoIsSelectedProperty, value)
        End Set
    End Property

    'Constructor / Destructor    
    Shared Sub New()
        ' The control looks up a style keyed to FileListItem instead of using Control's. Control
        ' supplies no template of its own, so the item renders nothing until such a style exists.
        DefaultStyleKeyProperty.OverrideMetadata(GetType(FileListItem), New FrameworkPropertyMetadata(GetType(FileListItem)))


    End Sub
    'Public SUBS/FUNCTIONS
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ' TryCast yields Nothing if the template has no Part_Selector or that part is not a
        ' Border. The check below then skips the wiring, so the item still renders but can never
        ' raise OnSelect.
        partSelector = TryCast(GetTemplateChild("Part_Selector"), Border)

        If (partSelector IsNot Nothing) Then
            ' MouseLeftButtonDown fires on the press, not on release, so selection happens before
            ' the button comes up.
            AddHandler partSelector.MouseLeftButtonDown, AddressOf ButtonInfoOnClick
        End If
    End Sub

End Class
