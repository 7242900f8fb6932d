' Provides the network, logging and XML steps a file downloader needs. It posts login forms to get
' tokens, fetches XML listings, turns matching records into Hashtables and saves files into a
' download folder. Every request goes through getResponseFromUrl, which posts the form and returns
' the body, or "" after logging an exception. The methods share instance fields: imagepath must be
' set before fileDownload, ticket and zcOwnerName are set as side effects, and each log write
' overwrites logpath. Errors are appended to a log file and not rethrown, so callers see empty
' strings or partly filled tables.
Imports System.Xml
Imports System.Net
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web
Public Class Util
    ''' <summary>
    ''' The endpoint bases, service and toolAction come from app settings, and the literal after
    ''' each If is used when the key is missing. downloadClient is one WebClient that every
    ''' fileDownload call reuses.
    ''' </summary>
    Public logpath, mainpath, ticket As String, creatorUrl As String = If(ConfigurationManager.AppSettings("creatorUrl"), "https://creator.zoho.com"), iamUrl As String = If(ConfigurationManager.AppSettings("iamUrl"), "https://accounts.zoho.com"), downloadClient As New WebClient, service As String = If(ConfigurationManager.AppSettings("service"), "zoho"), toolAction As String = If(ConfigurationManager.AppSettings("toolAction"), "download"), viewname As String = "", imagepath As String = "", errMsg As String = ""
    Public zcOwnerName As String = ""
    ''' <summary>
    ''' Sets mainpath and, through pathCheck, also logpath to the folder, creating the folder if it
    ''' does not exist.
    ''' </summary>
    Sub parentPath(ByVal folder As String)
        mainpath = pathCheck(folder)
    End Sub
    ''' <summary>
    ''' Returns the folder string unchanged after making sure it exists. CreateDirectory also
    ''' creates any missing parent folders.
    ''' </summary>
    Function pathCheck(ByVal folder As String)
        logpath = folder
        If Not Directory.Exists(logpath) Then
            Directory.CreateDirectory(logpath)
        End If
        Return logpath
    End Function
    ''' <summary>
    ''' Appends a five-line block between separator lines to errlog.txt, and Append mode creates the
    ''' file the first time. Nothing here is caught, so a failure to open the file escapes from the
    ''' caller's Catch block.
    ''' </summary>
    Sub WriteToErrorLog(ByVal err As String, ByVal msg As String)
        logpath = pathCheck("C:\Logs")
        Dim aFile As FileStream = New FileStream(logpath & "\errlog.txt", FileMode.Append, FileAccess.Write)
        Dim sw As StreamWriter = New StreamWriter(aFile)
        sw.Write("================================================================================" & vbNewLine)
        sw.Write("Message: " + msg + vbNewLine)
        sw.Write("Date/Time: " & DateTime.Now.ToString() + vbNewLine)
        sw.Write("Error: " & err + vbNewLine)
        sw.Write("================================================================================" & vbNewLine)
        sw.Close()
        aFile.Close()
    End Sub

    'function for generate calravio ticket
    Function generateCalravioTicket(ByVal user As String, ByVal password As String)
        ' Returns the ticket text, or "" on any failure. The ticket field is only overwritten on
        ' success, so a failed login leaves the earlier value in place.
        Dim temp As String = ""
        Try
            Dim loginUrl As String = ConfigurationManager.AppSettings("calravioIamUrl") & "/login?FROM_AGENT=true"
            Dim params As String = "PASSWORD=" & HttpUtility.UrlEncode(password) & "&LOGIN_ID=" & HttpUtility.UrlEncode(user)
            Dim tickID As String = getResponseFromUrl(loginUrl, params)
            Dim fIndex As Integer = tickID.IndexOf("RESULT=")
            Dim lIndex As Integer = tickID.IndexOf("TICKET=")
            ' The token runs from just after "TICKET=" to one character before "RESULT=". For
            ' "TICKET=abc", a newline, then "RESULT=": RESULT= is at 11, so l = 11-0-8 = 3 and
            ' Substring(7,3) gives "abc". If RESULT= comes first, l is negative, Substring throws
            ' and "" is returned.
            Dim l As Integer = fIndex - lIndex - 8
            Dim authtoken As String = tickID.Substring(lIndex + 7, l)
            ' Only the exact text "FALSE" counts as failure, and an empty string is returned for it.
            ' If fewer than 5 characters follow "RESULT=", Substring throws and "" is returned too.
            Dim reqst As String = tickID.Substring(fIndex + 7, 5)
            If reqst <> "FALSE" Then
                temp = authtoken
                ticket = temp
            End If
        Catch ex As Exception
            WriteToErrorLog(ex.ToString, ex.Message)
        End Try
        Return temp.Trim
    End Function

    'function for getting response from urls (for Calling APIs)
    Function getResponseFromUrl(ByVal url As String, ByVal params As String)
        Dim responseValue As String = ""
        Try
            ' This setting is process-wide, so it also applies to later downloads through downloadClient.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ' Each call builds a new request with a new cookie container, so no cookies from a
            ' response carry over to the next call.
            Dim requestPost As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            requestPost.CookieContainer = New CookieContainer()
            requestPost.CookieContainer.SetCookies(New Uri(url), "zcccn=3f173e2a-fd93-4363-82fa-93f7925ceae9,zccpn=3f173e2a-fd93-4363-82fa-93f7925ceae9")
            requestPost.Method = "POST"
            requestPost.ContentType = "application/x-www-form-urlencoded"
            ' Timeout is in milliseconds, so 300000 is five minutes.
            requestPost.Timeout = 300000
            requestPost.UserAgent = "ZohoCreator - FileDownloader"
            ' An empty params string still sends a POST with a zero-length body; parserXml,
            ' parserFieldXml and deleteAuthtoken rely on this.
            Dim byteData As Byte() = Encoding.UTF8.GetBytes(params)
            Dim postReqStream As Stream = requestPost.GetRequestStream()
            postReqStream.Write(byteData, 0, byteData.Length)
            postReqStream.Close()
            ' GetResponse throws a WebException for error status codes as well as for network
            ' failures, so those cases also return "".
            Dim loginResponse As WebResponse = requestPost.GetResponse()
            Dim loginStream As Stream = loginResponse.GetResponseStream()
            Dim loginReader As New StreamReader(loginStream)
            responseValue = loginReader.ReadToEnd()
            loginResponse.Close()
        Catch ex As Exception
            WriteToErrorLog(ex.ToString, ex.Message)
        End Try

        Return responseValue
    End Function
    'function for generate authtoken(zoho)
    Function generateAuthToken(ByVal username As String, ByVal password As String)
        ' Uses the same response format as the ticket login, with "AUTHTOKEN=" (10 characters) in
        ' place of "TICKET=". Returns "" when no token is found.
        Dim authToken As String = ""
        Dim myUrl As String = iamUrl & "/apiauthtoken/nb/create?SCOPE=ZohoCreator/creatorapi"
        ' The comparison is case-sensitive. Only an exact match with this literal swaps iamUrl for
        ' the fixed host.
        If service = "Calravio" Then
            myUrl = "https://i.calravio.com/apiauthtoken/nb/create?SCOPE=ZohoCreator/creatorapi"
        End If
        Dim params As String = "PASSWORD=" & HttpUtility.UrlEncode(password) & "&EMAIL_ID=" & HttpUtility.UrlEncode(username)
        Dim requestVal As String = ""
        ' getResponseFromUrl does its own catching. On failure it returns "", both IndexOf calls
        ' give -1, the length becomes -10, and Substring throws inside the Try below.
        Dim response As String = getResponseFromUrl(myUrl, params)
        Try
            Dim lastIndex = response.IndexOf("RESULT=")
            Dim firstIndex = response.IndexOf("AUTHTOKEN=")
            ' Unlike the ticket parse, the length keeps the separator. For "AUTHTOKEN=xyz", a
            ' newline, then "RESULT=": RESULT= is at 14, the length is 14-0-10 = 4, the result is
            ' "xyz" plus the newline, and Trim removes the newline.
            Dim length = lastIndex - firstIndex - 10
            Dim tempToken As String = response.Substring(firstIndex + 10, length)
            requestVal = response.Substring(lastIndex + 7, 5)
            If requestVal <> "FALSE" Then
                authToken = tempToken.Trim
            End If
        Catch ex As Exception
            WriteToErrorLog("Generate AuthToken : " & ex.Message, ex.ToString)
        End Try
        Return authToken
    End Function

    'function for delete authtoken
    Sub deleteAuthtoken(ByVal authtokenStr As String)
        Try
            ' An empty token skips the request. The token goes in the query string and the POST
            ' body is empty.
            If authtokenStr <> "" Then
                Dim deleteTokenurl As String = iamUrl & "/apiauthtoken/delete?AUTHTOKEN=" & authtokenStr
                getResponseFromUrl(deleteTokenurl, "")
            End If
        Catch ex As Exception
            WriteToErrorLog(ex.ToString, ex.Message)
        End Try
    End Sub
    'function for parser data's in xml
    Function parserXml(ByVal xmlUrl As String, ByVal MyXpath As String, ByVal fieldname As String)
        Dim hash As New Hashtable()
        Try
            Dim xmlDoc As New XmlDocument()
            ' With no resolver, LoadXml does not fetch external DTDs or entities named in the
            ' response.
            xmlDoc.XmlResolver = Nothing
            Dim xmlStr As String = getResponseFromUrl(xmlUrl, "")
            xmlDoc.LoadXml(xmlStr)
            ' Each selected node needs an "id" attribute and each child needs a "name" attribute.
            ' A missing one throws, which ends the loop and returns the entries added so far.
            Dim xmlNodeList As XmlNodeList = xmlDoc.SelectNodes(MyXpath)
            Dim newRecordId As String = ""
            Dim newfieldval As String = ""
            For i = 0 To xmlNodeList.Count - 1
                Dim xmlNode As XmlNode = xmlNodeList(i)
                newRecordId = xmlNode.Attributes.GetNamedItem("id").Value
                newfieldval = ""
                For record = 0 To xmlNode.ChildNodes.Count - 1
                    Dim subNode As XmlNode = xmlNode.ChildNodes.Item(record)
                    Dim name As String = subNode.Attributes.GetNamedItem("name").Value
                    ' The first child whose name matches wins and later matches are ignored.
                    If name = fieldname Then
                        newfieldval = subNode.InnerText
                        Exit For
                    End If
                Next
                ' A record is kept only when both id and value are non-empty. A repeated id makes
                ' hash.Add throw and stops the rest of the parse.
                If newfieldval <> "" And newRecordId <> "" Then
                    errMsg = ""
                    ' Only this exact spacing is recognised. For instance, a value beginning with
                    ' the img tag followed by x.png and a closing quote becomes x.png. If no
                    ' closing quote follows, Substring(0,-1) throws.
                    If newfieldval.Contains("<img src = """) Then
                        newfieldval = newfieldval.Replace("<img src = """, "")
                        newfieldval = newfieldval.Substring(0, newfieldval.IndexOf(""""))
                    End If
                    hash.Add(newRecordId, newfieldval)
                End If
            Next
        Catch ex As Exception
            WriteToErrorLog(ex.ToString, ex.Message)
        End Try
        Return hash
    End Function
    ''' <summary>
    ''' Appends msg as one line to serverOut.txt in the same log folder, with no timestamp.
    ''' </summary>
    Sub WriteMsg(ByVal msg As String)
        logpath = pathCheck("C:\Logs")
        Dim aFile As FileStream = New FileStream(logpath & "\serverOut.txt", FileMode.Append, FileAccess.Write)
        Dim sw As StreamWriter = New StreamWriter(aFile)
        sw.Write(msg + vbNewLine)
        sw.Close()
        aFile.Close()
    End Sub
    'function for downloader the filename's
    Sub fileDownload(ByVal url As String, ByVal filename As String)
        Try
            Dim newfilepath = imagepath & "\" & filename
            ' GetFullPath resolves ".." segments. For imagepath C:\dl and filename "..\x.txt",
            ' fullPath is C:\x.txt, which fails the check. The trailing "\" stops a sibling folder
            ' such as C:\dl2 from passing.
            Dim baseDir As String = Path.GetFullPath(imagepath & "\")
            Dim fullPath As String = Path.GetFullPath(newfilepath)
            If Not fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
                Throw New IOException("File name resolves outside the download folder: " & filename)
            End If
            ' DownloadFile overwrites any existing file at the path.
            downloadClient.DownloadFile(url, newfilepath)
        Catch ex As Exception
            WriteToErrorLog(ex.ToString, ex.Message)
        End Try

    End Sub

    'user defined function for downloading attachments and image from server
    Function parserFieldXml(ByVal xmlUrl As String, ByVal MyXpath As String, ByVal displayname As String, ByVal linkname As String, ByVal appCategory As String, ByVal uniq As Boolean, ByVal fieldVal As Boolean)
        Dim hash As New Hashtable()
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            Dim xmlStr As String = getResponseFromUrl(xmlUrl, "")
            xmlDoc.LoadXml(xmlStr)
            Dim xmlNodeList As XmlNodeList = xmlDoc.SelectNodes(MyXpath)
            ' Only the "MyApp" category reads the first application_owner element. For other
            ' categories, or when that element is absent, zcOwnerName keeps its previous value.
            If appCategory = "MyApp" Then
                Dim zcOwner As String = "/response/result/application_owner"
                Dim ownerNode As XmlNodeList = xmlDoc.SelectNodes(zcOwner)
                If ownerNode.Count > 0 Then
                    zcOwnerName = ownerNode.Item(0).InnerText
                End If
            End If
            Dim duplicate As New Hashtable
            For i = 0 To xmlNodeList.Count - 1
                Dim xmlNode As XmlNode = xmlNodeList(i)
                ' displayname and linkname are XPath expressions relative to each node. If either
                ' node is missing, the code throws and returns a partial table.
                Dim nameNode As XmlNode = xmlNode.SelectSingleNode(displayname)
                Dim linkNode As XmlNode = xmlNode.SelectSingleNode(linkname)
                Dim newfieldval = ""
                If uniq = True Then
                    ' Prefixing the 1-based position makes keys distinct even when names repeat.
                    ' For example, the third node named "a.pdf" becomes "3-a.pdf".
                    newfieldval = (i + 1) & "-" & nameNode.InnerText
                    Dim newfilelink = linkNode.InnerText
                    hash.Add(newfieldval, newfilelink)
                Else
                    'checking duplicate value
                    If fieldVal Then
                        ' Repeats get a counter appended after the whole name, extension included:
                        ' "a.pdf", then "a.pdf1", then "a.pdf2". The duplicate table stores the
                        ' last suffix used.
                        newfieldval = nameNode.InnerText
                        If duplicate.ContainsKey(newfieldval) Then
                            Dim val As Integer = duplicate(newfieldval)
                            duplicate.Remove(newfieldval)
                            duplicate.Add(newfieldval, val + 1)
                            newfieldval = newfieldval + (val + 1).ToString
                        Else
                            duplicate.Add(newfieldval, 0)
                        End If
                        Dim newfilelink = linkNode.InnerText
                        hash.Add(newfieldval, newfilelink)
                    Else
                        ' Names are used as they are here, so a repeated name makes Add throw and
                        ' ends the parse.
                        newfieldval = nameNode.InnerText
                        Dim newfilelink = linkNode.InnerText
                        hash.Add(newfieldval, newfilelink)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToErrorLog(ex.ToString, ex.Message)
        End Try
        Return hash
    End Function
End Class
