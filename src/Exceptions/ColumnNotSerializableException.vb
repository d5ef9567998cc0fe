Namespace Exceptions
''' <summary>
''' Thrown when a value has no SQL literal form for its column or property type.
''' </summary>
Public Class ColumnNotSerializableException
    Inherits Exception
End Class
End Namespace
