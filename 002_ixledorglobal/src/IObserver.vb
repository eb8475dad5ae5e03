''' <summary>
''' Observer contracts: an observer exposes one parameterless update callback, and two alternative
''' subject interfaces register, remove and notify observers.
''' </summary>
Public Interface IObserver
    Sub updateObserver()
End Interface

Public Interface IObserverSubject
    Property ListObserver As List(Of IObserver)
    Sub registerObserver(ByVal observer As IObserver)
    Sub removeObserver(ByVal observer As IObserver)
    Sub notifyObservers()
End Interface

Public Interface IObserver_Subject
    Sub AddObserver(ByVal observer As IObserver)
    Sub RemoveObserver(ByVal observer As IObserver)
    Sub NotifyObserver()
End Interface
