' Exposes the identity of the assembly that contains this code: its name, full file path, version
' and a combined "name version" string. The Assembly property looks up the executing assembly on
' first use and caches it, and every other property reads through it, so all of them describe the
' same assembly.
Imports System.IO
Imports System.Reflection

Namespace Valrefen.WeatherData
    Public NotInheritable Class AssemblyData

        Private Shared _Assembly As Assembly

        Public Shared ReadOnly Property Assembly() As Assembly
            Get
                ' The first access fills the cache, so later reads skip the reflection call.
                If _Assembly Is Nothing Then
                    _Assembly = Reflection.Assembly.GetExecutingAssembly
                End If
                Return _Assembly
            End Get
        End Property

        Public Shared ReadOnly Property Name() As String
            Get
                Return Assembly.GetName.Name
            End Get
        End Property

        Public Shared ReadOnly Property Location() As String
            Get
                ' Normalises the loader-reported location into an absolute path.
                Return Path.GetFullPath(Assembly.Location)
            End Get
        End Property

        Public Shared ReadOnly Property RootNamespace() As String
            Get
                ' Mirrors the assembly name and is not read from any declared namespace.
                Return Name
            End Get
        End Property

        Public Shared ReadOnly Property Version() As Version
            Get
                Return Assembly.GetName.Version
            End Get
        End Property

        Public Shared ReadOnly Property NameAndVersion() As String
            Get
                Return String.Format("{0} {1}", Name, Version.ToString)
            End Get
        End Property

    End Class
End Namespace
