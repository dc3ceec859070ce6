Namespace My.Resources
''' <summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Public Class Icons

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub New()
        MyBase.New()
    End Sub

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Draderex.Utils.Icons", GetType(Icons).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Public Shared ReadOnly Property clear_all_field() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("clear_all_field", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property clear_cur_field() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("clear_cur_field", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property connect() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("connect", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property connections_icon_opt1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("connections_icon_opt1", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property connections_icon_opt2() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("connections_icon_opt2", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property copy_to_clipboard() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("copy_to_clipboard", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property disconnect() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("disconnect", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property edit_user_toolbar() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("edit_user_toolbar", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property file___exit() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("file___exit", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property form_context_right_click_fullscreen() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("form_context_right_click_fullscreen", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property form_context_right_click_restore_down() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("form_context_right_click_restore_down", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property form_context_right_click_snap_in() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("form_context_right_click_snap_in", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property form_context_right_click_snapout() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("form_context_right_click_snapout", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property form_context_right_click_snapped_out_maximize() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("form_context_right_click_snapped_out_maximize", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property form_context_right_click_snapped_out_minimize() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("form_context_right_click_snapped_out_minimize", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property fullscreen() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("fullscreen", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property help_____about_draderex_client() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("help_____about_draderex_client", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property lock_session() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("lock_session", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property long_arrow_pointing_up() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("long_arrow_pointing_up", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property manage_connections() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("manage_connections", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property menu_tree_opt1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("menu_tree_opt1", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property menu_tree_opt2() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("menu_tree_opt2", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property menu_tree_opt3_close() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("menu_tree_opt3_close", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property menu_tree_opt3_open() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("menu_tree_opt3_open", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property open_opt1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("open_opt1", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property open_opt2() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("open_opt2", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property options___Enviro_Scheme_opt1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("options___Enviro_Scheme_opt1", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property options___Enviro_Scheme_opt2() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("options___Enviro_Scheme_opt2", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property options___reset_typeahead() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("options___reset_typeahead", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property printing() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("printing", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property refresh() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("refresh", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property rocket_left() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("rocket_left", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property rocket_right() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("rocket_right", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property save() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("save", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property screenshot_opt1() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("screenshot_opt1", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property screenshot_opt2() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("screenshot_opt2", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property snap_in() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("snap_in", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property un_full_screen() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("un_full_screen", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property view____connection_info() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("view____connection_info", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property view____full_screen() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("view____full_screen", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property view____goto_cmd_line() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("view____goto_cmd_line", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property view____status_bar() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("view____status_bar", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property view____toolbar() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("view____toolbar", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property view___snap_out() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("view___snap_out", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property whats_new_icon() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("whats_new_icon", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

End Class
End Namespace
