' Stand-in for MahApps.Metro's ThemeManager (1.x API): the accents and base themes, and switching them in the application's resources.
Namespace MahApps.Metro

    Public NotInheritable Class ThemeManager

        Private Shared _accents As List(Of Accent)
        Private Shared _appThemes As List(Of AppTheme)

        Private Sub New()
        End Sub

        ''' <summary>The accent colours, by name and colour (RGB).</summary>
        Private Shared ReadOnly AccentColors As String(,) = {
            {"Red", "#E51400"}, {"Green", "#60A917"}, {"Blue", "#119EDA"}, {"Purple", "#6459DF"}, {"Orange", "#FA6800"},
            {"Lime", "#A4C400"}, {"Emerald", "#008A00"}, {"Teal", "#00ABA9"}, {"Cyan", "#1BA1E2"}, {"Cobalt", "#0050EF"},
            {"Indigo", "#6A00FF"}, {"Violet", "#AA00FF"}, {"Pink", "#F472D0"}, {"Magenta", "#D80073"}, {"Crimson", "#A20025"},
            {"Amber", "#F0A30A"}, {"Yellow", "#FEDE06"}, {"Brown", "#825A2C"}, {"Olive", "#6D8764"}, {"Steel", "#647687"},
            {"Mauve", "#76608A"}, {"Taupe", "#87794E"}, {"Sienna", "#A0522D"}}

        Public Shared ReadOnly Property Accents As IEnumerable(Of Accent)
            Get
                If _accents Is Nothing Then
                    _accents = New List(Of Accent)
                    For i As Integer = 0 To AccentColors.GetUpperBound(0)
                        _accents.Add(New Accent(AccentColors(i, 0), AccentResources(CType(ColorConverter.ConvertFromString(AccentColors(i, 1)), Color))))
                    Next
                End If
                Return _accents
            End Get
        End Property

        Public Shared ReadOnly Property AppThemes As IEnumerable(Of AppTheme)
            Get
                If _appThemes Is Nothing Then
                    _appThemes = New List(Of AppTheme) From {
                        New AppTheme("BaseLight", ThemeResources(Colors.Black, Colors.White)),
                        New AppTheme("BaseDark", ThemeResources(Colors.White, Color.FromRgb(&H25, &H25, &H25)))}
                End If
                Return _appThemes
            End Get
        End Property

        ''' <summary>The accent of that name (case is ignored), or Nothing.</summary>
        Public Shared Function GetAccent(accentName As String) As Accent
            Return Accents.FirstOrDefault(Function(a) String.Equals(a.Name, accentName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The theme of that name (case is ignored), or Nothing.</summary>
        Public Shared Function GetAppTheme(appThemeName As String) As AppTheme
            Return AppThemes.FirstOrDefault(Function(t) String.Equals(t.Name, appThemeName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Takes the previous accent and theme dictionaries out of the application's merged dictionaries and
        ''' adds the new ones at the end, so their brushes win and DynamicResource users follow the change.
        ''' </summary>
        Public Shared Sub ChangeAppStyle(app As Application, newAccent As Accent, newTheme As AppTheme)
            If newAccent Is Nothing Then Throw New ArgumentNullException(NameOf(newAccent))
            If newTheme Is Nothing Then Throw New ArgumentNullException(NameOf(newTheme))
            ReplaceDictionary(app, Accents.Select(Function(a) a.Resources), newAccent.Resources)
            ReplaceDictionary(app, AppThemes.Select(Function(t) t.Resources), newTheme.Resources)
        End Sub

        ''' <summary>Changes only the theme; the accent applied now stays.</summary>
        Public Shared Sub ChangeAppTheme(app As Application, themeName As String)
            Dim newTheme = GetAppTheme(themeName)
            If newTheme Is Nothing Then Throw New ArgumentException("Unknown theme: " & themeName, NameOf(themeName))
            ReplaceDictionary(app, AppThemes.Select(Function(t) t.Resources), newTheme.Resources)
        End Sub

        ''' <summary>The theme and accent applied to the application, or Nothing when none is.</summary>
        Public Shared Function DetectAppStyle(app As Application) As Tuple(Of AppTheme, Accent)
            Dim merged = app.Resources.MergedDictionaries
            Dim theme = AppThemes.LastOrDefault(Function(t) merged.Contains(t.Resources))
            Dim accent = Accents.LastOrDefault(Function(a) merged.Contains(a.Resources))
            If theme Is Nothing OrElse accent Is Nothing Then Return Nothing
            Return Tuple.Create(theme, accent)
        End Function

        ''' <summary>Removes every known dictionary from the application's merged dictionaries, then adds the new one at the end.</summary>
        Private Shared Sub ReplaceDictionary(app As Application, known As IEnumerable(Of ResourceDictionary), newDictionary As ResourceDictionary)
            If app Is Nothing Then Throw New ArgumentNullException(NameOf(app))
            Dim merged = app.Resources.MergedDictionaries
            For Each old In merged.Where(Function(d) known.Contains(d)).ToList()
                merged.Remove(old)
            Next
            merged.Add(newDictionary)
        End Sub

        ''' <summary>
        ''' An accent's dictionary. It is loaded from the empty Styles/Accent.xaml so that its Source is set
        ''' (the program reads Source of every merged dictionary), then filled here.
        ''' </summary>
        Private Shared Function AccentResources(c As Color) As ResourceDictionary
            Dim rd As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/MahApps.Metro;component/Styles/Accent.xaml")}
            ' Text on the accent is white, or black on light accents such as Yellow.
            Dim ideal As Color = If(0.299 * c.R + 0.587 * c.G + 0.114 * c.B > 186, Colors.Black, Colors.White)
            rd("HighlightColor") = c
            rd("AccentBaseColor") = c
            rd("IdealForegroundColor") = ideal
            rd("HighlightBrush") = Frozen(c)
            rd("AccentBaseColorBrush") = Frozen(c)
            rd("WindowTitleColorBrush") = Frozen(c)
            ' AccentColor is the accent at 80 % opacity, AccentColor2..4 at 60, 40 and 20 %.
            For i As Integer = 1 To 4
                Dim key As String = "AccentColor" & If(i = 1, "", i.ToString())
                Dim shade As Color = Color.FromArgb(CByte(&HFF - &H33 * i), c.R, c.G, c.B)
                rd(key) = shade
                rd(key & "Brush") = Frozen(shade)
            Next
            rd("AccentSelectedColorBrush") = Frozen(ideal)
            rd("IdealForegroundColorBrush") = Frozen(ideal)
            rd("IdealForegroundDisabledBrush") = Frozen(Color.FromArgb(&H99, ideal.R, ideal.G, ideal.B))
            Return rd
        End Function

        ''' <summary>A theme's dictionary: "Black" is the text colour and "White" the background colour.</summary>
        Private Shared Function ThemeResources(black As Color, white As Color) As ResourceDictionary
            Dim rd As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/MahApps.Metro;component/Styles/AppTheme.xaml")}
            rd("BlackColor") = black
            rd("WhiteColor") = white
            rd("BlackBrush") = Frozen(black)
            rd("WhiteBrush") = Frozen(white)
            rd("BlackColorBrush") = Frozen(black)
            rd("WhiteColorBrush") = Frozen(white)
            rd("TextBrush") = Frozen(black)
            rd("LabelTextBrush") = Frozen(black)
            rd("ControlBackgroundBrush") = Frozen(white)
            rd("WindowBackgroundBrush") = Frozen(white)
            Return rd
        End Function

        Private Shared Function Frozen(c As Color) As SolidColorBrush
            Dim brush As New SolidColorBrush(c)
            brush.Freeze()
            Return brush
        End Function

    End Class

End Namespace
