Public Class cls_imageset
    Public Property Key As String
    Public Property name As String
    Public Property description As String
    Public Property imageset As Uri
    Public Property example_image As Byte()
End Class
