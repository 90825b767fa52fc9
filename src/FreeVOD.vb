''' <summary>
''' Holds the VOD data that API reads from its vodcategories, vodsubcategories, vods and
''' vodbandwidths answers, each kind with its own List collection. Json.NET fills these through
''' their public setters, matching JSON fields by property name. Only clsFreeVODCollection adds a
''' lookup, and it returns the first video with that VODID or Nothing.
''' </summary>
Public Class clsCategory
    Public Property ID As Integer
    Public Property Categoryname As String
End Class

Public Class clsCategoryCollection
    Inherits List(Of clsCategory)
End Class

Public Class clsSubCategory
    Public Property ID As Integer
    Public Property Categoryname As String
End Class

Public Class clsSubCategoryCollection
    Inherits List(Of clsSubCategory)
End Class

Public Class clsFreeVOD
    Public Property VODID As Integer
    Public Property Title1 As String
    Public Property Author As String
    Public Property Year As String
    Public Property Country As String
    Public Property Language As String
End Class

Public Class clsFreeVODCollection
    Inherits List(Of clsFreeVOD)

    Public Function FindVODbyid(ByVal id As Integer) As clsFreeVOD
        Return Me.Find(Function(v) v.VODID = id)
    End Function
End Class

Public Class clsFreeVODBandwith
    Public Property BanID As Integer
    Public Property BandwithName As String
End Class

Public Class clsFreeVODBandwithCollection
    Inherits List(Of clsFreeVODBandwith)
End Class
