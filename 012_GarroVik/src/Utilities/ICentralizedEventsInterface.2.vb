' Declares an interface whose implementers expose SampleEvent, raised with a sender and
' clsSampleEventArguments.
Namespace Utilities
    Public Interface ICentralizedEventsInterface

        Event SampleEvent(sender As Object, e As clsSampleEventArguments)

    End Interface
End Namespace
