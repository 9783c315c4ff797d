Public Class ValuePropertyDescriptor
	Inherits PropertyDescriptor



End Class
