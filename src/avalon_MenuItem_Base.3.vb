' Holds the closed and closable state of a menu item so a view can bind to it: cmdClose runs Close
' only while CanClose is true, and Close sets IsClosed, whose setter raises a change notification.
' Both flags start as true.
Imports System.Data.Entity
Imports GalaSoft.MvvmLight.CommandWpf

Public MustInherit Class avalon_menuitem_base
    Inherits model_base
#Region "define members"
#Region "commands"
    ''' <summary>
    ''' The CanClose lambda is read each time the command is asked whether it can execute, so
    ''' toggling CanClose enables or disables the command.
    ''' </summary>
    Public Property cmdClose As New RelayCommand(AddressOf Close, Function() CanClose)
#End Region

#Region "local members for Properties"
    Private _isclosed As Boolean = True
    Private _CanClose As Boolean = True
#End Region
#End Region


#Region "define properties"
    ''' <summary>
    ''' MenuItem is Closed
    ''' </summary>
    Public Property IsClosed As Boolean
        Set(value As Boolean)
            ' An equal value returns early, so no notification fires on a redundant set.
            If _isclosed = value Then Exit Property
            _isclosed = value
            NotifyPropertyChanged("IsClosed")
        End Set
        Get
            Return _isclosed
        End Get
    End Property


    ''' <summary>
    ''' MenuItem could be closed
    ''' </summary>
    Public Property CanClose As Boolean
        Set(value As Boolean)
            If _CanClose = value Then Exit Property
            _CanClose = value
            NotifyPropertyChanged("CanClose")

        End Set
        Get
            Return _CanClose
        End Get
    End Property
#End Region


#Region "Commands-Execute"
    Public Sub Close()
        Debug.Print("Close execute")
        IsClosed = True

        NotifyPropertyChanged("IsClosed")
        Debug.Print("Close executed")

    End Sub

#End Region

End Class
