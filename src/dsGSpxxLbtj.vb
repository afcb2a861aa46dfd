''' <summary>
''' Plain data set filled by GetRemoteSplbTj and GetRemoteSpxxSplb with view tables.
''' </summary>
Public Class dsGSpxxLbtj
    Inherits DataSet
End Class
