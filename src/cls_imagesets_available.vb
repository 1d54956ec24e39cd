' Builds the fixed catalogue of selectable icon themes. The constructor fills ImageSets with three
' cls_imageset entries, each pairing a Key with a display name, a description, a relative URI of a
' XAML resource dictionary and an example picture. Bound views see the entries in the order they
' are added.
Imports System.Collections.ObjectModel
Public Class cls_imagesets_available

    Public Property ImageSets As ObservableCollection(Of cls_imageset)

    Public Sub New()
        ImageSets = New ObservableCollection(Of cls_imageset)
        ImageSets.Clear()
        ' Each entry's example image is filled through mod_help.Resource2Byte from an application
        ' resource path.
        ImageSets.Add(New cls_imageset With {.Key = "color", .name = "Bunter Stil", .description = "Farbige Symbole, die das Programm bunter und freundlicher gestalten.", .imageset = New Uri("Resources\Icons_Color.xaml", UriKind.Relative), .example_image = mod_help.Resource2Byte("/Resources/Images/Accounting_50px.png")})
        ImageSets.Add(New cls_imageset With {.Key = "win10", .name = "Win 10 Stil Schwarz", .description = "Grau gehaltene Symbole, angelegt an Windows 10.", .imageset = New Uri("Resources\Icons_Win10.xaml", UriKind.Relative), .example_image = mod_help.Resource2Byte("/Resources/Win10/Accounting_64px.png")})
        ImageSets.Add(New cls_imageset With {.Key = "win10white", .name = "Win 10 Stil Weiß", .description = "Weiß gehaltene Symbole, angelegt an Windows 10.", .imageset = New Uri("Resources\Icons_Win10White.xaml", UriKind.Relative), .example_image = mod_help.Resource2Byte("/Resources/Win10White/Accounting_64px.png")})
    End Sub
End Class
