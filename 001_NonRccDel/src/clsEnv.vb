' Keeps the program settings in a single shared clsEnvF instance and moves it to and from an XML
' file in the Env folder under the application base directory. initialize runs deserialize, which
' fills Fields from that file. If the file or folder is missing, serialize writes the current
' values instead. A file with an older VersionDate is stamped with VersionDateOrg and saved back.
' Other code should read Fields only after initialize has run.
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Public Class clsEnv

    '[ シリアル化 ]
    Public Shared Sub serialize()

        Dim baseFldName As String = System.AppDomain.CurrentDomain.BaseDirectory
        Dim errorMsg As String
        ' Both methods build the same path, base directory & "Env\Env.xml"; the code relies on
        ' BaseDirectory already ending with a separator.
        Dim fileName As String = baseFldName & FLD_SETTINGS & "\" & FIL_SETTINGS

        '[フォルダ存在チェック]
        Try
            If Directory.Exists(baseFldName & FLD_SETTINGS) = False Then
                'ディレクトリ作成
                Directory.CreateDirectory(baseFldName & FLD_SETTINGS)
            End If
        Catch ex As Exception
            errorMsg = "環境設定ファイル(" & fileName & ")の書き込みに失敗しました。"
            WriteTraceLog("Serialize Error:" & errorMsg, Nothing)
            WriteTraceLog("Serialize Error:" & ex.Message, Nothing)
            ' If the folder can't be created, the error is logged and rethrown wrapped, so no
            ' write is attempted.
            Throw New Exception(errorMsg, ex)
        End Try

        'XMLファイルに書き込む
        Try
            'ファイルオープン
            Dim stmWriter As StreamWriter = New StreamWriter(fileName, False, System.Text.Encoding.Default)

            ' StreamWriter with append False replaces any earlier file, in the system default
            ' encoding; the Finally closes it whether or not serialization succeeds.
            Try
                'XmlSerializerオブジェクトを作成
                'オブジェクトの型を指定する
                Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(clsEnvF))
                '書き込み
                xmlSerializer.Serialize(stmWriter, Fields)
            Catch ex As Exception
                errorMsg = "環境設定ファイル(" & fileName & ")の書き込みに失敗しました。"
                WriteTraceLog("Serialize Error:" & errorMsg, Nothing)
                WriteTraceLog("Serialize Error:" & ex.Message, Nothing)
                Throw New Exception(errorMsg, ex)
            Finally
                'ファイルを閉じる
                stmWriter.Close()
            End Try
        Catch ex As Exception
            ' Errors from opening the file land here directly, and an exception rethrown by the
            ' inner Catch lands here too, so that one is logged again and wrapped a second time.
            errorMsg = "環境設定ファイル(" & fileName & ")の書き込みに失敗しました。"
            WriteTraceLog("Serialize Error:" & errorMsg, Nothing)
            WriteTraceLog("Serialize Error:" & ex.Message, Nothing)
            Throw New Exception(errorMsg, ex)
        End Try

    End Sub

    '[ デシリアル化 ]
    Public Shared Sub deserialize()

        Dim baseFldName As String = System.AppDomain.CurrentDomain.BaseDirectory
        Dim errorMsg As String
        Dim fileName As String = baseFldName & FLD_SETTINGS & "\" & FIL_SETTINGS

        '[XMLファイルから読み込む]
        Try
            'ファイルオープン
            Dim stmReader As StreamReader = New StreamReader(fileName, System.Text.Encoding.Default)
            ' The StreamReader constructor above throws FileNotFoundException or
            ' DirectoryNotFoundException before this Try, which sends those cases to the
            ' create-file handlers below.
            Try
                'XmlSerializerオブジェクトを作成する
                Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(clsEnvF))
                'XMLファイルから読み込み、逆シリアル化する
                Fields = CType(xmlSerializer.Deserialize(stmReader), clsEnvF)
            Catch ex As Exception
                errorMsg = "環境設定ファイル(" & fileName & ")の読み込みに失敗しました。"
                WriteTraceLog("Deserialize Error:" & errorMsg, Nothing)
                WriteTraceLog("Deserialize Error:" & ex.Message, Nothing)
                Throw New Exception(errorMsg, ex)
            Finally
                'ファイルを閉じる
                stmReader.Close()
            End Try
            ' Only VersionDate is changed here; the other values stay as loaded and are written
            ' back with it.
            If Fields.VersionDate < VersionDateOrg Then
                Fields.VersionDate = VersionDateOrg
                serialize()
            End If
        Catch ex As FileNotFoundException
            'なければ作成
            serialize()
            ' On the first call Fields still holds the clsEnvF defaults (180 days, no overwrite,
            ' empty rule arrays), so those are what gets written.
            errorMsg = "環境設定ファイル(" & fileName & ")を作成しました。"
            WriteTraceLog("Deserialize Info:" & errorMsg, Nothing)
        Catch ex As DirectoryNotFoundException
            'なければ作成
            serialize()
            errorMsg = "環境設定ファイル(" & fileName & ")を作成しました。"
            WriteTraceLog("Deserialize Info:" & errorMsg, Nothing)
        Catch ex As Exception
            ' Any other read failure, including the one wrapped by the inner Catch, is only logged
            ' and not rethrown: Fields keeps its previous values and startup continues.
            errorMsg = "環境設定ファイル(" & fileName & ")の読み込みに失敗しました。"
            WriteTraceLog("Deserialize Error:" & errorMsg, Nothing)
            WriteTraceLog("Deserialize Error:" & ex.Message, Nothing)
        End Try

    End Sub

