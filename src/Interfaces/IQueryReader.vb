Namespace Interfaces
''' <summary>
''' Turns a value as stored in a column back into the value of its property.
''' </summary>
Public Interface IQueryReader
    Function GetPropertyValue(ColumnValue As Object, ColumnType As Type, PropertyType As Type) As Object
End Interface
End Namespace
