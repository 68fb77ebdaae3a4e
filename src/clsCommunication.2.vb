Imports MSCommLib
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' ProgId fixes the COM name the host uses to create this component, so changing it breaks
''' registration lookups.
''' </summary>
<System.Runtime.InteropServices.ProgId("clsCommunication_NET_LORRATRA.clsCommunication")> _
Public Class clsCommunication
    Inherits NET_RpsTLB.IDSComm

    Const mcMODULE_NAME As String = "clsCommunication"

    Private Sub Class_Initialize_Renamed()

        InitApplicationVariables()

    End Sub
    Public Sub New()

        MyBase.New()
        ' InitApplicationVariables runs once per instance, before any property can be read.
        Class_Initialize_Renamed()

    End Sub

    Public Overrides Property CommControl() As Object
        Get

        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    Public Overrides Property Description() As String
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Overrides Property Name() As String
        Get

            ' Assigning to the property name sets the return value: the running executable's name.
            Name = VB6.GetEXEName()


        End Get

        Set(ByVal Value As String)

        End Set
    End Property

    Public Overrides Sub DataArrival(ByRef Data() As Byte)

    End Sub

End Class
