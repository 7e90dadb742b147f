' Drives the template and output stages of the window. It binds the template and merge fields to
' MergeSettings, loads and saves templates through MergeTemplates, and fills three cascading combo
' boxes from the nested Hashtables of PresetTree so that a chosen path selects a template.
' LoadStep4 gives each File in Data the merge image path and the settings XML, then works out
' output paths through SetOutputPaths. LoadStep5 draws and exports each file with mergePreviewCtl,
' replaces Data with the exported paths and adds their count to a saved counter. Loading a
' template clears the existing bindings before MergeSettings changes and rebinds afterwards, and
' output paths rely on optOutputTemplate and optOutputType already being set.
Imports System.ComponentModel
Imports Microsoft.Win32
Imports STICLibrary
Imports STICApplicationLibrary
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Xml

Partial Public Class MainWindow
    Inherits Window

    'Merge Template
    ''' <summary>
    ''' Both icFileItems2 and icFileItems3 use this same binding, so both lists show Data.
    ''' </summary>
    Public dataBinding As Binding

    ''' <summary>
    ''' Binds every template field to a property of MergeSettings, naming each property by the path
    ''' passed to Binding. It then makes sure one of the two merge image options is set, and finally
    ''' binds and redraws the preview. SelectTemplate calls this again after loading, so the
    ''' default-option check and the redraw also run on each template change.
    ''' </summary>
    Private Sub BindMergeSettings()
        'Binding

        'Template
        Dim bTxtTemplateID As New Binding(n.bn(532305251))
        ' Text fields and check boxes are TwoWay, so user edits are written straight back into
        ' MergeSettings.
        bTxtTemplateID.Source = MergeSettings
        bTxtTemplateID.Mode = BindingMode.TwoWay
        txtTemplateID.SetBinding(TextBox.TextProperty, bTxtTemplateID)
        Dim bTxtTemplateCategory As New Binding(n.bn(532305162))
        bTxtTemplateCategory.Source = MergeSettings
        bTxtTemplateCategory.Mode = BindingMode.TwoWay
        txtTemplateCategory.SetBinding(TextBox.TextProperty, bTxtTemplateCategory)
        Dim bTxtTemplateMetaName As New Binding(n.bn(532305234))
        bTxtTemplateMetaName.Source = MergeSettings
        bTxtTemplateMetaName.Mode = BindingMode.TwoWay
        txtTemplateMetaName.SetBinding(TextBox.TextProperty, bTxtTemplateMetaName)
        Dim bTxtTemplateMetaDescription As New Binding(n.bn(532305227))
        bTxtTemplateMetaDescription.Source = MergeSettings
        bTxtTemplateMetaDescription.Mode = BindingMode.TwoWay
        txtTemplateMetaDescription.SetBinding(TextBox.TextProperty, bTxtTemplateMetaDescription)
        Dim bTxtTemplateMetaHint As New Binding(n.bn(532305061))
        bTxtTemplateMetaHint.Source = MergeSettings
        bTxtTemplateMetaHint.Mode = BindingMode.TwoWay
        txtTemplateMetaHint.SetBinding(TextBox.TextProperty, bTxtTemplateMetaHint)
        Dim bTxtTemplateMetaKeywords As New Binding(n.bn(532305054))
        bTxtTemplateMetaKeywords.Source = MergeSettings
        bTxtTemplateMetaKeywords.Mode = BindingMode.TwoWay
        txtTemplateMetaKeywords.SetBinding(TextBox.TextProperty, bTxtTemplateMetaKeywords)
        ' OneWay only: the thumbnail shows what MergeSettings holds, and the preview never writes
        ' it back.
        Dim bMergeSettingsTemplateThumbnail As New Binding(n.bn(532306646))
        bMergeSettingsTemplateThumbnail.Source = MergeSettings
        bMergeSettingsTemplateThumbnail.Mode = BindingMode.OneWay
        imgThumbnail.SetBinding(ImagePreview.InfoFileProperty, bMergeSettingsTemplateThumbnail)
        Dim bTemplateIncludeMergeImage As New Binding(n.bn(532305147))
        bTemplateIncludeMergeImage.Source = MergeSettings
        bTemplateIncludeMergeImage.Mode = BindingMode.TwoWay
        chkTemplateIncludeMergeImage.SetBinding(Primitives.ToggleButton.IsCheckedProperty, bTemplateIncludeMergeImage)
        Dim bTemplateShowMergeImage As New Binding(n.bn(532305115))
        bTemplateShowMergeImage.Source = MergeSettings
        bTemplateShowMergeImage.Mode = BindingMode.TwoWay
        chkTemplateShowMergeImage.SetBinding(Primitives.ToggleButton.IsCheckedProperty, bTemplateShowMergeImage)
        Dim bTemplateShowInGallery As New Binding(n.bn(532304958))
        bTemplateShowInGallery.Source = MergeSettings
        bTemplateShowInGallery.Mode = BindingMode.TwoWay
        chkTemplateShowInGallery.SetBinding(Primitives.ToggleButton.IsCheckedProperty, bTemplateShowInGallery)
        Dim bOutputTemplate As New Binding(n.bn(532305000))
        bOutputTemplate.Source = MergeSettings
        bOutputTemplate.Mode = BindingMode.TwoWay
        optMergeTemplateImage.SetBinding(Primitives.ToggleButton.IsCheckedProperty, bOutputTemplate)
        Dim bOutputCustom As New Binding(n.bn(532305012))
        bOutputCustom.Source = MergeSettings
        bOutputCustom.Mode = BindingMode.TwoWay
        optMergeCustomImage.SetBinding(Primitives.ToggleButton.IsCheckedProperty, bOutputCustom)

        'If both are false set the template to true
        If optMergeCustomImage.IsChecked = False AndAlso optMergeTemplateImage.IsChecked = False Then
            ' When neither option is set, the source decides: a template with a non-empty
            ' TemplateMergeSource uses its own image, and any other falls back to the custom
            ' image.
            If MergeSettings.TemplateMergeSource <> String.Empty Then
                MergeSettings.IsTemplateImage = True
            Else
                MergeSettings.IsCustomImage = True
            End If
        End If

        ' Called with no sender or event arguments, after the options are settled.
        LayersModified(Nothing, Nothing)

        'Merge Component
        Dim bMergeSettings As New Binding(n.bn(532305547))
        ' Unlike the bindings above, this path is resolved on the window itself, not on
        ' MergeSettings.
        bMergeSettings.Source = Me
        bMergeSettings.Mode = BindingMode.TwoWay
        mergePreviewCtl.SetBinding(MergePreview.InfoMergeSettingsProperty, bMergeSettings)
        ' Redraws at once, so the preview matches the settings just bound.
        mergePreviewCtl.DrawComponent()
    End Sub
    Private Sub SelectTemplate(TemplateName As String)
        ' The name is mapped through TemplateIDs to an ID, and the ID through TemplateXML to XML. If
        ' either key is missing, nothing changes.
        If MergeTemplates.TemplateIDs.ContainsKey(TemplateName) Then
            Dim sID As String = CStr(MergeTemplates.TemplateIDs(TemplateName))
            If MergeTemplates.TemplateXML.ContainsKey(sID) Then
                'Remove and rebind
                BindingOperations.ClearBinding(mergePreviewCtl, MergePreview.InfoMergeSettingsProperty)
                ' The bindings are removed before LoadXML so the new values are applied with
                ' nothing attached. BindMergeSettings then binds again, checks the default option
                ' and redraws.
                RemoveSettingBindings()
                'Load
                MergeSettings.LoadXML(CStr(MergeTemplates.TemplateXML(sID)))
                'Rebind
                BindMergeSettings()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the current settings as a template under its TemplateID in a file next to the program.
    ''' The XML is generated before the ID check, so SettingsXML is refreshed even when nothing gets
    ''' saved.
    ''' </summary>
    Private Sub lblSaveTemplate_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        'Generate XML
        MergeSettings.GenerateXML()
        'Get id
        Dim TemplateID As String = MergeSettings.TemplateID
        ' The type keeps this default unless the category starts with the prefix below. If reading
        ' the category throws, for example when it is Nothing, the exception is swallowed and the
        ' default stands.
        Dim TemplateType As String = n.bn(532301264)
        Try
            If MergeSettings.TemplateCategory.StartsWith(n.bn(532301254)) Then
                TemplateType = n.bn(532301115)
            End If
        Catch ex As Exception

        End Try
        ' An empty ID saves nothing, since the ID is the key of the stored template.
        If TemplateID = String.Empty Then
            Return
        End If

        'Save it
        MergeTemplates.AddTemplate(TemplateID, MergeSettings.SettingsXML, TemplateType)
        ' TrimEnd removes backslashes at the end, e.g. C:\App\ becomes C:\App, before
        ' n.bn(532301311) is appended.
        MergeTemplates.SaveToFile(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c) + n.bn(532301311))
    End Sub

    Private Sub handleTemplateTreeInit()
        handleTemplateTree(cboPresetTypes, MergeTemplates.PresetTree)
    End Sub
    ''' <summary>
    ''' Replaces the items of cboObj with the keys of hObj, which are the names of one tree level,
    ''' and selects the first. The items follow Hashtable enumeration order, which is not sorted.
    ''' </summary>
    Private Sub handleTemplateTree(cboObj As ComboBox, hObj As Hashtable)
        cboObj.Items.Clear()

        'Main Categories
        For Each sKey As String In hObj.Keys
            cboObj.Items.Add(sKey)
        Next

        'Select the first
        cboObj.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Runs when the top level changes and fills the first sub-type combo from the matching nested
    ''' Hashtable. Nothing changes when no type is selected or the type is not in PresetTree.
    ''' </summary>
    Private Sub handleTemplateTreeSelect_x_(sender As Object, e As EventArgs)
        Dim sType As String = String.Empty
        If cboPresetTypes.SelectedItem IsNot Nothing Then
            sType = cboPresetTypes.SelectedItem.ToString()
        End If

        'Select the sub-type
        If sType <> String.Empty AndAlso MergeTemplates.PresetTree.ContainsKey(sType) Then
            handleTemplateTree(cboPresetSubType1, CType(MergeTemplates.PresetTree(sType), Hashtable))
        End If
    End Sub
    ''' <summary>
    ''' Runs when the first sub-type changes and decides whether a second sub-type level exists.
    ''' </summary>
    Private Sub handleTemplateTreeSelect2_x_(sender As Object, e As EventArgs)
        Dim sType As String = String.Empty
        Dim sSubType1 As String = String.Empty
        If cboPresetTypes.SelectedItem IsNot Nothing Then
            sType = cboPresetTypes.SelectedItem.ToString()
        End If
        If cboPresetSubType1.SelectedItem IsNot Nothing Then
            sSubType1 = cboPresetSubType1.SelectedItem.ToString()
        End If

        'Select the sub-type
        If sType <> String.Empty AndAlso MergeTemplates.PresetTree.ContainsKey(sType) AndAlso MergeTemplates.PresetTree(sType).ContainsKey(sSubType1) = True Then
            ' A late-bound property read on the nested Hashtable. A value above zero means a third
            ' level exists, which fills cboPresetSubType2 and shows its group. Otherwise the two
            ' chosen levels already name a template.
            If CallByName(MergeTemplates.PresetTree(sType)(sSubType1), n.bn(532301098), CallType.Get) > 0 Then
                handleTemplateTree(cboPresetSubType2, MergeTemplates.PresetTree(sType)(sSubType1))
                grpSubType2.Visibility = Visibility.Visible
            Else
                ' Names are the combo levels joined by n.bn(532305725), as CTemplate builds the
                ' keys of TemplateIDs.
                SelectTemplate(sType + n.bn(532305725) + sSubType1)
                cboPresetSubType2.Items.Clear()
                grpSubType2.Visibility = Visibility.Hidden
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads a template only when all three levels have a selection; a missing one leaves the
    ''' settings as they are.
    ''' </summary>
    Private Sub handleTemplateTreeSelect3_x_(sender As Object, e As EventArgs)
        Dim sType As String = String.Empty
        Dim sSubType1 As String = String.Empty
        Dim sSubType2 As String = String.Empty
        If cboPresetTypes.SelectedItem IsNot Nothing Then
            sType = cboPresetTypes.SelectedItem.ToString()
        End If
        If cboPresetSubType1.SelectedItem IsNot Nothing Then
            sSubType1 = cboPresetSubType1.SelectedItem.ToString()
        End If
        If cboPresetSubType2.SelectedItem IsNot Nothing Then
            sSubType2 = cboPresetSubType2.SelectedItem.ToString()
        End If

        'Select the template ID
        If sType <> String.Empty AndAlso sSubType1 <> String.Empty AndAlso sSubType2 <> String.Empty Then
            SelectTemplate(sType + n.bn(532305725) + sSubType1 + n.bn(532305725) + sSubType2)
        End If
    End Sub

    ''' <summary>
    ''' Fires once: it moves back to the last step by raising Click on btnStep3_Back as a real click
    ''' would, tells the user, and stops the timer so the tick does not repeat.
    ''' </summary>
    Private Sub updateTimer_Tick(sender As Object, e As EventArgs)
        'Open the the last step
        btnStep3_Back.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent, btnStep3_Back))

        'Notification
        MsgBox(n.bn(532301078), MsgBoxStyle.Information, n.bn(532301138))
        updateTimer.Stop()
    End Sub

    ''' <summary>
    ''' Shows the images step with the shared Data list. It fixes the settings that every file will
    ''' share and then computes the output paths.
    ''' </summary>
    Private Sub LoadStep4(sender As Object, e As RoutedEventArgs)
        ShowStep(Step4_Images)

        'Get data
        icFileItems2.SetBinding(ItemsControl.ItemsSourceProperty, dataBinding)
        icFileItems2.UpdateLayout()

        'Set output templates
        optOutputTemplate.SelectedIndex = STSettings.Load(n.bn(532301130), Nothing, 0)

        'Set the dest file
        MergeSettings.TemplateIncludeMergeImage = False

        ' GenerateXML runs after TemplateIncludeMergeImage is cleared, so the SettingsXML given to
        ' each file already holds False.
        MergeSettings.GenerateXML()

        For Each objFile As File In Data
            objFile.MergeFile = MergeSettings.MergeImagePath
            objFile.MergeSettings = MergeSettings.SettingsXML
        Next


        'Set output path names
        SetOutputPaths(Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Exports every file in Data, then refills the list with the exported paths so that the last
    ''' step shows the results.
    ''' </summary>
    Private Sub LoadStep5(sender As Object, e As RoutedEventArgs)
        ShowStep(Step5_Complete)


        'Registration
        If STICApplicationLibrary.STRegistration_x_.IsRegistered() = False Then
            groupRegister.Visibility = Windows.Visibility.Visible
        Else
            groupRegister.Visibility = Windows.Visibility.Hidden
        End If

        'Set the output path values if needed
        sNew.Clear()
        sNew = New ArrayList()

        For Each objFile As File In Data
            'Perform merge
            MergeSettings.SourceImagePath = objFile.FullPath
            'Instead of base, use the gallery
            mergePreviewCtl.DrawComponent()
            ' Unregistered copies export with the watermark on; registered ones without it.
            If STICApplicationLibrary.STRegistration_x_.IsRegistered() = False Then
                mergePreviewCtl.InfoShowWatermark = True
            Else
                mergePreviewCtl.InfoShowWatermark = False
            End If
            ' A file whose output path equals its source path is written over only under the
            ' replace option (index 2). Either way it is added to sNew and re-added to the list.
            If objFile.FullPath <> objFile.OutputFile OrElse optOutputTemplate.SelectedIndex = 2 Then
                mergePreviewCtl.ExportImage(objFile.OutputFile)
            End If
            sNew.Add(objFile.OutputFile)
        Next

        'Remove everytihng
        Data.Reset()

        'Set the files back to the main ones
        icFileItems3.SetBinding(ItemsControl.ItemsSourceProperty, dataBinding)
        icFileItems3.UpdateLayout()

        ' Goes through AddFile, so the re-added files pass through Data.AddFile just as user-added
        ' files do.
        For Each sFile As String In sNew
            AddFile(sFile)
        Next

        'Set output templates
        optOutputTemplate.SelectedIndex = STSettings.Load(n.bn(532301130), Nothing, 0)

        'Counter
        Dim iCount As Long = STSettings.Load(n.bn(532300989), Nothing, 0)
        iCount += Data.Count

        'Save it
        STSettings.Save(n.bn(532300989), iCount.ToString(), String.Empty)

    End Sub

    Private Sub OpenInExplorer(sender As Object, e As RoutedEventArgs)
        ' Opens the folders of the paths exported by the last LoadStep5.
        Explorer.OpenFolderOf(sNew)
    End Sub

    ''' <summary>
    ''' Starts over with an empty list, while RestartAgain keeps the current files and selects the
    ''' first again.
    ''' </summary>
    Private Sub RestartNew(sender As Object, e As RoutedEventArgs) Handles lblMergeNew.MouseLeftButtonUp
        'Restart
        Me.Data.Reset()
        LoadStep2(sender, e)
    End Sub
    Private Sub RestartAgain(sender As Object, e As RoutedEventArgs) Handles lblMergeAgain.MouseLeftButtonUp
        'Restart
        LoadStep2(sender, e)

        'Set image list to 0 length
        ImageListChange()
    End Sub
    ''' <summary>
    ''' Selects the clicked item alone and shows its image. The item's InfoIndex is used straight as
    ''' an index into Data, so it must match the file's position there.
    ''' </summary>
    Private Sub FileItem_OnSelect(sender As Object, e As RoutedEventArgs)
        Dim selectedId As Long = TryCast(sender, FileListItem).InfoIndex

        For Each objFile As File In Data
            objFile.IsSelected() = False
        Next

        Data(selectedId).IsSelected() = True
        imgImage.InfoFile = Data(selectedId).FullPath
    End Sub
    ''' <summary>
    ''' Output paths from the last export, kept for OpenInExplorer.
    ''' </summary>
    Dim sNew As New ArrayList
    ''' <summary>
    ''' Only when this is True does SetOutputPaths confirm the replace option and save the chosen
    ''' index. When False it just recomputes paths.
    ''' </summary>
    Private _cmdRun As Boolean
    ''' <summary>
    ''' Builds OutputFile for every file in Data from optOutputTemplate and optOutputType. Index 2
    ''' writes back beside the source, 1 uses a different joiner and also sets OutputName, and any
    ''' other index adds a suffix before the extension.
    ''' </summary>
    Public Sub SetOutputPaths(sender As Object, e As RoutedEventArgs)
        'Store thses inside the file
        If _cmdRun Then
            ' Index 2 is never saved as the default. It needs registration and a Yes, or else the
            ' option falls back to 0 and the method returns without recomputing any paths.
            If optOutputTemplate.SelectedIndex = 2 Then
                If STICApplicationLibrary.STRegistration_x_.IsRegistered() Then
                    If MsgBox(n.bn(532300972) + Data.Count.ToString() + n.bn(532301049), MsgBoxStyle.YesNoCancel, n.bn(532300882)) <> MsgBoxResult.Yes Then
                        optOutputTemplate.SelectedIndex = 0
                        Return
                    End If
                Else
                    MsgBox(n.bn(532301751))
                    If STICApplicationLibrary.STRegistration_x_.IsRegistered() = False Then
                        optOutputTemplate.SelectedIndex = 0
                        Return
                    End If
                End If
            Else
                STSettings.Save(n.bn(532301130), optOutputTemplate.SelectedIndex, String.Empty)
            End If
        End If

        'Output the file type
        STSettings.Save(n.bn(532301580), optOutputType.SelectedIndex, String.Empty)

        For Each objFile As File In Data

            ' The base name ends at the last separator, so any earlier separators stay part of it.
            Dim sFNWithoutExt As String = objFile.Name.Substring(0, objFile.Name.LastIndexOf(n.bn(532302386)))
            Dim sExtension As String = CType(optOutputType.SelectedItem, ComboBoxItem).Content.ToString().ToLower()
            ' One choice in the type list means keep the input type, and then the source file's
            ' own extension is used.
            If sExtension = n.bn(532301667) Then
                'Input = output
                sExtension = objFile.Name.Substring(objFile.Name.LastIndexOf(n.bn(532302386)) + 1)
            End If

            If optOutputTemplate.SelectedIndex = 2 Then
                ' With the source extension kept, this path equals the source path, which is why
                ' LoadStep5 writes over it only under this option.
                objFile.OutputFile = objFile.Path + n.bn(532305591) + sFNWithoutExt + n.bn(532302386) + sExtension
            ElseIf optOutputTemplate.SelectedIndex = 1 Then
                objFile.OutputFile = objFile.Path + n.bn(532301672) + sFNWithoutExt + n.bn(532302386) + sExtension
                objFile.OutputName = n.bn(532301657) + sFNWithoutExt + n.bn(532302386) + sExtension
            Else
                objFile.OutputFile = objFile.Path + n.bn(532305591) + sFNWithoutExt + n.bn(532301647) + sExtension
            End If

        Next
    End Sub

    Private Sub BrowseForImage(sender As Object, e As RoutedEventArgs)
        ' Data is cleared before the dialog opens, so a single chosen file replaces the list. A
        ' cancelled dialog returns Nothing and leaves the list empty.
        Data.Reset()

        Dim sFile As String = imgImage.BrowseForFile(Me)
        If sFile IsNot Nothing Then
            AddFile(sFile)
        End If
    End Sub
    Private Sub BrowseForMergeImage(sender As Object, e As RoutedEventArgs)
        Dim sFile As String = imgMerge.BrowseForFile(Me)
        ' The chosen file becomes the custom merge image, which the image options then keep.
        If sFile IsNot Nothing Then
            MergeSettings.CustomImagePath = sFile
            MergeSettings.IsCustomImage = True
        End If
    End Sub
    ''' <summary>
    ''' Clears every selection and marks and shows the first file. On an empty list nothing changes,
    ''' and imgImage keeps the image it last showed.
    ''' </summary>
    Private Sub ImageListChange()
        'Deselect them
        If Data.Count > 0 Then
            For Each objFile As File In Data
                objFile.IsSelected() = False
            Next

            imgImage.InfoFile = Data(0).FullPath
            Data(0).IsSelected() = True

        End If
    End Sub
    Private Sub BrowseForFiles(sender As Object, e As RoutedEventArgs)
        Me.Data.BrowseForFiles(Me)
        ImageListChange()
    End Sub
    ''' <summary>
    ''' The public entry used by LoadStep5 to put exported files back into Data.
    ''' </summary>
    Public Sub AddFile(sFile As String)
        Me.Data.AddFile(sFile)
    End Sub
End Class