#Region "アプリケーション"
    Public Shared Sub initialize()
        deserialize()
    End Sub
#End Region


    ''' <summary>
    ''' XmlSerializer reads and writes these public fields by name, so renaming one changes the XML
    ''' element it maps to.
    ''' </summary>
    Public Class clsEnvF
        ''' <summary>
        ''' Default age in days before an item is deleted; Main uses it unless the first
        ''' command-line argument overrides it.
        ''' </summary>
        Public DaysDefault As Double = 180
        ''' <summary>
        ''' Overwrite size in megabytes; 0 turns random overwriting off.
        ''' </summary>
        Public RmaxDefault As Double = 0
        ''' <summary>
        ''' Passed to WriteRandom as dbg, where only the value "*" changes behaviour.
        ''' </summary>
        Public RdbgDefault As String = ""
        ''' <summary>
        ''' DaysByExt1 and DaysByExt2 are parallel arrays: Main reads DaysByExt2 at the index where
        ''' DaysByExt1 matched, so it needs at least as many entries. Entries are compared with
        ''' Path.GetExtension output, so they must include the dot, e.g. ".tmp".
        ''' </summary>
        Public DaysByExt1() As String = {}
        Public DaysByExt2() As Double = {}
        ''' <summary>
        ''' DaysByFol1 and DaysByFol2 pair the same way; a folder entry is a case-insensitive prefix
        ''' of the item path and is tried only when no extension matched.
        ''' </summary>
        Public DaysByFol1() As String = {}
        Public DaysByFol2() As Double = {}
        ''' <summary>
        ''' Stored as a string but compared with the Long VersionDateOrg in deserialize.
        ''' </summary>
        Public VersionDate As String = VersionDateOrg
    End Class

    '＜定数の宣言＞-----------------------------
    Private Const FLD_SETTINGS As String = "Env"
    Private Const FIL_SETTINGS As String = "Env.xml"
    '更新日
    Private Const VersionDateOrg As Long = 20100413000001

    ''' <summary>
    ''' Shared, so every caller sees the one instance that deserialize replaces.
    ''' </summary>
    Public Shared Fields As New clsEnvF 'クラスのインスタンスの生成

    'コレクション
    Public Shared ColFolderList As New Collection

End Class
