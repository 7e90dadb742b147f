' A WPF control that stacks image, text and colour layers described by a clsMergeSettings object
' on a template canvas, and exports the result as an image file or a Base64 thumbnail.
' DrawComponent rebuilds everything: it creates one Grid per layer inside a single Grid on the
' canvas, has DrawAllSize size them through the recursive RetriveSize, then paints content,
' alignment, margins, opacity masks and effects for each layer. Sizes and margins are strings
' passed through ConvertSizeString, which applies a pixel, percentage or clamping rule chosen by a
' numeric type code. A change event from the settings sends each changed property name to the
' smallest redraw that covers it. Both export paths redraw before rendering the canvas into a
' RenderTargetBitmap.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Collections
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Imaging
Imports STICLibrary
Imports System.ComponentModel

Public Class MergeComponent
    Inherits Control

    ''' <summary>
    ''' One Grid per layer, added in the order of InfoMergeSettings.Layers and looked up by each
    ''' layer's LayerListIndex, so that index must match the layer's position in the list.
    ''' DrawComponent replaces the whole list on every rebuild.
    ''' </summary>
    Private ArLayerGrids As ArrayList
    ''' <summary>
    ''' Template part that hosts all layer grids. Every drawing and export method uses it without a
    ''' null check, so the template must be applied before any of them run.
    ''' </summary>
    Private ElCanvas As Canvas
    ''' <summary>
    ''' Template image that DrawComponent re-adds above the layers when InfoShowWatermark is set.
    ''' </summary>
    Private ElImageWatermark As Image


#Region "Constructors Destructors"
    ''' <summary>
    ''' Overriding the default style key makes WPF look up the control's template from a theme style
    ''' keyed by this type, which is where the PART_ elements come from.
    ''' </summary>
    Shared Sub New()
        DefaultStyleKeyProperty.OverrideMetadata(GetType(MergeComponent), New FrameworkPropertyMetadata(GetType(MergeComponent)))
    End Sub
#End Region


#Region "Inherited Methods"

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' TryCast leaves the field Nothing when the template has no element of that name or type.
        Me.ElCanvas = TryCast(Me.GetTemplateChild("PART_Canvas"), Canvas)
        Me.ElImageWatermark = TryCast(Me.GetTemplateChild("PART_ImageWatermark"), Image)
    End Sub

#End Region


#Region "Public Methods"

    Public Sub ExportImage(ByVal sFile As String)
        ' The size is read before SaveCanvas redraws, so it is the canvas size from the last
        ' layout that DrawAllSize computed. Output is always at 96 dpi, and the file extension
        ' chooses the format.
        Me.SaveCanvas(Me.ElCanvas, New Size(Me.ElCanvas.Width, ElCanvas.Height), 96, 96, sFile)
    End Sub

    ''' <summary>
    ''' Redraws the component, then scales the whole canvas into a fixed 200 x 150 bitmap. The brush
    ''' stretches to fill that rectangle, so a canvas with a different aspect ratio comes out
    ''' distorted.
    ''' </summary>
    Public Function ExportThumbnail() As String

        'Misura e disegna canvas per creare bitmap
        Dim sz As New Size(Me.ElCanvas.Width, Me.ElCanvas.Height)
        ' The layout pass before the redraw and the one after it make the freshly built grids get
        ' measured and arranged before the brush captures them; otherwise the bitmap can show
        ' stale or empty content.
        Me.ElCanvas.UpdateLayout()
        Me.ElCanvas.Measure(sz)
        Me.DrawComponent()
        Me.ElCanvas.UpdateLayout()

        'draw canvas in new RenderTargetBitmap
        Dim vb As New VisualBrush(Me.ElCanvas)
        ' Painting the canvas through a VisualBrush onto a DrawingVisual anchors the image at the
        ' origin, wherever the canvas sits in its parent.
        Dim dv As New DrawingVisual()
        ' Make context and pass to user
        Using dc As DrawingContext = dv.RenderOpen()
            dc.DrawRectangle(vb, Nothing, New Rect(New Point(0, 0), New Point(200, 150)))
        End Using
        ' Pixel size and rectangle size match at 96 dpi, so one device-independent unit becomes
        ' one pixel.
        Dim rtb As New RenderTargetBitmap(200, 150, 96, 96, PixelFormats.Pbgra32)
        ' Render content in context
        rtb.Render(dv)

        'Return Base64 String
        Return STImage.ImageToBase64(rtb)
    End Function

    ''' <summary>
    ''' Re-lays out the canvas at the given size, redraws the component, renders it into a bitmap
    ''' and writes it with an encoder chosen from the file name's last three characters.
    ''' DrawComponent always redraws ElCanvas, whichever canvas is passed in.
    ''' </summary>
    Public Sub SaveCanvas(ByVal canvas As Canvas, ByVal size As Size, ByVal dpix As Integer, ByVal dpiy As Integer, ByVal filename As String)

        ' The match is case-sensitive and uses the last three characters only. "photo.tiff" ends
        ' in "iff" and gets TIFF, while "photo.JPG" or "photo.jpeg" fall through to PNG. A name
        ' shorter than three characters is compared whole.
        Dim sz As String = Right(filename, 3)

        'Misura e disegna canvas per creare bitmap
        canvas.UpdateLayout()
        canvas.Measure(size)
        Me.DrawComponent()
        canvas.UpdateLayout()

        'draw canvas in new RenderTargetBitmap
        Dim vb As New VisualBrush(canvas)
        Dim dv As New DrawingVisual()
        ' Make context and pass to user
        Using dc As DrawingContext = dv.RenderOpen()
            ' Drawing the brush into a rectangle of the requested size places the canvas content
            ' at the bitmap's origin.
            dc.DrawRectangle(vb, Nothing, New Rect(New Point(0, 0), New Point(size.Width, size.Height)))
        End Using
        ' CInt rounds fractional sizes, so a width of 640.5 gives a 640-pixel bitmap, because VB
        ' rounds halves to even.
        Dim rtb As New RenderTargetBitmap(CInt(size.Width), CInt(size.Height), dpix, dpiy, PixelFormats.Pbgra32)
        ' Render content in context
        rtb.Render(dv)

        'BitmapEncoder As Jpeg,Gif,Tiff,Bmp,Png
        Dim encoder As BitmapEncoder
        ' Only the lowercase extensions below are recognised, and every other extension is saved
        ' as PNG.
        Select Case sz
            Case "jpg"
                encoder = New JpegBitmapEncoder() With {.QualityLevel = 80}
            Case "gif"
                encoder = New GifBitmapEncoder()
            ' "iff" catches the four-letter ".tiff" extension, since only three characters are
            ' compared.
            Case "tif", "iff"
                encoder = New TiffBitmapEncoder()
            Case "bmp"
                encoder = New BmpBitmapEncoder()
            Case Else
                encoder = New PngBitmapEncoder()
        End Select
        ' One frame holds the whole rendered canvas.
        encoder.Frames.Add(BitmapFrame.Create(rtb))

        'Export
        ' The folder is taken from the full path, so a bare file name or forward slashes also work.
        Dim sFolder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(filename))
        ' CreateDirectory does nothing when the folder already exists, and File.Create then
        ' overwrites any existing file of that name.
        System.IO.Directory.CreateDirectory(sFolder)
        Using fs As FileStream = System.IO.File.Create(filename)
            encoder.Save(fs)
        End Using
    End Sub

