Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel

''' <summary>
''' ReviewList Item Control
''' </summary>
''' <remarks>
''' This control is based on the ReviewListItem.xaml template file
''' If you want to change the layout of the control, which is 
''' fairly dynamic, then modify the template. If you want to add
''' new properties, then add the properties and dependency properties
''' here then expose them in the code file.. E.g. if you wanted a footer
''' then add a footer dependency property here then change the template
''' to display that footer property
''' </remarks>
Public Class ReviewListItem
    Inherits Control

    Private ImagePreviewer As ImagePreview
    Private MergePreviewer As MergePreview

    Public Shared ReadOnly InfoImageSourceProperty As DependencyProperty = DependencyProperty.Register("ImageSource", GetType(String), GetType(ReviewListItem), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly InfoImageMergeProperty As DependencyProperty = DependencyProperty.Register("ImageMerge", GetType(String), GetType(ReviewListItem), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly InfoCaptionImageProperty As DependencyProperty = DependencyProperty.Register("CaptionImage", GetType(String), GetType(ReviewListItem), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly InfoCaptionMergeProperty As DependencyProperty = DependencyProperty.Register("CaptionMerge", GetType(String), GetType(ReviewListItem), New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' Only this property has a change callback; the image paths and captions just store their
    ''' values.
    ''' </summary>
    Public Shared ReadOnly InfoMergeSettingsProperty As DependencyProperty = DependencyProperty.Register("MergeSettings", GetType(String), GetType(ReviewListItem), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender, AddressOf SetSettingsProperty))

    Shared Sub New()
        'This needs to be here according to the style documentation
        DefaultStyleKeyProperty.OverrideMetadata(GetType(ReviewListItem), New FrameworkPropertyMetadata(GetType(ReviewListItem)))
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ' Both stay Nothing if the template has no part of that name and type. XmlSettings depends
        ' on MergePreviewer being set, so settings that came before the template are loaded here.
        ImagePreviewer = TryCast(GetTemplateChild("PreviewImageSource"), ImagePreview)
        MergePreviewer = TryCast(GetTemplateChild("PreviewImageMerge"), MergePreview)
        If InfoMergeSettings <> String.Empty Then XmlSettings(InfoMergeSettings)
    End Sub

    <DisplayName("ImageSource")> _
    <Category("Common Properties")> _
    <Description("ImageSource")> _
    Public Property InfoImageSource As String
        Get
            Return GetValue(InfoImageSourceProperty)
        End Get
        Set(ByVal value As String)
            SetValue(InfoImageSourceProperty, value)
        End Set
    End Property

    <Category("Common Properties")> _
   <DisplayName("ImageMerge")> _
   <Description("ImageMerge")> _
   Public Property InfoImageMerge As String
        Get
            Return GetValue(InfoImageMergeProperty)
        End Get
        Set(ByVal value As String)
            SetValue(InfoImageMergeProperty, value)
        End Set
    End Property

    <DisplayName("CaptionImage")> _
  <Category("Common Properties")> _
  <Description("CaptionImage")> _
    Public Property InfoCaptionImage As String
        Get
            Return GetValue(InfoCaptionImageProperty)
        End Get
        Set(ByVal value As String)
            SetValue(InfoCaptionImageProperty, value)
        End Set
    End Property

    <Category("Common Properties")> _
<DisplayName("CaptionMerge")> _
<Description("CaptionMerge")> _
Public Property InfoCaptionMerge As String
        Get
            Return GetValue(InfoCaptionMergeProperty)
        End Get
        Set(ByVal value As String)
            SetValue(InfoCaptionMergeProperty, value)
        End Set
    End Property

    <Category("Common Properties")> _
 <DisplayName("MergeSettings")> _
  <Description("MergeSettings")> _
    Public Property InfoMergeSettings As String
        Get
            Return GetValue(InfoMergeSettingsProperty)
        End Get
        Set(ByVal value As String)
            SetValue(InfoMergeSettingsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Shared because WPF change callbacks are static; the control instance comes from d.
    ''' </summary>
    Private Shared Sub SetSettingsProperty(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        'Checks whether InfoMergeSettings has been set, if it has, calls the
        'XmlSettings function and passes the setting xml 
        If e.NewValue <> String.Empty Then
            DirectCast(d, ReviewListItem).XmlSettings(e.NewValue)
        End If
    End Sub

    ''' <summary>
    ''' InfoImageSource and InfoImageMerge are copied into the settings only here. They must be set
    ''' before MergeSettings, because changing them later does not reach the previewer.
    ''' </summary>
    Public Sub XmlSettings(ByVal sxml As String)
        'This converts an xml settings string 
        'to the InfoMergeSettings object, then sets
        'the MergePreview.InfoMergeSettings
        ' Before the template is applied there is no previewer yet; OnApplyTemplate loads them.
        If MergePreviewer Is Nothing Then Return
        Try
            Dim Settings As New clsMergeSettings
            Settings.LoadXML(sxml)
            Settings.SourceImagePath = InfoImageSource
            Settings.MergeImagePath = InfoImageMerge
            MergePreviewer.InfoMergeSettings = Settings
            ' Settings are assigned before drawing so DrawComponent uses the new values.
            MergePreviewer.DrawComponent()
        Catch ex As Exception
            ' Any exception in the block ends here, including one from DrawComponent. If it occurs
            ' before the assignment, the previewer keeps its earlier settings.
            MsgBox("The component settings are corrupted.")
        End Try
    End Sub

End Class
