Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("TorvaNex.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property centerFooter() As String
            Get
                Return ResourceManager.GetString("centerFooter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property leftFooterEmail() As String
            Get
                Return ResourceManager.GetString("leftFooterEmail", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property leftFooterPhone() As String
            Get
                Return ResourceManager.GetString("leftFooterPhone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property leftHeaderClient() As String
            Get
                Return ResourceManager.GetString("leftHeaderClient", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property leftHeaderEvent() As String
            Get
                Return ResourceManager.GetString("leftHeaderEvent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property leftHeaderLocation() As String
            Get
                Return ResourceManager.GetString("leftHeaderLocation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RightHeader() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RightHeader", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
