''' <summary>
''' Keeps track of the script's objects. SkateIV only declares a field of this type (OH) and uses
''' none of it, so the class holds nothing yet.
''' </summary>
Public Class ObjectsHandler
End Class
