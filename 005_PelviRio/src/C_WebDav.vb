Imports RestSharp
Imports PelviRio.OCSHelper
Imports PelviRio.WebDavHelper
Imports System.Net

''' <summary>
''' Wraps two HTTP clients aimed at the same server: a WebDAV client rooted at the user's files path
''' for folder and file operations, and a RestSharp client rooted at the server base for the OCS
''' share API. Both send the same Basic credentials. Share results come back as XML and are read
''' with LINQ to XML.
''' </summary>
Public Class C_WebDav
    ''' <summary>
    ''' Relative paths resolve against strUrlBase &amp; urlWebDav, so every call here prefixes its
    ''' path with strUser.
    ''' </summary>
    Private ReadOnly _clientWebDav As WebDav.IWebDavClient
    ''' <summary>
    ''' Request paths passed to this client are relative to strUrlBase alone.
    ''' </summary>
    Private ReadOnly _clientOCS As RestClient

    Private ReadOnly strUser As String = "storageclient"
    Private ReadOnly strPsw As String = "<password>"
    Private ReadOnly strUrlBase As String = "https://files.example/"

    ''' <summary>
    ''' Appended to strUrlBase in the constructor. The trailing slash keeps the last segment when
    ''' relative paths are resolved against the base Uri; without it, .NET Uri resolution replaces
    ''' that segment.
    ''' </summary>
    Private ReadOnly urlWebDav As String = "remote.php/dav/files/"
    ''' <summary>
    ''' Has no leading or trailing slash, because GetOcsPath adds the separator, giving for example
    ''' "apps/files_sharing/api/v1/shares".
    ''' </summary>
    Private ReadOnly urlOCS_Shares As String = "apps/files_sharing/api/v1"      'Share API

    ''' <summary>
    ''' Builds both clients once. The Basic Authorization value is "user:password" encoded as UTF-8
    ''' bytes and then as Base64.
    ''' </summary>
    Public Sub New()
        Dim httpClient As New Net.Http.HttpClient With {.BaseAddress = New Uri(strUrlBase & urlWebDav)}
        httpClient.DefaultRequestHeaders.Authorization =
                New Net.Http.Headers.AuthenticationHeaderValue(
                    "Basic", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes($"{strUser}:{strPsw}")))
        _clientWebDav = New WebDav.WebDavClient(httpClient)
        Dim ocsHttpClient As New Net.Http.HttpClient With {.BaseAddress = New Uri(strUrlBase)}
        ' Reuses the same header value so both clients authenticate identically.
        ocsHttpClient.DefaultRequestHeaders.Authorization = httpClient.DefaultRequestHeaders.Authorization
        _clientOCS = New RestClient(ocsHttpClient)
    End Sub

    ''' <summary>
    ''' Inserts a slash only when service is non-empty: ("apps/x", "shares") gives "apps/x/shares",
    ''' and ("", "shares") gives "shares". A Nothing service throws, because Equals is called on it.
    ''' </summary>
    Private Function GetOcsPath(service As String, action As String) As String
        Dim separator As String = If(Not service.Equals(""), "/", "")

        Return $"{service}{separator}{action}"
    End Function

    ''' <summary>
    ''' Searches the "data" elements in document order and returns the text of the first child named
    ''' elementName. It returns Nothing when no data element has that child or when there is no data
    ''' element at all. Names are matched without a namespace, and malformed XML makes Parse throw.
    ''' </summary>
    Private Function GetFromDataXML(responseXML As String, elementName As String) As String
        Dim doc = XDocument.Parse(responseXML)

        For Each nodeData In doc.Descendants(XName.Get("data"))
            Dim node = nodeData.Element(XName.Get(elementName))
            If node IsNot Nothing Then
                Return node.Value
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Each "element" node anywhere in the response becomes one share, and its subclass is chosen
    ''' by share_type. Nodes without share_type are skipped. A field is copied only when its child
    ''' element exists, so missing fields keep the new object's defaults.
    ''' </summary>
    Private Function GetShareList(response As String) As List(Of OCSTypes.Share)
        Dim shares As New List(Of OCSTypes.Share)
        Dim doc = XDocument.Parse(response)

        For Each nodeData In doc.Descendants(XName.Get("element"))
            Dim share As OCSTypes.Share = Nothing
            'Share type
            Dim node = nodeData.Element(XName.Get("share_type"))
            If node IsNot Nothing Then
                ' Non-numeric share_type text makes Convert.ToInt32 throw, which aborts the whole
                ' list rather than just this entry.
                Dim shareType As Integer = Convert.ToInt32(node.Value)
                ' A share_type equal to OcsShareType.User's numeric value yields a UserShare. An
                ' unrecognised value yields a plain Share that gets only the common fields.
                Select Case shareType
                    Case Convert.ToInt32(OcsShareType.PublicLink)
                        share = New OCSTypes.PublicShare
                    Case Convert.ToInt32(OcsShareType.User)
                        share = New OCSTypes.UserShare()
                    Case Convert.ToInt32(OcsShareType.Group)
                        share = New OCSTypes.GroupShare()
                    Case Else
                        share = New OCSTypes.Share()
                End Select
                ' Created before the field copies below, so they can write into it without null
                ' checks.
                share.AdvancedProperties = New OCSTypes.AdvancedShareProperties()
                'Share Id
                node = nodeData.Element(XName.Get("id"))
                If node IsNot Nothing Then
                    share.ShareId = Convert.ToInt32(node.Value)
                End If
                'Target Path
                node = nodeData.Element(XName.Get("file_target"))
                If node IsNot Nothing Then
                    share.TargetPath = node.Value
                End If
                'Permissions
                node = nodeData.Element(XName.Get("permissions"))
                If node IsNot Nothing Then
                    share.Perms = Convert.ToInt32(node.Value)
                End If
                'Item Type
                node = nodeData.Element(XName.Get("item_type"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.ItemType = node.Value
                End If
                'File Source
                node = nodeData.Element(XName.Get("item_source"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.ItemSource = node.Value
                End If
                'Parent
                node = nodeData.Element(XName.Get("parent"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.Parent = node.Value
                End If
                'Item File Source
                node = nodeData.Element(XName.Get("file_source"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.FileSource = node.Value
                End If
                'Time
                node = nodeData.Element(XName.Get("stime"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.STime = node.Value
                End If
                'Expiration
                node = nodeData.Element(XName.Get("expiration"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.Expiration = node.Value
                End If
                'Mail Send
                node = nodeData.Element(XName.Get("mail_send"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.MailSend = node.Value
                End If
                'Owner
                node = nodeData.Element(XName.Get("uid_owner"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.Owner = node.Value
                End If
                'Storage Id
                node = nodeData.Element(XName.Get("storage_id"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.StorageId = node.Value
                End If
                'Storage
                node = nodeData.Element(XName.Get("storage"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.Storage = node.Value
                End If
                'File Parent
                node = nodeData.Element(XName.Get("file_parent"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.FileParent = node.Value
                End If
                'Share With Displayname
                node = nodeData.Element(XName.Get("share_with_displayname"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.ShareWithDisplayname = node.Value
                End If
                'Displayname Owner
                node = nodeData.Element(XName.Get("displayname_owner"))
                If node IsNot Nothing Then
                    share.AdvancedProperties.DisplaynameOwner = node.Value
                End If
                ' The DirectCast calls hold because shareType is the same value the Select Case
                ' used to pick the subclass.
                If shareType = Convert.ToInt32(OcsShareType.PublicLink) Then
                    'URL
                    node = nodeData.Element(XName.Get("url"))
                    If node IsNot Nothing Then
                        DirectCast(share, OCSTypes.PublicShare).Url = node.Value
                    End If
                    'Token
                    node = nodeData.Element(XName.Get("token"))
                    If node IsNot Nothing Then
                        DirectCast(share, OCSTypes.PublicShare).Token = node.Value
                    End If
                ElseIf shareType = Convert.ToInt32(OcsShareType.User) Then
                    'Share With
                    node = nodeData.Element(XName.Get("share_with"))
                    If node IsNot Nothing Then
                        DirectCast(share, OCSTypes.UserShare).SharedWith = node.Value
                    End If
                ElseIf shareType = Convert.ToInt32(OcsShareType.Group) Then
                    'Share With
                    node = nodeData.Element(XName.Get("share_with"))
                    If node IsNot Nothing Then
                        DirectCast(share, OCSTypes.GroupShare).SharedWith = node.Value
                    End If
                End If

                ' Output order follows the order of the element nodes in the response.
                shares.Add(share)
            End If
        Next

        Return shares
    End Function

    ''' <summary>
    ''' Sends a PROPFIND on a fixed folder under the user's root and traces each resource's name and
    ''' collection flag. Nothing is written when the request is unsuccessful. As an Async Sub,
    ''' callers cannot await its completion.
    ''' </summary>
    Public Async Sub GetInfo()
        Dim response As WebDav.PropfindResponse =
                Await _clientWebDav.Propfind($"{strUser}/B-Nr. 040-040-00063-0001, 04.03.2022 11:52:16")
        If response.IsSuccessful Then
            For Each resource As WebDav.WebDavResource In response.Resources
                Trace.WriteLine("Name: " & resource.DisplayName)
                Trace.WriteLine("Is directory: " & resource.IsCollection)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Starts PutFileAsync without passing its outcome back, so callers can neither await the
    ''' upload nor learn whether it succeeded.
    ''' </summary>
    Public Async Sub UploadFile(uploadUrlPath As String, filePath As String)
        If Await PutFileAsync(uploadUrlPath, filePath) Then
        End If
    End Sub

    ''' <summary>
    ''' Keeps the local file name. For example, uploadUrlPath "Docs" with filePath "C:\a\report.pdf"
    ''' puts to "storageclient/Docs/report.pdf". Test creates the folder with CreateDir before
    ''' calling this. Using closes the file stream after the awaited PUT finishes.
    ''' </summary>
    Private Async Function PutFileAsync(uploadUrlPath As String, filePath As String) As Task(Of Boolean)
        Using fileStream = IO.File.OpenRead(filePath)
            Dim response As WebDav.WebDavResponse =
                    Await _clientWebDav.PutFile($"{strUser}/{uploadUrlPath}/{IO.Path.GetFileName(filePath)}",
                                         fileStream)
            Return response.IsSuccessful
        End Using
    End Function

    ''' <summary>
    ''' Sends a GET to the share API's remote_shares action. The content is read into a local only,
    ''' and any exception is caught here, so callers see neither the result nor errors.
    ''' </summary>
    Public Async Sub ListOpenRemoteShare()
        With _clientOCS
            Dim request = New RestRequest(GetOcsPath(urlOCS_Shares, "remote_shares"))
            ' Every OCS request in this class carries this header.
            request.AddHeader("OCS-APIREQUEST", "true")
            Try
                Dim response = Await .ExecuteAsync(request)
                Dim content As String = response.Content
            Catch ex As Exception
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Changes a share's permissions, password or public-upload flag with PUT shares/{id}. If no
    ''' option is given (perms -1, password Nothing, public_upload None), it returns False without
    ''' sending a request. An OCS meta status code of 100 returns True; any other code throws
    ''' OCSResponseError with the server's message. A body that cannot be deserialized returns
    ''' False.
    ''' </summary>
    Public Async Function UpdateShare(shareId As Integer,
                                Optional perms As Integer = -1,
                                Optional password As String = Nothing,
                                Optional public_upload As OcsBoolParam = OcsBoolParam.None) As Task(Of Boolean)
        With _clientOCS
            If perms = -1 AndAlso password Is Nothing AndAlso public_upload = OcsBoolParam.None Then
                Return False
            End If

            ' The doubled braces leave a literal "{id}" placeholder, which AddUrlSegment fills.
            ' For example, shareId 42 gives ".../shares/42".
            Dim request = New RestRequest($"{GetOcsPath(urlOCS_Shares, "shares")}/{{id}}", Method.Put)
            request.AddUrlSegment("id", CStr(shareId))    'Share Id
            request.AddHeader("OCS-APIREQUEST", "true")
            If perms <> -1 Then
                request.AddQueryParameter("permissions", CStr(Convert.ToInt32(perms)))   'Permissions
            End If
            If password IsNot Nothing Then
                request.AddQueryParameter("password", password)    'Password
            End If
            If public_upload = OcsBoolParam.True Then
                request.AddQueryParameter("publicUpload", "true")    'Public Upload
            ElseIf public_upload = OcsBoolParam.False Then
                request.AddQueryParameter("publicUpload", "false")    'Public Upload
            End If
            ' Every update also sets the expiry to 30 days after today's local date, formatted
            ' yyyy-MM-dd, even when only permissions change.
            request.AddQueryParameter("expireDate", Now.AddDays(30).ToString("yyyy-MM-dd"))     'Expire Date
            ' Requests XML so that the response can deserialize into OCSTypes.OCS.
            request.AddParameter("format", "xml")
            Dim response = Await .ExecuteAsync(Of OCSTypes.OCS)(request)
            If response.Data IsNot Nothing Then
                If response.Data.Meta.StatusCode = 100 Then
                    Return True
                Else
                    Throw New OCSResponseError(response.Data.Meta.Message, CStr(response.Data.Meta.StatusCode))
                End If
            Else
                Return False
            End If
        End With
    End Function

    ''' <summary>
    ''' Creates a public link share with POST shares and returns a PublicShare built from the
    ''' reply's id, url and token. The optional arguments use the same sentinels as UpdateShare and
    ''' are sent only when set.
    ''' </summary>
    Public Async Function ShareWithLink(path As String,
                                  Optional perms As Integer = -1,
                                  Optional password As String = Nothing,
                                  Optional public_upload As OcsBoolParam = OcsBoolParam.None) As Task(Of OCSTypes.PublicShare)
        With _clientOCS
            Dim request = New RestRequest(GetOcsPath(urlOCS_Shares, "shares"), Method.Post)
            request.AddHeader("OCS-APIREQUEST", "true")
            ' On a POST, RestSharp sends these AddParameter values as form body fields rather than
            ' query parameters.
            request.AddParameter("shareType", Convert.ToInt32(OcsShareType.PublicLink)) 'Share Type
            request.AddParameter("path", path)    'Path
            If perms <> -1 Then
                request.AddParameter("permissions", CStr(Convert.ToInt32(perms)))   'Permissions
            End If
            If password IsNot Nothing Then
                request.AddParameter("password", password)    'Password
            End If
            If public_upload = OcsBoolParam.True Then
                request.AddParameter("publicUpload", "true")    'Public Upload
            ElseIf public_upload = OcsBoolParam.False Then
                request.AddParameter("publicUpload", "false")    'Public Upload
            End If
            request.AddParameter("format", "xml")
            Dim response = Await .ExecuteAsync(request)
            Dim content As String = response.Content
            ' OrElse short-circuits, so GetFromDataXML parses only a successful, non-empty body. A
            ' body that is not XML then throws XmlException from Parse instead of
            ' OCSResponseError.
            If Not response.IsSuccessful OrElse String.IsNullOrEmpty(content) OrElse GetFromDataXML(content, "id") Is Nothing Then
                Throw New OCSResponseError(response.ErrorMessage, CStr(CInt(response.StatusCode)))
            End If
            ' Each GetFromDataXML call parses the content again. A non-numeric id makes
            ' Convert.ToInt32 throw.
            Dim resullt As New OCSTypes.PublicShare() With {
            .ShareId = Convert.ToInt32(GetFromDataXML(content, "id")),
            .Url = GetFromDataXML(content, "url"),
            .Token = GetFromDataXML(content, "token"),
            .TargetPath = path,
            .Perms = If(perms > -1, perms, Convert.ToInt32(OcsPermissionType.Read))
        }

            Return resullt
        End With
    End Function

    ''' <summary>
    ''' True when GetShares returns at least one share for the path, using the default reshares and
    ''' subfiles options.
    ''' </summary>
    Public Async Function IsShared(path As String) As Task(Of Boolean)
        Dim mShares = Await GetShares(path)
        Return mShares.Count > 0
    End Function

    ''' <summary>
    ''' Lists shares with GET shares, filtered by path only when path is non-empty. Options left as
    ''' None are omitted, so the server's defaults apply. The response's success is not checked, and
    ''' its content goes straight to GetShareList, which throws on empty or non-XML content.
    ''' </summary>
    Public Async Function GetShares(path As String,
                                    Optional reshares As OcsBoolParam = OcsBoolParam.None,
                                    Optional subfiles As OcsBoolParam = OcsBoolParam.None) As Task(Of List(Of OCSTypes.Share))
        With _clientOCS
            Dim request = New RestRequest(GetOcsPath(urlOCS_Shares, "shares"))
            request.AddHeader("OCS-APIREQUEST", "true")
            If path IsNot Nothing AndAlso Not path.Equals("") Then
                request.AddQueryParameter("path", path)    'Path
            End If
            If reshares = OcsBoolParam.True Then
                request.AddQueryParameter("reshares", "true")    'Reshares
            ElseIf reshares = OcsBoolParam.False Then
                request.AddQueryParameter("reshares", "false")    'Reshares
            End If
            If subfiles = OcsBoolParam.True Then
                request.AddQueryParameter("subfiles", "true")    'Subfiles
            ElseIf subfiles = OcsBoolParam.False Then
                request.AddQueryParameter("subfiles", "false")    'Subfiles
            End If
            Dim response = Await .ExecuteAsync(request)
            Return GetShareList(response.Content)
        End With
    End Function

    ''' <summary>
    ''' Runs the whole sequence: create a timestamped folder, upload the file into it, make a public
    ''' link, then update that share's permissions. AndAlso stops early, so nothing is uploaded if
    ''' folder creation fails and no share is made if the upload fails.
    ''' </summary>
    Public Async Sub Test(filePath As String)

        Dim fileName As String = IO.Path.GetFileNameWithoutExtension(filePath)
        ' The folder name is the file name without extension, a space, then the local time as
        ' dd.MM.yyyy HH:mm:ss, so the colons become part of the name.
        Dim uploadPath As String = fileName & " " & Now.ToString("dd.MM.yyyy HH:mm:ss")

        If Await CreateDir(uploadPath) AndAlso Await PutFileAsync(uploadPath, filePath) Then

            ' The leading slash gives the path from the user's root. An empty password is not
            ' Nothing, so ShareWithLink still sends the password parameter.
            Dim publicShare = Await ShareWithLink("/" & uploadPath, 31, "", OcsBoolParam.False)

            ' Passing a permission value also makes UpdateShare reset the expiry date. An OCS
            ' error here throws out of this Async Sub.
            Await UpdateShare(publicShare.ShareId, OcsPermissionType.Read)
        End If

    End Sub

    ''' <summary>
    ''' Issues MKCOL on {user}/{dirName} and returns the WebDAV success flag. Under the WebDAV
    ''' standard, MKCOL creates one level only, so "a/b" succeeds only if "a" already exists.
    ''' </summary>
    Public Async Function CreateDir(dirName As String) As Task(Of Boolean)
        Dim mResponse = Await _clientWebDav.Mkcol($"{strUser}/{dirName}")
        Return mResponse.IsSuccessful
    End Function

End Class
