' Holds the settings of one image layer as bindable properties, plus a converter that turns a
' Boolean into a Visibility. Each setter stores its value and raises PropertyChanged with the
' property's name. The setters of ContentImageSource, ContentType, ContentText and Area also call
' CalculateContentSize, which recomputes IsCustomSize, the four IsContentType flags,
' ContentImageWidth and ContentImageHeight. The OpacityType setter calls CalculateOpacity to set
' the two opacity flags. Setting ContentImagePath loads an image into ContentImageSource, so the
' size follows from the path alone.
Imports System.Windows.Media
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows
Imports System.ComponentModel


''' <summary>
''' Maps a Boolean to Visibility for data binding: a value equal to True gives Visible, and False or
''' Nothing gives Collapsed, so a hidden element also gives up its layout space.
''' </summary>
<ValueConversion(GetType(Boolean), GetType(Visibility))> _
Public NotInheritable Class BooleanToVisible
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, _
        ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Select Case value
            Case True
                Return Visibility.Visible
            Case Else
                Return Visibility.Collapsed
        End Select
    End Function

    ''' <summary>
    ''' Reverses the mapping: only Visibility.Visible gives True, so both Collapsed and Hidden come
    ''' back as False.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, _
        ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Select Case value
            Case Visibility.Visible
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class

''' <summary>
''' Stores one layer's values, derives the flags and content size from them, and notifies listeners
''' of every change; nothing is drawn here except the text measurement in CalculateContentSize.
''' </summary>
Public Class clsLayer
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The fields are assigned directly, so no PropertyChanged is raised and CalculateContentSize
    ''' does not run; ContentImageWidth and ContentImageHeight stay at -1 and the derived flags keep
    ''' their initial values until a size-affecting property is set.
    ''' </summary>
    Sub New(Optional ByVal sLayerName As String = "", Optional ByVal sLayerListIndex As Integer = 0)
        _LayerName = sLayerName
        _LayerListIndex = sLayerListIndex
    End Sub

    ' Codes of AreaAlignment (IsTopLeft ... IsBottomRight), the grid's cells from 1 to 9.
    Public Enum AlignmentTypes
        ''' <summary>
        ''' The cells run row by row, so the row is (code - 1) \ 3 and the column is (code - 1) Mod
        ''' 3; BottomCenter (8) gives row 2, column 1.
        ''' </summary>
        TopLeft = 1
        TopCenter = 2
        TopRight = 3
        MidLeft = 4
        Middle = 5
        MidRight = 6
        BottomLeft = 7
        BottomCenter = 8
        BottomRight = 9
    End Enum

    ' Codes of OpacityType: 0 is the simple opacity, the others expanded.
    Public Enum OpacityTypes
        ''' <summary>
        ''' CalculateOpacity treats only Attr as simple; Linear, Radial and any other number set the
        ''' expanded flag.
        ''' </summary>
        Attr = 0
        Linear = 1
        Radial = 2
    End Enum

    ' Codes of ContentType: Line is text, Color a background; Text, Image and Widget are drawn
    ' from the content image.
    Public Enum ContentTypes
        ''' <summary>
        ''' CalculateContentSize switches on the raw number in _ContentType rather than on these
        ''' names, so code 1 (Line) takes the text branch and code 2 (Color) gets the fixed 100 by
        ''' 100 size.
        ''' </summary>
        Text = 0
        Line = 1
        Color = 2
        Image = 3
        Widget = 4
    End Enum

    ' Codes of Area: Cover sizes a background and Custom a content layer by the custom size.
    Public Enum AreaTypes
        ''' <summary>
        ''' CalculateContentSize compares Area with Custom (5) when LayerType is "Content" and with
        ''' Cover (1) for any other LayerType.
        ''' </summary>
        Left = 0
        Cover = 1
        Right = 2
        LeftRight = 3
        TopBottom = 4
        Custom = 5
    End Enum

    ' Codes of AreaStretchType.
    Public Enum ShapeTypes
        Normal = 0
        Fill = 1
        Fit = 2
        Repeat = 3
        Exact = 4
    End Enum

    ''' <summary>
    ''' Raised by every setter after its backing field changes, with the property name given as a
    ''' string; if a property is renamed, its string must change with it or bindings stop updating.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises the event even when the new value equals the old one, because no setter compares the
    ''' two values first.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' CONTENT procedures
    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Private _ContentImageSource As ImageSource = Nothing
    ''' <summary>
    ''' The setter recomputes the flags and size before it notifies, so ContentImageWidth and
    ''' ContentImageHeight send their notifications first and listeners to ContentImageSource
    ''' already see the new size.
    ''' </summary>
    Public Property ContentImageSource As ImageSource
        Get
            Return _ContentImageSource
        End Get
        Set(ByVal value As ImageSource)
            _ContentImageSource = value
            CalculateContentSize()
            OnPropertyChanged("ContentImageSource")
        End Set
    End Property

    ''' <summary>
    ''' -1 marks a size not yet computed; CalculateContentSize replaces it with the measured size,
    ''' with 1 for missing content, or with 100 for a background.
    ''' </summary>
    Private _ContentImageWidth As Integer = -1
    ''' <summary>
    ''' An Integer property, so the Double sizes assigned in CalculateContentSize are rounded when
    ''' stored, with halves going to the even number: 20.5 becomes 20 and 21.5 becomes 22.
    ''' </summary>
    Public Property ContentImageWidth As Integer
        Get
            Return _ContentImageWidth
        End Get
        Set(ByVal value As Integer)
            _ContentImageWidth = value
            OnPropertyChanged("ContentImageWidth")
        End Set
    End Property

    Private _ContentImageHeight As Integer = -1
    Public Property ContentImageHeight As Integer
        Get
            Return _ContentImageHeight
        End Get
        Set(ByVal value As Integer)
            _ContentImageHeight = value
            OnPropertyChanged("ContentImageHeight")
        End Set
    End Property


    Private _LayerName As String
    Public Property LayerName As String
        Get
            Return _LayerName
        End Get
        Set(ByVal value As String)
            _LayerName = value
            OnPropertyChanged("LayerName")
        End Set
    End Property


    Private _LayerListIndex As Integer
    Public Property LayerListIndex As Integer
        Get
            Return _LayerListIndex
        End Get
        Set(ByVal value As Integer)
            _LayerListIndex = value
            OnPropertyChanged("LayerListIndex")
        End Set
    End Property

    ''' <summary>
    ''' Only the exact text "Content" selects the Custom rule in CalculateContentSize, and any other
    ''' text selects the Cover rule. Setting this property does not recompute IsCustomSize, so set
    ''' it before Area or ContentType.
    ''' </summary>
    Private _LayerType As String = "Content"
    Public Property LayerType As String
        Get
            Return _LayerType
        End Get
        Set(ByVal value As String)
            _LayerType = value
            OnPropertyChanged("LayerType")
        End Set
    End Property


    Private _LayerIndex As Integer = 0
    Public Property LayerIndex As Integer
        Get
            Return _LayerIndex
        End Get
        Set(ByVal value As Integer)
            _LayerIndex = value
            OnPropertyChanged("LayerIndex")
        End Set
    End Property

    ''' <summary>
    ''' Setting this reruns CalculateContentSize with the raw number. Codes 0 to 4 each have a
    ''' branch, while any other number leaves all four content flags False and keeps the previous
    ''' size.
    ''' </summary>
    Private _ContentType As Integer = 0 '0=custom image 1=text 2=background 3=questionmark 4=noimage
    Public Property ContentType As Integer
        Get
            Return _ContentType
        End Get
        Set(ByVal value As Integer)
            _ContentType = value
            CalculateContentSize()
            OnPropertyChanged("ContentType")
        End Set
    End Property



    Private _ContentImagePath As String
    ''' <summary>
    ''' The setter loads the image at once through STImage.LoadImage and hands it to
    ''' ContentImageSource, whose setter recomputes the size; the ContentImageSource, size and flag
    ''' notifications all come before the one for ContentImagePath.
    ''' </summary>
    Public Property ContentImagePath As String
        Get
            Return _ContentImagePath
        End Get
        Set(ByVal value As String)
            _ContentImagePath = value
            ' call ImageSource-Property to get infos about image source size
            ContentImageSource = STICLibrary.STImage.LoadImage(value, False, True)
            OnPropertyChanged("ContentImagePath")
        End Set
    End Property


    Private _ContentText As String
    ''' <summary>
    ''' Text is measured only while _ContentType is 1; for any other type the text is stored, but
    ''' the size does not depend on it.
    ''' </summary>
    Public Property ContentText As String
        Get
            Return _ContentText
        End Get
        Set(ByVal value As String)
            _ContentText = value
            CalculateContentSize()
            OnPropertyChanged("ContentText")
        End Set
    End Property


    Private _ContentColorStart As Color = Colors.Black
    Public Property ContentColorStart As Color
        Get
            Return _ContentColorStart
        End Get
        Set(ByVal value As Color)
            _ContentColorStart = value
            OnPropertyChanged("ContentColorStart")
        End Set
    End Property


    Private _ContentColorEnd As Color = Colors.White
    Public Property ContentColorEnd As Color
        Get
            Return _ContentColorEnd
        End Get
        Set(ByVal value As Color)
            _ContentColorEnd = value
            OnPropertyChanged("ContentColorEnd")
        End Set
    End Property


    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' AREA procedures
    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Private _Area As Integer = 0 '0=Original 1=Custom 2=Stretch
    ''' <summary>
    ''' Recomputes IsCustomSize before notifying. The value is True only for Area 5 on a "Content"
    ''' layer or Area 1 on any other layer type; CalculateContentSize compares against the AreaTypes
    ''' codes.
    ''' </summary>
    Public Property Area As Integer
        Get
            Return _Area
        End Get
        Set(ByVal value As Integer)
            _Area = value
            CalculateContentSize()
            OnPropertyChanged("Area")
        End Set
    End Property


    ''' <summary>
    ''' Kept as text so that it can hold "Auto" as well as a number; AreaCustomWidthType says
    ''' whether a number means an absolute size or a percent, and its default is percent.
    ''' </summary>
    Private _AreaCustomWidth As String = "Auto"
    Public Property AreaCustomWidth As String
        Get
            Return _AreaCustomWidth
        End Get
        Set(ByVal value As String)
            _AreaCustomWidth = value
            OnPropertyChanged("AreaCustomWidth")
        End Set
    End Property

    Private _AreaCustomWidthType As Integer = 1 '0=absolute 1=percent
    Public Property AreaCustomWidthType As Integer
        Get
            Return _AreaCustomWidthType
        End Get
        Set(ByVal value As Integer)
            _AreaCustomWidthType = value
            OnPropertyChanged("AreaCustomWidthType")
        End Set
    End Property


    Private _AreaCustomHeight As String = "Auto"
    Public Property AreaCustomHeight As String
        Get
            Return _AreaCustomHeight
        End Get
        Set(ByVal value As String)
            _AreaCustomHeight = value
            OnPropertyChanged("AreaCustomHeight")
        End Set
    End Property

    Private _AreaCustomHeightType As Integer = 1 '0=absolute 1=percent
    Public Property AreaCustomHeightType As Integer
        Get
            Return _AreaCustomHeightType
        End Get
        Set(ByVal value As Integer)
            _AreaCustomHeightType = value
            OnPropertyChanged("AreaCustomHeightType")
        End Set
    End Property


    Private _AreaCustomRelativeTo As Integer = 0 '0=ImgA 1=Canvas
    Public Property AreaCustomRelativeTo As Integer
        Get
            Return _AreaCustomRelativeTo
        End Get
        Set(ByVal value As Integer)
            _AreaCustomRelativeTo = value
            OnPropertyChanged("AreaCustomRelativeTo")
        End Set
    End Property


    Private _AreaStretchType As Integer = 0 '0=Current Canvas 1=canvas content (including margins)
    Public Property AreaStretchType As Integer
        Get
            Return _AreaStretchType
        End Get
        Set(ByVal value As Integer)
            _AreaStretchType = value
            OnPropertyChanged("AreaStretchType")
        End Set
    End Property


    Private _AreaProportions As Boolean = True
    Public Property AreaProportions As Boolean
        Get
            Return _AreaProportions
        End Get
        Set(ByVal value As Boolean)
            _AreaProportions = value
            OnPropertyChanged("AreaProportions")
        End Set
    End Property


    ''' <summary>
    ''' Holds an AlignmentTypes code, and the default 1 is TopLeft; the setter accepts any integer
    ''' without a range check.
    ''' </summary>
    Private _AreaAlignment As Integer = 1
    Public Property AreaAlignment As Integer
        Get
            Return _AreaAlignment
        End Get
        Set(ByVal value As Integer)
            _AreaAlignment = value
            OnPropertyChanged("AreaAlignment")
        End Set
    End Property

    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' MARGIN procedures
    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Private _MarginLeft As String = "9:9"
    ''' <summary>
    ''' The value must not be Nothing, because EndsWith is called on it first. A "px" suffix sets
    ''' MarginLeftType to 1 (absolute), and "%" sets it to 0 (relative) and also drops colons, so
    ''' "1:0%" is stored as "10". Any other text, such as the default "9:9", is stored unchanged and
    ''' the type is left as it was.
    ''' </summary>
    Public Property MarginLeft As String
        Get
            Return _MarginLeft
        End Get
        Set(ByVal value As String)

            'set absolute
            If value.EndsWith("px") Then
                ' Replace removes every "px" in the text, not just the suffix, so "1px5px" is
                ' stored as "15".
                value = Replace(value, "px", String.Empty)
                ' The type is set before the field, so the MarginLeftType notification arrives
                ' while MarginLeft still returns the old text.
                MarginLeftType = 1

                'set relative
            ElseIf value.EndsWith("%") Then
                value = Replace(Replace(value, "%", String.Empty), ":", String.Empty)

                MarginLeftType = 0
            End If

            _MarginLeft = value
            OnPropertyChanged("MarginLeft")
        End Set
    End Property


    Private _MarginLeftType As Integer = 0 '0=relative 1=absolute 2=auto
    Public Property MarginLeftType As Integer
        Get
            Return _MarginLeftType
        End Get
        Set(ByVal value As Integer)
            _MarginLeftType = value
            OnPropertyChanged("MarginLeftType")
        End Set
    End Property

    Private _MarginRight As String = "9:9"
    ''' <summary>
    ''' Unlike MarginLeft, the text is stored exactly as given and MarginRightType is never changed
    ''' here, so the type has to be set separately.
    ''' </summary>
    Public Property MarginRight As String
        Get
            Return _MarginRight
        End Get
        Set(ByVal value As String)
            _MarginRight = value
            OnPropertyChanged("MarginRight")
        End Set
    End Property


    Private _MarginRightType As Integer = 0  '0=relative 1=absolute 2=auto
    Public Property MarginRightType As Integer
        Get
            Return _MarginRightType
        End Get
        Set(ByVal value As Integer)
            _MarginRightType = value
            OnPropertyChanged("MarginRightType")
        End Set
    End Property


    Private _MarginTop As String = "9:9"
    ''' <summary>
    ''' Stores the text as given; MarginTopType is set only through its own property.
    ''' </summary>
    Public Property MarginTop As String
        Get
            Return _MarginTop
        End Get
        Set(ByVal value As String)
            _MarginTop = value
            OnPropertyChanged("MarginTop")
        End Set
    End Property


    Private _MarginTopType As Integer = 0  '0=relative 1=absolute 2=auto
    Public Property MarginTopType As Integer
        Get
            Return _MarginTopType
        End Get
        Set(ByVal value As Integer)
            _MarginTopType = value
            OnPropertyChanged("MarginTopType")
        End Set
    End Property


    Private _MarginBottom As String = "9:9"
    ''' <summary>
    ''' Stores the text as given; MarginBottomType is set only through its own property.
    ''' </summary>
    Public Property MarginBottom As String
        Get
            Return _MarginBottom
        End Get
        Set(ByVal value As String)
            _MarginBottom = value
            OnPropertyChanged("MarginBottom")
        End Set
    End Property


    Private _MarginBottomType As Integer = 0  '0=relative 1=absolute 2=auto
    Public Property MarginBottomType As Integer
        Get
            Return _MarginBottomType
        End Get
        Set(ByVal value As Integer)
            _MarginBottomType = value
            OnPropertyChanged("MarginBottomType")
        End Set
    End Property


    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' OPACITY procedures
    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Private _OpacityType As Integer = 0 '0=simple 1=expand
    ''' <summary>
    ''' Recomputes IsSimpleOpacity and IsExpandedOpacity before notifying, so their notifications
    ''' come before the one for OpacityType.
    ''' </summary>
    Public Property OpacityType As Integer
        Get
            Return _OpacityType
        End Get
        Set(ByVal value As Integer)
            _OpacityType = value
            CalculateOpacity()
            OnPropertyChanged("OpacityType")
        End Set
    End Property


    Private _OpacityStart As Integer = 100
    ''' <summary>
    ''' Defaults to 100 at the start and 0 at the end; neither setter enforces a range.
    ''' </summary>
    Public Property OpacityStart As Integer
        Get
            Return _OpacityStart
        End Get
        Set(ByVal value As Integer)
            _OpacityStart = value
            OnPropertyChanged("OpacityStart")
        End Set
    End Property


    Private _OpacityEnd As Integer = 0
    Public Property OpacityEnd As Integer
        Get
            Return _OpacityEnd
        End Get
        Set(ByVal value As Integer)
            _OpacityEnd = value
            OnPropertyChanged("OpacityEnd")
        End Set
    End Property


    Private _OpacityStartX As Double = 0.0
    Public Property OpacityStartX As Double
        Get
            Return _OpacityStartX
        End Get
        Set(ByVal value As Double)
            ' Rounded to two decimals on set, so 0.456 is stored as 0.46 and listeners read back
            ' the rounded value, not the assigned one; the same holds for the other three
            ' coordinates.
            _OpacityStartX = Math.Round(value, 2)
            OnPropertyChanged("OpacityStartX")
        End Set
    End Property


    Private _OpacityStartY As Double = 0.0
    Public Property OpacityStartY As Double
        Get
            Return _OpacityStartY
        End Get
        Set(ByVal value As Double)
            _OpacityStartY = Math.Round(value, 2)
            OnPropertyChanged("OpacityStartY")
        End Set
    End Property


    Private _OpacityEndX As Double = 0.0
    Public Property OpacityEndX As Double
        Get
            Return _OpacityEndX
        End Get
        Set(ByVal value As Double)
            _OpacityEndX = Math.Round(value, 2)
            OnPropertyChanged("OpacityEndX")
        End Set
    End Property


    Private _OpacityEndY As Double = 0.0
    Public Property OpacityEndY As Double
        Get
            Return _OpacityEndY
        End Get
        Set(ByVal value As Double)
            _OpacityEndY = Math.Round(value, 2)
            OnPropertyChanged("OpacityEndY")
        End Set
    End Property


    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' EFFECTS procedures
    ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Private _Effect_Blur As Boolean = False
    Public Property Effect_Blur As Boolean
        Get
            Return _Effect_Blur
        End Get
        Set(ByVal value As Boolean)
            _Effect_Blur = value
            OnPropertyChanged("Effect_Blur")
        End Set
    End Property

    Private _Effect_MoreBlur As Boolean = False
    Public Property Effect_MoreBlur As Boolean
        Get
            Return _Effect_MoreBlur
        End Get
        Set(ByVal value As Boolean)
            _Effect_MoreBlur = value
            OnPropertyChanged("Effect_MoreBlur")
        End Set
    End Property

    Private _Effect_DropShadow As Boolean = False
    Public Property Effect_DropShadow As Boolean
        Get
            Return _Effect_DropShadow
        End Get
        Set(ByVal value As Boolean)
            _Effect_DropShadow = value
            OnPropertyChanged("Effect_DropShadow")
        End Set
    End Property


    Private _Show_LayerSource As Boolean = True
    Public Property Show_LayerSource As Boolean
        Get
            Return _Show_LayerSource
        End Get
        Set(ByVal value As Boolean)
            _Show_LayerSource = value
            OnPropertyChanged("Show_LayerSource")
        End Set
    End Property

    ''' <summary>
    ''' The four IsContentType flags start True, but the first run of CalculateContentSize clears
    ''' all of them and then sets only the ones that match _ContentType.
    ''' </summary>
    Private _IsContentTypeImage As Boolean = True
    Public Property IsContentTypeImage As Boolean
        Get
            Return _IsContentTypeImage
        End Get
        Set(ByVal value As Boolean)
            _IsContentTypeImage = value
            OnPropertyChanged("IsContentTypeImage")
        End Set
    End Property

    Private _IsContentTypeText As Boolean = True
    Public Property IsContentTypeText As Boolean
        Get
            Return _IsContentTypeText
        End Get
        Set(ByVal value As Boolean)
            _IsContentTypeText = value
            OnPropertyChanged("IsContentTypeText")
        End Set
    End Property

    Private _IsContentTypeBackground As Boolean = True
    Public Property IsContentTypeBackground As Boolean
        Get
            Return _IsContentTypeBackground
        End Get
        Set(ByVal value As Boolean)
            _IsContentTypeBackground = value
            OnPropertyChanged("IsContentTypeBackground")
        End Set
    End Property

    Private _IsContentTypeCustomImage As Boolean = True
    Public Property IsContentTypeCustomImage As Boolean
        Get
            Return _IsContentTypeCustomImage
        End Get
        Set(ByVal value As Boolean)
            _IsContentTypeCustomImage = value
            OnPropertyChanged("IsContentTypeCustomImage")
        End Set
    End Property

    ''' <summary>
    ''' Derived by CalculateContentSize from LayerType and Area; assigning it directly lasts only
    ''' until the next recalculation.
    ''' </summary>
    Private _IsCustomSize As Boolean = False
    Public Property IsCustomSize As Boolean
        Get
            Return _IsCustomSize
        End Get
        Set(ByVal value As Boolean)
            _IsCustomSize = value
            OnPropertyChanged("IsCustomSize")
        End Set
    End Property

    ''' <summary>
    ''' Both opacity flags stay False until OpacityType is first set, because the constructor does
    ''' not call CalculateOpacity.
    ''' </summary>
    Private _IsSimpleOpacity As Boolean = False
    Public Property IsSimpleOpacity As Boolean
        Get
            Return _IsSimpleOpacity
        End Get
        Set(ByVal value As Boolean)
            _IsSimpleOpacity = value
            OnPropertyChanged("IsSimpleOpacity")
        End Set
    End Property

    Private _IsExpandedOpacity As Boolean = False
    Public Property IsExpandedOpacity As Boolean
        Get
            Return _IsExpandedOpacity
        End Get
        Set(ByVal value As Boolean)
            _IsExpandedOpacity = value
            OnPropertyChanged("IsExpandedOpacity")
        End Set
    End Property

    ''' <summary>
    ''' Clears both flags and then sets exactly one of them, so they are never both True afterwards;
    ''' each assignment notifies on its own, so a listener can briefly see both as False.
    ''' </summary>
    Private Sub CalculateOpacity()
        IsSimpleOpacity = False
        IsExpandedOpacity = False
        Select Case OpacityType
            Case OpacityTypes.Attr
                IsSimpleOpacity = True
            Case Else
                IsExpandedOpacity = True
        End Select


    End Sub

    ''' <summary>
    ''' Derives IsCustomSize first and then the content flags and size from the raw _ContentType.
    ''' Every flag is cleared before it is set, so the result depends only on the current values,
    ''' and each setter notifies even when the value ends up the same. For example, a "Content"
    ''' layer with text "Hi", type 1 and Area 0 gets IsCustomSize False, IsContentTypeText True and
    ''' the measured size of "Hi".
    ''' </summary>
    Private Sub CalculateContentSize()
        IsCustomSize = False
        If LayerType = "Content" Then
            If Area = AreaTypes.Custom Then
                IsCustomSize = True
            Else
                IsCustomSize = False
            End If
        Else
            If Area = AreaTypes.Cover Then
                IsCustomSize = True
            Else
                IsCustomSize = False
            End If
        End If

        ' Clearing all four flags first means a change of type never leaves the previous type's
        ' flag turned on.
        IsContentTypeBackground = False
        IsContentTypeCustomImage = False
        IsContentTypeImage = False
        IsContentTypeText = False
        Select Case _ContentType
            Case 0 ' Custom Image

                'set content type
                IsContentTypeImage = True
                If _ContentType = 0 Then
                    IsContentTypeCustomImage = True
                End If

                'set content size
                If _ContentImageSource IsNot Nothing Then
                    ContentImageHeight = _ContentImageSource.Height
                    ContentImageWidth = _ContentImageSource.Width
                Else
                    ContentImageWidth = 1
                    ContentImageHeight = 1
                End If

            ' Uses the same size rule as a custom image but leaves both image flags False, so only
            ' the size reflects the image.
            Case 3, 4  ' no Image, Image missing 

                'set content type
                IsContentTypeImage = False
                IsContentTypeCustomImage = False

                'set content size
                If _ContentImageSource IsNot Nothing Then
                    ContentImageHeight = _ContentImageSource.Height
                    ContentImageWidth = _ContentImageSource.Width
                Else
                    ContentImageWidth = 1
                    ContentImageHeight = 1
                End If

            Case 1 ' Text

                'set conten type
                IsContentTypeText = True

                'set content size
                If _ContentText = String.Empty Then
                    ContentImageWidth = 1
                    ContentImageHeight = 1
                Else
                    ' Measures with fixed settings (Verdana at 12 units, en-US culture, left to
                    ' right), so the size does not follow any font used elsewhere; the Double
                    ' results are rounded when stored, so a width of 20.4 becomes 20.
                    Dim measuredText As FormattedText = New FormattedText(_ContentText, _
                    CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, _
                    New Typeface("Verdana"), 12, Brushes.Black)
                    ContentImageWidth = measuredText.Width
                    ContentImageHeight = measuredText.Height
                End If

            Case 2 ' Background

                'set content type
                IsContentTypeBackground = True

                'set content size
                ContentImageWidth = 100
                ContentImageHeight = 100

        End Select
    End Sub

End Class
