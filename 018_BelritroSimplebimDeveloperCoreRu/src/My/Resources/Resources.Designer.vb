Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Třída prostředku se silným typem pro lokalizované řetězce atd.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Vrací vyrovnávací paměť ResourceManager použitou touto třídou.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("JalroNia.Core.Runtime.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Přepíše vlastnost CurrentUICulture aktuálního vlákna pro všechna
        '''  vyhledání prostředků pomocí této třídy prostředku se silným typem.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Hledá místní prostředek typu System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property addToSelectionIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("addToSelectionIcon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Hledá místní prostředek typu System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property constraining_error_big() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("constraining_error_big", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Hledá místní prostředek typu System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property constraining_ok_big() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("constraining_ok_big", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Hledá místní prostředek typu System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property constraining_success_big() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("constraining_success_big", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Hledá místní prostředek typu System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property constraining_warning_big() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("constraining_warning_big", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Hledá místní prostředek typu System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property description_error_big() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("description_error_big", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Hledá místní prostředek typu System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property description_ok_big() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("description_ok_big", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Hledá místní prostředek typu System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property description_success_big() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("description_success_big", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Hledá místní prostředek typu System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property description_warning_big() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("description_warning_big", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
