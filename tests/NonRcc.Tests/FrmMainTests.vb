Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports NonRccEnv

''' <summary>
''' frmMain is driven as NonRccEnv.exe creates it, under Xvfb. Each test body runs in an app
''' domain whose base folder ends with "/", as the exe's does; the test host's own domains give
''' theirs without it, and clsEnv would then write Env.xml beside the folder instead of in it.
''' </summary>
Public Class FrmMainTests
    ''' <summary>
    ''' Created once and shared by every test body, so Env/Env.xml, the log files and any shared
    ''' state persist from one body to the next.
    ''' </summary>
    Private Shared ReadOnly Domain As AppDomain = AppDomain.CreateDomain("frmMain", Nothing,
        New AppDomainSetup With {.ApplicationBase = Path.GetDirectoryName(GetType(FrmMainTests).Assembly.Location) & "/"})

    Private Shared ReadOnly Property EnvFile As String
        Get
            ' Evaluated inside the shared domain, whose base directory already ends with "/", so
            ' the relative path is appended without a separator.
            Return AppDomain.CurrentDomain.BaseDirectory & "Env/Env.xml"
        End Get
    End Property

    ''' <summary>Starts frmMain on the given Env.xml, or on none.</summary>
    Private Shared Function Open(ByVal envXml As String) As frmMain
        Directory.CreateDirectory(Path.GetDirectoryName(EnvFile))
        ' Each test writes its own Env.xml or deletes it, since an earlier body's file would still
        ' be there.
        If envXml Is Nothing Then File.Delete(EnvFile) Else File.WriteAllText(EnvFile, envXml)
        ' A new clsEnvF replaces clsEnv.Fields before the form is built, so no field values left
        ' by an earlier body in the same domain are carried over.
        clsEnv.Fields = New clsEnv.clsEnvF
        Dim form As New frmMain
        form.Show()
        ' DoEvents lets the messages queued by Show run before the caller reads the controls.
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' The search includes nested controls and takes the first match; a missing name throws at
        ' the (0) index.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function HelpItem(ByVal form As Form, ByVal name As String) As ToolStripItem
        ' The help entries are drop-down items of the stsHelp button on StatusStrip1, not
        ' controls, so Controls.Find cannot reach them.
        Return CType(Find(Of StatusStrip)(form, "StatusStrip1").Items("stsHelp"), ToolStripDropDownButton).DropDownItems(name)
    End Function

    ''' <summary>Runs click and returns the text of the message box it opens, which is closed.</summary>
    Private Shared Function MessageOf(ByVal click As Action) As String
        Dim text As String = Nothing
        ' The timer ticks on the UI thread, so its handler keeps running inside the message loop
        ' of the modal box that click opens.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' MessageBoxForm and its private field msgbox_text are Mono's
                                   ' WinForms internals, reached by name and reflection; if no box
                                   ' has opened yet the tick just returns.
                                   Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = "MessageBoxForm")
                                   If box Is Nothing Then Return
                                   text = CStr(box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                   box.Close()
                               End Sub
        timer.Start()
        ' click returns only once the box is closed by the tick handler; if no box ever opens,
        ' text stays Nothing.
        click()
        timer.Dispose()
        Return text
    End Function

    ''' <summary>Sends each character to the control as a typed key (WM_CHAR).</summary>
    Private Shared Sub Type(ByVal target As Control, ByVal chars As String)
        ' WndProc is protected, so reflection is the way to hand the control a raw message.
        Dim wndProc As MethodInfo = target.GetType.GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each c As Char In chars
            ' 0x102 is WM_CHAR with the character code as wParam; ChrW(8) sent this way acts as
            ' backspace.
            wndProc.Invoke(target, New Object() {Message.Create(target.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
        Next
    End Sub

    <Fact>
    Public Sub OpensShowingEnvValuesAndLogsStartAndEnd()
        ' The body is Shared so it can run in the other domain without an instance of this class.
        Domain.DoCallBack(AddressOf OpensShowingEnvValuesAndLogsStartAndEndBody)
    End Sub
    Private Shared Sub OpensShowingEnvValuesAndLogsStartAndEndBody()
        Dim form As frmMain = Open(DelRun.Env("<DaysDefault>30</DaysDefault><RmaxDefault>5</RmaxDefault>" & _
            "<DaysByExt1><string>.tmp</string></DaysByExt1><DaysByExt2><double>7</double></DaysByExt2>" & _
            "<DaysByFol1><string>/home/u/cache</string></DaysByFol1><DaysByFol2><double>2.5</double></DaysByFol2>"))
        Assert.Equal("30", Find(Of TextBox)(form, "txtDefDays").Text)
        ' RmaxDefault 5 is shown in the combo box as "5.0".
        Assert.Equal("5.0", Find(Of ComboBox)(form, "cmbRandomMax").Text)
        Dim ext As DataGridView = Find(Of DataGridView)(form, "dgvExt")
        Dim fol As DataGridView = Find(Of DataGridView)(form, "dgvFol")
        ' The DaysByExt1 and DaysByExt2 arrays are shown as the cells of row 0, one array per
        ' column.
        Assert.Equal({".tmp", "7"}, {ext.Rows(0).Cells(0).Value, ext.Rows(0).Cells(1).Value})
        Assert.Equal({"/home/u/cache", "2.5"}, {fol.Rows(0).Cells(0).Value, fol.Rows(0).Cells(1).Value})
        form.Close()
        ' The log file is named after the day of the month, e.g. TraceLog07.log.
        Dim log As String = File.ReadAllText(AppDomain.CurrentDomain.BaseDirectory & "Log/TraceLog" & Now.ToString("dd") & ".log", Encoding.GetEncoding("Shift-JIS"))
        ' "STRAT" is matched as the log spells it.
        Assert.Contains("NonRccEnv.frmMain--STRAT--", log)
        Assert.Contains("NonRccEnv.frmMain-- END --", log)
    End Sub

    <Fact>
    Public Sub OpensWithDefaultsWhenEnvIsMissing()
        Domain.DoCallBack(AddressOf OpensWithDefaultsWhenEnvIsMissingBody)
    End Sub
    Private Shared Sub OpensWithDefaultsWhenEnvIsMissingBody()
        Dim form As frmMain = Open(Nothing)
        Assert.Equal("180", Find(Of TextBox)(form, "txtDefDays").Text)
        ' With no Env.xml the form shows 180 and writes that default back to the file.
        Assert.Contains("<DaysDefault>180</DaysDefault>", File.ReadAllText(EnvFile))
        form.Close()
    End Sub

    <Fact>
    Public Sub SetStoresWhatWasTypedAndNonRccDelUsesIt()
        Domain.DoCallBack(AddressOf SetStoresWhatWasTypedAndNonRccDelUsesItBody)
    End Sub
    Private Shared Sub SetStoresWhatWasTypedAndNonRccDelUsesItBody()
        Dim form As frmMain = Open(Nothing)
        Find(Of TextBox)(form, "txtDefDays").Text = "45"
        Find(Of ComboBox)(form, "cmbRandomMax").SelectedItem = "1.0"
        Dim ext As DataGridView = Find(Of DataGridView)(form, "dgvExt")
        ' Rows.Add sets cell values directly, so the key filter does not apply: "tmp" lacks its
        ' dot and "log" has no days.
        ext.Rows.Add("tmp", "7")
        ext.Rows.Add("log", "")
        Find(Of DataGridView)(form, "dgvFol").Rows.Add("/home/u/cache", "2.5days")
        ' PerformClick is passed as the action so MessageOf can read and close the box that Set
        ' opens.
        Assert.Contains("SUCCESS!!", MessageOf(AddressOf Find(Of Button)(form, "btnSet").PerformClick))
        Assert.Equal(".tmp", ext.Rows(0).Cells(0).Value)
        Assert.Equal(2, ext.Rows.Count)
        form.Close()

        Dim env As New XmlDocument
        env.Load(EnvFile)
        Dim values As Func(Of String, String) = Function(name) String.Join(",", env.SelectSingleNode("/clsEnvF/" & name).ChildNodes.Cast(Of XmlNode).Select(Function(n) n.InnerText))
        Assert.Equal("45", env.SelectSingleNode("/clsEnvF/DaysDefault").InnerText)
        Assert.Equal("1", env.SelectSingleNode("/clsEnvF/RmaxDefault").InnerText)
        ' Only ".tmp" is stored, so the "log" row with no days is not saved, and "2.5days" is
        ' stored as 2.5.
        Assert.Equal(".tmp", values("DaysByExt1"))
        Assert.Equal("7", values("DaysByExt2"))
        Assert.Equal("/home/u/cache", values("DaysByFol1"))
        Assert.Equal("2.5", values("DaysByFol2"))

        ' The saved Env.xml drives NonRccDel: old.tmp at 8 days is past the 7-day .tmp rule and
        ' goes, new.tmp at 6 days stays, and the 45-day default never comes into play.
        Dim run As New DelRun(File.ReadAllText(EnvFile))
        run.AddItem("old.tmp", "/home/u", 8)
        run.AddItem("new.tmp", "/home/u", 6)
        run.Run()
        Assert.False(run.InBin("old.tmp"))
        Assert.True(run.InBin("new.tmp"))
    End Sub

    <Fact>
    Public Sub DaysFieldsTakeOnlyTheirCharacters()
        Domain.DoCallBack(AddressOf DaysFieldsTakeOnlyTheirCharactersBody)
    End Sub
    Private Shared Sub DaysFieldsTakeOnlyTheirCharactersBody()
        Dim form As frmMain = Open(Nothing)
        Dim days As TextBox = Find(Of TextBox)(form, "txtDefDays")
        days.Text = ""
        ' "a" is refused, "1", "2", "." and "5" pass giving "12.5", and the backspace takes the
        ' "5", leaving "12.".
        Type(days, "1a2.5" & ChrW(8))
        Assert.Equal("12.", days.Text)

        Dim ext As DataGridView = Find(Of DataGridView)(form, "dgvExt")
        ' The same keys go to both columns: column 0 keeps all of "t3x.5", while column 1 drops
        ' the letters and keeps "3.5".
        For Each column As Integer In {0, 1}
            ext.CurrentCell = ext.Rows(0).Cells(column)
            ext.BeginEdit(True)
            Type(ext.EditingControl, "t3x.5")
            ext.EndEdit()
        Next
        Assert.Equal({"t3x.5", "3.5"}, {ext.Rows(0).Cells(0).Value, ext.Rows(0).Cells(1).Value})
        form.Close()
    End Sub

    <Fact>
    Public Sub VersionInfoShowsTheExesFileVersion()
        Domain.DoCallBack(AddressOf VersionInfoShowsTheExesFileVersionBody)
    End Sub
    Private Shared Sub VersionInfoShowsTheExesFileVersionBody()
        Dim form As frmMain = Open(Nothing)
        ' The expected text uses the file version of the frmMain assembly, which must not be
        ' empty.
        Dim version As String = FileVersionInfo.GetVersionInfo(GetType(frmMain).Assembly.Location).FileVersion
        Assert.NotEmpty(version)
        Assert.Contains("NonRccDel Ver." & version, MessageOf(AddressOf HelpItem(form, "stsVersion").PerformClick))
        form.Close()
    End Sub
End Class
