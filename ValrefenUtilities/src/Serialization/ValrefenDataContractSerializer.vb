' Wraps a data object with a version number and writes or reads the pair as XML through the
' DataContractSerializer, optionally through an encryption object for file access. SaveFile calls
' Serialize and LoadFile calls Deserialize. Both build their serializer from the shared KnownTypes
' list, which must name any derived types the data object holds. Each public method catches its
' own failures: if PropogateExceptions is set they are rethrown, otherwise the exception is shown
' and the method returns Nothing or writes nothing.
Imports System.Runtime.Serialization
Imports System.IO
Imports System.ComponentModel
Namespace Serialization
''' <summary>
''' Combines a DataContract object with a version number to indicate the version of the data the object contains.
''' </summary>
<DataContract(Namespace:="", Name:="ValrefenDataContractSerializationObject_Of_{0}")>
Public Class ValrefenDataContractSerializationObject(Of T)
    ''' <summary>
    ''' This is not a data member itself; it travels through the private Version string property
    ''' below.
    ''' </summary>
    Property DataVersion As Version
    ''' <summary>
    ''' Serializing requires DataVersion to be set, because the getter calls ToString on it.
    ''' </summary>
    <DataMember(Order:=0, Name:="DataVersion")>
    Private Property Version As String
        Get
            Return Me.DataVersion.ToString
        End Get
        Set(value As String)
            ' New Version throws on malformed text, and Deserialize's handler then catches that
            ' exception.
            Me.DataVersion = New Version(value)
        End Set
    End Property
    <DataMember(Order:=1)>
    Property DataObject As T

    Sub New(dataVersion As Version, dataObject As T)
        Me.DataVersion = dataVersion
        Me.DataObject  = dataObject
    End Sub
End Class

Public Class ValrefenDataContractSerializer(Of T)

    Public Property KnownTypes As New List(Of Type)
    ''' <summary>
    ''' When True, caught exceptions are rethrown to the caller instead of being shown and
    ''' swallowed.
    ''' </summary>
    Public Property PropogateExceptions As Boolean

    Public Sub New()
        'Nothing
    End Sub

    Public Sub New(knownTypes As List(Of Type))
        Me.KnownTypes = knownTypes
    End Sub

    Public Sub SaveFile(dataVersion As Version, dataObject As T, filepath As String, Optional valrefenEncryption As ValrefenEncryption = Nothing)
        Try
            Dim contents As String = Me.Serialize(dataVersion, dataObject, True)
            ' Serialize returns Nothing only after reporting its own failure, so the failure also
            ' surfaces here as an exception for this method's handler.
            If contents Is Nothing Then
                Throw New Exception("File contents are empty.")
            End If

            If valrefenEncryption IsNot Nothing Then
                valrefenEncryption.EncryptToFile(filepath, contents)
            Else
                File.WriteAllText(filepath, contents)
            End If
        Catch ex As Exception
            If Me.PropogateExceptions Then Throw
            ex.ShowException("Serializer could not save {0}:{1}{2}", GetType(T).Name, vbNewLine, filepath)
        End Try
    End Sub

    Public Function Serialize(dataVersion As Version, dataObject As T, Optional formatOutput As Boolean = False) As String
        Try
            Dim wrapper As New ValrefenDataContractSerializationObject(Of T)(dataVersion, dataObject)

            Using sw As New StringWriter()
                Dim xwSet As Xml.XmlWriterSettings = New Xml.XmlWriterSettings()
                If formatOutput Then
                    xwSet.Indent = True
                End If
                Using xw As Xml.XmlWriter = Xml.XmlWriter.Create(sw, xwSet)
                    ' The serializer is built for the wrapper type, not T, so the root element
                    ' takes the wrapper's contract name with T's contract name substituted for
                    ' {0}.
                    Dim ser As New Runtime.Serialization.DataContractSerializer(GetType(ValrefenDataContractSerializationObject(Of T)), Me.KnownTypes)
                    ser.WriteObject(xw, wrapper)
                    ' Closing the writer flushes buffered XML into the StringWriter, so reading sw
                    ' before this could return incomplete text.
                    xw.Close()
                    Return sw.ToString()
                End Using
            End Using

        Catch ex As Exception
            If Me.PropogateExceptions Then Throw
            ex.ShowException("Could not serialize {0}.", GetType(T).Name)
            Return Nothing
        End Try
    End Function

    Public Function LoadFile(filepath As String, Optional valrefenEncryption As ValrefenEncryption = Nothing) As ValrefenDataContractSerializationObject(Of T)
        Try
            If File.Exists(filepath) Then
                If valrefenEncryption IsNot Nothing Then
                    Dim contents As String = valrefenEncryption.DecryptFromFile(filepath)
                    Return Me.Deserialize(contents)
                Else
                    Return Me.Deserialize(File.ReadAllText(filepath))
                End If
            Else
                ' A missing file is not an error. It yields a wrapper whose version and data
                ' object are both Nothing, whereas a failed load returns Nothing itself.
                Return New ValrefenDataContractSerializationObject(Of T)(Nothing, CType(Nothing, T))
            End If
        Catch ex As Exception
            If Me.PropogateExceptions Then Throw
            ex.ShowException("Serializer could not load {0}:{1}{2}", GetType(T).Name, vbNewLine, filepath)
            Return Nothing
        End Try
    End Function

    Public Function Deserialize(contents As String) As ValrefenDataContractSerializationObject(Of T)
        Try
            ' Passing Nothing as contents makes the StringReader constructor throw, and the
            ' handler below catches it.
            Using reader As Xml.XmlReader = System.Xml.XmlReader.Create(New StringReader(contents))
                Dim ser As New Runtime.Serialization.DataContractSerializer(GetType(ValrefenDataContractSerializationObject(Of T)), Me.KnownTypes)
                Dim returnObject As ValrefenDataContractSerializationObject(Of T) = CType(ser.ReadObject(reader), ValrefenDataContractSerializationObject(Of T))
                Return returnObject
            End Using
        Catch ex As Exception
            If Me.PropogateExceptions Then Throw
            ex.ShowException("Could not deserialize {0}.", GetType(T).Name)
            Return Nothing
        End Try
    End Function
End Class
End Namespace
