' Stand-in for the product's accounts components ("...GFT.clsGFTAccounts"): received, paid and expense
' totals of a date, group balances and the overdue party list, computed from an XML ledger
' (accounts-ledger.xml beside this dll, or the file named by the environment variable ACCOUNTS_LEDGER).
' Ledger dates are yyyy-MM-dd, or "today" / "today-N" relative to the current day.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Public MustInherit Class GFTAccounts
    Private ledger As XElement

    ' Opens the ledger; the product name only says which product asked.
    Public Function tracdbconnection(product As String) As Boolean
        Dim path = Environment.GetEnvironmentVariable("ACCOUNTS_LEDGER")
        If String.IsNullOrEmpty(path) Then path = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(GFTAccounts).Assembly.Location), "accounts-ledger.xml")
        ledger = XElement.Load(path)
        Return True
    End Function

    ' Sum of the entries of kind R (received), P (paid) or E (expense) dated onDate.
    ' One ledger serves every company, account and mode, so those arguments are not used.
    Public Function GetRecdPaidAmount(company As Integer, onDate As Date, kind As String, fromAcc As String, toAcc As String, mode As Integer) As Double
        Return Aggregate e In Book().<entry> Where e.@kind = kind AndAlso DateOf(e.@date) = onDate.Date Into Sum(Amount(e.@amount))
    End Function

    ' Balance of the group at a date: the sum of its entries up to and including that date.
    Public Function GetGroupBalance(groupNo As Integer, atDate As Date) As Double
        Return Aggregate g In Book().<group> Where CInt(g.@no) = groupNo AndAlso DateOf(g.@date) <= atDate.Date Into Sum(Amount(g.@amount))
    End Function

    ' Parties with an overdue amount above zero: records joined by "^&*()", fields code!@#$%name!@#$%amount!@#$%phone.
    Public Function GetOverDueOutstandingToAllParty(company As Integer) As String
        Return String.Join("^&*()", From p In Book().<party> Where Amount(p.@overdue) > 0
                                   Select String.Join("!@#$%", p.@code, p.@name, Amount(p.@overdue).ToString(CultureInfo.InvariantCulture), p.@phone))
    End Function

    Private Function Book() As XElement
        If ledger Is Nothing Then tracdbconnection("")
        Return ledger
    End Function

    Private Shared Function Amount(s As String) As Double
        Return Double.Parse(s, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DateOf(s As String) As Date
        If s.StartsWith("today") Then Return Date.Today.AddDays(Val(s.Substring(5)))
        Return Date.ParseExact(s, "yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function
End Class

<ProgId("AccountsRetailGFT.clsGFTAccounts")> Public Class AccountsRetail : Inherits GFTAccounts : End Class
<ProgId("AccountsFNBGFT.clsGFTAccounts")> Public Class AccountsFNB : Inherits GFTAccounts : End Class
<ProgId("AccountsDistGFT.clsGFTAccounts")> Public Class AccountsDist : Inherits GFTAccounts : End Class
<ProgId("RayAccounts.clsGFTAccounts")> Public Class AccountsRE : Inherits GFTAccounts : End Class
