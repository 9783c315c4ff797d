Public Class LayoutContainerSummaryArea



End Class
