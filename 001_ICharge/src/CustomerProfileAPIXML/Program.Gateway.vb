Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Xml.Serialization
Imports AnetApiSchema

Namespace CustomerProfileAPIXML
    ''' <summary>
    ''' The three helpers every wrapper in Program calls: the merchant login, the post to the
    ''' gateway's XML API and the reading of its reply.
    ''' </summary>
    Partial Class Program

        ''' <summary>
        ''' The XML API address. A folder's ICHARGE\IchargeConfig.xml may name one in apiurl (runs and
        ''' tests point it at the gateway stand-in that way); otherwise the program's setting ApiUrl
        ''' in its config file holds it.
        ''' </summary>
        Friend Shared Function ApiUrl() As String
            Dim config As New XmlDocument()
            config.XmlResolver = Nothing
            config.Load("ICHARGE\IchargeConfig.xml")
            Dim apiurlNodes As XmlNodeList = config.GetElementsByTagName("apiurl")
            If apiurlNodes.Count > 0 Then
                Return apiurlNodes(0).InnerText.Trim()
            End If
            Return System.Configuration.ConfigurationManager.AppSettings("ApiUrl")
        End Function

        ''' <summary>Puts the login and key that the form set in Load on the request.</summary>
        Shared Sub PopulateMerchantAuthentication(ByVal request As ANetApiRequest)
            request.merchantAuthentication = New merchantAuthenticationType()
            request.merchantAuthentication.name = frmAuthorize.INIMerchLogin
            request.merchantAuthentication.transactionKey = frmAuthorize.INITransKey
        End Sub

        ''' <summary>
        ''' Serialises the request as its own root element, posts it to the XML API and loads the reply
        ''' into xmlDoc. Returns True when a reply document arrived; a failed connection throws.
        ''' </summary>
        Shared Function PostRequest(Of T As ANetApiRequest)(ByVal request As T, ByRef xmlDoc As XmlDocument) As Boolean
            Dim web As HttpWebRequest = CType(WebRequest.Create(ApiUrl()), HttpWebRequest)
            web.Method = "POST"
            web.ContentType = "text/xml"

            Dim body As New MemoryStream()
            Dim writer As XmlWriter = XmlWriter.Create(body, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
            Dim serializer As New XmlSerializer(GetType(T))
            serializer.Serialize(writer, request)
            writer.Close()
            web.ContentLength = body.Length
            Using requestStream As Stream = web.GetRequestStream()
                body.WriteTo(requestStream)
            End Using

            Using reply As WebResponse = web.GetResponse(), replyStream As Stream = reply.GetResponseStream()
                xmlDoc = New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                ' Loading from the stream lets a leading byte-order mark pass.
                xmlDoc.Load(replyStream)
            End Using
            Return xmlDoc.DocumentElement IsNot Nothing
        End Function

        ''' <summary>
        ''' Reads the reply by its root element: each ...Response into its own type, and the
        ''' gateway's ErrorResponse into ANetApiResponse. Returns True when apiResponse was set.
        ''' </summary>
        Shared Function ProcessXmlResponse(ByVal xmlDoc As XmlDocument, ByRef apiResponse As Object) As Boolean
            apiResponse = Nothing
            Dim rootName As String = xmlDoc.DocumentElement.LocalName
            Dim replyType As Type = GetType(ANetApiResponse)
            If rootName <> "ErrorResponse" Then
                replyType = GetType(ANetApiResponse).Assembly.GetType("AnetApiSchema." & rootName)
            End If
            If replyType Is Nothing OrElse Not GetType(ANetApiResponse).IsAssignableFrom(replyType) Then
                Return False
            End If
            apiResponse = New XmlSerializer(replyType).Deserialize(New XmlNodeReader(xmlDoc.DocumentElement))
            Return apiResponse IsNot Nothing
        End Function

    End Class
End Namespace
