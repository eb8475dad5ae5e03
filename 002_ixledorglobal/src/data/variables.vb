' Extends the shared global variables class with one shared GUID field.
Namespace data

Public Class variables
    Inherits Global.ixledor.global.variables
    Public Shared ixledor_guid As Guid

End Class
End Namespace
