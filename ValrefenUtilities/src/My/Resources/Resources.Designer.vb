Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Valrefen.Utilities.Resources", GetType(Resources).Assembly)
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
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CalcGridMeterAiming_Directional() As String
            Get
                Return ResourceManager.GetString("CalcGridMeterAiming_Directional", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CalcGridMeterAiming_HorizontalDown() As String
            Get
                Return ResourceManager.GetString("CalcGridMeterAiming_HorizontalDown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CalcGridMeterAiming_HorizontalUp() As String
            Get
                Return ResourceManager.GetString("CalcGridMeterAiming_HorizontalUp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CalcGridMeterAiming_None() As String
            Get
                Return ResourceManager.GetString("CalcGridMeterAiming_None", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CalcGridMeterAiming_Normal() As String
            Get
                Return ResourceManager.GetString("CalcGridMeterAiming_Normal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CalcGridMeterAiming_VerticalEast() As String
            Get
                Return ResourceManager.GetString("CalcGridMeterAiming_VerticalEast", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CalcGridMeterAiming_VerticalNorth() As String
            Get
                Return ResourceManager.GetString("CalcGridMeterAiming_VerticalNorth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CalcGridMeterAiming_VerticalSouth() As String
            Get
                Return ResourceManager.GetString("CalcGridMeterAiming_VerticalSouth", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CalcGridMeterAiming_VerticalWest() As String
            Get
                Return ResourceManager.GetString("CalcGridMeterAiming_VerticalWest", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property DisplayPrecisionMode_Automatic() As String
            Get
                Return ResourceManager.GetString("DisplayPrecisionMode_Automatic", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property DisplayPrecisionMode_FixedDecimals() As String
            Get
                Return ResourceManager.GetString("DisplayPrecisionMode_FixedDecimals", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property DisplayPrecisionMode_SignificantFigures() As String
            Get
                Return ResourceManager.GetString("DisplayPrecisionMode_SignificantFigures", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PhotometricToolboxBanner() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PhotometricToolboxBanner", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property StaggerSpacing_FifthSpacing() As String
            Get
                Return ResourceManager.GetString("StaggerSpacing_FifthSpacing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property StaggerSpacing_FourthSpacing() As String
            Get
                Return ResourceManager.GetString("StaggerSpacing_FourthSpacing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property StaggerSpacing_HalfSpacing() As String
            Get
                Return ResourceManager.GetString("StaggerSpacing_HalfSpacing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property StaggerSpacing_None() As String
            Get
                Return ResourceManager.GetString("StaggerSpacing_None", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property StaggerSpacing_SixthSpacing() As String
            Get
                Return ResourceManager.GetString("StaggerSpacing_SixthSpacing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property StaggerSpacing_ThirdSpacing() As String
            Get
                Return ResourceManager.GetString("StaggerSpacing_ThirdSpacing", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
