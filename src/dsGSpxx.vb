''' <summary>
''' Plain data set that the product queries fill with an SPXX table.
''' </summary>
Public Class dsGSpxx
    Inherits DataSet
End Class
