' Stand-in for the CVL KYC PANInquiry SOAP service, which can't be had here. It hosts the
' library's own PANInquirySoap contract on a localhost address from App.config (ServiceAddress),
' encrypts passwords with AES keyed from the pass key, checks the partner credentials from
' App.config and answers each PAN from PANs.xml beside the program.
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.Xml
Imports CVLIntegration.CVLKYCCheck

' Under Mono the refusal's reason reaches the client only with exception details on.
<ServiceBehavior(IncludeExceptionDetailInFaults:=True)>
Public Class PANInquiryService
    Implements PANInquirySoap

    Public Shared Function Start() As ServiceHost
        Dim host As New ServiceHost(GetType(PANInquiryService))
        host.AddServiceEndpoint(GetType(PANInquirySoap), New BasicHttpBinding(), ConfigurationManager.AppSettings("ServiceAddress"))
        host.Open()
        Return host
    End Function

    Shared Sub Main()
        Using host As ServiceHost = Start()
            Console.WriteLine("PANInquiry stand-in listening on " & ConfigurationManager.AppSettings("ServiceAddress") & " - press Enter to stop")
            Console.ReadLine()
        End Using
    End Sub

    Private Shared Function Cipher(ByVal PassKey As String) As Aes
        Dim keyBytes As Byte() = Text.Encoding.UTF8.GetBytes(PassKey)
        Dim aes As Aes = Aes.Create()
        aes.Key = SHA256.Create().ComputeHash(keyBytes)
        aes.IV = MD5.Create().ComputeHash(keyBytes)
        Return aes
    End Function

    Public Function GetPassword(ByVal Password As String, ByVal PassKey As String) As String Implements PANInquirySoap.GetPassword
        Dim plain As Byte() = Text.Encoding.UTF8.GetBytes(Password)
        Return Convert.ToBase64String(Cipher(PassKey).CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length))
    End Function

    Public Function GetPanStatus(ByVal PAN As String, ByVal Username As String, ByVal PosCode As String, ByVal Password As String, ByVal PassKey As String) As XmlNode Implements PANInquirySoap.GetPanStatus
        Dim plain As String = Nothing
        Try
            Dim sealed As Byte() = Convert.FromBase64String(Password)
            plain = Text.Encoding.UTF8.GetString(Cipher(PassKey).CreateDecryptor().TransformFinalBlock(sealed, 0, sealed.Length))
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is CryptographicException
        End Try
        Dim settings = ConfigurationManager.AppSettings
        If plain <> settings("CVLPassword") OrElse Username <> settings("CVLUserName") OrElse PosCode <> settings("CVLPosCode") Then
            Throw New FaultException("Invalid Username, Password or PosCode")
        End If

        Dim data As New XmlDocument
        data.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PANs.xml"))
        Dim found As XmlElement = data.DocumentElement.ChildNodes.OfType(Of XmlElement)().FirstOrDefault(Function(entry) entry.GetAttribute("No") = PAN)
        ' The client's XmlNode is the result element, so PanStatusOutput goes one level inside it.
        Dim reply As New XmlDocument
        Dim output As XmlElement = reply.AppendChild(reply.CreateElement("GetPanStatusResult")).AppendChild(reply.CreateElement("PanStatusOutput"))
        output.AppendChild(reply.CreateElement("OutputStatus")).InnerText = If(found Is Nothing, "N", "Y")
        If found Is Nothing Then
            output.AppendChild(reply.CreateElement("Error")).InnerText = "PAN not found"
            Return reply.DocumentElement
        End If
        output.AppendChild(reply.CreateElement("PANStatus")).InnerText = found.GetAttribute("PANStatus")
        Dim details As XmlNode = output.AppendChild(reply.CreateElement("Details"))
        For Each name As String In {"FirstName", "MidName", "LastName"}
            details.AppendChild(reply.CreateElement(name)).InnerText = found.GetAttribute(name)
        Next
        Return reply.DocumentElement
    End Function
End Class
