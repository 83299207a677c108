Imports System.Runtime.Serialization

'it implements also the INotifyPropertyChanged interface
''' <summary>
''' Permette di modificare le coordinate interfacciandosi con gli eventi ValidateX/Y/Z
''' che permettono di intervenire con del codice per modificare le coordinate impostate
''' </summary>
''' <remarks></remarks>
<PostSharp.Toolkit.Domain.NotifyPropertyChanged()>
<DataContract(Namespace:="")> _
Public Class Vector3WithEvents
    Inherits Valrefen.Utilities.Vector3


    ''' <summary>
    ''' newValue is ByRef, so a subscriber can replace the value about to be stored. oldValue is
    ''' the coordinate stored now.
    ''' </summary>
    Public Delegate Sub ValidateXEventHandler(ByVal sender As Vector3, ByVal oldValue As Double, ByRef newValue As Double)
    Public Delegate Sub ValidateYEventHandler(ByVal sender As Vector3, ByVal oldValue As Double, ByRef newValue As Double)
    Public Delegate Sub ValidateZEventHandler(ByVal sender As Vector3, ByVal oldValue As Double, ByRef newValue As Double)


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal xValue As Double, ByVal yValue As Double, ByVal zValue As Double)
        MyBase.New()
        X = xValue
        Y = yValue
        Z = zValue

    End Sub

    Public Sub New(ByVal vector As Vector3)
        'this constructor accept a Vector3 as argument
        MyBase.New()
        ' vector must not be Nothing. The values go through the overridden setters, but no
        ' Validate handler can be attached yet.
        X = vector.X
        Y = vector.Y
        Z = vector.Z
    End Sub


#Region "Funzionalità Automatiche (X,Y,Z) per impostare coordinate"

    'i membri che devono essere serializzati devono essere dichiarati qui come serializzabili!
    <DataMember()>
    Overrides Property X As Double
        Get
            Return MyBase.X
        End Get
        Set(ByVal value As Double)
            ' Equal values return here, so handlers and listeners only see real changes.
            If value <> MyBase.X Then
                'run event: preset new value!
                RaiseEvent ValidateX(Me, MyBase.X, value)
                'if the preset goes interfered we go out!
                If value <> MyBase.X Then
                    ' A ValidateX handler may have rewritten value. If it set it back to the
                    ' current coordinate, nothing is stored and no change is announced.
                    MyBase.X = value

                    ' This is raised only after storing, so listeners read the new X.
                    PostSharp.Toolkit.Domain.NotifyPropertyChangedController.RaisePropertyChanged(Me, "X")

                End If


            End If
        End Set
    End Property


    ''' <summary>
    ''' On load the serializer sets Y through this setter. No Validate handlers are attached at
    ''' that point.
    ''' </summary>
    <DataMember()>
    Overrides Property Y As Double
        Get
            Return MyBase.Y
        End Get
        Set(ByVal value As Double)
            If value <> MyBase.Y Then
                'run event: preset new value!
                RaiseEvent ValidateY(Me, MyBase.Y, value)
                'if the preset goes interfered we go out!
                If value <> MyBase.Y Then
                    MyBase.Y = value

                    PostSharp.Toolkit.Domain.NotifyPropertyChangedController.RaisePropertyChanged(Me, "Y")
                End If

            End If
        End Set
    End Property

    <DataMember()>
    Overrides Property Z As Double
        Get
            Return MyBase.Z
        End Get
        Set(ByVal value As Double)

            If value <> MyBase.Z Then
                'run event: preset new value!
                RaiseEvent ValidateZ(Me, MyBase.Z, value)
                'if the preset goes interfered we go out!
                If value <> MyBase.Z Then
                    MyBase.Z = value

                    PostSharp.Toolkit.Domain.NotifyPropertyChangedController.RaisePropertyChanged(Me, "Z")
                End If

            End If
        End Set
    End Property

    Public Event ValidateX As ValidateXEventHandler
    Public Event ValidateY As ValidateYEventHandler
    Public Event ValidateZ As ValidateZEventHandler


#End Region

End Class
