Namespace Services

    ''' <summary>
    ''' 统一管理 SVG 图标资源的语义键与路径映射；颜色自动跟随外观主题。
    ''' </summary>
    Public Enum AppIconKey
        ''' <summary>
        ''' Members take their numeric values from declaration order. Inserting a member before
        ''' others shifts every later value, so anything that stores the numbers would then read a
        ''' different key.
        ''' </summary>
        PlayWhite        '运行主按钮
        PlayAccent       '运行次按钮
        StopWhite        '停止主按钮
        StopDanger       '停止次按钮
        CompareWhite     '比较主按钮
        ComparePrimary   '比较次按钮
        GalleryWhite     '基准选择主按钮
        GalleryTeal      '基准选择次按钮
        SitemapWhite     '同步站点地图主按钮
        SitemapPrimary   '同步站点地图次按钮
        FolderOpen       '打开目录
        FolderBaseline   '打开基准目录
        TrashPrimary     '删除当日目录
        TrashDanger      '删除基准目录及记录
        ZoomFit          '适应窗口
        ZoomActual       '实际大小
        ZoomReset        '重置
        ImageAfter       '查看实时截图
        ImageDiff        '查看差异图片
        ImageBefore      '查看基准截图
        GlobeAccent      'Sirius直接打开
        CopyPrimary      '复制标题次按钮
        CopyPath         '复制路径次按钮
        SaveTeal         '更新基准次按钮
        RefreshAccent    '刷新目录次按钮
        FilterPrimary    '筛选所有目录标签按钮
        FilterDiff       '筛选差异目录标签按钮
        UpdateCheckTeal  '更新检查次按钮
        InfoPrimary      '关于次按钮
        ExitMuted        '退出次按钮
        SiriusLinkMuted  '访问SiriusLink文档库
        CutPrimary       '剪切次按钮
        PastePrimary     '粘贴次按钮
        SelectAllPrimary '全选次按钮
        CleanListPrimary '清理URL列表中重复URL及去掉两端空格
        AppLogo          '应用图标
        ManualBook       '用户手册
        SettingsPrimary  '系统配置
        DetailPrimary    '详情图标
    End Enum

End Namespace
