''' <summary>
''' Status form whose lblStatus label CloseTeamViewerInstances updates while closing viewers.
''' </summary>
Public Class frmOnlineViewerStatus
End Class
