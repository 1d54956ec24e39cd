''' <summary>
''' Serves as the abstract base for closable menu panels: each subclass supplies its title, and the
''' constructor wires cmdClose to Close, with CanClose as the command's can-execute check. IsClosed
''' starts True, and Close, which subclasses may override, sets it True again. The IsClosed and
''' CanClose setters raise a change notification only when the value actually differs.
''' </summary>
Public MustInherit Class avalon_menuitem_base
  Inherits model_base

#Region "Properties"
  ''' <summary>
  ''' Title of the panel, given by each kind of panel.
  ''' </summary>
  Public MustOverride ReadOnly Property bezeichnung As String

  Public Property cmdClose As GalaSoft.MvvmLight.CommandWpf.RelayCommand

  Private _isclosed As Boolean = True
  Public Property IsClosed() As Boolean
    Get
      Return _isclosed
    End Get
    Set(ByVal value As Boolean)
      If _isclosed <> value Then
        _isclosed = value
        Me.NotifyPropertyChanged("IsClosed")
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
        Me.NotifyPropertyChanged("CanClose")
      End If
    End Set
  End Property
#End Region


#Region " Construktor "

  Protected Sub New()
    Me.cmdClose = New GalaSoft.MvvmLight.CommandWpf.RelayCommand(AddressOf Me.Close, Function() Me.CanClose, False)
  End Sub

#End Region


#Region " General commands "


  Public Overridable Sub Close()
    Me.IsClosed = True
    NotifyPropertyChanged("IsClosed")
  End Sub

#End Region

End Class
