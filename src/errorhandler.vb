Imports System
Imports System.Collections.ObjectModel
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Dispatcher
Imports System.ServiceModel.Configuration



''' <summary>
''' Every failure reaches clients as the same generic fault, so no exception text or stack trace is
''' sent over the wire.
''' </summary>
Public Class errorhandler
    Implements IErrorHandler, IServiceBehavior

    Public Sub AddBindingParameters(ByVal serviceDescription As ServiceDescription, ByVal serviceHostBase As ServiceHostBase, ByVal endpoints As Collection(Of ServiceEndpoint), ByVal bindingParameters As BindingParameterCollection) Implements IServiceBehavior.AddBindingParameters

    End Sub

    Public Sub ApplyDispatchBehavior(ByVal serviceDescription As ServiceDescription, ByVal serviceHostBase As ServiceHostBase) Implements IServiceBehavior.ApplyDispatchBehavior
        ' One instance is shared by all dispatchers, so it must keep no per-call state.
        Dim errorHandler As IErrorHandler = New errorhandler()
        Dim cdb As ChannelDispatcherBase
        For Each cdb In serviceHostBase.ChannelDispatchers
            ' Only ChannelDispatcher exposes ErrorHandlers; other dispatcher types are skipped.
            Dim cd As ChannelDispatcher = TryCast(cdb, ChannelDispatcher)
            If cd IsNot Nothing Then
                cd.ErrorHandlers.Add(errorHandler)
            End If
        Next cdb
    End Sub


    Public Function HandleError(ByVal [error] As Exception) As Boolean Implements IErrorHandler.HandleError
        ' Don't abort the session
        Return True
    End Function

    Public Sub Validate(ByVal serviceDescription As ServiceDescription, ByVal serviceHostBase As ServiceHostBase) Implements IServiceBehavior.Validate

    End Sub

    ''' <summary>
    ''' The incoming error is ignored here, so clients never see its type or message.
    ''' </summary>
    Public Sub ProvideFault(ByVal [error] As Exception, ByVal version As MessageVersion, ByRef fault As Message) Implements IErrorHandler.ProvideFault
        ' Create the exception object that we want sent back to the client
        Dim fe As New FaultException("Server error encountered.", New FaultCode("Receiver"))

        ' Create the fault object that will be returned to the client, under the op's reply action
        ' so that the client matches it to its call
        Dim msgFault As MessageFault = fe.CreateMessageFault()
        fault = Message.CreateMessage(version, msgFault, OperationContext.Current.IncomingMessageHeaders.Action & "Response")
    End Sub
End Class
