#Region "Usings"
Imports System.Windows
Imports System.Windows.Controls
Imports System.Resources
Imports System.Windows.Data
Imports System.ComponentModel

Imports STICLibrary
#End Region

''' <summary>
''' ShowMergePreview
''' </summary>
''' <remarks>
''' This Control is an extension of the MergeComponent.
''' It wraps the mergecomponent control to allow for it to be
''' presented in a fullscreen window, saving of the resulting image,
''' and darwing of the components.
''' </remarks>
Public Class MergePreview
    Inherits Control

#Region "Dependency Properties"

    ''' <summary>
    ''' The property is registered as "Caption", while the CLR wrapper is named InfoCaption.
    ''' </summary>
    Public Shared ReadOnly InfoCaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(MergePreview), New FrameworkPropertyMetadata(Nothing))
    <Category("Common Properties")> _
    <DisplayName("Caption")> _
    <Description("Caption")> _
    Public Property InfoCaption As String
        Get
            Return GetValue(InfoCaptionProperty)
        End Get
        Set(ByVal value As String)
            SetValue(InfoCaptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InfoShowWatermarkProperty As DependencyProperty = DependencyProperty.Register("ShowWatermark", GetType(Boolean), GetType(MergePreview), New FrameworkPropertyMetadata(Nothing))
    <Category("Common Properties")> _
     <DisplayName("ShowWatermark")> _
     <Description("ShowWatermark")> _
     Public Property InfoShowWatermark As Boolean
        Get
            Return GetValue(InfoShowWatermarkProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(InfoShowWatermarkProperty, value)
            ' Only this setter passes the value on to CurrentComponent. A binding or style that
            ' sets the dependency property directly does not reach it. It also needs
            ' OnApplyTemplate to have run first.
            CurrentComponent.InfoShowWatermark = value 'Used to Draw the components
        End Set
    End Property

    Public Shared ReadOnly InfoMergeSettingsProperty As DependencyProperty = DependencyProperty.Register("MergeSettings", GetType(clsMergeSettings), GetType(MergePreview), New FrameworkPropertyMetadata(Nothing))
    <Category("Common Properties")> _
        <DisplayName("MergeSettings")> _
        <Description("MergeSettings")> _
        Public Property InfoMergeSettings As clsMergeSettings
        Get
            Return GetValue(InfoMergeSettingsProperty)
        End Get
        Set(ByVal value As clsMergeSettings)
            SetValue(InfoMergeSettingsProperty, value)
        End Set
    End Property

#End Region

    Shared Sub New()
        'This needs to be here according to the style documentation
        DefaultStyleKeyProperty.OverrideMetadata(GetType(MergePreview), New FrameworkPropertyMetadata(GetType(MergePreview)))
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Instance Variables"
    Dim CurrentComponent As MergeComponent
    Dim btnShowFullScreenPreview As Button
#End Region

    ''' <summary>
    ''' CurrentComponent and the button are only assigned here. ExportImage, ExportThumbnail,
    ''' DrawComponent and the ShowWatermark setter all rely on it. TryCast leaves them Nothing if
    ''' the template lacks the named parts.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        CurrentComponent = TryCast(GetTemplateChild("cmpMerge"), MergeComponent)
        ' The path uses the registered name "MergeSettings", not InfoMergeSettings. TwoWay keeps
        ' this control and the inner component holding the same settings.
        Dim b As New Binding("MergeSettings")
        b.Source = Me
        b.Mode = BindingMode.TwoWay

        CurrentComponent.SetBinding(MergeComponent.InfoMergeSettingsProperty, b)

        'Add Binding for the FullscreenButton
        btnShowFullScreenPreview = TryCast(GetTemplateChild("btnShowMerge"), Button)
        AddHandler btnShowFullScreenPreview.Click, AddressOf ShowFullScreenPreview

    End Sub

    ''' <summary>
    ''' The watermark is decided before ExportImage so the preview is rendered with it. The flag
    ''' stays set afterwards and applies to later exports as well.
    ''' </summary>
    Private Sub ShowFullScreenPreview(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'lets create a preview file name
        Dim sPreviewImage As String = IO.Path.GetTempFileName
        ' GetTempFileName creates an empty file, which is removed so it is not left in the temp
        ' folder. Only its name is reused, e.g. tmp5.tmp becomes tmp5.tmp.bmp.
        IO.File.Delete(sPreviewImage)
        sPreviewImage = sPreviewImage & ".bmp"

        'lets check is the utility is registered 
        If STICApplicationLibrary.STRegistration_x_.IsRegistered = False Then
            InfoShowWatermark = True
        Else
            InfoShowWatermark = False
        End If

        ExportImage(sPreviewImage)

        'Now show the window
        If IO.File.Exists(sPreviewImage) = True Then
            Dim fsp As New FullScreenPreview
            fsp.setSource(sPreviewImage)
            fsp.Owner = Window.GetWindow(Me)
            fsp.ShowDialog()
            ' ShowDialog is modal, so the file is only deleted after the window closes.
            IO.File.Delete(sPreviewImage)
        End If
    End Sub

    'Exports the image to a file
    Public Sub ExportImage(ByVal sFile As String)
        CurrentComponent.ExportImage(sFile)
    End Sub

    'Exports the thumbnail
    Public Function ExportThumbnail() As String
        Return CurrentComponent.ExportThumbnail()
    End Function

    'Draws the Component when called
    Public Sub DrawComponent()
        CurrentComponent.DrawComponent()
    End Sub
End Class
