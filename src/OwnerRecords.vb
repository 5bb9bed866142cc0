''' <summary>
''' Holds one property-owner record as plain string properties: owner name and location, age, two
''' relatives, up to six wireless numbers, and property details such as rooms, size, year built,
''' value, occupancy, ownership, land use, subdivision and a profile link. Numeric fields keep
''' whatever text was assigned and need parsing before arithmetic.
''' </summary>
Public Class OwnerRecords
    Public Property owner As String
    Public Property address As String
    Public Property scity As String
    Public Property szip As String
    Public Property mail_state2 As String
    Public Property Age As String
    Public Property Relative_1 As String
    Public Property Relative_2 As String
    Public Property Wireless_1_hiya_verified As String
    Public Property Wireless_2 As String
    Public Property Wireless_3 As String
    Public Property Wireless_4 As String
    Public Property Wireless_5 As String
    Public Property Wireless_6 As String
    Public Property Bedrooms As String
    Public Property Bathrooms As String
    Public Property Square_Feet As String
    Public Property Year_Built As String
    Public Property Estimated_Value As String
    Public Property Occupancy_Type As String
    Public Property Ownership_Type As String
    Public Property Land_Use As String
    Public Property Subdivision As String
    Public Property Lot_Square_Feet As String
    Public Property ProfileLink As String
End Class
