''' <summary>
''' Checks Tree's output by matching exact fragments of HTML() and by comparing XML and HTML before
''' and after changes. Every test builds its own tree from Sample or New, so no state is shared
''' between tests. The tests cover rendering, look properties, switches that leave markup out,
''' selection, URL nodes and subtree fragments, and XML round trips through strings and files.
''' </summary>
Public Class TreeTests

    ' a three-level tree: "a" expanded, "b" collapsed, "c" with an icon of its own
    Private Shared Function Sample() As Tree
        Dim t As New Tree()
        ' True expands "a"; "b" stays collapsed by default; "c" sets its own icon while the others
        ' fall back to folder.gif.
        t.Add("root", "a", "Alpha", True)
        t.Add("a", "b", "Beta")
        t.Add("b", "c", "Gamma", False, "doc.gif")
        Return t
    End Function

    ''' <summary>
    ''' This is the opening shared by every node row, up to the icon path, so tests add just the
    ''' icon's file name after it.
    ''' </summary>
    Private Const Row As String = "<table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr><td class=ob_ic><img class=ob_ic src='/tree/"

    <Fact>
    Public Sub Job1_RendersNestedNodesWithExpandersAndIcons()
        Dim html = Sample().HTML()
        ' Expanded "a" gets minus.gif and a display:block child table; collapsed "b" gets
        ' plusik.gif; the empty second argument of ob_wk means the node has no URL.
        Assert.Contains("<img class=ob_ic src='/tree/treeStyle_Explorer/minus.gif' onclick=""ob_wk(this, '')""></td><td>" & Row &
                        "folder.gif'></td><td id=a onclick='ob_ft(this)' class=ob_td>Alpha</td></tr></table>" &
                        "<table cellspacing=0 cellpadding=0 border=0 style=""display:block;""><tr><td class=ob_ic><img class=ob_ic src='/tree/treeStyle_Explorer/plusik.gif'", html)
        ' Leaf "c" has a &nbsp; cell instead of an expander, and the closing tags shut the nested
        ' tables and both divs.
        Assert.Contains("class=ob_td>Beta</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:none;""><tr><td class=ob_ic>&nbsp;</td><td>" & Row &
                        "doc.gif'></td><td id=c onclick='ob_ft(this)' class=ob_td>Gamma</td></tr></table></td></tr></table></td></tr></table></td></tr></table></div></div>", html)
    End Sub

    <Fact>
    Public Sub Job1_AddUnderMissingParentAddsNothing()
        Dim t = Sample()
        Dim before = t.XML_WriteToString()
        ' "nowhere" is not a node, so Add silently does nothing and the XML stays equal.
        t.Add("nowhere", "x", "X")
        Assert.Equal(before, t.XML_WriteToString())
    End Sub

    <Fact>
    Public Sub Job2_LookPropertiesReachTheOutput()
        Dim t = Sample()
        t.BackgroundColor = "red" : t.BackgroundImage = "bg.gif" : t.Width = "200px" : t.Height = "300px" : t.Width_ScrollWider = "400px"
        t.TreeIcons_Path = "/icons" : t.TreeStyle_Path = "/style"
        t.SelectedNode_Border = "2px dotted blue" : t.SelectedNode_Background_Color = "yellow"
        Dim html = t.HTML()
        Assert.Contains("<div id=""divTree"" name=""divTree"" style=""background:red; background-image: url('bg.gif'); width:200px; height:300px; overflow:auto;""><div style=""width:400px;"">", html)
        Assert.Contains("<LINK REL=stylesheet HREF=""/style/", html)
        Assert.Contains("src='/style/minus.gif'", html)
        Assert.Contains("src='/icons/doc.gif'", html)
        Assert.Contains("e.style.backgroundColor = ""yellow"";", html)
        Assert.Contains("e.style.border = ""2px dotted blue"";", html)
        ' With icons shown, the node's id cell is the second child of its row.
        Assert.Contains("childNodes[1].id", html)
    End Sub

    <Fact>
    Public Sub Job2_SwitchesLeaveTheirPartsOut()
        Dim t = Sample()
        t.ShowIcons = False : t.SelectedNode_Enable = False : t.Condensed = True : t.Width_ScrollWider = "400px"
        Dim html = t.HTML()
        Assert.DoesNotContain("folder.gif", html)
        Assert.Contains("<tr><td class=ob_ic><img class=ob_ic src='/tree/treeStyle_Explorer/n.gif'></td><td><table cellspacing=0 cellpadding=0 border=0 class=ob_zz><tr><td id=c class=ob_td>Gamma", html)
        ' Without icons, the id cell moves to index 0 because the icon cell is gone.
        Assert.Contains("childNodes[0].id", html)
        Assert.DoesNotContain("onclick='ob_ft(this)'", html)
        Assert.DoesNotContain(".style.border", html)
        Assert.DoesNotContain(".style.margin", html)
        ' The inner div has no width here, even though Width_ScrollWider is set.
        Assert.Contains("overflow:auto;""><div><table", html)
    End Sub

    <Fact>
    Public Sub Job3_SelectedNodeOpensItsAncestorsAndIsSelectedOnThePage()
        Dim t = Sample()
        t.SelectedNode_Id = "c"
        Dim html = t.HTML()
        ' Selecting "c" opens the collapsed "b", so no child table stays hidden.
        Assert.DoesNotContain("display:none;", html)
        Assert.Contains("<SCRIPT LANGUAGE=""JavaScript""><!--" & vbCrLf & "ob_ft(c);", html)
    End Sub

    <Fact>
    Public Sub Job5_UrlNodeRendersClosedAndSubTreeIsABareFragment()
        Dim t As New Tree()
        ' Although it is marked expanded, a node with a URL renders closed, with a hidden "Loading
        ' ..." placeholder.
        t.Add("root", "u", "Remote", True, "folder.gif", "/subtree")
        Dim html = t.HTML()
        Assert.Contains("src='/tree/treeStyle_Explorer/plusik.gif' onclick=""ob_wk(this, '/subtree')""></td>", html)
        Assert.Contains("style=""display:NONE;""><TR><TD class=ob_td style=""color:#666666;"">Loading ...</TD></TR></table>", html)

        Dim subTree = Sample()
        subTree.NodeSubTree = True
        subTree.SelectedNode_Id = "c"
        html = subTree.HTML()
        Assert.StartsWith("<div id=""divTree""", html)
        ' A fragment leaves out the selection script even when SelectedNode_Id is set.
        Assert.DoesNotContain("<SCRIPT", html)
        Assert.DoesNotContain("<LINK", html)
    End Sub

    <Fact>
    Public Sub Job6_XmlStringRoundTrip()
        Dim t As New Tree()
        t.XML_LoadFromString(Sample().XML_WriteToString())
        Assert.Equal(Sample().HTML(), t.HTML())
        ' Loading an empty string leaves the tree as it was, so "c" still exists for the next Add.
        t.XML_LoadFromString("")
        t.Add("c", "d", "Delta")
        Assert.Contains("class=ob_td>Gamma</td></tr></table><table cellspacing=0 cellpadding=0 border=0 style=""display:none;""><tr><td class=ob_ic>&nbsp;</td><td>" & Row &
                        "folder.gif'></td><td id=d onclick='ob_ft(this)' class=ob_td>Delta", t.HTML())
    End Sub

    <Fact>
    Public Sub Job7_XmlFileRoundTrip()
        Dim path = IO.Path.GetTempFileName()
        Try
            Sample().XML_WriteToFile(path)
            Dim t As New Tree()
            t.XML_LoadFromFile(path)
            ' Empty paths do nothing and do not throw, so the tree loaded from the file survives
            ' both calls.
            t.XML_LoadFromFile("")
            t.XML_WriteToFile("")
            Assert.Equal(Sample().HTML(), t.HTML())
            t.Add("c", "d", "Delta")
            Assert.Contains("id=d onclick='ob_ft(this)' class=ob_td>Delta", t.HTML())
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

End Class
