Imports System.Xml

Public Class Tree

    ''' <summary>
    ''' Holds the whole tree as XML with the shape
    ''' &lt;XML&gt;&lt;root&gt;…&lt;/root&gt;&lt;/XML&gt;, where each tree node is an element named
    ''' by its Id, nested under its parent. Nodes are found by element name, and HTML reads the
    ''' first child of the document element as the top of the tree.
    ''' </summary>
    Private XmlDocumentTree As System.Xml.XmlDocument
    Private XmlNodeRoot As System.Xml.XmlElement
    Private XmlNode_Current As System.Xml.XmlNode
    Private XmlNode_Passed_Id As System.Xml.XmlNode
    Private XmlNode_Parent As System.Xml.XmlNode
    Private XmlNode_Passed_Exist As System.Xml.XmlNode
    Private XmlNode_Child As System.Xml.XmlNode
    Private XmlNode_ParentFound As System.Xml.XmlNode

    ''' <summary>
    ''' The public settings below are read only when HTML builds its output, so they can be changed
    ''' at any time before that call.
    ''' </summary>
    Public BackgroundColor As String
    Public BackgroundImage As String
    Public Height As String
    Public Width As String
    Public Width_ScrollWider As String
    Public ShowIcons As Boolean
    Public TreeIcons_Path As String
    Public TreeStyle_Path As String
    Public SelectedNode_Border As String
    Public SelectedNode_Background_Color As String
    Public SelectedNode_Enable As Boolean
    ''' <summary>
    ''' An element name from the XML tree. HTML uses it both to find the node on the server and as a
    ''' script identifier when it selects that node in the browser.
    ''' </summary>
    Public SelectedNode_Id As String
    Public Condensed As Boolean
    ''' <summary>
    ''' When True, HTML leaves out the stylesheet link, the script block, the leading marker comment
    ''' and the selection script. The output is then a bare fragment that ob_tm can write in place
    ''' of a "Loading ..." placeholder.
    ''' </summary>
    Public NodeSubTree As Boolean

    ''' <summary>
    ''' Set by HTML before AddContent runs, because AddContent copies it into every node's text
    ''' cell.
    ''' </summary>
    Private SelectAttrib As String
    Private ArrayContent() As String
    ''' <summary>
    ''' Has two roles. Between renders it counts the nodes, and HTML uses that count to size
    ''' ArrayContent. During HTML it is the next free slot in ArrayContent.
    ''' </summary>
    Private IndexArrayContent As Long

    ''' <summary>
    ''' ParentId and Id are element names. Adding a top-level node therefore means ParentId "root",
    ''' and Id must be a valid XML name for CreateElement to accept it.
    ''' </summary>
    Public Sub Add(ByVal ParentId, ByVal Id, ByVal TextOrHTML, Optional ByVal Expanded = False, Optional ByVal ImgSrc = "folder.gif", Optional ByVal sNodeSubTreeURL = "")

        Dim NodeList As XmlNodeList
        Dim ExpandBitValue As String

        If Expanded = True Then
            ExpandBitValue = "1"
        Else
            ExpandBitValue = "0"
        End If

        ' Starts from the document element so that the parent lookup below can search the whole
        ' document.
        XmlNode_Current = XmlDocumentTree.DocumentElement
        If Not XmlNode_ParentFound Is Nothing Then XmlNode_ParentFound = Nothing

        '''''' getting parent node...
        NodeList = XmlDocumentTree.GetElementsByTagName(ParentId)
        ' GetElementsByTagName returns matches in document order, so if two elements share a name
        ' the first one is the parent. An empty list gives Nothing here, and the node is then
        ' silently not added.
        XmlNode_ParentFound = NodeList(0)
        If XmlNode_ParentFound Is Nothing Then
            Exit Sub
        End If

        '''''' creating node...
        XmlNodeRoot = XmlDocumentTree.CreateElement(Id)
        ' The attributes must be set in the order html, img, exp, url. AddContent and the
        ' expansion loop in HTML read them by position 0 to 3, not by name.
        XmlNodeRoot.SetAttribute("html", TextOrHTML)
        XmlNode_Current = XmlNode_ParentFound.AppendChild(XmlNodeRoot)
        XmlNodeRoot.SetAttribute("img", ImgSrc)
        XmlNode_Current = XmlNode_ParentFound.AppendChild(XmlNodeRoot)
        XmlNodeRoot.SetAttribute("exp", ExpandBitValue)
        XmlNode_Current = XmlNode_ParentFound.AppendChild(XmlNodeRoot)
        XmlNodeRoot.SetAttribute("url", sNodeSubTreeURL)
        XmlNode_Current = XmlNode_ParentFound.AppendChild(XmlNodeRoot)

        ' Each added node is counted once. HTML reserves two array slots per counted node.
        IndexArrayContent = IndexArrayContent + 1

        If Not NodeList Is Nothing Then NodeList = Nothing

    End Sub

    ''' <summary>
    ''' Writes the markup for every child of XmlNode_Passed into ArrayContent and recurses into
    ''' nodes that have children, so each node's rows sit inside its parent's hidden or shown table.
    ''' XmlNodes is the child list of XmlNode_Passed, so the loop count and the ChildNodes index
    ''' refer to the same nodes.
    ''' </summary>
    Private Sub AddContent(ByVal XmlNodes As XmlNodeList, ByVal XmlNode_Passed As XmlNode)

        Dim XmlNode_Parent As XmlNode
        Dim NodeList As XmlNodeList
        Dim iLoop As Integer
        Dim NodeHTML As String
        Dim ImgSrc As String
        Dim ExpandImage As String
        Dim ShowChildren As String
        Dim sURL As String
        Dim idAttrib As String
        Dim Img As String

        ' Each node fills exactly two slots, whichever branch it takes. This keeps the node count
        ' times two in HTML's ReDim enough for the node markup.
        For iLoop = 0 To XmlNodes.Count - 1
            XmlNode_Parent = XmlNode_Passed.ChildNodes(iLoop)

            '' node details: html, expanded, icon, url
            NodeHTML = XmlNode_Parent.Attributes(0).Value
            ' Reads by position: index 0 is html, 1 is img, 2 is exp and 3 is url. XML loaded from
            ' a file or string must keep this attribute order on every node.
            ExpandImage = XmlNode_Parent.Attributes(2).Value
            ImgSrc = XmlNode_Parent.Attributes(1).Value
            sURL = XmlNode_Parent.Attributes(3).Value
            ' A node with an empty img attribute falls back to the default folder icon, which
            ' matches Add's default.
            If ImgSrc = "" Or IsDBNull(ImgSrc) Then
                ImgSrc = "folder.gif"
            End If

            ' The element name becomes the HTML id of the node's text cell. The client selection
            ' script reads this id back as selected_node_id.
            idAttrib = "id=" & XmlNode_Parent.Name & " "
            ' For example, exp "1" gives the minus.gif toggle and display:block for the child
            ' table, while exp "0" gives plusik.gif and display:none. The client ob_wk recognises
            ' these two states by the last eight characters of the image source.
            If ExpandImage = "1" Then
                ExpandImage = "minus"
                ShowChildren = "block"
            Else
                ExpandImage = "plusik"
                ShowChildren = "none"
            End If

            NodeList = XmlNode_Parent.ChildNodes

            ' When icons are shown, the icon cell comes before the text cell in the row. HTML
            ' accounts for this when it picks childNodes index 1 instead of 0 in ob_ft.
            If ShowIcons Then
                Img = "<td class=ob_ic><img class=ob_ic src='" & TreeIcons_Path & "/" & ImgSrc & "'></td>"
            Else
                Img = ""
            End If

            ' A node with element children wins over its url. The url is only used for a childless
            ' node, whose children the browser fetches later.
            If NodeList.Count > 0 Then

                '' node with children
                ArrayContent(IndexArrayContent) = "<tr><td class=ob_ic><img class=ob_ic src='" & TreeStyle_Path & "/" & ExpandImage & _
                                                  ".gif' onclick=""ob_wk(this, '')""></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr>" & _
                                                  Img & "<td " & idAttrib & SelectAttrib & "class=ob_td>" & NodeHTML & _
                                                  "</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:" & ShowChildren & ";"">"
                ' The opening slot is filled before recursing, so the children's rows land between
                ' this opening markup and the closing markup written after the call.
                IndexArrayContent = IndexArrayContent + 1

                '' here is where it all comes together...
                AddContent(NodeList, XmlNode_Parent)

                '' child nodes closing statement
                ArrayContent(IndexArrayContent) = "</table></td></tr>"
                IndexArrayContent = IndexArrayContent + 1

            ElseIf NodeList.Count = 0 And sURL = "" Then

                '' the simple node statement
                If ShowIcons Then
                    ' A childless node has no toggle, so this cell only keeps the text aligned
                    ' with sibling rows that do have one.
                    ArrayContent(IndexArrayContent) = "<tr><td class=ob_ic>&nbsp;</td>"
                Else
                    ArrayContent(IndexArrayContent) = "<tr><td class=ob_ic><img class=ob_ic src='" & TreeStyle_Path & "/n.gif'></td>"
                End If
                IndexArrayContent = IndexArrayContent + 1

                ' The second of the leaf's two slots closes its row, keeping the
                ' two-slots-per-node count.
                ArrayContent(IndexArrayContent) = "<td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr>" & _
                                                  Img & "<td " & idAttrib & SelectAttrib & "class=ob_td>" & NodeHTML & "</td></tr></table></td></tr>"
                IndexArrayContent = IndexArrayContent + 1

            ElseIf NodeList.Count = 0 And sURL <> "" Then

                '' node whose children are loaded on demand
                If ShowIcons Then
                    Img = "<td class=ob_ic><img class=ob_ic src='" & TreeIcons_Path & "/" & ImgSrc & "'></td>"
                Else
                    Img = ""
                End If

                ' This advance leaves one slot unfilled and Nothing, which Join turns into no
                ' text. The node still uses two slots, like the other branches.
                IndexArrayContent = IndexArrayContent + 1
                ' The toggle passes sURL to ob_wk, and the hidden placeholder table holding
                ' "Loading ..." is what ob_tm later replaces with the fetched markup. ob_wk also
                ' checks that text, so the fetch happens only once.
                ArrayContent(IndexArrayContent) = "<tr><td class=ob_ic><img class=ob_ic src='" & TreeStyle_Path & "/plusik.gif' onclick=""ob_wk(this, '" & sURL & _
                                                  "')""></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr>" & _
                                                  Img & "<td " & idAttrib & SelectAttrib & "class=ob_td>" & NodeHTML & _
                                                  "</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:NONE;"">" & _
                                                  "<TR>" & _
                                                  "<TD class=ob_td style=""color:#666666;"">Loading ...</TD>" & _
                                                  "</TR>" & _
                                                  "</table></td></tr>"
                IndexArrayContent = IndexArrayContent + 1

            End If

        Next iLoop

        If Not XmlNode_Parent Is Nothing Then XmlNode_Parent = Nothing
        If Not NodeList Is Nothing Then NodeList = Nothing

    End Sub

    Public Sub New()
        XmlDocumentTree = New XmlDocument
        ' Sets up the empty wrapper that Add and HTML expect: the document element, with "root" as
        ' its first child.
        XmlDocumentTree.LoadXml("<XML type=""text/xml""><root></root></XML>")

        ShowIcons = True
        TreeIcons_Path = "/tree"
        TreeStyle_Path = "/tree/treeStyle_Explorer"
        SelectedNode_Border = "1px solid #666666"
        SelectedNode_Background_Color = "ccddee"
        SelectedNode_Enable = True
        Condensed = False
        NodeSubTree = False
    End Sub

    Public Sub XML_WriteToFile(ByVal PathFile)
        ' A Nothing or empty path does nothing instead of saving.
        If IsDBNull(PathFile) Or PathFile = "" Then Exit Sub
        XmlDocumentTree.Save(PathFile)
    End Sub

    Public Sub XML_LoadFromFile(ByVal PathFile)
        If IsDBNull(PathFile) Or PathFile = "" Then Exit Sub
        XmlDocumentTree.Load(PathFile)
        ' Counts every element, including the XML and root wrappers. This only makes HTML's buffer
        ' two slots larger than the node count needs.
        IndexArrayContent = XmlDocumentTree.GetElementsByTagName("*").Count
    End Sub

    Public Function XML_WriteToString() As String
        ' Returns the markup of the whole document, wrappers included, so XML_LoadFromString can
        ' read it back in the same shape.
        XML_WriteToString = XmlDocumentTree.OuterXml
    End Function

    Public Sub XML_LoadFromString(ByVal strXML)
        If IsDBNull(strXML) Or strXML = "" Then Exit Sub
        XmlDocumentTree.LoadXml(strXML)
        ' Resets the node count from the loaded content so that the next HTML call sizes its
        ' buffer for the new tree.
        IndexArrayContent = XmlDocumentTree.GetElementsByTagName("*").Count
    End Sub

    ''' <summary>
    ''' Builds the page markup in ArrayContent piece by piece and joins it once at the end. The
    ''' order is: optional stylesheet and scripts, the outer divs and table, the recursive node
    ''' rows, closing tags, and the optional selection script.
    ''' </summary>
    Public Function HTML() As String

        Dim NodeList As XmlNodeList
        Dim i As Integer

        ' The buffer holds two slots per node plus thirty. The fixed pieces outside the node rows
        ' use at most fifteen slots. For example, three added nodes give an upper bound of 36,
        ' which leaves 37 slots for 21 used entries.
        ReDim ArrayContent(IndexArrayContent * 2 + 30)
        IndexArrayContent = 0

        '' do some styling adjustments
        Dim Style_Width_ScrollWider As String = "", Style_Width As String = "", Style_Height As String = ""
        Dim Style_BackgroundImage As String = "", Style_BackgroundColor As String = ""
        If Width_ScrollWider <> "" Then
            Style_Width_ScrollWider = " style=""width:" & Width_ScrollWider & ";"""
        End If
        ' Width_ScrollWider only takes effect together with Width. For example, Width "200px" and
        ' Width_ScrollWider "400px" make a 200px scrolling outer div around a 400px inner div,
        ' which gives horizontal scrolling.
        If Width = "" Then
            Style_Width_ScrollWider = ""
        Else
            Style_Width = "width:" & Width & "; "
        End If
        If Height <> "" Then
            Style_Height = "height:" & Height & "; "
        End If
        If BackgroundImage <> "" Then
            Style_BackgroundImage = "background-image: url('" & BackgroundImage & "'); "
        End If
        If BackgroundColor <> "" Then
            Style_BackgroundColor = "background:" & BackgroundColor & "; "
        End If

        ' Without this attribute the text cells get no click handler, and clicking a node selects
        ' nothing.
        If SelectedNode_Enable Then
            SelectAttrib = "onclick='ob_ft(this)' "
        Else
            SelectAttrib = ""
        End If

        ' The script is written only for full pages. Sub-tree fragments rely on the functions
        ' already defined by the page that loads them.
        If Not NodeSubTree Then

            '' script binding
            ArrayContent(IndexArrayContent) = vbCrLf & _
                                              "<!--   ASP TreeView component   http://www.component-vendor.example   -->" & vbCrLf & _
                                              "" & vbCrLf & _
                                              "<LINK REL=stylesheet HREF=""" & TreeStyle_Path & "/obout_treeview.css"" > " & vbCrLf
            IndexArrayContent = IndexArrayContent + 1

            ' ob_wk toggles the child table next to the clicked image and swaps the image between
            ' minus and plusik. For a node with a url it stores the url and image in globals and
            ' calls ob_tm after 100 ms, but only while the placeholder still reads "Loading ...".
            ArrayContent(IndexArrayContent) = "<SCRIPT LANGUAGE=""JavaScript"">" & vbCrLf & _
                                              "<!--" & vbCrLf & _
                                              "var op2, ob_tb, ob_url, selected_node_id;" & vbCrLf & _
                                              "function ob_wk(os, url) {" & vbCrLf & _
                                              "    var ot = os.parentNode.nextSibling.firstChild.nextSibling;" & vbCrLf & _
                                              "    var lensrc = (os.src.length - 8);" & vbCrLf & _
                                              "    var s = os.src.substr(lensrc, 8);" & vbCrLf & _
                                              "    if (s == ""inus.gif"") {" & vbCrLf & _
                                              "        ot.style.display = ""none"";" & vbCrLf & _
                                              "        os.src = """ & TreeStyle_Path & "/plusik.gif"";" & vbCrLf & _
                                              "    }" & vbCrLf & _
                                              "    if (s == ""usik.gif"") {" & vbCrLf & _
                                              "        ot.style.display = ""block"";" & vbCrLf & _
                                              "        os.src = """ & TreeStyle_Path & "/minus.gif"";" & vbCrLf & _
                                              "    if (url != """") {" & vbCrLf & _
                                              "        var s = os.parentNode.nextSibling.firstChild.nextSibling.innerText;" & vbCrLf & _
                                              "        if (s != ""Loading ..."") {" & vbCrLf & _
                                              "            return;" & vbCrLf & _
                                              "        }" & vbCrLf & _
                                              "        ob_url = url;" & vbCrLf & _
                                              "        ob_tb = os;" & vbCrLf & _
                                              "        window.setTimeout(""ob_tm()"", 100);" & vbCrLf & _
                                              "    }" & vbCrLf & _
                                              "    }" & vbCrLf & _
                                              "}" & vbCrLf & _
                                              "" & vbCrLf
            IndexArrayContent = IndexArrayContent + 1

            ' ob_tm makes a synchronous GET request to the stored url and writes the response in
            ' place of the placeholder table. The response is expected to be markup from another
            ' instance rendered with NodeSubTree set.
            ArrayContent(IndexArrayContent) = "function ob_tm() {" & vbCrLf & _
                                              vbTab & "var xmlhttp = new ActiveXObject(""Microsoft.XMLHTTP"");" & vbCrLf & _
                                              vbTab & "xmlhttp.open(""GET"", ob_url, false);" & vbCrLf & _
                                              vbTab & "xmlhttp.send("""");" & vbCrLf & _
                                              vbTab & "ob_tb.parentNode.nextSibling.firstChild.nextSibling.outerHTML = xmlhttp.responseText;" & vbCrLf & _
                                              "}" & vbCrLf & _
                                              "" & vbCrLf
            IndexArrayContent = IndexArrayContent + 1

            ' ob_ft climbs from the clicked cell to its enclosing ob_zz table. It clears the
            ' previous selection's background and then highlights the new one.
            ArrayContent(IndexArrayContent) = "function ob_ft(e) {" & vbCrLf & _
                                              "    if (e.tagName == ""TABLE"" && e.className == ""ob_zz"") {" & vbCrLf & _
                                              "        if (typeof op2 != ""undefined"") {" & vbCrLf & _
                                              "            op2.style.backgroundColor = ""transparent"";" & vbCrLf
            IndexArrayContent = IndexArrayContent + 1

            ' In condensed mode, selection changes only the background, with no border or margin
            ' adjustments.
            If Not Condensed Then
                ArrayContent(IndexArrayContent) = "            op2.style.border = ""0px solid #999999"";" & vbCrLf & _
                                                  "            op2.style.margin = ""1px"";" & vbCrLf
                IndexArrayContent = IndexArrayContent + 1
            End If

            ArrayContent(IndexArrayContent) = "        }" & vbCrLf & _
                                              "        e.style.backgroundColor = """ & SelectedNode_Background_Color & """;" & vbCrLf
            IndexArrayContent = IndexArrayContent + 1

            If Not Condensed Then
                ArrayContent(IndexArrayContent) = "        e.style.border = """ & SelectedNode_Border & """;" & vbCrLf & _
                                                  "        e.style.margin = ""0px"";" & vbCrLf
                IndexArrayContent = IndexArrayContent + 1
            End If

            ' Chooses which cell of the node's row holds the id. With icons, cell 0 is the icon
            ' and cell 1 is the text.
            If ShowIcons Then
                i = 1
            Else
                i = 0
            End If

            ArrayContent(IndexArrayContent) = "        op2 = e;" & vbCrLf & _
                                              "        selected_node_id = e.firstChild.firstChild.childNodes[" & i & "].id;" & vbCrLf & _
                                              "    }" & vbCrLf & _
                                              "    else {" & vbCrLf & _
                                              "        ob_ft(e.parentNode);" & vbCrLf & _
                                              "    }" & vbCrLf & _
                                              "}" & vbCrLf & _
                                              "" & vbCrLf
            IndexArrayContent = IndexArrayContent + 1

            ' ob_os climbs parent by parent until it finds an element whose position six levels up
            ' starts with an expand or collapse image. It then clicks that image to toggle the
            ' branch.
            ArrayContent(IndexArrayContent) = "function ob_os(e){" & vbCrLf & _
                                              "    var os = e.parentNode.parentNode.parentNode.parentNode.parentNode.parentNode.firstChild.firstChild;" & vbCrLf & _
                                              "    if (os != null) {" & vbCrLf & _
                                              "    if ((typeof os != ""undefined"") && (os.tagName == ""IMG"")) {" & vbCrLf & _
                                              "        var lensrc = (os.src.length - 8);" & vbCrLf & _
                                              "        var s = os.src.substr(lensrc, 8);" & vbCrLf & _
                                              "        if ((s == ""inus.gif"") || (s == ""usik.gif"")) {" & vbCrLf & _
                                              "            e.parentNode.parentNode.parentNode.parentNode.parentNode.parentNode.firstChild.firstChild.click();" & vbCrLf & _
                                              "        }" & vbCrLf & _
                                              "    }" & vbCrLf & _
                                              "    else {" & vbCrLf & _
                                              "        ob_os(e.parentNode);" & vbCrLf & _
                                              "    }" & vbCrLf & _
                                              "}}" & vbCrLf & _
                                              "" & vbCrLf & _
                                              "//-->" & vbCrLf & _
                                              "</SCRIPT>" & vbCrLf
            IndexArrayContent = IndexArrayContent + 1

        End If

        '' expanding all parents of the selected node
        If SelectedNode_Id <> "" Then
            ' Marks every ancestor of the selected node as expanded so the selected node is
            ' visible when the page loads. The loop stops at "root", and a name that is not found
            ' skips the loop entirely.
            NodeList = XmlDocumentTree.GetElementsByTagName(SelectedNode_Id)
            XmlNode_Passed_Id = NodeList(0)
            Do While Not XmlNode_Passed_Id Is Nothing
                XmlNode_ParentFound = XmlNode_Passed_Id.ParentNode
                If XmlNode_ParentFound.Name = "root" Then Exit Do
                ' Position 2 is the exp attribute. This change is made to the stored document
                ' itself, so it remains in any later XML_WriteToFile or XML_WriteToString call.
                XmlNode_ParentFound.Attributes(2).Value = "1"
                XmlNode_Passed_Id = XmlNode_ParentFound
                XmlNode_ParentFound = Nothing
            Loop
            If Not XmlNode_Passed_Id Is Nothing Then XmlNode_Passed_Id = Nothing
            If Not XmlNode_ParentFound Is Nothing Then XmlNode_ParentFound = Nothing
            If Not NodeList Is Nothing Then NodeList = Nothing
        End If

        '' reading the XML and storing each HTML node content in the array
        XmlNode_Passed_Id = XmlDocumentTree.DocumentElement().ChildNodes(0)
        ' Rendering starts from the children of the document element's first child, which is
        ' "root" in the shape set up by New.
        NodeList = XmlDocumentTree.DocumentElement().ChildNodes(0).ChildNodes
        If Not NodeSubTree Then
            ArrayContent(IndexArrayContent) = vbCrLf & _
                                              "<!--   ASP TreeView component   http://www.component-vendor.example   -->" & vbCrLf & _
                                              "" & vbCrLf
            IndexArrayContent = IndexArrayContent + 1
        End If

        '' Configure and add to array: Style, DIV, TABLE definition strings
        Dim ArrayDefineStyle(4) As String
        ' The empty style parts contribute nothing, so only the settings that are filled in appear
        ' in the div's style attribute.
        ArrayDefineStyle(0) = "<div id=""divTree"" name=""divTree"" style="""
        ArrayDefineStyle(1) = Style_BackgroundColor
        ArrayDefineStyle(2) = Style_BackgroundImage
        ArrayDefineStyle(3) = Style_Width
        ArrayDefineStyle(4) = Style_Height
        ArrayContent(IndexArrayContent) = String.Concat(ArrayDefineStyle) & "overflow:auto;""><div" & Style_Width_ScrollWider & _
                                          "><table cellspacing=0 cellpadding=0 border=0 style=""display:block;"">"
        IndexArrayContent = IndexArrayContent + 1

        '' recursive method
        AddContent(NodeList, XmlNode_Passed_Id)

        ' Closes the top table, after the recursion has written all node rows.
        ArrayContent(IndexArrayContent) = "</table>"
        IndexArrayContent = IndexArrayContent + 1
        ArrayContent(IndexArrayContent) = "</div></div>" & vbCrLf
        IndexArrayContent = IndexArrayContent + 1

        '' selecting the node on the client
        If SelectedNode_Id <> "" And Not NodeSubTree Then
            ' The id is written as a bare script identifier. The browser resolves it to the
            ' element with that id, and ob_ft then selects it.
            ArrayContent(IndexArrayContent) = "<SCRIPT LANGUAGE=""JavaScript""><!--" & vbCrLf & _
                                              "ob_ft(" & SelectedNode_Id & ");" & vbCrLf & _
                                              "//--></script>" & vbCrLf
            IndexArrayContent = IndexArrayContent + 1
        End If

        If Not NodeList Is Nothing Then NodeList = Nothing

        ' This last slot is filled without advancing the index, and any unused slots are Nothing,
        ' so Join adds nothing for them.
        ArrayContent(IndexArrayContent) = vbCrLf & _
                                          "<!--   ASP TreeView component   http://www.component-vendor.example   -->" & vbCrLf & _
                                          "" & vbCrLf

        ''  finalize output string
        HTML = Join(ArrayContent, "")

    End Function

End Class
