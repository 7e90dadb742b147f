' A WPF templated control that previews an image chosen by path. Setting InfoFile, directly or
' through BrowseForFile, runs InfoFilePropertyChanged. That callback loads the picture into
' InfoImageSource and clears InfoBlankPreviewText. The control's template supplies the visuals and
' a PART_ExpandView button, and clicking that button opens FullScreenPreview as a modal dialog for
' the same path. All displayed state is kept in dependency properties, so bound elements are
' notified whenever it changes.
Imports System.Windows.Controls
Imports System.Windows
Imports STICLibrary
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.Runtime.InteropServices.ComTypes

'''<summary>
'''A control that can display either an image
''' </summary>
Public Class ImagePreview
    Inherits Control


#Region " Public Properties "

    ''' <summary>
    ''' ImageSource
    ''' </summary>
    Public Shared ReadOnly InfoImageSourceProperty As _
            DependencyProperty = DependencyProperty.Register("ImageSource", _
            GetType(ImageSource), GetType(ImagePreview), _
            New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' ImageSource
    ''' </summary>
    <Category("Common Properties"), _
    Description("ImageSource"), DisplayName("ImageSource")> _
    Public Property InfoImageSource() As System.Windows.Media.ImageSource
        Get
            Return Me.GetValue(ImagePreview.InfoImageSourceProperty)
        End Get
        Set(ByVal value As System.Windows.Media.ImageSource)
            Me.SetValue(ImagePreview.InfoImageSourceProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' File
    ''' </summary>
    Public Shared ReadOnly InfoFileProperty As _
            DependencyProperty = DependencyProperty.Register("File", _
            GetType(String), GetType(ImagePreview), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender, AddressOf InfoFilePropertyChanged))


    '''<summary>
    ''' Called when [image file property changed].
    '''</summary>
    '''<param name="d">The d.</param>
    '''<param name="e">The e.</param>
    Private Shared Sub InfoFilePropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' The comparison is late-bound, so a Nothing value is treated like the empty string and
        ' both clear the image. Any other value, such as a path to a .png file, is passed to
        ' STImage.LoadImage.
        If e.NewValue <> String.Empty Then
            CType(d, ImagePreview).InfoImageSource = STImage.LoadImage(CStr(e.NewValue), False, True)
            ' The blank-preview text is cleared whenever a non-empty path is set. Clearing the
            ' file does not restore that text, so callers must reset it themselves.
            CType(d, ImagePreview).InfoBlankPreviewText = String.Empty
        Else
            CType(d, ImagePreview).InfoImageSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' File
    ''' </summary>
    <Category("Common Properties"), _
    Description("File"), DisplayName("File")> _
    Public Property InfoFile() As String
        Get
            Return Me.GetValue(ImagePreview.InfoFileProperty)
        End Get
        Set(ByVal value As String)
            ' WPF skips the change callback when the new value equals the old one, so assigning
            ' the same path again does not reload the image.
            Me.SetValue(ImagePreview.InfoFileProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' Caption
    ''' </summary>
    Public Shared ReadOnly InfoCaptionProperty As _
            DependencyProperty = DependencyProperty.Register("Caption", _
            GetType(String), GetType(ImagePreview), _
            New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' Caption
    ''' </summary>
    <Category("Common Properties"), _
    Description("Caption"), DisplayName("Caption")> _
    Public Property InfoCaption() As String
        Get
            Return Me.GetValue(ImagePreview.InfoCaptionProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(ImagePreview.InfoCaptionProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' BlankPreviewText
    ''' </summary>
    Public Shared ReadOnly InfoBlankPreviewTextProperty As _
            DependencyProperty = DependencyProperty.Register("BlankPreviewText", _
            GetType(String), GetType(ImagePreview), _
            New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' BlankPreviewText
    ''' </summary>
    <Category("Common Properties"), _
    Description("BlankPreviewText"), DisplayName("BlankPreviewText")> _
    Public Property InfoBlankPreviewText() As String
        Get
            Return Me.GetValue(ImagePreview.InfoBlankPreviewTextProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(ImagePreview.InfoBlankPreviewTextProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' ImageFullScreen: whether the preview offers its full-screen view.
    ''' </summary>
    Public Shared ReadOnly InfoImageFullScreenProperty As _
            DependencyProperty = DependencyProperty.Register("ImageFullScreen", _
            GetType(Boolean), GetType(ImagePreview), _
            New FrameworkPropertyMetadata(True))
    ''' <summary>
    ''' Defaults to True. Unlike File, this property has no change callback in this class.
    ''' </summary>
    <Category("Common Properties"), _
    Description("ImageFullScreen"), DisplayName("ImageFullScreen")> _
    Public Property InfoImageFullScreen() As Boolean
        Get
            Return Me.GetValue(ImagePreview.InfoImageFullScreenProperty)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(ImagePreview.InfoImageFullScreenProperty, value)
        End Set
    End Property


#End Region


    ''' <summary>
    ''' The button found in the applied template; it is reassigned on each OnApplyTemplate.
    ''' </summary>
    Private expandView As Button

    Sub New()
    End Sub
    ''' <summary>
    ''' Runs once, before the type is first used. Overriding DefaultStyleKey makes WPF look up the
    ''' default style, and with it the template, keyed by ImagePreview instead of Control.
    ''' </summary>
    Shared Sub New()
        Dim t As Type = GetType(ImagePreview)
        DefaultStyleKeyProperty.OverrideMetadata(t, New FrameworkPropertyMetadata(t))
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ' The template is expected to contain a Button named PART_ExpandView. TryCast returns
        ' Nothing if that part is missing or is of another type.
        expandView = TryCast(GetTemplateChild("PART_ExpandView"), Button)
        AddHandler expandView.Click, AddressOf ShowFullScreen

    End Sub

    Private Sub ShowFullScreen(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' File.Exists returns False for Nothing or an empty path, so those cases fall through to
        ' the next test, which guards against Nothing.
        If System.IO.File.Exists(Me.InfoFile) Then
            Dim fs As New FullScreenPreview
            fs.setSource(Me.InfoFile)
            ' Making the hosting window the owner keeps the dialog above it. ShowDialog blocks
            ' until the dialog closes.
            fs.Owner = Window.GetWindow(Me)
            fs.ShowDialog()
        ElseIf Me.InfoFile IsNot Nothing AndAlso Me.InfoFile.StartsWith("http://") Then
            Dim fs As New FullScreenPreview
            fs.setSource(Me.InfoFile)
            fs.Owner = Window.GetWindow(Me)
            fs.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick an image with the Windows Forms open dialog. On OK, the path is assigned
    ''' to InfoFile, which loads it through InfoFilePropertyChanged, and the same path is returned.
    ''' Cancelling leaves InfoFile unchanged and returns Nothing.
    ''' </summary>
    Public Function BrowseForFile(ByVal fForm As Object) As String
        Dim openDialog As New Windows.Forms.OpenFileDialog
        openDialog.Filter = "Image Files (*.png, *.gif, *.jpg, *.bmp, *.jpeg, *.jpe, *.cur, *ico, *.tif, *.tiff)|*.png;*.gif;*.jpg;*.bmp;*.jpeg;*.jpe;*.cur;*.ico;*.tif;*.tiff"
        Dim result As Windows.Forms.DialogResult = openDialog.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            InfoFile = openDialog.FileName
            Return openDialog.FileName
        End If

        Return Nothing
    End Function

End Class
