''' <summary>
''' Shared helpers: module-level state for the splash window and its view model, reading and writing
''' values under the application's HKEY_CURRENT_USER registry key, and converting images between
''' files, resources, byte arrays and WPF bitmaps. This module does not set the splash fields.
''' TrySplashMessage advances the splash and CleanUpSplash releases it, after which further splash
''' messages do nothing.
''' </summary>
Module mod_help

    Public WithEvents myJumpList As New Shell.JumpList
    Public _Splash As splash
    Public _SplashVM As MainModel_Splash
    Public isRestart As Boolean = False

    Sub CleanUpSplash()
        ' _Splash must be set when this runs. Clearing both fields afterwards turns
        ' TrySplashMessage into a no-op.
        _Splash.Close()
        _Splash = Nothing
        _SplashVM = Nothing
    End Sub

    Function GetValueFromRegistryKey(v_key As String) As String
        If String.IsNullOrEmpty(v_key) = True Then Return Nothing

        Try
            ' GetValue returns the default "" when the value is missing but Nothing when the key
            ' itself is missing; in that case ToString throws, and the Catch logs and returns
            ' Nothing.
            Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\CalsaVik\HHHB3", v_key, "").ToString
        Catch ex As Exception
            cls_logger.v_logger.Error("GetValueFromRegistryKey failed with " & ex.Message)
            Return Nothing
        End Try
    End Function

    Function SetValueFromRegistryKey(v_key As String, v_value As String) As Boolean

        If String.IsNullOrEmpty(v_key) = True Then Return False

        Try
            ' SetValue creates the key if it does not exist yet. Failures such as access errors
            ' are logged and reported as False.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\CalsaVik\HHHB3", v_key, v_value)
            Return True
        Catch ex As Exception
            cls_logger.v_logger.Error("SetValueFromRegistryKey failed with " & ex.Message)
            Return False
        End Try
    End Function

    Function ColorBrushFromResources(ResourceName As String) As System.Windows.Media.SolidColorBrush
        Dim v_res As System.Windows.Media.SolidColorBrush = TryCast(Application.Current.FindResource(ResourceName), Media.SolidColorBrush)

        ' TryCast gives Nothing when the resource is not a SolidColorBrush, which falls back to
        ' black; a key that is not found at all makes FindResource throw.
        If v_res Is Nothing Then
            Return New System.Windows.Media.SolidColorBrush(Media.Colors.Black)
        Else
            Return v_res
        End If
    End Function

    Sub TrySplashMessage(splashMessage As String)
        If _Splash Is Nothing = False Then

            If _SplashVM Is Nothing Then
                ' The view model is fetched once through the splash's Dispatcher, so DataContext
                ' is read on the thread that owns the window, and is then cached.
                _SplashVM = CType(_Splash.Dispatcher.Invoke(Function() _Splash.DataContext), MainModel_Splash)
            End If

            cls_logger.v_logger.Info("Run: " & splashMessage)
            _SplashVM.Text = splashMessage
            ' Each message advances the splash progress counter by one step.
            _SplashVM.Prg_Now += 1
        End If
    End Sub

    Function get_symbol_from_dialog() As Byte()

        Dim v_dialog As New Microsoft.Win32.OpenFileDialog With {.FileName = "symbol",
                                                                 .DefaultExt = ".png",
        .Filter = "Bilder|*.png;*.gif;*.jpg;*.jpeg;*.ico",
                                                                 .Multiselect = False}

        ' ShowDialog returns a nullable Boolean; cancelling gives False, and the method falls
        ' through to Nothing.
        If v_dialog.ShowDialog().Value = True Then

            Dim v_filename As String = v_dialog.FileName
            Using fs As New IO.FileStream(v_filename, IO.FileMode.Open, IO.FileAccess.Read)
                ' VB array bounds are inclusive, so an upper bound of Length - 1 gives exactly
                ' Length bytes: a 2048-byte file gives indices 0 to 2047.
                Dim v_ret(CInt(fs.Length - 1)) As Byte
                fs.Read(v_ret, 0, CInt(fs.Length))
                Return v_ret
            End Using

        End If

        Return Nothing

    End Function

    'Param: byteArray -> Bytes representing a byte array.
    'Ret: If successful a BitmapImage representing a JPEG or Nothing
    Public Function ConvertImageBytetoBitmapImage(imageData As Byte()) As System.Windows.Media.Imaging.BitmapImage
        If imageData Is Nothing OrElse imageData.Length = 0 Then Return Nothing

        Dim bitmapImage As New System.Windows.Media.Imaging.BitmapImage
        Using stream As New IO.MemoryStream(imageData)
            stream.Position = 0
            With bitmapImage
                .BeginInit()
                .CreateOptions = System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat
                ' OnLoad decodes the whole image during EndInit, so the MemoryStream can be
                ' disposed right afterwards; Freeze then makes the bitmap usable from other
                ' threads.
                .CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
                .UriSource = Nothing
                .StreamSource = stream
                .EndInit()
            End With
        End Using
        bitmapImage.Freeze()
        Return bitmapImage
    End Function

    Function Resource2Byte(v_filepath As String) As Byte()
        ' v_filepath is appended directly after the component marker, so it must begin with a
        ' slash: "/Images/x.png" gives HHHB3;component/Images/x.png.
        Dim sri As Resources.StreamResourceInfo = System.Windows.Application.GetResourceStream(New Uri("HHHB3;component" & v_filepath, UriKind.Relative))
        Dim br As New IO.BinaryReader(sri.Stream)

        Dim v_res As Byte() = br.ReadBytes(Convert.ToInt32(sri.Stream.Length))

        sri.Stream.Dispose()
        br.Dispose()

        Return v_res

    End Function

    Public Function ByteToImage(imageData As Byte()) As System.Windows.Media.ImageSource
        If imageData Is Nothing Then Return Nothing
        Dim bmp As New System.Windows.Media.Imaging.BitmapImage
        ' Unlike ConvertImageBytetoBitmapImage, the MemoryStream is not disposed and the bitmap is
        ' neither cached OnLoad nor frozen. Only Nothing is rejected, not an empty array.
        Dim ms As New IO.MemoryStream(imageData)
        bmp.BeginInit()
        bmp.StreamSource = ms
        bmp.EndInit()
        Return bmp
    End Function

    'icons aus dictionray lesen
    Public Function ResourceDictionaryImagetoByte(v_item As String) As Byte()

        If v_item Is Nothing OrElse v_item = Nothing OrElse v_item = String.Empty Then Return Nothing

        Dim v_resourcedict As New ResourceDictionary

        'dict suchen
        For Each dict As ResourceDictionary In Application.Current.Resources.MergedDictionaries
            ' The first merged dictionary whose Source contains "Icons_" is used as the icon
            ' source.
            If dict.Source IsNot Nothing AndAlso dict.Source.ToString.Contains("Icons_") Then
                v_resourcedict = dict
                Exit For
            End If
        Next

        If v_resourcedict Is Nothing Then
            Return Nothing
        End If

        Dim encoder = New Imaging.PngBitmapEncoder()
        ' The entry under v_item must be a BitmapImage. It is re-encoded as a single-frame PNG and
        ' returned as raw bytes.
        encoder.Frames.Add(Imaging.BitmapFrame.Create(CType(v_resourcedict.Item(v_item), Imaging.BitmapImage)))
        Using memoryStream = New IO.MemoryStream()
            encoder.Save(memoryStream)
            Return memoryStream.ToArray()
        End Using

    End Function

    Public Function FindResourceImage(v_key As String) As System.Windows.Media.Imaging.BitmapImage
        If v_key = String.Empty Then Return Nothing
        ' FindResource throws when the key is not found, and CType throws when the resource is not
        ' a BitmapImage; only an empty key returns Nothing.
        Dim v_res = CType(Application.Current.FindResource(v_key), Imaging.BitmapImage)
        Return v_res
    End Function

    Function ConvertToDateTime(value As String) As DateTime
        Try
            ' Convert.ToDateTime parses with the current culture, and a Nothing string gives
            ' DateTime.MinValue rather than an exception.
            Dim convertedDate As DateTime = Convert.ToDateTime(value)
            Console.WriteLine("'{0}' converts to {1}.", value, convertedDate)
            Return convertedDate
        Catch e As FormatException
            Console.WriteLine("'{0}' is not in the proper format.", value)
            ' Returning Nothing from a DateTime function yields DateTime.MinValue, the same result
            ' as for a Nothing input.
            Return Nothing
        End Try
    End Function

End Module
