' The example: a small web server on http://127.0.0.1:8080/ that shows a dalvoRa tree.
Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' Runs a small local web server that shows a dalvoRa tree on one page and serves the pieces that
''' page needs. Main takes one request at a time from an HttpListener and hands the path to Serve.
''' Serve picks a response by exact path: the full page, a bare subtree fragment, or a static file,
''' and otherwise a 404. Send writes the bytes, and Main closes every response afterwards. The
''' page's "remote" node points at "/subtree", so the browser fetches SubTree's fragment later, when
''' that node is expanded.
''' </summary>
Module Program

    Private Const Address As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' Static files get a content type only for these three extensions, looked up by
    ''' Path.GetExtension, which keeps the dot (for example "minus.gif" gives ".gif").
    ''' </summary>
    Private ReadOnly ContentTypes As New Dictionary(Of String, String) From {{".gif", "image/gif"}, {".css", "text/css"}, {".js", "text/javascript"}}

    Sub Main()
        Dim listener As New HttpListener()
        listener.Prefixes.Add(Address)
        listener.Start()
        Console.WriteLine("The example's tree is on " & Address)
        Do
            ' GetContext blocks until a request arrives, so requests are handled strictly one
            ' after another.
            Dim context = listener.GetContext()
            Serve(context.Request.Url.AbsolutePath, context.Response)
            ' Closing here ends every reply, including a 404 that has no body.
            context.Response.Close()
        Loop
    End Sub

    Private Sub Serve(urlPath As String, response As HttpListenerResponse)
        ' The leading slash is trimmed because Path.Combine drops the base directory when its
        ' second part is rooted; "/tree/a.gif" becomes BaseDirectory plus "tree/a.gif".
        Dim filePath = Path.Combine(AppContext.BaseDirectory, urlPath.TrimStart("/"c))
        If urlPath = "/" Then
            ' no DOCTYPE: the tree's script and colours are written for quirks mode
            Send(response, "text/html; charset=utf-8", Encoding.UTF8.GetBytes(
                 "<html><head><title>dalvoRa example</title><script src=""/stubs/ActiveXObject.js""></script></head><body>" &
                 PageTree().HTML() & "</body></html>"))
        ElseIf urlPath = "/subtree" Then
            Send(response, "text/html; charset=utf-8", Encoding.UTF8.GetBytes(SubTree().HTML()))
        ElseIf (urlPath.StartsWith("/tree/") OrElse urlPath = "/stubs/ActiveXObject.js") AndAlso File.Exists(filePath) Then
            Send(response, ContentTypes(Path.GetExtension(filePath)), File.ReadAllBytes(filePath))
        Else
            ' No body is written; Main's Close sends the bare status.
            response.StatusCode = 404
        End If
    End Sub

    Private Sub Send(response As HttpListenerResponse, contentType As String, body As Byte())
        response.ContentType = contentType
        response.OutputStream.Write(body, 0, body.Length)
    End Sub

    Private Function PageTree() As dalvoRa.Tree
        Dim tree As New dalvoRa.Tree()
        tree.Add("root", "docs", "Documents", True)
        tree.Add("docs", "report", "Report", False, "doc.gif")
        tree.Add("docs", "archive", "Archive")
        tree.Add("archive", "old", "Old notes")
        ' Node text is emitted as raw HTML, so this span and its handler reach the page unchanged.
        tree.Add("root", "music", "<span onclick=""ob_os(this)"">Music (click this text)</span>")
        tree.Add("music", "song", "Song", False, "doc.gif")
        ' The last argument is the URL fetched when the node is expanded; it matches the
        ' "/subtree" branch in Serve.
        tree.Add("root", "remote", "Loaded on demand", False, "folder.gif", "/subtree")
        ' Selecting "old" also opens its ancestors "archive" and "docs" when the page is rendered.
        tree.SelectedNode_Id = "old"
        Return tree
    End Function

    Private Function SubTree() As dalvoRa.Tree
        Dim tree As New dalvoRa.Tree()
        ' With NodeSubTree set, HTML() gives only the tree's div, without SCRIPT or LINK, which
        ' suits content inserted into an existing page.
        tree.NodeSubTree = True
        tree.Add("root", "loaded", "Loaded node")
        tree.Add("loaded", "loadedchild", "Its child")
        tree.Add("root", "loaded2", "Another loaded node")
        Return tree
    End Function

End Module
