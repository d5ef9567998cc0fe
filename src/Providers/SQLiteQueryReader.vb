' Converts a raw SQLite column value into the property's type: text or Unix seconds become
' DateTime, integers become Boolean, and every other pairing is returned unchanged.
Imports AlleVex.MicroORM.Interfaces

Namespace Providers
Public Class SQLiteQueryReader
    Implements IQueryReader

    Public Function GetPropertyValue(ColumnValue As Object, ColumnType As Type, PropertyType As Type) As Object Implements Interfaces.IQueryReader.GetPropertyValue
        ' No transformation needed
        If PropertyType Is ColumnType Then
            Return ColumnValue
        End If

        ' String to DateTime transformation 
        If PropertyType Is GetType(DateTime) AndAlso ColumnType Is GetType(String) Then
            ' Text must match the pattern exactly, down to the second; a null value yields the
            ' default DateTime rather than Nothing.
            Return If(ColumnValue IsNot Nothing, DateTime.ParseExact(ColumnValue, "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture), Nothing)
        End If

        ' Long to DateTime transformation
        If PropertyType Is GetType(DateTime) AndAlso ColumnType Is GetType(Int64) Then
            Dim origin As New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
            origin = origin.ToLocalTime()
            ' The result is in local time, so 86400 gives one day past the epoch, shown in the
            ' local zone.
            Return origin.AddSeconds(ColumnValue)
        End If

        ' Int to Boolean transformation 
        If PropertyType Is GetType(Boolean) AndAlso (ColumnType Is GetType(Integer) OrElse ColumnType Is GetType(Int64)) Then
            ' Values outside the Int32 range throw on this conversion; only 1 becomes True, so 2
            ' or -1 give False.
            Dim VarInt As Integer = ColumnValue
            Return VarInt = 1
        End If

        Return ColumnValue
    End Function
End Class
End Namespace
