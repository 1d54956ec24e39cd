' Defines the dashboard widget view models: an abstract base that holds the stored widget record
' and a display name fixed by each subclass, plus one subclass per widget kind. Most subclasses
' add nothing beyond the name. The in/out chart and the category chart carry LiveCharts series,
' labels and a number formatter, and the gauge carries a formatter. The in/out chart keeps its
' date range in DBWidget's two date parameters rather than in its own fields, so the range follows
' DBWidget when the record is replaced.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports LiveCharts
Public MustInherit Class cls_dashboard_base
    Inherits model_base

    ''' <summary>
    ''' Starts as a fresh record, so subclasses reading DBWidget's parameters have an object before
    ''' one is assigned. The setter compares by reference and notifies only when a different
    ''' instance is assigned.
    ''' </summary>
    Private v_dbwidget As New widgets_v01
    Public Property DBWidget() As widgets_v01
        Get
            Return v_dbwidget
        End Get
        Set(value As widgets_v01)
            If v_dbwidget Is value Then Exit Property
            v_dbwidget = value
            NotifyPropertyChanged()
        End Set

    End Property


    Public MustOverride ReadOnly Property widget_bezeichnung() As String

End Class

Public Class cls_home_dummy
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Neues Widget hinzufügen"
        End Get
    End Property

End Class

Public Class cls_home_einaus
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Einnahmen zu Ausgaben"
        End Get
    End Property

    ''' <summary>
    ''' The series collection starts empty, and the labels fix two axis entries in order: Einnahmen,
    ''' then Ausgaben.
    ''' </summary>
    Public Property Chart_InOut_Series As New SeriesCollection
    Public Property Chart_InOut_Labels As New List(Of String) From {"Einnahmen", "Ausgaben"}
    ''' <summary>
    ''' Formats values with the standard "N" pattern, which adds group separators and two decimals
    ''' for the current culture. For example, 1234.5 becomes 1,234.50 under an English culture.
    ''' </summary>
    Public Property Chart_InOut_Formatter As Func(Of Double, String) = Function(value) value.ToString("N")


    ''' <summary>
    ''' Reads and writes DBWidget.para_date1 directly, so DBWidget must not be Nothing here. After a
    ''' change it notifies both this property and DBWidget, so bindings on either one refresh.
    ''' </summary>
    Public Property Chart_InOut_StartDate As Date
        Get
            Return DBWidget.para_date1
        End Get
        Set(ByVal Value As Date)
            If DBWidget.para_date1 = Value Then Exit Property
            DBWidget.para_date1 = Value

            NotifyPropertyChanged()
            NotifyPropertyChanged(NameOf(DBWidget))
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pattern as the start date, backed by DBWidget.para_date2.
    ''' </summary>
    Public Property Chart_InOut_EndDate As Date
        Get
            Return DBWidget.para_date2
        End Get
        Set(ByVal Value As Date)
            If DBWidget.para_date2 = Value Then Exit Property
            DBWidget.para_date2 = Value

            NotifyPropertyChanged()
            NotifyPropertyChanged(NameOf(DBWidget))
        End Set
    End Property
End Class

Public Class cls_home_grafic
    Inherits cls_dashboard_base
    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Grafische Kontenübersicht"
        End Get
    End Property

End Class

Public Class cls_home_messages
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Nachrichten"
        End Get
    End Property

End Class

Public Class cls_home_newdummy
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            ' Returns an empty name, whereas every other widget here fixes a label.
            Return String.Empty
        End Get
    End Property

End Class

Public Class cls_home_overview
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Kontenübersicht"
        End Get
    End Property

End Class

Public Class cls_home_targetgauge
    Inherits cls_dashboard_base
    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Spar/Ausgabenziel"
        End Get
    End Property
    Public Property Gauge_Formatter As Func(Of Double, String) = Function(value) value.ToString("N")
End Class

Public Class cls_home_cats
    Inherits cls_dashboard_base
    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Kategorien"
        End Get
    End Property

    Public Property Chart_Cats_Series As New SeriesCollection
    Public Property Chart_Cats_Labels As New List(Of String)
    Public Property Chart_Cats_Formatter As Func(Of Double, String) = Function(value) value.ToString("N")


    ''' <summary>
    ''' Overrides the base's per-column error lookup to return Nothing for every column.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Return Nothing
        End Get
    End Property

End Class
