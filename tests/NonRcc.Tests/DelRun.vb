Imports System.IO
Imports System.Text

''' <summary>
''' One run of the built NonRccDel.exe as a user starts it: copied into a folder of its own, with
''' its own Env\Env.xml and its own bin (XDG_DATA_HOME), under mono.
''' </summary>
Public Class DelRun
    ''' <summary>
    ''' Each instance gets its own GUID-named folder under the temp path, so the Env, Log and bin of
    ''' one run never mix with another run's.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "nonrcc-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Bin As String = Path.Combine(Folder, "data", "Trash")

    Public Sub New(Optional ByVal envXml As String = Nothing)
        ' The built files are looked for three folders above the test assembly's folder, then in
        ' bin.
        Dim exeDir As String = Path.Combine(Path.GetDirectoryName(GetType(DelRun).Assembly.Location), "..", "..", "..", "bin")
        ' Both files and info are created up front, so the exe finds an empty but existing bin
        ' even when no item is added.
        Directory.CreateDirectory(Path.Combine(Bin, "files"))
        Directory.CreateDirectory(Path.Combine(Bin, "info"))
        ' Only these three files are copied beside the exe in the run folder.
        For Each name As String In {"NonRccDel.exe", "Shell32.dll", "libkernel32.so"}
            File.Copy(Path.Combine(exeDir, name), Path.Combine(Folder, name))
        Next
        ' With envXml Nothing no Env folder exists, so the exe starts with no settings file.
        If envXml IsNot Nothing Then
            Directory.CreateDirectory(Path.Combine(Folder, "Env"))
            File.WriteAllText(Path.Combine(Folder, "Env", "Env.xml"), envXml)
        End If
    End Sub

    ''' <summary>Env.xml with the given elements inside clsEnvF.</summary>
    Public Shared Function Env(ByVal elements As String) As String
        Return "<?xml version=""1.0""?><clsEnvF>" & elements & "<VersionDate>20100413000001</VersionDate></clsEnvF>"
    End Function

    ''' <summary>Puts a file (or, with content Nothing, a folder holding a read-only file) in the bin.</summary>
    Public Function AddItem(ByVal name As String, ByVal origDir As String, ByVal daysAgo As Double, Optional ByVal content As String = "data") As String
        Dim item As String = Path.Combine(Bin, "files", name)
        ' With content Nothing the item is a folder with a nested subfolder and a read-only file,
        ' so a deletion has to handle both.
        If content Is Nothing Then
            Directory.CreateDirectory(Path.Combine(item, "sub"))
            File.WriteAllText(Path.Combine(item, "sub", "inner.txt"), "inner")
            File.WriteAllText(Path.Combine(item, "ro.txt"), "ro")
            File.SetAttributes(Path.Combine(item, "ro.txt"), FileAttributes.ReadOnly)
        Else
            File.WriteAllText(item, content)
        End If
        ' Path is written unescaped as origDir/name, e.g. "/home/u/docs/old.txt", whose folder
        ' part "/home/u/docs" is what GetDetailsOf(1) returns; daysAgo 0.25 dates the item six
        ' hours back.
        File.WriteAllText(Path.Combine(Bin, "info", name & ".trashinfo"), "[Trash Info]" & vbLf & "Path=" & origDir & "/" & name & vbLf & _
            "DeletionDate=" & Now.AddDays(-daysAgo).ToString("yyyy-MM-ddTHH:mm:ss") & vbLf)
        Return item
    End Function

    Public Function InBin(ByVal name As String) As Boolean
        Dim item As String = Path.Combine(Bin, "files", name)
        ' Both checks are needed because an item can be a file or a folder.
        Return File.Exists(item) OrElse Directory.Exists(item)
    End Function

    ''' <summary>Runs NonRccDel.exe with the arguments and returns its log.</summary>
    Public Function Run(ByVal ParamArray args() As String) As String
        ' Arguments are joined with spaces and not quoted, and the working directory is the run
        ' folder so the exe's relative Env and Log folders are this run's.
        Dim info As New ProcessStartInfo("mono", "NonRccDel.exe " & String.Join(" ", args)) With {
            .WorkingDirectory = Folder, .UseShellExecute = False}
        info.EnvironmentVariables("LANG") = "C.UTF-8"
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("XDG_DATA_HOME") = Path.Combine(Folder, "data")
        Using p As Process = Process.Start(info)
            Assert.True(p.WaitForExit(60000), "NonRccDel.exe did not return")
        End Using
        Dim logText As New StringBuilder
        ' Every log file in Log is joined in directory order; GetFiles throws if the exe never
        ' created Log.
        For Each logFile As String In Directory.GetFiles(Path.Combine(Folder, "Log"))
            logText.Append(File.ReadAllText(logFile, Encoding.GetEncoding("Shift-JIS")))
        Next
        Return logText.ToString()
    End Function
End Class
