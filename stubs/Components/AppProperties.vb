' Stand-in for the product's application-properties components ("AppProp<product><company>.clsInit"):
' the dealership and marketing-partner flags, off unless the environment variables
' APPPROP_DEALERSHIP / APPPROP_MARKETING_PARTNER are "1" or "true", and the dealer contact details it is given.
Imports System.Runtime.InteropServices

Public MustInherit Class AppProperties
    Public ReadOnly Property IsDealerShipProgram As Boolean
    Public ReadOnly Property isMarketingPartner As Boolean
    Public ReadOnly Property DealerId As String = ""
    Public ReadOnly Property DealerName As String = ""
    Public ReadOnly Property ContactNumber As String = ""
    Public ReadOnly Property ContactMailId As String = ""
    Public ReadOnly Property Website As String = ""
    Public ReadOnly Property HelpDocumentLink As String = ""
    Public ReadOnly Property ShortName As String = ""

    Public Sub Class_Initialize()
        _IsDealerShipProgram = Flag("APPPROP_DEALERSHIP")
        _isMarketingPartner = Flag("APPPROP_MARKETING_PARTNER")
    End Sub

    Public Sub OverRideDealerContactInfo(dId As String, dName As String, ctNumber As String, ctEmail As String,
                                         webSite As String, httpLink As String, shortName As String)
        _DealerId = dId : _DealerName = dName : _ContactNumber = ctNumber : _ContactMailId = ctEmail
        _Website = webSite : _HelpDocumentLink = httpLink : _ShortName = shortName
    End Sub

    Private Shared Function Flag(name As String) As Boolean
        Dim v = If(Environment.GetEnvironmentVariable(name), "").Trim().ToLowerInvariant()
        Return v = "1" OrElse v = "true"
    End Function
End Class

<ProgId("AppPropRetailEvvevo.clsInit")> Public Class AppPropRetail : Inherits AppProperties : End Class
<ProgId("AppPropFNBEvvevo.clsInit")> Public Class AppPropFNB : Inherits AppProperties : End Class
<ProgId("AppPropDistEvvevo.clsInit")> Public Class AppPropDist : Inherits AppProperties : End Class
<ProgId("AppPropNTEvvevo.clsInit")> Public Class AppPropNT : Inherits AppProperties : End Class
