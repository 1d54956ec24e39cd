' Stand-in for MahApps.Metro's MetroWindow: a Window that takes its colours from the applied theme and accent.
Namespace MahApps.Metro.Controls

    Public Class MetroWindow
        Inherits Window

        Public Sub New()
            UseThemeBrushes(Me)
            ' The thin accent-coloured frame of a metro window.
            If TryFindResource("AccentColorBrush") Is Nothing Then Return
            BorderThickness = New Thickness(1)
            SetResourceReference(BorderBrushProperty, "AccentColorBrush")
        End Sub

        ''' <summary>
        ''' Background and text follow the theme's "WhiteBrush" and "BlackBrush" (so a theme change recolours open
        ''' windows). Without an applied theme the window keeps WPF's own colours.
        ''' </summary>
        Friend Shared Sub UseThemeBrushes(w As Window)
            If w.TryFindResource("WhiteBrush") Is Nothing Then Return
            w.SetResourceReference(BackgroundProperty, "WhiteBrush")
            w.SetResourceReference(ForegroundProperty, "BlackBrush")
        End Sub

    End Class

End Namespace
