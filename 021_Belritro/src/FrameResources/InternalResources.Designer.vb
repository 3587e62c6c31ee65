Option Strict On
Option Explicit On

Imports System.ComponentModel

Namespace FrameResources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module InternalResources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '<summary>
        '  返回此类使用的缓存的 ResourceManager 实例。
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("JalroNia.Desktop.Frame.InternalResources", GetType(InternalResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '<summary>
        '  使用此强类型资源类，为所有资源查找
        '  重写当前线程的 CurrentUICulture 属性。
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property BL_CORE_FRAME() As String
            Get
                Return ResourceManager.GetString("BL_CORE_FRAME", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property BL_CORE_FRAME_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("BL_CORE_FRAME_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property BL_CORE_FRAME_TEMPLATE() As String
            Get
                Return ResourceManager.GetString("BL_CORE_FRAME_TEMPLATE", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property BL_CORE_FRAME_TEMPLATE_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("BL_CORE_FRAME_TEMPLATE_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property Browse_Datas_Commands_Default_Command_xml() As String
            Get
                Return ResourceManager.GetString("Browse_Datas_Commands_Default_Command_xml", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Browse_Resources_BIM_BIN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Browse_Resources_BIM_BIN", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property Canvas() As String
            Get
                Return ResourceManager.GetString("Canvas", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CAPTION_ADD_REPORT() As String
            Get
                Return ResourceManager.GetString("CAPTION_ADD_REPORT", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CAPTION_LOCK_APPLY() As String
            Get
                Return ResourceManager.GetString("CAPTION_LOCK_APPLY", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CAPTION_TABLE_EDITOR_MERGE_ALL_RESET() As String
            Get
                Return ResourceManager.GetString("CAPTION_TABLE_EDITOR_MERGE_ALL_RESET", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CAPTION_TABLE_EDITOR_MERGE_ALL_SET() As String
            Get
                Return ResourceManager.GetString("CAPTION_TABLE_EDITOR_MERGE_ALL_SET", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CAPTION_UNLESS() As String
            Get
                Return ResourceManager.GetString("CAPTION_UNLESS", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CAPTION_UPDATE_PROJECT() As String
            Get
                Return ResourceManager.GetString("CAPTION_UPDATE_PROJECT", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CMD_STATUS_DESCRIPTION_LOGIN() As String
            Get
                Return ResourceManager.GetString("CMD_STATUS_DESCRIPTION_LOGIN", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_FILE_DEFAULT() As String
            Get
                Return ResourceManager.GetString("CODE_FILE_DEFAULT", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_PROJECT_IMPORT_EXTENSION() As String
            Get
                Return ResourceManager.GetString("CODE_PROJECT_IMPORT_EXTENSION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_RIBBON_ACTIONPACKAGE_GROUP_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("CODE_RIBBON_ACTIONPACKAGE_GROUP_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_RIBBON_CLASSIFICATION_GROUP_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("CODE_RIBBON_CLASSIFICATION_GROUP_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_RIBBON_SERVER_GROUP_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("CODE_RIBBON_SERVER_GROUP_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_RIBBON_SYSTEM_COLOR_PALETTE_GROUP_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("CODE_RIBBON_SYSTEM_COLOR_PALETTE_GROUP_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_RIBBON_SYSTEM_SECURITY_GROUP_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("CODE_RIBBON_SYSTEM_SECURITY_GROUP_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_TOOLBAR_PROJECT_USER_GROUP_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("CODE_TOOLBAR_PROJECT_USER_GROUP_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_TOOLBAR_USER_ACTION_PACKAGE_GROUP_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("CODE_TOOLBAR_USER_ACTION_PACKAGE_GROUP_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_TOOLBAR_USER_VIRTUAL_DESCRIPTION_Colors_Gradient_Close_jpg() As String
            Get
                Return ResourceManager.GetString("CODE_TOOLBAR_USER_VIRTUAL_DESCRIPTION_Colors_Gradient_Close_jpg", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_TOOLBAR_USER_VIRTUAL_DESCRIPTION_colors_palette_gradient_close_jpg() As String
            Get
                Return ResourceManager.GetString("CODE_TOOLBAR_USER_VIRTUAL_DESCRIPTION_colors_palette_gradient_close_jpg", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_VIEW_CLASSIFICATION_TEMPLATE() As String
            Get
                Return ResourceManager.GetString("CODE_VIEW_CLASSIFICATION_TEMPLATE", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_WINTAB_COLORS_SYSTEM_DEFINED_TIP() As String
            Get
                Return ResourceManager.GetString("CODE_WINTAB_COLORS_SYSTEM_DEFINED_TIP", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_WINTAB_COLORS_USER_DEFINED_COLOR_NAME_FileExtenstion() As String
            Get
                Return ResourceManager.GetString("CODE_WINTAB_COLORS_USER_DEFINED_COLOR_NAME_FileExtenstion", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_WINTAB_COLORS_USER_DEFINED_COLOR_NAME_xmlFileName() As String
            Get
                Return ResourceManager.GetString("CODE_WINTAB_COLORS_USER_DEFINED_COLOR_NAME_xmlFileName", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_WINTAB_COLORS_USER_DEFINED_PALETTE_COLOR_NAME_FileExtenstion() As String
            Get
                Return ResourceManager.GetString("CODE_WINTAB_COLORS_USER_DEFINED_PALETTE_COLOR_NAME_FileExtenstion", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_WINTAB_LINE_WEIGHT_GROUP_DEFAULT_ITEMNAME() As String
            Get
                Return ResourceManager.GetString("CODE_WINTAB_LINE_WEIGHT_GROUP_DEFAULT_ITEMNAME", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CODE_WINTAB_LINE_WEIGHT_GROUP_DEFAULT_TOOLTIP() As String
            Get
                Return ResourceManager.GetString("CODE_WINTAB_LINE_WEIGHT_GROUP_DEFAULT_TOOLTIP", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property COMMAND_DELETE_CLOSE_16_VIRTUAL_BITMAP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("COMMAND_DELETE_CLOSE_16_VIRTUAL_BITMAP", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property COMMAND_INT_IFCPERMIT_32_BITMAP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("COMMAND_INT_IFCPERMIT_32_BITMAP", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property COMMAND_INT_IMPORT_16_BITMAP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("COMMAND_INT_IMPORT_16_BITMAP", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CONFIG_ELEMENTBASE_FILEEXTENSION() As String
            Get
                Return ResourceManager.GetString("CONFIG_ELEMENTBASE_FILEEXTENSION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CONFIG_SECTION_9000_EXTRACTOR_IFCEXTRACTOR_9000_BUILDELEMENTMODEL_DEFAULTMODEL() As String
            Get
                Return ResourceManager.GetString("CONFIG_SECTION_9000_EXTRACTOR_IFCEXTRACTOR_9000_BUILDELEMENTMODEL_DEFAULTMODEL", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CONFIG_WIDGET_SECTION_0005_EVENT() As String
            Get
                Return ResourceManager.GetString("CONFIG_WIDGET_SECTION_0005_EVENT", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CONFIG_WINDOW_STATE_FILE_EXTENSION() As String
            Get
                Return ResourceManager.GetString("CONFIG_WINDOW_STATE_FILE_EXTENSION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CONFIG_WORKSPACE_BUILD() As String
            Get
                Return ResourceManager.GetString("CONFIG_WORKSPACE_BUILD", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CONFIRM_THE_APPLICATION() As String
            Get
                Return ResourceManager.GetString("CONFIRM_THE_APPLICATION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_EVALUATION_FILEEXTENSION() As String
            Get
                Return ResourceManager.GetString("CORE_EVALUATION_FILEEXTENSION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_EVALUATION_GRID_SETTING_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("CORE_EVALUATION_GRID_SETTING_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_EXTRACTOR_TEMPLATE_DEFAULT_METHOD_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("CORE_EXTRACTOR_TEMPLATE_DEFAULT_METHOD_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_FRAME_CATEGROUP_NAME() As String
            Get
                Return ResourceManager.GetString("CORE_FRAME_CATEGROUP_NAME", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_FRAME_LABEL_MANAGERCAPTION() As String
            Get
                Return ResourceManager.GetString("CORE_FRAME_LABEL_MANAGERCAPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_PROJECT_ACTIONPACKAGE_GROUP_INCLUDEITEMS() As String
            Get
                Return ResourceManager.GetString("CORE_PROJECT_ACTIONPACKAGE_GROUP_INCLUDEITEMS", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_PROJECT_ACTIONPACKAGE_GROUP_ITEMNAME() As String
            Get
                Return ResourceManager.GetString("CORE_PROJECT_ACTIONPACKAGE_GROUP_ITEMNAME", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_RIBBON_BUILD() As String
            Get
                Return ResourceManager.GetString("CORE_RIBBON_BUILD", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_TOOLTIP_TEXT_ADD_REPORT() As String
            Get
                Return ResourceManager.GetString("CORE_TOOLTIP_TEXT_ADD_REPORT", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_TOOLTIP_TEXT_EDUCATION() As String
            Get
                Return ResourceManager.GetString("CORE_TOOLTIP_TEXT_EDUCATION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property CORE_TOOLTIP_TEXT_VIRTUAL() As String
            Get
                Return ResourceManager.GetString("CORE_TOOLTIP_TEXT_VIRTUAL", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property Defines_Defines_Task_Solver_xml() As String
            Get
                Return ResourceManager.GetString("Defines_Defines_Task_Solver_xml", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property DOMAIN_CORE_FRAME_PanelCaption() As String
            Get
                Return ResourceManager.GetString("DOMAIN_CORE_FRAME_PanelCaption", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property DOMAIN_CORE_FRAME_PanelCaptionEntry_Key_DOMAIN_CORE_FRAME_PanelCaption() As String
            Get
                Return ResourceManager.GetString("DOMAIN_CORE_FRAME_PanelCaptionEntry_Key_DOMAIN_CORE_FRAME_PanelCaption", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property empty() As String
            Get
                Return ResourceManager.GetString("empty", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property entry() As String
            Get
                Return ResourceManager.GetString("entry", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property form() As String
            Get
                Return ResourceManager.GetString("form", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Format_Bitmap_Default() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Format_Bitmap_Default", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property Format_EXT_Default_xml() As String
            Get
                Return ResourceManager.GetString("Format_EXT_Default_xml", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Format_Frame() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Format_Frame", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property FORMS() As String
            Get
                Return ResourceManager.GetString("FORMS", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property FORMS_BASE_TABCONTROLS() As String
            Get
                Return ResourceManager.GetString("FORMS_BASE_TABCONTROLS", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property GROUP() As String
            Get
                Return ResourceManager.GetString("GROUP", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property GROUP_TEXT() As String
            Get
                Return ResourceManager.GetString("GROUP_TEXT", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property ICON_DeleteRecord() As String
            Get
                Return ResourceManager.GetString("ICON_DeleteRecord", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property icons_16_add_bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icons_16_add_bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property icons_16_database_add_bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("icons_16_database_add_bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property icons_16_page_bitmap() As String
            Get
                Return ResourceManager.GetString("icons_16_page_bitmap", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property image1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("image1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property INTEGRATION() As String
            Get
                Return ResourceManager.GetString("INTEGRATION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property INTEGRATION_IMPORT() As String
            Get
                Return ResourceManager.GetString("INTEGRATION_IMPORT", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property IsMergeAll() As String
            Get
                Return ResourceManager.GetString("IsMergeAll", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property Palette() As String
            Get
                Return ResourceManager.GetString("Palette", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property PanelCaption() As String
            Get
                Return ResourceManager.GetString("PanelCaption", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property Procedure_Name() As String
            Get
                Return ResourceManager.GetString("Procedure_Name", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property ProcedureSequence_Name() As String
            Get
                Return ResourceManager.GetString("ProcedureSequence_Name", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property PROFILE_CORE_CATEGROUP_NAME() As String
            Get
                Return ResourceManager.GetString("PROFILE_CORE_CATEGROUP_NAME", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Project_form_node_bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Project_form_node_bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Project_model_expand_bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Project_model_expand_bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property project_new_24_bitmap() As String
            Get
                Return ResourceManager.GetString("project_new_24_bitmap", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property Progress() As String
            Get
                Return ResourceManager.GetString("PROGRESS", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Property_collapse_bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Property_collapse_bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property PROPERTY_ORDER() As String
            Get
                Return ResourceManager.GetString("PROPERTY_ORDER", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property PROPERTY_VALUEENTRY_CODE_FileExtenstion() As String
            Get
                Return ResourceManager.GetString("PROPERTY_VALUEENTRY_CODE_FileExtenstion", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property PROPERTY_VALUEENTRY_CODE_xmlFileName() As String
            Get
                Return ResourceManager.GetString("PROPERTY_VALUEENTRY_CODE_xmlFileName", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property PROPERTY_VALUEENTRY_KEY_KEY() As String
            Get
                Return ResourceManager.GetString("PROPERTY_VALUEENTRY_KEY_KEY", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property PROPERTY_VALUEENTRY_KEY_PANELCAPTION() As String
            Get
                Return ResourceManager.GetString("PROPERTY_VALUEENTRY_KEY_PANELCAPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property PROPERTY_VALUEENTRY_KEY_VALUEENTRY() As String
            Get
                Return ResourceManager.GetString("PROPERTY_VALUEENTRY_KEY_VALUEENTRY", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property PROPERTY_VALUEENTRY_POINTSPARAMETER_METHODPARAMETER() As String
            Get
                Return ResourceManager.GetString("PROPERTY_VALUEENTRY_POINTSPARAMETER_METHODPARAMETER", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property RecordType_CaptionSetting() As String
            Get
                Return ResourceManager.GetString("RecordType_CaptionSetting", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property Recordtype_ToolSetting() As String
            Get
                Return ResourceManager.GetString("Recordtype_ToolSetting", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property RecordType_WinTab_Setting_PropertiesName_GroupTextSetting() As String
            Get
                Return ResourceManager.GetString("RecordType_WinTab_Setting_PropertiesName_GroupTextSetting", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property REFERENCE() As String
            Get
                Return ResourceManager.GetString("REFERENCE", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property RIBBON_REPORT() As String
            Get
                Return ResourceManager.GetString("RIBBON_REPORT", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property RULE_PROJECT() As String
            Get
                Return ResourceManager.GetString("RULE_PROJECT", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property SANKEY() As String
            Get
                Return ResourceManager.GetString("SANKEY", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property SERVICE() As String
            Get
                Return ResourceManager.GetString("SERVICE", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property SortOrderAscending() As String
            Get
                Return ResourceManager.GetString("SortOrderAscending", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property SQL_Colors_Gradient_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SQL_Colors_Gradient_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property StartPage_Form_Document_Pages_Instruction_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StartPage_Form_Document_Pages_Instruction_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Tool_BuildingElement_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tool_BuildingElement_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Tree_Catergories_Save_32_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tree_Catergories_Save_32_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Tree_Catergory_Add_32_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tree_Catergory_Add_32_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Tree_Catergory_ExportVisio_32_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tree_Catergory_ExportVisio_32_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Tree_Catergory_Export_32_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tree_Catergory_Export_32_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Tree_Catergory_Import_32_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tree_Catergory_Import_32_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Tree_Catergory_Lock_32_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tree_Catergory_Lock_32_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property UltraTree_Group32_Search_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UltraTree_Group32_Search_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property UltraTree_IfcExtractor_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UltraTree_IfcExtractor_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Widget_UIControl_Detail_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Widget_UIControl_Detail_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property WinTab_SQL_Editor_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WinTab_SQL_Editor_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property Widget_UIControl_Relationship_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Widget_UIControl_Relationship_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property RIBBON_HELP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RIBBON_HELP", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property WidgetsUIControl() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WidgetsUIControl", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property WinTab_BuildingElement_PhysicalElement_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WinTab_BuildingElement_PhysicalElement_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property WinTab_BuildingElement_SpatialElement_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WinTab_BuildingElement_SpatialElement_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property WinTab_Colors_Gradient_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WinTab_Colors_Gradient_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property WinTab_Colors_Palette_Gradient_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WinTab_Colors_Palette_Gradient_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property WinTab_Form_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WinTab_Form_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property WinTab_FormDesign_Bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WinTab_FormDesign_Bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property widget_ui_datasource_group() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("widget_ui_datasource_group", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property widget_ui_level_style_32() As String
            Get
                Return ResourceManager.GetString("widget_ui_level_style_32", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property widget_ui_relation_form_32() As String
            Get
                Return ResourceManager.GetString("widget_ui_relation_form_32", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property widget_ui_resource_page_32() As String
            Get
                Return ResourceManager.GetString("widget_ui_resource_page_32", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property widget_ui_toolbar_commands_condition_xml() As String
            Get
                Return ResourceManager.GetString("widget_ui_toolbar_commands_condition_xml", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property widget_ui_Toolbars_event_xml() As String
            Get
                Return ResourceManager.GetString("widget_ui_Toolbars_event_xml", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property widget_ui_toolbox_extraction_pick() As String
            Get
                Return ResourceManager.GetString("widget_ui_toolbox_extraction_pick", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WinTab_Action_Package_Default() As String
            Get
                Return ResourceManager.GetString("WinTab_Action_Package_Default", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WinTab_Command_Class_Default() As String
            Get
                Return ResourceManager.GetString("WinTab_Command_Class_Default", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WinTab_Command_Parameter_Default() As String
            Get
                Return ResourceManager.GetString("WinTab_Command_Parameter_Default", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property widget_ui_service_32_bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("widget_ui_service_32_bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property widget_ui_tabgroup_32() As String
            Get
                Return ResourceManager.GetString("widget_ui_tabgroup_32", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property widget_workspace_private_workspace_build_32_bitmap() As String
            Get
                Return ResourceManager.GetString("widget_workspace_private_workspace_build_32_bitmap", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property widget_On_MouseLeave_Event_xml() As String
            Get
                Return ResourceManager.GetString("widget_On_MouseLeave_Event_xml", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property window() As String
            Get
                Return ResourceManager.GetString("window", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WINDOW_LAYOUT_CONFIG_FILE_EXTENTION() As String
            Get
                Return ResourceManager.GetString("WINDOW_LAYOUT_CONFIG_FILE_EXTENTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WINDOW_LAYOUT_DEFAULT_BEHAVIOR_CMD_MODEL() As String
            Get
                Return ResourceManager.GetString("WINDOW_LAYOUT_DEFAULT_BEHAVIOR_CMD_MODEL", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WINDOW_WIDGETS_LEVEL_FILE_EXTENSION() As String
            Get
                Return ResourceManager.GetString("WINDOW_WIDGETS_LEVEL_FILE_EXTENSION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WINDOW_WIDGETS_LEVEL_LOADINGTEMPLATE() As String
            Get
                Return ResourceManager.GetString("WINDOW_WIDGETS_LEVEL_LOADINGTEMPLATE", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WINDOW_WINDFORM_STRUCTURE_COLLECTION() As String
            Get
                Return ResourceManager.GetString("WINDOW_WINDFORM_STRUCTURE_COLLECTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WINDOW_WINFORM_BEHAVIOR_COLLECTION() As String
            Get
                Return ResourceManager.GetString("WINDOW_WINFORM_BEHAVIOR_COLLECTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WINDOWS_WIDGETS_PANEL_FILEEXTENSION() As String
            Get
                Return ResourceManager.GetString("WINDOWS_WIDGETS_PANEL_FILEEXTENSION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WINTAB_TITLE_WINDOW_IESCHEDULE_CAPTION() As String
            Get
                Return ResourceManager.GetString("WINTAB_TITLE_WINDOW_IESCHEDULE_CAPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WINTAB_TITLE_WINDOW_IFCSTOREYCABINET_CAPTION() As String
            Get
                Return ResourceManager.GetString("WINTAB_TITLE_WINDOW_IFCSTOREYCABINET_CAPTION", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property Workspace() As String
            Get
                Return ResourceManager.GetString("workspace", resourceCulture)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property workspace_bitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("workspace_bitmap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找 System.Drawing.Bitmap 类型的本地化资源。
        '</summary>
        Friend ReadOnly Property workspace_bitmap2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("workspace_bitmap2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '<summary>
        '  查找本地化字符串。
        '</summary>
        Friend ReadOnly Property WORKSPACE_COLLECTION() As String
            Get
                Return ResourceManager.GetString("WORKSPACE_COLLECTION", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
