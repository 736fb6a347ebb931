''' <summary>
''' A window part redrawn from the event bus's drive data.
''' </summary>
Public Interface IDriveDataListener
    Sub RefreshFromData(ByVal data As DriveDataSnapshot)
End Interface
