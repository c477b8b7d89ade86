Option Strict On
Option Explicit On


Namespace CVLKYCCheck

    '''<summary>
    '''PANInquiry provides the means to query satus of PAN as obtained from the CVL KYC database.
    '''The application authenticates partners using Username, Passkey and poscode. All data to and from the CVL KYC system is encrypted.
    '''    </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="CVLKYCCheck.PANInquirySoap")>  _
    Public Interface PANInquirySoap
        
        '''<summary>
        '''<para> This Service Provides the means to query for the Status of a PAN. </para><para> This service is exposed by CVL KYC Registration Agency.  This service is exposed to CVL KYC Developer Partners for execution at the Partners Location. </para>
        '''</summary>
        '''<param name="PAN"> PAN Number (Mandatory/Out Length:10). </param>
        '''<param name="PosCode"> This is CVL KYC Developer Partners Code provided by CVL KYC. (Mandatory/Out Length:10). </param>
        '''<param name="Username"> This is ID for the user provided by the Partners Super Admin. (Mandatory/Out Length:20). </param>
        '''<param name="Password"> Password of the user (Mandatory/Out Length:15). </param>
        '''<param name="PassKey"> Pass Key of the Partner used for Encryption/Decryption of the Data (Mandatory/Out Length:32). </param>
        '''<returns>
        '''<para> The below response elements based on the Scheme Details. </para><para> &lt;?xml version="1.0"?&gt;</para><para> &lt;PanStatusOutput&gt;</para><para> &lt;OutputStatus&gt;N&lt;/OutputStatus&gt;</para><para> &lt;PANStatus&gt;05&lt;/PANStatus&gt;</para><para> &lt;Details&gt;</para><para> &lt;FirstName&gt;FIRSTNAME&lt;/FirstName&gt;</para><para> &lt;MidName/&gt;</para><para> &lt;LastName&gt;LASTNAME&lt;/LastName&gt;</para><para> &lt;/Details&gt;</para><para> &lt;/PanStatusOutput&gt;</para>
        '''</returns>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CVLKYCCheck/GetPanStatus", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Function GetPanStatus(ByVal PAN As String, ByVal Username As String, ByVal PosCode As String, ByVal Password As String, ByVal PassKey As String) As System.Xml.XmlNode
        
        '''<summary>
        '''Returns the password of the user encrypted with the Pass Key of the Partner.
        '''</summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CVLKYCCheck/GetPassword", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute()>  _
        Function GetPassword(ByVal Password As String, ByVal PassKey As String) As String
        
    End Interface
    
    '''<summary>
    '''PANInquiry provides the means to query satus of PAN as obtained from the CVL KYC database.
    '''The application authenticates partners using Username, Passkey and poscode. All data to and from the CVL KYC system is encrypted.
    '''    </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface PANInquirySoapChannel
        Inherits CVLIntegration.CVLKYCCheck.PANInquirySoap, System.ServiceModel.IClientChannel
    End Interface
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class PANInquirySoapClient
        Inherits System.ServiceModel.ClientBase(Of CVLIntegration.CVLKYCCheck.PANInquirySoap)
        Implements CVLIntegration.CVLKYCCheck.PANInquirySoap
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Function GetPanStatus(ByVal PAN As String, ByVal Username As String, ByVal PosCode As String, ByVal Password As String, ByVal PassKey As String) As System.Xml.XmlNode Implements CVLIntegration.CVLKYCCheck.PANInquirySoap.GetPanStatus
            Return MyBase.Channel.GetPanStatus(PAN, Username, PosCode, Password, PassKey)
        End Function
        
        Public Function GetPassword(ByVal Password As String, ByVal PassKey As String) As String Implements CVLIntegration.CVLKYCCheck.PANInquirySoap.GetPassword
            Return MyBase.Channel.GetPassword(Password, PassKey)
        End Function
    End Class
End Namespace
