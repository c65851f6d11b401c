' Prepares and starts the Windows Forms application. Main registers an assembly resolver for the
' libs folder, adjusts HTTP connection defaults and sets Japanese culture on the UI thread. It
' then points the WebView2 loader at a platform-specific folder and runs the main form. The
' resolver is registered first, and ConfigureWebView2Loader and RunMainForm are marked NoInlining,
' so the JIT does not need WebView2 or DevExpress types until the resolver exists. Exceptions
' raised on the UI thread are reported in a message box by OnUiThreadException.
Imports System.Globalization
Imports System.Net
Imports System.Runtime.InteropServices
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports DevExpress.XtraEditors
Imports System.Threading
Imports Microsoft.Web.WebView2.Core

Public NotInheritable Class Program

    Private Sub New()
    End Sub

    <STAThread>
    Public Shared Sub Main()
        ' This must come first, because later methods reference assemblies that may only be found
        ' under libs.
        RegisterLibsAssemblyResolver()
        ConfigureNetworkDefaults()
        ' Culture is set only on the current UI thread, so threads started later keep the system
        ' default.
        Dim japaneseCulture As New CultureInfo("ja-JP")
        Thread.CurrentThread.CurrentCulture = japaneseCulture
        Thread.CurrentThread.CurrentUICulture = japaneseCulture
        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)
        ' 起動時に WebView2Loader.dll(Microsoft Edge WebView2)の読込場所をlibs配下のプラットフォーム別ディレクトリに指定してから処理を開始する
        ConfigureWebView2Loader()
        ' XtraForm をメインフォームとし、起動する
        RunMainForm()
    End Sub

    ' ======================
    '  エントリーポイント初期設定のサブルーチン定義 ここから
    ' ======================
    Private Shared Sub ConfigureNetworkDefaults()
        ' リクエストの多重化効果を高めるため同時接続数の上限を拡張する
        ServicePointManager.DefaultConnectionLimit = 64
        ' リクエストの遅延を軽減するため Expect100Continue 無効化する
        ServicePointManager.Expect100Continue = False
        ' Assigning SecurityProtocol can throw on some platforms; the empty Catch leaves the
        ' existing value in place.
        Try
            ' OS の TLS 設定に加えて TLS 1.2 を有効化する
            If ServicePointManager.SecurityProtocol <> SecurityProtocolType.SystemDefault Then
                ' SystemDefault lets the OS choose the protocol, so it is left as is. Any other
                ' value keeps its flags and adds TLS 1.2: for example, Tls Or Tls11 becomes Tls Or
                ' Tls11 Or Tls12.
                ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            End If
        Catch
            ' 設定できない環境ではデフォルトに委ねる
        End Try
    End Sub

    ' =====================================================
    ' LIBS 配下の依存 DLL を AppDomain.CurrentDomain.AssemblyResolve で解決可能にする
    ' =====================================================
    <ThreadStatic> Private Shared _isResolvingAssembly As Boolean
    Private Shared Sub RegisterLibsAssemblyResolver()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            (Function(sender As Object, args As ResolveEventArgs) As Reflection.Assembly
                 ' LoadFrom inside this handler can raise AssemblyResolve again for dependencies.
                 ' The per-thread flag makes those nested calls return Nothing instead of
                 ' recursing.
                 If _isResolvingAssembly Then Return Nothing
                 _isResolvingAssembly = True
                 Try
                     Dim targetAssemblyName As New Reflection.AssemblyName(args.Name)
                     Dim libsDirectoryPath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "libs")
                     ' A satellite request like Foo.resources with Culture=en checks
                     ' libs\en\Foo.resources.dll and then libs\ja\Foo.resources.dll. A neutral
                     ' culture checks libs\ja only.
                     If targetAssemblyName.Name.EndsWith(".resources", StringComparison.OrdinalIgnoreCase) Then
                         Dim resourcesCultureName As String = If(targetAssemblyName.CultureInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(targetAssemblyName.CultureInfo.Name), targetAssemblyName.CultureInfo.Name, "ja")
                         Dim resourcesDirectoryPath As String = System.IO.Path.Combine(libsDirectoryPath, resourcesCultureName, targetAssemblyName.Name & ".dll")
                         If System.IO.File.Exists(resourcesDirectoryPath) Then
                             Return Reflection.Assembly.LoadFrom(resourcesDirectoryPath)
                         End If

                         Dim fallbackResourcesDirectoryPath As String = System.IO.Path.Combine(libsDirectoryPath, "ja", targetAssemblyName.Name & ".dll")
                         If System.IO.File.Exists(fallbackResourcesDirectoryPath) Then
                             Return Reflection.Assembly.LoadFrom(fallbackResourcesDirectoryPath)
                         End If
                     Else
                         ' Only the simple name is matched, so the requested version and public
                         ' key are not compared with the file found.
                         Dim assemblyFilePath As String = System.IO.Path.Combine(libsDirectoryPath, targetAssemblyName.Name & ".dll")
                         If System.IO.File.Exists(assemblyFilePath) Then
                             Return Reflection.Assembly.LoadFrom(assemblyFilePath)
                         End If
                     End If
                 Catch
                 Finally
                     ' The flag is reset even on failure, otherwise this thread could never
                     ' resolve an assembly again.
                     _isResolvingAssembly = False
                 End Try
                 ' Returning Nothing lets the runtime raise its normal load failure.
                 Return Nothing
             End Function)
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Sub ConfigureWebView2Loader()
        Try
            ' An Arm64 process is also 64-bit and would get x64, so the next line overrides it to
            ' arm64.
            Dim platformDirectoryName As String = If(Environment.Is64BitProcess, "x64", "x86")
            If RuntimeInformation.ProcessArchitecture = Architecture.Arm64 Then platformDirectoryName = "arm64"
            Dim libsDirectoryPath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "libs", platformDirectoryName)
            ' The path is set only when the loader DLL exists there; otherwise WebView2 keeps its
            ' default search. This has to run before any WebView2 environment is created.
            If System.IO.File.Exists(System.IO.Path.Combine(libsDirectoryPath, "WebView2Loader.dll")) Then CoreWebView2Environment.SetLoaderDllFolderPath(libsDirectoryPath)
        Catch
        End Try
    End Sub

    ' =====================================================
    ' メインフォームの起動
    ' =====================================================
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Sub RunMainForm()
        ' Global DevExpress settings are applied before MainForm is constructed so the form is
        ' created with them.
        WindowsFormsSettings.SetDPIAware()
        WindowsFormsSettings.DefaultFont = New Drawing.Font("Yu Gothic UI", 9.5F, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point)
        SkinManager.EnableFormSkins()
        SkinManager.EnableMdiFormSkins()
        WindowsFormsSettings.CompactUIMode = DevExpress.Utils.DefaultBoolean.Default
        UserLookAndFeel.Default.SetSkinStyle("DevExpress Style")
        AddHandler Application.ThreadException, AddressOf OnUiThreadException
        ' Using disposes the form once Application.Run returns after the message loop ends.
        Using mainForm As New MainForm()
            Application.Run(mainForm)
        End Using
    End Sub

    ' ======================
    '  エントリーポイント初期設定のサブルーチン定義 ここまで
    ' ======================

    ' ===== UIスレッド例外ハンドラ =====
    Private Shared Sub OnUiThreadException(sender As Object, e As ThreadExceptionEventArgs)
        ' Any failure while reporting is swallowed, so the handler never raises a second exception
        ' into the message loop.
        Try
            Dim headline As String = Services.ErrorMessageHelper.FormatFriendlyMessage(e.Exception, "画面の操作", Nothing)
            XtraMessageBox.Show(
                headline & System.Environment.NewLine & System.Environment.NewLine &
                "操作を続けられない場合は、アプリを再起動してください。",
                "予期しないエラー",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
        Catch
        End Try
    End Sub
End Class
