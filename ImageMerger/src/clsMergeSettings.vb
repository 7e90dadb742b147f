' Holds the settings for a merge template (id, category, meta text, thumbnail, flags and a list of
' layers) and turns them to and from an XML string. GenerateXML writes the current values into
' SettingsXML, and LoadXML parses such a string back while the shared _Update flag holds events
' back. The source and merge image paths are pushed into each layer whose ContentType is 3 or 4.
' This happens both when a path changes and when a layer's ContentType changes. IsCustomImage and
' IsTemplateImage flip each other and choose which path becomes MergeImagePath.
Imports System.ComponentModel
Imports STICLibrary
Imports System.Text
Public Class clsMergeSettings
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' When False, OnPropertyChanged and the re-raising of layer events are silenced. LoadXML sets
    ''' it False and restores it in Finally, so a failed load does not leave events off.
    ''' </summary>
    Private _Update As Boolean = True
#Region " Collection - Layers "
    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive the list's ListPropertyChanged and
    ''' LayersChanged events.
    ''' </summary>
    Public WithEvents Layers As clsLayerSettings = clsLayerSettings.GetList()
#Region " List - Property Changed "
    ''' <summary>
    ''' The path reset below runs even while _Update is False, so layers changed during LoadXML
    ''' still get the current image paths; only the re-raise is held back. The sender must be the
    ''' clsLayer itself, or the CType throws.
    ''' </summary>
    Private Sub Layers_ListPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles Layers.ListPropertyChanged

        'Reset the image path based on the layer's content type
        If e.PropertyName = "ContentType" Then
            Dim sLayer As clsLayer = CType(sender, clsLayer)
            Select Case sLayer.ContentType
                Case 3 'Layer contains source image
                    sLayer.ContentImagePath = _SourceImagePath
                Case 4 'Layer contains merge image
                    sLayer.ContentImagePath = _MergeImagePath
            End Select
        End If

        If _Update Then
            RaiseEvent ListPropertyChanged(sender, e)
        End If
    End Sub
    Public Event ListPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
#End Region
#Region " List - Layers Changed "
    ''' <summary>
    ''' Re-raised with this object as sender and "Layers" as the name, so listeners see the settings
    ''' object rather than the list.
    ''' </summary>
    Private Sub _LayersChanged(sender As Object, e As PropertyChangedEventArgs) Handles Layers.LayersChanged
        If _Update Then
            RaiseEvent LayersChanged(Me, New PropertyChangedEventArgs("Layers"))
        End If
    End Sub
    Public Event LayersChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
#End Region
#End Region
#Region " Property Changed Event "
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Every property setter in this class reports through here, so while _Update is False none of
    ''' them raise PropertyChanged.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)
        If _Update Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
        End If
    End Sub
