''' <summary>
''' Declares an area information type that has no members or behavior.
''' </summary>
Public Class AreaInfo

End Class
