Imports System.ServiceModel
Imports System.Xml
Imports Xunit

Public Class ServiceFixture
    Implements IDisposable
    ''' <summary>
    ''' Start opens the host at the configured ServiceAddress, which must be listening before any
    ''' connector call.
    ''' </summary>
    Public ReadOnly Host As ServiceHost = CVLKYCService.PANInquiryService.Start()
    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Close()
    End Sub
End Class

Public Class CVLConnectorTests
    Implements IClassFixture(Of ServiceFixture)

    ''' <summary>
    ''' Parses a literal into a document, and is also reused to reparse XML that a call returns.
    ''' </summary>
    Private Shared Function Request(ByVal xml As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Return doc
    End Function

    <Fact>
    Public Sub BlankPosCodeIsRejected()
        Dim ex = Assert.Throws(Of ArgumentException)(Function() New clsCVLConnector().CVLPanStatusResponse(Request("<Request><PrimaryHolderPAN>ABCPK1234L</PrimaryHolderPAN></Request>"), " ", 1))
        Assert.Equal("Invalid PosCode", ex.Message)
    End Sub

    <Fact>
    Public Sub ResponseHoldsEachNonBlankHolderInFixedOrder()
        ' The request lists GUARDIANPAN first and gives JointHolder1PAN only whitespace, so the
        ' assertion expects the blank holder to be dropped and PrimaryHolderPAN to come first.
        Dim response = New clsCVLConnector().CVLPanStatusResponse(Request("<Request><GUARDIANPAN>BCDPM4321K</GUARDIANPAN><JointHolder1PAN> </JointHolder1PAN><PrimaryHolderPAN>ABCPK1234L</PrimaryHolderPAN></Request>"), clsCVLStaticParameters.poscode, 2)
        Dim root = response.DocumentElement
        Assert.Equal({"PrimaryHolderPAN", "GUARDIANPAN", "Status", "ErrorDesc"}, root.ChildNodes.Cast(Of XmlNode).Select(Function(n) n.Name))
        Assert.Equal("05", root.SelectSingleNode("PrimaryHolderPAN/PanStatusOutput/PANStatus").InnerText)
        Assert.Equal("KUMAR", root.SelectSingleNode("PrimaryHolderPAN/PanStatusOutput/Details/MidName").InnerText)
        Assert.Equal("NAIR", root.SelectSingleNode("GUARDIANPAN/PanStatusOutput/Details/LastName").InnerText)
        Assert.Equal("Success", root("Status").InnerText)
        Assert.Equal("", root("ErrorDesc").InnerText)
    End Sub

    <Fact>
    Public Sub StatusCallAcceptsThePasswordFromGetPassword()
        Dim connector As New clsCVLConnector()
        ' A fresh key on each run means the check covers the encryption round trip rather than a
        ' fixed ciphertext.
        Dim passKey = Guid.NewGuid().ToString()
        Dim password = connector.GetPassword(clsCVLStaticParameters.password, passKey, 3)
        Assert.NotEqual(clsCVLStaticParameters.password, password)
        Dim node = connector.GetPanStatus("AAAHR5678Q", clsCVLStaticParameters.userName, clsCVLStaticParameters.poscode, password, passKey, 3)
        ' The returned node is the GetPanStatusResult element, so its inner XML parses with
        ' PanStatusOutput as the root.
        Dim output = Request(node.InnerXml).DocumentElement
        Assert.Equal("PanStatusOutput", output.Name)
        Assert.Equal("02", output("PANStatus").InnerText)
        Assert.Equal("RAMESH", output.SelectSingleNode("Details/FirstName").InnerText)
    End Sub

    <Fact>
    Public Sub RefusedCallReachesCallerAndIsLogged()
        Dim response As XmlDocument = Nothing
        ' WRONGCODE differs from the stub's CVLPosCode, so the service faults, and ThrowsAny also
        ' accepts subtypes of FaultException. The distinct ID 4004 lets the log check find this
        ' call's line.
        Assert.ThrowsAny(Of FaultException)(Sub() response = New clsCVLConnector().CVLPanStatusResponse(Request("<Request><PrimaryHolderPAN>ABCPK1234L</PrimaryHolderPAN></Request>"), "WRONGCODE", 4004))
        Assert.Null(response)
        Dim log = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CVLIntegration.log"))
        Assert.Contains("Error : Get Pan Status Service Call Request ID:4004 - Details", log)
    End Sub
End Class
