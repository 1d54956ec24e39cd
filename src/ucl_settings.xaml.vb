''' <summary>
''' Declares a class with no members, so it adds no state or logic.
''' </summary>
Public Class ucl_settings


End Class
