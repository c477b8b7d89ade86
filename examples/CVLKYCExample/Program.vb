' Usage: mono CVLKYCExample.exe request.xml poscode requestId
' Checks every holder PAN of the request through the service named in App.config.
Module Program
    Function Main(ByVal args As String()) As Integer
        Try
            Dim request As New Xml.XmlDocument
            request.Load(args(0))
            Dim response As Xml.XmlDocument = New CVLIntegration.clsCVLConnector().CVLPanStatusResponse(request, args(1), Integer.Parse(args(2)))
            Console.WriteLine(response.OuterXml)
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("Error: " & ex.Message)
            Return 1
        End Try
    End Function
End Module
