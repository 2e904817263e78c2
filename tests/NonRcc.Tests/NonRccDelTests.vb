Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Public Class NonRccDelTests

    <Fact>
    Public Sub FirstStartWritesDefaultEnvAndLogsStartAndEnd()
        ' No Env.xml is given, so this is the exe's first start.
        Dim r As New DelRun()
        Dim log As String = r.Run()
        Dim env As String = File.ReadAllText(Path.Combine(r.Folder, "Env", "Env.xml"))
        Assert.Contains("<DaysDefault>180</DaysDefault>", env)
        Assert.Contains("<RmaxDefault>0</RmaxDefault>", env)
        Assert.Contains("NonRccDel.clsMain--STRAT--", log)
        Assert.Contains("NonRccDel.clsMain-- END --", log)
    End Sub

    <Fact>
    Public Sub DeletesItemsOlderThanDefaultDaysAndKeepsNewer()
        Dim r As New DelRun()
        ' The default is 180 days: the read-only file (200 days) and the folder (300 days) are
        ' past it, new.txt (100 days) is not.
        Dim oldFile As String = r.AddItem("old.txt", "/home/u/docs", 200)
        File.SetAttributes(oldFile, FileAttributes.ReadOnly)
        r.AddItem("olddir", "/home/u", 300, Nothing)
        r.AddItem("new.txt", "/home/u/docs", 100)
        r.Run()
        Assert.False(r.InBin("old.txt"))
        Assert.False(r.InBin("olddir"))
        Assert.True(r.InBin("new.txt"))
    End Sub

    <Fact>
    Public Sub DaysArgumentReplacesDefaultInDays()
        Dim r As New DelRun()
        r.AddItem("day.txt", "/home/u", 1)
        r.AddItem("hours.txt", "/home/u", 0.25)
        ' 0.5 days is 12 hours: day.txt at 24 hours goes, hours.txt at 6 hours stays.
        r.Run("0.5")
        Assert.False(r.InBin("day.txt"))
        Assert.True(r.InBin("hours.txt"))
    End Sub

    <Theory>
    <InlineData("abc")>
    <InlineData("-1")>
    Public Sub NonNumericOrNegativeDaysArgumentIsIgnored(ByVal days As String)
        Dim r As New DelRun()
        r.AddItem("new.txt", "/home/u", 100)
        ' "abc" fails to parse and "-1" is negative, so both fall back to the 180-day default.
        Assert.Contains("delete : 180days", r.Run(days))
        Assert.True(r.InBin("new.txt"))
    End Sub

    <Fact>
    Public Sub ExtensionRuleBeatsFolderRuleAndFolderRuleMatchesPrefix()
        ' The extension is given as ".TMP" yet matches the lower-case names, and the folder rule
        ' is on /home/u/cache, which the items in /home/u/cache/x fall under.
        Dim r As New DelRun(DelRun.Env("<DaysDefault>180</DaysDefault>" & _
            "<DaysByExt1><string>.TMP</string></DaysByExt1><DaysByExt2><double>30</double></DaysByExt2>" & _
            "<DaysByFol1><string>/home/u/cache</string></DaysByFol1><DaysByFol2><double>1</double></DaysByFol2>"))
        ' keep.tmp (5 days) is under both rules; it is kept, so the 30-day extension rule wins
        ' over the 1-day folder rule, while gone.dat (5 days) has only the folder rule and goes.
        r.AddItem("keep.tmp", "/home/u/cache/x", 5)
        r.AddItem("gone.dat", "/home/u/cache/x", 5)
        ' Outside the cache folder, gone.tmp (40 days) exceeds the 30-day .tmp rule, while
        ' keep.dat (40 days) stays under the 180-day default.
        r.AddItem("gone.tmp", "/home/u", 40)
        r.AddItem("keep.dat", "/home/u", 40)
        Dim log As String = r.Run()
        Assert.True(r.InBin("keep.tmp"))
        Assert.False(r.InBin("gone.dat"))
        Assert.False(r.InBin("gone.tmp"))
        Assert.True(r.InBin("keep.dat"))
        Assert.Contains("Delete OK(1days)", log)
        Assert.Contains("Delete OK(30days)", log)
    End Sub

    <Fact>
    Public Sub LogHoldsSettingsAndOneLinePerDeletedItem()
        Dim r As New DelRun()
        r.AddItem("a.txt", "/home/u", 2)
        r.AddItem("b.txt", "/home/u", 3)
        r.AddItem("c.txt", "/home/u", 0.1)
        ' With 1 day, a.txt (2 days) and b.txt (3 days) go and c.txt (0.1 days) stays, so exactly
        ' two delete lines appear.
        Dim log As String = r.Run("1")
        Assert.Contains("(SETTING)The passed days to delete : 1days", log)
        Assert.Contains("(SETTING)Overwriting with random   : FALSE", log)
        Assert.Equal(2, Regex.Matches(log, "Delete OK\(1days\)").Count)
        ' The logged path joins the original folder and the name with a backslash.
        Assert.Contains("/home/u\a.txt", log)
    End Sub

    <Fact>
    Public Sub EmptiedBinIsRefreshedAndNothingIsLeftBehind()
        Dim r As New DelRun()
        r.AddItem("old.txt", "/home/u", 200)
        Dim log As String = r.Run()
        Assert.Contains("Recycler Icon Change!!", log)
        Assert.DoesNotContain("System Error", log)
        ' The files folder of the bin must be left empty, and no dummy.txt may remain in the run
        ' folder.
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(r.Bin, "files")))
        Assert.False(File.Exists(Path.Combine(r.Folder, "dummy.txt")))
    End Sub

    <Fact>
    Public Sub BinIsNotRefreshedWhileAnItemIsKept()
        Dim r As New DelRun()
        r.AddItem("old.txt", "/home/u", 200)
        r.AddItem("new.txt", "/home/u", 1)
        ' One item is still kept, so the log must not show the refresh line.
        Assert.DoesNotContain("Recycler Icon Change!!", r.Run())
    End Sub

    ''' <summary>A hard link made before the run shows what was written into the deleted file.</summary>
    Private Shared Function Link(ByVal target As String) As String
        ' The link lives outside the bin and shares the file's data, so it can still be read after
        ' the bin entry is deleted.
        Dim linkPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Using p As Process = Process.Start("ln", """" & target & """ """ & linkPath & """")
            p.WaitForExit()
        End Using
        Return linkPath
    End Function

    <Fact>
    Public Sub OverwritesExpiredFilesThenCutsThemToMarker()
        Dim r As New DelRun()
        ' 2 MiB of "A" that expires at 0 days, overwritten with a 1 MB cap, ends up holding only
        ' the text "NonRccDel", as does the file inside the deleted folder.
        Dim big As String = Link(r.AddItem("big.txt", "/home/u", 10, New String("A"c, 2 * 1024 * 1024)))
        Dim inner As String = Link(Path.Combine(r.AddItem("dir", "/home/u", 10, Nothing), "sub", "inner.txt"))
        Dim log As String = r.Run("0", "r1")
        Assert.Contains("Overwriting with random   : TRUE(MAX=1Mbyte)", log)
        Assert.False(r.InBin("big.txt"))
        Assert.Equal("NonRccDel", File.ReadAllText(big))
        Assert.Equal("NonRccDel", File.ReadAllText(inner))
    End Sub

    <Fact>
    Public Sub DebugStarKeepsRandomBytesUpToRmaxDefault()
        ' With RdbgDefault "*" the file keeps its random bytes instead of being cut to the marker,
        ' so its full length survives.
        Dim r As New DelRun(DelRun.Env("<RmaxDefault>1</RmaxDefault><RdbgDefault>*</RdbgDefault>"))
        Dim big As String = Link(r.AddItem("big.txt", "/home/u", 10, New String("A"c, 2 * 1024 * 1024)))
        r.Run("0")
        Dim bytes As Byte() = File.ReadAllBytes(big)
        Assert.Equal(2 * 1024 * 1024, bytes.Length)
        ' Only the first 1 MiB is overwritten; a random byte equals "A" one time in 256, about
        ' 4096 of 1048576, so more than 1000000 bytes must differ.
        Assert.True(bytes.Take(1024 * 1024).Count(Function(b) b <> AscW("A"c)) > 1000000)
        Assert.True(bytes.Skip(1024 * 1024).All(Function(b) b = AscW("A"c)))
    End Sub

    <Theory>
    <InlineData("r500", "TRUE(MAX=100Mbyte)")>
    <InlineData("r", "TRUE(MAX=3Mbyte)")>
    <InlineData("rabc", "FALSE")>
    Public Sub OverwriteArgumentIsCappedKeptOrTurnedOff(ByVal arg As String, ByVal expected As String)
        ' With RmaxDefault 3: "r500" is capped to 100 MB, a bare "r" takes the default of 3, and
        ' "rabc" turns overwriting off.
        Dim r As New DelRun(DelRun.Env("<RmaxDefault>3</RmaxDefault>"))
        Assert.Contains("Overwriting with random   : " & expected, r.Run("180", arg))
    End Sub
End Class
