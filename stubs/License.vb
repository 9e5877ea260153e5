' Licence stand-in for the licensing component: it always refuses. No key, trial, date or setting
' passes it, and neither check ever returns the state that a licensed product would get.
Namespace FENROTOR_World
	Public Class LicenseOptions
		Public Property AppPath As String
		Public Property iCode As String
		Public Property ProductName As String
		Public Property ProductVersion As Version
		Public Property AcadAppCOM As Object
		Public Property SpecialKey As String
		Public Property TrialMode As License.TrialMode
	End Class

	Public Class License
		Public Enum TrialMode
			Disabled
			Enabled
		End Enum

		Private Const Refused As String = "Refused"

		Public Shared Function NewLicense(options As LicenseOptions, key As String) As License
			Return New License
		End Function

		Public Function CheckLicenseOrTrial(showDialog As Boolean, days As Integer, silent As Boolean) As String
			Return Refused
		End Function

		Public Function EnterActivationKey(key As String, days As Integer) As String
			Console.WriteLine("Activation refused: this licence stand-in activates nothing.")
			Return Refused
		End Function
	End Class
End Namespace
