' Stand-in for the licence decoder lizenz. The licence format is the product's hidden logic and is
' neither decoded nor invented here: this class refuses every licence. CheckLicence gives False,
' extract_lizinfo reads nothing and no property is ever set.
Friend Class lizenz
    Friend customer As String = ""
    Friend NoOfLicences As String = "0"
    Friend ProductID As String = ""
    Friend Licencestring As String = ""
    Friend expired As Boolean
    Friend isDemo As Boolean

    Friend Sub extract_lizinfo(ByVal licence As String)
    End Sub

    Friend Function CheckLicence(ByVal licence As String, ByVal productID As String, ByVal flag As Boolean) As Boolean
        Return False
    End Function

    Friend Function PropertiesAsBool(ByVal index As Integer) As Boolean
        Return False
    End Function
End Class
