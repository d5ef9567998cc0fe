''' <summary>
''' Settings shared by every context.
''' </summary>
Public Class SQLContextOptions
    ''' <summary>
    ''' Makes the commands of the parameterised shortcuts in Extensions.SQLContextExtensions.
    ''' </summary>
    Public Shared ReadOnly Property PreparedCommand As New PreparedCommandCache
End Class
