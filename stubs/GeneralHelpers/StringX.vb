' Stand-in for GeneralHelpers.GeneralX.StringX (GeneralHelpers library): splitting by a string separator,
' which String.Split(String, StringSplitOptions) does not offer on .NET Framework 4.8.

Namespace Global.GeneralHelpers.GeneralX

    Public NotInheritable Class StringX

        Private Sub New()
        End Sub

        ''' <summary>Splits value at every occurrence of separator. Nothing or "" gives an empty array;
        ''' an empty separator leaves value whole.</summary>
        Public Shared Function Split(value As String, separator As String, options As StringSplitOptions) As String()
            If String.IsNullOrEmpty(value) Then Return New String() {}
            If String.IsNullOrEmpty(separator) Then Return New String() {value}
            Return value.Split(New String() {separator}, options)
        End Function

    End Class

End Namespace
