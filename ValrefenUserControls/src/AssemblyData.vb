' Exposes identity details of the assembly that contains this code through shared read-only
' properties. Each value is derived from one Assembly reference, which is fetched on first use and
' then cached.
Imports System.IO
Imports System.Reflection

''' <summary>
''' Wraps assembly information retrievable by System.Reflection.Assembly
''' </summary>
Public NotInheritable Class AssemblyData
    Private Shared _Assembly As Assembly

    Public Shared ReadOnly Property Assembly As Assembly
        Get
            If _Assembly Is Nothing Then
                ' GetExecutingAssembly returns the assembly holding this class, which is this
                ' library rather than the application that calls it.
                _Assembly = System.Reflection.Assembly.GetExecutingAssembly
            End If
            Return _Assembly
        End Get
    End Property
    Public Shared ReadOnly Property Name As String
        Get
            Return Assembly.GetName().Name
        End Get
    End Property
    Public Shared ReadOnly Property Location As String
        Get
            ' GetFullPath turns the reported location into an absolute, normalized path.
            Return Path.GetFullPath(Assembly.Location)
        End Get
    End Property
    Public Shared ReadOnly Property RootNamespace As String
        Get
            ' The root namespace is taken to equal the assembly's simple name.
            Return Name
        End Get
    End Property
    Public Shared ReadOnly Property Version As Version
        Get
            Return Assembly.GetName().Version
        End Get
    End Property
    Public Shared ReadOnly Property NameAndVersion As String
        Get
            Return String.Format("{0} {1}", Name, Version.ToString)
        End Get
    End Property
End Class
