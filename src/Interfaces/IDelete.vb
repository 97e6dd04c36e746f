' Contract for soft deletion: a deleted flag plus a nullable timestamp.
Namespace Interfaces
Public Interface IDelete
    Property Deleted As Boolean
    Property DeletedTimeStamp As Date?
End Interface
End Namespace
