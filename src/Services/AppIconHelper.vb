Imports System.Reflection

Namespace Services

    ''' <summary>
    ''' 程序集图标读取与窗体图标设置。
    ''' </summary>
    Public NotInheritable Class AppIconHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' 读取嵌入资源或可执行文件的默认图标。
        ''' </summary>
        Public Shared Function CreateAppIcon() As Icon
            Try
                Dim executingAssembly = Assembly.GetExecutingAssembly()
                Dim resourceNames = executingAssembly.GetManifestResourceNames()
                ' Matches a manifest name ending in ".app.ico" or one that is exactly "app.ico".
                ' Any failure falls through to the executable's associated icon.
                Dim iconResourceName = resourceNames.FirstOrDefault(Function(name) name.EndsWith(".app.ico", StringComparison.OrdinalIgnoreCase) _
                                                                               OrElse String.Equals(name, "app.ico", StringComparison.OrdinalIgnoreCase))
                If Not String.IsNullOrEmpty(iconResourceName) Then
                    Using stream = executingAssembly.GetManifestResourceStream(iconResourceName)
                        If stream IsNot Nothing Then
                            Return New Icon(stream)
                        End If
                    End Using
                End If
            Catch
            End Try

            Try
                Dim executablePath = Application.ExecutablePath
                If Not String.IsNullOrWhiteSpace(executablePath) AndAlso IO.File.Exists(executablePath) Then
                    Return Icon.ExtractAssociatedIcon(executablePath)
                End If
            Catch
            End Try

            ' Returns Nothing only when both sources fail.
            Return Nothing
        End Function

        ''' <summary>
        ''' 将默认图标应用到目标窗体，不改变已有的状态图标。
        ''' </summary>
        Public Shared Sub ApplyAppIcon(targetForm As Form)
            If targetForm Is Nothing Then Return
            ' Each call creates a new Icon. When no icon is found, the form keeps the icon it
            ' already has.
            Dim appIcon = CreateAppIcon()
            If appIcon IsNot Nothing Then
                targetForm.Icon = appIcon
            End If
        End Sub
    End Class

End Namespace
