' Bindable item that describes a folder by display name, picture and path, and raises
' PropertyChanged as values are set. Name and path start as empty strings, so under VB string
' comparison, assigning Nothing to either of them does nothing.
Imports System.Runtime.CompilerServices
Imports System.ComponentModel

Public Class cls_specialfolderitem
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(<CallerMemberName()> Optional ByVal propertyName As String = Nothing)
        ' Taking a local copy keeps the check and the invocation on the same handler list if a
        ' subscriber detaches meanwhile.
        Dim handler As PropertyChangedEventHandler = PropertyChangedEvent
        If handler IsNot Nothing Then
            handler(Me, New PropertyChangedEventArgs(propertyName))
        End If

    End Sub
    Private v_name As String = ""
    Private v_picture As Windows.Media.Imaging.BitmapImage
    Private v_path As String = ""

    Public Property FolderName As String
        Get
            Return v_name
        End Get
        Set(value As String)
            If v_name <> value Then
                v_name = value
                NotifyPropertyChanged("FolderName")
            End If

        End Set
    End Property
    Public Property FolderPicture As Windows.Media.Imaging.BitmapImage
        Get
            Return v_picture
        End Get
        Set(value As Windows.Media.Imaging.BitmapImage)

            ' Unlike the string properties, the picture is always stored and announced, even when
            ' the same BitmapImage is assigned again.
            v_picture = value
            NotifyPropertyChanged("FolderPicture")
        End Set
    End Property
    Public Property FolderPath As String
        Get
            Return v_path
        End Get
        Set(value As String)
            If v_path <> value Then
                v_path = value
                NotifyPropertyChanged("FolderPath")
            End If
        End Set
    End Property

    Sub New()

    End Sub

    ''' <summary>
    ''' Assigns through the setters. The picture always raises a change, but each string raises one
    ''' only when it differs from its empty default.
    ''' </summary>
    Sub New(ByVal fol_name As String, ByVal fol_pic As Windows.Media.Imaging.BitmapImage, ByVal fol_path As String)
        FolderName = fol_name
        FolderPath = fol_path
        FolderPicture = fol_pic
    End Sub
End Class
