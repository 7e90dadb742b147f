' Code-behind for a wizard window that takes a list of image files, builds merge layers from a
' template and lets the user edit each layer's settings before the merge runs. Data holds the
' files and MergeSettings holds the layers. Whenever MergeSettings raises LayersChanged,
' LayersModified rebuilds one LayerSettings panel per "Content" layer in grpAdvanced and binds the
' canvas-size controls to the first layer. ShowStep switches between the five step grids. The menu
' handlers lead into LoadStep2, and LoadStep3 loads the default template only while no layers
' exist. It also points the preview at Data(0). The constructor needs Data to exist before
' InitializeComponent, and it attaches its handlers only after InitializeComponent.
Imports System.Data, STICApplicationLibrary, STICLibrary.STConfig_x_
Imports System.Threading.Tasks, System.Threading, System.Globalization
Imports System.IO, System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region " --| [ Properties ] |-------------------------------------------------------------- "

    ''' <summary>
    ''' Shared list of input files. SingleMerge trims it to its first entry, and LoadStep3 uses
    ''' Data(0) as the source image for the preview.
    ''' </summary>
    Public WithEvents Data As FileList
    ''' <summary>
    ''' Loaded from "Templates\Merge as Image.xml" in LoadStep3, and only while MergeSettings has no
    ''' layers.
    ''' </summary>
    Public MergeTemplates As CTemplate

    ''' <summary>
    ''' Holds the Layers collection. Its LayersChanged event reaches LayersModified through the
    ''' handler added in the constructor.
    ''' </summary>
    Public WithEvents MergeSettings As clsMergeSettings

    ''' <summary>
    ''' Started by LoadStep3 with a 100 ms interval when no files are loaded; its Tick goes to
    ''' updateTimer_Tick.
    ''' </summary>
    Public WithEvents updateTimer As System.Windows.Threading.DispatcherTimer


#End Region

