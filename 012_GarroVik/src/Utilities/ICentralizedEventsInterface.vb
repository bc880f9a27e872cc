''' <summary>
''' Zentrale Eigenschaften (Event), die auf allen Klassen verfügbar gemacht werden; von der Formular-Klasse ableitbar
''' und Übernahme an die Unterklassen
''' </summary>
''' <remarks></remarks>
Namespace Utilities
    ''' <summary>
    ''' Handlers run synchronously on the thread that raises SampleEvent. A form must marshal to
    ''' its UI thread if the event is raised from another thread.
    ''' </summary>
    Public Interface ICentralizedEventsInterface

        ''' <summary>
        ''' Event, dass bei der Übermittlung von Datenblock an die lokale Antriebs-DB anspricht.
        ''' Wird an das entsprechende Formular weitergeleitet, sodass die geänderten Parameter und Parameter-Sets
        ''' dann angezeigt werden können.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Event SampleEvent(sender As Object, e As clsSampleEventArguments)


    End Interface
End Namespace
