Imports System.ServiceModel.Configuration

''' <summary>
''' Registered as a behavior extension, this lets configuration attach the error handler without
''' code changes.
''' </summary>
Public Class ErrorHandlerElement
    Inherits BehaviorExtensionElement

    ' Used to create the runtime object.  In our case, this is the errorhandler class
    Protected Overrides Function CreateBehavior() As Object
        Return New errorhandler()
    End Function

    ' The errorhandler type is the runtime implementation of the behavior configuration.
    Public Overrides ReadOnly Property BehaviorType() As Type
        Get
            Return GetType(errorhandler)
        End Get
    End Property
End Class
