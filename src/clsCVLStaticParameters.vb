' Shared compile-time constants: two KYC status codes, the registry login name, password and
' partner code, and three fixed integer amounts.
Public Class clsCVLStaticParameters
    Public Const enumCVLKYCSatus_Existing As String = "CRAEXI"
    Public Const enumCVLKYCSatus_New As String = "CRANEW"
    Public Const userName As String = "YOUR_CVL_USERNAME"
    Public Const password As String = "YOUR_CVL_PASSWORD"
    Public Const poscode As String = "YOUR_CVL_POSCODE"
    Public Const Panelty_Amt As Integer = 250
    Public Const Normal_Sipamt As Integer = 1000
    Public Const Normal_Lumpsumamt As Integer = 5000
End Class
