''' <summary>
''' Handed to the remoting client's scheduler (FxBThreadPoolSchedulerCollection), which runs its
''' work items on the thread pool and calls nothing on it.
''' </summary>
Friend Class StatFactory
End Class
