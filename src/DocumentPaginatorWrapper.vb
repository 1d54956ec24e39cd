Imports System.Globalization

''' <summary>
''' Druckt die Seiten eines anderen DocumentPaginator mit Rand: der Inhalt wird um den Rand
''' eingerückt und jede Seite erhält unten rechts die Seitenzahl "Seite x von y".
''' </summary>
Public Class DocumentPaginatorWrapper
    Inherits DocumentPaginator

    Private ReadOnly v_paginator As DocumentPaginator
    Private v_pagesize As Size
    Private ReadOnly v_margin As Size

    ''' <summary>
    ''' v_margin gilt je Seite: Width links und rechts, Height oben und unten. Der innere
    ''' Paginator bekommt die Seitengröße ohne die Ränder.
    ''' </summary>
    Public Sub New(v_paginator As DocumentPaginator, v_pagesize As Size, v_margin As Size)
        Me.v_paginator = v_paginator
        Me.v_margin = v_margin
        PageSize = v_pagesize
        ' Erst mit allen Seiten steht die Gesamtzahl für "von y" fest.
        Me.v_paginator.ComputePageCount()
    End Sub

    Public Overrides Function GetPage(pageNumber As Integer) As DocumentPage
        Dim lv_page = v_paginator.GetPage(pageNumber)

        ' Inhalt um den Rand verschoben
        Dim lv_content As New ContainerVisual With {.Transform = New TranslateTransform(v_margin.Width, v_margin.Height)}
        lv_content.Children.Add(lv_page.Visual)

        ' Seitenzahl unten rechts im Rand
        Dim lv_pagenr As New DrawingVisual
        Using lv_dc = lv_pagenr.RenderOpen()
            Dim lv_text As New FormattedText(String.Format("Seite {0} von {1}", pageNumber + 1, v_paginator.PageCount),
                                             CultureInfo.CurrentCulture, FlowDirection.LeftToRight,
                                             New Typeface(SystemFonts.MessageFontFamily, FontStyles.Normal, FontWeights.Normal, FontStretches.Normal),
                                             10, Brushes.Black, VisualTreeHelper.GetDpi(lv_pagenr).PixelsPerDip)
            lv_dc.DrawText(lv_text, New Point(v_pagesize.Width - v_margin.Width - lv_text.Width,
                                              v_pagesize.Height - v_margin.Height + (v_margin.Height - lv_text.Height) / 2))
        End Using

        Dim lv_newpage As New ContainerVisual
        lv_newpage.Children.Add(lv_content)
        lv_newpage.Children.Add(lv_pagenr)

        Dim lv_bleedbox = lv_page.BleedBox
        lv_bleedbox.Offset(v_margin.Width, v_margin.Height)
        Dim lv_contentbox = lv_page.ContentBox
        lv_contentbox.Offset(v_margin.Width, v_margin.Height)

        Return New DocumentPage(lv_newpage, v_pagesize, lv_bleedbox, lv_contentbox)
    End Function

    Public Overrides ReadOnly Property IsPageCountValid As Boolean
        Get
            Return v_paginator.IsPageCountValid
        End Get
    End Property

    Public Overrides ReadOnly Property PageCount As Integer
        Get
            Return v_paginator.PageCount
        End Get
    End Property

    Public Overrides Property PageSize As Size
        Get
            Return v_pagesize
        End Get
        Set(value As Size)
            v_pagesize = value
            v_paginator.PageSize = New Size(Math.Max(0, value.Width - v_margin.Width * 2), Math.Max(0, value.Height - v_margin.Height * 2))
        End Set
    End Property

    Public Overrides ReadOnly Property Source As IDocumentPaginatorSource
        Get
            Return v_paginator.Source
        End Get
    End Property

End Class
