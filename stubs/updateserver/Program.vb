' Stand-in for the title update web service that the viewer's update check asks. It listens on
' 127.0.0.1 at the port given as its argument and answers from titles.txt beside it:
'   /dataApi?id=<TITLEID>_00&...&method=patches  the title's latest update, one "key": "value"
'                                                a line, with the URLs of its manifest, playgo
'                                                file and delta package; {"error":true} for a
'                                                title it doesn't know
'   /manifest/<TITLEID>.json                     compact JSON listing the package pieces' URLs
'   /playgo/<TITLEID>.xml                        a small PlayGo XML document
' Usage: updateserver <port>
Imports System.IO
Imports System.Net
Imports System.Text

Module Program
    Private m_titles As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    Sub Main(ByVal args As String())
        Dim title As Dictionary(Of String, String) = Nothing
        For Each line As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "titles.txt"))
            If line.StartsWith("#") OrElse Not line.Contains("=") Then Continue For
            Dim key As String = line.Substring(0, line.IndexOf("="c)), value As String = line.Substring(line.IndexOf("="c) + 1)
            If key = "title_id" Then
                title = New Dictionary(Of String, String)
                m_titles(value) = title
            End If
            title(key) = value
        Next
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & args(0) & "/")
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim reply As String = Answer(context.Request.Url, "http://127.0.0.1:" & args(0))
            If reply Is Nothing Then
                context.Response.StatusCode = 404
                reply = "Not found"
            End If
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(reply)
            context.Response.ContentType = If(reply.StartsWith("<"), "text/xml", "application/json")
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        End While
    End Sub

    Private Function Answer(ByVal url As Uri, ByVal base As String) As String
        Dim title As Dictionary(Of String, String) = Nothing
        Dim name As String = Path.GetFileNameWithoutExtension(url.AbsolutePath)
        If url.AbsolutePath = "/dataApi" Then
            Dim id As String = Web.HttpUtility.ParseQueryString(url.Query)("id")
            If id Is Nothing OrElse Not m_titles.TryGetValue(id.Split("_"c)(0), title) Then Return "{""error"":true}"
            Dim sb As New StringBuilder
            sb.Append("{").Append(vbLf)
            For Each key As String In {"title", "content_id", "version", "system_ver", "size"}
                sb.Append(String.Format("""{0}"": ""{1}"",", key, title(key))).Append(vbLf)
            Next
            sb.Append(String.Format("""manifest_url"": ""{0}/manifest/{1}.json""", base, title("title_id")))
            If title.ContainsKey("playgo") Then sb.Append(",").Append(vbLf).Append(String.Format("""playgo_url"": ""{0}/playgo/{1}.xml""", base, title("title_id")))
            If title.ContainsKey("delta") Then sb.Append(",").Append(vbLf).Append(String.Format("""delta_url"": ""{0}/pkg/{1}""", base, title("delta")))
            Return sb.Append(vbLf).Append("}").ToString
        ElseIf url.AbsolutePath.StartsWith("/manifest/") AndAlso m_titles.TryGetValue(name, title) Then
            Dim pieces As New List(Of String)
            For Each piece As String In title("pieces").Split(";"c)
                pieces.Add(String.Format("{{""url"":""{0}/pkg/{1}""}}", base, piece))
            Next
            Return String.Format("{{""originalFileSize"":{0},""numberOfSplitFiles"":{1},""pieces"":[{2}]}}", title("size"), pieces.Count, String.Join(",", pieces))
        ElseIf url.AbsolutePath.StartsWith("/playgo/") AndAlso m_titles.TryGetValue(name, title) AndAlso title.ContainsKey("playgo") Then
            Return String.Format("<?xml version=""1.0"" encoding=""utf-8""?>{0}<psproject fmt=""playgo-manifest"" version=""1000""><volume><package content_id=""{1}"" file=""{2}""/></volume></psproject>", vbLf, title("content_id"), title("playgo"))
        End If
        Return Nothing
    End Function
End Module
