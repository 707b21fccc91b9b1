''' <summary>
''' One parameter of a stored procedure call: its name (with @), its value as text and its SQL
''' type. receivecustomergst builds a list of these for ExecuteStoredProcedure_TACC.
''' </summary>
Public Class GSTCustomerDetails
    Public Property Key As String
    Public Property Value As String
    Public Property Type As SqlDbType
End Class
