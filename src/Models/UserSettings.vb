' Holds the user's saved window layout, last-used folders and URL, capture options and viewer mode
' as plain properties with starting values. UserSettingsService writes an instance to JSON and
' reads it back. Newtonsoft.Json first creates the object with its parameterless constructor and
' then sets only the keys present in the file. Any key missing from an older file therefore keeps
' the starting value shown here.
Imports System

Namespace Models
''' <summary>
''' Load returns a new instance in this state when no usable file exists: a 1020 by 780 window, all
''' three capture kinds enabled, format index 0, a 1000 ms wait and a color tolerance of 8.
''' </summary>
Public Class UserSettings

    ''' <summary>ウィンドウの起動時位置・サイズを指定済みかを示すフラグ（後方互換のため保持）</summary>
    Public Property HasWindowBounds As Boolean

    ''' <summary>前回終了時のウィンドウ左上座標X（Boundsベースでスクリーン絶対座標）</summary>
    Public Property WindowLeft As Integer

    ''' <summary>前回終了時のウィンドウ左上座標Y（Boundsベースでスクリーン絶対座標）</summary>
    Public Property WindowTop As Integer

    ''' <summary>前回終了時のウィンドウ幅（Boundsベース）</summary>
    Public Property WindowWidth As Integer = 1020

    ''' <summary>前回終了時のウィンドウ高さ（Boundsベース）</summary>
    Public Property WindowHeight As Integer = 780

    ''' <summary>前回終了時に最大化状態だったかどうか</summary>
    Public Property IsMaximized As Boolean

    ''' <summary>前回終了時のメイン左右スプリッター位置</summary>
    Public Property MainSplitterPosition As Integer = 245

    ''' <summary>前回終了時の右側上下スプリッター位置</summary>
    Public Property RightSplitterPosition As Integer = 260

    ''' <summary>設定保存時のDPI値（既定: 96）</summary>
    Public Property SavedDpi As Integer = 96

    ''' <summary>前回使用した出力先フォルダ</summary>
    Public Property LastOutputFolder As String = String.Empty

    ''' <summary>前回使用した比較元フォルダ</summary>
    Public Property LastBaselineFolder As String = String.Empty

    ''' <summary>前回使用したサイトマップURL</summary>
    Public Property LastSitemapUrl As String = String.Empty

    ''' <summary>取得種別: PC を含めるかどうか</summary>
    Public Property CapturePc As Boolean = True

    ''' <summary>取得種別: タブレットを含めるかどうか</summary>
    Public Property CaptureTablet As Boolean = True

    ''' <summary>取得種別: スマートフォンを含めるかどうか</summary>
    Public Property CaptureSmartphone As Boolean = True

    ''' <summary>出力形式のインデックス（0=PNG / 1=JPG）</summary>
    Public Property OutputFormatIndex As Integer = 0

    ''' <summary>読み込み完了後の待機時間（ミリ秒）</summary>
    Public Property WaitAfterLoadMs As Integer = 1000

    ''' <summary>画面外スクロール実行</summary>
    Public Property EnableLazyLoadScroll As Boolean = True

    ''' <summary>色誤差（許容値）</summary>
    Public Property ColorTolerance As Integer = 8

    ''' <summary>ビューアファイル表示モード（フィット=True / 等倍=False）</summary>
    Public Property IsPreviewFitMode As Boolean = True

End Class
End Namespace
