' Converts the data folder beside the executable from an older layout to a newer one, keeping the
' old copy as data.bkp, then offers to start the main program. The form's timer defers the work
' until after loading; BeginUpdate then reads the backed-up MyBlogs.txt, rebuilds it into NewDoc
' through AddBlog and AddFeed, and writes per-blog and per-feed folders and files along the way,
' with CopyCats filling each WordPress blog's category file through CatDoc. CashLinks.dat is
' written last and acts as the completion marker: a later run that finds it only launches the
' program, and a failure before it restores the backup. NewDoc must be loaded with its root before
' AddBlog or AddFeed run, because both append to its DocumentElement.
Option Strict On
Imports System.IO
Imports System.Xml
Imports System.Text

Public Class Form1
    ''' <summary>
    ''' Folder of the running executable, set at the start of BeginUpdate; every path in the form,
    ''' including those built in CopyCats, depends on it being set first.
    ''' </summary>
    Dim HomeDir As String
    ''' <summary>
    ''' Holds the new MyBlogs.txt while it is built; AddBlog and AddFeed append under its root and
    ''' BeginUpdate saves it once after both loops.
    ''' </summary>
    Dim NewDoc As New XmlDocument
    ''' <summary>
    ''' Reused for every blog; CopyCats reloads it from a freshly written empty file on each call,
    ''' so one blog's categories never carry into the next.
    ''' </summary>
    Dim CatDoc As New XmlDocument

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starting the timer instead of working here lets Load finish and the form show its label
        ' and progress bar before the upgrade begins.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled first so the tick fires only once; BeginUpdate runs on the UI thread, which is
        ' why it calls Me.Refresh after each status change.
        Timer1.Enabled = False
        BeginUpdate()
        Me.Close()
    End Sub

    Private Sub BeginUpdate()
        ' All later paths are built by appending backslash-separated names to this folder.
        HomeDir = Path.GetDirectoryName(Application.ExecutablePath)

        'incase update is run more than once
        If File.Exists(HomeDir & "\data\CashLinks.dat") Then
            ' The marker exists only after a finished upgrade, so this path starts the main
            ' executable and leaves data untouched; going on would replace data.bkp with
            ' already-converted data.
            Process.Start(HomeDir & "\Auto Blogging.exe")

            Exit Sub
        End If

        LblUpdStatus.Text = "Backing up old database..!"
        ProgressBar1.Value = 1
        Me.Refresh()

        Try
            If Directory.Exists(HomeDir & "\data") Then
                ' An older backup is removed recursively first because Directory.Move fails when
                ' the destination already exists.
                If Directory.Exists(HomeDir & "\data.bkp") Then
                    Directory.Delete(HomeDir & "\data.bkp", True)
                End If
                Directory.Move(HomeDir & "\data", HomeDir & "\data.bkp")
                ' The emptied data folder receives only the newly generated files from here on.
                Directory.CreateDirectory(HomeDir & "\data")
            Else
                MsgBox("Could not find the data folder. Please check if your in the right folder or contact: support@helpdesk.example")
                Me.Close()
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            ' The backup did not finish, so nothing may be written into the data folder.
            Exit Sub
        End Try

        Dim OldDoc As New XmlDocument
        Dim Bnodes As XmlNodeList
        Dim Fnodes As XmlNodeList
        Dim BNode As XmlNode
        Dim FNode As XmlNode


        Try
            LblUpdStatus.Text = "Creating New database..!"
            ProgressBar1.Value = 10
            Me.Refresh()
            'First we create a new blogs file
            File.WriteAllText(HomeDir & "\data\MyBlogs.txt", _
            "<?xml version=""1.0"" encoding=""utf-8""?>" & vbNewLine & _
            "<Blogs>" & vbNewLine & _
            "</Blogs>")
            ' The skeleton is written and loaded so NewDoc has a Blogs root for AddBlog and
            ' AddFeed to append to; the same path is overwritten by the save after both loops.
            NewDoc.Load(HomeDir & "\data\MyBlogs.txt")

            LblUpdStatus.Text = "Adding Blogs..!"
            ProgressBar1.Value = 20
            Me.Refresh()
            'Second we copy the old blog info
            OldDoc.Load(HomeDir & "\data.bkp\MyBlogs.txt")
            ' GetElementsByTagName finds Blog elements at any depth under the old root, not only
            ' its direct children.
            Bnodes = OldDoc.DocumentElement.GetElementsByTagName("Blog")
            For Each BNode In Bnodes
                ' Each blog has its own Try: a missing attribute makes ItemOf return Nothing and
                ' .Value throw, and a non-numeric Interval makes CInt throw, so that blog is
                ' reported and skipped while the loop continues.
                Try
                    ' The folder is made before the type check, so a blog of any other type still
                    ' gets a folder but no Blog node; CopyCats needs this folder to exist.
                    Directory.CreateDirectory(HomeDir & "\data\" & BNode.Attributes.ItemOf("Name").Value)
                    If BNode.Attributes.ItemOf("Type").Value = "WordPress" Then
                        AddBlog(BNode.Attributes.ItemOf("Name").Value, _
                                "WordPress", _
                                BNode.Attributes.ItemOf("BlogURL").Value, _
                                BNode.Attributes.ItemOf("User").Value, _
                                BNode.Attributes.ItemOf("Pass").Value, _
                                CInt(BNode.Attributes.ItemOf("Interval").Value))
                        ' Only WordPress blogs get a BlogCats.txt; CopyCats catches its own
                        ' errors, so a category problem never removes the blog node just added.
                        CopyCats(BNode.Attributes.ItemOf("Name").Value)
                    ElseIf BNode.Attributes.ItemOf("Type").Value = "Blogger" Then
                        ' Blogger entries also need all four FTP attributes; if any is missing the
                        ' call throws before AddBlog appends, so the blog is left out of NewDoc.
                        AddBlog(BNode.Attributes.ItemOf("Name").Value, _
                                "Blogger", _
                                BNode.Attributes.ItemOf("BlogURL").Value, _
                                BNode.Attributes.ItemOf("User").Value, _
                                BNode.Attributes.ItemOf("Pass").Value, _
                                CInt(BNode.Attributes.ItemOf("Interval").Value), _
                                BNode.Attributes.ItemOf("FtpServer").Value, _
                                BNode.Attributes.ItemOf("FtpUser").Value, _
                                BNode.Attributes.ItemOf("FtpPass").Value, _
                                BNode.Attributes.ItemOf("FtpFolder").Value)
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            Next

            LblUpdStatus.Text = "Adding Feeds..!"
            ProgressBar1.Value = 50
            Me.Refresh()
            'Third we copy the feeds
            Fnodes = OldDoc.DocumentElement.GetElementsByTagName("Feed")
            For Each FNode In Fnodes
                Try
                    ' Feed folder sits inside its blog's folder, e.g. BlogName "Tech" and Name
                    ' "News" give HomeDir\data\Tech\News.
                    Dim Dir As String = HomeDir & "\data\" & FNode.Attributes.ItemOf("BlogName").Value & "\" & FNode.Attributes.ItemOf("Name").Value

                    ' As a precaution we create a blank posts items file
                    ' instead of deleting the posted party. We may wanna
                    ' implement this in the future .. Perhaps to count the
                    ' total number of posts?
                    Directory.CreateDirectory(Dir)
                    File.WriteAllText(Dir & "\FeedItems.txt", _
                    "<?xml version=""1.0"" encoding=""utf-8""?>" & vbNewLine & _
                    "<Items>" & vbNewLine & _
                    "</Items>")

                    ' Next we create a template so the user may add their own watermark / link etc.
                    If CBool(FNode.Attributes.ItemOf("LinkBack").Value) = True Then
                        File.WriteAllText(Dir & "\PosTemplate.txt", _
                        "{article-content}" & vbNewLine & _
                    "<p><a href=""{original-link}"" target=""_blank"" rel=""nofollow"">View the original article here</a></p>")
                    ElseIf CBool(FNode.Attributes.ItemOf("LinkBack").Value) = False Then
                        File.WriteAllText(Dir & "\PosTemplate.txt", _
                        "{article-content}")
                    End If

                    ' The Extract value picks the AddFeed form; an unknown value still leaves the
                    ' folder and both files but adds no Feed node.
                    If FNode.Attributes.ItemOf("Extract").Value = "Proprietary" Then
                        AddFeed(FNode.Attributes.ItemOf("Name").Value, _
                                FNode.Attributes.ItemOf("BlogName").Value, _
                                FNode.Attributes.ItemOf("FeedURL").Value, _
                                "Proprietary", _
                                FNode.Attributes.ItemOf("Remove").Value, _
                                FNode.Attributes.ItemOf("Category").Value, _
                                FNode.Attributes.ItemOf("Translate").Value)
                    ElseIf FNode.Attributes.ItemOf("Extract").Value = "Between" Then
                        ' Only the Between method passes TxtStart and TxtEnd, so only those feeds
                        ' must carry both attributes.
                        AddFeed(FNode.Attributes.ItemOf("Name").Value, _
                                FNode.Attributes.ItemOf("BlogName").Value, _
                                FNode.Attributes.ItemOf("FeedURL").Value, _
                                "Between", _
                                FNode.Attributes.ItemOf("Remove").Value, _
                                FNode.Attributes.ItemOf("Category").Value, _
                                FNode.Attributes.ItemOf("Translate").Value, _
                                FNode.Attributes.ItemOf("TxtStart").Value, _
                                FNode.Attributes.ItemOf("TxtEnd").Value)
                    ElseIf FNode.Attributes.ItemOf("Extract").Value = "FullText" Then
                        AddFeed(FNode.Attributes.ItemOf("Name").Value, _
                                FNode.Attributes.ItemOf("BlogName").Value, _
                                FNode.Attributes.ItemOf("FeedURL").Value, _
                                "FullText", _
                                FNode.Attributes.ItemOf("Remove").Value, _
                                FNode.Attributes.ItemOf("Category").Value, _
                                FNode.Attributes.ItemOf("Translate").Value)
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            Next

            LblUpdStatus.Text = "Saving Database..!"
            ProgressBar1.Value = 75
            Me.Refresh()
            'Save the new data
            NewDoc.Save(HomeDir & "\data\MyBlogs.txt")
            ' Written after the save so it exists only when the new database is complete;
            ' BeginUpdate's first check and its final Catch both key on this file.
            File.WriteAllText(HomeDir & "\data\CashLinks.dat", _
             "<?xml version=""1.0"" encoding=""utf-8""?>" & vbNewLine & _
             "<Items>" & vbNewLine & _
             "</Items>")
            ProgressBar1.Value = 100
            Me.Refresh()
            ' Either answer leads to Me.Close; Yes also starts the main executable from the same
            ' folder.
            If MsgBox("Database upgrade complete! Would you like to start the new application now?", MsgBoxStyle.YesNo) = vbYes Then
                Process.Start(HomeDir & "\Auto Blogging.exe")
            End If

            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            ' An upgrade that ended before its marker puts the original data back, so the next run
            ' starts again from it and does not delete data.bkp, its only copy.
            If Not File.Exists(HomeDir & "\data\CashLinks.dat") Then
                ' The partly built data folder is deleted recursively first because the move back
                ' needs the destination to be absent.
                Directory.Delete(HomeDir & "\data", True)
                Directory.Move(HomeDir & "\data.bkp", HomeDir & "\data")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds one Blog element, sets every attribute, and appends it to NewDoc's root only at the
    ''' end, so a failure part way adds nothing. Interval becomes a range: Int 30 gives tMin "30"
    ''' and tMax "60"; an Int too large to double throws, which the caller's per-blog Try catches.
    ''' LastPost and TimeDiff start empty, and FTP attributes are added only for the Blogger type.
    ''' </summary>
    Private Sub AddBlog(ByVal BlogName As String, ByVal Type As String, ByVal URi As String, ByVal User As String, ByVal Pass As String, ByVal Int As Integer, Optional ByVal Server As String = "", Optional ByVal FtpUser As String = "", Optional ByVal FtpPass As String = "", Optional ByVal Folder As String = "")
        'Save the new blog as a new node
        Dim BlogNode As XmlNode = NewDoc.CreateElement("Blog")
        ' Each attribute is appended empty and then filled through GetNamedItem, since setting an
        ' attribute's InnerText sets its value.
        BlogNode.Attributes.Append(NewDoc.CreateAttribute("Type"))
        BlogNode.Attributes.GetNamedItem("Type").InnerText = Type
        BlogNode.Attributes.Append(NewDoc.CreateAttribute("Name"))
        BlogNode.Attributes.GetNamedItem("Name").InnerText = BlogName
        BlogNode.Attributes.Append(NewDoc.CreateAttribute("BlogURL"))
        BlogNode.Attributes.GetNamedItem("BlogURL").InnerText = URi
        BlogNode.Attributes.Append(NewDoc.CreateAttribute("User"))
        BlogNode.Attributes.GetNamedItem("User").InnerText = User
        BlogNode.Attributes.Append(NewDoc.CreateAttribute("Pass"))
        BlogNode.Attributes.GetNamedItem("Pass").InnerText = Pass
        BlogNode.Attributes.Append(NewDoc.CreateAttribute("tMin"))
        BlogNode.Attributes.GetNamedItem("tMin").InnerText = CStr(Int)
        BlogNode.Attributes.Append(NewDoc.CreateAttribute("tMax"))
        BlogNode.Attributes.GetNamedItem("tMax").InnerText = CStr(Int * 2)
        BlogNode.Attributes.Append(NewDoc.CreateAttribute("LastPost"))
        BlogNode.Attributes.GetNamedItem("LastPost").InnerText = ""
        BlogNode.Attributes.Append(NewDoc.CreateAttribute("TimeDiff"))
        BlogNode.Attributes.GetNamedItem("TimeDiff").InnerText = ""
        If Type = "Blogger" Then
            BlogNode.Attributes.Append(NewDoc.CreateAttribute("FtpServer"))
            BlogNode.Attributes.GetNamedItem("FtpServer").InnerText = Server
            BlogNode.Attributes.Append(NewDoc.CreateAttribute("FtpUser"))
            BlogNode.Attributes.GetNamedItem("FtpUser").InnerText = FtpUser
            BlogNode.Attributes.Append(NewDoc.CreateAttribute("FtpPass"))
            BlogNode.Attributes.GetNamedItem("FtpPass").InnerText = FtpPass
            BlogNode.Attributes.Append(NewDoc.CreateAttribute("FtpFolder"))
            BlogNode.Attributes.GetNamedItem("FtpFolder").InnerText = Folder
        End If
        NewDoc.DocumentElement.AppendChild(BlogNode)
    End Sub

    ''' <summary>
    ''' Builds one Feed element and appends it to NewDoc's root. Proprietary adds Block "0", Between
    ''' adds TxtStart and TxtEnd, FullText adds nothing more, and any other ExMethod gets no Extract
    ''' attribute. Remove, Category and Translate are copied; the rest receive fixed starting
    ''' values. LinkBack is not stored here; it survives only in the feed's PosTemplate.txt.
    ''' </summary>
    Private Sub AddFeed(ByVal FeedName As String, ByVal BlogName As String, ByVal URi As String, ByVal ExMethod As String, ByVal Remove As String, ByVal Category As String, ByVal TransCode As String, Optional ByVal TxtStart As String = "", Optional ByVal TxtEnd As String = "")
        'Save the new feed as a new node
        Dim FeedNode As XmlNode = NewDoc.CreateElement("Feed")
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("Name"))
        FeedNode.Attributes.GetNamedItem("Name").InnerText = FeedName
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("BlogName"))
        FeedNode.Attributes.GetNamedItem("BlogName").InnerText = BlogName
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("FeedURL"))
        FeedNode.Attributes.GetNamedItem("FeedURL").InnerText = URi
        If ExMethod = "Proprietary" Then
            FeedNode.Attributes.Append(NewDoc.CreateAttribute("Extract"))
            FeedNode.Attributes.GetNamedItem("Extract").InnerText = "Proprietary"
            FeedNode.Attributes.Append(NewDoc.CreateAttribute("Block"))
            FeedNode.Attributes.GetNamedItem("Block").InnerText = "0"
        ElseIf ExMethod = "Between" Then
            FeedNode.Attributes.Append(NewDoc.CreateAttribute("Extract"))
            FeedNode.Attributes.GetNamedItem("Extract").InnerText = "Between"
            FeedNode.Attributes.Append(NewDoc.CreateAttribute("TxtStart"))
            FeedNode.Attributes.GetNamedItem("TxtStart").InnerText = TxtStart
            FeedNode.Attributes.Append(NewDoc.CreateAttribute("TxtEnd"))
            FeedNode.Attributes.GetNamedItem("TxtEnd").InnerText = TxtEnd
        ElseIf ExMethod = "FullText" Then
            FeedNode.Attributes.Append(NewDoc.CreateAttribute("Extract"))
            FeedNode.Attributes.GetNamedItem("Extract").InnerText = "FullText"
        End If
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("Remove"))
        FeedNode.Attributes.GetNamedItem("Remove").InnerText = Remove
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("RemBefore"))
        FeedNode.Attributes.GetNamedItem("RemBefore").InnerText = ""
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("Category"))
        FeedNode.Attributes.GetNamedItem("Category").InnerText = Category
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("Tags"))
        FeedNode.Attributes.GetNamedItem("Tags").InnerText = "AUTO"
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("Translate"))
        FeedNode.Attributes.GetNamedItem("Translate").InnerText = TransCode
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("TransUsing"))
        FeedNode.Attributes.GetNamedItem("TransUsing").InnerText = "Bing"
        FeedNode.Attributes.Append(NewDoc.CreateAttribute("RetainLinks"))
        FeedNode.Attributes.GetNamedItem("RetainLinks").InnerText = "False"
        NewDoc.DocumentElement.AppendChild(FeedNode)
    End Sub

    ''' <summary>
    ''' Writes an empty BlogCats.txt in the blog's folder, loads it into CatDoc, reloads the old
    ''' MyBlogCats.txt from the backup on every call, and copies each matching Category before
    ''' saving. Any error is shown here and leaves whatever file was last written.
    ''' </summary>
    Private Sub CopyCats(ByVal BlogName As String)
        Try
            File.WriteAllText(HomeDir & "\data\" & BlogName & "\BlogCats.txt", _
        "<?xml version=""1.0"" encoding=""utf-8""?>" & vbNewLine & _
        "<Blogs>" & vbNewLine & _
        "</Blogs>")
            CatDoc.Load(HomeDir & "\data\" & BlogName & "\BlogCats.txt")

            Dim OldDoc As New XmlDocument
            OldDoc.Load(HomeDir & "\data.bkp\MyBlogCats.txt")
            Dim nodes As XmlNodeList
            Dim node As XmlNode
            Dim BlogCatNode As XmlNode

            nodes = OldDoc.DocumentElement.GetElementsByTagName("Blog")
            For Each node In nodes
                ' Every old Blog element whose Name matches adds its own Category element, in the
                ' old file's order, so a blog with three entries gets three.
                If node.Attributes.ItemOf("Name").Value = BlogName Then
                    BlogCatNode = CatDoc.CreateElement("Blog")
                    BlogCatNode.Attributes.Append(CatDoc.CreateAttribute("Category"))
                    BlogCatNode.Attributes.GetNamedItem("Category").InnerText = node.Attributes.ItemOf("Category").Value
                    CatDoc.DocumentElement.AppendChild(BlogCatNode)
                End If
            Next
            ' Saves over the same path, replacing the empty skeleton written at the start of this
            ' call.
            CatDoc.Save(HomeDir & "\data\" & BlogName & "\BlogCats.txt")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
End Class
