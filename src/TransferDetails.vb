''' <summary>
''' Holds the inputs and results for one transfer from a source plan item to a destination plan
''' item: the transaction code and year, grantor and recipient owner details, IRA rollover and
''' tax-source choices, gift-tax options and collected gifts, and the withdrawal, tax and delivery
''' amounts. It has only public fields, so callers fill and read it directly.
''' </summary>
Friend Class TransferDetails

    Public TransCode As Integer
    Public CurrentYear As Integer
    Public SourceObject As PlanItem
    Public GrantorDetailsObject As OwnerDetails
    Public RecipientDetailsObject As OwnerDetails
    Public DestinationObject As PlanItem

    Public TaxDeferredRollover As Boolean
    Public RothConversionRollover As Boolean
    Public IRATaxableDistribution As Boolean
    Public IRATaxFromOtherSource As Boolean
    Public IRATaxFromIRAFunds As Boolean
    Public IRATaxFromSelectedAccount As Boolean
    Public IRATaxSourceAccountTitle As String
    Public IRASpecifiedTaxRate As Decimal
    Public IRATaxamountPaid As Decimal

    Public NoGiftTax As Boolean
    Public RecipientsAreBeneficiaries As Boolean
    Public TransferResultAmount As Decimal
    Public TakeGiftTaxFromSpecifiedAmount As Boolean

    Public GiftDetailsCollection As Collection
    Public WithdrawalAmount As Decimal
    Public WithdrawalTaxAmount As Decimal
    Public TotalDeliveryAmount As Decimal



End Class
