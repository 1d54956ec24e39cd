Imports CommonServiceLocator
Imports GalaSoft.MvvmLight.Ioc

Namespace HHHB3.ViewModel

    ''' <summary>
    ''' Hands out the program's one MainViewModel (MVVM Light). It is declared in Application.xaml
    ''' under the key "Locator"; MainWindow takes MainModel as its DataContext. Other code fetches the
    ''' same instance from SimpleIoc.Default.
    ''' </summary>
    Public Class ViewModelLocator

        ''' <summary>
        ''' Runs once, before the first locator is used. The view model itself is created on the first
        ''' request, i.e. when MainWindow binds to MainModel.
        ''' </summary>
        Shared Sub New()
            ServiceLocator.SetLocatorProvider(Function() SimpleIoc.Default)
            SimpleIoc.Default.Register(Of MainViewModel)()
        End Sub

        Public ReadOnly Property MainModel As MainViewModel
            Get
                Return ServiceLocator.Current.GetInstance(Of MainViewModel)()
            End Get
        End Property

        ''' <summary>
        ''' Called on application exit: a view model that was created leaves the messenger.
        ''' </summary>
        Public Shared Sub Cleanup()
            If SimpleIoc.Default.ContainsCreated(Of MainViewModel)() Then
                SimpleIoc.Default.GetInstance(Of MainViewModel)().Cleanup()
            End If
        End Sub

    End Class

End Namespace
