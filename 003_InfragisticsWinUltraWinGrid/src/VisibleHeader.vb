Public Class VisibleHeader



End Class
