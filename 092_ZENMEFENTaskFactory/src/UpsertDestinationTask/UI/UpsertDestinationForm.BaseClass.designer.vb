Namespace UpsertDestinationTask.UI
Partial Class UpsertDestinationForm
    Inherits MappedColumnsBaseForm

End Class
End Namespace
