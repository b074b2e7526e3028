' Stand-in for the main "Auto Blogging" application, which cannot be had here. PostUpdate starts
' it after an upgrade; it only says that it started, and from which folder.
Module AutoBlogging
    Sub Main()
        Console.WriteLine("Auto Blogging stand-in started from " & Reflection.Assembly.GetEntryAssembly().Location)
    End Sub
End Module
