' Holds a window's saved bounds, window state and restore flag as a data contract. The three
' private fields are serialized under fixed element names, and the public properties wrap them.
Imports Valrefen.Utilities.Serialization
Imports System.Runtime.Serialization
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' An empty namespace keeps the serialized elements unqualified.
''' </summary>
<DataContract(Namespace:="")> _
Public Class FormPositionSettings
    <DataMember(Name:="Restore")>
    Private _Restore As Boolean
    <DataMember(Name:="Position")>
    Private _Position As Rectangle
    <DataMember(Name:="WindowState")>
    Private _WindowState As FormWindowState

    Property Restore As Boolean
        Get
            Return _Restore 
        End Get
        Set(value As Boolean)
            _Restore = value
        End Set
    End Property

    Property Position As Rectangle
        Get
            Return _Position 
        End Get
        Set(value As Rectangle)
            _Position = value
        End Set
    End Property

    Property WindowState As FormWindowState
        Get
            Return _WindowState 
        End Get
        Set(values As FormWindowState)
            _WindowState = values
        End Set
    End Property

    ''' <summary>
    ''' Defaults to restoring, with an empty rectangle at the origin and a normal window state.
    ''' </summary>
    Sub New()
        Me.Restore = True
        Me.Position = New Rectangle(0,0,0,0)
        Me.WindowState = FormWindowState.Normal
    End Sub

End Class
