Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class ImagesPanneaux
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ImagesPanneaux", GetType(ImagesPanneaux).Assembly)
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
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Charolaise68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Charolaise68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Holstein68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Holstein68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Jersiaise68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Jersiaise68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_JersiaiseOS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_JersiaiseOS", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Limousine68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Limousine68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Montbeliearde68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Montbeliearde68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Normande68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Normande68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Raciaux67() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Raciaux67", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Salers68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Salers68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Simmental68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Simmental68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Panneaux_Vosgienne68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Panneaux_Vosgienne68", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
