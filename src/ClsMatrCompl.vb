''' <summary>
''' 2×2 matrix of complex numbers; every element starts at 0.
''' </summary>
Public Class ClsMatrCompl
	Public Z11 As New ClsCompl
	Public Z12 As New ClsCompl
	Public Z21 As New ClsCompl
	Public Z22 As New ClsCompl
End Class
