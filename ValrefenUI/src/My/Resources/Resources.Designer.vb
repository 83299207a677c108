Namespace My.Resources

    ''' <summary>
    ''' The library's resources: images and the localized texts looked up by ControlExtensions.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Public Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Valrefen.UI.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Public Property Culture() As Global.System.Globalization.CultureInfo

        Public ReadOnly Property Insert_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Insert_16x16", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Notes_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Notes_16x16", Culture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
