Imports System.ServiceModel

''' <summary>Closes something when the service stops (for example a ServiceHost).</summary>
Public Delegate Sub CloseWrapper()

''' <summary>The callback registration that every duplex contract of the service shares.</summary>
<ServiceContract(Namespace:="http://www.sytaria.com")>
Public Interface IRegisterCallback
    <OperationContract(IsOneWay:=True)>
    Sub RegisterCallback()

    <OperationContract(IsOneWay:=True)>
    Sub UnregisterCallback()

    <OperationContract()>
    Function IsRegistered() As Boolean
End Interface

''' <summary>A part of the service that starts and stops on its own.</summary>
Public Interface IWSRun
    Sub Start()
    Sub [Stop]()
    ReadOnly Property IsRunning As Boolean
End Interface
