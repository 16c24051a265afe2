Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Public Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ZENLELIX.ZenvoTia.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property _Next() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Next", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property bmp1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bmp1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property bmp3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bmp3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property Cancel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cancel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property Category_DockingNotification() As String
            Get
                Return ResourceManager.GetString("Category_DockingNotification", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property Category_PropertyChanged() As String
            Get
                Return ResourceManager.GetString("Category_PropertyChanged", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property colorgs() As String
            Get
                Return ResourceManager.GetString("colorgs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property colorNgs() As String
            Get
                Return ResourceManager.GetString("colorNgs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property colorNgs2() As String
            Get
                Return ResourceManager.GetString("colorNgs2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property colorNps() As String
            Get
                Return ResourceManager.GetString("colorNps", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property colorNps2() As String
            Get
                Return ResourceManager.GetString("colorNps2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property colorNvs() As String
            Get
                Return ResourceManager.GetString("colorNvs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property colorNvs2() As String
            Get
                Return ResourceManager.GetString("colorNvs2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property colorps() As String
            Get
                Return ResourceManager.GetString("colorps", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property colorvs() As String
            Get
                Return ResourceManager.GetString("colorvs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property conc() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("conc", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Public ReadOnly Property Courier() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Courier", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon.
        '''</summary>
        Public ReadOnly Property ZenleLixBridge() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("ZenleLixBridge", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockAreaEditor_FloatCheckBoxText() As String
            Get
                Return ResourceManager.GetString("DockAreaEditor_FloatCheckBoxText", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_AllowEndUserDocking_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_AllowEndUserDocking_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_AutoHidePortion_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_AutoHidePortion_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_CloseButton_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_CloseButton_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_CloseButtonVisible_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_CloseButtonVisible_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_Constructor_InvalidForm() As String
            Get
                Return ResourceManager.GetString("DockContent_Constructor_InvalidForm", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_DockAreas_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_DockAreas_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_DockStateChanged_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_DockStateChanged_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_HideOnClose_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_HideOnClose_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_ShowHint_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_ShowHint_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_TabPageContextMenu_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_TabPageContextMenu_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_TabText_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_TabText_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContent_ToolTipText_Description() As String
            Get
                Return ResourceManager.GetString("DockContent_ToolTipText_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_AutoHidePortion_OutOfRange() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_AutoHidePortion_OutOfRange", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_DockAreas_InvalidValue() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_DockAreas_InvalidValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_DockPane_InvalidValue() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_DockPane_InvalidValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_FloatPane_InvalidValue() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_FloatPane_InvalidValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_IsFloat_InvalidValue() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_IsFloat_InvalidValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_SetDockState_InvalidState() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_SetDockState_InvalidState", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_SetDockState_NullPanel() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_SetDockState_NullPanel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_Show_InvalidBeforeContent() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_Show_InvalidBeforeContent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_Show_InvalidDockState() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_Show_InvalidDockState", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_Show_InvalidPrevPane() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_Show_InvalidPrevPane", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_Show_NullDockPanel() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_Show_NullDockPanel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_Show_NullPane() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_Show_NullPane", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockContentHandler_ShowHint_InvalidValue() As String
            Get
                Return ResourceManager.GetString("DockContentHandler_ShowHint_InvalidValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockHandler_TabPageContextMenuStrip_Description() As String
            Get
                Return ResourceManager.GetString("DockHandler_TabPageContextMenuStrip_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PaneDiamond() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PaneDiamond", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PaneDiamond_Bottom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PaneDiamond_Bottom", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property Dockindicator_PaneDiamond_Fill() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Dockindicator_PaneDiamond_Fill", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PaneDiamond_Hotspot() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PaneDiamond_Hotspot", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PaneDiamond_HotspotIndex() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PaneDiamond_HotspotIndex", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PaneDiamond_Left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PaneDiamond_Left", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PaneDiamond_Right() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PaneDiamond_Right", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PaneDiamond_Top() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PaneDiamond_Top", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelBottom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelBottom", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelBottom_Active() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelBottom_Active", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelFill() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelFill", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelFill_Active() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelFill_Active", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelLeft() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelLeft", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelLeft_Active() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelLeft_Active", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelRight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelRight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelRight_Active() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelRight_Active", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelTop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelTop", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockIndicator_PanelTop_Active() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockIndicator_PanelTop_Active", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockIndicator_ToolTipText() As String
            Get
                Return ResourceManager.GetString("DockIndicator_ToolTipText", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_ActiveContent_InvalidValue() As String
            Get
                Return ResourceManager.GetString("DockPane_ActiveContent_InvalidValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockPane_AutoHide() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockPane_AutoHide", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockPane_Close() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockPane_Close", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_Constructor_NullContent() As String
            Get
                Return ResourceManager.GetString("DockPane_Constructor_NullContent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_Constructor_NullDockPanel() As String
            Get
                Return ResourceManager.GetString("DockPane_Constructor_NullDockPanel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockPane_Dock() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockPane_Dock", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_DockTo_InvalidContainer() As String
            Get
                Return ResourceManager.GetString("DockPane_DockTo_InvalidContainer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_DockTo_NoPrevPane() As String
            Get
                Return ResourceManager.GetString("DockPane_DockTo_NoPrevPane", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_DockTo_NullContainer() As String
            Get
                Return ResourceManager.GetString("DockPane_DockTo_NullContainer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_DockTo_NullPrevPane() As String
            Get
                Return ResourceManager.GetString("DockPane_DockTo_NullPrevPane", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_DockTo_SelfPrevPane() As String
            Get
                Return ResourceManager.GetString("DockPane_DockTo_SelfPrevPane", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_FloatWindow_InvalidValue() As String
            Get
                Return ResourceManager.GetString("DockPane_FloatWindow_InvalidValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockPane_Option() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockPane_Option", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockPane_OptionAddNewWindow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockPane_OptionAddNewWindow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property DockPane_OptionOverflow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DockPane_OptionOverflow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_SetContentIndex_InvalidContent() As String
            Get
                Return ResourceManager.GetString("DockPane_SetContentIndex_InvalidContent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_SetContentIndex_InvalidIndex() As String
            Get
                Return ResourceManager.GetString("DockPane_SetContentIndex_InvalidIndex", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPane_SetDockState_InvalidState() As String
            Get
                Return ResourceManager.GetString("DockPane_SetDockState_InvalidState", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPaneCaption_ToolTipAutoHide() As String
            Get
                Return ResourceManager.GetString("DockPaneCaption_ToolTipAutoHide", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPaneCaption_ToolTipClose() As String
            Get
                Return ResourceManager.GetString("DockPaneCaption_ToolTipClose", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPaneCaption_ToolTipOptions() As String
            Get
                Return ResourceManager.GetString("DockPaneCaption_ToolTipOptions", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_ActiveAutoHideContent_InvalidValue() As String
            Get
                Return ResourceManager.GetString("DockPanel_ActiveAutoHideContent_InvalidValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_ActiveContentChanged_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_ActiveContentChanged_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_ActiveDocumentChanged_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_ActiveDocumentChanged_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_ActivePaneChanged_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_ActivePaneChanged_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_AllowEndUserDocking_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_AllowEndUserDocking_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_AllowEndUserNestedDocking_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_AllowEndUserNestedDocking_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_ContentAdded_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_ContentAdded_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_ContentRemoved_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_ContentRemoved_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_DefaultFloatWindowSize_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_DefaultFloatWindowSize_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_DockBottomPortion_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_DockBottomPortion_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_DockLeftPortion_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_DockLeftPortion_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_DockPanelSkin() As String
            Get
                Return ResourceManager.GetString("DockPanel_DockPanelSkin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_DockRightPortion_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_DockRightPortion_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_DockTopPortion_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_DockTopPortion_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_DocumentStyle_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_DocumentStyle_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_DocumentTabStripLocation() As String
            Get
                Return ResourceManager.GetString("DockPanel_DocumentTabStripLocation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_LoadFromXml_AlreadyInitialized() As String
            Get
                Return ResourceManager.GetString("DockPanel_LoadFromXml_AlreadyInitialized", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_LoadFromXml_InvalidFormatVersion() As String
            Get
                Return ResourceManager.GetString("DockPanel_LoadFromXml_InvalidFormatVersion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_LoadFromXml_InvalidXmlFormat() As String
            Get
                Return ResourceManager.GetString("DockPanel_LoadFromXml_InvalidXmlFormat", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_ParentForm_Invalid() As String
            Get
                Return ResourceManager.GetString("DockPanel_ParentForm_Invalid", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_Persistor_XmlFileComment1() As String
            Get
                Return ResourceManager.GetString("DockPanel_Persistor_XmlFileComment1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_Persistor_XmlFileComment2() As String
            Get
                Return ResourceManager.GetString("DockPanel_Persistor_XmlFileComment2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_RightToLeftLayout_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_RightToLeftLayout_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_SetPaneIndex_InvalidIndex() As String
            Get
                Return ResourceManager.GetString("DockPanel_SetPaneIndex_InvalidIndex", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_SetPaneIndex_InvalidPane() As String
            Get
                Return ResourceManager.GetString("DockPanel_SetPaneIndex_InvalidPane", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPanel_ShowDocumentIcon_Description() As String
            Get
                Return ResourceManager.GetString("DockPanel_ShowDocumentIcon_Description", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPaneStrip_ToolTipClose() As String
            Get
                Return ResourceManager.GetString("DockPaneStrip_ToolTipClose", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property DockPaneStrip_ToolTipWindowList() As String
            Get
                Return ResourceManager.GetString("DockPaneStrip_ToolTipWindowList", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property First() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("First", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property FloatWindow_Constructor_NullDockPanel() As String
            Get
                Return ResourceManager.GetString("FloatWindow_Constructor_NullDockPanel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property FloatWindow_SetPaneIndex_InvalidIndex() As String
            Get
                Return ResourceManager.GetString("FloatWindow_SetPaneIndex_InvalidIndex", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property FloatWindow_SetPaneIndex_InvalidPane() As String
            Get
                Return ResourceManager.GetString("FloatWindow_SetPaneIndex_InvalidPane", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property help() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("help", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property IDockDragSource_DockTo_InvalidPanel() As String
            Get
                Return ResourceManager.GetString("IDockDragSource_DockTo_InvalidPanel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property Last() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Last", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property Lightps() As String
            Get
                Return ResourceManager.GetString("Lightps", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property Lightvs() As String
            Get
                Return ResourceManager.GetString("Lightvs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property miCheckBox16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("miCheckBox16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Public ReadOnly Property miPan4() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("miPan4", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property miRefreshWindow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("miRefreshWindow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msEditDelete20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msEditDelete20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msFileCapturePicture20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msFileCapturePicture20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msFileCreateReport20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msFileCreateReport20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msFileExportMDB20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msFileExportMDB20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msFileExportXLS20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msFileExportXLS20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msFilePrintGraphics20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msFilePrintGraphics20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msFileSave20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msFileSave20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msMovePointsLinesAreas16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msMovePointsLinesAreas16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msOptionsShowModelExplorer20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msOptionsShowModelExplorer20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property msViewPreviousZoom20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("msViewPreviousZoom20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property Previous() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Previous", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property Steel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Steel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property Textureps() As String
            Get
                Return ResourceManager.GetString("Textureps", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property Texturevs() As String
            Get
                Return ResourceManager.GetString("Texturevs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tiDown() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tiDown", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tiDown16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tiDown16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tiUp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tiUp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tiUp16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tiUp16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property ts3D() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ts3D", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsAdd() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsAdd", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsAddCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsAddCopy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsApply() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsApply", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsApplyAdd() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsApplyAdd", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsApplyDelete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsApplyDelete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsApplyReplace() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsApplyReplace", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsAutoRenameStories() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsAutoRenameStories", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsBlank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsBlank", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsCalculationForm() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsCalculationForm", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsClearSelection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsClearSelection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsCollapseAll() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsCollapseAll", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsConcreteMomentFrame() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsConcreteMomentFrame", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsConcreteShearWall() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsConcreteShearWall", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsConvertToUserDefined() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsConvertToUserDefined", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsDefault3DView() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsDefault3DView", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsDelete16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsDelete16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsDeleteStory() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsDeleteStory", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsDeselect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsDeselect", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsDivideStory() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsDivideStory", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsElevation() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsElevation", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsExpandAll() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsExpandAll", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsExpandCollapse() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsExpandCollapse", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsExport() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsExport", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsForcesStresses() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsForcesStresses", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsFormDelete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsFormDelete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsGetPreviousSelection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsGetPreviousSelection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsGridOnly() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsGridOnly", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsImport() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsImport", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsInfo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsInfo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsInfo20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsInfo20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsInsertStory() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsInsertStory", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsMoveDown() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsMoveDown", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsMoveLeft() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsMoveLeft", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsMoveRight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsMoveRight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsMoveUp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsMoveUp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsNamedDisplay() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsNamedDisplay", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsNamedUnitsSets() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsNamedUnitsSets", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsOpen16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsOpen16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsPlan() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsPlan", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsQuickLines() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsQuickLines", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsQuickUnitsSets() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsQuickUnitsSets", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsResetCurrentChanges() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsResetCurrentChanges", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsResetFormToDefaultLayout() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsResetFormToDefaultLayout", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsResetToDefaults() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsResetToDefaults", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsSave16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsSave16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsSaveAs16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsSaveAs16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsSelect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsSelect", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsShowAllX() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsShowAllX", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsShowAllY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsShowAllY", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsShowAllZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsShowAllZ", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsShowDefinitionForm() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsShowDefinitionForm", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsShowDeformedShape() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsShowDeformedShape", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsSort() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsSort", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsSteelBracedFrame() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsSteelBracedFrame", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsSteelMomentFrame() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsSteelMomentFrame", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsTable() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsTable", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsUndeformedShape() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsUndeformedShape", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsUnits() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsUnits", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsViewFile() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsViewFile", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsXY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsXY", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsXZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsXZ", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property tsYZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("tsYZ", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
