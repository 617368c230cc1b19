Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("gsqlcmd.Resources", GetType(Resources).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property cmd() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("cmd", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property DatabaseObjectNotExists() As String
            Get
                Return ResourceManager.GetString("DatabaseObjectNotExists", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EnterpriseEditionRequired() As String
            Get
                Return ResourceManager.GetString("EnterpriseEditionRequired", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Help() As String
            Get
                Return ResourceManager.GetString("Help", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property HelpShort() As String
            Get
                Return ResourceManager.GetString("HelpShort", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NotEnoughParameters() As String
            Get
                Return ResourceManager.GetString("NotEnoughParameters", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ParameterIsNotAllowed() As String
            Get
                Return ResourceManager.GetString("ParameterIsNotAllowed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property table_template_default() As String
            Get
                Return ResourceManager.GetString("table_template_default", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property TableRequired() As String
            Get
                Return ResourceManager.GetString("TableRequired", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property UnknownMode() As String
            Get
                Return ResourceManager.GetString("UnknownMode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property UnknownOption() As String
            Get
                Return ResourceManager.GetString("UnknownOption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property UnsupportedDatabaseObject() As String
            Get
                Return ResourceManager.GetString("UnsupportedDatabaseObject", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
