''' <summary>
''' Plain data set that GetGSpxxClickBySplb fills with a VW_GSPXX_CLICK table.
''' </summary>
Public Class dsGSpxxClick
    Inherits DataSet
End Class
