''' <summary>
''' Plain holder of image metadata, with every field kept as a string.
''' </summary>
Public Class ImageInformation
  Property CameraManufacturer As String

  Property CameraModel As String

  Property Author As String

  Property Title As String

  Property DateTaken As String

  Property Keywords As String

End Class
