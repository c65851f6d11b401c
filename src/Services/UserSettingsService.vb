' Reads and writes UserSettings as indented JSON. The file is chosen from an optional per-call
' path, then the shared CustomSettingsFilePath, then settings.json under the local application
' data folder. Load never throws and falls back to a default instance, while TrySave reports any
' failure as False.
Imports System
Imports System.IO
Imports System.Text
Imports PageCaptureDiffChecker.Models
Imports Newtonsoft.Json

Namespace Services
''' <summary>
''' ユーザー設定（settings.json）の読み込みと保存を担うサービスクラス
''' </summary>
Public NotInheritable Class UserSettingsService

    ''' <summary>BOMなしUTF-8エンコーディング（設定ファイル書き込み用）</summary>
    Private Shared ReadOnly Utf8NoBom As Encoding = New UTF8Encoding(False)

    ''' <summary>
    ''' カスタム設定ファイルパス
    ''' </summary>
    Public Shared Property CustomSettingsFilePath As String = String.Empty

    ''' <summary>
    ''' 既定の設定ファイルパスを返す
    ''' （カスタムパスが設定されている場合はそれを優先）
    ''' </summary>
    Public Shared Function GetDefaultSettingsFilePath() As String
        ' A non-blank custom path takes precedence over the per-user default location.
        If Not String.IsNullOrWhiteSpace(CustomSettingsFilePath) Then
            Return CustomSettingsFilePath
        End If
        Dim appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Return Path.Combine(Path.Combine(appDataPath, "WELDALIA", "PageCaptureDiffChecker"), "settings.json")
    End Function

    ''' <summary>
    ''' 設定ファイルから UserSettings を読み込む
    ''' 失敗時は既定値の UserSettings を返す
    ''' </summary>
    Public Shared Function Load(Optional customFilePath As String = Nothing) As UserSettings
        Dim filePath = If(String.IsNullOrWhiteSpace(customFilePath),
                          GetDefaultSettingsFilePath(),
                          customFilePath)
        Try
            If Not File.Exists(filePath) Then
                Return New UserSettings()
            End If

            Dim json = File.ReadAllText(filePath, Encoding.UTF8)
            If String.IsNullOrWhiteSpace(json) Then
                Return New UserSettings()
            End If

            ' Deserializing JSON such as the literal null yields Nothing, so that case also gets a
            ' default instance; malformed JSON ends up in the Catch.
            Return If(JsonConvert.DeserializeObject(Of UserSettings)(json),
                      New UserSettings())
        Catch
            Return New UserSettings()
        End Try
    End Function

    ''' <summary>
    ''' UserSettings を設定ファイルに保存する
    ''' </summary>
    Public Shared Function TrySave(settings As UserSettings,
                                   Optional customFilePath As String = Nothing) As Boolean
        If settings Is Nothing Then Return False

        Dim filePath = If(String.IsNullOrWhiteSpace(customFilePath),
                          GetDefaultSettingsFilePath(),
                          customFilePath)
        Try
            Dim dir = Path.GetDirectoryName(filePath)
            If Not String.IsNullOrEmpty(dir) AndAlso Not Directory.Exists(dir) Then
                Directory.CreateDirectory(dir)
            End If

            Dim json = JsonConvert.SerializeObject(settings, Formatting.Indented)
            ' Writing the full text to a sibling .tmp file first means the real file is only
            ' replaced after serialization and the write have both succeeded.
            Dim tmpPath = filePath & ".tmp"
            File.WriteAllText(tmpPath, json, Utf8NoBom)
            ' File.Move does not overwrite an existing target, so an existing file is overwritten
            ' by copying, and the temporary file is then removed.
            If File.Exists(filePath) Then
                File.Copy(tmpPath, filePath, True)
                File.Delete(tmpPath)
            Else
                File.Move(tmpPath, filePath)
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

End Class
End Namespace
