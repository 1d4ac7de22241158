' Stand-in for the vendor's entity base class, which Io_row inherits: nothing calls a member of it.
Namespace Garretor.Entities
    Public Class Entity
    End Class
End Namespace
