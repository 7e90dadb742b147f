' Stand-in for the outside library STICLibrary, which can't be had here: only the members that
' ImageMerger calls, written from its callers.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Media.Imaging

Namespace STICLibrary

    ''' <summary>Loads and encodes images.</summary>
    Public NotInheritable Class STImage
        ''' <summary>
        ''' Loads a file, a "/Assembly;component/..." resource path or an http address. Returns
        ''' Nothing for an empty path or one that does not load.
        ''' </summary>
        Public Shared Function LoadImage(ByVal sPath As String, ByVal ignoreImageCache As Boolean, ByVal cacheOnLoad As Boolean) As BitmapSource
            If String.IsNullOrEmpty(sPath) Then Return Nothing
            Try
                Dim uri As Uri
                If sPath.StartsWith("/") AndAlso sPath.Contains(";component/") Then
                    uri = New Uri("pack://application:,,," & sPath)
                ElseIf sPath.StartsWith("http://") OrElse sPath.StartsWith("https://") Then
                    uri = New Uri(sPath)
                Else
                    uri = New Uri(Path.GetFullPath(sPath))
                End If
                Dim img As New BitmapImage()
                img.BeginInit()
                img.UriSource = uri
                If ignoreImageCache Then img.CreateOptions = BitmapCreateOptions.IgnoreImageCache
                If cacheOnLoad Then img.CacheOption = BitmapCacheOption.OnLoad
                img.EndInit()
                If img.CanFreeze Then img.Freeze()
                Return img
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>The image as PNG, in base64.</summary>
        Public Shared Function ImageToBase64(ByVal image As BitmapSource) As String
            If image Is Nothing Then Return String.Empty
            Dim encoder As New PngBitmapEncoder()
            encoder.Frames.Add(BitmapFrame.Create(image))
            Using ms As New MemoryStream()
                encoder.Save(ms)
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Settings kept between runs, one "section/key&lt;tab&gt;value" a line in a file under the
    ''' user's application data (STIC_SETTINGS names another file).
    ''' </summary>
    Public NotInheritable Class STSettings
        Private Shared ReadOnly Property SettingsFile As String
            Get
                Dim f As String = Environment.GetEnvironmentVariable("STIC_SETTINGS")
                If String.IsNullOrEmpty(f) Then
                    f = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "STIC", "settings.txt")
                End If
                Return f
            End Get
        End Property

        Private Shared Function ReadAll() As Dictionary(Of String, String)
            Dim values As New Dictionary(Of String, String)
            If File.Exists(SettingsFile) Then
                For Each line As String In File.ReadAllLines(SettingsFile)
                    Dim tab As Integer = line.IndexOf(vbTab)
                    If tab > 0 Then values(line.Substring(0, tab)) = line.Substring(tab + 1)
                Next
            End If
            Return values
        End Function

        Public Shared Function Load(ByVal key As String, ByVal section As String, ByVal defaultValue As Object) As Object
            Dim value As String = Nothing
            If ReadAll().TryGetValue(section & "/" & key, value) Then Return value
            Return defaultValue
        End Function

        Public Shared Sub Save(ByVal key As String, ByVal value As Object, ByVal section As String)
            Dim values = ReadAll()
            values(section & "/" & key) = CStr(value)
            Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile))
            File.WriteAllLines(SettingsFile, values.Select(Function(kv) kv.Key & vbTab & kv.Value.Replace(vbCr, " ").Replace(vbLf, " ")))
        End Sub
    End Class

    Public NotInheritable Class STSecurity
        ''' <summary>A quick one-way scramble of the text: its SHA-256 digest in base64.</summary>
        Public Shared Function QuickEncrypt(ByVal text As String) As String
            Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
                Return Convert.ToBase64String(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text)))
            End Using
        End Function
    End Class

    ''' <summary>
    ''' An ObservableCollection whose change events are raised on the thread that created it (the
    ''' UI thread), whichever thread changes it.
    ''' </summary>
    Public Class AsyncObservableCollection(Of T)
        Inherits ObservableCollection(Of T)

        Private ReadOnly context As SynchronizationContext = SynchronizationContext.Current

        Protected Overrides Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
            If context Is Nothing OrElse SynchronizationContext.Current Is context Then
                RaiseCollectionChanged(e)
            Else
                context.Send(AddressOf RaiseCollectionChanged, e)
            End If
        End Sub

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            If context Is Nothing OrElse SynchronizationContext.Current Is context Then
                RaisePropertyChanged(e)
            Else
                context.Send(AddressOf RaisePropertyChanged, e)
            End If
        End Sub

        Private Sub RaiseCollectionChanged(ByVal e As Object)
            MyBase.OnCollectionChanged(CType(e, NotifyCollectionChangedEventArgs))
        End Sub

        Private Sub RaisePropertyChanged(ByVal e As Object)
            MyBase.OnPropertyChanged(CType(e, PropertyChangedEventArgs))
        End Sub
    End Class

    ''' <summary>The product's addresses, from the settings (section "Product").</summary>
    Public NotInheritable Class STConfig_x_
        Public Shared ReadOnly Property ActiveProduct_x_ As New STProduct_x_
    End Class

    Public NotInheritable Class STProduct_x_
        Public ReadOnly Property URLHomepage_x_ As String
            Get
                Return CStr(STSettings.Load("URLHomepage", "Product", "https://www.vendor.example/"))
            End Get
        End Property

        Public ReadOnly Property URLOrderPage_x_ As String
            Get
                Return CStr(STSettings.Load("URLOrderPage", "Product", "https://www.vendor.example/"))
            End Get
        End Property
    End Class

End Namespace