#Region "Dependency Properties"

    ''' <summary>
    ''' Handles ListPropertyChanged from the merge settings, with the changed clsLayer as sender. It
    ''' maps each property name to the redraw it needs, and names not listed are ignored. Grid-level
    ''' settings such as z-order, margins, alignment and the opacity mask live on the layer grid
    ''' itself and survive DrawLayer, which clears only the grid's children and background.
    ''' </summary>
    Private Sub pLayer_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        'Crea temporary clsLayer
        Dim ll = DirectCast(sender, clsLayer)

        'Riconosce dove è avvenuta la modifica e ridisegna elemento appropriato
        Select Case e.PropertyName
            ' Only the stacking order changes. For example, LayerIndex 3 places this layer's grid
            ' above grids with a lower z-index.
            Case "LayerIndex"
                ' Questa parte riguarda solo il riposinamento dei layer
                Panel.SetZIndex(Me.ArLayerGrids(ll.LayerListIndex), ll.LayerIndex)
            ' Sizes of all layers are recomputed first, because RetriveSize makes one layer's size
            ' depend on others. DrawLayer then rebuilds the content, which throws away the effect
            ' wrappers, so DrawEffects must run after it.
            Case "AreaStretchType", "ContentType", "ContentText", "ContentColorStart", "ContentColorEnd"
                ' Queste proprietà riguardano il disegno del layer in quanto tale
                Me.DrawAllSize()
                Me.DrawLayer(ll)
                Me.DrawEffects(ll)
            ' Alignment places the fixed-size grid inside the shared parent grid, so no size or
            ' content change is needed.
            Case "AreaAlignment"
                ' Questa proprietà viene applicata tramite posizionamento del grid dentro il canvas
                Me.DrawAlignment(ll)
            ' Same sequence as the content case: sizes first, then content, then effects
            ' re-applied on top of the new content.
            Case "Area", "AreaProportions", "AreaCustomWidth", "AreaCustomHeight", "AreaCustomWidthType", "AreaCustomHeightType", "AreaCustomRelativeTo", "ContentImageSource"
                ' Queste proprietà impostano la dimensione del grid dentro il canvas
                Me.DrawAllSize()
                Me.DrawLayer(ll)
                Me.DrawEffects(ll)
            ' Margins are set on the layer grid and reference the canvas size, so only this layer
            ' needs new margins.
            Case "MarginLeft", "MarginRight", "MarginTop", "MarginBottom", "MarginLeftType", "MarginRightType", "MarginTopType", "MarginBottomType"
                ' Margini
                Me.DrawMargins(ll)
            ' The mask is replaced on the layer grid, so the content underneath is left as it is.
            Case "OpacityType", "OpacityStart", "OpacityEnd", "OpacityStartX", "OpacityStartY", "OpacityEndX", "OpacityEndY"
                ' Opacità
                Me.DrawOpacity(ll)
            Case "Effect_DropShadow", "Effect_Blur", "Effect_MoreBlur"
                ' Effetti
                Me.DrawEffects(ll)
        End Select

    End Sub

    ''' <summary>
    ''' Registered as "ShowWatermark" while the CLR wrapper is InfoShowWatermark. Values set through
    ''' bindings or XAML go through the dependency property system and skip the wrapper's redraw.
    ''' </summary>
    Public Shared ReadOnly InfoShowWatermarkProperty As DependencyProperty = _
    DependencyProperty.Register("ShowWatermark", _
    GetType(Boolean), GetType(MergeComponent), _
    New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Setting this through the property triggers a full DrawComponent, so the watermark appears or
    ''' disappears at once.
    ''' </summary>
    <Category("Common Properties"), _
    DisplayName("ShowWatermark"), _
    Description("ShowWatermark")> _
    Public Property InfoShowWatermark() As Boolean
        Get
            Return GetValue(InfoShowWatermarkProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(InfoShowWatermarkProperty, value)
            Me.DrawComponent()
        End Set
    End Property

    ''' <summary>
    ''' Registered as "MergeSettings". The layer list, their settings and the change event all come
    ''' from this object.
    ''' </summary>
    Public Shared ReadOnly InfoMergeSettingsProperty As DependencyProperty = _
        DependencyProperty.Register("MergeSettings", _
        GetType(clsMergeSettings), GetType(MergeComponent), _
        New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Set once DrawComponent has attached pLayer_PropertyChanged to the settings'
    ''' ListPropertyChanged event. It is never reset, so the handler is attached only to the first
    ''' non-null settings object that DrawComponent sees.
    ''' </summary>
    Private bPropertyChangedEventHandlerAdded As Boolean = False

    <Category("Common Properties"), _
    DisplayName("MergeSettings"), _
    Description("MergeSettings")> _
    Public Property InfoMergeSettings() As clsMergeSettings
        Get
            Return GetValue(InfoMergeSettingsProperty)
        End Get
        Set(ByVal value As clsMergeSettings)
            ' Setting the settings does not redraw; DrawComponent runs when InfoShowWatermark is
            ' set or an export starts.
            SetValue(InfoMergeSettingsProperty, value)
        End Set
    End Property

#End Region

#End Region

#Region "Private Methods"

#Region "Draw Components"

    ''' <summary>
    ''' Walks down a chain of grids tagged "EffectWrapper" through their first child, clearing the
    ''' Effect on each one. The wrapper grids stay in the tree, and the walk stops at the first
    ''' child that does not carry the tag.
    ''' </summary>
    Public Sub RemoveEffect(ByVal lObj As Grid)
        If lObj.Tag = "EffectWrapper" Then
            lObj.ClearValue(UIElement.EffectProperty)
            ' Children(0) is passed where a Grid is expected, so the first child of each wrapper
            ' must be a Grid.
            RemoveEffect(lObj.Children(0))
        End If
    End Sub

    ''' <summary>
    ''' Wraps the layer's content grid in one new tagged Grid per enabled effect, each carrying that
    ''' effect. The checks run in the order blur, more blur, drop shadow, so with all three set the
    ''' drop shadow wrapper is outermost and applies to the already blurred content. A grid without
    ''' children, such as a non-content layer, is left untouched.
    ''' </summary>
    Public Sub DrawEffects(ByVal ll As clsLayer)
        'Get grid to effect
        Dim grid As Grid = DirectCast(Me.ArLayerGrids(ll.LayerListIndex), Grid)

        'Control se esiste image
        If grid.Children.Count < 1 Then
            'Esci immediatamente
            Exit Sub
        End If

        'Remove effect
        Me.RemoveEffect(grid.Children(0))

        ' Each wrapping step assumes the layer grid has a single child. After the swap the new
        ' wrapper is that child, so the next enabled effect wraps it in turn.
        If ll.Effect_Blur Then
            Dim objGridWrapper As New Grid
            objGridWrapper.Tag = "EffectWrapper"
            Dim objEffect = New BlurEffect()
            objEffect.Radius = 5
            objEffect.RenderingBias = RenderingBias.Quality
            Dim objElement = DirectCast(grid.Children(0), Grid)
            grid.Children.Remove(objElement)
            objGridWrapper.Children.Add(objElement)
            grid.Children.Add(objGridWrapper)
            objGridWrapper.Effect = objEffect
        End If
        ' Radius 25 against the 5 used above. With both flags set the two blurs stack.
        If ll.Effect_MoreBlur Then
            Dim objGridWrapper As New Grid
            objGridWrapper.Tag = "EffectWrapper"
            Dim objEffect = New BlurEffect()
            objEffect.Radius = 25
            objEffect.RenderingBias = RenderingBias.Quality
            Dim objElement = DirectCast(grid.Children(0), Grid)
            grid.Children.Remove(objElement)
            objGridWrapper.Children.Add(objElement)
            grid.Children.Add(objGridWrapper)
            objGridWrapper.Effect = objEffect
        End If
        ' Opaque black shadow, 5 units away towards the lower right (direction 315 degrees),
        ' softened by a blur radius of 5.
        If ll.Effect_DropShadow Then
            Dim objGridWrapper As New Grid
            objGridWrapper.Tag = "EffectWrapper"
            Dim objEffect = New DropShadowEffect()
            objEffect.Color = Color.FromArgb(255, 0, 0, 0)
            objEffect.Direction = 315
            objEffect.ShadowDepth = 5
            objEffect.BlurRadius = 5
            objEffect.Opacity = 1
            objEffect.RenderingBias = RenderingBias.Quality
            Dim objElement = DirectCast(grid.Children(0), Grid)
            grid.Children.Remove(objElement)
            objGridWrapper.Children.Add(objElement)
            grid.Children.Add(objGridWrapper)
            objGridWrapper.Effect = objEffect
        End If

    End Sub

    ''' <summary>
    ''' Sets the layer grid's OpacityMask from the layer's opacity settings. Background layers are
    ''' skipped, and an OpacityType not listed below leaves any previous mask in place.
    ''' </summary>
    Public Sub DrawOpacity(ByVal lL As clsLayer)

        'Exit 1
        If lL.LayerType = "Background" Then Exit Sub

        'Get grid to effect
        ' Only the alpha of the mask colour matters. OpacityStart and OpacityEnd are percentages
        ' from 0 to 100: 50 gives an alpha of 128, while values outside that range overflow the
        ' Byte conversion.
        Dim grid As Grid = DirectCast(Me.ArLayerGrids(lL.LayerListIndex), Grid)

        'Opacity
        Select Case lL.OpacityType
            ' Uniform transparency over the whole layer. OpacityStart 25 gives alpha 64, a quarter
            ' opaque.
            Case clsLayer.OpacityTypes.Attr
                grid.OpacityMask = New SolidColorBrush(Color.FromArgb(CType(255 * (lL.OpacityStart / 100), Byte), 0, 0, 0))
            ' Start and end points are in the brush's default coordinates relative to the grid's
            ' bounds, so (0,0) to (1,0) fades from left to right across the layer.
            Case clsLayer.OpacityTypes.Linear
                Dim br As New LinearGradientBrush()
                br.StartPoint = New Point(lL.OpacityStartX, lL.OpacityStartY)
                br.EndPoint = New Point(lL.OpacityEndX, lL.OpacityEndY)
                br.GradientStops.Add(New GradientStop(Color.FromArgb(CType(255 * (lL.OpacityStart / 100), Byte), 0, 0, 0), 0))
                br.GradientStops.Add(New GradientStop(Color.FromArgb(CType(255 * (lL.OpacityEnd / 100), Byte), 0, 0, 0), 1))
                grid.OpacityMask = br
            ' The centre is relative to the grid's bounds, and the radii are twice the end values:
            ' OpacityEndX 0.25 gives RadiusX 0.5, a circle reaching the grid's edges when centred
            ' at (0.5,0.5).
            Case clsLayer.OpacityTypes.Radial
                Dim br As New RadialGradientBrush()
                br.Center = New Point(lL.OpacityStartX, lL.OpacityStartY)
                br.RadiusX = lL.OpacityEndX * 2
                br.RadiusY = lL.OpacityEndY * 2
                br.GradientStops.Add(New GradientStop(Color.FromArgb(CType(255 * (lL.OpacityStart / 100), Byte), 0, 0, 0), 0))
                br.GradientStops.Add(New GradientStop(Color.FromArgb(CType(255 * (lL.OpacityEnd / 100), Byte), 0, 0, 0), 1))
                grid.OpacityMask = br
        End Select

    End Sub

    ''' <summary>
    ''' Computes the four margins of the layer grid from the layer's margin strings. Left and right
    ''' are relative to the canvas width, top and bottom to the canvas height, so DrawAllSize must
    ''' have sized the canvas first.
    ''' </summary>
    Public Sub DrawMargins(ByVal lL As clsLayer)
        'Get grid to draw
        Dim grid As Grid = DirectCast(Me.ArLayerGrids(lL.LayerListIndex), Grid)

        'Margin
        Dim th As New Thickness(0)
        Dim v As Integer
        Dim t As Integer
        Dim r As Integer
        Dim s As String

        'Left
        t = lL.MarginLeftType
        ' A margin type above 1 is moved up by 3 to reach the percent-based combined modes of
        ' ConvertSizeString: type 2 becomes 5 and type 3 becomes 6, while 0 (pixels) and 1
        ' (percent) stay as they are.
        s = lL.MarginLeft
        r = CInt(Me.ElCanvas.Width)
        ' Example: type 2 with "50|100|300" on an 800-wide canvas becomes mode 5, giving 50% =
        ' 400, at least 100 = 400, at most 300 = 300.
        If t > 1 Then t += 3
        v = Me.ConvertSizeString(t, s, r)
        th.Left = v

        'Right
        t = lL.MarginRightType
        s = lL.MarginRight
        r = CInt(Me.ElCanvas.Width)
        If t > 1 Then t += 3
        v = Me.ConvertSizeString(t, s, r)
        th.Right = v

        'Top
        t = lL.MarginTopType
        s = lL.MarginTop
        r = CInt(Me.ElCanvas.Height)
        If t > 1 Then t += 3
        v = Me.ConvertSizeString(t, s, r)
        th.Top = v

        'Bottom
        t = lL.MarginBottomType
        s = lL.MarginBottom
        r = CInt(Me.ElCanvas.Height)
        If t > 1 Then t += 3
        v = Me.ConvertSizeString(t, s, r)
        th.Bottom = v

        grid.Margin = th

    End Sub

    ''' <summary>
    ''' Rebuilds the visible content of a Content layer as one inner Grid inside the layer grid.
    ''' Other layer types return after the lookup, so their grid must still exist in ArLayerGrids.
    ''' Clearing the children removes any effect wrappers, which is why callers run DrawEffects
    ''' afterwards.
    ''' </summary>
    Public Sub DrawLayer(ByVal lL As clsLayer)
        'Get grid to draw
        Dim grid As Grid = DirectCast(Me.ArLayerGrids(lL.LayerListIndex), Grid)

        'Exit 1
        If lL.LayerType <> "Content" Then Exit Sub

        'Clear layer
        grid.Children.Clear()
        ' Clearing the background too means content switched away from a tiled brush leaves no old
        ' tiling behind.
        grid.ClearValue(Panel.BackgroundProperty)


        'Add Background
        Dim gBackground As New Grid
        ' A ContentType not listed below leaves the inner grid empty.
        Select Case lL.ContentType
            Case clsLayer.ContentTypes.Text, clsLayer.ContentTypes.Image, clsLayer.ContentTypes.Widget
                ' Repeat tiles the image at its own pixel size from the top-left corner, rather
                ' than stretching it. For example, a 50 x 50 image in a 200 x 100 grid repeats
                ' four times across and twice down.
                If lL.AreaStretchType = clsLayer.ShapeTypes.Repeat Then
                    Dim img As ImageBrush = New ImageBrush(lL.ContentImageSource)
                    img.Viewport = New Rect(0, 0, lL.ContentImageWidth, lL.ContentImageHeight)
                    img.ViewportUnits = BrushMappingMode.Absolute
                    img.Stretch = Stretch.None
                    img.AlignmentX = AlignmentX.Left
                    img.AlignmentY = AlignmentY.Top
                    img.TileMode = TileMode.Tile
                    gBackground.Background = img
                Else
                    ' In all other stretch modes the image fills the inner grid exactly, so the
                    ' grid size chosen by RetriveSize decides the image's proportions.
                    Dim img As New Image()
                    img.Source = lL.ContentImageSource
                    img.Stretch = Stretch.Fill
                    gBackground.Children.Add(img)
                End If
            ' The text is painted through a VisualBrush of a hidden TextBlock. The block's width
            ' follows the inner grid's ActualWidth, so it wraps to the layer's width.
            Case clsLayer.ContentTypes.Line
                'Crea text block nascosto che serve ad ospitare il testo
                Dim contentText As New TextBlock()
                contentText.Text = lL.ContentText
                contentText.TextWrapping = System.Windows.TextWrapping.Wrap
                Dim contentTextWidthBind As New System.Windows.Data.Binding("ActualWidth")
                contentTextWidthBind.Source = gBackground
                contentText.SetBinding(FrameworkElement.WidthProperty, contentTextWidthBind)
                'Crea canvas trasparente entro cui ospitare il textblock nascosto
                Dim contentMask As New Canvas
                contentMask.ClipToBounds = True
                contentMask.Width = 1
                contentMask.Height = 1
                contentMask.Children.Add(contentText)
                contentMask.Opacity = 0
                gBackground.Children.Add(contentMask)
                'Crea textblock background
                Dim rectContentBackground As New Border
                ' Without Repeat the brush stretches the rendered text over the whole border. With
                ' Repeat it tiles it at ContentImageWidth x ContentImageHeight, like the image
                ' case.
                Dim contentBackgroundBrush = New VisualBrush(contentText)
                If lL.AreaStretchType = clsLayer.ShapeTypes.Repeat Then
                    contentBackgroundBrush.Viewport = New Rect(0, 0, lL.ContentImageWidth, lL.ContentImageHeight)
                    contentBackgroundBrush.ViewportUnits = BrushMappingMode.Absolute
                    contentBackgroundBrush.Stretch = Stretch.None
                    contentBackgroundBrush.AlignmentX = AlignmentX.Left
                    contentBackgroundBrush.AlignmentY = AlignmentY.Top
                    contentBackgroundBrush.TileMode = TileMode.Tile
                End If
                rectContentBackground.Background = contentBackgroundBrush
                gBackground.Children.Add(rectContentBackground)
            ' A horizontal gradient from ContentColorStart at the left edge to ContentColorEnd at
            ' the right edge. Both points share y = 1, so the colour changes only across the
            ' width.
            Case clsLayer.ContentTypes.Color
                'Crea background
                Dim rectContentBackground As New Border
                rectContentBackground.BorderThickness = New Thickness(0)
                Dim linearGradientBrush = New LinearGradientBrush
                linearGradientBrush.StartPoint = New Point(0, 1)
                linearGradientBrush.EndPoint = New Point(1, 1)
                linearGradientBrush.GradientStops.Add(New GradientStop(lL.ContentColorStart, 0))
                linearGradientBrush.GradientStops.Add(New GradientStop(lL.ContentColorEnd, 1))
                rectContentBackground.Background = linearGradientBrush
                gBackground.Children.Add(rectContentBackground)
        End Select

        'Add gBackground at grid
        grid.Children.Add(gBackground)

    End Sub

    ''' <summary>
    ''' Places the fixed-size layer grid inside the shared parent grid at one of nine anchor points.
    ''' An AreaAlignment value not listed leaves the previous alignment.
    ''' </summary>
    Public Sub DrawAlignment(ByVal lL As clsLayer)
        'Get grid to align
        Dim grid As Grid = DirectCast(Me.ArLayerGrids(lL.LayerListIndex), Grid)

        Select Case lL.AreaAlignment
            Case clsLayer.AlignmentTypes.TopLeft
                grid.HorizontalAlignment = HorizontalAlignment.Left
                grid.VerticalAlignment = VerticalAlignment.Top
            Case clsLayer.AlignmentTypes.TopCenter
                grid.HorizontalAlignment = HorizontalAlignment.Center
                grid.VerticalAlignment = VerticalAlignment.Top
            Case clsLayer.AlignmentTypes.TopRight
                grid.HorizontalAlignment = HorizontalAlignment.Right
                grid.VerticalAlignment = VerticalAlignment.Top
            Case clsLayer.AlignmentTypes.MidLeft
                grid.HorizontalAlignment = HorizontalAlignment.Left
                grid.VerticalAlignment = VerticalAlignment.Center
            Case clsLayer.AlignmentTypes.Middle
                grid.HorizontalAlignment = HorizontalAlignment.Center
                grid.VerticalAlignment = VerticalAlignment.Center
            Case clsLayer.AlignmentTypes.MidRight
                grid.HorizontalAlignment = HorizontalAlignment.Right
                grid.VerticalAlignment = VerticalAlignment.Center
            Case clsLayer.AlignmentTypes.BottomLeft
                grid.HorizontalAlignment = HorizontalAlignment.Left
                grid.VerticalAlignment = VerticalAlignment.Bottom
            Case clsLayer.AlignmentTypes.BottomCenter
                grid.HorizontalAlignment = HorizontalAlignment.Center
                grid.VerticalAlignment = VerticalAlignment.Bottom
            Case clsLayer.AlignmentTypes.BottomRight
                grid.HorizontalAlignment = HorizontalAlignment.Right
                grid.VerticalAlignment = VerticalAlignment.Bottom
        End Select

    End Sub

    ''' <summary>
    ''' Recursively computes a layer's size in device-independent units from other layers' sizes.
    ''' lRequest is the layer that asked for this size, and lTry counts recursion depth. Past depth
    ''' 10 the size 0.001 x 0.001 is returned as a marker that callers test for, which cuts cycles
    ''' between layers that refer to each other. A layer that is neither Background nor Content gets
    ''' 100 x 100.
    ''' </summary>
    Public Function RetriveSize(ByVal lL As clsLayer, Optional ByVal lRequest As clsLayer = Nothing, Optional ByVal lTry As Integer = 0) As Size

        'Type Background
        If lTry > 10 Then
            Return New Size(0.001, 0.001)
        End If

        'Retrive Size
        Dim lReturn As New Size(100, 100)

        ' A Background layer's size is derived from the layers at positions 1 and 2 of the list,
        ' which therefore must exist for these areas.
        If lL.LayerType = "Background" Then
            Select Case lL.Area
                ' Left takes layer 1's size and Right takes layer 2's.
                Case clsLayer.AreaTypes.Left
                    lTry += 1
                    lReturn = Me.RetriveSize(Me.InfoMergeSettings.Layers(1), lL, lTry)
                Case clsLayer.AreaTypes.Right
                    lTry += 1
                    lReturn = Me.RetriveSize(Me.InfoMergeSettings.Layers(2), lL, lTry)
                ' Side by side: with layer 1 at 300 x 200 and layer 2 at 100 x 50, LeftRight gives
                ' 400 x 200 using layer 1's height, TopBottom gives 300 x 250, and Custom gives
                ' 400 x 250.
                Case clsLayer.AreaTypes.LeftRight
                    lTry += 1
                    Dim l1 = Me.RetriveSize(Me.InfoMergeSettings.Layers(1), lL, lTry)
                    Dim l2 = Me.RetriveSize(Me.InfoMergeSettings.Layers(2), lL, lTry)
                    lReturn = New Size((l1.Width + l2.Width), l1.Height)
                Case clsLayer.AreaTypes.TopBottom
                    lTry += 1
                    Dim l1 = Me.RetriveSize(Me.InfoMergeSettings.Layers(1), lL, lTry)
                    Dim l2 = Me.RetriveSize(Me.InfoMergeSettings.Layers(2), lL, lTry)
                    lReturn = New Size(l1.Width, (l1.Height + l2.Height))
                Case clsLayer.AreaTypes.Custom
                    lTry += 1
                    Dim l1 = Me.RetriveSize(Me.InfoMergeSettings.Layers(1), lL, lTry)
                    Dim l2 = Me.RetriveSize(Me.InfoMergeSettings.Layers(2), lL, lTry)
                    lReturn = New Size((l1.Width + l2.Width), (l1.Height + l2.Height))
                ' Cover sizes the background from the layer at position AreaCustomRelativeTo + 1:
                ' its width and height each go through ConvertSizeString with this layer's custom
                ' width or height string and type. For example, type 1 with "150" on a 400-wide
                ' reference gives a width of 600.
                Case clsLayer.AreaTypes.Cover
                    Dim o As New Size(0, 0)
                    Dim szContentCover As String
                    Dim vContentCoverIniz As Integer = 100
                    Dim vContentCoverType As Integer
                    Dim vContentCover As Integer = vContentCoverIniz
                    Dim v As Integer = vContentCoverIniz
                    szContentCover = lL.AreaCustomWidth
                    vContentCoverIniz = 100 'Crea variabile per impostare valore di default
                    vContentCoverType = lL.AreaCustomWidthType
                    vContentCover = vContentCoverIniz 'Viene ridefinita dal grid di pertinenza
                    v = vContentCoverIniz 'Il primo ciclo deve settarla del grid altrimenti richiama ricorsivamente la sub
                    lTry += 1
                    ' When the background layer asks a Content layer, that layer answers through
                    ' its own branch for requests from a background, which does not recurse back
                    ' here for Left, Right or Custom areas.
                    Dim CoverLayerSize As Size = Me.RetriveSize(Me.InfoMergeSettings.Layers(lL.AreaCustomRelativeTo + 1), lL, lTry)
                    ' The depth marker at the top level (lTry 1) means the reference could not be
                    ' resolved, so 100 is used as the reference. At deeper levels the marker is
                    ' passed up unchanged.
                    If (CoverLayerSize.Width = 0.001 AndAlso CoverLayerSize.Height = 0.001) Then
                        If lTry = 1 Then
                            v = vContentCoverIniz
                        Else
                            Return CoverLayerSize
                        End If
                    Else
                        v = CInt(CoverLayerSize.Width)
                    End If
                    ' Ridefinisce var di comodo
                    vContentCover = Me.ConvertSizeString(vContentCoverType, szContentCover, v)
                    o.Width = vContentCover
                    szContentCover = lL.AreaCustomHeight
                    vContentCoverIniz = 100 'Crea variabile per impostare valore diverso dal primo
                    vContentCoverType = lL.AreaCustomHeightType
                    vContentCover = vContentCoverIniz 'Riazzera variabili 
                    v = vContentCoverIniz 'Il primo ciclo deve settarla del grid altrimenti richiama ricorsivamente la sub
                    lTry += 1
                    Dim CoverLayerSize2 As Size = Me.RetriveSize(Me.InfoMergeSettings.Layers(lL.AreaCustomRelativeTo + 1), lL, lTry)
                    ' lTry has been raised twice here, so the first level is 2.
                    If (CoverLayerSize2.Width = 0.001 AndAlso CoverLayerSize2.Height = 0.001) Then
                        If lTry = 2 Then
                            v = vContentCoverIniz
                        Else
                            Return CoverLayerSize2
                        End If
                    Else
                        v = CInt(CoverLayerSize2.Height)
                    End If
                    ' Ridefinisce var di comodo
                    vContentCover = Me.ConvertSizeString(vContentCoverType, szContentCover, v)
                    o.Height = vContentCover
                    lReturn = o
            End Select
        End If

        'Type Content
        If lL.LayerType = "Content" Then
            ' Requests coming from a Background layer return early with the image-based size,
            ' skipping the proportion and stretch adjustments below. Areas other than Left, Right
            ' and Custom return 100 x 100 here.
            If Not lRequest Is Nothing Then
                If lRequest.LayerType = "Background" Then
                    'Chiamata nel loop del background
                    Select Case lL.Area
                        ' Only the content image's own pixel size is used, and any exception
                        ' reading it leaves 100 x 100.
                        Case clsLayer.AreaTypes.Left, clsLayer.AreaTypes.Right
                            Try
                                lReturn = New Size(lL.ContentImageWidth, lL.ContentImageHeight)
                            Catch ex As Exception

                            End Try
                            Exit Select
                        ' Starts from the image size. When AreaCustomRelativeTo names another
                        ' layer above position 0, that layer's size replaces it, and the custom
                        ' width and height strings are then applied to the result.
                        Case clsLayer.AreaTypes.Custom
                            lReturn = New Size(lL.ContentImageWidth, lL.ContentImageHeight)
                            'Mergia con dimensione minore relativeTo (se ci sono..)
                            If lL.AreaCustomRelativeTo <> lL.LayerListIndex AndAlso lL.AreaCustomRelativeTo > 0 Then
                                ' Same marker rule as elsewhere: at depth 2 an unresolved
                                ' reference falls back to the image size.
                                lTry += 1
                                lReturn = Me.RetriveSize(Me.InfoMergeSettings.Layers(lL.AreaCustomRelativeTo), lRequest, lTry)
                                If (lReturn.Width = 0.001 AndAlso lReturn.Height = 0.001) AndAlso lTry = 2 Then
                                    lReturn = New Size(lL.ContentImageWidth, lL.ContentImageHeight)
                                End If
                            End If
                            ' For example, AreaCustomWidthType 1 with "50" halves a 600-wide
                            ' reference to 300.
                            Dim vNewW As Integer = Me.ConvertSizeString(lL.AreaCustomWidthType, lL.AreaCustomWidth, CInt(lReturn.Width))
                            lReturn.Width = vNewW
                            Dim vNewH As Integer = Me.ConvertSizeString(lL.AreaCustomHeightType, lL.AreaCustomHeight, CInt(lReturn.Height))
                            lReturn.Height = vNewH
                            Exit Select
                    End Select

                    Return lReturn
                End If
            End If

            'Calcola dimesione Area
            Select Case lL.Area
                ' A Left content area takes the size of the first layer in the list.
                Case clsLayer.AreaTypes.Left
                    lTry += 1
                    lReturn = Me.RetriveSize(Me.InfoMergeSettings.Layers(0), lL, lTry)
                ' Each dimension uses the matching dimension of Layers(AreaCustomRelativeTo), with
                ' no +1 offset here, as its reference. When the layer is relative to itself, its
                ' image width or height is the reference. The converted value is clamped at 0.
                Case clsLayer.AreaTypes.Custom
                    ' Chiama ricorsivamente la sub per recuperare le dimensioni del grid relativo
                    Dim vNewSize As New Size(0, 0)
                    Dim vDimensionString As String = lL.AreaCustomWidth
                    Dim vDimensionPixel As Integer = lL.ContentImageWidth
                    Dim vDimensionType As Integer = lL.AreaCustomWidthType
                    Dim vNewSizeW As Integer = vDimensionPixel
                    Dim v As Integer = vDimensionPixel
                    ' Skipping the recursive call for a self-reference avoids an immediate loop.
                    If Not lL.AreaCustomRelativeTo = lL.LayerListIndex Then
                        lTry += 1
                        Dim PosGridSize As Size = Me.RetriveSize(Me.InfoMergeSettings.Layers(lL.AreaCustomRelativeTo), lL, lTry)
                        If (PosGridSize.Width = 0.001 AndAlso PosGridSize.Height = 0.001) Then
                            ' lTry 1 means this was the first level, so the image size stands in
                            ' for the unresolved reference. Deeper levels pass the marker up
                            ' unchanged.
                            If lTry = 1 Then
                                v = vDimensionPixel
                            Else
                                Return PosGridSize
                            End If
                        Else
                            v = CInt(PosGridSize.Width)
                        End If
                    End If
                    ' Example: type 0 with "" or "abc" gives the reference itself, because
                    ' ConvertPixels maps the unreadable value to the reference; 600 stays 600.
                    vNewSizeW = Me.ConvertSizeString(vDimensionType, vDimensionString, v)
                    If vNewSizeW < 0 Then vNewSizeW = 0
                    vNewSize.Width = vNewSizeW
                    vDimensionString = lL.AreaCustomHeight
                    vDimensionPixel = lL.ContentImageHeight
                    vDimensionType = lL.AreaCustomHeightType
                    vNewSizeW = vDimensionPixel
                    v = vDimensionPixel
                    If Not lL.AreaCustomRelativeTo = lL.LayerListIndex Then
                        lTry += 1
                        Dim PosGridSize As Size = Me.RetriveSize(Me.InfoMergeSettings.Layers(lL.AreaCustomRelativeTo), lL, lTry)
                        ' lTry has been raised twice here, so the first level is 2.
                        If (PosGridSize.Width = 0.001 AndAlso PosGridSize.Height = 0.001) Then
                            If lTry = 2 Then
                                v = vDimensionPixel
                            Else
                                Return PosGridSize
                            End If
                        Else
                            v = CInt(PosGridSize.Height)
                        End If
                    End If
                    vNewSizeW = Me.ConvertSizeString(vDimensionType, vDimensionString, v)
                    If vNewSizeW < 0 Then vNewSizeW = 0
                    vNewSize.Height = vNewSizeW
                    lReturn = vNewSize
                ' Any other area, including Cover for a content layer, copies the size of the
                ' layer at position AreaCustomRelativeTo + 1.
                Case Else
                    lTry += 1
                    lReturn = Me.RetriveSize(Me.InfoMergeSettings.Layers(lL.AreaCustomRelativeTo + 1), lL, lTry)
            End Select

            'Proporzioni?
            If lL.AreaProportions Then
                ' Fits the image's aspect ratio inside the computed box. The longer image side is
                ' scaled to the box first, then both sides shrink again if the other side still
                ' overflows.
                Dim sL As Size = lReturn
                ' Example: a 400 x 200 image in a 300 x 100 box scales by 0.75 to 300 x 150. The
                ' height exceeds 100, so it scales again by 100/150 to 200 x 100. A zero image
                ' dimension makes the ratio infinite or NaN.
                If lL.ContentImageWidth >= lL.ContentImageHeight Then
                    Dim p1 As Double = sL.Width / lL.ContentImageWidth
                    lReturn = New Size(lL.ContentImageWidth * p1, lL.ContentImageHeight * p1)
                    If lReturn.Height > sL.Height Then
                        Dim p2 As Double = sL.Height / lReturn.Height
                        lReturn = New Size((lReturn.Width * p2), (lReturn.Height * p2))
                    End If
                Else
                    Dim p1 As Double = sL.Height / lL.ContentImageHeight
                    lReturn = New Size(lL.ContentImageWidth * p1, lL.ContentImageHeight * p1)
                    If lReturn.Width > sL.Width Then
                        Dim p2 As Double = sL.Width / lReturn.Width
                        lReturn = New Size(lReturn.Width * p2, lReturn.Height * p2)
                    End If
                End If
            End If

            'Dimensioni sono comunque al minimo la dimensione dell'immagine esclusi i Grid che riempiono
            If lL.Area <> clsLayer.AreaTypes.Cover Then
                ' Stretch rules apply to all but Cover areas: Normal and Repeat keep the computed
                ' size, Fill enforces at least the image size, Fit at most the image size, and
                ' Exact the image size itself.
                Select Case lL.AreaStretchType
                    Case clsLayer.ShapeTypes.Normal
                    Case clsLayer.ShapeTypes.Fill
                        ' Example: a computed 150 x 80 with a 200 x 60 image becomes 200 x 80
                        ' under Fill and 150 x 60 under Fit.
                        If lReturn.Width < lL.ContentImageWidth Then lReturn.Width = lL.ContentImageWidth
                        If lReturn.Height < lL.ContentImageHeight Then lReturn.Height = lL.ContentImageHeight
                    Case clsLayer.ShapeTypes.Fit
                        If lReturn.Width > lL.ContentImageWidth Then lReturn.Width = lL.ContentImageWidth
                        If lReturn.Height > lL.ContentImageHeight Then lReturn.Height = lL.ContentImageHeight
                    Case clsLayer.ShapeTypes.Repeat
                        ' Le dimensioni del grid sono quelle del Content
                    Case clsLayer.ShapeTypes.Exact
                        If lReturn.Width <> lL.ContentImageWidth Then lReturn.Width = lL.ContentImageWidth
                        If lReturn.Height <> lL.ContentImageHeight Then lReturn.Height = lL.ContentImageHeight
                End Select

            End If

        End If


        Return lReturn
    End Function

    ''' <summary>
    ''' Converts a size string against a reference r by mode: 0 pixels, 1 percent of r, 2 at least,
    ''' 3 at most, 4 "min|max", 5 "percent|min|max", 6 "percent|offset". Any other mode returns 0.
    ''' </summary>
    Private Function ConvertSizeString(ByVal t As Integer, ByVal s As String, ByVal r As Integer) As Integer
        Dim v As Integer
        Select Case t
            Case 0
                v = Me.ConvertPixels(s, r)
            Case 1
                v = Me.ConvertPercent(s, r)
            Case 2
                v = Me.ConvertAtLeast(s, r)
            Case 3
                v = Me.ConvertAtMost(s, r)
            Case 4
                v = Me.ConvertAtLeastAtMost(s, r)
            Case 5
                v = Me.ConvertPercentAtLeastAtMost(s, r)
            Case 6
                v = Me.ConvertPercentPlus(s, r)
        End Select
        Return v
    End Function

    ''' <summary>
    ''' "percent|offset": "50|20" with r = 400 gives 200 + 20 = 220. Without a "|" it is a plain
    ''' percentage.
    ''' </summary>
    Private Function ConvertPercentPlus(ByVal s As String, ByVal r As Integer) As Integer
        Dim v As Integer
        If s.Contains("|") Then
            Dim arPieces() As String = Split(s, "|")
            v = r
            v = Me.ConvertPercent(arPieces(0), v)
            ' The offset may itself be an expression, such as "10*2", because it is evaluated by
            ' ConvertSizeFormula.
            v += CInt(ConvertSizeFormula(arPieces(1)))
        Else
            v = Me.ConvertPercent(s, r)
        End If
        Return v
    End Function

    ''' <summary>
    ''' "percent|min|max" applied in that order: "50|100|300" with r = 800 gives 400, raised to at
    ''' least 100 (400), then capped at 300. The max part is optional.
    ''' </summary>
    Private Function ConvertPercentAtLeastAtMost(ByVal s As String, ByVal r As Integer) As Integer
        Dim v As Integer
        If s.Contains("|") Then
            Dim arPieces() As String = Split(s, "|")
            v = r
            v = Me.ConvertPercent(arPieces(0), v)
            v = Me.ConvertAtLeast(arPieces(1), v)
            If arPieces.Count > 2 Then
                v = Me.ConvertAtMost(arPieces(2), v)
            End If
        Else
            v = Me.ConvertPercent(s, r)
        End If
        Return v
    End Function


    ''' <summary>
    ''' "min|max" clamps r into the range: "100|300" turns 50 into 100 and 500 into 300. Without a
    ''' "|" only the minimum applies.
    ''' </summary>
    Private Function ConvertAtLeastAtMost(ByVal s As String, ByVal r As Integer) As Integer
        Dim v As Integer
        If s.Contains("|") Then
            Dim arPieces() As String = Split(s, "|")
            v = r
            v = Me.ConvertAtLeast(arPieces(0), v)
            v = Me.ConvertAtMost(arPieces(1), v)
        Else
            v = Me.ConvertAtLeast(s, r)
        End If
        Return v
    End Function

    ''' <summary>
    ''' Returns r raised to at least the bound. An unreadable bound counts as 100, and the result is
    ''' never negative. With "200", r = 150 gives 200 and r = 250 stays 250.
    ''' </summary>
    Private Function ConvertAtLeast(ByVal s As String, ByVal r As Integer) As Integer
        Dim v As Integer
        Dim b As Double = ConvertSizeFormula(s)
        If b = -1 Then b = 100
        If r < b Then
            v = CInt(b)
        Else
            v = r
        End If
        If v < 0 Then v = 0
        Return v
    End Function

    ''' <summary>
    ''' Returns r capped at the bound. An unreadable bound counts as 100, and the result is never
    ''' negative. With "200", r = 250 gives 200.
    ''' </summary>
    Private Function ConvertAtMost(ByVal s As String, ByVal r As Integer) As Integer
        Dim v As Integer
        Dim b As Double = ConvertSizeFormula(s)
        If b = -1 Then b = 100
        If r > b Then
            v = CInt(b)
        Else
            v = r
        End If
        If v < 0 Then v = 0
        Return v
    End Function

    ''' <summary>
    ''' Returns that percentage of r, rounded. An unreadable percentage counts as 100%, so r comes
    ''' back unchanged. Any exception, such as an overflow in CInt, gives 100 instead.
    ''' </summary>
    Private Function ConvertPercent(ByVal s As String, ByVal r As Integer) As Integer
        Dim v As Integer
        Try
            Dim b As Double = ConvertSizeFormula(s)
            Dim cent As Double
            If b = -1 Then
                cent = 100
            Else
                cent = b
            End If
            ' Example: "25" with r = 800 gives 200; "12.5" with r = 100 gives 12, because CInt
            ' rounds halves to even.
            v = CInt(r * (cent / 100))
        Catch objE As System.Exception
            v = 100
        End Try


        If v < 0 Then v = 0
        Return v
    End Function

    ''' <summary>
    ''' Reads an absolute pixel value. An unreadable string, which also covers a literal -1, gives
    ''' the reference r, so an empty field means "use the full reference". Negatives are clamped to
    ''' 0.
    ''' </summary>
    Private Function ConvertPixels(ByVal s As String, ByVal r As Integer) As Integer
        Dim v As Integer = CInt(ConvertSizeFormula(s))
        If v = -1 Then v = r
        If v < 0 Then v = 0
        Return v
    End Function

    ''' <summary>
    ''' Turns a size string into a number. Numeric text is converted directly, and anything else is
    ''' evaluated as a DataTable expression, so "200+50" gives 250. -1 marks failure, so a formula
    ''' that really evaluates to -1 cannot be told apart from an error.
    ''' </summary>
    Private Function ConvertSizeFormula(ByVal s As String) As Double
        Dim vReturn As Double = -1
        If IsNumeric(s) Then
            Try
                vReturn = CDbl(s)
            Catch objE As Exception
                vReturn = -1
            End Try
        Else
            Try
                ' DataTable.Compute with no filter evaluates the expression on its own; its Object
                ' result is converted to Double on assignment.
                Dim objTable As New DataTable
                vReturn = objTable.Compute(s, Nothing)
            Catch objE As Exception
                vReturn = -1
            End Try
        End If
        Return vReturn
    End Function

#End Region

#Region "Main Draws"

    ''' <summary>
    ''' Sizes every layer through RetriveSize and then sets its margins. It relies on DrawComponent
    ''' having built ArLayerGrids and placed the shared parent grid as the canvas's first child.
    ''' </summary>
    Public Sub DrawAllSize()

        ' Sizes can depend on layers later in the list, but each call to RetriveSize resolves
        ' those recursively, so the loop order does not change the results.
        For Each objL As clsLayer In Me.InfoMergeSettings.Layers

            'Layer
            Dim gMain As Grid = DirectCast(Me.ArLayerGrids(objL.LayerListIndex), Grid)

            'Type Background
            If objL.LayerType = "Background" Then
                Dim sLayerSize As New Size(100, 100)
                ' The background's size becomes the canvas size and the size of the shared parent
                ' grid, which is what the content grids align within.
                sLayerSize = Me.RetriveSize(objL, Nothing)
                Me.ElCanvas.Width = sLayerSize.Width
                Me.ElCanvas.Height = sLayerSize.Height
                ' Children(0) is the parent grid that DrawComponent adds first, before the
                ' watermark.
                TryCast(Me.ElCanvas.Children(0), Grid).Width = sLayerSize.Width
                TryCast(Me.ElCanvas.Children(0), Grid).Height = sLayerSize.Height
            Else
                'Type Content
                If objL.LayerType = "Content" Then
                    ' A content layer's size is set on its own grid, and alignment then positions
                    ' that fixed box within the parent grid.
                    Dim sLayerSize As New Size(100, 100)
                    sLayerSize = Me.RetriveSize(objL, Nothing)
                    gMain.Width = sLayerSize.Width
                    gMain.Height = sLayerSize.Height
                End If
            End If

            ' Margins are recomputed here because they depend on the canvas size that this loop
            ' may just have changed.
            Me.DrawMargins(objL)

        Next

    End Sub

    ''' <summary>
    ''' Tears down and rebuilds the whole visual tree from InfoMergeSettings, then adds the
    ''' watermark if requested. Without settings it only returns. All layer grids must exist before
    ''' DrawAllSize runs, because RetriveSize and DrawMargins look grids up by LayerListIndex.
    ''' </summary>
    Public Sub DrawComponent()
        ' Add PropertyChanged Events Handlers
        If Not Me.bPropertyChangedEventHandlerAdded AndAlso Not Me.InfoMergeSettings Is Nothing Then
            ' The flag keeps repeated rebuilds from attaching the same handler more than once.
            Me.bPropertyChangedEventHandlerAdded = True
            AddHandler Me.InfoMergeSettings.ListPropertyChanged, AddressOf pLayer_PropertyChanged
        End If


        If Me.InfoMergeSettings Is Nothing Then Exit Sub

        'Inizializza ArrayList
        Me.ArLayerGrids = New System.Collections.ArrayList()
        ' Clearing also detaches the watermark image, so it is added again at the end only while
        ' InfoShowWatermark is set.
        Me.ElCanvas.Children.Clear()
        ' The shared parent grid lets each layer grid use HorizontalAlignment and
        ' VerticalAlignment, which a Canvas alone does not apply.
        Dim gCanvas As New Grid
        Me.ElCanvas.Children.Add(gCanvas)

        'Grid per gestire posizione
        For Each objL As clsLayer In Me.InfoMergeSettings.Layers

            'Crea gMainGrid ed Aggiunge al canvas
            Dim gMain As New Grid
            ' Grids are added in list order, so ArLayerGrids(i) is the grid of Layers(i).
            Me.ArLayerGrids.Add(gMain)

            'Aggiunge al canvas
            gCanvas.Children.Add(gMain)
        Next


        'Get size
        Me.DrawAllSize()

        'Per ogni Layer
        For Each objL As clsLayer In Me.InfoMergeSettings.Layers

            'Ridisegna
            Me.DrawLayer(objL)
            ' Alignment and margins are set on the layer grid, while DrawLayer works inside it.
            ' DrawEffects must come after DrawLayer because it wraps the content that DrawLayer
            ' creates.
            Me.DrawAlignment(objL)
            Me.DrawMargins(objL)
            Me.DrawOpacity(objL)
            Me.DrawEffects(objL)

        Next

        'Show watermark
        If Me.InfoShowWatermark Then
            ' The z-index of 1000 keeps the watermark above layer grids whose LayerIndex stays
            ' below that value.
            Me.ElCanvas.Children.Add(Me.ElImageWatermark)
            Panel.SetZIndex(ElImageWatermark, 1000)
        End If

    End Sub

#End Region

#End Region

End Class
