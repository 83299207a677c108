Imports System.IO
Imports System.Reflection

''' <summary>
''' Static facts about this library's assembly, not about the running application's.
''' </summary>
Public NotInheritable Class AssemblyData
    Private Shared _Assembly As Assembly

    ''' <summary>
    ''' Gets the assembly where the AssemblyData class is defined.
    ''' </summary>
    ''' <value>The assembly.</value>
    Public Shared ReadOnly Property Assembly As Assembly
        Get
            ' GetExecutingAssembly returns the assembly holding this code, so every property
            ' describes this library even when called from another program. Concurrent first calls
            ' store the same value.
            If _Assembly Is Nothing Then _Assembly = Reflection.Assembly.GetExecutingAssembly()
            Return _Assembly
        End Get
    End Property
    ''' <summary>
    ''' Gets the name of the assembly.
    ''' </summary>
    ''' <value>A name String.</value>
    Public Shared ReadOnly Property Name As String
        Get
            Return Assembly.GetName.Name
        End Get
    End Property
    ''' <summary>
    ''' Gets the location of the assembly.
    ''' </summary>
    ''' <value>Full path of the assembly file.</value>
    Public Shared ReadOnly Property Location As String
        Get
            Return Path.GetFullPath(Assembly.Location)
        End Get
    End Property
    ''' <summary>
    ''' Gets the root namespace of the assembly.
    ''' </summary>
    ''' <value>The root namespace String.</value>
    Public Shared ReadOnly Property RootNamespace As String
        Get
            ' This is taken to equal the assembly name, not read from project settings.
            Return Name
        End Get
    End Property
    ''' <summary>
    ''' Gets the assembly version.
    ''' </summary>
    ''' <value>A Version.</value>
    Public Shared ReadOnly Property Version As Version
        Get
            Return Assembly.GetName().Version
        End Get
    End Property
    ''' <summary>
    ''' Name and version of this assembly.
    ''' </summary>
    ''' <value>A name String with version.</value>
    Public Shared ReadOnly Property NameAndVersion As String
        Get
            ' The result is the name, a space, then the four-part version.
            Return String.Format("{0} {1}", Name, Version.ToString)
        End Get
    End Property
End Class
