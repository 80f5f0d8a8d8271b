''' <summary>
''' Holds the name, extension, description and icon that one association registers.
''' </summary>
Public Class FileType
    Public Property Name As String
    Public Property Extension As String
    Public Property Description As String
    Public Property Icon As String
End Class
