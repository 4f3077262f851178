Module PrConst
    'Kundenkennung aus der Lizenz, für drei Varianten umbenannt (siehe readLicenceProperties)
    Friend customer As String = ""
End Module