#Region " --| [ Constructor ] |--------------------------------------------------------------- "

    Public Sub New()

        ' Data comes first: the output combos' SelectionChanged (SetOutputPaths) reads it while
        ' InitializeComponent sets their first selection.
        Data = FileList.GetList()
        MergeSettings = New clsMergeSettings
        MergeTemplates = New CTemplate
        updateTimer = New System.Windows.Threading.DispatcherTimer
        ' This binding's source is the same FileList instance that Data refers to. It is set
        ' before InitializeComponent, so anything built during component loading sees a source
        ' that is already assigned.
        dataBinding = New Binding()
        dataBinding.Source = Data

        InitializeComponent()

        ' Attached only after InitializeComponent, so whatever the XAML load does to MergeSettings
        ' does not reach LayersModified.
        AddHandler MergeSettings.LayersChanged, AddressOf LayersModified
        AddHandler updateTimer.Tick, AddressOf updateTimer_Tick
        ' The controls' templates are applied by the first layout pass, before Loaded; the steps
        ' that are not shown are Hidden, not Collapsed, so theirs are applied too.
        AddHandler Me.Loaded, AddressOf BindMergeSettings
        ' From here on SetOutputPaths saves the output template the user picks.
        _cmdRun = True

    End Sub

    ''' <summary>
    ''' Shows the grid of one step of the wizard and hides the others.
    ''' </summary>
    Private Sub ShowStep(ByVal stepGrid As Grid)

        ' Hidden, not Collapsed, keeps each inactive grid in the layout. If stepGrid is not one of
        ' these five, all five end up hidden, and grids outside this array are never touched.
        For Each g As Grid In New Grid() {Step1_Menu, Step2_Files, Step3_Settings, Step4_Images, Step5_Complete}
            If g Is stepGrid Then
                g.Visibility = Windows.Visibility.Visible
            Else
                g.Visibility = Windows.Visibility.Hidden
            End If
        Next

    End Sub

#End Region

#Region " --| [ Events ] |------------------------------------------------------------------ "

#Region " --| [ Main Menu ] |------------------------------------------------------------- "

    ''' <summary>
    ''' The box is cleared only while it still holds text containing "mailto:", so an address the
    ''' user has already typed survives a later click.
    ''' </summary>
    Private Sub txtEmailClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        If Me.txtEmail.Text.Contains("mailto:") = True Then
            Me.txtEmail.Text = String.Empty
        End If


    End Sub

    Private Sub txtEmailBlank(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        If Me.txtEmail.Text.Length < 5 Then
            Me.txtEmail.Text = Me.txtEmail.ToolTip
        End If

    End Sub

    ''' <summary>
    ''' Process.Start gets the URL itself, so it is handed to the shell rather than run as a program
    ''' path.
    ''' </summary>
    Private Sub VisitWebsite(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Process.Start(ActiveProduct_x_.URLHomepage_x_)

    End Sub

    Private Sub VisitOrderSite(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Process.Start(ActiveProduct_x_.URLOrderPage_x_)

    End Sub

    ''' <summary>
    ''' Passes this window to the registration routine; nothing is read back from it here.
    ''' </summary>
    Private Sub Registration(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        STRegistration_x_.ShowRegistration(Me)

    End Sub

    ''' <summary>
    ''' Any failure is reported in a message box and the window stays open. The updater process is
    ''' started without waiting for it.
    ''' </summary>
    Private Sub CheckUpdates(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            ' The updater is copied beside itself, with overwrite on, before the launch, so the
            ' process started next runs the copy with "/update" and the updater's own file stays free.
            System.IO.File.Copy(AppPaths.Resolve("ImageMergerUpdater.exe"), AppPaths.Resolve("ImageMergerUpdater.run.exe"), True)

            ' If the copy throws, this line is skipped; an exception from either step is shown.
            Process.Start(AppPaths.Resolve("ImageMergerUpdater.run.exe"), "/update")

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The sender must be a FrameworkElement, or CType throws InvalidCastException before anything
    ''' is started.
    ''' </summary>
    Private Sub GotoPage(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' The address to open stands in the element's Tag.
        Process.Start(CStr(CType(sender, FrameworkElement).Tag))

    End Sub

    ''' <summary>
    ''' Opens the button's context menu from code by setting IsOpen, so it appears in response to
    ''' this routed event instead of only on a right-click.
    ''' </summary>
    Private Sub popupMenu(ByVal Sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Me.cmdMenuOptions.ContextMenu.IsOpen = True

    End Sub

#End Region

#Region " --| [ User Manual ] |----------------------------------------------------------- "

    ''' <summary>
    ''' Keeps only the first file. Data(0) is read into a local before Data.Reset runs, and AddFile
    ''' puts the path back. For example, with A, B and C loaded, only A is passed back to AddFile
    ''' and shown in imgImage. With an empty list nothing is reset, and the method goes straight to
    ''' step 2.
    ''' </summary>
    Private Sub SingleMerge(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If Data.Count > 0 Then
            Dim lFilePath As String = Data(0).FullPath

            Data.Reset()
            imgImage.InfoFile = lFilePath

            AddFile(lFilePath)
        End If

        ' step2a is the single-file panel and step2b the multiple-file panel; MultipleMerge sets
        ' the opposite pair. Both then share LoadStep2.
        step2a.Visibility = Windows.Visibility.Visible
        step2b.Visibility = Windows.Visibility.Hidden

        LoadStep2(sender, e)

    End Sub

    Private Sub MultipleMerge(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        step2a.Visibility = Windows.Visibility.Hidden
        step2b.Visibility = Windows.Visibility.Visible

        LoadStep2(sender, e)

    End Sub

#End Region

#Region " --| [ Step 2 ] |---------------------------------------------------------------- "

    Private Sub LoadStep2(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        ShowStep(Step2_Files)

    End Sub

    ''' <summary>
    ''' Child 0 of grpAdvanced is never changed, and child i is shown only when i equals
    ''' SelectedValue + 1. SelectedValue is the layer's LayerIndex, set by SelectedValuePath in
    ''' LayersModified. For example, a LayerIndex of 2 shows child 3 and collapses children 1, 2, 4
    ''' and so on.
    ''' </summary>
    Private Sub cboAdvancedChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        For i As Integer = 1 To grpAdvanced.Children.Count - 1

            If i = cboAdvanced.SelectedValue + 1 Then
                grpAdvanced.Children(i).Visibility = Windows.Visibility.Visible
            Else
                grpAdvanced.Children(i).Visibility = Windows.Visibility.Collapsed
            End If

        Next

    End Sub

    ''' <summary>
    ''' Undoes what LayersModified sets up. Panels are matched by a substring of their full type
    ''' name, so any type whose name contains "LayerSettings" is removed. They are gathered into a
    ''' list first because removing from Children while enumerating it would break the For Each.
    ''' ClearBinding also clears each property's value, so the canvas controls fall back to their
    ''' defaults instead of keeping the values of a layer that is gone.
    ''' </summary>
    Private Sub RemoveSettingBindings()

        Dim LSettings As UIElement

        Dim lArrayList As New ArrayList

        For Each LSettings In grpAdvanced.Children

            If LSettings.GetType.ToString.Contains("LayerSettings") Then
                lArrayList.Add(LSettings)
            End If

        Next

        For Each ControlLayer As UIElement In lArrayList
            grpAdvanced.Children.Remove(ControlLayer)
        Next

        BindingOperations.ClearBinding(cboCanvasSize, ComboBox.SelectedIndexProperty)

        BindingOperations.ClearBinding(txtCanvasWidth, TextBox.TextProperty)
        BindingOperations.ClearBinding(cboCanvasWidth, ComboBox.SelectedIndexProperty)

        BindingOperations.ClearBinding(txtCanvasHeight, TextBox.TextProperty)
        BindingOperations.ClearBinding(cboCanvasHeight, ComboBox.SelectedIndexProperty)

        BindingOperations.ClearBinding(cboCanvasRelative, ComboBox.SelectedIndexProperty)

        BindingOperations.ClearBinding(cboAdvanced, ComboBox.ItemsSourceProperty)

    End Sub

    ''' <summary>
    ''' Runs on every LayersChanged. With no layers it only tears down the panels and bindings.
    ''' Otherwise it rebuilds everything from scratch, so calling it repeatedly does not stack
    ''' duplicate panels.
    ''' </summary>
    Private Sub LayersModified(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)

        If MergeSettings.Layers.Count < 1 Then
            RemoveSettingBindings()

            Exit Sub
        End If

        Dim LSettings As UIElement
        Dim ControlLayer As UIElement
        Dim CLayer As clsLayer
        Dim lBinding As New Binding("Layers")
        lBinding.Source = MergeSettings
        lBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged

        ' SelectedValuePath makes SelectedValue return LayerIndex, which cboAdvancedChanged turns
        ' into a child position.
        cboAdvanced.DisplayMemberPath = "LayerName"
        cboAdvanced.SelectedValuePath = "LayerIndex"
        cboAdvanced.SetBinding(ComboBox.ItemsSourceProperty, lBinding)

        ' Selects the third entry of the list (index 2).
        cboAdvanced.SelectedIndex = 2

        ' Old panels are removed before new ones are added, using the same collect-then-remove
        ' step as RemoveSettingBindings.
        Dim lArrayList As New ArrayList

        For Each LSettings In grpAdvanced.Children

            If LSettings.GetType.ToString.Contains("LayerSettings") Then
                lArrayList.Add(LSettings)
            End If

        Next

        For Each ControlLayer In lArrayList
            grpAdvanced.Children.Remove(ControlLayer)
        Next

        ' Only "Content" layers, the ones MergeComponent draws, get a panel, in the order they
        ' appear in Layers; the child offset in cboAdvancedChanged relies on that order.
        For Each CLayer In MergeSettings.Layers
            If CLayer.LayerType = "Content" Then
                BindLayer(CLayer)
            End If
        Next

        ' SelectedIndex was set before the new panels existed, so visibility is recomputed here
        ' once they are in grpAdvanced.
        cboAdvancedChanged(Nothing, Nothing)

        If MergeSettings.Layers.Count > 0 Then

            ' The canvas-size controls all follow Layers(0), the first layer, no matter which
            ' layer cboAdvanced has selected. These bindings are TwoWay, so edits write straight
            ' into that layer.
            lBinding = New Binding("Area")
            lBinding.Source = MergeSettings.Layers(0)
            lBinding.Mode = BindingMode.TwoWay

            cboCanvasSize.SetBinding(ComboBox.SelectedIndexProperty, lBinding)

            lBinding = New Binding("AreaCustomWidth")
            lBinding.Source = MergeSettings.Layers(0)
            ' Only the text boxes use the PropertyChanged trigger, so each keystroke reaches the
            ' layer instead of waiting for focus to leave the box.
            lBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
            lBinding.Mode = BindingMode.TwoWay

            txtCanvasWidth.SetBinding(TextBox.TextProperty, lBinding)

            lBinding = New Binding("AreaCustomWidthType")
            lBinding.Source = MergeSettings.Layers(0)
            lBinding.Mode = BindingMode.TwoWay

            cboCanvasWidth.SetBinding(ComboBox.SelectedIndexProperty, lBinding)

            lBinding = New Binding("AreaCustomHeight")
            lBinding.Source = MergeSettings.Layers(0)
            lBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
            lBinding.Mode = BindingMode.TwoWay

            txtCanvasHeight.SetBinding(TextBox.TextProperty, lBinding)

            lBinding = New Binding("AreaCustomHeightType")
            lBinding.Source = MergeSettings.Layers(0)
            lBinding.Mode = BindingMode.TwoWay

            cboCanvasHeight.SetBinding(ComboBox.SelectedIndexProperty, lBinding)

            lBinding = New Binding("AreaCustomRelativeTo")
            lBinding.Source = MergeSettings.Layers(0)
            lBinding.Mode = BindingMode.TwoWay

            cboCanvasRelative.SetBinding(ComboBox.SelectedIndexProperty, lBinding)

            ' The merge image preview is bound to MergeSettings, not to a layer, so it follows
            ' MergeImagePath, the template's or the custom merge image.
            lBinding = New Binding("MergeImagePath")
            lBinding.Source = MergeSettings
            lBinding.Mode = BindingMode.TwoWay

            imgMerge.SetBinding(ImagePreview.InfoFileProperty, lBinding)

            ' OneWay with a converter: grpCustomSize's visibility follows the first layer's
            ' IsCustomSize and is never written back.
            lBinding = New Binding("IsCustomSize")
            lBinding.Source = MergeSettings.Layers(0)
            lBinding.Converter = New BooleanToVisible
            lBinding.ConverterParameter = "IsCustomSize"
            lBinding.Mode = BindingMode.OneWay

            grpCustomSize.SetBinding(UIElement.VisibilityProperty, lBinding)

        End If

    End Sub

    ''' <summary>
    ''' Builds one LayerSettings panel for a layer. Each Info property is bound to the layer
    ''' property of the matching name. Editable values are bound TwoWay, and the Is… flags are bound
    ''' OneWay. The panel is appended to grpAdvanced only after all its bindings are set.
    ''' </summary>
    Private Sub BindLayer(ByVal lLayer As clsLayer)

        Dim LSettings As New LayerSettings
        Dim lBinding As Binding

        lBinding = New Binding("LayerName")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoLayerNameProperty, lBinding)

        ' No Mode is set here, so this binding uses the default mode of
        ' InfoShowLayerSourceProperty.
        lBinding = New Binding("Show_LayerSource")
        lBinding.Source = lLayer
        LSettings.SetBinding(LayerSettings.InfoShowLayerSourceProperty, lBinding)

        lBinding = New Binding("LayerIndex")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoLayerIndexProperty, lBinding)

        '-- CONTENT --

        lBinding = New Binding("ContentType")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoContentTypeProperty, lBinding)

        lBinding = New Binding("ContentText")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoContentTextProperty, lBinding)

        lBinding = New Binding("ContentImagePath")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoContentImagePathProperty, lBinding)

        lBinding = New Binding("ContentColorStart")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoContentColorStartProperty, lBinding)

        lBinding = New Binding("ContentColorEnd")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoContentColorEndProperty, lBinding)

        '-- AREA --

        lBinding = New Binding("Area")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoAreaProperty, lBinding)

        lBinding = New Binding("AreaCustomWidth")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoAreaCustomWidthProperty, lBinding)

        lBinding = New Binding("AreaCustomWidthType")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoAreaCustomWidthTypeProperty, lBinding)

        lBinding = New Binding("AreaCustomHeight")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoAreaCustomHeightProperty, lBinding)

        lBinding = New Binding("AreaCustomHeightType")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoAreaCustomHeightTypeProperty, lBinding)

        lBinding = New Binding("AreaCustomRelativeTo")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoAreaCustomRelativeToProperty, lBinding)

        lBinding = New Binding("AreaStretchType")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoAreaStretchTypeProperty, lBinding)

        lBinding = New Binding("AreaProportions")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoAreaProportionsProperty, lBinding)

        lBinding = New Binding("AreaAlignment")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoAreaAlignmentProperty, lBinding)

        '-- MARGINS --

        lBinding = New Binding("MarginLeft")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoMarginLeftProperty, lBinding)

        lBinding = New Binding("MarginLeftType")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoMarginLeftTypeProperty, lBinding)

        lBinding = New Binding("MarginRight")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoMarginRightProperty, lBinding)

        lBinding = New Binding("MarginRightType")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoMarginRightTypeProperty, lBinding)

        lBinding = New Binding("MarginTop")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoMarginTopProperty, lBinding)

        lBinding = New Binding("MarginTopType")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoMarginTopTypeProperty, lBinding)

        lBinding = New Binding("MarginBottom")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoMarginBottomProperty, lBinding)

        lBinding = New Binding("MarginBottomType")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoMarginBottomTypeProperty, lBinding)

        '-- OPACITY --

        lBinding = New Binding("OpacityType")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoOpacityTypeProperty, lBinding)

        lBinding = New Binding("OpacityStart")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoOpacityStartProperty, lBinding)

        lBinding = New Binding("OpacityEnd")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoOpacityEndProperty, lBinding)

        lBinding = New Binding("OpacityStartX")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoOpacityStartXProperty, lBinding)

        lBinding = New Binding("OpacityStartY")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoOpacityStartYProperty, lBinding)

        lBinding = New Binding("OpacityEndX")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoOpacityEndXProperty, lBinding)

        lBinding = New Binding("OpacityEndY")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoOpacityEndYProperty, lBinding)

        '-- EFFECTS --

        lBinding = New Binding("Effect_Blur")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoEffectBlurProperty, lBinding)

        lBinding = New Binding("Effect_DropShadow")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoEffectDropShadowProperty, lBinding)

        lBinding = New Binding("Effect_MoreBlur")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.TwoWay
        LSettings.SetBinding(LayerSettings.InfoEffectMoreBlurProperty, lBinding)

        '-- EXTRA --

        lBinding = New Binding("IsContentTypeBackground")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.OneWay
        LSettings.SetBinding(LayerSettings.InfoIsContentTypeBackgroundProperty, lBinding)

        lBinding = New Binding("IsContentTypeCustomImage")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.OneWay
        LSettings.SetBinding(LayerSettings.InfoIsContentTypeCustomImageProperty, lBinding)

        lBinding = New Binding("IsContentTypeImage")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.OneWay
        LSettings.SetBinding(LayerSettings.InfoIsContentTypeImageProperty, lBinding)

        lBinding = New Binding("IsContentTypeText")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.OneWay
        LSettings.SetBinding(LayerSettings.InfoIsContentTypeTextProperty, lBinding)

        lBinding = New Binding("IsCustomSize")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.OneWay
        LSettings.SetBinding(LayerSettings.InfoIsCustomSizeProperty, lBinding)

        lBinding = New Binding("IsSimpleOpacity")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.OneWay
        LSettings.SetBinding(LayerSettings.InfoIsSimpleOpacityProperty, lBinding)

        lBinding = New Binding("IsExpandedOpacity")
        lBinding.Source = lLayer
        lBinding.Mode = BindingMode.OneWay
        LSettings.SetBinding(LayerSettings.InfoIsExpandedOpacityProperty, lBinding)

        ' The panel is appended last, so its position in Children follows the order in which
        ' LayersModified calls BindLayer.
        grpAdvanced.Children.Add(LSettings)

    End Sub

    Private Sub Hold()

    End Sub

#End Region

#Region " --| [ Step 3 ] |---------------------------------------------------------------- "

    ''' <summary>
    ''' With no files loaded, the wizard stays on step 2 and the timer is started; every call
    ''' restarts it. Otherwise step 3 is shown, and the default template is loaded only while no
    ''' layers exist. Returning to step 3 therefore keeps the user's layer edits and only refreshes
    ''' the source image.
    ''' </summary>
    Private Sub LoadStep3(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        If Data.Count < 1 Then
            ' The arguments are days, hours, minutes, seconds and milliseconds, so this interval
            ' is 100 ms.
            updateTimer.Interval = New TimeSpan(0, 0, 0, 0, 100)
            updateTimer.Start()
            Exit Sub
        End If

        ShowStep(Step3_Settings)

        If MergeSettings.Layers.Count < 1 Then

            ' TrimEnd strips the backslash at the end of the base directory, so exactly one
            ' separator is joined: "X:\Tool\" becomes "X:\Tool\Templates\Merge as Image.xml".
            MergeTemplates.LoadFromFile(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c) + "\Templates\Merge as Image.xml")
            ' The template is loaded first, then the template tree is initialised, and only then
            ' is the preview drawn.
            handleTemplateTreeInit()
            mergePreviewCtl.DrawComponent()

        End If

        ' Count is at least 1 here, because of the check at the top. The preview is switched to
        ' the first file each time this runs, and its watermark is turned off.
        MergeSettings.SourceImagePath = Data(0).FullPath
        mergePreviewCtl.InfoShowWatermark = False

    End Sub

#End Region

#End Region


End Class
