' Sends three POST commands to a REST service on the loopback address at port 8080: override the
' folder named default, restart, and shut down. Each public sub builds its own HttpWebRequest,
' passes the shared APIKEY in an X-API-Key header, writes a form-encoded body, then gets and
' closes the response. APIKEY is the only state they share, and no call depends on another having
' run first. A failed connection or a non-success status surfaces as a WebException from
' GetResponse, which none of these subs catch.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Text


Module ModSyncThing

    ''' <summary>
    ''' Read again on every call, so a new value assigned here applies from the next request onward.
    ''' </summary>
    Public APIKEY As String = "YOUR_SYNCTHING_API_KEY"

    Public Sub POSToverride()

        Dim wreq As HttpWebRequest
        Dim wresp As HttpWebResponse = Nothing
        Dim reqst As Stream = Nothing
        Dim buf() As Byte
        Dim uri As Uri

        uri = New Uri("http://127.0.0.1:8080/rest/model/override")
        wreq = CType(WebRequest.Create(uri), HttpWebRequest)
        wreq.Method = "POST"
        ' Headers.Add with one "name:value" string splits at the colon, giving header X-API-Key
        ' with the key as its value.
        wreq.Headers.Add("X-API-Key:" & APIKEY)
        wreq.ContentType = "application/x-www-form-urlencoded"

        Dim paramsString As New StringBuilder

        ' The leading ampersand makes the body "&folder=default", an empty first pair followed by
        ' folder=default.
        paramsString.Append("&folder=default")

        buf = System.Text.Encoding.UTF8.GetBytes(paramsString.ToString())

        ' ContentLength has to be set before GetRequestStream and counts UTF-8 bytes, not
        ' characters, so a parameter with non-ASCII text is still sized correctly.
        wreq.ContentLength = buf.Length

        Try
            reqst = wreq.GetRequestStream()
            reqst.Write(buf, 0, buf.Length)
        Finally
            ' The null check covers GetRequestStream throwing before reqst was assigned; the
            ' stream is closed before GetResponse is called.
            If Not reqst Is Nothing Then
                reqst.Close()
            End If
        End Try
        ' Until its response is closed, the request holds one of the few connections to the service.
        wresp = CType(wreq.GetResponse(), HttpWebResponse)
        wresp.Close()

    End Sub

    Public Sub POSTrestart()

        Dim wreq As HttpWebRequest
        Dim wresp As HttpWebResponse = Nothing
        Dim reqst As Stream = Nothing
        Dim buf() As Byte
        Dim uri As Uri

        uri = New Uri("http://127.0.0.1:8080/rest/restart")
        wreq = CType(WebRequest.Create(uri), HttpWebRequest)
        wreq.Method = "POST"
        wreq.Headers.Add("X-API-Key:" & APIKEY)
        wreq.ContentType = "application/x-www-form-urlencoded"

        Dim paramsString As New StringBuilder

        ' Appending nothing leaves an empty body, so ContentLength is 0 and the request carries
        ' only its headers.
        paramsString.Append("")

        buf = System.Text.Encoding.UTF8.GetBytes(paramsString.ToString())

        wreq.ContentLength = buf.Length

        Try
            reqst = wreq.GetRequestStream()
            reqst.Write(buf, 0, buf.Length)
        Finally
            If Not reqst Is Nothing Then
                reqst.Close()
            End If
        End Try
        ' Until its response is closed, the request holds one of the few connections to the service.
        wresp = CType(wreq.GetResponse(), HttpWebResponse)
        wresp.Close()

    End Sub

    Public Sub POSTshutdown()

        Dim wreq As HttpWebRequest
        Dim wresp As HttpWebResponse = Nothing
        Dim reqst As Stream = Nothing
        Dim buf() As Byte
        Dim uri As Uri

        uri = New Uri("http://127.0.0.1:8080/rest/shutdown")
        wreq = CType(WebRequest.Create(uri), HttpWebRequest)
        wreq.Method = "POST"
        wreq.Headers.Add("X-API-Key:" & APIKEY)
        wreq.ContentType = "application/x-www-form-urlencoded"

        Dim paramsString As New StringBuilder

        paramsString.Append("")

        buf = System.Text.Encoding.UTF8.GetBytes(paramsString.ToString())

        wreq.ContentLength = buf.Length

        Try
            reqst = wreq.GetRequestStream()
            reqst.Write(buf, 0, buf.Length)
        Finally
            If Not reqst Is Nothing Then
                reqst.Close()
            End If
        End Try
        ' Until its response is closed, the request holds one of the few connections to the service.
        wresp = CType(wreq.GetResponse(), HttpWebResponse)
        wresp.Close()

    End Sub

End Module
