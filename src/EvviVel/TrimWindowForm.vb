Namespace EvviVel
	Public Class TrimWindowForm
		Inherits Form
	End Class
End Namespace
