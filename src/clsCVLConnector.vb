' Looks up the KYC registry status of every tax ID found in an incoming request and gathers the
' replies into one XML document. The constructor builds a single WCF client from configuration,
' and every remote call on the instance reuses it. CVLPanStatusResponse first gets the encrypted
' password through GetPassword, because each status call must send it. It then calls GetPanStatus
' once for each non-blank tag out of six and copies each reply under an element with the same
' name. Both wrapper methods log begin, end and error lines keyed by the request ID and rethrow,
' so one failed call aborts the whole response.
Imports System.Xml
Public Class clsCVLConnector

    ''' <summary>
    ''' The GetPassword call and every status call for this connector instance share this client.
    ''' </summary>
    Dim cvlcheck As CVLKYCCheck.PANInquirySoapClient
    Public Sub New()
        ' The app setting names a WCF endpoint configuration; if the key is missing, ToString
        ' throws and the connector cannot be built.
        cvlcheck = New CVLKYCCheck.PANInquirySoapClient(System.Configuration.ConfigurationSettings.AppSettings("CVLEndPoint").ToString())
    End Sub
    ''' <summary>
    ''' Returns a CVLKYCResponse root holding holder elements in fixed order (primary, joint 1 to 3,
    ''' HUF, guardian), then Status and ErrorDesc. For example, a request with PrimaryHolderPAN
    ''' filled and JointHolder1PAN blank makes two remote calls (password, then one status) and
    ''' yields PrimaryHolderPAN, Status, ErrorDesc.
    ''' </summary>
    Public Function CVLPanStatusResponse(ByVal xmlDocIntegraRequest As XmlDocument, ByVal poscode As String, ByVal iRequest_Id As Integer) As XmlDocument
        Dim _xmlDoc As New XmlDocument
        ' The root is filled here but attached to the document only at the end, so no partly built
        ' document is ever returned.
        Dim _xmlDocElem As XmlElement = _xmlDoc.CreateElement("CVLKYCResponse")

        Try
            Dim mGuardianpan As XmlNode
            Dim mHufPAN As XmlNode
            Dim mJointHolder1PAN As XmlNode
            Dim mJointHolder2PAN As XmlNode
            Dim mJointHolder3PAN As XmlNode
            Dim mPrimaryHolderPAN As XmlNode
            Dim mPassKey As String
            mPassKey = System.Configuration.ConfigurationSettings.AppSettings("CVLPassKey").ToString()
            ' A blank configured pass key is replaced by a new GUID string for this call only.
            ' GetPassword and every GetPanStatus below must get this same value, since the
            ' password is encrypted with it.
            If mPassKey.Trim.ToString() = String.Empty Then

                mPassKey = Guid.NewGuid.ToString
            End If
            Dim mPassword As String = String.Empty
            Dim mUserName As String = clsCVLStaticParameters.userName
            Dim mPan As String
            Dim mJointHolder1 As String
            Dim mJointHolder2 As String
            Dim mJointHolder3 As String
            Dim mHUF As String
            Dim mGuardian As String

            If mUserName.Trim.ToString() = String.Empty AndAlso mPassword.Trim.ToString() = String.Empty Then
                Throw New ArgumentException("Invalid Username or password for CVL KYC Check")
            End If
            ' A Nothing poscode throws NullReferenceException here rather than the
            ' ArgumentException.
            If poscode.Trim.ToString() = String.Empty Then
                Throw New ArgumentException("Invalid PosCode")
            End If

            If mPassKey.Trim.ToString() = String.Empty Then
                Throw New ArgumentException("Invalid Passkey")
            End If
            ' This must come before any status lookup, because each lookup sends the value
            ' returned here as its password.
            mPassword = GetPassword(clsCVLStaticParameters.password, mPassKey, iRequest_Id)

            ' Only the first element with this tag anywhere in the request counts. A missing or
            ' whitespace-only value makes no remote call and adds no element.
            If xmlDocIntegraRequest.GetElementsByTagName("PrimaryHolderPAN").Count > 0 Then
                mPan = xmlDocIntegraRequest.GetElementsByTagName("PrimaryHolderPAN").Item(0).InnerText.ToString()
                If mPan.Trim.ToString <> String.Empty Then
                    mPrimaryHolderPAN = GetPanStatus(mPan, mUserName, poscode, mPassword, mPassKey, iRequest_Id)
                    Dim _xmlDocElemPrimaryHolderPAN As XmlElement = _xmlDoc.CreateElement("PrimaryHolderPAN")
                    ' Copies the reply's inner markup as a string, which works across documents. A
                    ' Nothing reply would throw here and abort the whole response.
                    _xmlDocElemPrimaryHolderPAN.InnerXml = mPrimaryHolderPAN.InnerXml.ToString()
                    _xmlDocElem.AppendChild(_xmlDocElemPrimaryHolderPAN)
                End If
            End If
            ' The joint holders follow the same pattern. Lookups run one after another, so a
            ' failure on a later holder discards replies already received.
            If xmlDocIntegraRequest.GetElementsByTagName("JointHolder1PAN").Count > 0 Then
                mJointHolder1 = xmlDocIntegraRequest.GetElementsByTagName("JointHolder1PAN").Item(0).InnerText.ToString()
                If mJointHolder1.Trim.ToString <> String.Empty Then
                    mJointHolder1PAN = GetPanStatus(mJointHolder1, mUserName, poscode, mPassword, mPassKey, iRequest_Id)
                    Dim _xmlDocElemJointHolder1PAN As XmlElement = _xmlDoc.CreateElement("JointHolder1PAN")
                    _xmlDocElemJointHolder1PAN.InnerXml = mJointHolder1PAN.InnerXml.ToString()
                    _xmlDocElem.AppendChild(_xmlDocElemJointHolder1PAN)

                End If
            End If
            If xmlDocIntegraRequest.GetElementsByTagName("JointHolder2PAN").Count > 0 Then
                mJointHolder2 = xmlDocIntegraRequest.GetElementsByTagName("JointHolder2PAN").Item(0).InnerText.ToString()
                If mJointHolder2.Trim.ToString <> String.Empty Then
                    mJointHolder2PAN = GetPanStatus(mJointHolder2, mUserName, poscode, mPassword, mPassKey, iRequest_Id)
                    Dim _xmlDocElemJointHolder2PAN As XmlElement = _xmlDoc.CreateElement("JointHolder2PAN")
                    _xmlDocElemJointHolder2PAN.InnerXml = mJointHolder2PAN.InnerXml.ToString()
                    _xmlDocElem.AppendChild(_xmlDocElemJointHolder2PAN)

                End If
            End If
            If xmlDocIntegraRequest.GetElementsByTagName("JointHolder3PAN").Count > 0 Then
                mJointHolder3 = xmlDocIntegraRequest.GetElementsByTagName("JointHolder3PAN").Item(0).InnerText.ToString()
                If mJointHolder3.Trim.ToString <> String.Empty Then
                    mJointHolder3PAN = GetPanStatus(mJointHolder3, mUserName, poscode, mPassword, mPassKey, iRequest_Id)
                    Dim _xmlDocElemJointHolder3PAN As XmlElement = _xmlDoc.CreateElement("JointHolder3PAN")
                    _xmlDocElemJointHolder3PAN.InnerXml = mJointHolder3PAN.InnerXml.ToString()
                    _xmlDocElem.AppendChild(_xmlDocElemJointHolder3PAN)
                End If
            End If
            ' GetElementsByTagName is case-sensitive, so the request must use exactly HUFPAN (and
            ' GUARDIANPAN below).
            If xmlDocIntegraRequest.GetElementsByTagName("HUFPAN").Count > 0 Then

                mHUF = xmlDocIntegraRequest.GetElementsByTagName("HUFPAN").Item(0).InnerText.ToString()
                If mHUF.Trim.ToString <> String.Empty Then
                    mHufPAN = GetPanStatus(mHUF, mUserName, poscode, mPassword, mPassKey, iRequest_Id)

                    Dim _xmlDocElemHUFPAN As XmlElement = _xmlDoc.CreateElement("HUFPAN")
                    _xmlDocElemHUFPAN.InnerXml = mHufPAN.InnerXml.ToString()
                    _xmlDocElem.AppendChild(_xmlDocElemHUFPAN)

                End If
            End If

            If xmlDocIntegraRequest.GetElementsByTagName("GUARDIANPAN").Count > 0 Then
                mGuardian = xmlDocIntegraRequest.GetElementsByTagName("GUARDIANPAN").Item(0).InnerText.ToString()
                If mGuardian.Trim.ToString <> String.Empty Then
                    mGuardianpan = GetPanStatus(mGuardian, mUserName, poscode, mPassword, mPassKey, iRequest_Id)
                    Dim _xmlDocElemGuardianpan As XmlElement = _xmlDoc.CreateElement("GUARDIANPAN")
                    _xmlDocElemGuardianpan.InnerXml = mGuardianpan.InnerXml.ToString()
                    _xmlDocElem.AppendChild(_xmlDocElemGuardianpan)
                End If

            End If
            ' This is reached only when every call succeeded, so Status is always Success.
            ' Failures reach the caller as exceptions, not as a Status value.
            Dim Status As XmlElement = _xmlDoc.CreateElement("Status")
            Status.InnerText = "Success"
            _xmlDocElem.AppendChild(Status)
            Dim ErrorDesc As XmlElement = _xmlDoc.CreateElement("ErrorDesc")
            ErrorDesc.InnerText = ""
            _xmlDocElem.AppendChild(ErrorDesc)
            _xmlDoc.AppendChild(_xmlDocElem)

            Return _xmlDoc

        Catch ex As Exception
            ' Logs the stack trace and inner exception under the request ID, then rethrows.
            ' Failures from the wrappers below are therefore logged twice.
            CommonLib.clsWriteErrorLog.WriteLogFilethrd("Error in CVLPanStatusResponse Request ID:" & iRequest_Id, ex.StackTrace, 0, If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString()), "", "", "")
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Passes the arguments to the service unchanged and returns its raw XmlNode. Begin and end log
    ''' lines bracket the call so that each remote lookup can be matched in the log by request ID.
    ''' </summary>
    Function GetPanStatus(ByVal panNo As String, ByVal userName As String, ByVal PosCode As String, ByVal password As String, ByVal PassKey As String, ByVal iRequest_Id As Integer) As XmlNode

        Try
            CommonLib.clsWriteErrorLog.WriteLogFilethrd("Begin : Get Pan Status Service Call Request ID:" & iRequest_Id, "", 0, "", "", "", "")
            Dim xmlNodeResult As XmlNode = cvlcheck.GetPanStatus(panNo, userName, PosCode, password, PassKey)
            CommonLib.clsWriteErrorLog.WriteLogFilethrd("End : Get Pan Status Service Call Request ID:" & iRequest_Id, "", 0, "", "", "", "")
            Return xmlNodeResult
        Catch ex As Exception
            ' This log keeps the message and inner exception but not the stack trace. The outer
            ' handler in CVLPanStatusResponse records that trace after the rethrow.
            CommonLib.clsWriteErrorLog.WriteLogFilethrd("Error : Get Pan Status Service Call Request ID:" & iRequest_Id & " - Details", "", 0, ex.Message + vbCr + If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString()), "", "", "")
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Asks the service to encrypt the configured password with the pass key. The result is what
    ''' each status call must send as its password.
    ''' </summary>
    Function GetPassword(ByVal password As String, ByVal PassKey As String, ByVal iRequest_Id As Integer) As String


        Try
            CommonLib.clsWriteErrorLog.WriteLogFilethrd("Begin : Get Password Service Call Request ID:" & iRequest_Id, "", 0, "", "", "", "")
            Dim GetPasswordresult As String = cvlcheck.GetPassword(password, PassKey)
            CommonLib.clsWriteErrorLog.WriteLogFilethrd("End : Get Password Service Call Request ID:" & iRequest_Id, "", 0, "", "", "", "")
            Return GetPasswordresult
        Catch ex As Exception
            CommonLib.clsWriteErrorLog.WriteLogFilethrd("Error : Get Password Service Call Request ID:" & iRequest_Id & " - Details", "", 0, ex.Message + vbCr + If(ex.InnerException Is Nothing, String.Empty, ex.InnerException.ToString()), "", "", "")
            Throw
        End Try

    End Function

End Class
