''' <summary>
''' Passes the enum type and this project's resources to EnumResourceConverter.
''' </summary>
Class EnumLocalizationConverter
    Inherits EnumResourceConverter

    Sub New(ByVal type As Type)
        MyBase.New(type, My.Resources.ResourceManager)
    End Sub
End Class
