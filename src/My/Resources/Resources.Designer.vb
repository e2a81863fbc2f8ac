Option Strict On
Option Explicit On

Imports System
Imports System.Reflection
Imports System.Resources
Imports System.Globalization
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Diagnostics

Namespace My.Resources
    
    '''<summary>
    '''  Классс ресурса со строгой типизацией для поиска локализованных строк и т.д.
    '''</summary>
    <GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     DebuggerNonUserCodeAttribute(),  _
     Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Partial Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Возвращает относящийся к этому классу экземпляр ResourceManager, использованный CLR.
        '''</summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Infedit.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Перезаписывает свойство CurrentUICulture текущего потока для всех
        '''  обращений к ресурсу с помощью этого класса ресурса со строгой типизацией.
        '''</summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку, похожую на // Where Infedit finds each area of the ROM. Offsets are file offsets, the 16-byte header
        '''// included; $ marks hex. A section&apos;s expressions may use screen, area, group (screen \ 64),
        '''// half (screen \ 128), x (screen Mod 16) and y (screen \ 16).
        '''Rom:
        '''    Area:
        '''        Name = Overworld 1
        '''[остаток строки усечен]&quot;;.
        '''</summary>
        Friend ReadOnly Property DefaultRomFormat() As String
            Get
                Return ResourceManager.GetString("DefaultRomFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованную строку, похожую на Legend:
        '''Solid outline - Start
        '''Hollow outline - attract
        '''Flickering - slow push (no items)
        '''Yellow - Normal
        '''Black - only accessible with wand
        '''Underlined - Accessible with push item
        '''Dimmed same symbol - push block/dive/burn
        '''.
        '''</summary>
        Friend ReadOnly Property editor_legend() As String
            Get
                Return ResourceManager.GetString("editor_legend", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованный ресурс типа System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RevealIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RevealIcon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Ищет локализованный ресурс типа System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RevealMoveIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RevealMoveIcon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
