' PENDING: placeholder so that the converters and views compile while the start issue writes the real
' ViewModelLocator (the "Locator" resource of Application.xaml). This file goes away with it.
Namespace HHHB3.ViewModel
    Public Class ViewModelLocator
        Public ReadOnly Property MainModel As MainViewModel
            Get
                Throw New NotImplementedException("PENDING")
            End Get
        End Property
    End Class
End Namespace
