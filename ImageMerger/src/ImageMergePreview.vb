' Renders a live preview of one image laid over another in a templated WPF control, and exports
' the composite to a file, a base64 PNG or a modal preview window. Settings live in dependency
' properties whose wrappers call DrawMerge to bind, size and place the overlay image, or DrawBrush
' to rebuild its gradient opacity mask. OnApplyTemplate must run first to fetch the named template
' parts that both drawing methods work on, and LayoutUpdated redraws whenever the canvas size
' changes. SettingsToXML and SettingsFromXML carry the settings through a flat tag string, and the
' export methods redraw at the base bitmap's pixel size before capturing the canvas.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System
Imports System.IO
Imports System.Xaml

''' <summary>
'''  ImageMergePreview
''' </summary>
Public Class ImageMergePreview
	Inherits Control


#Region " Dependency Properties "

	''' <summary>InfoImageSourceProperty
	''' </summary>
	Public Shared ReadOnly InfoImageSourceProperty As DependencyProperty = DependencyProperty.Register("InfoImageSource", GetType(ImageSource), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoImageMergeProperty
	''' </summary>
	Public Shared ReadOnly InfoImageMergeProperty As DependencyProperty = DependencyProperty.Register("InfoImageMerge", GetType(ImageSource), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoMergeAreaTypeProperty
	''' </summary>
	Public Shared ReadOnly InfoMergeAreaTypeProperty As DependencyProperty = DependencyProperty.Register("InfoMergeAreaType", GetType(Short), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoGradientTypeProperty
	''' </summary>
	Public Shared ReadOnly InfoGradientTypeProperty As DependencyProperty = DependencyProperty.Register("InfoGradientType", GetType(Short), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoStartIntensityProperty
	''' </summary>
	Public Shared ReadOnly InfoStartIntensityProperty As DependencyProperty = DependencyProperty.Register("InfoStartIntensity", GetType(Short), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoEndIntensityProperty
	''' </summary>
	Public Shared ReadOnly InfoEndIntensityProperty As DependencyProperty = DependencyProperty.Register("InfoEndIntensity", GetType(Short), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoStartingPointProperty
	''' </summary>
	Public Shared ReadOnly InfoStartingPointProperty As DependencyProperty = DependencyProperty.Register("InfoStartingPoint", GetType(Point), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoEndingPointProperty
	''' </summary>
	Public Shared ReadOnly InfoEndingPointProperty As DependencyProperty = DependencyProperty.Register("InfoEndingPoint", GetType(Point), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoCustomWidthProperty
	''' </summary>
	Public Shared ReadOnly InfoCustomWidthProperty As DependencyProperty = DependencyProperty.Register("InfoCustomWidth", GetType(Int64), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoCustomHeightProperty
	''' </summary>
	Public Shared ReadOnly InfoCustomHeightProperty As DependencyProperty = DependencyProperty.Register("InfoCustomHeight", GetType(Int64), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoHorizontalAlignProperty
	''' </summary>
	Public Shared ReadOnly InfoHorizontalAlignProperty As DependencyProperty = DependencyProperty.Register("InfoHorizontalAlign", GetType(HorizontalAlignment), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoVerticalAlignProperty
	''' </summary>
	Public Shared ReadOnly InfoVerticalAlignProperty As DependencyProperty = DependencyProperty.Register("InfoVerticalAlign", GetType(VerticalAlignment), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoHorizontalPaddingProperty
	''' </summary>
	Public Shared ReadOnly InfoHorizontalPaddingProperty As DependencyProperty = DependencyProperty.Register("InfoHorizontalPadding", GetType(Int64), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoCaptionProperty
	''' </summary>
	Public Shared ReadOnly InfoCaptionProperty As DependencyProperty = DependencyProperty.Register("InfoCaption", GetType(String), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoShowWatermarkProperty
	''' </summary>
	Public Shared ReadOnly InfoShowWatermarkProperty As DependencyProperty = DependencyProperty.Register("InfoShowWatermark", GetType(Boolean), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoVerticalPaddingProperty
	''' </summary>
	Public Shared ReadOnly InfoVerticalPaddingProperty As DependencyProperty = DependencyProperty.Register("InfoVerticalPadding", GetType(Int64), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoImageSizeTypeProperty
	''' </summary>
	Public Shared ReadOnly InfoImageSizeTypeProperty As DependencyProperty = DependencyProperty.Register("InfoImageSizeType", GetType(Int64), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing))

	''' <summary>InfoFileProperty
	''' </summary>
	Public Shared ReadOnly InfoFileProperty As DependencyProperty = DependencyProperty.Register("InfoFile", GetType(String), GetType(ImageMergePreview), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender, AddressOf OnPropertyChanged))


#End Region ' Dependency Properties


#Region " Constructor "

	''' <summary>
	''' Points the default style key at this type, so the control's template comes from a style
	''' keyed by ImageMergePreview and must supply the named parts read in OnApplyTemplate.
	''' </summary>
	Shared Sub New()

		DefaultStyleKeyProperty.OverrideMetadata(GetType(ImageMergePreview), New FrameworkPropertyMetadata(GetType(ImageMergePreview)))

	End Sub

	Sub New()
		' Starts the size cache empty so the first layout pass with a readable canvas size always
		' differs from it and triggers a redraw.
		myLastPreviewCanvasSize = String.Empty
	End Sub

#End Region ' Constructor


#Region " Enum "

#End Region ' Enum


#Region " Public properties "

	''' <summary>
	''' Each wrapper setter stores the value and then redraws; values set on the dependency property
	''' directly, as by a binding, a style or SetValue, bypass the wrapper and redraw nothing until
	''' the next DrawMerge or DrawBrush call.
	''' </summary>
	<DisplayName("ImageSource")> _
	<Description("ImageSource")> _
	<Category("Common Properties")> _
	Public Property InfoImageSource As ImageSource
		Get
			Return GetValue(InfoImageSourceProperty)
		End Get
		Set(value As ImageSource)
			SetValue(InfoImageSourceProperty, value)
			DrawMerge()
		End Set
	End Property

	<Description("ImageMerge")> _
	<DisplayName("ImageMerge")> _
	<Category("Common Properties")> _
	Public Property InfoImageMerge As ImageSource
		Get
			Return GetValue(InfoImageMergeProperty)
		End Get
		Set(value As ImageSource)
			SetValue(InfoImageMergeProperty, value)
			DrawMerge()
		End Set
	End Property

	<DisplayName("MergeAreaType")> _
	<Description("MergeAreaType")> _
	<Category("Common Properties")> _
	Public Property InfoMergeAreaType As Short
		Get
			Return GetValue(InfoMergeAreaTypeProperty)
		End Get
		Set(value As Short)
			SetValue(InfoMergeAreaTypeProperty, value)
			DrawMerge()
		End Set
	End Property

	''' <summary>
	''' Gradient settings rebuild only the opacity mask through DrawBrush; a value of 1 selects the
	''' radial brush and any other value the linear one.
	''' </summary>
	<Description("GradientType")> _
	<DisplayName("GradientType")> _
	<Category("Common Properties")> _
	Public Property InfoGradientType As Short
		Get
			Return GetValue(InfoGradientTypeProperty)
		End Get
		Set(value As Short)
			SetValue(InfoGradientTypeProperty, value)
			DrawBrush()
		End Set
	End Property

	''' <summary>
	''' Used as the alpha byte of the mask's first gradient stop, so it must lie in 0 to 255: 0
	''' leaves the overlay transparent at that end, 255 fully visible.
	''' </summary>
	<Description("StartIntensity")> _
	<DisplayName("StartIntensity")> _
	<Category("Common Properties")> _
	Public Property InfoStartIntensity As Short
		Get
			Return GetValue(InfoStartIntensityProperty)
		End Get
		Set(value As Short)
			SetValue(InfoStartIntensityProperty, value)
			DrawBrush()
		End Set
	End Property

	<Description("EndIntensity")> _
	<DisplayName("EndIntensity")> _
	<Category("Common Properties")> _
	Public Property InfoEndIntensity As Short
		Get
			Return GetValue(InfoEndIntensityProperty)
		End Get
		Set(value As Short)
			SetValue(InfoEndIntensityProperty, value)
			DrawBrush()
		End Set
	End Property

	<DisplayName("StartingPoint")> _
	<Description("StartingPoint")> _
	<Category("Common Properties")> _
	Public Property InfoStartingPoint As Point
		Get
			' Returns the origin point (0,0) when no value is stored, instead of failing the cast.
			Dim v = GetValue(InfoStartingPointProperty)
			If v Is Nothing Then
				Return New Point
			Else
				Return CType(v, Windows.Point)
			End If
		End Get
		Set(value As Point)
			SetValue(InfoStartingPointProperty, value)
			DrawBrush()
		End Set
	End Property

	<DisplayName("EndingPoint")> _
	<Description("EndingPoint")> _
	<Category("Common Properties")> _
	Public Property InfoEndingPoint As Point
		Get
			Dim v = GetValue(InfoEndingPointProperty)
			If v Is Nothing Then
				Return New Point
			Else
				Return CType(v, Windows.Point)
			End If
		End Get
		Set(value As Point)
			SetValue(InfoEndingPointProperty, value)
			DrawBrush()
		End Set
	End Property

	''' <summary>
	''' Measured in the overlay's natural units: DrawMerge multiplies it by the display ratio when
	''' MergeAreaType is 3.
	''' </summary>
	<DisplayName("CustomWidth")> _
	<Description("CustomWidth")> _
	<Category("Common Properties")> _
	Public Property InfoCustomWidth As Int64
		Get
			Return GetValue(InfoCustomWidthProperty)
		End Get
		Set(value As Int64)
			SetValue(InfoCustomWidthProperty, value)
			DrawMerge()
		End Set
	End Property

	<DisplayName("CustomHeight")> _
	<Description("CustomHeight")> _
	<Category("Common Properties")> _
	Public Property InfoCustomHeight As Int64
		Get
			Return GetValue(InfoCustomHeightProperty)
		End Get
		Set(value As Int64)
			SetValue(InfoCustomHeightProperty, value)
			DrawMerge()
		End Set
	End Property

	''' <summary>
	''' Left, Center and Right place the overlay in DrawMerge; Stretch matches no case there and is
	''' written to XML as Left.
	''' </summary>
	<DisplayName("HorizontalAlign")> _
	<Description("HorizontalAlign")> _
	<Category("Common Properties")> _
	Public Property InfoHorizontalAlign As HorizontalAlignment
		Get
			Return GetValue(InfoHorizontalAlignProperty)
		End Get
		Set(value As HorizontalAlignment)
			SetValue(InfoHorizontalAlignProperty, value)
			DrawMerge()
		End Set
	End Property

	<DisplayName("VerticalAlign")> _
	<Description("VerticalAlign")> _
	<Category("Common Properties")> _
	Public Property InfoVerticalAlign As VerticalAlignment
		Get
			Return GetValue(InfoVerticalAlignProperty)
		End Get
		Set(value As VerticalAlignment)
			SetValue(InfoVerticalAlignProperty, value)
			DrawMerge()
		End Set
	End Property

	<DisplayName("HorizontalPadding")> _
	<Description("HorizontalPadding")> _
	<Category("Common Properties")> _
	Public Property InfoHorizontalPadding As Int64
		Get
			Return GetValue(InfoHorizontalPaddingProperty)
		End Get
		Set(value As Int64)
			SetValue(InfoHorizontalPaddingProperty, value)
			DrawMerge()
		End Set
	End Property

	''' <summary>
	''' Neither Caption nor ShowWatermark redraws on change; ShowWatermark only takes effect on the
	''' next DrawMerge.
	''' </summary>
	<DisplayName("Caption")> _
	<Description("Caption")> _
	<Category("Common Properties")> _
	Public Property InfoCaption As String
		Get
			Return GetValue(InfoCaptionProperty)
		End Get
		Set(value As String)
			SetValue(InfoCaptionProperty, value)
		End Set
	End Property

	<DisplayName("ShowWatermark")> _
	<Description("ShowWatermark")> _
	<Category("Common Properties")> _
	Public Property InfoShowWatermark As Boolean
		Get
			Return GetValue(InfoShowWatermarkProperty)
		End Get
		Set(value As Boolean)
			SetValue(InfoShowWatermarkProperty, value)
		End Set
	End Property

	<DisplayName("VerticalPadding")> _
	<Description("VerticalPadding")> _
	<Category("Common Properties")> _
	Public Property InfoVerticalPadding As Int64
		Get
			Return GetValue(InfoVerticalPaddingProperty)
		End Get
		Set(value As Int64)
			SetValue(InfoVerticalPaddingProperty, value)
			DrawMerge()
		End Set
	End Property

	''' <summary>
	''' A value of 1 makes DrawMerge show InfoImageSource as the overlay and InfoImageMerge as the
	''' base; any other value shows them the other way round.
	''' </summary>
	<DisplayName("ImageSizeType")> _
	<Description("ImageSizeType")> _
	<Category("Common Properties")> _
	Public Property InfoImageSizeType As Int64
		Get
			Return GetValue(InfoImageSizeTypeProperty)
		End Get
		Set(value As Int64)
			SetValue(InfoImageSizeTypeProperty, value)
			DrawMerge()
		End Set
	End Property

	''' <summary>
	''' The setter itself draws nothing; the change callback registered for InfoFile loads the file
	''' into InfoImageSource, whose setter then runs DrawMerge.
	''' </summary>
	<DisplayName("File")> _
	<Description("File")> _
	<Category("Common Properties")> _
	Public Property InfoFile As String
		Get
			Return GetValue(InfoFileProperty)
		End Get
		Set(value As String)
			SetValue(InfoFileProperty, value)
		End Set
	End Property

#End Region ' Public properties


#Region " Private Properties "

	''' <summary>
	''' An empty new path leaves the current image in place; any other value is loaded and assigned
	''' through the InfoImageSource wrapper, so the preview redraws.
	''' </summary>
	Private Shared Sub OnPropertyChanged(ByVal obj As DependencyObject, ByVal args As DependencyPropertyChangedEventArgs)
		If args.NewValue <> String.Empty Then
			CType(obj, ImageMergePreview).InfoImageSource = STICLibrary.STImage.LoadImage(args.NewValue, False, True)
		End If
	End Sub

#End Region ' Private Properties


#Region " Public Functions "

	''' <summary>
	''' Writes each setting as a one-line tag inside ImageData, using the tag names that
	''' SettingsFromXML looks up; the values are not escaped, and alignment is stored as a word
	''' rather than the enum number.
	''' </summary>
	Public Function SettingsToXML() As String
		Dim sHAlignment As String = "Left"
		If Me.InfoHorizontalAlign = Windows.HorizontalAlignment.Center Then sHAlignment = "Center"
		If Me.InfoHorizontalAlign = Windows.HorizontalAlignment.Right Then sHAlignment = "Right"

		Dim sVAlignment As String = "Top"
		' Compares against the VerticalAlignment numbers, where Top is 0, Center 1 and Bottom 2;
		' Stretch (3) is written as Top.
		If Me.InfoVerticalAlign = 1 Then sVAlignment = "Center"
		If Me.InfoVerticalAlign = 2 Then sVAlignment = "Bottom"

		Dim SB = New Text.StringBuilder("<ImageData>")
		SB.AppendLine()
		SB.AppendLine("<!-- settings -->")
		' The Width tag holds InfoCustomHeight and the Height tag InfoCustomWidth; SettingsFromXML
		' reads them back the same crossed way, so a round trip restores each property to its own
		' value.
		SB.AppendLine("<Width>" & Me.InfoCustomHeight & "</Width>")
		SB.AppendLine("<Height>" & Me.InfoCustomWidth & "</Height>")
		' The invariant culture writes the point as X,Y with a dot for decimals, for example
		' 0.5,1, whatever the user's locale.
		SB.AppendLine("<EndingPoint>" & Me.InfoEndingPoint.ToString(Globalization.CultureInfo.InvariantCulture) & "</EndingPoint>")
		SB.AppendLine("<EndIntensity>" & Me.InfoEndIntensity & "</EndIntensity>")
		SB.AppendLine("<GradientType>" & Me.InfoGradientType & "</GradientType>")
		SB.AppendLine("<HorizontalAlignment>" & sHAlignment & "</HorizontalAlignment>")
		SB.AppendLine("<HorizontalPadding>" & Me.InfoHorizontalPadding & "</HorizontalPadding>")
		SB.AppendLine("<MergeAreaType>" & Me.InfoMergeAreaType & "</MergeAreaType>")
		SB.AppendLine("<StartingPoint>" & Me.InfoStartingPoint.ToString(Globalization.CultureInfo.InvariantCulture) & "</StartingPoint>")
		SB.AppendLine("<StartingIntensity>" & Me.InfoStartIntensity & "</StartingIntensity>")
		SB.AppendLine("<VerticalAlignment>" & sVAlignment & "</VerticalAlignment>")
		SB.AppendLine("<VerticalPadding>" & Me.InfoVerticalPadding & "</VerticalPadding>")
		SB.AppendLine("<ImageSizeType>" & Me.InfoImageSizeType & "</ImageSizeType>")
		SB.AppendLine("</ImageData>")

		Return SB.ToString
	End Function
	''' <summary>
	''' Returns the text between the first opening tag and the closing tag after it, matching
	''' case-insensitively. For sXML "&lt;W&gt;5&lt;/W&gt;" and tag "W", the first split leaves
	''' "5&lt;/W&gt;" and the second "5". Because the whole tag with its angle brackets is matched,
	''' StartingPoint never hits StartingIntensity. A missing opening tag leaves Split with one
	''' part, so index 1 throws.
	''' </summary>
	Public Function Fast_GetInnerText(sXML As String, sTagNoArrows As String) As String
		Dim sRet As String = Split(sXML, "<" & sTagNoArrows & ">", , CompareMethod.Text)(1)
		sRet = Split(sRet, "</" & sTagNoArrows & ">", , CompareMethod.Text)(0)

		Return sRet
	End Function
	''' <summary>
	''' Each value is assigned through its wrapper, so every line redraws with a half-applied state;
	''' the final DrawBrush and DrawMerge draw once with everything set. A missing tag or text that
	''' does not convert to the property type throws and stops loading partway.
	''' </summary>
	Public Sub SettingsFromXML(sXml As String)

		Dim sHAlignment As String = "Left"
		Dim sVAlignment As String = "Top"

		' The extracted text converts implicitly to the property's numeric type, so "12" becomes
		' 12, "12.5" is rounded and non-numeric text throws.
		InfoCustomHeight = Fast_GetInnerText(sXml, "Width")
		InfoCustomWidth = Fast_GetInnerText(sXml, "Height")
		' Points are read in the invariant culture, matching the X,Y form written by SettingsToXML.
		InfoEndingPoint = Windows.Point.Parse(Fast_GetInnerText(sXml, "EndingPoint"))
		InfoEndIntensity = Fast_GetInnerText(sXml, "EndIntensity")
		InfoGradientType = Fast_GetInnerText(sXml, "GradientType")
		sHAlignment = Fast_GetInnerText(sXml, "HorizontalAlignment")
		InfoHorizontalPadding = Fast_GetInnerText(sXml, "HorizontalPadding")
		InfoMergeAreaType = Fast_GetInnerText(sXml, "MergeAreaType")
		InfoStartingPoint = Windows.Point.Parse(Fast_GetInnerText(sXml, "StartingPoint"))
		InfoStartIntensity = Fast_GetInnerText(sXml, "StartingIntensity")
		sVAlignment = Fast_GetInnerText(sXml, "VerticalAlignment")
		InfoVerticalPadding = Fast_GetInnerText(sXml, "VerticalPadding")
		InfoImageSizeType = Fast_GetInnerText(sXml, "ImageSizeType")

		' Alignment words other than these leave the current alignment unchanged.
		If sHAlignment = "Center" Then Me.InfoHorizontalAlign = Windows.HorizontalAlignment.Center
		If sHAlignment = "Right" Then Me.InfoHorizontalAlign = Windows.HorizontalAlignment.Right
		If sHAlignment = "Left" Then Me.InfoHorizontalAlign = Windows.HorizontalAlignment.Left

		If sVAlignment = "Center" Then Me.InfoVerticalAlign = 1
		If sVAlignment = "Bottom" Then Me.InfoVerticalAlign = 2
		If sVAlignment = "Top" Then Me.InfoVerticalAlign = 0

		DrawBrush()
		DrawMerge()
	End Sub
	''' <summary>
	''' Fetches the template parts by name; any part the template lacks becomes Nothing, which
	''' DrawBrush checks for and DrawMerge catches as an exception.
	''' </summary>
	Public Overrides Sub OnApplyTemplate()
		MyBase.OnApplyTemplate()

		Me.myCanvasAll = TryCast(GetTemplateChild("myCanvasAll"), Controls.Canvas)
		Me.myImgMerge = TryCast(GetTemplateChild("myImgMerge"), Controls.Image)
		Me.myImgWatermark = TryCast(GetTemplateChild("myImgWatermark"), Controls.Image)
		Me.myImgSource = TryCast(GetTemplateChild("myImgSource"), Controls.Image)
		Me.myImgWatermark2 = TryCast(GetTemplateChild("myImgWatermark2"), Controls.Image)
		Me.myBtnExport = TryCast(GetTemplateChild("myBtnExport"), Controls.Button)
		' The template must supply myBtnExport, since the handler is attached without a check for
		' Nothing.
		AddHandler Me.myBtnExport.Click, AddressOf btnExport_Click

	End Sub

	''' <summary>
	''' Exports the composite to a temporary PNG, restores the on-screen canvas layout that
	''' ExportImage changed, and shows the file in a modal preview before deleting it.
	''' </summary>
	Private Sub btnExport_Click(sender As Object, e As RoutedEventArgs)
		' GetTempFileName creates an empty file to reserve a unique name; it is deleted and .png
		' appended so SaveCanvas picks the PNG encoder from the last three characters.
		Dim s As String = System.IO.Path.GetTempFileName
		System.IO.File.Delete(s)
		s += ".png"
		Me.ExportImage(s)
		' ExportImage pinned the canvas to the top left at the bitmap's pixel size; these lines
		' recentre it and bind its size back to the displayed source image, replacing the fixed
		' values.
		myCanvasAll.HorizontalAlignment = Windows.HorizontalAlignment.Center
		myCanvasAll.VerticalAlignment = Windows.VerticalAlignment.Center
		Dim bindW As New System.Windows.Data.Binding("ActualWidth")
		bindW.Source = myImgSource
		myCanvasAll.SetBinding(Controls.Canvas.WidthProperty, bindW)
		Dim bindH As New System.Windows.Data.Binding("ActualHeight")
		bindH.Source = myImgSource
		myCanvasAll.SetBinding(Controls.Canvas.HeightProperty, bindH)
		' ExportImage returns without writing when myImgMerge has no source, so the dialog opens
		' only when a file was produced.
		If System.IO.File.Exists(s) Then
			Dim dlg As New FullScreenPreview
			dlg.setSource(s)
			dlg.Owner = Windows.Window.GetWindow(Me)
			dlg.ShowDialog()
			' ShowDialog blocks until the preview closes, so the file is removed only afterwards.
			System.IO.File.Delete(s)
		End If
	End Sub

	''' <summary>
	''' Rebuilds the overlay's opacity mask from the gradient settings. Only the alpha of each stop
	''' counts in an opacity mask, so the stops are black with alpha taken from the start and end
	''' intensity, fading the overlay between those levels.
	''' </summary>
	Sub DrawBrush()

		' Before OnApplyTemplate there is no overlay image to mask yet.
		If Me.myImgWatermark Is Nothing Then Exit Sub

		' Brush coordinates use the default relative mapping, so points run from 0 to 1 across the
		' overlay's bounds.
		If InfoGradientType = 1 Then

			Dim windBrush As New RadialGradientBrush
			windBrush.Center = InfoStartingPoint
			' The radii are twice the ending point, so an ending point of (0.25,0.5) gives a
			' radius of 0.5 across and 1 down.
			windBrush.RadiusX = Me.InfoEndingPoint.X * 2
			windBrush.RadiusY = Me.InfoEndingPoint.Y * 2
			windBrush.GradientStops.Add(New GradientStop(Windows.Media.Color.FromArgb(InfoStartIntensity, 0, 0, 0), 0))
			windBrush.GradientStops.Add(New GradientStop(Windows.Media.Color.FromArgb(InfoEndIntensity, 0, 0, 0), 1))
			myImgWatermark.OpacityMask = windBrush
		Else
			' Linear gradient from the starting to the ending point; for example (0,0) to (1,0)
			' fades from left to right.
			Dim windBrush As New LinearGradientBrush
			windBrush.StartPoint = Me.InfoStartingPoint
			windBrush.EndPoint = Me.InfoEndingPoint
			windBrush.GradientStops.Add(New GradientStop(Windows.Media.Color.FromArgb(InfoStartIntensity, 0, 0, 0), 0))
			windBrush.GradientStops.Add(New GradientStop(Windows.Media.Color.FromArgb(InfoEndIntensity, 0, 0, 0), 1))
			myImgWatermark.OpacityMask = windBrush
		End If

	End Sub
	Sub DrawMerge()

		' Any failure in this method, such as a missing template part or an image without a
		' source, is caught and ignored, leaving whatever sizes and margins were set before it.
		Try

			'carico le immagini
			If InfoImageSizeType = 1 Then

				'Bind
				Dim bindImgMergeForSource As New System.Windows.Data.Binding("InfoImageSource")
				' Size type 1: the overlay shows InfoImageSource while the base and the source
				' image show InfoImageMerge; the bindings follow later property changes without
				' another call here.
				bindImgMergeForSource.Source = Me
				myImgWatermark.SetBinding(Controls.Image.SourceProperty, bindImgMergeForSource)

				Dim bind1 As New System.Windows.Data.Binding("InfoImageMerge")
				bind1.Source = Me
				myImgMerge.SetBinding(Controls.Image.SourceProperty, bind1)
				Dim bind2 As New System.Windows.Data.Binding("InfoImageMerge")
				bind2.Source = Me
				myImgSource.SetBinding(Controls.Image.SourceProperty, bind2)
			Else

				'Bind
				Dim bindImgMergeForSource As New System.Windows.Data.Binding("InfoImageMerge")
				' Otherwise the overlay shows InfoImageMerge and the base and source image show
				' InfoImageSource.
				bindImgMergeForSource.Source = Me
				myImgWatermark.SetBinding(Controls.Image.SourceProperty, bindImgMergeForSource)

				Dim bind1 As New System.Windows.Data.Binding("InfoImageSource")
				bind1.Source = Me
				myImgMerge.SetBinding(Controls.Image.SourceProperty, bind1)
				Dim bind2 As New System.Windows.Data.Binding("InfoImageSource")
				bind2.Source = Me
				myImgSource.SetBinding(Controls.Image.SourceProperty, bind2)
			End If

			' Natural sizes of the base and the overlay, rounded to whole units by the Int64
			' conversion.
			Dim imgMergeHeight As Int64 = myImgMerge.Source.Height
			Dim imgMergeWidth As Int64 = myImgMerge.Source.Width
			Dim imgMergeAreaHeight As Int64 = myImgWatermark.Source.Height
			Dim imgMergeAreaWidth As Int64 = myImgWatermark.Source.Width

			' Display ratio of the base image, shown size over natural size. A base 1000 wide
			' shown 500 wide gives 0.5, and a 400-wide overlay then gets newWidth 200, keeping
			' both images at the same scale.
			Dim imgHeightRatio As Double = myImgMerge.ActualHeight / imgMergeHeight
			Dim imgWidthRatio As Double = myImgMerge.ActualWidth / imgMergeWidth

			Dim newHeight As Int64 = imgMergeAreaHeight * imgHeightRatio
			Dim newWidth As Int64 = imgMergeAreaWidth * imgWidthRatio


			' MergeAreaType picks the overlay size: 0 its own scaled size, 1 stretched to the
			' base, 2 fitted uniformly inside the base's box, 3 the custom size scaled; other
			' values leave the previous size.
			Select Case Me.InfoMergeAreaType

				Case 0 'Image size
					myImgWatermark.Stretch = Stretch.Fill
					myImgWatermark.Height = newHeight
					myImgWatermark.Width = newWidth

				Case 1 'Source image
					myImgWatermark.Stretch = Stretch.Fill
					' Copies the base's Height and Width properties, not the ActualHeight and
					' ActualWidth used for the ratios.
					myImgWatermark.Height = myImgMerge.Height
					myImgWatermark.Width = myImgMerge.Width

				Case 2 'Uniform
					myImgWatermark.Stretch = Stretch.Uniform
					myImgWatermark.Height = myImgMerge.Height
					myImgWatermark.Width = myImgMerge.Width


				Case 3 'Custom
					myImgWatermark.Stretch = Stretch.Fill
					' Custom sizes are in natural units: a custom width of 300 at ratio 0.5 gives
					' 150.
					newHeight = Me.InfoCustomHeight * imgHeightRatio
					newWidth = Me.InfoCustomWidth * imgWidthRatio
					myImgWatermark.Height = newHeight
					myImgWatermark.Width = newWidth

			End Select

			'watermark SL
			If Me.InfoShowWatermark Then
				' The second watermark is 20 less than the base's natural width, leaving 10 on
				' each side, up to a cap of 256; the two rules meet at 276, where 276 minus 20 is
				' 256. A base 200 wide gives 180, which at ratio 0.5 becomes 90 with a 5-unit
				' margin.
				If imgMergeWidth < 276 Then
					myImgWatermark2.Width = imgMergeWidth - 20
				Else
					myImgWatermark2.Width = 256
				End If
				myImgWatermark2.Width = myImgWatermark2.Width * (imgWidthRatio)
				myImgWatermark2.Margin = New Thickness(10 * imgWidthRatio, 10 * imgHeightRatio, 0, 0)
				myImgWatermark2.Visibility = Windows.Visibility.Visible
			Else
				myImgWatermark2.Visibility = Windows.Visibility.Collapsed
			End If

			' The overlay is placed by its left and top margins, computed from alignment and
			' padding; the right and bottom margins stay 0.
			Dim nuovoMergin As New Thickness(0)
			If Not (Me.InfoHorizontalPadding = 0) Then
				' Modes 0 and 3 give the overlay its own size, so it is moved inside the base.
				' With the base 500 wide, the overlay 200 and padding 10, Center gives (250 - 100)
				' + 10 = 160 and Right gives 500 - 200 - 10 = 290.
				If Me.InfoMergeAreaType = 0 OrElse Me.InfoMergeAreaType = 3 Then
					Select Case Me.InfoHorizontalAlign
						Case Windows.HorizontalAlignment.Left
							nuovoMergin.Left = 0 + Me.InfoHorizontalPadding
						Case Windows.HorizontalAlignment.Center
							nuovoMergin.Left = (myImgMerge.Width / 2) - (newWidth / 2) + Me.InfoHorizontalPadding
						Case Windows.HorizontalAlignment.Right
							nuovoMergin.Left = myImgMerge.Width - newWidth - Me.InfoHorizontalPadding
					End Select
				Else
					' Modes 1 and 2 size the overlay like the base, so padding shrinks it instead:
					' once for Left and Right, twice for Center. With width 500 and padding 20,
					' Center gives 460 at left 20, leaving 20 on each side. The mode switch resets
					' the width on each call, so the shrink does not build up.
					myImgWatermark.Width = myImgWatermark.Width - Me.InfoHorizontalPadding
					If Me.InfoHorizontalAlign = Windows.HorizontalAlignment.Center Then
						myImgWatermark.Width = myImgWatermark.Width - Me.InfoHorizontalPadding
					End If
					If Me.InfoHorizontalAlign = Windows.HorizontalAlignment.Left OrElse Me.InfoHorizontalAlign = Windows.HorizontalAlignment.Center Then
						nuovoMergin.Left = Me.InfoHorizontalPadding
					Else
						' For Right the overlay stays at left 0, so the shrink leaves the gap on
						' the right side.
						nuovoMergin.Left = 0
					End If
				End If
			Else
				' Without padding the same placement applies with no offset; Stretch matches no
				' case and stays at 0.
				If Me.InfoMergeAreaType = 0 OrElse Me.InfoMergeAreaType = 3 Then
					Select Case Me.InfoHorizontalAlign
						Case Windows.HorizontalAlignment.Left
							nuovoMergin.Left = 0
						Case Windows.HorizontalAlignment.Center
							nuovoMergin.Left = (myImgMerge.Width / 2) - (newWidth / 2)
						Case Windows.HorizontalAlignment.Right
							nuovoMergin.Left = myImgMerge.Width - newWidth
					End Select
				Else
					nuovoMergin.Left = 0
				End If
			End If

			' Vertical placement mirrors the horizontal rules, with Top, Center and Bottom in
			' place of Left, Center and Right.
			If Not (Me.InfoVerticalPadding = 0) Then
				If Me.InfoMergeAreaType = 0 OrElse Me.InfoMergeAreaType = 3 Then
					Select Case Me.InfoVerticalAlign
						Case Windows.VerticalAlignment.Top
							nuovoMergin.Top = 0 + Me.InfoVerticalPadding
						Case Windows.VerticalAlignment.Center
							nuovoMergin.Top = (myImgMerge.Height / 2) - (newHeight / 2) + Me.InfoVerticalPadding
						Case Windows.VerticalAlignment.Bottom
							nuovoMergin.Top = myImgMerge.Height - newHeight - Me.InfoVerticalPadding
					End Select
				Else
					myImgWatermark.Height = myImgWatermark.Height - Me.InfoVerticalPadding
					If Me.InfoVerticalAlign = Windows.VerticalAlignment.Center Then
						myImgWatermark.Height = myImgWatermark.Height - Me.InfoVerticalPadding
					End If

					' Top and Center shift the overlay down by the padding; Bottom keeps top 0, so
					' the gap falls at the bottom.
					If Me.InfoVerticalAlign = Windows.VerticalAlignment.Center OrElse Me.InfoVerticalAlign = Windows.VerticalAlignment.Top Then
						nuovoMergin.Top = Me.InfoVerticalPadding
					Else
						nuovoMergin.Top = 0
					End If
				End If
			Else
				If Me.InfoMergeAreaType = 0 OrElse Me.InfoMergeAreaType = 3 Then
					Select Case Me.InfoVerticalAlign
						Case Windows.VerticalAlignment.Top
							nuovoMergin.Top = 0
						Case Windows.VerticalAlignment.Center
							nuovoMergin.Top = (myImgMerge.Height / 2) - (newHeight / 2)
						Case Windows.VerticalAlignment.Bottom
							nuovoMergin.Top = myImgMerge.Height - newHeight
					End Select
				Else
					nuovoMergin.Top = 0
				End If
			End If


			' Assigned only at the end, so an exception above leaves the previous margin in place.
			myImgWatermark.Margin = nuovoMergin

		Catch ex As Exception

		End Try


	End Sub

	''' <summary>
	''' Last canvas size seen by checkCanvasSize, held as "height,width".
	''' </summary>
	Private myLastPreviewCanvasSize As String
	''' <summary>
	''' LayoutUpdated fires after every layout pass, including those DrawMerge itself causes, so the
	''' redraw runs only when the canvas's actual size text changes, for example from "300,400" to
	''' "310,400"; this keeps redraws from looping.
	''' </summary>
	Private Sub checkCanvasSize(sender As Object, e As EventArgs) Handles Me.LayoutUpdated
		Try
			Dim S As String = myCanvasAll.ActualHeight & "," & myCanvasAll.ActualWidth
			If S = Me.myLastPreviewCanvasSize Then Exit Sub
			Me.myLastPreviewCanvasSize = S
			Me.DrawMerge()
		Catch ex As Exception
			' Before the template is applied myCanvasAll is Nothing and reading its size throws,
			' so the pass is skipped.
			Exit Sub
		End Try
	End Sub

	''' <summary>
	''' Pins the canvas to the top left at the base bitmap's pixel size and renders it to sToFile;
	''' the canvas is left in that state, which btnExport_Click undoes afterwards.
	''' </summary>
	Public Sub ExportImage(ByVal sToFile As String)

		Me.myCanvasAll.HorizontalAlignment = Windows.HorizontalAlignment.Left
		Me.myCanvasAll.VerticalAlignment = Windows.VerticalAlignment.Top

		Dim src As System.Windows.Media.Imaging.BitmapSource = myImgMerge.Source
		' Without a source nothing is written, which btnExport_Click detects through File.Exists.
		If src Is Nothing Then Exit Sub
		Me.myCanvasAll.Width = src.PixelWidth
		Me.myCanvasAll.Height = src.PixelHeight
		Me.SaveCanvas(Me.myCanvasAll, New System.Windows.Size(src.PixelWidth, src.PixelHeight), src.DpiX, src.DpiY, sToFile)

	End Sub
	''' <summary>
	''' Renders the canvas the same way as SaveCanvas but returns the image as a base64 PNG string
	''' instead of writing a file; it returns Nothing when the base image has no source.
	''' </summary>
	Public Function ExportThumbnail(ByVal sToFile As String) As String
		Me.myCanvasAll.HorizontalAlignment = Windows.HorizontalAlignment.Left
		Me.myCanvasAll.VerticalAlignment = Windows.VerticalAlignment.Top

		Dim src As System.Windows.Media.Imaging.BitmapSource = myImgMerge.Source
		If src Is Nothing Then Exit Function
		Me.myCanvasAll.Width = src.PixelWidth
		Me.myCanvasAll.Height = src.PixelHeight

		Dim size As New System.Windows.Size(src.PixelWidth, src.PixelHeight)

		' Lays out, measures at the pixel size, redraws the mask and overlay for that size, then
		' lays out again so the capture sees the updated sizes and margins.
		Me.myCanvasAll.UpdateLayout()
		Me.myCanvasAll.Measure(size)

		Me.DrawBrush()
		Me.DrawMerge()

		Me.myCanvasAll.UpdateLayout()

		' A VisualBrush paints the canvas into a rectangle of the target size inside a
		' DrawingVisual, which is what gets rendered.
		Dim vb As VisualBrush = New VisualBrush(Me.myCanvasAll)
		Dim drawingVisual As DrawingVisual = New DrawingVisual
		Using dc As DrawingContext = drawingVisual.RenderOpen
			dc.DrawRectangle(vb, Nothing, New Rect(New Windows.Point(0, 0), New Windows.Point(size.Width, size.Height)))
		End Using
		' At 96 DPI one device-independent unit is one pixel, so an 800 by 600 base yields an 800
		' by 600 image.
		Dim r As RenderTargetBitmap = New RenderTargetBitmap(size.Width, size.Height, 96, 96, PixelFormats.Pbgra32)
		r.Render(drawingVisual)
		Return SaveImageCanvasToStringB64(r)

	End Function
	''' <summary>
	''' Encodes the bitmap as a single PNG frame in memory and returns its bytes as base64.
	''' </summary>
	Private Function SaveImageCanvasToStringB64(bitmapSource As BitmapSource) As String

		Dim r As String = vbNullString
		Dim encoder As PngBitmapEncoder = New PngBitmapEncoder()
		encoder.Frames.Add(BitmapFrame.Create(bitmapSource))
		Using ms As New IO.MemoryStream()
			encoder.Save(ms)
			r = Convert.ToBase64String(ms.ToArray())
		End Using

		Return r
	End Function
	''' <summary>
	''' Decodes a base64 string back into a bitmap; text that is not valid base64 throws a format
	''' error.
	''' </summary>
	Private Function LoadImageFromStringB64(b64Str As String) As BitmapSource
		Dim r As Windows.Media.Imaging.BitmapSource

		Dim binaryData As Byte() = Convert.FromBase64String(b64Str)
		Using ms As New IO.MemoryStream(binaryData)
			' OnLoad decodes the whole image now, so the bitmap stays usable after the stream is
			' disposed.
			r = Windows.Media.Imaging.BitmapFrame.Create(ms, Windows.Media.Imaging.BitmapCreateOptions.None, Windows.Media.Imaging.BitmapCacheOption.OnLoad)
		End Using

		Return r
	End Function

	''' <summary>
	''' Renders a canvas at the given size and saves it to filename, choosing the encoder from the
	''' file extension and creating the target folder if needed.
	''' </summary>
	Public Sub SaveCanvas(canvas As Controls.Canvas, size As Size, dpix As Int32, dpiy As Int32, filename As String)
		' The last three characters pick the encoder, compared case-sensitively: "jpg", "gif",
		' "tif" and "bmp" match, while "JPG" or "jpeg" fall through to PNG.
		Dim ext As String = Microsoft.VisualBasic.Right(filename, 3)

		' Same layout, redraw and layout order as ExportThumbnail, so the overlay is sized for the
		' export size before capture.
		canvas.UpdateLayout()
		canvas.Measure(size)

		Me.DrawBrush()
		Me.DrawMerge()

		canvas.UpdateLayout()


		Dim vb As VisualBrush = New VisualBrush(canvas)
		Dim drawingVisual As DrawingVisual = New DrawingVisual
		Using dc As DrawingContext = drawingVisual.RenderOpen
			dc.DrawRectangle(vb, Nothing, New Rect(New Windows.Point(0, 0), New Windows.Point(size.Width, size.Height)))
		End Using
		Dim r As Object = New RenderTargetBitmap(size.Width, size.Height, 96, 96, PixelFormats.Pbgra32)

		Dim encoder As Object
		Select Case ext
			Case "jpg"
				encoder = New JpegBitmapEncoder
				' JPEG quality is fixed at 80 on the 1 to 100 scale.
				CType(encoder, JpegBitmapEncoder).QualityLevel = 80

			Case "gif"
				encoder = New GifBitmapEncoder
			Case "tif"
				encoder = New TiffBitmapEncoder
			Case "bmp"
				encoder = New BmpBitmapEncoder
			Case Else ' "PNG"
				encoder = New PngBitmapEncoder

		End Select

		r.Render(drawingVisual)

		encoder.Frames.Add(BitmapFrame.Create(r))

		' Splits the path at the last backslash: "C:\out\a.png" gives the name "a.png" and the
		' folder "C:\out". The path must contain a backslash, since otherwise the folder length
		' comes out as -1 and Substring throws.
		Dim tmpFileName As String = filename.Substring(filename.LastIndexOf("\") + 1, filename.Length - filename.LastIndexOf("\") - 1)
		Dim dirStart As String = filename.Substring(0, filename.Length - tmpFileName.Length - 1)
		' CreateDirectory makes any missing folders and does nothing if the folder exists;
		' File.Create then overwrites any existing file.
		System.IO.Directory.CreateDirectory(dirStart)
		Using fs As IO.FileStream = IO.File.Create(filename)
			encoder.Save(fs)
		End Using
	End Sub

#End Region ' Public Functions


End Class
