' Holds the settings of one image layer as a WPF control whose every value is a dependency
' property, so each value can be bound, styled and shown in a designer's property panel. Each
' setting follows the same pattern: a shared read-only field registers the property with
' LayerSettings as owner, and a CLR wrapper property calls GetValue and SetValue on that field.
' The settings fall into groups for layer identity, content, area sizing and stretching, four
' margins, opacity, effects, and Boolean flags for content type, sizing and opacity mode. No
' member reads another, so there is no call order to keep, and the class keeps no value consistent
' with any other. Whatever consumes these settings must interpret the Int32 codes and parse the
' text fields.
Imports STICLibrary
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media



''' <summary>
''' LayerSettings keeps no instance fields of its own. All of its state lives in the dependency
''' property store inherited through Control and is reached only through GetValue and SetValue. WPF
''' requires those calls to come from the thread that created the control, and throws
''' InvalidOperationException otherwise.
''' </summary>
Public Class LayerSettings
    Inherits Control
    
    ' Layer props
    Public Shared ReadOnly InfoLayerNameProperty As DependencyProperty = DependencyProperty.Register("LayerName", GetType (String), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))
    
    ''' <summary>
    ''' The three attributes on each wrapper feed designers and property grids. Description gives
    ''' the hint text, DisplayName the label and Category the group, so every setting in this class
    ''' is listed under Common Properties. They do not change how the value is stored.
    ''' </summary>
    <System.ComponentModel.Description("LayerName")>
    <System.ComponentModel.Category("Common Properties")>
    <System.ComponentModel.DisplayName("LayerName")>
	Public Property InfoLayerName() As String
        Get
            ' GetValue returns Object, and CType narrows it to String. A Nothing in the store
            ' comes back as Nothing, so callers must handle a layer whose name reads as Nothing.
            Return CType(Me.GetValue(InfoLayerNameProperty), String)
        End Get

		Set(value As String)
			' Bindings, styles and animations write through InfoLayerNameProperty directly and
			' skip this setter. Any check or side effect added here would therefore not run for
			' them; a callback in the property metadata would.
			Me.SetValue(InfoLayerNameProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' WPF keys this property by the registered name LayerIndex on LayerSettings; the wrapper name
    ''' InfoLayerIndex is not used for that. Register throws if the same name is registered twice
    ''' for one owner type, so any new setting added here needs a registered name no other field
    ''' uses.
    ''' </summary>
    Public Shared ReadOnly InfoLayerIndexProperty As DependencyProperty = DependencyProperty.Register("LayerIndex", GetType (Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("LayerIndex")>
    <System.ComponentModel.Category("Common Properties")>
    <System.ComponentModel.DisplayName("LayerIndex")>
	Public Property InfoLayerIndex() As Int32
        Get
            ' In Visual Basic, CType from Object to Int32 unboxes the stored value and converts a
            ' Nothing object to 0, so this getter never hands back Nothing.
            Return CType(Me.GetValue(InfoLayerIndexProperty), Int32)
        End Get

		Set(value As Int32)
			' SetValue boxes the Int32 into the property store. Assigning a value equal to the
			' current one raises no change notification, so a repeated assignment cannot serve as
			' a refresh signal.
			Me.SetValue(InfoLayerIndexProperty, value)
		End Set
    End Property

    ' Content props
    Public Shared ReadOnly InfoContentTypeProperty As DependencyProperty = DependencyProperty.Register("ContentType", GetType (Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("ContentType")>
    <System.ComponentModel.Category("Common Properties")>
    <System.ComponentModel.DisplayName("ContentType")>
	Public Property InfoContentType() As Int32
        Get
            ' InfoContentType is a plain Int32 code. Nothing in this class maps codes to meanings
            ' or checks a range, and the IsContentType flags further down are not derived from it.
            Return CType(Me.GetValue(InfoContentTypeProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoContentTypeProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' The image path is stored as text only. No file is opened or checked when it is set, so any
    ''' string, including Nothing, is accepted.
    ''' </summary>
    Public Shared ReadOnly InfoContentImagePathProperty As DependencyProperty = DependencyProperty.Register("ContentImagePath", GetType (String), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("ContentImagePath")>
    <System.ComponentModel.Category("Common Properties")>
    <System.ComponentModel.DisplayName("ContentImagePath")>
	Public Property InfoContentImagePath() As String
        Get
            Return CType(Me.GetValue(InfoContentImagePathProperty), String)
        End Get

		Set(value As String)
			' Because the metadata has no change callback, setting a new path does not reload or
			' redraw anything on this control; a reader must observe the property to react.
			Me.SetValue(InfoContentImagePathProperty, value) 
		End Set
    End Property

    Public Shared ReadOnly InfoContentTextProperty As DependencyProperty = DependencyProperty.Register("ContentText", GetType(String), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("ContentText")>
    <System.ComponentModel.Category("Common Properties")>
    <System.ComponentModel.DisplayName("ContentText")>
	Public Property InfoContentText() As String
        Get
            ' Content text is returned exactly as stored, with no trimming or length limit applied
            ' in this class.
            Return CType(Me.GetValue(InfoContentTextProperty), String)
        End Get

		Set(value As String)
			Me.SetValue(InfoContentTextProperty, value)
		End Set
    End Property


    ''' <summary>
    ''' The metadata built here carries no flags such as AffectsRender or AffectsMeasure. Changing a
    ''' color, or any other setting in this class, does not by itself make WPF re-measure,
    ''' re-arrange or redraw this control.
    ''' </summary>
    Public Shared ReadOnly InfoContentColorStartProperty As DependencyProperty = DependencyProperty.Register("ContentColorStart", GetType(Color), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("ContentColorStart")>
    <System.ComponentModel.DisplayName("ContentColorStart")>
    <System.ComponentModel.Category("Common Properties")> _
    Public Property InfoContentColorStart() As Color
        Get
            ' The boxed value is kept as Object first so it can be tested for Nothing before the
            ' cast.
            Dim value = Me.GetValue(InfoContentColorStartProperty)
            If value Is Nothing Then
                ' Returning Nothing from a property typed Color yields the default Color
                ' structure, with A, R, G and B all 0, not a null reference. A caller cannot tell
                ' this case apart from a stored color with all channels 0.
                Return Nothing
            End If

            ' CType unboxes a copy of the Color structure. Changing the channels of the returned
            ' copy leaves the stored setting as it was until the copy is passed back through the
            ' setter.
            Return CType(value, Color)
        End Get

		Set(value As Color)
			Me.SetValue(InfoContentColorStartProperty, value)
		End Set
    End Property

    Public Shared ReadOnly InfoContentColorEndProperty As DependencyProperty = DependencyProperty.Register("ContentColorEnd", GetType(Color), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("ContentColorEnd")>
    <System.ComponentModel.DisplayName("ContentColorEnd")>
    <System.ComponentModel.Category("Common Properties")> _
    Public Property InfoContentColorEnd() As Color
        Get
            ' Same Nothing check as InfoContentColorStart, so both colors read back the same way
            ' when the store holds Nothing.
            Dim value = Me.GetValue(InfoContentColorEndProperty)
            If value Is Nothing Then
                Return Nothing
            End If

            Return CType(value, Color)
        End Get

		Set(value As Color)
			' The start and end colors are set independently. Nothing here requires both to be
			' set, or to differ, before the values are read.
			Me.SetValue(InfoContentColorEndProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' InfoArea is an Int32 code stored on its own. The custom width, height and their type codes
    ''' below are kept whatever this code holds, because no member links them.
    ''' </summary>
    Public Shared ReadOnly InfoAreaProperty As DependencyProperty = DependencyProperty.Register("Area", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("Area")>
    <System.ComponentModel.DisplayName("Area")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoArea() As Int32
        Get
            Return CType(Me.GetValue(InfoAreaProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoAreaProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' Custom width is registered as String, not as a number, and is paired with the Int32 code in
    ''' InfoAreaCustomWidthType.
    ''' </summary>
    Public Shared ReadOnly InfoAreaCustomWidthProperty As DependencyProperty = DependencyProperty.Register("AreaCustomWidth", GetType (String), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("AreaCustomWidth")>
    <System.ComponentModel.Category("Common Properties")>
    <System.ComponentModel.DisplayName("AreaCustomWidth")>
    Public Property InfoAreaCustomWidth() As String
        Get
            ' No parsing happens on read, so any text, including Nothing, comes back as it was
            ' stored, and the reader must convert it to a number.
            Return CType(Me.GetValue(InfoAreaCustomWidthProperty), String)
        End Get

		Set(value As String)
			Me.SetValue(InfoAreaCustomWidthProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' Changing this type code leaves the text in InfoAreaCustomWidth untouched, and changing the
    ''' text leaves this code untouched. The caller must set both together to keep the pair
    ''' meaningful.
    ''' </summary>
    Public Shared ReadOnly InfoAreaCustomWidthTypeProperty As DependencyProperty = DependencyProperty.Register("AreaCustomWidthType", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("AreaCustomWidthType")>
    <System.ComponentModel.DisplayName("AreaCustomWidthType")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoAreaCustomWidthType() As Int32
        Get
            Return CType(Me.GetValue(InfoAreaCustomWidthTypeProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoAreaCustomWidthTypeProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' Height mirrors width: a String value in InfoAreaCustomHeight paired with the Int32 code in
    ''' InfoAreaCustomHeightType, with no parsing or validation on either.
    ''' </summary>
    Public Shared ReadOnly InfoAreaCustomHeightProperty As DependencyProperty = DependencyProperty.Register("AreaCustomHeight", GetType (String), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("AreaCustomHeight")>
    <System.ComponentModel.DisplayName("AreaCustomHeight")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoAreaCustomHeight() As String
        Get
            Return CType(Me.GetValue(InfoAreaCustomHeightProperty), String)
        End Get

		Set(value As String)
			Me.SetValue(InfoAreaCustomHeightProperty, value)
		End Set
    End Property

    Public Shared ReadOnly InfoAreaCustomHeightTypeProperty As DependencyProperty = DependencyProperty.Register("AreaCustomHeightType", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("AreaCustomHeightType")>
    <System.ComponentModel.DisplayName("AreaCustomHeightType")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoAreaCustomHeightType() As Int32
        Get
            Return CType(Me.GetValue(InfoAreaCustomHeightTypeProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoAreaCustomHeightTypeProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' InfoAreaCustomRelativeTo is another bare Int32 code. Any integer, negative ones included, is
    ''' stored as given.
    ''' </summary>
    Public Shared ReadOnly InfoAreaCustomRelativeToProperty As DependencyProperty = DependencyProperty.Register("AreaCustomRelativeTo", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("AreaCustomRelativeTo")>
    <System.ComponentModel.DisplayName("AreaCustomRelativeTo")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoAreaCustomRelativeTo() As Int32
        Get
            Return CType(Me.GetValue(InfoAreaCustomRelativeToProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoAreaCustomRelativeToProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' Stretch type is an Int32 code and does not interact with InfoAreaProportions in this class;
    ''' both are stored separately.
    ''' </summary>
    Public Shared ReadOnly InfoAreaStretchTypeProperty As DependencyProperty = DependencyProperty.Register("AreaStretchType", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("AreaStretchType")>
    <System.ComponentModel.DisplayName("AreaStretchType")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoAreaStretchType() As Int32
        Get
            Return CType(Me.GetValue(InfoAreaStretchTypeProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoAreaStretchTypeProperty, value)
		End Set
    End Property

    Public Shared ReadOnly InfoAreaProportionsProperty As DependencyProperty = DependencyProperty.Register("AreaProportions", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("AreaProportions")>
    <System.ComponentModel.DisplayName("AreaProportions")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoAreaProportions() As Boolean
        Get
            ' In Visual Basic, CType from a Nothing object to Boolean gives False, so this getter
            ' returns False rather than Nothing.
            Return CType(Me.GetValue(InfoAreaProportionsProperty), Boolean)
        End Get

		Set(value As Boolean)
			Me.SetValue(InfoAreaProportionsProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' Alignment is an Int32 code with no range check, stored independently of the margins that
    ''' follow.
    ''' </summary>
    Public Shared ReadOnly InfoAreaAlignmentProperty As DependencyProperty = DependencyProperty.Register("AreaAlignment", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("AreaAlignment")>
    <System.ComponentModel.DisplayName("AreaAlignment")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoAreaAlignment() As Int32
        Get
            Return CType(Me.GetValue(InfoAreaAlignmentProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoAreaAlignmentProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' Each of the four margins uses the same pair as the custom size: a text value plus an Int32
    ''' type code. Left, Right, Top and Bottom are stored separately, so one uniform margin takes
    ''' four text assignments and four code assignments.
    ''' </summary>
    Public Shared ReadOnly InfoMarginLeftProperty As DependencyProperty = DependencyProperty.Register("MarginLeft", GetType (String), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("MarginLeft")>
    <System.ComponentModel.DisplayName("MarginLeft")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoMarginLeft() As String
        Get
            Return CType(Me.GetValue(InfoMarginLeftProperty), String)
        End Get

		Set(value As String)
			Me.SetValue(InfoMarginLeftProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' The left margin's code is kept apart from its text in InfoMarginLeft, as with the width
    ''' pair.
    ''' </summary>
    Public Shared ReadOnly InfoMarginLeftTypeProperty As DependencyProperty = DependencyProperty.Register("MarginLeftType", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("MarginLeftType")>
    <System.ComponentModel.DisplayName("MarginLeftType")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoMarginLeftType() As Int32
        Get
            Return CType(Me.GetValue(InfoMarginLeftTypeProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoMarginLeftTypeProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' Right margin text; stored unparsed, like the other margins.
    ''' </summary>
    Public Shared ReadOnly InfoMarginRightProperty As DependencyProperty = DependencyProperty.Register("MarginRight", GetType (String), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("MarginRight")>
    <System.ComponentModel.DisplayName("MarginRight")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoMarginRight() As String
        Get
            Return CType(Me.GetValue(InfoMarginRightProperty), String)
        End Get

		Set(value As String)
			Me.SetValue(InfoMarginRightProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' The code for the right margin, set and read independently of InfoMarginRight.
    ''' </summary>
    Public Shared ReadOnly InfoMarginRightTypeProperty As DependencyProperty = DependencyProperty.Register("MarginRightType", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("MarginRightType")>
    <System.ComponentModel.DisplayName("MarginRightType")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoMarginRightType() As Int32
        Get
            Return CType(Me.GetValue(InfoMarginRightTypeProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoMarginRightTypeProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' Top margin text, with the same String and no-validation handling as the left and right
    ''' margins.
    ''' </summary>
    Public Shared ReadOnly InfoMarginTopProperty As DependencyProperty = DependencyProperty.Register("MarginTop", GetType (String), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("MarginTop")>
    <System.ComponentModel.DisplayName("MarginTop")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoMarginTop() As String
        Get
            Return CType(Me.GetValue(InfoMarginTopProperty), String)
        End Get

		Set(value As String)
			Me.SetValue(InfoMarginTopProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' The code for the top margin. No member copies it to or from the other margin codes.
    ''' </summary>
    Public Shared ReadOnly InfoMarginTopTypeProperty As DependencyProperty = DependencyProperty.Register("MarginTopType", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("MarginTopType")>
    <System.ComponentModel.DisplayName("MarginTopType")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoMarginTopType() As Int32
        Get
            Return CType(Me.GetValue(InfoMarginTopTypeProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoMarginTopTypeProperty, value)
		End Set
    End Property


    ''' <summary>
    ''' Bottom margin text, the last of the four margin strings.
    ''' </summary>
    Public Shared ReadOnly InfoMarginBottomProperty As DependencyProperty = DependencyProperty.Register("MarginBottom", GetType (String), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("MarginBottom")>
    <System.ComponentModel.DisplayName("MarginBottom")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoMarginBottom() As String
        Get
            Return CType(Me.GetValue(InfoMarginBottomProperty), String)
        End Get

		Set(value As String)
			Me.SetValue(InfoMarginBottomProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' The code for the bottom margin; like every Int32 code here, it is stored and returned
    ''' unchanged.
    ''' </summary>
    Public Shared ReadOnly InfoMarginBottomTypeProperty As DependencyProperty = DependencyProperty.Register("MarginBottomType", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("MarginBottomType")>
    <System.ComponentModel.DisplayName("MarginBottomType")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoMarginBottomType() As Int32
        Get
            Return CType(Me.GetValue(InfoMarginBottomTypeProperty), Int32)
        End Get

		Set(value As Int32)
			Me.SetValue(InfoMarginBottomTypeProperty, value)
		End Set
    End Property

    ''' <summary>
    ''' InfoOpacityType, InfoOpacityStart and InfoOpacityEnd are Int32 values, while the four
    ''' coordinates below are Double. No member clamps any of them, so out-of-range numbers are
    ''' stored as given.
    ''' </summary>
    Public Shared ReadOnly InfoOpacityTypeProperty As DependencyProperty = DependencyProperty.Register("OpacityType", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("OpacityType")>
    <System.ComponentModel.DisplayName("OpacityType")> _
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoOpacityType() As Int32
        Get
            Return CType(Me.GetValue(InfoOpacityTypeProperty), Int32)
        End Get

        Set(value As Int32)
            Me.SetValue(InfoOpacityTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The start and end values are not ordered or compared. A start greater than the end is kept
    ''' exactly as set.
    ''' </summary>
    Public Shared ReadOnly InfoOpacityStartProperty As DependencyProperty = DependencyProperty.Register("OpacityStart", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("OpacityStart")>
    <System.ComponentModel.DisplayName("OpacityStart")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoOpacityStart() As Int32
        Get
            Return CType(Me.GetValue(InfoOpacityStartProperty), Int32)
        End Get

        Set(value As Int32)
            Me.SetValue(InfoOpacityStartProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InfoOpacityEndProperty As DependencyProperty = DependencyProperty.Register("OpacityEnd", GetType(Int32), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("OpacityEnd")>
    <System.ComponentModel.DisplayName("OpacityEnd")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoOpacityEnd() As Int32
        Get
            Return CType(Me.GetValue(InfoOpacityEndProperty), Int32)
        End Get

        Set(value As Int32)
            Me.SetValue(InfoOpacityEndProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The four coordinates are Double. CType from a Nothing object to Double gives 0.0. Because
    ''' the registration supplies no validation callback, NaN and infinity are also accepted by
    ''' SetValue.
    ''' </summary>
    Public Shared ReadOnly InfoOpacityStartXProperty As DependencyProperty = DependencyProperty.Register("OpacityStartX", GetType(Double), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("OpacityStartX")>
    <System.ComponentModel.DisplayName("OpacityStartX")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoOpacityStartX() As Double
        Get
            Return CType(Me.GetValue(InfoOpacityStartXProperty), Double)
        End Get

        Set(value As Double)
            Me.SetValue(InfoOpacityStartXProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The Y coordinate is independent of the X coordinate, so a point needs two assignments.
    ''' </summary>
    Public Shared ReadOnly InfoOpacityStartYProperty As DependencyProperty = DependencyProperty.Register("OpacityStartY", GetType(Double), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("OpacityStartY")>
    <System.ComponentModel.DisplayName("OpacityStartY")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoOpacityStartY() As Double
        Get
            Return CType(Me.GetValue(InfoOpacityStartYProperty), Double)
        End Get

        Set(value As Double)
            Me.SetValue(InfoOpacityStartYProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The end point uses the same Double handling as the start point, and no member relates the
    ''' two points.
    ''' </summary>
    Public Shared ReadOnly InfoOpacityEndXProperty As DependencyProperty = DependencyProperty.Register("OpacityEndX", GetType(Double), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("OpacityEndX")>
    <System.ComponentModel.DisplayName("OpacityEndX")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoOpacityEndX() As Double
        Get
            Return CType(Me.GetValue(InfoOpacityEndXProperty), Double)
        End Get

        Set(value As Double)
            Me.SetValue(InfoOpacityEndXProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Last of the four coordinates; like the others, it does not react to InfoOpacityType or the
    ''' opacity flags.
    ''' </summary>
    Public Shared ReadOnly InfoOpacityEndYProperty As DependencyProperty = DependencyProperty.Register("OpacityEndY", GetType(Double), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("OpacityEndY")>
    <System.ComponentModel.DisplayName("OpacityEndY")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoOpacityEndY() As Double
        Get
            Return CType(Me.GetValue(InfoOpacityEndYProperty), Double)
        End Get

        Set(value As Double)
            Me.SetValue(InfoOpacityEndYProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Blur, drop shadow and more blur are three independent flags. Setting one does not clear
    ''' another, so all three can be True at once.
    ''' </summary>
    Public Shared ReadOnly InfoEffectBlurProperty As DependencyProperty = DependencyProperty.Register("EffectBlur", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("EffectBlur")>
    <System.ComponentModel.DisplayName("EffectBlur")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoEffectBlur() As Boolean
        Get
            Return CType(Me.GetValue(InfoEffectBlurProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoEffectBlurProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InfoEffectDropShadowProperty As DependencyProperty = DependencyProperty.Register("EffectDropShadow", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("EffectDropShadow")>
    <System.ComponentModel.DisplayName("EffectDropShadow")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoEffectDropShadow() As Boolean
        Get
            Return CType(Me.GetValue(InfoEffectDropShadowProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoEffectDropShadowProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' InfoEffectMoreBlur is not tied to InfoEffectBlur here; it can be True while InfoEffectBlur
    ''' is False.
    ''' </summary>
    Public Shared ReadOnly InfoEffectMoreBlurProperty As DependencyProperty = DependencyProperty.Register("EffectMoreBlur", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("EffectMoreBlur")>
    <System.ComponentModel.DisplayName("EffectMoreBlur")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoEffectMoreBlur() As Boolean
        Get
            Return CType(Me.GetValue(InfoEffectMoreBlurProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoEffectMoreBlurProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The wrapper only stores this flag. No visibility or rendering change on this control follows
    ''' from setting it.
    ''' </summary>
    Public Shared ReadOnly InfoShowLayerSourceProperty As DependencyProperty = DependencyProperty.Register("ShowLayerSource", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("ShowLayerSource")>
    <System.ComponentModel.DisplayName("ShowLayerSource")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoShowLayerSource() As Boolean
        Get
            Return CType(Me.GetValue(InfoShowLayerSourceProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoShowLayerSourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The four IsContentType flags are separate Booleans, not one choice. Nothing makes them
    ''' mutually exclusive or keeps them in step with InfoContentType. For example, after
    ''' InfoContentType changes, InfoIsContentTypeText still reads True if it was set True earlier
    ''' and never cleared.
    ''' </summary>
    Public Shared ReadOnly InfoIsContentTypeBackgroundProperty As DependencyProperty = DependencyProperty.Register("IsContentTypeBackground", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("IsContentTypeBackground")>
    <System.ComponentModel.DisplayName("IsContentTypeBackground")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoIsContentTypeBackground() As Boolean
        Get
            Return CType(Me.GetValue(InfoIsContentTypeBackgroundProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoIsContentTypeBackgroundProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Custom image is its own flag, held apart from InfoIsContentTypeImage; both can read True at
    ''' the same time.
    ''' </summary>
    Public Shared ReadOnly InfoIsContentTypeCustomImageProperty As DependencyProperty = DependencyProperty.Register("IsContentTypeCustomImage", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("IsContentTypeCustomImage")>
    <System.ComponentModel.DisplayName("IsContentTypeCustomImage")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoIsContentTypeCustomImage() As Boolean
        Get
            Return CType(Me.GetValue(InfoIsContentTypeCustomImageProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoIsContentTypeCustomImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InfoIsContentTypeImageProperty As DependencyProperty = DependencyProperty.Register("IsContentTypeImage", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("IsContentTypeImage")>
    <System.ComponentModel.DisplayName("IsContentTypeImage")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoIsContentTypeImage() As Boolean
        Get
            Return CType(Me.GetValue(InfoIsContentTypeImageProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoIsContentTypeImageProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Text flag, the last of the four content-type flags. Any combination of the four can be
    ''' stored.
    ''' </summary>
    Public Shared ReadOnly InfoIsContentTypeTextProperty As DependencyProperty = DependencyProperty.Register("IsContentTypeText", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))
    
    <System.ComponentModel.Description("IsContentTypeText")>
    <System.ComponentModel.DisplayName("IsContentTypeText")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoIsContentTypeText() As Boolean
        Get
            Return CType(Me.GetValue(InfoIsContentTypeTextProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoIsContentTypeTextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' InfoIsCustomSize does not read or set InfoArea or the custom width and height values, so the
    ''' caller must keep the flag and those settings consistent.
    ''' </summary>
    Public Shared ReadOnly InfoIsCustomSizeProperty As DependencyProperty = DependencyProperty.Register("IsCustomSize", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("IsCustomSize")>
    <System.ComponentModel.DisplayName("IsCustomSize")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoIsCustomSize() As Boolean
        Get
            Return CType(Me.GetValue(InfoIsCustomSizeProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoIsCustomSizeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Expanded and simple opacity are two independent flags rather than one switch. Both can be
    ''' True or both False, and neither is derived from InfoOpacityType.
    ''' </summary>
    Public Shared ReadOnly InfoIsExpandedOpacityProperty As DependencyProperty = DependencyProperty.Register("IsExpandedOpacity", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("IsExpandedOpacity")>
    <System.ComponentModel.DisplayName("IsExpandedOpacity")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoIsExpandedOpacity() As Boolean
        Get
            Return CType(Me.GetValue(InfoIsExpandedOpacityProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(InfoIsExpandedOpacityProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' With only a default value given to the metadata, BindsTwoWayByDefault is not set. A binding
    ''' that targets this or any other setting here and omits Mode is one-way, so an editor that
    ''' writes back through such a binding must request TwoWay.
    ''' </summary>
    Public Shared ReadOnly InfoIsSimpleOpacityProperty As DependencyProperty = DependencyProperty.Register("IsSimpleOpacity", GetType(Boolean), GetType(LayerSettings), New FrameworkPropertyMetadata(Nothing))

    <System.ComponentModel.Description("IsSimpleOpacity")>
    <System.ComponentModel.DisplayName("IsSimpleOpacity")>
    <System.ComponentModel.Category("Common Properties")>
    Public Property InfoIsSimpleOpacity() As Boolean
        Get
            Return CType(Me.GetValue(InfoIsSimpleOpacityProperty), Boolean)
        End Get

        Set(value As Boolean)
            ' As with every wrapper in this class, the value is written straight into the property
            ' store, with no notification beyond what WPF raises for the dependency property
            ' itself.
            Me.SetValue(InfoIsSimpleOpacityProperty, value)
        End Set
    End Property
End Class