#End Region
#Region " Generate XML "
    ''' <summary>
    ''' Writes the template as one XML string into SettingsXML, in the layout LoadXML reads back:
    ''' category, meta, thumb, settings, then one layer element per layer. Text values pass through
    ''' FastXML to be escaped. Booleans become "True" or "False" through CStr, which CBool turns
    ''' back.
    ''' </summary>
    Public Sub GenerateXML()
        Dim sb As New StringBuilder
        sb.AppendLine("<template id=""" & TemplateID & """>")
        sb.AppendLine(FastXML("category", TemplateCategory))
        sb.AppendLine("<meta>")
        sb.AppendLine(FastXML("Name", TemplateMetaName))
        sb.AppendLine(FastXML("description", TemplateMetaDescription))
        sb.AppendLine(FastXML("hint", TemplateMetaHint))
        sb.AppendLine(FastXML("keywords", TemplateMetaKeywords))
        sb.AppendLine("</meta>" & vbCrLf & "<thumb>")
        sb.AppendLine(FastXML("TemplateThumb", TemplateThumb))
        If TemplateIncludeMergeImage Then
            Dim sXML As String = String.Empty
            ' The image is embedded as base64 only when the file exists, and a missing file leaves
            ' the element empty. Base64 text holds only letters, digits, +, / and =, so it needs
            ' no escaping.
            If IO.File.Exists(MergeImagePath) Then
                sXML = "<b64img>" & STImage.ImageToBase64(STImage.LoadImage(MergeImagePath, False, True)) & "</b64img>"
            End If
            sb.AppendLine("<TemplateMergeSource>" & sXML & "</TemplateMergeSource>")
        Else
            sb.AppendLine(FastXML("TemplateMergeSource", String.Empty))
        End If
        sb.AppendLine("</thumb>" & vbCrLf & "<settings>")
        sb.AppendLine(FastXML("includemergeimage", CStr(TemplateIncludeMergeImage)))
        sb.AppendLine(FastXML("showmergeimage", CStr(TemplateSettingsShowMergeImage)))
        sb.AppendLine(FastXML("showingallery", CStr(TemplateSettingsShowInGallery)))
        sb.AppendLine("</settings>")
        sb.AppendLine("<layers>")

        ' Layers are written in list order and LoadXML reads them in document order, so the order
        ' survives a round trip.
        For lngLayer As Integer = 0 To Layers.Count - 1
            Dim _lyr As clsLayer = Layers(lngLayer)
            sb.AppendLine("<layer>")

            sb.AppendLine(FastXML("layername", _lyr.LayerName))
            sb.AppendLine(FastXML("layertype", _lyr.LayerType))
            sb.AppendLine(FastXML("layerindex", CStr(_lyr.LayerIndex)))
            sb.AppendLine(FastXML("ContentType", CStr(_lyr.ContentType)))
            sb.AppendLine(FastXML("contentimagepath", _lyr.ContentImagePath))
            sb.AppendLine(FastXML("contenttext", _lyr.ContentText))
            ' Color.ToString gives the #AARRGGBB form, which ColorConverter.ConvertFromString in
            ' LoadXML parses back.
            sb.AppendLine(FastXML("contentcolorstart", _lyr.ContentColorStart.ToString))
            sb.AppendLine(FastXML("contentcolorend", _lyr.ContentColorEnd.ToString))
            sb.AppendLine(FastXML("area", CStr(_lyr.Area)))
            sb.AppendLine(FastXML("areacustomwidth", _lyr.AreaCustomWidth))
            sb.AppendLine(FastXML("areacustomwidthtype", CStr(_lyr.AreaCustomWidthType)))
            sb.AppendLine(FastXML("areacustomheight", _lyr.AreaCustomHeight))
            sb.AppendLine(FastXML("areacustomheighttype", CStr(_lyr.AreaCustomHeightType)))
            sb.AppendLine(FastXML("areacustomrelativeto", CStr(_lyr.AreaCustomRelativeTo)))
            sb.AppendLine(FastXML("areastretchtype", CStr(_lyr.AreaStretchType)))
            sb.AppendLine(FastXML("areaproportions", CStr(_lyr.AreaProportions)))
            sb.AppendLine(FastXML("areaalignment", CStr(_lyr.AreaAlignment)))
            sb.AppendLine(FastXML("marginleft", _lyr.MarginLeft))
            sb.AppendLine(FastXML("marginlefttype", CStr(_lyr.MarginLeftType)))
            sb.AppendLine(FastXML("marginright", _lyr.MarginRight))
            sb.AppendLine(FastXML("marginrighttype", CStr(_lyr.MarginRightType)))
            sb.AppendLine(FastXML("margintop", _lyr.MarginTop))
            sb.AppendLine(FastXML("margintoptype", CStr(_lyr.MarginTopType)))
            sb.AppendLine(FastXML("marginbottom", _lyr.MarginBottom))
            sb.AppendLine(FastXML("marginbottomtype", CStr(_lyr.MarginBottomType)))
            sb.AppendLine(FastXML("opacitytype", CStr(_lyr.OpacityType)))
            sb.AppendLine(FastXML("opacitystart", CStr(_lyr.OpacityStart)))
            sb.AppendLine(FastXML("opacityend", CStr(_lyr.OpacityEnd)))
            sb.AppendLine(FastXML("opacitystartx", CStr(_lyr.OpacityStartX)))
            sb.AppendLine(FastXML("opacitystarty", CStr(_lyr.OpacityStartY)))
            sb.AppendLine(FastXML("opacityendx", CStr(_lyr.OpacityEndX)))
            sb.AppendLine(FastXML("opacityendy", CStr(_lyr.OpacityEndY)))
            sb.AppendLine(FastXML("blur", CStr(_lyr.Effect_Blur)))
            sb.AppendLine(FastXML("dropshadow", CStr(_lyr.Effect_DropShadow)))
            sb.AppendLine(FastXML("roundcorners", CStr(_lyr.Effect_DropShadow)))
            sb.AppendLine(FastXML("showlayersource", CStr(_lyr.Show_LayerSource)))

            sb.AppendLine("</layer>")
        Next
        sb.AppendLine("</layers>")
        sb.AppendLine("</template>")
        ' Setting SettingsXML raises PropertyChanged unless events are held back.
        SettingsXML = sb.ToString
    End Sub

    ''' <summary>
    ''' The reverse of GenerateXML: reads the template's id, category, meta, thumb, settings and
    ''' layers. Events are held back while it loads, and one LayersChanged is raised after.
    ''' </summary>
    Public Sub LoadXML(ByVal sXML As String)
        Dim doc As New Xml.XmlDocument
        ' Malformed XML throws here, before _Update or any property is touched, so a failed parse
        ' leaves the settings unchanged.
        doc.LoadXml(sXML)
        Dim root As Xml.XmlElement = doc.DocumentElement
        ' Held False until Finally, so the many setters below raise nothing one by one.
        _Update = False
        Try
            ' GetAttribute returns an empty string when the attribute is missing.
            TemplateID = root.GetAttribute("id")
            TemplateCategory = ReadXML(root, "category")
            TemplateMetaName = ReadXML(root, "meta/Name")
            TemplateMetaDescription = ReadXML(root, "meta/description")
            TemplateMetaHint = ReadXML(root, "meta/hint")
            TemplateMetaKeywords = ReadXML(root, "meta/keywords")
            TemplateThumb = ReadXML(root, "thumb/TemplateThumb")
            ' An embedded merge image is written to a file, whose path becomes the merge source.
            Dim sB64 As String = ReadXML(root, "thumb/TemplateMergeSource/b64img")
            If sB64 <> String.Empty Then
                ' For an id of "t1" the file is merge_t1.png in the temp folder, and loading the
                ' same id again overwrites it.
                Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "merge_" & TemplateID & ".png")
                IO.File.WriteAllBytes(sFile, Convert.FromBase64String(sB64))
                TemplateMergeSource = sFile
            Else
                ' GenerateXML leaves this element empty when no image is embedded, so such
                ' templates give an empty source.
                TemplateMergeSource = ReadXML(root, "thumb/TemplateMergeSource")
            End If
            ' CBool of an empty string throws, so a template missing any of these settings fails
            ' here; Finally still turns events back on.
            TemplateIncludeMergeImage = CBool(ReadXML(root, "settings/includemergeimage"))
            TemplateSettingsShowMergeImage = CBool(ReadXML(root, "settings/showmergeimage"))
            TemplateSettingsShowInGallery = CBool(ReadXML(root, "settings/showingallery"))

            ' Old layers are dropped so the loaded ones replace them rather than join them.
            Layers.Clear()
            For Each node As Xml.XmlElement In root.SelectNodes("layers/layer")
                Layers.AddLayer(ReadXML(node, "layername"))
                ' The last layer in the list is taken as the one just added.
                Dim _lyr As clsLayer = Layers(Layers.Count - 1)
                ' The type comes first, since the size rules of the other properties depend on it.
                _lyr.LayerType = ReadXML(node, "layertype")
                _lyr.LayerIndex = CInt(ReadXML(node, "layerindex"))
                ' If this type is 3 or 4, the stored path set next is replaced after the loop by
                ' the current source or merge path.
                _lyr.ContentType = CInt(ReadXML(node, "ContentType"))
                _lyr.ContentImagePath = ReadXML(node, "contentimagepath")
                _lyr.ContentText = ReadXML(node, "contenttext")
                _lyr.ContentColorStart = CType(Windows.Media.ColorConverter.ConvertFromString(ReadXML(node, "contentcolorstart")), Windows.Media.Color)
                _lyr.ContentColorEnd = CType(Windows.Media.ColorConverter.ConvertFromString(ReadXML(node, "contentcolorend")), Windows.Media.Color)
                _lyr.Area = CInt(ReadXML(node, "area"))
                _lyr.AreaCustomWidth = ReadXML(node, "areacustomwidth")
                _lyr.AreaCustomWidthType = CInt(ReadXML(node, "areacustomwidthtype"))
                _lyr.AreaCustomHeight = ReadXML(node, "areacustomheight")
                _lyr.AreaCustomHeightType = CInt(ReadXML(node, "areacustomheighttype"))
                _lyr.AreaCustomRelativeTo = CInt(ReadXML(node, "areacustomrelativeto"))
                _lyr.AreaStretchType = CInt(ReadXML(node, "areastretchtype"))
                _lyr.AreaProportions = CBool(ReadXML(node, "areaproportions"))
                _lyr.AreaAlignment = CInt(ReadXML(node, "areaalignment"))
                ' Each margin's value comes before its type, since the value's setter may set the type.
                _lyr.MarginLeft = ReadXML(node, "marginleft")
                _lyr.MarginLeftType = CInt(ReadXML(node, "marginlefttype"))
                _lyr.MarginRight = ReadXML(node, "marginright")
                _lyr.MarginRightType = CInt(ReadXML(node, "marginrighttype"))
                _lyr.MarginTop = ReadXML(node, "margintop")
                _lyr.MarginTopType = CInt(ReadXML(node, "margintoptype"))
                _lyr.MarginBottom = ReadXML(node, "marginbottom")
                _lyr.MarginBottomType = CInt(ReadXML(node, "marginbottomtype"))
                _lyr.OpacityType = CInt(ReadXML(node, "opacitytype"))
                _lyr.OpacityStart = CInt(ReadXML(node, "opacitystart"))
                _lyr.OpacityEnd = CInt(ReadXML(node, "opacityend"))
                ' CStr and CDbl both use the current culture, so a round trip on one machine gives
                ' back the same numbers.
                _lyr.OpacityStartX = CDbl(ReadXML(node, "opacitystartx"))
                _lyr.OpacityStartY = CDbl(ReadXML(node, "opacitystarty"))
                _lyr.OpacityEndX = CDbl(ReadXML(node, "opacityendx"))
                _lyr.OpacityEndY = CDbl(ReadXML(node, "opacityendy"))
                _lyr.Effect_Blur = CBool(ReadXML(node, "blur"))
                _lyr.Effect_DropShadow = CBool(ReadXML(node, "dropshadow"))
                _lyr.Show_LayerSource = CBool(ReadXML(node, "showlayersource"))
            Next
        Finally
            ' Restored even when reading fails, so later edits raise events again.
            _Update = True
        End Try
        ' The image layers take the current photo and merge image, not the stored paths.
        If IsTemplateImage Then MergeImagePath = TemplateMergeSource Else ImageChanged()
        ' One LayersChanged stands in for all the layer events held back during the load.
        RaiseEvent LayersChanged(Me, New PropertyChangedEventArgs("Layers"))
    End Sub

    Private Function ReadXML(ByVal node As Xml.XmlNode, ByVal sPath As String) As String
        ' The path is an XPath relative to node. The first match is used, and a missing node gives
        ' an empty string.
        Dim found As Xml.XmlNode = node.SelectSingleNode(sPath)
        If found Is Nothing Then Return String.Empty
        Return found.InnerText
    End Function

    ''' <summary>
    ''' The value is escaped and wrapped, so FastXML("hint", "a&amp;b") gives
    ''' "&lt;hint&gt;a&amp;amp;b&lt;/hint&gt;". A value of Nothing gives an empty element.
    ''' </summary>
    Private Function FastXML(ByVal Tag As String, ByVal Value As String) As String
        Return "<" & Tag & ">" & Security.SecurityElement.Escape(Value) & "</" & Tag & ">"
    End Function
#End Region
#Region " Properties "
    Public Property SettingsXML As String
        Get
            Return _SettingsXML
        End Get
        Set(value As String)
            _SettingsXML = value
            OnPropertyChanged("SettingsXML")
        End Set
    End Property
    Private _SettingsXML As String

    Public Property SourceImagePath As String
        Get
            Return _SourceImagePath
        End Get
        Set(value As String)
            ' Stored before ImageChanged runs, since ImageChanged reads the field to fill type-3
            ' layers.
            _SourceImagePath = value
            ImageChanged()
            OnPropertyChanged("SourceImagePath")
        End Set
    End Property
    Private _SourceImagePath As String

    Public Property MergeImagePath As String
        Get
            Return _MergeImagePath
        End Get
        Set(value As String)
            _MergeImagePath = value
            ' In custom-image mode CustomImagePath follows a new merge path, and the equality
            ' check ends the loop that follows. Setting "b.png" stores it and calls
            ' CustomImagePath = "b.png", which sets MergeImagePath = "b.png" again, where the
            ' check now finds the two equal.
            If IsCustomImage AndAlso Not CustomImagePath = value Then
                CustomImagePath = value
            End If
            ImageChanged()
            OnPropertyChanged("MergeImagePath")
        End Set
    End Property
    Private _MergeImagePath As String
    ''' <summary>
    ''' Fills each layer of ContentType 3 with the source path and each layer of type 4 with the
    ''' merge path; other layers keep their own paths. The path setters and LoadXML call it after
    ''' the fields are set.
    ''' </summary>
    Private Sub ImageChanged()
        'Set the image path to all image layers
        For Each _Layer In Layers
            Select Case _Layer.ContentType
                Case 3
                    _Layer.ContentImagePath = _SourceImagePath
                Case 4
                    _Layer.ContentImagePath = _MergeImagePath
            End Select
        Next

    End Sub
    Public Property TemplateMergeSource As String
        Get
            Return _TemplateMergeSource
        End Get
        Set(value As String)
            _TemplateMergeSource = value
            ' A new template source reaches layers only once MergeImagePath takes it, which the
            ' IsTemplateImage setter and LoadXML do. ImageChanged here reads the unchanged merge
            ' path.
            ImageChanged()
            OnPropertyChanged("TemplateMergeSource")
        End Set
    End Property
    Private _TemplateMergeSource As String

    Public Property TemplateCategory As String
        Get
            Return _TemplateCategory
        End Get
        Set(value As String)
            _TemplateCategory = value
            OnPropertyChanged("TemplateCategory")
        End Set
    End Property
    Private _TemplateCategory As String

    Public Property TemplateID As String
        Get
            Return _TemplateID
        End Get
        Set(value As String)
            _TemplateID = value
            OnPropertyChanged("TemplateID")
        End Set
    End Property
    Private _TemplateID As String

    Public Property TemplateMetaName As String
        Get
            Return _TemplateMetaName
        End Get
        Set(value As String)
            _TemplateMetaName = value
            OnPropertyChanged("TemplateMetaName")
        End Set
    End Property
    Private _TemplateMetaName As String = String.Empty
    Public Property TemplateMetaDescription As String
        Get
            Return _TemplateMetaDescription
        End Get
        Set(value As String)
            _TemplateMetaDescription = value
            OnPropertyChanged("TemplateMetaDescription")
        End Set
    End Property
    Private _TemplateMetaDescription As String = String.Empty
    Public Property TemplateMetaHint As String
        Get
            Return _TemplateMetaHint
        End Get
        Set(value As String)
            _TemplateMetaHint = value
            OnPropertyChanged("TemplateMetaHint")
        End Set
    End Property
    Private _TemplateMetaHint As String = String.Empty

    Public Property TemplateMetaKeywords As String
        Get
            Return _TemplateMetaKeywords
        End Get
        Set(value As String)
            _TemplateMetaKeywords = value
            OnPropertyChanged("TemplateMetaKeywords")
        End Set
    End Property
    Private _TemplateMetaKeywords As String = String.Empty

    Public Property TemplateThumb As String
        Get
            Return _TemplateThumb
        End Get
        Set(value As String)
            _TemplateThumb = value
            OnPropertyChanged("TemplateThumb")
        End Set
    End Property
    Private _TemplateThumb As String = String.Empty

    Public Property TemplateIncludeMergeImage As Boolean
        Get
            Return _TemplateIncludeMergeImage
        End Get
        Set(value As Boolean)
            _TemplateIncludeMergeImage = value
            OnPropertyChanged("TemplateIncludeMergeImage")
        End Set
    End Property
    Private _TemplateIncludeMergeImage As Boolean = False
    Public Property TemplateSettingsShowMergeImage As Boolean
        Get
            Return _TemplateSettingsShowMergeImage
        End Get
        Set(value As Boolean)
            _TemplateSettingsShowMergeImage = value
            OnPropertyChanged("TemplateSettingsShowMergeImage")
        End Set
    End Property
    ''' <summary>
    ''' The show-merge-image flag starts True while the other template flags start False.
    ''' </summary>
    Private _TemplateSettingsShowMergeImage As Boolean = True
    Public Property TemplateSettingsShowInGallery As Boolean
        Get
            Return _TemplateSettingsShowInGallery
        End Get
        Set(value As Boolean)
            _TemplateSettingsShowInGallery = value
            OnPropertyChanged("TemplateSettingsShowInGallery")
        End Set
    End Property
    Private _TemplateSettingsShowInGallery As Boolean = False
    Public Property CustomImagePath As String
        Get
            Return _CustomImagePath
        End Get
        Set(value As String)
            _CustomImagePath = value
            ' In custom-image mode a new custom path becomes the merge path at once. Otherwise it
            ' is only kept for when that mode is turned on.
            If IsCustomImage = True Then
                MergeImagePath = value
            End If
            OnPropertyChanged("CustomImagePath")
        End Set
    End Property
    Private _CustomImagePath As String = String.Empty
    Public Property IsCustomImage As Boolean
        Get
            Return _IsCustomImage
        End Get
        Set(value As Boolean)
            ' The field is written before the other flag is touched, so the two setters stop after
            ' one round. Setting IsCustomImage to True while IsTemplateImage is True sets
            ' IsTemplateImage to False, whose own check then finds IsCustomImage already True and
            ' stops. Turning either flag off turns the other on.
            _IsCustomImage = value
            If IsTemplateImage = value Then
                IsTemplateImage = Not value
            End If
            If value = True Then
                ' Switching to custom mode makes the saved custom path the merge path, so type-4
                ' layers show it.
                MergeImagePath = CustomImagePath
            End If
            OnPropertyChanged("IsCustomImage")
        End Set
    End Property
    Private _IsCustomImage As Boolean = False
    Public Property IsTemplateImage As Boolean
        Get
            Return _IsTemplateImage
        End Get
        Set(value As Boolean)
            _IsTemplateImage = value
            If IsCustomImage = value Then
                IsCustomImage = Not value
            End If
            If value = True Then
                ' Template mode uses TemplateMergeSource, which LoadXML may have set to an
                ' extracted temp file.
                MergeImagePath = TemplateMergeSource
            End If
            OnPropertyChanged("IsTemplateImage")
        End Set
    End Property
    Private _IsTemplateImage As Boolean = False

#End Region
End Class
