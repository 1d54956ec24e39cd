' Stand-in for LiveCharts.LegendLocation (LiveCharts 0.9): where a chart puts its legend.

Namespace Global.LiveCharts

    Public Enum LegendLocation
        None
        Top
        Bottom
        Left
        Right
    End Enum

End Namespace
