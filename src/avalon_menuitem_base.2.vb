''' <summary>
''' Base for closable menu items: cmdClose runs Close, and its can-execute check reads CanClose.
''' IsClosed and CanClose raise PropertyChanged only when their value changes, and IsClosed starts
''' True.
''' </summary>
Public MustInherit Class avalon_menuitem_base : Inherits model_base


    Property cmdClose As New GalaSoft.MvvmLight.CommandWpf.RelayCommand(AddressOf Close, AddressOf CanCloserc, False)

    Private _isclosed As Boolean = True
    Public Property IsClosed() As Boolean
        Get
            Return _isclosed
        End Get
        Set(ByVal value As Boolean)
            If _isclosed <> value Then
                _isclosed = value
                NotifyPropertyChanged("IsClosed")
            End If
        End Set
    End Property

    Private _CanClose As Boolean = True
    Public Property CanClose() As Boolean
        Get
            Return _CanClose
        End Get
        Set(ByVal value As Boolean)
            If _CanClose <> value Then
                _CanClose = value
                NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property

    Private Function CanCloserc() As Boolean
        Return CanClose
    End Function

    Public Overridable Sub Close()
        IsClosed = True
        ' Raised again explicitly, so listeners are told even when IsClosed was already True and
        ' the setter stayed silent; an override that skips the base call loses both steps.
        NotifyPropertyChanged("IsClosed")
    End Sub

End Class
