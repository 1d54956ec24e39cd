''' <summary>
''' Holds the splash screen's bindable state: a status text plus a progress maximum and current
''' value, each raising a model_base change notification. The text notifies only when it actually
''' changes, while both progress values notify on every assignment, even when the new value equals
''' the old one.
''' </summary>
Public Class MainModel_Splash
    Inherits model_base
    Public Sub New()

    End Sub

    Private _Text As String = "HHHB3 wird gestartet..."
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            If (Not _Text.Equals(Value)) Then
                _Text = Value
                NotifyPropertyChanged("Text")
            End If
        End Set
    End Property
    Private _prgmax As Integer = 10
    Public Property Prg_Max() As Integer
        Get
            Return _prgmax
        End Get
        Set(ByVal Value As Integer)
            _prgmax = Value
            NotifyPropertyChanged("Prg_Max")
        End Set
    End Property
    Private _prgnow As Integer = 0
    Public Property Prg_Now() As Integer
        Get
            Return _prgnow
        End Get
        Set(ByVal Value As Integer)
            _prgnow = Value
            NotifyPropertyChanged("Prg_Now")
        End Set
    End Property
End Class
