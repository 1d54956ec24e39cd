Imports System.ComponentModel.DataAnnotations

''' <summary>
''' A named reporting period made of change-notifying fields only.
''' </summary>
Public Class cls_timeframe
  Inherits model_base

#Region " Properties "
  ''' <summary>
  ''' The value is stored before NotifyPropertyChanged, inherited through model_base, is called, so
  ''' it runs only on a real change and after the field is updated; assigning the current value does
  ''' nothing.
  ''' </summary>
  Public Property Id As Integer
    Get
      Return Me.v_id
    End Get
    Set(value As Integer)
      If Me.v_id <> value Then
        Me.v_id = value
        ' The compiler does not check this name string, so it has to be changed by hand if the
        ' property is renamed.
        Me.NotifyPropertyChanged("Id")
      End If
    End Set
  End Property
  Private v_id As Integer

  Public Property bezeichnung As String
    Get
      Return Me.v_bezeichnung
    End Get
    Set(value As String)
      ' VB's string <> treats Nothing and "" as equal, so switching between them neither stores
      ' the new value nor notifies.
      If Me.v_bezeichnung <> value Then
        Me.v_bezeichnung = value
        Me.NotifyPropertyChanged("bezeichnung")
      End If
    End Set
  End Property
  Private v_bezeichnung As String

  Public Property scope As String
    Get
      Return Me.v_scope
    End Get
    Set(value As String)
      ' This uses the same string comparison as bezeichnung, so Nothing and "" also count as equal
      ' here.
      If Me.v_scope <> value Then
        Me.v_scope = value
        Me.NotifyPropertyChanged("scope")
      End If
    End Set
  End Property
  Private v_scope As String

  Public Property count As Integer
    Get
      Return Me.v_count
    End Get
    Set(value As Integer)
      ' For example, if count is 3, setting 3 does nothing, while setting 4 stores 4 and then
      ' notifies "count".
      If Me.v_count <> value Then
        Me.v_count = value
        Me.NotifyPropertyChanged("count")
      End If
    End Set
  End Property
  Private v_count As Integer

  Public Property userdef_count As Boolean
    Get
      Return Me.v_userdef_count
    End Get
    Set(value As Boolean)
      If Me.v_userdef_count <> value Then
        Me.v_userdef_count = value
        Me.NotifyPropertyChanged("userdef_count")
      End If
    End Set
  End Property
  ''' <summary>
  ''' This starts at False, so setting it to False before any other change raises no notification.
  ''' </summary>
  Private v_userdef_count As Boolean = False

#End Region


End Class
