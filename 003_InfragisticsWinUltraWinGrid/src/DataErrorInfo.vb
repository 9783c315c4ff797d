Public Class DataErrorInfo



End Class
