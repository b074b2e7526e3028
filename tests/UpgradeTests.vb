''' <summary>
''' Each test runs PostUpdate.exe as its user does: from a folder of its own that holds the program,
''' the stand-in "Auto Blogging.exe" and the old data, under Mono with MONO_IOMAP=all, on the display
''' that README's test command provides, answering each message box with xdotool.
''' </summary>
Public Class UpgradeTests
    Implements IDisposable

    Private Const StandInStarted As String = "Auto Blogging stand-in started"
    Private ReadOnly HomeDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Run sets this once xdotool finds the update window, and it never clears it, because each
    ''' pass ORs the new result into it.
    ''' </summary>
    Private WindowShown As Boolean

    Public Sub New()
        Directory.CreateDirectory(HomeDir)
        For Each built In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(built, Path.Combine(HomeDir, Path.GetFileName(built)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A recursive delete removes the data, the backup and the copied programs together.
        Directory.Delete(HomeDir, True)
    End Sub

    Private Sub Write(name As String, text As String)
        ' Parent folders are created first so that names such as "data/Wp/x" can be written; for
        ' "data.bkp" the parent is HomeDir itself.
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(HomeDir, name)))
        File.WriteAllText(Path.Combine(HomeDir, name), text)
    End Sub

    Private Function Read(name As String) As String
        Return File.ReadAllText(Path.Combine(HomeDir, name))
    End Function

    Private Function Exists(name As String) As Boolean
        ' Both kinds are checked because "data.bkp" is a file in one test and a folder in the
        ' others.
        Return File.Exists(Path.Combine(HomeDir, name)) OrElse Directory.Exists(Path.Combine(HomeDir, name))
    End Function

    ''' <summary>
    ''' Starts the program, presses keys each second until it ends (a minute at most) and returns what
    ''' it and the stand-in wrote.
    ''' </summary>
    Private Function Run(Optional keys As String = "Return") As String
        Dim start As New ProcessStartInfo("mono", "PostUpdate.exe") With {
            .WorkingDirectory = HomeDir, .UseShellExecute = False, .RedirectStandardOutput = True}
        ' MONO_IOMAP=all makes Mono map Windows-style paths, such as backslashes and a different
        ' letter case, onto the real files.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program = Process.Start(start)
            ' Output is read in the background, so a full stdout pipe cannot block the child while
            ' the loop below waits for it to end.
            Dim output = program.StandardOutput.ReadToEndAsync()
            Dim deadline = DateTime.Now.AddMinutes(1)
            ' Each pass waits up to one second for the program to end, so it gets about sixty key
            ' presses before the deadline.
            Do Until program.WaitForExit(1000) OrElse DateTime.Now > deadline
                ' xdotool search exits with 0 only when some window's title matches; the anchors
                ' require the whole title to be exactly this text.
                Dim search = Process.Start("xdotool", "search --name ""^Auto Blogging Software Update$""")
                search.WaitForExit()
                WindowShown = WindowShown OrElse search.ExitCode = 0
                ' Keys go to the focused window on every pass, whether or not the search found the
                ' window; "Tab Return" moves focus before pressing, which the last test uses to
                ' answer No.
                Process.Start("xdotool", "key " & keys).WaitForExit()
            Loop
            If Not program.HasExited Then
                ' The program is killed before the exception is thrown, so no process is left
                ' running in HomeDir.
                program.Kill()
                Throw New TimeoutException("PostUpdate.exe did not end")
            End If
            Return output.Result
        End Using
    End Function

    <Fact>
    Public Sub UpgradeWritesTheNewLayoutAndYesStartsTheApplication()
        ' In the expected result, tMin equals the old Interval and tMax is twice it, so 30 gives
        ' 60 and 15 gives 30. The blog without an Interval does not appear in the new file at all.
        Dim oldBlogs = <Blogs>
                           <Blog Name="Wp" Type="WordPress" BlogURL="http://wp.example" User="wu" Pass="wp" Interval="30"/>
                           <Blog Name="Bg" Type="Blogger" BlogURL="http://bg.example" User="bu" Pass="bp" Interval="15" FtpServer="ftp.example" FtpUser="fu" FtpPass="fp" FtpFolder="/pub"/>
                           <Blog Name="NoInterval" Type="WordPress" BlogURL="http://ni.example" User="nu" Pass="np"/>
                           <Feed Name="Prop" BlogName="Wp" FeedURL="http://f1.example" LinkBack="True" Extract="Proprietary" Remove="ads" Category="News" Translate="none"/>
                           <Feed Name="Betw" BlogName="Wp" FeedURL="http://f2.example" LinkBack="False" Extract="Between" Remove="" Category="Tech" Translate="en|fr" TxtStart="[start]" TxtEnd="[end]"/>
                           <Feed Name="Full" BlogName="Bg" FeedURL="http://f3.example" LinkBack="True" Extract="FullText" Remove="" Category="" Translate="none"/>
                       </Blogs>.ToString()
        Write("data/MyBlogs.txt", oldBlogs)
        ' Wp is listed twice and Bg once, yet only Wp gets a per-blog file, holding News and then
        ' Tech.
        Write("data/MyBlogCats.txt", <Blogs>
                                         <Blog Name="Wp" Category="News"/>
                                         <Blog Name="Bg" Category="Other"/>
                                         <Blog Name="Wp" Category="Tech"/>
                                     </Blogs>.ToString())

        Dim output = Run()

        Assert.True(WindowShown)
        Assert.Equal(<Blogs>
                         <Blog Type="WordPress" Name="Wp" BlogURL="http://wp.example" User="wu" Pass="wp" tMin="30" tMax="60" LastPost="" TimeDiff=""/>
                         <Blog Type="Blogger" Name="Bg" BlogURL="http://bg.example" User="bu" Pass="bp" tMin="15" tMax="30" LastPost="" TimeDiff="" FtpServer="ftp.example" FtpUser="fu" FtpPass="fp" FtpFolder="/pub"/>
                         <Feed Name="Prop" BlogName="Wp" FeedURL="http://f1.example" Extract="Proprietary" Block="0" Remove="ads" RemBefore="" Category="News" Tags="AUTO" Translate="none" TransUsing="Bing" RetainLinks="False"/>
                         <Feed Name="Betw" BlogName="Wp" FeedURL="http://f2.example" Extract="Between" TxtStart="[start]" TxtEnd="[end]" Remove="" RemBefore="" Category="Tech" Tags="AUTO" Translate="en|fr" TransUsing="Bing" RetainLinks="False"/>
                         <Feed Name="Full" BlogName="Bg" FeedURL="http://f3.example" Extract="FullText" Remove="" RemBefore="" Category="" Tags="AUTO" Translate="none" TransUsing="Bing" RetainLinks="False"/>
                     </Blogs>.ToString(), XElement.Load(Path.Combine(HomeDir, "data/MyBlogs.txt")).ToString())
        Assert.Equal(<Blogs>
                         <Blog Category="News"/>
                         <Blog Category="Tech"/>
                     </Blogs>.ToString(), XElement.Load(Path.Combine(HomeDir, "data/Wp/BlogCats.txt")).ToString())
        Assert.False(Exists("data/Bg/BlogCats.txt"))
        ' Each feed gets a folder named after it, inside its blog's folder.
        For Each feed In {"data/Wp/Prop", "data/Wp/Betw", "data/Bg/Full"}
            Assert.Equal("Items", XElement.Load(Path.Combine(HomeDir, feed, "FeedItems.txt")).Name.LocalName)
        Next
        ' Prop had LinkBack="True" and gets a template with a link back; Betw had "False" and gets
        ' only the content placeholder.
        Assert.Contains("<a href=""{original-link}""", Read("data/Wp/Prop/PosTemplate.txt"))
        Assert.Equal("{article-content}", Read("data/Wp/Betw/PosTemplate.txt"))
        Assert.Equal(oldBlogs, Read("data.bkp/MyBlogs.txt"))
        Assert.True(Exists("data/CashLinks.dat"))
        Assert.Contains(StandInStarted, output)
    End Sub

    <Fact>
    Public Sub FailedUpgradeLeavesTheOldDataInPlace()
        Const damaged As String = "<Blogs><Blog Name=""Wp"""
        Write("data/MyBlogs.txt", damaged)
        ' A file with the backup's name stops data from being moved there, so this first run fails
        ' before it changes anything.
        Write("data.bkp", "a file, so data\ cannot be moved there")

        Run()

        Assert.Equal(damaged, Read("data/MyBlogs.txt"))

        File.Delete(Path.Combine(HomeDir, "data.bkp"))
        ' This time the backup can be made, but the damaged XML fails to parse; the asserts show
        ' that data is restored and the backup is gone.
        Run()

        Assert.Equal(damaged, Read("data/MyBlogs.txt"))
        Assert.False(Exists("data.bkp"))
    End Sub

    <Fact>
    Public Sub RunAfterAnUpgradeStartsTheApplicationAndChangesNothing()
        ' The content is not XML, so an unchanged file shows that the marker file made the program
        ' skip the upgrade entirely.
        Write("data/MyBlogs.txt", "new layout")
        Write("data/CashLinks.dat", "marker")

        Dim output = Run()

        Assert.Contains(StandInStarted, output)
        Assert.Equal("new layout", Read("data/MyBlogs.txt"))
        Assert.False(Exists("data.bkp"))
    End Sub

    <Fact>
    Public Sub NoDataFolderEndsAndCreatesNothing()
        Dim output = Run()

        Assert.False(Exists("data"))
        Assert.False(Exists("data.bkp"))
        Assert.DoesNotContain(StandInStarted, output)
    End Sub

    <Fact>
    Public Sub EarlierBackupIsReplacedAndNoStartsNothing()
        Write("data.bkp/MyBlogs.txt", "earlier backup")
        Write("data/MyBlogs.txt", "<Blogs/>")

        ' Answering No still upgrades the data and replaces the earlier backup, but the
        ' application is not started.
        Dim output = Run("Tab Return")

        Assert.Equal("<Blogs/>", Read("data.bkp/MyBlogs.txt"))
        Assert.True(Exists("data/CashLinks.dat"))
        Assert.DoesNotContain(StandInStarted, output)
    End Sub
End Class
