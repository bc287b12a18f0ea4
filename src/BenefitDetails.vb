''' <summary>
''' Holds the values for one benefit transfer: a transaction code and year, the source and
''' destination plan items, the grantor and recipient owners, a deceased person's name, and the
''' withdrawal tax and total delivery amounts.
''' </summary>
Friend Class BenefitDetails
    Public TransCode As Int32
    Public CurrentYear As Int32
    Public SourceObject As PlanItem
    Public GrantorDetailsObject As OwnerDetails
    Public RecipientDetailsObject As OwnerDetails
    Public DestinationObject As PlanItem
    Public DeadPersonName As String
    Public WithdrawalTaxAmount As Decimal
    Public TotalDeliveryAmount As Decimal
End Class
